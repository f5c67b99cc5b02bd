Imports DevExpress.Data.Filtering

''' <summary>
''' Written for the build from its callers (StorageTransactionsOutVC sorts move events by
''' Fields.ObjectCreated.PropertyName): the criteria operands of the class's members by name.
''' </summary>
Partial Public Class StorageMoveEvents
    Private Shared ReadOnly _Fields As New FieldsClass()
    Public Shared ReadOnly Property Fields() As FieldsClass
        Get
            Return _Fields
        End Get
    End Property

    Public Class FieldsClass
        Public ReadOnly Property ObjectCreated() As OperandProperty
            Get
                Return New OperandProperty("ObjectCreated")
            End Get
        End Property
    End Class
End Class

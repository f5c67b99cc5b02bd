''' <summary>
''' A row of a grouped query result holding one sum (QTT_Sum); the storage queries project their
''' groups into it.
''' </summary>
Public Class DocMore(Of T)
    Public Sub New(ByVal qttSum As T)
        _QTT_Sum = qttSum
    End Sub

    Public ReadOnly Property QTT_Sum As T
        Get
            Return _QTT_Sum
        End Get
    End Property
    Private ReadOnly _QTT_Sum As T
End Class

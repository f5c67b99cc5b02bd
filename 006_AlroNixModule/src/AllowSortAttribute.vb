''' <summary>
''' Marks a class or member as sortable or not in list views; the model reads it for the default of
''' AllowSort (IModelClassAllowSort, IModelMemberAllowSort).
''' </summary>
<AttributeUsage(AttributeTargets.Class Or AttributeTargets.Property, Inherited:=True)> _
Public NotInheritable Class AllowSortAttribute
    Inherits Attribute

    Private ReadOnly _allowSort As Boolean

    Public Sub New(ByVal allowSort As Boolean)
        _allowSort = allowSort
    End Sub

    Public ReadOnly Property AllowSort() As Boolean
        Get
            Return _allowSort
        End Get
    End Property
End Class

Imports System

''' <summary>
''' Turns sorting of a class's list views or of a member's column off (read by IModelClassAllowSort
''' and IModelMemberAllowSort).
''' </summary>
<AttributeUsage(AttributeTargets.Class Or AttributeTargets.Property Or AttributeTargets.Field, Inherited:=True)>
Public NotInheritable Class AllowSortAttribute
    Inherits Attribute

    Public Sub New(ByVal allowSort As Boolean)
        _AllowSort = allowSort
    End Sub

    Public ReadOnly Property AllowSort As Boolean
        Get
            Return _AllowSort
        End Get
    End Property
    Private ReadOnly _AllowSort As Boolean
End Class

' Computes a column's sort default by taking the AllowSort value of the member the column shows,
' and defaults to True when the column has no member.
Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports System

<DomainLogic(GetType(IModelColumnAllowSort))> _
Public NotInheritable Class ModelColumnAllowSortLogic
    ''' <summary>
    ''' The CType cast requires the member node to implement IModelMemberAllowSort; otherwise it
    ''' throws InvalidCastException.
    ''' </summary>
    Public Shared Function Get_AllowSort(ByVal modelColumn As IModelColumn) As Boolean
        If modelColumn.ModelMember IsNot Nothing Then
            Return CType(modelColumn.ModelMember, IModelMemberAllowSort).AllowSort
        End If
        Return True
    End Function
End Class

#If REPEATED_IN_MODELINTERFACE Then
Public Interface IModelColumnAllowSort
Inherits IModelColumn
<Browsable(True)> _
<DisplayName("Sort")> _
<Category("Behavior")> _
ReadOnly Property AllowSort() As Boolean
End Interface
#End If

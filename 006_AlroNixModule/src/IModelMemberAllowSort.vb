' Computes a member's sort default from an AllowSortAttribute on the underlying property, and
' defaults to True.
Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports System

<DomainLogic(GetType(IModelMemberAllowSort))> _
Public NotInheritable Class ModelMemberAllowSortLogic
    ''' <summary>
    ''' Returns True when the member or its member info is missing, and when the attribute is
    ''' absent. For example, a property marked with AllowSortAttribute whose AllowSort is False
    ''' yields False, and columns that show it inherit that value through ModelColumnAllowSortLogic.
    ''' </summary>
    Public Shared Function Get_AllowSort(ByVal modelMember As IModelMember) As Boolean
        If modelMember Is Nothing OrElse modelMember.MemberInfo Is Nothing Then Return True
        Dim attr As AllowSortAttribute = modelMember.MemberInfo.FindAttribute(Of AllowSortAttribute)()
        If attr IsNot Nothing Then
            Return attr.AllowSort
        End If
        Return True
    End Function
End Class


#If REPEATED_IN_MODELINTERFACE Then
Public Interface IModelMemberAllowSort
    Inherits IModelNode

    <Browsable(True)> _
        <DisplayName("Sort")> _
        <Category("Behavior")> _
    ReadOnly Property AllowSort() As Boolean

    ''' <summary>
    ''' Column nodes read this flag through IModelColumnExtenderLogic.
    ''' </summary>
    <Browsable(True)> _
        <DisplayName("Hide value if zero")>
    ReadOnly Property HideValueIfZero() As Boolean

End Interface
#End If

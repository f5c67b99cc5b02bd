' Supplies the computed default for the class-level sort switch in the application model, read
' from an AllowSortAttribute on the business class. The interface block is compiled only when the
' REPEATED_IN_MODELINTERFACE symbol is defined.
Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports System

<DomainLogic(GetType(IModelClassAllowSort))> _
Public NotInheritable Class ModelClassAllowSortLogic
    ''' <summary>
    ''' Falls back to True when there is no class node, when there is no type info, and when the
    ''' type has no AllowSortAttribute, so sorting stays on unless the attribute turns it off. For
    ''' example, AllowSortAttribute with AllowSort False on the class yields False.
    ''' </summary>
    Public Shared Function Get_DefaultListViewAllowSort(ByVal modelClass As IModelClass) As Boolean
        If modelClass Is Nothing OrElse modelClass.TypeInfo Is Nothing Then
            Return True
        End If

        Dim attr As AllowSortAttribute = modelClass.TypeInfo.FindAttribute(Of AllowSortAttribute)()
        If attr IsNot Nothing Then
            Return attr.AllowSort
        End If

        Return True
    End Function
End Class

#If REPEATED_IN_MODELINTERFACE Then
Public Interface IModelClassAllowSort
Inherits IModelNode
<Browsable(True)> _
<DisplayName("Sort")> _
<Category("Behavior")> _
ReadOnly Property DefaultListViewAllowSort() As Boolean

<Browsable(True)> _
<DisplayName("LockObjectBeforeEdit")> _
<Category("Behavior")> _
ReadOnly Property LockObjectBeforeEdit() As Boolean

<Browsable(True)> _
<DisplayName("LockedObjectBeforeEditErrorString")> _
<Category("Behavior")> _
ReadOnly Property LockObjectBeforeEditErrorString() As String

''' <summary>
''' The two date-filter members are writable, unlike the other members of this interface.
''' </summary>
<Browsable(True)> _
<DisplayName("DefaultDateYearInFilter")> _
<Category("Behavior")> _
Property DefaultDateYearInFilter() As Boolean

<Browsable(True)> _
<DisplayName("DefaultDateYearInFilterProperty")> _
<Category("Behavior")> _
Property DefaultDateYearInFilterProperty() As String
End Interface
#End If

' Gives a list view its sort default from its class node's DefaultListViewAllowSort, so a
' class-level setting reaches the list views of that class.
Imports System
Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model

<DomainLogic(GetType(IModelListViewAllowSort))> _
Public NotInheritable Class ModelListViewAllowSortLogic
    ''' <summary>
    ''' Requires ModelClass to be set and to implement IModelClassAllowSort. Unlike the neighbouring
    ''' getters, this one has no fallback value.
    ''' </summary>
    Public Shared Function Get_AllowSort(ByVal modelListView As IModelListView) As Boolean
        Return CType(modelListView.ModelClass, IModelClassAllowSort).DefaultListViewAllowSort
    End Function
End Class

#If REPEATED_IN_MODELINTERFACE Then
Public Interface IModelListViewAllowSort
    Inherits IModelListView
    <Browsable(True)> _
        <DisplayName("Sort")> _
        <Category("Behavior")> _
        ReadOnly Property AllowSort() As Boolean

    <Browsable(True)> _
    <DisplayName("IsListViewProcess")> _
    <Category("Behavior")> _
    ReadOnly Property IsListViewProcess() As Boolean
End Interface
#End If

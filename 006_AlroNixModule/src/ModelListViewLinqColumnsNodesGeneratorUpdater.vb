Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Model.Core
Imports DevExpress.ExpressApp.Model.NodeGenerators

''' <summary>
''' The columns of a list view that shows a query (IModelListViewLinq.XPQueryMethod): one column per
''' displayable property the query method names, in that order, instead of the class's members.
''' </summary>
Public Class ModelListViewLinqColumnsNodesGeneratorUpdater
    Inherits ModelNodesGeneratorUpdater(Of ModelListViewColumnsNodesGenerator)

    Public Overrides Sub UpdateNode(ByVal node As ModelNode)
        Dim listView As IModelListViewLinq = TryCast(node.Parent, IModelListViewLinq)
        If listView Is Nothing OrElse String.IsNullOrEmpty(listView.XPQueryMethod) Then Return
        Dim properties As String = listView.GetValue(Of String)("DisplayableProperties")
        If String.IsNullOrEmpty(properties) Then Return
        For Each column As ModelNode In New List(Of ModelNode)(node.Nodes)
            column.Remove()
        Next
        Dim index As Integer = 0
        For Each name As String In properties.Split(";"c)
            If name.Trim() = "" Then Continue For
            Dim column As IModelColumn = node.AddNode(Of IModelColumn)(name.Trim())
            column.PropertyName = name.Trim()
            column.Caption = name.Trim()
            column.Index = index
            index += 1
        Next
    End Sub
End Class

Imports System.Linq
Imports System.Reflection
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Linq

''' <summary>
''' Supplies the collection source of a list view whose model node names a query method
''' (IModelListViewLinq.XPQueryMethod): a Shared method of the view's class that takes the
''' object space's Session and returns an IQueryable, e.g. ContractProductLINQ.ContractProductsRowsGroup.
''' </summary>
Public NotInheritable Class LinqCollectionSourceHelper
    Private Sub New()
    End Sub

    Public Shared Sub CreateCustomCollectionSource(ByVal sender As Object, ByVal e As CreateCustomCollectionSourceEventArgs)
        Dim application As XafApplication = TryCast(sender, XafApplication)
        If application Is Nothing OrElse e.ObjectType Is Nothing OrElse String.IsNullOrEmpty(e.ListViewID) Then Return
        Dim node As IModelListViewLinq = TryCast(application.Model.Views(e.ListViewID), IModelListViewLinq)
        If node Is Nothing OrElse String.IsNullOrEmpty(node.XPQueryMethod) Then Return
        Dim method As MethodInfo = e.ObjectType.GetMethod(node.XPQueryMethod, BindingFlags.Public Or BindingFlags.Static)
        If method Is Nothing OrElse Not GetType(IQueryable).IsAssignableFrom(method.ReturnType) Then Return
        Dim objectSpace As Object = e.ObjectSpace
        Dim query As IQueryable = CType(method.Invoke(Nothing, New Object() {objectSpace.Session}), IQueryable)
        e.CollectionSource = New LinqCollectionSource(e.ObjectSpace, e.ObjectType, query)
    End Sub
End Class

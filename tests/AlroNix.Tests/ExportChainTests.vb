Imports AlroNix.Module.Win

''' <summary>
''' The XLS export/import of the products list (XLSExportImportVC): its action is offered on the
''' products list only, and running it there opens no export window and writes nothing.
''' </summary>
Public Class ExportChainTests
    <Fact>
    Public Sub ExportImportSpreadIsOfferedOnTheProductsListOnly()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim products = TestDatabase.Show(app, app.CreateListView(os, GetType(Products), True))
            Dim action = CType(products.GetController(Of XLSExportImportVC)().Actions("aCreateExportImportSpread"), DevExpress.ExpressApp.Actions.PopupWindowShowAction)
            Assert.True(action.Active)
            Dim before = os.GetObjects(Of XLSExportImport)().Count
            ' the program sets no view for its window and its Execute is empty
            Assert.Null(action.GetPopupWindowParams().View)
            Assert.Equal(before, TestDatabase.NewObjectSpace(app).GetObjects(Of XLSExportImport)().Count)
            Dim units = TestDatabase.Show(app, app.CreateListView(os, GetType(Units), True))
            Assert.False(units.GetController(Of XLSExportImportVC)().Actions("aCreateExportImportSpread").Active)
        End Using
    End Sub
End Class

' View controller that offers the aCreateExportImportSpread popup action only in the Products list
' view; its Execute handler is empty.
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.Spreadsheet
Imports DevExpress.SpreadsheetSource
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Xpo
Imports DevExpress.XtraEditors.Controls
Partial Public Class XLSExportImportVC
    Inherits DevExpress.ExpressApp.ViewController

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' The action is first deactivated under the empty key and then re-enabled under the same
        ' key only for Products_ListView, so every other view hides it.
        Me.Frame.GetController(Of XLSExportImportVC).aCreateExportImportSpread.Active("") = False

        If (Me.View.Id = "Products_ListView") Then
            Me.Frame.GetController(Of XLSExportImportVC).aCreateExportImportSpread.Active("") = True

        End If
    End Sub

    Private Sub aCreateExportImportSpread_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateExportImportSpread.Execute
    End Sub
End Class

' Adjusts standard XAF controllers by view ID pattern each time this controller activates. Order
' header detail views commit their edits automatically. The rows list views of order headers
' cannot open their row objects.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports AlroNix.Module
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.ExpressApp.Win.SystemModule
Imports DevExpress.ExpressApp.SystemModule


Public Class Order
    Inherits ViewController

    Public Sub New()
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' The pattern matches any ID starting with "Order" and ending with "Header_DetailView",
        ' for example OrderInHeader_DetailView, and also OrderHeader_DetailView.
        If View.Id Like "Order*Header_DetailView" Then
            ' The cast to the base ModificationsController gives access to
            ' ModificationsHandlingMode. With AutoCommit, changes are saved without the user being
            ' asked.
            CType(Frame.GetController(Of WinModificationsController), ModificationsController).ModificationsHandlingMode = ModificationsHandlingMode.AutoCommit
        End If

        If View.Id Like "Order*Header_OrderInRows_ListView" Then
            ' Disables OpenObjectController under the key "", so rows cannot be opened from this
            ' list. Nothing in this class turns it back on.
            Frame.GetController(Of OpenObjectController).Active.SetItemValue("", False)

        End If


    End Sub

End Class

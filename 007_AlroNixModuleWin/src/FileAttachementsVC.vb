' Hides the attachment controller's Add From File action in every list view except seven named
' document and attachment list views, and turns it back on when deactivated. OnActivated looks up
' the FileAttachmentListViewController in the same frame and sets an entry of the action's Active
' list to False, which keeps the action inactive while any entry is False. OnDeactivated sets that
' same entry to True whatever the view was, so the action is not left hidden for the next view
' shown in the frame.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Validation
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.ExpressApp.FileAttachments.Win
Imports DevExpress.ExpressApp.FileAttachments

Public Class FileAttachementsVC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()

        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        RegisterActions(Components)


        'Add any initialization after the InitializeComponent() call.

    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' The allowed views are matched by exact view Id, so renaming one of these views in the
        ' model or adding another attachment list means extending this condition.
        If View.Id = "SOLLADORGeneratedInvoice_DocumentFile_ListView" Or View.Id = "OfferAskIn_OfferAskInDocuments_ListView" Or View.Id = "OfferAskOut_OfferAskOutDocuments_ListView" Or View.Id = "OfferAnswerIn_OfferAnswerInDocuments_ListView" Or View.Id = "Products_ProductsDocumentations_ListView" Or View.Id = "Customers_CustomersFileAttachment_ListView" Or View.Id = "OfferAnswerOut_OfferAnswerOutDocuments_ListView" Then

        Else
            Dim Controller = Frame.GetController(Of FileAttachmentListViewController)
            Controller.AddFromFileAction.Active.SetItemValue("", False)
        End If

    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        Dim Controller = Frame.GetController(Of FileAttachmentListViewController)
        Controller.AddFromFileAction.Active.SetItemValue("", True)
    End Sub
End Class

Imports System.ComponentModel

Partial Class InvoiceVC
    Inherits DevExpress.ExpressApp.ViewController

    'System.ComponentModel.IContainer interface which is used to store the list of components.
    Private components As System.ComponentModel.IContainer

    'Required for Windows.Forms Class Composition Designer support
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As IContainer)
        MyClass.New()

        Container.Add(Me)
    End Sub

    'The Dispose method that overrides the base component's Dispose method and called if required.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents aFinalizeInvoice As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aStornoInvoice As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aInvoiceFromContractsRows As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aPrintSelectedInvoices As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCreateProforma As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCreateInvoice_Advance_Proforma As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aMakeEditableProforma As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCreateInvoice_Final_Proforma As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aDeleteSelectedInvoiceRows As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFinalizeInvoiceAdvance As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aViewGLAccounts As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCorrInvoiceHeader As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aDescriptionChanger As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aInvoiceRowCloner As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aInvoiceHeaderClone As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGenerateInvoiceToPdfFiles As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCloneFullInvoice As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aOpenInvoicePdf As DevExpress.ExpressApp.Actions.SingleChoiceAction
    Friend WithEvents aDescriptionChangerHeader As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aPCICheckInvoice As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewPCIDInvoice As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewInvoiceHold As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aRecalculateHUF As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFinalizeInvoicewithPopup As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCreateInvoiceCreditNote As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aInvoiceHeader_GenereateEmailSendQueue As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aBookEntryInvoiceHeader As DevExpress.ExpressApp.Actions.SimpleAction
    Public Event InitWork As InitWorkEventHandler
    Public Event DoWork As DoWorkEventHandler
    Public Event FinalWork As FinalWorkEventHandler

End Class

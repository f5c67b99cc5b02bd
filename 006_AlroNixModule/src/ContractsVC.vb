' Partial ViewController declaration that holds the controller's action fields and its container
' and disposal plumbing. Because each action field is declared WithEvents, event handlers can bind
' to it through Handles clauses. The PopupWindowShowAction fields open a popup window before their
' handlers run, while the SimpleAction fields run their handlers directly. Disposal releases the
' shared components container before the base controller is disposed.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraReports.UI
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Layout
Imports AlroNix.Module.LookupDescriptions
Imports DevExpress.Xpo

Partial Public Class ContractsVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' Container for designer-created components, released in Dispose; it may be Nothing, so
    ''' Dispose checks it first.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Declared WithEvents so that a field reassignment moves any Handles-bound handlers to the new
    ''' action instance.
    ''' </summary>
    Friend WithEvents aCloneContractsRows As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aGenerateInvoicefromContractsRows As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCloneSelectedContracts As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aGenerateInvoicefromContractsRowsCustomRate As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aMarkAsReady As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aSendBackToEdit As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aMarkAsSigned As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aMarkAsClosed As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aMarkAsWaiting As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aMarkAsTerminating_Old As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCreateFinalInvoiceFromContract As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aDivideContractRows As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aMergeContractRows As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aOpenCOCFromContractRows As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aOpenInvoiceFromContractRows As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aOpenRegistryInvoiceFromContractRows As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aNewContractRows As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aBackToEditableSignedContract As DevExpress.ExpressApp.Actions.SimpleAction

    ''' <summary>
    ''' The fields below follow the same WithEvents pattern as the group above.
    ''' </summary>
    Friend WithEvents aModifyContractData As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aDescriptionSelect As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aMarkAsTerminating As DevExpress.ExpressApp.Actions.PopupWindowShowAction

    ''' <summary>
    ''' Runs the parameterless constructor first, then registers with the given container, which
    ''' disposes this controller along with itself; a Nothing container throws here.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Components are released only on explicit disposal (disposing True), never from a finalizer
    ''' path; the base Dispose is always called last.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class

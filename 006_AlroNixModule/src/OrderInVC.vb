' Provides the component-container plumbing for an XAF view controller and declares its
' popup-window and simple actions as WithEvents fields, so the controller's event handlers can
' bind to them through Handles clauses.
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule


Imports AlroNix.Module.Helpers
Imports AlroNix.Module.Helpers.SystemConst

Imports DevExpress.XtraPrinting
Imports System.ComponentModel



Imports DevExpress.ExpressApp.Layout
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Utils

Partial Public Class OrderInVC
    Inherits ViewController

    <DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As IContainer)
        ' Chains to the parameterless constructor before registering, so the controller is fully
        ' initialized when the container takes ownership and later disposes it.
        Me.New()
        Container.Add(Me)
    End Sub
    Private components As IContainer
    <DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on explicit disposal; a finalizer pass skips them,
        ' and the base class is always disposed.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub


    Friend WithEvents aOrderIn_InvoiceRowFinalize As PopupWindowShowAction

    Friend WithEvents aORI_Invoice_Popup_Description As PopupWindowShowAction
    Friend WithEvents aORI_Invoice_Popup_DescriptionHeader As PopupWindowShowAction
    Friend WithEvents aORI_OrderToSetCustomerOrder As PopupWindowShowAction
    Friend WithEvents aORI_OrderToIncoming As PopupWindowShowAction
    Friend WithEvents aOrderInInvoiceAdvanceAsk As PopupWindowShowAction
    Friend WithEvents aOrderInInvoiceAdvance As PopupWindowShowAction
    ''' <summary>
    ''' A SimpleAction executes directly, with no popup window to show or accept.
    ''' </summary>
    Friend WithEvents aORI_DeleteInvoiceProforma As SimpleAction
    Friend WithEvents aGenerateInvoiceFromOrderInFinal As PopupWindowShowAction
    Friend WithEvents aORI_RegenerateValues As PopupWindowShowAction
    Friend WithEvents aORI_RecalculateTotalBrutto As SimpleAction

    Private _getAlertFromOrderIn As String
End Class

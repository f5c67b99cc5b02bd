Partial Class ContractReceivablesVC
    Inherits DevExpress.ExpressApp.ViewController

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.aCreateInvoicefromContractRowsReceivables = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aCreateInvoicefromContractRowsReceivables
        '
        Me.aCreateInvoicefromContractRowsReceivables.AcceptButtonCaption = Nothing
        Me.aCreateInvoicefromContractRowsReceivables.CancelButtonCaption = Nothing
        Me.aCreateInvoicefromContractRowsReceivables.Caption = "Create Invoicefrom Contract Rows Receivables"
        Me.aCreateInvoicefromContractRowsReceivables.ConfirmationMessage = Nothing
        Me.aCreateInvoicefromContractRowsReceivables.Id = "aCreateInvoicefromContractRowsReceivables"
        Me.aCreateInvoicefromContractRowsReceivables.ImageName = Nothing
        Me.aCreateInvoicefromContractRowsReceivables.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aCreateInvoicefromContractRowsReceivables.Shortcut = Nothing
        Me.aCreateInvoicefromContractRowsReceivables.Tag = Nothing
        Me.aCreateInvoicefromContractRowsReceivables.TargetObjectsCriteria = Nothing
        Me.aCreateInvoicefromContractRowsReceivables.TargetViewId = Nothing
        Me.aCreateInvoicefromContractRowsReceivables.ToolTip = Nothing
        Me.aCreateInvoicefromContractRowsReceivables.TypeOfView = Nothing
    End Sub
    Friend WithEvents aCreateInvoicefromContractRowsReceivables As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class

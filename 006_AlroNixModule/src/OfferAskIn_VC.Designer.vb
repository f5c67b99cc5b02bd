Partial Class OfferAskIn_VC
    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        'Required for Windows.Forms Class Composition Designer support
        Me.components = New System.ComponentModel.Container
        Me.aOfferAskInRowsAddOperations = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aOfferAskInCreateOfferAskOutFromCustomers = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aOfferAskInRowsAddOperations
        '
        Me.aOfferAskInRowsAddOperations.AcceptButtonCaption = Nothing
        Me.aOfferAskInRowsAddOperations.CancelButtonCaption = Nothing
        Me.aOfferAskInRowsAddOperations.Caption = "aOfferAskInRowsAddOperations"
        Me.aOfferAskInRowsAddOperations.ConfirmationMessage = Nothing
        Me.aOfferAskInRowsAddOperations.Id = "aOfferAskInRowsAddOperations"
        Me.aOfferAskInRowsAddOperations.ImageName = Nothing
        Me.aOfferAskInRowsAddOperations.Shortcut = Nothing
        Me.aOfferAskInRowsAddOperations.Tag = Nothing
        Me.aOfferAskInRowsAddOperations.TargetObjectsCriteria = Nothing
        Me.aOfferAskInRowsAddOperations.TargetObjectType = GetType(AlroNix.[Module].OfferAskInRows)
        Me.aOfferAskInRowsAddOperations.TargetViewId = ""
        Me.aOfferAskInRowsAddOperations.ToolTip = Nothing
        Me.aOfferAskInRowsAddOperations.TypeOfView = GetType(DevExpress.ExpressApp.View)
        '
        'aOfferAskInCreateOfferAskOutFromCustomers
        '
        Me.aOfferAskInCreateOfferAskOutFromCustomers.AcceptButtonCaption = Nothing
        Me.aOfferAskInCreateOfferAskOutFromCustomers.CancelButtonCaption = Nothing
        Me.aOfferAskInCreateOfferAskOutFromCustomers.Caption = "aOfferAskInCreateOfferAskOutFromCustomers"
        Me.aOfferAskInCreateOfferAskOutFromCustomers.ConfirmationMessage = Nothing
        Me.aOfferAskInCreateOfferAskOutFromCustomers.Id = "aOfferAskInCreateOfferAskOutFromCustomers"
        Me.aOfferAskInCreateOfferAskOutFromCustomers.ImageName = Nothing
        Me.aOfferAskInCreateOfferAskOutFromCustomers.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aOfferAskInCreateOfferAskOutFromCustomers.Shortcut = Nothing
        Me.aOfferAskInCreateOfferAskOutFromCustomers.Tag = Nothing
        Me.aOfferAskInCreateOfferAskOutFromCustomers.TargetObjectsCriteria = Nothing
        Me.aOfferAskInCreateOfferAskOutFromCustomers.TargetObjectType = GetType(AlroNix.[Module].OfferAskInRows)
        Me.aOfferAskInCreateOfferAskOutFromCustomers.TargetViewId = "OfferAskIn_OfferAskInRows_ListView"
        Me.aOfferAskInCreateOfferAskOutFromCustomers.ToolTip = Nothing
        Me.aOfferAskInCreateOfferAskOutFromCustomers.TypeOfView = GetType(DevExpress.ExpressApp.View)

    End Sub
    Friend WithEvents aOfferAskInRowsAddOperations As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aOfferAskInCreateOfferAskOutFromCustomers As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class

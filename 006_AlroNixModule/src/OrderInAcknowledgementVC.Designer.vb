<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OrderInAcknowledgementVC
    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aCreateAcknowledgementFromOrderIn = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aCreateContractsFromAcknowledgement = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aAcknowledgementRows_Up = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aAcknowledgementRows_Down = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aCreateAcknowledgementFromOrderIn
        '
        Me.aCreateAcknowledgementFromOrderIn.AcceptButtonCaption = Nothing
        Me.aCreateAcknowledgementFromOrderIn.CancelButtonCaption = Nothing
        Me.aCreateAcknowledgementFromOrderIn.Caption = "Create Acknowledgement From Order In"
        Me.aCreateAcknowledgementFromOrderIn.Category = "aCreateAcknowledgementFromOrderIn"
        Me.aCreateAcknowledgementFromOrderIn.ConfirmationMessage = "Do you want to execute?"
        Me.aCreateAcknowledgementFromOrderIn.Id = "aCreateAcknowledgementFromOrderIn"
        Me.aCreateAcknowledgementFromOrderIn.ImageName = "document_check"
        Me.aCreateAcknowledgementFromOrderIn.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aCreateAcknowledgementFromOrderIn.Shortcut = Nothing
        Me.aCreateAcknowledgementFromOrderIn.Tag = Nothing
        Me.aCreateAcknowledgementFromOrderIn.TargetObjectsCriteria = Nothing
        Me.aCreateAcknowledgementFromOrderIn.TargetViewId = "OrderInHeader_DetailView"
        Me.aCreateAcknowledgementFromOrderIn.ToolTip = Nothing
        Me.aCreateAcknowledgementFromOrderIn.TypeOfView = Nothing
        '
        'aCreateContractsFromAcknowledgement
        '
        Me.aCreateContractsFromAcknowledgement.AcceptButtonCaption = Nothing
        Me.aCreateContractsFromAcknowledgement.CancelButtonCaption = Nothing
        Me.aCreateContractsFromAcknowledgement.Caption = "Create Contracts From Acknowledgement"
        Me.aCreateContractsFromAcknowledgement.Category = "aCreateContractsFromAcknowledgement"
        Me.aCreateContractsFromAcknowledgement.ConfirmationMessage = "Do you want to execute?"
        Me.aCreateContractsFromAcknowledgement.Id = "aCreateContractsFromAcknowledgement"
        Me.aCreateContractsFromAcknowledgement.ImageName = Nothing
        Me.aCreateContractsFromAcknowledgement.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aCreateContractsFromAcknowledgement.Shortcut = Nothing
        Me.aCreateContractsFromAcknowledgement.Tag = Nothing
        Me.aCreateContractsFromAcknowledgement.TargetObjectsCriteria = Nothing
        Me.aCreateContractsFromAcknowledgement.TargetViewId = "OrderInHeader_OrderInAcknowledgementHeader_ListView"
        Me.aCreateContractsFromAcknowledgement.ToolTip = Nothing
        Me.aCreateContractsFromAcknowledgement.TypeOfView = Nothing
        '
        'aAcknowledgementRows_Up
        '
        Me.aAcknowledgementRows_Up.Caption = "aAcknowledgementRows_Up"
        Me.aAcknowledgementRows_Up.ConfirmationMessage = Nothing
        Me.aAcknowledgementRows_Up.Id = "aAcknowledgementRows_Up"
        Me.aAcknowledgementRows_Up.ImageName = Nothing
        Me.aAcknowledgementRows_Up.Shortcut = Nothing
        Me.aAcknowledgementRows_Up.Tag = Nothing
        Me.aAcknowledgementRows_Up.TargetObjectsCriteria = Nothing
        Me.aAcknowledgementRows_Up.TargetObjectType = GetType(AlroNix.Module.OrderInAcknowledgementRows)
        Me.aAcknowledgementRows_Up.TargetViewId = Nothing
        Me.aAcknowledgementRows_Up.ToolTip = Nothing
        Me.aAcknowledgementRows_Up.TypeOfView = Nothing
        '
        'aAcknowledgementRows_Down
        '
        Me.aAcknowledgementRows_Down.Caption = "aAcknowledgementRows_Down"
        Me.aAcknowledgementRows_Down.ConfirmationMessage = Nothing
        Me.aAcknowledgementRows_Down.Id = "aAcknowledgementRows_Down"
        Me.aAcknowledgementRows_Down.ImageName = Nothing
        Me.aAcknowledgementRows_Down.Shortcut = Nothing
        Me.aAcknowledgementRows_Down.Tag = Nothing
        Me.aAcknowledgementRows_Down.TargetObjectsCriteria = Nothing
        Me.aAcknowledgementRows_Down.TargetObjectType = GetType(AlroNix.Module.OrderInAcknowledgementRows)
        Me.aAcknowledgementRows_Down.TargetViewId = Nothing
        Me.aAcknowledgementRows_Down.ToolTip = Nothing
        Me.aAcknowledgementRows_Down.TypeOfView = Nothing

    End Sub
    Friend WithEvents aCreateAcknowledgementFromOrderIn As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCreateContractsFromAcknowledgement As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aAcknowledgementRows_Up As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aAcknowledgementRows_Down As DevExpress.ExpressApp.Actions.SimpleAction
End Class

Imports System
Imports DevExpress.XtraEditors.DXErrorProvider
Partial Class PricingActionVC
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aGeneratePricingAction = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aSetPricingActionGroups = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aViewStorageMoveInfo_PricingActionRows = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aGeneratePricingAction
        '
        Me.aGeneratePricingAction.Caption = "aGenerate Pricing Action"
        Me.aGeneratePricingAction.ConfirmationMessage = Nothing
        Me.aGeneratePricingAction.Id = "aGeneratePricingAction"
        Me.aGeneratePricingAction.ImageName = Nothing
        Me.aGeneratePricingAction.Shortcut = Nothing
        Me.aGeneratePricingAction.Tag = Nothing
        Me.aGeneratePricingAction.TargetObjectsCriteria = Nothing
        Me.aGeneratePricingAction.TargetObjectType = GetType(AlroNix.[Module].PricingActionHeader)
        Me.aGeneratePricingAction.TargetViewId = Nothing
        Me.aGeneratePricingAction.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aGeneratePricingAction.ToolTip = Nothing
        Me.aGeneratePricingAction.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aSetPricingActionGroups
        '
        Me.aSetPricingActionGroups.AcceptButtonCaption = Nothing
        Me.aSetPricingActionGroups.CancelButtonCaption = Nothing
        Me.aSetPricingActionGroups.Caption = "aSetPricingActionGroups"
        Me.aSetPricingActionGroups.Category = "Edit"
        Me.aSetPricingActionGroups.ConfirmationMessage = Nothing
        Me.aSetPricingActionGroups.Id = "aSetPricingActionGroups"
        Me.aSetPricingActionGroups.ImageName = Nothing
        Me.aSetPricingActionGroups.Shortcut = Nothing
        Me.aSetPricingActionGroups.Tag = Nothing
        Me.aSetPricingActionGroups.TargetObjectsCriteria = Nothing
        Me.aSetPricingActionGroups.TargetObjectType = GetType(AlroNix.[Module].PricingActionRows)
        Me.aSetPricingActionGroups.TargetViewId = Nothing
        Me.aSetPricingActionGroups.ToolTip = Nothing
        Me.aSetPricingActionGroups.TypeOfView = Nothing
        '
        'aViewStorageMoveInfo_PricingActionRows
        '
        Me.aViewStorageMoveInfo_PricingActionRows.Caption = "aViewStorageMoveInfo_PricingActionRows"
        Me.aViewStorageMoveInfo_PricingActionRows.ConfirmationMessage = Nothing
        Me.aViewStorageMoveInfo_PricingActionRows.Id = "aViewStorageMoveInfo_PricingActionRows"
        Me.aViewStorageMoveInfo_PricingActionRows.ImageName = Nothing
        Me.aViewStorageMoveInfo_PricingActionRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewStorageMoveInfo_PricingActionRows.Shortcut = Nothing
        Me.aViewStorageMoveInfo_PricingActionRows.Tag = Nothing
        Me.aViewStorageMoveInfo_PricingActionRows.TargetObjectsCriteria = Nothing
        Me.aViewStorageMoveInfo_PricingActionRows.TargetObjectType = GetType(AlroNix.[Module].PricingActionRows)
        Me.aViewStorageMoveInfo_PricingActionRows.TargetViewId = Nothing
        Me.aViewStorageMoveInfo_PricingActionRows.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aViewStorageMoveInfo_PricingActionRows.ToolTip = Nothing
        Me.aViewStorageMoveInfo_PricingActionRows.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
    End Sub
    Friend WithEvents aGeneratePricingAction As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aSetPricingActionGroups As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aViewStorageMoveInfo_PricingActionRows As DevExpress.ExpressApp.Actions.SimpleAction
End Class

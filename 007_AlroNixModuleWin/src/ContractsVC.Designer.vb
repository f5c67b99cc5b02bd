Partial Class ContractsVC
    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Component Designer generated code"

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.aContractsRTFRestoreTemplate = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aContractsRTFReplaceValue = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aContractsTemplateRTFSelectField = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aInsertRTFTextContracts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aContractsRTFRestoreTemplate
        '
        Me.aContractsRTFRestoreTemplate.Caption = "aContracts RTFRestore Template"
        Me.aContractsRTFRestoreTemplate.Category = "aContractsRTFRestoreTemplate"
        Me.aContractsRTFRestoreTemplate.ConfirmationMessage = Nothing
        Me.aContractsRTFRestoreTemplate.Id = "aContractsRTFRestoreTemplate"
        Me.aContractsRTFRestoreTemplate.ImageName = Nothing
        Me.aContractsRTFRestoreTemplate.Shortcut = Nothing
        Me.aContractsRTFRestoreTemplate.Tag = Nothing
        Me.aContractsRTFRestoreTemplate.TargetObjectsCriteria = Nothing
        Me.aContractsRTFRestoreTemplate.TargetObjectType = GetType(AlroNix.Module.Contracts)
        Me.aContractsRTFRestoreTemplate.TargetViewId = Nothing
        Me.aContractsRTFRestoreTemplate.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aContractsRTFRestoreTemplate.ToolTip = Nothing
        Me.aContractsRTFRestoreTemplate.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aContractsRTFReplaceValue
        '
        Me.aContractsRTFReplaceValue.Caption = "aContracts RTFReplace Value"
        Me.aContractsRTFReplaceValue.Category = "aContractsRTFReplaceValue"
        Me.aContractsRTFReplaceValue.ConfirmationMessage = Nothing
        Me.aContractsRTFReplaceValue.Id = "aContractsRTFReplaceValue"
        Me.aContractsRTFReplaceValue.ImageName = Nothing
        Me.aContractsRTFReplaceValue.Shortcut = Nothing
        Me.aContractsRTFReplaceValue.Tag = Nothing
        Me.aContractsRTFReplaceValue.TargetObjectsCriteria = Nothing
        Me.aContractsRTFReplaceValue.TargetObjectType = GetType(AlroNix.Module.Contracts)
        Me.aContractsRTFReplaceValue.TargetViewId = Nothing
        Me.aContractsRTFReplaceValue.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aContractsRTFReplaceValue.ToolTip = Nothing
        Me.aContractsRTFReplaceValue.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aContractsTemplateRTFSelectField
        '
        Me.aContractsTemplateRTFSelectField.AcceptButtonCaption = Nothing
        Me.aContractsTemplateRTFSelectField.CancelButtonCaption = Nothing
        Me.aContractsTemplateRTFSelectField.Caption = "aContracts Template RTFSelect Field"
        Me.aContractsTemplateRTFSelectField.Category = "aContractsTemplateRTFSelectField"
        Me.aContractsTemplateRTFSelectField.ConfirmationMessage = Nothing
        Me.aContractsTemplateRTFSelectField.Id = "aContractsTemplateRTFSelectField"
        Me.aContractsTemplateRTFSelectField.ImageName = Nothing
        Me.aContractsTemplateRTFSelectField.Shortcut = Nothing
        Me.aContractsTemplateRTFSelectField.Tag = Nothing
        Me.aContractsTemplateRTFSelectField.TargetObjectsCriteria = Nothing
        Me.aContractsTemplateRTFSelectField.TargetObjectType = GetType(AlroNix.Module.ContractTemplate)
        Me.aContractsTemplateRTFSelectField.TargetViewId = Nothing
        Me.aContractsTemplateRTFSelectField.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aContractsTemplateRTFSelectField.ToolTip = Nothing
        Me.aContractsTemplateRTFSelectField.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aInsertRTFTextContracts
        '
        Me.aInsertRTFTextContracts.Caption = "aInsert RTFText Contracts"
        Me.aInsertRTFTextContracts.Category = "aInsertRTFTextContracts"
        Me.aInsertRTFTextContracts.ConfirmationMessage = Nothing
        Me.aInsertRTFTextContracts.Id = "aInsertRTFTextContracts"
        Me.aInsertRTFTextContracts.ImageName = Nothing
        Me.aInsertRTFTextContracts.Shortcut = Nothing
        Me.aInsertRTFTextContracts.Tag = Nothing
        Me.aInsertRTFTextContracts.TargetObjectsCriteria = Nothing
        Me.aInsertRTFTextContracts.TargetObjectType = GetType(AlroNix.Module.Contracts)
        Me.aInsertRTFTextContracts.TargetViewId = Nothing
        Me.aInsertRTFTextContracts.ToolTip = Nothing
        Me.aInsertRTFTextContracts.TypeOfView = Nothing
        '
        'ContractsVC
        '

    End Sub

    Friend WithEvents aContractsRTFRestoreTemplate As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aContractsRTFReplaceValue As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aContractsTemplateRTFSelectField As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aInsertRTFTextContracts As DevExpress.ExpressApp.Actions.SimpleAction

#End Region

End Class

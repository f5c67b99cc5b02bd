<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImmovablesCostRecordExcelVC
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

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aCreateContractRows_Costs = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aRemoveContractRows_Costs = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aImportImmovables = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aCreateContractRows_Costs_FromContract = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aCreateContractRows_Costs
        '
        Me.aCreateContractRows_Costs.Caption = "aCreateContractRows_Costs"
        Me.aCreateContractRows_Costs.ConfirmationMessage = Nothing
        Me.aCreateContractRows_Costs.Id = "aCreateContractRows_Costs"
        Me.aCreateContractRows_Costs.ImageName = Nothing
        Me.aCreateContractRows_Costs.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aCreateContractRows_Costs.Shortcut = Nothing
        Me.aCreateContractRows_Costs.Tag = Nothing
        Me.aCreateContractRows_Costs.TargetObjectsCriteria = Nothing
        Me.aCreateContractRows_Costs.TargetObjectType = GetType(AlroNix.Module.ImmovablesCostRecordEvents)
        Me.aCreateContractRows_Costs.TargetViewId = ""
        Me.aCreateContractRows_Costs.ToolTip = Nothing
        Me.aCreateContractRows_Costs.TypeOfView = Nothing
        '
        'aRemoveContractRows_Costs
        '
        Me.aRemoveContractRows_Costs.Caption = "aRemoveContractRows_Costs"
        Me.aRemoveContractRows_Costs.ConfirmationMessage = Nothing
        Me.aRemoveContractRows_Costs.Id = "aRemoveContractRows_Costs"
        Me.aRemoveContractRows_Costs.ImageName = Nothing
        Me.aRemoveContractRows_Costs.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aRemoveContractRows_Costs.Shortcut = Nothing
        Me.aRemoveContractRows_Costs.Tag = Nothing
        Me.aRemoveContractRows_Costs.TargetObjectsCriteria = Nothing
        Me.aRemoveContractRows_Costs.TargetObjectType = GetType(AlroNix.Module.ImmovablesCostRecordEvents)
        Me.aRemoveContractRows_Costs.TargetViewId = ""
        Me.aRemoveContractRows_Costs.ToolTip = Nothing
        Me.aRemoveContractRows_Costs.TypeOfView = Nothing
        '
        'aImportImmovables
        '
        Me.aImportImmovables.AcceptButtonCaption = Nothing
        Me.aImportImmovables.CancelButtonCaption = Nothing
        Me.aImportImmovables.Caption = "aImport Immovables"
        Me.aImportImmovables.ConfirmationMessage = Nothing
        Me.aImportImmovables.Id = "aImportImmovables"
        Me.aImportImmovables.ImageName = Nothing
        Me.aImportImmovables.Shortcut = Nothing
        Me.aImportImmovables.Tag = Nothing
        Me.aImportImmovables.TargetObjectsCriteria = Nothing
        Me.aImportImmovables.TargetObjectType = GetType(AlroNix.Module.ImmovablesCostRecordExcelImmovables)
        Me.aImportImmovables.TargetViewId = Nothing
        Me.aImportImmovables.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aImportImmovables.ToolTip = Nothing
        Me.aImportImmovables.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'aCreateContractRows_Costs_FromContract
        '
        Me.aCreateContractRows_Costs_FromContract.AcceptButtonCaption = Nothing
        Me.aCreateContractRows_Costs_FromContract.CancelButtonCaption = Nothing
        Me.aCreateContractRows_Costs_FromContract.Caption = "aCreateContractRows_Costs_FromContract"
        Me.aCreateContractRows_Costs_FromContract.ConfirmationMessage = Nothing
        Me.aCreateContractRows_Costs_FromContract.Id = "aCreateContractRows_Costs_FromContract"
        Me.aCreateContractRows_Costs_FromContract.ImageName = Nothing
        Me.aCreateContractRows_Costs_FromContract.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aCreateContractRows_Costs_FromContract.Shortcut = Nothing
        Me.aCreateContractRows_Costs_FromContract.Tag = Nothing
        Me.aCreateContractRows_Costs_FromContract.TargetObjectsCriteria = Nothing
        Me.aCreateContractRows_Costs_FromContract.TargetObjectType = GetType(AlroNix.Module.ImmovablesCostRecordEvents)
        Me.aCreateContractRows_Costs_FromContract.TargetViewId = Nothing
        Me.aCreateContractRows_Costs_FromContract.ToolTip = Nothing
        Me.aCreateContractRows_Costs_FromContract.TypeOfView = Nothing

    End Sub
    Friend WithEvents aCreateContractRows_Costs As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aRemoveContractRows_Costs As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aImportImmovables As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCreateContractRows_Costs_FromContract As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class

Partial Class BankVC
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
    'You can modify it using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aSaveElectraDEV = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aSaveElectraHUF = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aBackFromPackage = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewRegistry = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aBankDivide = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aBankMerge = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewAttachments_Bank = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aBankPrepareName = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aBankNoTransfer = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aViewPDCI_Bank = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aSaveElectraDEV
        '
        Me.aSaveElectraDEV.AcceptButtonCaption = Nothing
        Me.aSaveElectraDEV.CancelButtonCaption = Nothing
        Me.aSaveElectraDEV.Caption = "Save electra format DEV"
        Me.aSaveElectraDEV.Id = "aSaveElectraDEV"
        Me.aSaveElectraDEV.ImageName = "Action_Export_ToText"
        Me.aSaveElectraDEV.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aSaveElectraDEV.Shortcut = Nothing
        Me.aSaveElectraDEV.Tag = Nothing
        Me.aSaveElectraDEV.TargetObjectsCriteria = Nothing
        Me.aSaveElectraDEV.TargetViewId = "RegistryBankTransfer_ListView_Not_Transfered"
        Me.aSaveElectraDEV.ToolTip = Nothing
        Me.aSaveElectraDEV.TypeOfView = Nothing
        '
        'aSaveElectraHUF
        '
        Me.aSaveElectraHUF.AcceptButtonCaption = Nothing
        Me.aSaveElectraHUF.CancelButtonCaption = Nothing
        Me.aSaveElectraHUF.Caption = "Save electra format HUF"
        Me.aSaveElectraHUF.Id = "aSaveElectraHUF"
        Me.aSaveElectraHUF.ImageName = "Action_Export_ToText"
        Me.aSaveElectraHUF.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aSaveElectraHUF.Shortcut = Nothing
        Me.aSaveElectraHUF.Tag = Nothing
        Me.aSaveElectraHUF.TargetObjectsCriteria = Nothing
        Me.aSaveElectraHUF.TargetViewId = "RegistryBankTransfer_ListView_Not_Transfered"
        Me.aSaveElectraHUF.ToolTip = Nothing
        Me.aSaveElectraHUF.TypeOfView = Nothing
        '
        'aBackFromPackage
        '
        Me.aBackFromPackage.Caption = "Back From Package"
        Me.aBackFromPackage.ConfirmationMessage = "Do you want to execute command ?"
        Me.aBackFromPackage.Id = "aBackFromPackage"
        Me.aBackFromPackage.ImageName = "import1"
        Me.aBackFromPackage.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aBackFromPackage.Shortcut = Nothing
        Me.aBackFromPackage.Tag = Nothing
        Me.aBackFromPackage.TargetObjectsCriteria = Nothing
        Me.aBackFromPackage.TargetViewId = "RegistryBankTransfer_ListView_Transfered"
        Me.aBackFromPackage.ToolTip = Nothing
        Me.aBackFromPackage.TypeOfView = Nothing
        '
        'aViewRegistry
        '
        Me.aViewRegistry.Caption = "View registry"
        Me.aViewRegistry.Category = "View"
        Me.aViewRegistry.ConfirmationMessage = Nothing
        Me.aViewRegistry.Id = "aViewRegistry"
        Me.aViewRegistry.ImageName = "document_pinned"
        Me.aViewRegistry.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewRegistry.Shortcut = Nothing
        Me.aViewRegistry.Tag = Nothing
        Me.aViewRegistry.TargetObjectsCriteria = Nothing
        Me.aViewRegistry.TargetViewId = ""
        Me.aViewRegistry.ToolTip = Nothing
        Me.aViewRegistry.TypeOfView = Nothing
        '
        'aBankDivide
        '
        Me.aBankDivide.AcceptButtonCaption = Nothing
        Me.aBankDivide.CancelButtonCaption = Nothing
        Me.aBankDivide.Caption = "Divide rows"
        Me.aBankDivide.Category = "RecordEdit"
        Me.aBankDivide.ConfirmationMessage = Nothing
        Me.aBankDivide.Id = "aBankDivide"
        Me.aBankDivide.ImageName = "row_add_after"
        Me.aBankDivide.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aBankDivide.Shortcut = Nothing
        Me.aBankDivide.Tag = Nothing
        Me.aBankDivide.TargetObjectsCriteria = Nothing
        Me.aBankDivide.TargetViewId = "RegistryBankTransfer_ListView_Not_Transfered"
        Me.aBankDivide.ToolTip = Nothing
        Me.aBankDivide.TypeOfView = Nothing
        '
        'aBankMerge
        '
        Me.aBankMerge.Caption = "Merge rows"
        Me.aBankMerge.Category = "RecordEdit"
        Me.aBankMerge.ConfirmationMessage = "Do you want to merge the selected rows ?"
        Me.aBankMerge.Id = "aBankMerge"
        Me.aBankMerge.ImageName = "row_delete"
        Me.aBankMerge.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aBankMerge.Shortcut = Nothing
        Me.aBankMerge.Tag = Nothing
        Me.aBankMerge.TargetObjectsCriteria = Nothing
        Me.aBankMerge.TargetViewId = "RegistryBankTransfer_ListView_Not_Transfered"
        Me.aBankMerge.ToolTip = Nothing
        Me.aBankMerge.TypeOfView = Nothing
        '
        'aViewAttachments_Bank
        '
        Me.aViewAttachments_Bank.Caption = "View attachments"
        Me.aViewAttachments_Bank.ConfirmationMessage = Nothing
        Me.aViewAttachments_Bank.Id = "aViewAttachments_Bank"
        Me.aViewAttachments_Bank.ImageName = "printer_view"
        Me.aViewAttachments_Bank.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewAttachments_Bank.Shortcut = Nothing
        Me.aViewAttachments_Bank.Tag = Nothing
        Me.aViewAttachments_Bank.TargetObjectsCriteria = Nothing
        Me.aViewAttachments_Bank.TargetViewId = ""
        Me.aViewAttachments_Bank.ToolTip = Nothing
        Me.aViewAttachments_Bank.TypeOfView = Nothing
        '
        'aBankPrepareName
        '
        Me.aBankPrepareName.AcceptButtonCaption = Nothing
        Me.aBankPrepareName.CancelButtonCaption = Nothing
        Me.aBankPrepareName.Caption = "Prepare rows"
        Me.aBankPrepareName.Category = "RecordEdit"
        Me.aBankPrepareName.ConfirmationMessage = Nothing
        Me.aBankPrepareName.Id = "aBankPrepareName"
        Me.aBankPrepareName.ImageName = "BO_List"
        Me.aBankPrepareName.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aBankPrepareName.Shortcut = Nothing
        Me.aBankPrepareName.Tag = Nothing
        Me.aBankPrepareName.TargetObjectsCriteria = Nothing
        Me.aBankPrepareName.TargetViewId = "RegistryBankTransfer_ListView_Not_Transfered"
        Me.aBankPrepareName.ToolTip = Nothing
        Me.aBankPrepareName.TypeOfView = Nothing
        '
        'aBankNoTransfer
        '
        Me.aBankNoTransfer.AcceptButtonCaption = Nothing
        Me.aBankNoTransfer.CancelButtonCaption = Nothing
        Me.aBankNoTransfer.Caption = "No transfer"
        Me.aBankNoTransfer.ConfirmationMessage = "Do you want to execute command ?"
        Me.aBankNoTransfer.Id = "aBankNoTransfer"
        Me.aBankNoTransfer.ImageName = Nothing
        Me.aBankNoTransfer.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aBankNoTransfer.Shortcut = Nothing
        Me.aBankNoTransfer.Tag = Nothing
        Me.aBankNoTransfer.TargetObjectsCriteria = Nothing
        Me.aBankNoTransfer.TargetViewId = "RegistryBankTransfer_ListView_Not_Transfered"
        Me.aBankNoTransfer.ToolTip = Nothing
        Me.aBankNoTransfer.TypeOfView = Nothing
        '
        'aViewPDCI_Bank
        '
        Me.aViewPDCI_Bank.Caption = "View PDCI"
        Me.aViewPDCI_Bank.Category = "View"
        Me.aViewPDCI_Bank.ConfirmationMessage = Nothing
        Me.aViewPDCI_Bank.Id = "aViewPDCI_Bank"
        Me.aViewPDCI_Bank.ImageName = Nothing
        Me.aViewPDCI_Bank.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewPDCI_Bank.Shortcut = Nothing
        Me.aViewPDCI_Bank.Tag = Nothing
        Me.aViewPDCI_Bank.TargetObjectsCriteria = Nothing
        Me.aViewPDCI_Bank.TargetViewId = ""
        Me.aViewPDCI_Bank.ToolTip = Nothing
        Me.aViewPDCI_Bank.TypeOfView = Nothing

    End Sub

    Friend WithEvents aSaveElectraDEV As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aSaveElectraHUF As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aBackFromPackage As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewRegistry As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aBankDivide As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aBankMerge As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewAttachments_Bank As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aBankPrepareName As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aBankNoTransfer As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aViewPDCI_Bank As DevExpress.ExpressApp.Actions.SimpleAction
End Class

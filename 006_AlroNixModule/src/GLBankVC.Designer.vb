Partial Class GLBankVC
    Inherits DevExpress.ExpressApp.ViewController

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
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
        Me.aRecalculateBallance = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aFinalAndNew_GLBank = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aImportSavedBank = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aFinal_GLBank = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aToTable_GLBank = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGenerateGLBankRateDiff = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGLBankDivideRows = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aToTableD_GLBank = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aBackToRowEdit_GLBank = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aMakeEditable_GLBank = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aImportPCIGroupBank = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aPCICheckBankTransfer = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGetCurrencyRateBank = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aRecalculateBallance
        '
        Me.aRecalculateBallance.Caption = "Recalculate ballance"
        Me.aRecalculateBallance.ConfirmationMessage = Nothing
        Me.aRecalculateBallance.Id = "aRecalculateBallance"
        Me.aRecalculateBallance.ImageName = Nothing
        Me.aRecalculateBallance.Shortcut = Nothing
        Me.aRecalculateBallance.Tag = Nothing
        Me.aRecalculateBallance.TargetObjectsCriteria = Nothing
        Me.aRecalculateBallance.TargetObjectType = GetType(AlroNix.[Module].GLBank)
        Me.aRecalculateBallance.TargetViewId = Nothing
        Me.aRecalculateBallance.ToolTip = Nothing
        Me.aRecalculateBallance.TypeOfView = Nothing
        '
        'aFinalAndNew_GLBank
        '
        Me.aFinalAndNew_GLBank.Caption = "aFinalAndNew_GLBank"
        Me.aFinalAndNew_GLBank.Category = "ObjectsCreation"
        Me.aFinalAndNew_GLBank.ConfirmationMessage = Nothing
        Me.aFinalAndNew_GLBank.Id = "aFinalAndNew_GLBank"
        Me.aFinalAndNew_GLBank.ImageName = "MenuBar_SaveAndNew"
        Me.aFinalAndNew_GLBank.Shortcut = Nothing
        Me.aFinalAndNew_GLBank.Tag = Nothing
        Me.aFinalAndNew_GLBank.TargetObjectsCriteria = Nothing
        Me.aFinalAndNew_GLBank.TargetObjectType = GetType(AlroNix.[Module].GLBank)
        Me.aFinalAndNew_GLBank.TargetViewId = Nothing
        Me.aFinalAndNew_GLBank.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aFinalAndNew_GLBank.ToolTip = Nothing
        Me.aFinalAndNew_GLBank.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aImportSavedBank
        '
        Me.aImportSavedBank.AcceptButtonCaption = Nothing
        Me.aImportSavedBank.CancelButtonCaption = Nothing
        Me.aImportSavedBank.Caption = "Get exported "
        Me.aImportSavedBank.Category = "aImportSavedBank"
        Me.aImportSavedBank.ConfirmationMessage = Nothing
        Me.aImportSavedBank.Id = "aImportSavedBank"
        Me.aImportSavedBank.ImageName = Nothing
        Me.aImportSavedBank.Shortcut = Nothing
        Me.aImportSavedBank.Tag = Nothing
        Me.aImportSavedBank.TargetObjectsCriteria = Nothing
        Me.aImportSavedBank.TargetViewId = "GLBank_DetailView"
        Me.aImportSavedBank.ToolTip = Nothing
        Me.aImportSavedBank.TypeOfView = Nothing
        '
        'aFinal_GLBank
        '
        Me.aFinal_GLBank.Caption = "aFinal_GLBank"
        Me.aFinal_GLBank.Category = "ObjectsCreation"
        Me.aFinal_GLBank.ConfirmationMessage = Nothing
        Me.aFinal_GLBank.Id = "aFinal_GLBank"
        Me.aFinal_GLBank.ImageName = "MenuBar_SaveAndClose"
        Me.aFinal_GLBank.Shortcut = Nothing
        Me.aFinal_GLBank.Tag = Nothing
        Me.aFinal_GLBank.TargetObjectsCriteria = Nothing
        Me.aFinal_GLBank.TargetObjectType = GetType(AlroNix.[Module].GLBank)
        Me.aFinal_GLBank.TargetViewId = Nothing
        Me.aFinal_GLBank.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aFinal_GLBank.ToolTip = Nothing
        Me.aFinal_GLBank.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aToTable_GLBank
        '
        Me.aToTable_GLBank.Caption = "aToTable"
        Me.aToTable_GLBank.Category = "aToTable_GLBank"
        Me.aToTable_GLBank.ConfirmationMessage = Nothing
        Me.aToTable_GLBank.Id = "aToTable_GLBank"
        Me.aToTable_GLBank.ImageName = Nothing
        Me.aToTable_GLBank.Shortcut = Nothing
        Me.aToTable_GLBank.Tag = Nothing
        Me.aToTable_GLBank.TargetObjectsCriteria = Nothing
        Me.aToTable_GLBank.TargetObjectType = GetType(AlroNix.[Module].GLBank)
        Me.aToTable_GLBank.TargetViewId = ""
        Me.aToTable_GLBank.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aToTable_GLBank.ToolTip = Nothing
        Me.aToTable_GLBank.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aGenerateGLBankRateDiff
        '
        Me.aGenerateGLBankRateDiff.Caption = "Generate rate diff"
        Me.aGenerateGLBankRateDiff.Category = "ObjectsCreation"
        Me.aGenerateGLBankRateDiff.ConfirmationMessage = "Do you want to execute command ?"
        Me.aGenerateGLBankRateDiff.Id = "aGenerateGLBankRateDiff"
        Me.aGenerateGLBankRateDiff.ImageName = "money"
        Me.aGenerateGLBankRateDiff.Shortcut = Nothing
        Me.aGenerateGLBankRateDiff.Tag = Nothing
        Me.aGenerateGLBankRateDiff.TargetObjectsCriteria = Nothing
        Me.aGenerateGLBankRateDiff.TargetViewId = "GLBank_ListView"
        Me.aGenerateGLBankRateDiff.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aGenerateGLBankRateDiff.ToolTip = Nothing
        Me.aGenerateGLBankRateDiff.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'aGLBankDivideRows
        '
        Me.aGLBankDivideRows.AcceptButtonCaption = Nothing
        Me.aGLBankDivideRows.CancelButtonCaption = Nothing
        Me.aGLBankDivideRows.Caption = "Divide rows"
        Me.aGLBankDivideRows.ConfirmationMessage = Nothing
        Me.aGLBankDivideRows.Id = "aGLBankDivideRows"
        Me.aGLBankDivideRows.ImageName = "row_add_after"
        Me.aGLBankDivideRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aGLBankDivideRows.Shortcut = Nothing
        Me.aGLBankDivideRows.Tag = Nothing
        Me.aGLBankDivideRows.TargetObjectsCriteria = Nothing
        Me.aGLBankDivideRows.TargetViewId = "GLHeader_GLRows_ListView_Bank"
        Me.aGLBankDivideRows.ToolTip = Nothing
        Me.aGLBankDivideRows.TypeOfView = Nothing
        '
        'aToTableD_GLBank
        '
        Me.aToTableD_GLBank.Caption = "Delete row"
        Me.aToTableD_GLBank.Category = "aToTableD_GLBank"
        Me.aToTableD_GLBank.ConfirmationMessage = Nothing
        Me.aToTableD_GLBank.Id = "aToTableD_GLBank"
        Me.aToTableD_GLBank.ImageName = Nothing
        Me.aToTableD_GLBank.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aToTableD_GLBank.Shortcut = Nothing
        Me.aToTableD_GLBank.Tag = Nothing
        Me.aToTableD_GLBank.TargetObjectsCriteria = Nothing
        Me.aToTableD_GLBank.TargetViewId = "GLBank_DetailView"
        Me.aToTableD_GLBank.ToolTip = Nothing
        Me.aToTableD_GLBank.TypeOfView = Nothing
        '
        'aBackToRowEdit_GLBank
        '
        Me.aBackToRowEdit_GLBank.Caption = "Edit row"
        Me.aBackToRowEdit_GLBank.Category = "aBackToRowEdit_GLBank"
        Me.aBackToRowEdit_GLBank.ConfirmationMessage = Nothing
        Me.aBackToRowEdit_GLBank.Id = "aBackToRowEdit_GLBank"
        Me.aBackToRowEdit_GLBank.ImageName = Nothing
        Me.aBackToRowEdit_GLBank.Shortcut = Nothing
        Me.aBackToRowEdit_GLBank.Tag = Nothing
        Me.aBackToRowEdit_GLBank.TargetObjectsCriteria = Nothing
        Me.aBackToRowEdit_GLBank.TargetViewId = "GLBank_DetailView"
        Me.aBackToRowEdit_GLBank.ToolTip = Nothing
        Me.aBackToRowEdit_GLBank.TypeOfView = Nothing
        '
        'aMakeEditable_GLBank
        '
        Me.aMakeEditable_GLBank.Caption = "aMakeEditable_GLBank"
        Me.aMakeEditable_GLBank.Category = "ObjectsCreation"
        Me.aMakeEditable_GLBank.ConfirmationMessage = Nothing
        Me.aMakeEditable_GLBank.Id = "aMakeEditable_GLBank"
        Me.aMakeEditable_GLBank.ImageName = "Images.replace2.png"
        Me.aMakeEditable_GLBank.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aMakeEditable_GLBank.Shortcut = Nothing
        Me.aMakeEditable_GLBank.Tag = Nothing
        Me.aMakeEditable_GLBank.TargetObjectsCriteria = Nothing
        Me.aMakeEditable_GLBank.TargetViewId = Nothing
        Me.aMakeEditable_GLBank.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aMakeEditable_GLBank.ToolTip = Nothing
        Me.aMakeEditable_GLBank.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'aImportPCIGroupBank
        '
        Me.aImportPCIGroupBank.AcceptButtonCaption = Nothing
        Me.aImportPCIGroupBank.CancelButtonCaption = Nothing
        Me.aImportPCIGroupBank.Caption = "Get exported "
        Me.aImportPCIGroupBank.Category = "aImportPCIGroupBank"
        Me.aImportPCIGroupBank.ConfirmationMessage = Nothing
        Me.aImportPCIGroupBank.Id = "aImportPCIGroupBank"
        Me.aImportPCIGroupBank.ImageName = Nothing
        Me.aImportPCIGroupBank.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aImportPCIGroupBank.Shortcut = Nothing
        Me.aImportPCIGroupBank.Tag = Nothing
        Me.aImportPCIGroupBank.TargetObjectsCriteria = Nothing
        Me.aImportPCIGroupBank.TargetViewId = "GLBank_DetailView"
        Me.aImportPCIGroupBank.ToolTip = Nothing
        Me.aImportPCIGroupBank.TypeOfView = Nothing
        '
        'aPCICheckBankTransfer
        '
        Me.aPCICheckBankTransfer.Caption = "aPCICheck Bank Transfer"
        Me.aPCICheckBankTransfer.Category = "RecordEdit"
        Me.aPCICheckBankTransfer.ConfirmationMessage = Nothing
        Me.aPCICheckBankTransfer.Id = "aPCICheckBankTransfer"
        Me.aPCICheckBankTransfer.ImageName = Nothing
        Me.aPCICheckBankTransfer.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aPCICheckBankTransfer.Shortcut = Nothing
        Me.aPCICheckBankTransfer.Tag = Nothing
        Me.aPCICheckBankTransfer.TargetObjectsCriteria = Nothing
        Me.aPCICheckBankTransfer.TargetObjectType = GetType(AlroNix.[Module].RegistryBankTransferView)
        Me.aPCICheckBankTransfer.TargetViewId = Nothing
        Me.aPCICheckBankTransfer.ToolTip = Nothing
        Me.aPCICheckBankTransfer.TypeOfView = Nothing
        '
        'aGetCurrencyRateBank
        '
        Me.aGetCurrencyRateBank.Caption = "aGet Currency Rate Bank"
        Me.aGetCurrencyRateBank.Category = "aGetCurrencyRateBank"
        Me.aGetCurrencyRateBank.ConfirmationMessage = Nothing
        Me.aGetCurrencyRateBank.Id = "aGetCurrencyRateBank"
        Me.aGetCurrencyRateBank.ImageName = Nothing
        Me.aGetCurrencyRateBank.Shortcut = Nothing
        Me.aGetCurrencyRateBank.Tag = Nothing
        Me.aGetCurrencyRateBank.TargetObjectsCriteria = Nothing
        Me.aGetCurrencyRateBank.TargetObjectType = GetType(AlroNix.[Module].GLBank)
        Me.aGetCurrencyRateBank.TargetViewId = Nothing
        Me.aGetCurrencyRateBank.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aGetCurrencyRateBank.ToolTip = Nothing
        Me.aGetCurrencyRateBank.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)

    End Sub
    Friend WithEvents aRecalculateBallance As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFinalAndNew_GLBank As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aImportSavedBank As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aFinal_GLBank As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aToTable_GLBank As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGenerateGLBankRateDiff As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGLBankDivideRows As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aToTableD_GLBank As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aBackToRowEdit_GLBank As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aMakeEditable_GLBank As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aImportPCIGroupBank As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aPCICheckBankTransfer As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGetCurrencyRateBank As DevExpress.ExpressApp.Actions.SimpleAction
End Class

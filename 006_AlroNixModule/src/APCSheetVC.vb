Option Strict Off
Option Explicit On

Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.BaseImpl

Partial Public Class APCSheetVC
    Inherits ViewController

#Region " Component Designer generated code "

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aAPCSheetHeaderSetAPCStatus = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aCloneAPCSheet = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aPrintAPCSheet = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aAPCSheet_GeneratePDFOriginal = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aAPCSheetByProducts_New = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aAPCSheetByTerritorial_New = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aAPCSheetByProducts_Delete = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aAPCSheetByTerritorial_Delete = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aAPCSheetPresentation_New = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aAPCSheetByTerritorialNo_New = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aAPCSheetByTerritorialNo_Delete = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aAPCSheetHeaderCreate_Contracts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aAPCSheetByTerritorial_ChangeNo = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aAPCSheetByTerritorial_Change = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aAPCSheetByTerritorial_InvolvedOUT = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aAPCSheetByTerritorial_InvolvedIN = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aAPCSheetHeader_ReCalculate = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aAPCSheetHeader_CreateReviewSheet = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aAPCSheetHeader_OpenContract = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aAPCSheetHeader_CreateAPCSheetreviewHeader = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aAPCSheetHeader_OpenAPCSheetReviewHeader = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aAPCSheet_PSPH_Print = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aAPCSheet_PSPH_GeneratePDFFile = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aAPCSheetHeader_Clones = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aAPCSheetHeaderSetAPCStatus
        '
        Me.aAPCSheetHeaderSetAPCStatus.AcceptButtonCaption = Nothing
        Me.aAPCSheetHeaderSetAPCStatus.CancelButtonCaption = Nothing
        Me.aAPCSheetHeaderSetAPCStatus.Caption = "aAPCSheet Header Set APCStatus"
        Me.aAPCSheetHeaderSetAPCStatus.ConfirmationMessage = Nothing
        Me.aAPCSheetHeaderSetAPCStatus.Id = "aAPCSheetHeaderSetAPCStatus"
        Me.aAPCSheetHeaderSetAPCStatus.ImageName = Nothing
        Me.aAPCSheetHeaderSetAPCStatus.Shortcut = Nothing
        Me.aAPCSheetHeaderSetAPCStatus.Tag = Nothing
        Me.aAPCSheetHeaderSetAPCStatus.TargetObjectsCriteria = Nothing
        Me.aAPCSheetHeaderSetAPCStatus.TargetViewId = "APCSheetHeader_DetailView"
        Me.aAPCSheetHeaderSetAPCStatus.ToolTip = Nothing
        Me.aAPCSheetHeaderSetAPCStatus.TypeOfView = Nothing
        '
        'aCloneAPCSheet
        '
        Me.aCloneAPCSheet.Caption = "aClone APCSheet"
        Me.aCloneAPCSheet.Category = "ObjectsCreation"
        Me.aCloneAPCSheet.ConfirmationMessage = Nothing
        Me.aCloneAPCSheet.Id = "aCloneAPCSheet"
        Me.aCloneAPCSheet.ImageName = Nothing
        Me.aCloneAPCSheet.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aCloneAPCSheet.Shortcut = Nothing
        Me.aCloneAPCSheet.Tag = Nothing
        Me.aCloneAPCSheet.TargetObjectsCriteria = Nothing
        Me.aCloneAPCSheet.TargetObjectType = GetType(APCSheetHeader)
        Me.aCloneAPCSheet.TargetViewId = Nothing
        Me.aCloneAPCSheet.ToolTip = Nothing
        Me.aCloneAPCSheet.TypeOfView = Nothing
        '
        'aPrintAPCSheet
        '
        Me.aPrintAPCSheet.Caption = "aPrint APCSheet"
        Me.aPrintAPCSheet.Category = "View"
        Me.aPrintAPCSheet.ConfirmationMessage = Nothing
        Me.aPrintAPCSheet.Id = "aPrintAPCSheet"
        Me.aPrintAPCSheet.ImageName = Nothing
        Me.aPrintAPCSheet.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aPrintAPCSheet.Shortcut = Nothing
        Me.aPrintAPCSheet.Tag = Nothing
        Me.aPrintAPCSheet.TargetObjectsCriteria = Nothing
        Me.aPrintAPCSheet.TargetObjectType = GetType(APCSheetHeader)
        Me.aPrintAPCSheet.TargetViewId = Nothing
        Me.aPrintAPCSheet.ToolTip = Nothing
        Me.aPrintAPCSheet.TypeOfView = Nothing
        '
        'aAPCSheet_GeneratePDFOriginal
        '
        Me.aAPCSheet_GeneratePDFOriginal.Caption = "aAPCSheet_GeneratePDFOriginal"
        Me.aAPCSheet_GeneratePDFOriginal.Category = "View"
        Me.aAPCSheet_GeneratePDFOriginal.ConfirmationMessage = Nothing
        Me.aAPCSheet_GeneratePDFOriginal.Id = "aAPCSheet_GeneratePDFOriginal"
        Me.aAPCSheet_GeneratePDFOriginal.ImageName = Nothing
        Me.aAPCSheet_GeneratePDFOriginal.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aAPCSheet_GeneratePDFOriginal.Shortcut = Nothing
        Me.aAPCSheet_GeneratePDFOriginal.Tag = Nothing
        Me.aAPCSheet_GeneratePDFOriginal.TargetObjectsCriteria = Nothing
        Me.aAPCSheet_GeneratePDFOriginal.TargetObjectType = GetType(APCSheetHeader)
        Me.aAPCSheet_GeneratePDFOriginal.TargetViewId = Nothing
        Me.aAPCSheet_GeneratePDFOriginal.ToolTip = Nothing
        Me.aAPCSheet_GeneratePDFOriginal.TypeOfView = Nothing
        '
        'aAPCSheetByProducts_New
        '
        Me.aAPCSheetByProducts_New.AcceptButtonCaption = Nothing
        Me.aAPCSheetByProducts_New.CancelButtonCaption = Nothing
        Me.aAPCSheetByProducts_New.Caption = "aAPCSheetByProducts_New"
        Me.aAPCSheetByProducts_New.Category = "ObjectsCreation"
        Me.aAPCSheetByProducts_New.ConfirmationMessage = Nothing
        Me.aAPCSheetByProducts_New.Id = "aAPCSheetByProducts_New"
        Me.aAPCSheetByProducts_New.ImageName = Nothing
        Me.aAPCSheetByProducts_New.Shortcut = Nothing
        Me.aAPCSheetByProducts_New.Tag = Nothing
        Me.aAPCSheetByProducts_New.TargetObjectsCriteria = Nothing
        Me.aAPCSheetByProducts_New.TargetObjectType = GetType(APCSheetByProducts)
        Me.aAPCSheetByProducts_New.TargetViewId = "APCSheetHeader_APCSheetByProducts_ListView"
        Me.aAPCSheetByProducts_New.ToolTip = Nothing
        Me.aAPCSheetByProducts_New.TypeOfView = Nothing
        '
        'aAPCSheetByTerritorial_New
        '
        Me.aAPCSheetByTerritorial_New.AcceptButtonCaption = Nothing
        Me.aAPCSheetByTerritorial_New.CancelButtonCaption = Nothing
        Me.aAPCSheetByTerritorial_New.Caption = "aAPCSheetByTerritorial_New"
        Me.aAPCSheetByTerritorial_New.Category = "ObjectsCreation"
        Me.aAPCSheetByTerritorial_New.ConfirmationMessage = Nothing
        Me.aAPCSheetByTerritorial_New.Id = "aAPCSheetByTerritorial_New"
        Me.aAPCSheetByTerritorial_New.ImageName = Nothing
        Me.aAPCSheetByTerritorial_New.Shortcut = Nothing
        Me.aAPCSheetByTerritorial_New.Tag = Nothing
        Me.aAPCSheetByTerritorial_New.TargetObjectsCriteria = Nothing
        Me.aAPCSheetByTerritorial_New.TargetObjectType = GetType(APCSheetByTerritorial)
        Me.aAPCSheetByTerritorial_New.TargetViewId = "APCSheetHeader_APCSheetByTerritorial_ListView"
        Me.aAPCSheetByTerritorial_New.ToolTip = Nothing
        Me.aAPCSheetByTerritorial_New.TypeOfView = Nothing
        '
        'aAPCSheetByProducts_Delete
        '
        Me.aAPCSheetByProducts_Delete.Caption = "aAPCSheetByProducts_Delete"
        Me.aAPCSheetByProducts_Delete.Category = "Edit"
        Me.aAPCSheetByProducts_Delete.ConfirmationMessage = Nothing
        Me.aAPCSheetByProducts_Delete.Id = "aAPCSheetByProducts_Delete"
        Me.aAPCSheetByProducts_Delete.ImageName = Nothing
        Me.aAPCSheetByProducts_Delete.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aAPCSheetByProducts_Delete.Shortcut = Nothing
        Me.aAPCSheetByProducts_Delete.Tag = Nothing
        Me.aAPCSheetByProducts_Delete.TargetObjectsCriteria = Nothing
        Me.aAPCSheetByProducts_Delete.TargetObjectType = GetType(APCSheetByProducts)
        Me.aAPCSheetByProducts_Delete.TargetViewId = "APCSheetHeader_APCSheetByProducts_ListView"
        Me.aAPCSheetByProducts_Delete.ToolTip = Nothing
        Me.aAPCSheetByProducts_Delete.TypeOfView = Nothing
        '
        'aAPCSheetByTerritorial_Delete
        '
        Me.aAPCSheetByTerritorial_Delete.Caption = "aAPCSheetByTerritorial_Delete"
        Me.aAPCSheetByTerritorial_Delete.Category = "Edit"
        Me.aAPCSheetByTerritorial_Delete.ConfirmationMessage = Nothing
        Me.aAPCSheetByTerritorial_Delete.Id = "aAPCSheetByTerritorial_Delete"
        Me.aAPCSheetByTerritorial_Delete.ImageName = Nothing
        Me.aAPCSheetByTerritorial_Delete.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aAPCSheetByTerritorial_Delete.Shortcut = Nothing
        Me.aAPCSheetByTerritorial_Delete.Tag = Nothing
        Me.aAPCSheetByTerritorial_Delete.TargetObjectsCriteria = Nothing
        Me.aAPCSheetByTerritorial_Delete.TargetObjectType = GetType(APCSheetByTerritorial)
        Me.aAPCSheetByTerritorial_Delete.TargetViewId = "APCSheetHeader_APCSheetByTerritorial_ListView"
        Me.aAPCSheetByTerritorial_Delete.ToolTip = Nothing
        Me.aAPCSheetByTerritorial_Delete.TypeOfView = Nothing
        '
        'aAPCSheetPresentation_New
        '
        Me.aAPCSheetPresentation_New.AcceptButtonCaption = Nothing
        Me.aAPCSheetPresentation_New.CancelButtonCaption = Nothing
        Me.aAPCSheetPresentation_New.Caption = "aAPCSheetPresentation_New"
        Me.aAPCSheetPresentation_New.Category = "ObjectsCreation"
        Me.aAPCSheetPresentation_New.ConfirmationMessage = Nothing
        Me.aAPCSheetPresentation_New.Id = "aAPCSheetPresentation_New"
        Me.aAPCSheetPresentation_New.ImageName = Nothing
        Me.aAPCSheetPresentation_New.Shortcut = Nothing
        Me.aAPCSheetPresentation_New.Tag = Nothing
        Me.aAPCSheetPresentation_New.TargetObjectsCriteria = Nothing
        Me.aAPCSheetPresentation_New.TargetObjectType = GetType(APCSheetPresentation)
        Me.aAPCSheetPresentation_New.TargetViewId = "APCSheetHeader_APCSheetPresentation_ListView"
        Me.aAPCSheetPresentation_New.ToolTip = Nothing
        Me.aAPCSheetPresentation_New.TypeOfView = Nothing
        '
        'aAPCSheetByTerritorialNo_New
        '
        Me.aAPCSheetByTerritorialNo_New.AcceptButtonCaption = Nothing
        Me.aAPCSheetByTerritorialNo_New.CancelButtonCaption = Nothing
        Me.aAPCSheetByTerritorialNo_New.Caption = "aAPCSheetByTerritorialNo_New"
        Me.aAPCSheetByTerritorialNo_New.Category = "ObjectsCreation"
        Me.aAPCSheetByTerritorialNo_New.ConfirmationMessage = Nothing
        Me.aAPCSheetByTerritorialNo_New.Id = "aAPCSheetByTerritorialNo_New"
        Me.aAPCSheetByTerritorialNo_New.ImageName = Nothing
        Me.aAPCSheetByTerritorialNo_New.Shortcut = Nothing
        Me.aAPCSheetByTerritorialNo_New.Tag = Nothing
        Me.aAPCSheetByTerritorialNo_New.TargetObjectsCriteria = Nothing
        Me.aAPCSheetByTerritorialNo_New.TargetObjectType = GetType(APCSheetByTerritorial)
        Me.aAPCSheetByTerritorialNo_New.TargetViewId = "APCSheetHeader_APCSheetByTerritorial_ListView_No"
        Me.aAPCSheetByTerritorialNo_New.ToolTip = Nothing
        Me.aAPCSheetByTerritorialNo_New.TypeOfView = Nothing
        '
        'aAPCSheetByTerritorialNo_Delete
        '
        Me.aAPCSheetByTerritorialNo_Delete.Caption = "aAPCSheetByTerritorialNo_Delete"
        Me.aAPCSheetByTerritorialNo_Delete.Category = "Edit"
        Me.aAPCSheetByTerritorialNo_Delete.ConfirmationMessage = Nothing
        Me.aAPCSheetByTerritorialNo_Delete.Id = "aAPCSheetByTerritorialNo_Delete"
        Me.aAPCSheetByTerritorialNo_Delete.ImageName = Nothing
        Me.aAPCSheetByTerritorialNo_Delete.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aAPCSheetByTerritorialNo_Delete.Shortcut = Nothing
        Me.aAPCSheetByTerritorialNo_Delete.Tag = Nothing
        Me.aAPCSheetByTerritorialNo_Delete.TargetObjectsCriteria = Nothing
        Me.aAPCSheetByTerritorialNo_Delete.TargetObjectType = GetType(APCSheetByTerritorial)
        Me.aAPCSheetByTerritorialNo_Delete.TargetViewId = "APCSheetHeader_APCSheetByTerritorial_ListView_No"
        Me.aAPCSheetByTerritorialNo_Delete.ToolTip = Nothing
        Me.aAPCSheetByTerritorialNo_Delete.TypeOfView = Nothing
        '
        'aAPCSheetHeaderCreate_Contracts
        '
        Me.aAPCSheetHeaderCreate_Contracts.Caption = "aAPCSheetHeaderCreate_Contracts"
        Me.aAPCSheetHeaderCreate_Contracts.ConfirmationMessage = Nothing
        Me.aAPCSheetHeaderCreate_Contracts.Id = "aAPCSheetHeaderCreate_Contracts"
        Me.aAPCSheetHeaderCreate_Contracts.ImageName = Nothing
        Me.aAPCSheetHeaderCreate_Contracts.Shortcut = Nothing
        Me.aAPCSheetHeaderCreate_Contracts.Tag = Nothing
        Me.aAPCSheetHeaderCreate_Contracts.TargetObjectsCriteria = Nothing
        Me.aAPCSheetHeaderCreate_Contracts.TargetObjectType = GetType(APCSheetHeader)
        Me.aAPCSheetHeaderCreate_Contracts.TargetViewId = "APCSheetHeader_DetailView"
        Me.aAPCSheetHeaderCreate_Contracts.ToolTip = Nothing
        Me.aAPCSheetHeaderCreate_Contracts.TypeOfView = Nothing
        '
        'aAPCSheetByTerritorial_ChangeNo
        '
        Me.aAPCSheetByTerritorial_ChangeNo.AcceptButtonCaption = Nothing
        Me.aAPCSheetByTerritorial_ChangeNo.CancelButtonCaption = Nothing
        Me.aAPCSheetByTerritorial_ChangeNo.Caption = "aAPCSheetByTerritorial_ChangeNo"
        Me.aAPCSheetByTerritorial_ChangeNo.Category = "Edit"
        Me.aAPCSheetByTerritorial_ChangeNo.ConfirmationMessage = Nothing
        Me.aAPCSheetByTerritorial_ChangeNo.Id = "aAPCSheetByTerritorial_ChangeNo"
        Me.aAPCSheetByTerritorial_ChangeNo.ImageName = Nothing
        Me.aAPCSheetByTerritorial_ChangeNo.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aAPCSheetByTerritorial_ChangeNo.Shortcut = Nothing
        Me.aAPCSheetByTerritorial_ChangeNo.Tag = Nothing
        Me.aAPCSheetByTerritorial_ChangeNo.TargetObjectsCriteria = Nothing
        Me.aAPCSheetByTerritorial_ChangeNo.TargetObjectType = GetType(APCSheetByTerritorial)
        Me.aAPCSheetByTerritorial_ChangeNo.TargetViewId = "APCSheetHeader_APCSheetByTerritorial_ListView_No"
        Me.aAPCSheetByTerritorial_ChangeNo.ToolTip = Nothing
        Me.aAPCSheetByTerritorial_ChangeNo.TypeOfView = Nothing
        '
        'aAPCSheetByTerritorial_Change
        '
        Me.aAPCSheetByTerritorial_Change.AcceptButtonCaption = Nothing
        Me.aAPCSheetByTerritorial_Change.CancelButtonCaption = Nothing
        Me.aAPCSheetByTerritorial_Change.Caption = "aAPCSheetByTerritorial_Change"
        Me.aAPCSheetByTerritorial_Change.Category = "Edit"
        Me.aAPCSheetByTerritorial_Change.ConfirmationMessage = Nothing
        Me.aAPCSheetByTerritorial_Change.Id = "aAPCSheetByTerritorial_Change"
        Me.aAPCSheetByTerritorial_Change.ImageName = Nothing
        Me.aAPCSheetByTerritorial_Change.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aAPCSheetByTerritorial_Change.Shortcut = Nothing
        Me.aAPCSheetByTerritorial_Change.Tag = Nothing
        Me.aAPCSheetByTerritorial_Change.TargetObjectsCriteria = Nothing
        Me.aAPCSheetByTerritorial_Change.TargetObjectType = GetType(APCSheetByTerritorial)
        Me.aAPCSheetByTerritorial_Change.TargetViewId = "APCSheetHeader_APCSheetByTerritorial_ListView"
        Me.aAPCSheetByTerritorial_Change.ToolTip = Nothing
        Me.aAPCSheetByTerritorial_Change.TypeOfView = Nothing
        '
        'aAPCSheetByTerritorial_InvolvedOUT
        '
        Me.aAPCSheetByTerritorial_InvolvedOUT.Caption = "aAPCSheetByTerritorial_InvolvedOUT"
        Me.aAPCSheetByTerritorial_InvolvedOUT.Category = "Edit"
        Me.aAPCSheetByTerritorial_InvolvedOUT.ConfirmationMessage = Nothing
        Me.aAPCSheetByTerritorial_InvolvedOUT.Id = "aAPCSheetByTerritorial_InvolvedOUT"
        Me.aAPCSheetByTerritorial_InvolvedOUT.ImageName = Nothing
        Me.aAPCSheetByTerritorial_InvolvedOUT.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aAPCSheetByTerritorial_InvolvedOUT.Shortcut = Nothing
        Me.aAPCSheetByTerritorial_InvolvedOUT.Tag = Nothing
        Me.aAPCSheetByTerritorial_InvolvedOUT.TargetObjectsCriteria = Nothing
        Me.aAPCSheetByTerritorial_InvolvedOUT.TargetObjectType = GetType(APCSheetByTerritorial)
        Me.aAPCSheetByTerritorial_InvolvedOUT.TargetViewId = "APCSheetHeader_APCSheetByTerritorial_ListView"
        Me.aAPCSheetByTerritorial_InvolvedOUT.ToolTip = Nothing
        Me.aAPCSheetByTerritorial_InvolvedOUT.TypeOfView = Nothing
        '
        'aAPCSheetByTerritorial_InvolvedIN
        '
        Me.aAPCSheetByTerritorial_InvolvedIN.AcceptButtonCaption = Nothing
        Me.aAPCSheetByTerritorial_InvolvedIN.CancelButtonCaption = Nothing
        Me.aAPCSheetByTerritorial_InvolvedIN.Caption = "aAPCSheetByTerritorial_InvolvedIN"
        Me.aAPCSheetByTerritorial_InvolvedIN.Category = "Edit"
        Me.aAPCSheetByTerritorial_InvolvedIN.ConfirmationMessage = Nothing
        Me.aAPCSheetByTerritorial_InvolvedIN.Id = "aAPCSheetByTerritorial_InvolvedIN"
        Me.aAPCSheetByTerritorial_InvolvedIN.ImageName = Nothing
        Me.aAPCSheetByTerritorial_InvolvedIN.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aAPCSheetByTerritorial_InvolvedIN.Shortcut = Nothing
        Me.aAPCSheetByTerritorial_InvolvedIN.Tag = Nothing
        Me.aAPCSheetByTerritorial_InvolvedIN.TargetObjectsCriteria = Nothing
        Me.aAPCSheetByTerritorial_InvolvedIN.TargetObjectType = GetType(APCSheetByTerritorial)
        Me.aAPCSheetByTerritorial_InvolvedIN.TargetViewId = "APCSheetHeader_APCSheetByTerritorial_ListView_No"
        Me.aAPCSheetByTerritorial_InvolvedIN.ToolTip = Nothing
        Me.aAPCSheetByTerritorial_InvolvedIN.TypeOfView = Nothing
        '
        'aAPCSheetHeader_ReCalculate
        '
        Me.aAPCSheetHeader_ReCalculate.Caption = "aAPCSheetHeader_ReCalculate"
        Me.aAPCSheetHeader_ReCalculate.Category = "Edit"
        Me.aAPCSheetHeader_ReCalculate.ConfirmationMessage = Nothing
        Me.aAPCSheetHeader_ReCalculate.Id = "aAPCSheetHeader_ReCalculate"
        Me.aAPCSheetHeader_ReCalculate.ImageName = Nothing
        Me.aAPCSheetHeader_ReCalculate.Shortcut = Nothing
        Me.aAPCSheetHeader_ReCalculate.Tag = Nothing
        Me.aAPCSheetHeader_ReCalculate.TargetObjectsCriteria = Nothing
        Me.aAPCSheetHeader_ReCalculate.TargetObjectType = GetType(APCSheetHeader)
        Me.aAPCSheetHeader_ReCalculate.TargetViewId = "APCSheetHeader_DetailView"
        Me.aAPCSheetHeader_ReCalculate.ToolTip = Nothing
        Me.aAPCSheetHeader_ReCalculate.TypeOfView = Nothing
        '
        'aAPCSheetHeader_CreateReviewSheet
        '
        Me.aAPCSheetHeader_CreateReviewSheet.AcceptButtonCaption = Nothing
        Me.aAPCSheetHeader_CreateReviewSheet.CancelButtonCaption = Nothing
        Me.aAPCSheetHeader_CreateReviewSheet.Caption = "aAPCSheetHeader_CreateReviewSheet"
        Me.aAPCSheetHeader_CreateReviewSheet.ConfirmationMessage = Nothing
        Me.aAPCSheetHeader_CreateReviewSheet.Id = "aAPCSheetHeader_CreateReviewSheet"
        Me.aAPCSheetHeader_CreateReviewSheet.ImageName = Nothing
        Me.aAPCSheetHeader_CreateReviewSheet.Shortcut = Nothing
        Me.aAPCSheetHeader_CreateReviewSheet.Tag = Nothing
        Me.aAPCSheetHeader_CreateReviewSheet.TargetObjectsCriteria = Nothing
        Me.aAPCSheetHeader_CreateReviewSheet.TargetObjectType = GetType(APCSheetHeader)
        Me.aAPCSheetHeader_CreateReviewSheet.TargetViewId = Nothing
        Me.aAPCSheetHeader_CreateReviewSheet.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aAPCSheetHeader_CreateReviewSheet.ToolTip = Nothing
        Me.aAPCSheetHeader_CreateReviewSheet.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aAPCSheetHeader_OpenContract
        '
        Me.aAPCSheetHeader_OpenContract.Caption = "aAPCSheetHeader_OpenContract"
        Me.aAPCSheetHeader_OpenContract.ConfirmationMessage = Nothing
        Me.aAPCSheetHeader_OpenContract.Id = "aAPCSheetHeader_OpenContract"
        Me.aAPCSheetHeader_OpenContract.ImageName = Nothing
        Me.aAPCSheetHeader_OpenContract.Shortcut = Nothing
        Me.aAPCSheetHeader_OpenContract.Tag = Nothing
        Me.aAPCSheetHeader_OpenContract.TargetObjectsCriteria = Nothing
        Me.aAPCSheetHeader_OpenContract.TargetObjectType = GetType(APCSheetHeader)
        Me.aAPCSheetHeader_OpenContract.TargetViewId = Nothing
        Me.aAPCSheetHeader_OpenContract.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aAPCSheetHeader_OpenContract.ToolTip = Nothing
        Me.aAPCSheetHeader_OpenContract.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aAPCSheetHeader_CreateAPCSheetreviewHeader
        '
        Me.aAPCSheetHeader_CreateAPCSheetreviewHeader.Caption = "aAPCSheetHeader_CreateAPCSheetreviewHeader"
        Me.aAPCSheetHeader_CreateAPCSheetreviewHeader.Category = "ObjectsCreation"
        Me.aAPCSheetHeader_CreateAPCSheetreviewHeader.ConfirmationMessage = Nothing
        Me.aAPCSheetHeader_CreateAPCSheetreviewHeader.Id = "aAPCSheetHeader_CreateAPCSheetreviewHeader"
        Me.aAPCSheetHeader_CreateAPCSheetreviewHeader.ImageName = Nothing
        Me.aAPCSheetHeader_CreateAPCSheetreviewHeader.Shortcut = Nothing
        Me.aAPCSheetHeader_CreateAPCSheetreviewHeader.Tag = Nothing
        Me.aAPCSheetHeader_CreateAPCSheetreviewHeader.TargetObjectsCriteria = Nothing
        Me.aAPCSheetHeader_CreateAPCSheetreviewHeader.TargetObjectType = GetType(APCSheetByProducts)
        Me.aAPCSheetHeader_CreateAPCSheetreviewHeader.TargetViewId = "APCSheetHeader_APCSheetByProducts_ListView"
        Me.aAPCSheetHeader_CreateAPCSheetreviewHeader.ToolTip = Nothing
        Me.aAPCSheetHeader_CreateAPCSheetreviewHeader.TypeOfView = Nothing
        '
        'aAPCSheetHeader_OpenAPCSheetReviewHeader
        '
        Me.aAPCSheetHeader_OpenAPCSheetReviewHeader.Caption = "aAPCSheetHeader_OpenAPCSheetReviewHeader"
        Me.aAPCSheetHeader_OpenAPCSheetReviewHeader.ConfirmationMessage = Nothing
        Me.aAPCSheetHeader_OpenAPCSheetReviewHeader.Id = "aAPCSheetHeader_OpenAPCSheetReviewHeader"
        Me.aAPCSheetHeader_OpenAPCSheetReviewHeader.ImageName = Nothing
        Me.aAPCSheetHeader_OpenAPCSheetReviewHeader.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aAPCSheetHeader_OpenAPCSheetReviewHeader.Shortcut = Nothing
        Me.aAPCSheetHeader_OpenAPCSheetReviewHeader.Tag = Nothing
        Me.aAPCSheetHeader_OpenAPCSheetReviewHeader.TargetObjectsCriteria = Nothing
        Me.aAPCSheetHeader_OpenAPCSheetReviewHeader.TargetObjectType = GetType(APCSheetReviewHeader)
        Me.aAPCSheetHeader_OpenAPCSheetReviewHeader.TargetViewId = "APCSheetHeader_APCSheetReviewHeader_ListView"
        Me.aAPCSheetHeader_OpenAPCSheetReviewHeader.ToolTip = Nothing
        Me.aAPCSheetHeader_OpenAPCSheetReviewHeader.TypeOfView = Nothing
        '
        'aAPCSheet_PSPH_Print
        '
        Me.aAPCSheet_PSPH_Print.Caption = "aAPCSheet_PSPH_Print"
        Me.aAPCSheet_PSPH_Print.ConfirmationMessage = Nothing
        Me.aAPCSheet_PSPH_Print.Id = "aAPCSheet_PSPH_Print"
        Me.aAPCSheet_PSPH_Print.ImageName = Nothing
        Me.aAPCSheet_PSPH_Print.Shortcut = Nothing
        Me.aAPCSheet_PSPH_Print.Tag = Nothing
        Me.aAPCSheet_PSPH_Print.TargetObjectsCriteria = Nothing
        Me.aAPCSheet_PSPH_Print.TargetObjectType = GetType(APCSheetByProductsSalesPolicyH)
        Me.aAPCSheet_PSPH_Print.TargetViewId = Nothing
        Me.aAPCSheet_PSPH_Print.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aAPCSheet_PSPH_Print.ToolTip = Nothing
        Me.aAPCSheet_PSPH_Print.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aAPCSheet_PSPH_GeneratePDFFile
        '
        Me.aAPCSheet_PSPH_GeneratePDFFile.Caption = "aAPCSheet_PSPH_GeneratePDFFile"
        Me.aAPCSheet_PSPH_GeneratePDFFile.ConfirmationMessage = Nothing
        Me.aAPCSheet_PSPH_GeneratePDFFile.Id = "aAPCSheet_PSPH_GeneratePDFFile"
        Me.aAPCSheet_PSPH_GeneratePDFFile.ImageName = Nothing
        Me.aAPCSheet_PSPH_GeneratePDFFile.Shortcut = Nothing
        Me.aAPCSheet_PSPH_GeneratePDFFile.Tag = Nothing
        Me.aAPCSheet_PSPH_GeneratePDFFile.TargetObjectsCriteria = Nothing
        Me.aAPCSheet_PSPH_GeneratePDFFile.TargetObjectType = GetType(APCSheetByProductsSalesPolicyH)
        Me.aAPCSheet_PSPH_GeneratePDFFile.TargetViewId = Nothing
        Me.aAPCSheet_PSPH_GeneratePDFFile.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aAPCSheet_PSPH_GeneratePDFFile.ToolTip = Nothing
        Me.aAPCSheet_PSPH_GeneratePDFFile.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aAPCSheetHeader_Clones
        '
        Me.aAPCSheetHeader_Clones.AcceptButtonCaption = Nothing
        Me.aAPCSheetHeader_Clones.CancelButtonCaption = Nothing
        Me.aAPCSheetHeader_Clones.Caption = "aAPCSheetHeader_Clones"
        Me.aAPCSheetHeader_Clones.Category = "ObjectsCreation"
        Me.aAPCSheetHeader_Clones.ConfirmationMessage = Nothing
        Me.aAPCSheetHeader_Clones.Id = "aAPCSheetHeader_Clones"
        Me.aAPCSheetHeader_Clones.ImageName = Nothing
        Me.aAPCSheetHeader_Clones.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aAPCSheetHeader_Clones.Shortcut = Nothing
        Me.aAPCSheetHeader_Clones.Tag = Nothing
        Me.aAPCSheetHeader_Clones.TargetObjectsCriteria = Nothing
        Me.aAPCSheetHeader_Clones.TargetObjectType = GetType(APCSheetHeader)
        Me.aAPCSheetHeader_Clones.TargetViewId = Nothing
        Me.aAPCSheetHeader_Clones.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aAPCSheetHeader_Clones.ToolTip = Nothing
        Me.aAPCSheetHeader_Clones.TypeOfView = GetType(DevExpress.ExpressApp.ListView)

    End Sub


#End Region

End Class

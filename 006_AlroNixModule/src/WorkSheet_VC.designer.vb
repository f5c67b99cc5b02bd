Partial Class WorkSheet_VC
    Inherits DevExpress.ExpressApp.ViewController

    'Required by the Controller Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Controller Designer
    'It can be modified using the Controller Designer.  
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

    'Required by the Controller Designer
    'It can be modified using the Controller Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.aOpenWorkSheet_Subcontractor = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aCloseWorkSheet_Subcontractor = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aToTableWSR = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aToTableWSR_D = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aCreateWorksheetCostRows = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aRefreshWorksheetCostRows = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aCreateInvoiceFromWorksheetCost = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aReOpenWorksheetHeader = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aOpenSubcontractorInvoice = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aOpenWorkSheetFile = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aPrintWorkSheet = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aWorkSheet_Rows_ChangeRows = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aWorkSheet_CostRows_ChangeRows = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aCloseWorkSheet = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aReopenWorkSheet = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aSetReadyToCloseWorkSheet = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aAddHRPerson_WorkSheet_Header = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aWorkSheet_InsertRecipe = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aOpenWorkSheet_Subcontractor
        '
        Me.aOpenWorkSheet_Subcontractor.AcceptButtonCaption = Nothing
        Me.aOpenWorkSheet_Subcontractor.CancelButtonCaption = Nothing
        Me.aOpenWorkSheet_Subcontractor.Caption = "aOpenWorkSheet_Subcontractor"
        Me.aOpenWorkSheet_Subcontractor.ConfirmationMessage = Nothing
        Me.aOpenWorkSheet_Subcontractor.Id = "aOpenWorkSheet_Subcontractor"
        Me.aOpenWorkSheet_Subcontractor.ImageName = Nothing
        Me.aOpenWorkSheet_Subcontractor.Shortcut = Nothing
        Me.aOpenWorkSheet_Subcontractor.Tag = Nothing
        Me.aOpenWorkSheet_Subcontractor.TargetObjectsCriteria = Nothing
        Me.aOpenWorkSheet_Subcontractor.TargetViewId = Nothing
        Me.aOpenWorkSheet_Subcontractor.ToolTip = Nothing
        Me.aOpenWorkSheet_Subcontractor.TypeOfView = Nothing
        '
        'aCloseWorkSheet_Subcontractor
        '
        Me.aCloseWorkSheet_Subcontractor.AcceptButtonCaption = Nothing
        Me.aCloseWorkSheet_Subcontractor.CancelButtonCaption = Nothing
        Me.aCloseWorkSheet_Subcontractor.Caption = "aCloseWorkSheet_Subcontractor"
        Me.aCloseWorkSheet_Subcontractor.ConfirmationMessage = Nothing
        Me.aCloseWorkSheet_Subcontractor.Id = "aCloseWorkSheet_Subcontractor"
        Me.aCloseWorkSheet_Subcontractor.ImageName = Nothing
        Me.aCloseWorkSheet_Subcontractor.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aCloseWorkSheet_Subcontractor.Shortcut = Nothing
        Me.aCloseWorkSheet_Subcontractor.Tag = Nothing
        Me.aCloseWorkSheet_Subcontractor.TargetObjectsCriteria = "WorkSheetState=0"
        Me.aCloseWorkSheet_Subcontractor.TargetViewId = Nothing
        Me.aCloseWorkSheet_Subcontractor.ToolTip = Nothing
        Me.aCloseWorkSheet_Subcontractor.TypeOfView = Nothing
        '
        'aToTableWSR
        '
        Me.aToTableWSR.Caption = "aTo Table WSR"
        Me.aToTableWSR.Category = "aToTableWSR"
        Me.aToTableWSR.ConfirmationMessage = Nothing
        Me.aToTableWSR.Id = "aToTableWSR"
        Me.aToTableWSR.ImageName = Nothing
        Me.aToTableWSR.Shortcut = Nothing
        Me.aToTableWSR.Tag = Nothing
        Me.aToTableWSR.TargetObjectsCriteria = Nothing
        Me.aToTableWSR.TargetViewId = Nothing
        Me.aToTableWSR.ToolTip = Nothing
        Me.aToTableWSR.TypeOfView = Nothing
        '
        'aToTableWSR_D
        '
        Me.aToTableWSR_D.Caption = "aToTableWSR_D"
        Me.aToTableWSR_D.Category = "aToTableWSR_D"
        Me.aToTableWSR_D.ConfirmationMessage = Nothing
        Me.aToTableWSR_D.Id = "aToTableWSR_D"
        Me.aToTableWSR_D.ImageName = Nothing
        Me.aToTableWSR_D.Shortcut = Nothing
        Me.aToTableWSR_D.Tag = Nothing
        Me.aToTableWSR_D.TargetObjectsCriteria = Nothing
        Me.aToTableWSR_D.TargetViewId = Nothing
        Me.aToTableWSR_D.ToolTip = Nothing
        Me.aToTableWSR_D.TypeOfView = Nothing
        '
        'aCreateWorksheetCostRows
        '
        Me.aCreateWorksheetCostRows.Caption = "aCreate Worksheet Cost Rows"
        Me.aCreateWorksheetCostRows.Category = "aCreateWorksheetCostRows"
        Me.aCreateWorksheetCostRows.ConfirmationMessage = "Do you want to execute command?"
        Me.aCreateWorksheetCostRows.Id = "aCreateWorksheetCostRows"
        Me.aCreateWorksheetCostRows.ImageName = Nothing
        Me.aCreateWorksheetCostRows.Shortcut = Nothing
        Me.aCreateWorksheetCostRows.Tag = Nothing
        Me.aCreateWorksheetCostRows.TargetObjectsCriteria = Nothing
        Me.aCreateWorksheetCostRows.TargetViewId = Nothing
        Me.aCreateWorksheetCostRows.ToolTip = Nothing
        Me.aCreateWorksheetCostRows.TypeOfView = Nothing
        '
        'aRefreshWorksheetCostRows
        '
        Me.aRefreshWorksheetCostRows.Caption = "aRefresh Worksheet Cost Rows"
        Me.aRefreshWorksheetCostRows.Category = "aRefreshWorksheetCostRows"
        Me.aRefreshWorksheetCostRows.ConfirmationMessage = "Do you want to execute command?"
        Me.aRefreshWorksheetCostRows.Id = "aRefreshWorksheetCostRows"
        Me.aRefreshWorksheetCostRows.ImageName = Nothing
        Me.aRefreshWorksheetCostRows.Shortcut = Nothing
        Me.aRefreshWorksheetCostRows.Tag = Nothing
        Me.aRefreshWorksheetCostRows.TargetObjectsCriteria = Nothing
        Me.aRefreshWorksheetCostRows.TargetViewId = Nothing
        Me.aRefreshWorksheetCostRows.ToolTip = Nothing
        Me.aRefreshWorksheetCostRows.TypeOfView = Nothing
        '
        'aCreateInvoiceFromWorksheetCost
        '
        Me.aCreateInvoiceFromWorksheetCost.AcceptButtonCaption = Nothing
        Me.aCreateInvoiceFromWorksheetCost.CancelButtonCaption = Nothing
        Me.aCreateInvoiceFromWorksheetCost.Caption = "aCreate Invoice From Worksheet Cost"
        Me.aCreateInvoiceFromWorksheetCost.Category = "aCreateInvoiceFromWorksheetCost"
        Me.aCreateInvoiceFromWorksheetCost.ConfirmationMessage = Nothing
        Me.aCreateInvoiceFromWorksheetCost.Id = "aCreateInvoiceFromWorksheetCost"
        Me.aCreateInvoiceFromWorksheetCost.ImageName = Nothing
        Me.aCreateInvoiceFromWorksheetCost.Shortcut = Nothing
        Me.aCreateInvoiceFromWorksheetCost.Tag = Nothing
        Me.aCreateInvoiceFromWorksheetCost.TargetObjectsCriteria = Nothing
        Me.aCreateInvoiceFromWorksheetCost.TargetViewId = Nothing
        Me.aCreateInvoiceFromWorksheetCost.ToolTip = Nothing
        Me.aCreateInvoiceFromWorksheetCost.TypeOfView = Nothing
        '
        'aReOpenWorksheetHeader
        '
        Me.aReOpenWorksheetHeader.Caption = "aReOpenWorksheetHeader"
        Me.aReOpenWorksheetHeader.ConfirmationMessage = Nothing
        Me.aReOpenWorksheetHeader.Id = "aReOpenWorksheetHeader"
        Me.aReOpenWorksheetHeader.ImageName = Nothing
        Me.aReOpenWorksheetHeader.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aReOpenWorksheetHeader.Shortcut = Nothing
        Me.aReOpenWorksheetHeader.Tag = Nothing
        Me.aReOpenWorksheetHeader.TargetObjectsCriteria = Nothing
        Me.aReOpenWorksheetHeader.TargetViewId = Nothing
        Me.aReOpenWorksheetHeader.ToolTip = Nothing
        Me.aReOpenWorksheetHeader.TypeOfView = Nothing
        '
        'aOpenSubcontractorInvoice
        '
        Me.aOpenSubcontractorInvoice.Caption = "aOpenSubcontractorInvoice"
        Me.aOpenSubcontractorInvoice.ConfirmationMessage = Nothing
        Me.aOpenSubcontractorInvoice.Id = "aOpenSubcontractorInvoice"
        Me.aOpenSubcontractorInvoice.ImageName = Nothing
        Me.aOpenSubcontractorInvoice.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aOpenSubcontractorInvoice.Shortcut = Nothing
        Me.aOpenSubcontractorInvoice.Tag = Nothing
        Me.aOpenSubcontractorInvoice.TargetObjectsCriteria = Nothing
        Me.aOpenSubcontractorInvoice.TargetViewId = Nothing
        Me.aOpenSubcontractorInvoice.ToolTip = Nothing
        Me.aOpenSubcontractorInvoice.TypeOfView = Nothing
        '
        'aOpenWorkSheetFile
        '
        Me.aOpenWorkSheetFile.Caption = "aOpenWorkSheetFile"
        Me.aOpenWorkSheetFile.ConfirmationMessage = Nothing
        Me.aOpenWorkSheetFile.Id = "aOpenWorkSheetFile"
        Me.aOpenWorkSheetFile.ImageName = Nothing
        Me.aOpenWorkSheetFile.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aOpenWorkSheetFile.Shortcut = Nothing
        Me.aOpenWorkSheetFile.Tag = Nothing
        Me.aOpenWorkSheetFile.TargetObjectsCriteria = Nothing
        Me.aOpenWorkSheetFile.TargetViewId = Nothing
        Me.aOpenWorkSheetFile.ToolTip = Nothing
        Me.aOpenWorkSheetFile.TypeOfView = Nothing
        '
        'aPrintWorkSheet
        '
        Me.aPrintWorkSheet.Caption = "Print Work Sheet"
        Me.aPrintWorkSheet.Category = ""
        Me.aPrintWorkSheet.ConfirmationMessage = Nothing
        Me.aPrintWorkSheet.Id = "aPrintWorkSheet"
        Me.aPrintWorkSheet.ImageName = Nothing
        Me.aPrintWorkSheet.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aPrintWorkSheet.Shortcut = Nothing
        Me.aPrintWorkSheet.Tag = Nothing
        Me.aPrintWorkSheet.TargetObjectsCriteria = Nothing
        Me.aPrintWorkSheet.TargetObjectType = GetType(WorkSheet_Header)
        Me.aPrintWorkSheet.TargetViewId = Nothing
        Me.aPrintWorkSheet.ToolTip = Nothing
        Me.aPrintWorkSheet.TypeOfView = Nothing
        '
        'aWorkSheet_Rows_ChangeRows
        '
        Me.aWorkSheet_Rows_ChangeRows.AcceptButtonCaption = Nothing
        Me.aWorkSheet_Rows_ChangeRows.CancelButtonCaption = Nothing
        Me.aWorkSheet_Rows_ChangeRows.Caption = "Change data in selected rows"
        Me.aWorkSheet_Rows_ChangeRows.ConfirmationMessage = Nothing
        Me.aWorkSheet_Rows_ChangeRows.Id = "aWorkSheet_Rows_ChangeRows"
        Me.aWorkSheet_Rows_ChangeRows.ImageName = "Action_EditModel"
        Me.aWorkSheet_Rows_ChangeRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aWorkSheet_Rows_ChangeRows.Shortcut = Nothing
        Me.aWorkSheet_Rows_ChangeRows.Tag = Nothing
        Me.aWorkSheet_Rows_ChangeRows.TargetObjectsCriteria = Nothing
        Me.aWorkSheet_Rows_ChangeRows.TargetObjectType = GetType(WorkSheet_Rows)
        Me.aWorkSheet_Rows_ChangeRows.TargetViewId = Nothing
        Me.aWorkSheet_Rows_ChangeRows.ToolTip = Nothing
        Me.aWorkSheet_Rows_ChangeRows.TypeOfView = Nothing
        '
        'aWorkSheet_CostRows_ChangeRows
        '
        Me.aWorkSheet_CostRows_ChangeRows.AcceptButtonCaption = Nothing
        Me.aWorkSheet_CostRows_ChangeRows.CancelButtonCaption = Nothing
        Me.aWorkSheet_CostRows_ChangeRows.Caption = "Change data in selected rows"
        Me.aWorkSheet_CostRows_ChangeRows.ConfirmationMessage = Nothing
        Me.aWorkSheet_CostRows_ChangeRows.Id = "aWorkSheet_CostRows_ChangeRows"
        Me.aWorkSheet_CostRows_ChangeRows.ImageName = "Action_EditModel"
        Me.aWorkSheet_CostRows_ChangeRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aWorkSheet_CostRows_ChangeRows.Shortcut = Nothing
        Me.aWorkSheet_CostRows_ChangeRows.Tag = Nothing
        Me.aWorkSheet_CostRows_ChangeRows.TargetObjectsCriteria = Nothing
        Me.aWorkSheet_CostRows_ChangeRows.TargetObjectType = GetType(Worksheet_CostRows)
        Me.aWorkSheet_CostRows_ChangeRows.TargetViewId = Nothing
        Me.aWorkSheet_CostRows_ChangeRows.ToolTip = Nothing
        Me.aWorkSheet_CostRows_ChangeRows.TypeOfView = Nothing
        '
        'aCloseWorkSheet
        '
        Me.aCloseWorkSheet.Caption = "Close Work Sheet"
        Me.aCloseWorkSheet.Category = "aCloseWorkSheet"
        Me.aCloseWorkSheet.ConfirmationMessage = Nothing
        Me.aCloseWorkSheet.Id = "aCloseWorkSheet"
        Me.aCloseWorkSheet.ImageName = Nothing
        Me.aCloseWorkSheet.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aCloseWorkSheet.Shortcut = Nothing
        Me.aCloseWorkSheet.Tag = Nothing
        Me.aCloseWorkSheet.TargetObjectsCriteria = Nothing
        Me.aCloseWorkSheet.TargetObjectType = GetType(WorkSheet_Header)
        Me.aCloseWorkSheet.TargetViewId = Nothing
        Me.aCloseWorkSheet.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aCloseWorkSheet.ToolTip = Nothing
        Me.aCloseWorkSheet.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aReopenWorkSheet
        '
        Me.aReopenWorkSheet.AcceptButtonCaption = Nothing
        Me.aReopenWorkSheet.CancelButtonCaption = Nothing
        Me.aReopenWorkSheet.Caption = "Reopen Work Sheet"
        Me.aReopenWorkSheet.ConfirmationMessage = Nothing
        Me.aReopenWorkSheet.Id = "aReopenWorkSheet"
        Me.aReopenWorkSheet.ImageName = Nothing
        Me.aReopenWorkSheet.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aReopenWorkSheet.Shortcut = Nothing
        Me.aReopenWorkSheet.Tag = Nothing
        Me.aReopenWorkSheet.TargetObjectsCriteria = Nothing
        Me.aReopenWorkSheet.TargetObjectType = GetType(WorkSheet_Header)
        Me.aReopenWorkSheet.TargetViewId = Nothing
        Me.aReopenWorkSheet.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aReopenWorkSheet.ToolTip = Nothing
        Me.aReopenWorkSheet.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aSetReadyToCloseWorkSheet
        '
        Me.aSetReadyToCloseWorkSheet.Caption = "Set Ready To Close Work Sheet"
        Me.aSetReadyToCloseWorkSheet.ConfirmationMessage = Nothing
        Me.aSetReadyToCloseWorkSheet.Id = "aSetReadyToCloseWorkSheet"
        Me.aSetReadyToCloseWorkSheet.ImageName = Nothing
        Me.aSetReadyToCloseWorkSheet.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aSetReadyToCloseWorkSheet.Shortcut = Nothing
        Me.aSetReadyToCloseWorkSheet.Tag = Nothing
        Me.aSetReadyToCloseWorkSheet.TargetObjectsCriteria = Nothing
        Me.aSetReadyToCloseWorkSheet.TargetObjectType = GetType(WorkSheet_Header)
        Me.aSetReadyToCloseWorkSheet.TargetViewId = Nothing
        Me.aSetReadyToCloseWorkSheet.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aSetReadyToCloseWorkSheet.ToolTip = Nothing
        Me.aSetReadyToCloseWorkSheet.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aAddHRPerson_WorkSheet_Header
        '
        Me.aAddHRPerson_WorkSheet_Header.AcceptButtonCaption = Nothing
        Me.aAddHRPerson_WorkSheet_Header.CancelButtonCaption = Nothing
        Me.aAddHRPerson_WorkSheet_Header.Caption = "aAddHRPerson_WorkSheet_Header"
        Me.aAddHRPerson_WorkSheet_Header.Category = "ObjectsCreation"
        Me.aAddHRPerson_WorkSheet_Header.ConfirmationMessage = Nothing
        Me.aAddHRPerson_WorkSheet_Header.Id = "aAddHRPerson_WorkSheet_Header"
        Me.aAddHRPerson_WorkSheet_Header.ImageName = Nothing
        Me.aAddHRPerson_WorkSheet_Header.Shortcut = Nothing
        Me.aAddHRPerson_WorkSheet_Header.Tag = Nothing
        Me.aAddHRPerson_WorkSheet_Header.TargetObjectsCriteria = Nothing
        Me.aAddHRPerson_WorkSheet_Header.TargetViewId = Nothing
        Me.aAddHRPerson_WorkSheet_Header.ToolTip = Nothing
        Me.aAddHRPerson_WorkSheet_Header.TypeOfView = Nothing
        '
        'aWorkSheet_InsertRecipe
        '
        Me.aWorkSheet_InsertRecipe.Caption = "aWorkSheet_InsertRecipe"
        Me.aWorkSheet_InsertRecipe.Category = ""
        Me.aWorkSheet_InsertRecipe.ConfirmationMessage = Nothing
        Me.aWorkSheet_InsertRecipe.Id = "aWorkSheet_InsertRecipe"
        Me.aWorkSheet_InsertRecipe.ImageName = Nothing
        Me.aWorkSheet_InsertRecipe.Shortcut = Nothing
        Me.aWorkSheet_InsertRecipe.Tag = Nothing
        Me.aWorkSheet_InsertRecipe.TargetObjectsCriteria = Nothing
        Me.aWorkSheet_InsertRecipe.TargetObjectType = GetType(WorkSheet_Rows)
        Me.aWorkSheet_InsertRecipe.TargetViewId = Nothing
        Me.aWorkSheet_InsertRecipe.ToolTip = Nothing
        Me.aWorkSheet_InsertRecipe.TypeOfView = Nothing

    End Sub
    Protected WithEvents aOpenWorkSheet_Subcontractor As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Protected WithEvents aCloseWorkSheet_Subcontractor As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aToTableWSR As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aToTableWSR_D As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCreateWorksheetCostRows As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aRefreshWorksheetCostRows As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCreateInvoiceFromWorksheetCost As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aReOpenWorksheetHeader As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aOpenSubcontractorInvoice As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aOpenWorkSheetFile As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aPrintWorkSheet As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aWorkSheet_Rows_ChangeRows As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aWorkSheet_CostRows_ChangeRows As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCloseWorkSheet As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aReopenWorkSheet As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aSetReadyToCloseWorkSheet As DevExpress.ExpressApp.Actions.SimpleAction
    Private WithEvents aAddHRPerson_WorkSheet_Header As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aWorkSheet_InsertRecipe As DevExpress.ExpressApp.Actions.SimpleAction

End Class

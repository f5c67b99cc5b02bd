Partial Class OffersOutVC
  Inherits DevExpress.ExpressApp.ViewController

  <System.Diagnostics.DebuggerNonUserCode()>
  Public Sub New(ByVal Container As System.ComponentModel.IContainer)
    MyClass.New()
    Container.Add(Me)
  End Sub

  'Component overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Component Designer
  Private components As System.ComponentModel.IContainer


  'NOTE: The following procedure is required by the Component Designer
  'It can be modified using the Component Designer.  Do not modify it
  'using the code editor.
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.aOffersOutFinal = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aOrderOfferedRows = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aTotableD_OfferOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aTotable_OfferOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aUp_OfferOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aDown_OfferOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aCloneOfferOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aCreateOrderIn_From_OfferOut = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
    Me.aCloneOfferOut_CRM = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
    Me.aOffersOut_ChangeRows = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
    Me.aOffersOutFinalWidthVersion = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
    Me.aGenerateOfferOutCost = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aImportRecipe = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
    Me.aInsert_Discount_RowOther = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
    Me.aInsertServicesToOfferOut = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
    Me.aBackToRowEdit_OfferOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aOfferOut_ChangeState = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
    Me.aGeneratePDFandSendDefaultMailClient = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aBackToEditOfferOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aProductVariableFinder = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
    Me.aImportOrderInRows = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
    Me.aOfferOut_RecalculateDEV = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
    Me.aOfferOutHeader_AddOfferInHeader = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
    Me.aOfferOutHeader_ImportOfferInRows = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
    '
    'aOffersOutFinal
    '
    Me.aOffersOutFinal.Caption = "Offers Out Final"
    Me.aOffersOutFinal.Category = "RecordEdit"
    Me.aOffersOutFinal.ConfirmationMessage = Nothing
    Me.aOffersOutFinal.Id = "aOffersOutFinal"
    Me.aOffersOutFinal.ImageName = "MenuBar_SaveAndClose"
    Me.aOffersOutFinal.ToolTip = Nothing
    '
    'aOrderOfferedRows
    '
    Me.aOrderOfferedRows.Caption = "OrderOfferedRows"
    Me.aOrderOfferedRows.Category = "RecordEdit"
    Me.aOrderOfferedRows.ConfirmationMessage = Nothing
    Me.aOrderOfferedRows.Id = "aOrderOfferedRows"
    Me.aOrderOfferedRows.ToolTip = Nothing
    '
    'aTotableD_OfferOut
    '
    Me.aTotableD_OfferOut.Caption = "Delete row"
    Me.aTotableD_OfferOut.Category = "aTotableD_OfferOut"
    Me.aTotableD_OfferOut.ConfirmationMessage = Nothing
    Me.aTotableD_OfferOut.Id = "aTotableD_OfferOut"
    Me.aTotableD_OfferOut.ImageName = "table_delete"
    Me.aTotableD_OfferOut.TargetViewId = ""
    Me.aTotableD_OfferOut.ToolTip = Nothing
    '
    'aTotable_OfferOut
    '
    Me.aTotable_OfferOut.Caption = "Add row"
    Me.aTotable_OfferOut.Category = "aTotable_OfferOut"
    Me.aTotable_OfferOut.ConfirmationMessage = Nothing
    Me.aTotable_OfferOut.Id = "aTotable_OfferOut"
    Me.aTotable_OfferOut.ImageName = "table_add"
    Me.aTotable_OfferOut.TargetViewId = ""
    Me.aTotable_OfferOut.ToolTip = Nothing
    '
    'aUp_OfferOut
    '
    Me.aUp_OfferOut.Caption = "Up"
    Me.aUp_OfferOut.Category = "RecordsNavigation"
    Me.aUp_OfferOut.ConfirmationMessage = Nothing
    Me.aUp_OfferOut.Id = "aUp_OfferOut"
    Me.aUp_OfferOut.ImageName = "arrow_up_green"
    Me.aUp_OfferOut.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aUp_OfferOut.ToolTip = Nothing
    '
    'aDown_OfferOut
    '
    Me.aDown_OfferOut.Caption = "Down"
    Me.aDown_OfferOut.Category = "RecordsNavigation"
    Me.aDown_OfferOut.ConfirmationMessage = Nothing
    Me.aDown_OfferOut.Id = "aDown_OfferOut"
    Me.aDown_OfferOut.ImageName = "arrow_down_green"
    Me.aDown_OfferOut.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aDown_OfferOut.ToolTip = Nothing
    '
    'aCloneOfferOut
    '
    Me.aCloneOfferOut.Caption = "Clone selected OfferOut"
    Me.aCloneOfferOut.Category = "ObjectsCreation"
    Me.aCloneOfferOut.ConfirmationMessage = Nothing
    Me.aCloneOfferOut.Id = "aCloneOfferOut"
    Me.aCloneOfferOut.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aCloneOfferOut.ToolTip = Nothing
    '
    'aCreateOrderIn_From_OfferOut
    '
    Me.aCreateOrderIn_From_OfferOut.AcceptButtonCaption = Nothing
    Me.aCreateOrderIn_From_OfferOut.CancelButtonCaption = Nothing
    Me.aCreateOrderIn_From_OfferOut.Caption = "Create OrderIn"
    Me.aCreateOrderIn_From_OfferOut.Category = "ObjectsCreation"
    Me.aCreateOrderIn_From_OfferOut.ConfirmationMessage = Nothing
    Me.aCreateOrderIn_From_OfferOut.Id = "aCreateOrderIn_From_OfferOut"
    Me.aCreateOrderIn_From_OfferOut.ImageName = "document_down"
    Me.aCreateOrderIn_From_OfferOut.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aCreateOrderIn_From_OfferOut.TargetViewId = ""
    Me.aCreateOrderIn_From_OfferOut.ToolTip = Nothing
    '
    'aCloneOfferOut_CRM
    '
    Me.aCloneOfferOut_CRM.AcceptButtonCaption = Nothing
    Me.aCloneOfferOut_CRM.CancelButtonCaption = Nothing
    Me.aCloneOfferOut_CRM.Caption = "CloneOfferOut CRM"
    Me.aCloneOfferOut_CRM.Category = "ObjectsCreation"
    Me.aCloneOfferOut_CRM.ConfirmationMessage = Nothing
    Me.aCloneOfferOut_CRM.Id = "aCloneOfferOut_CRM"
    Me.aCloneOfferOut_CRM.ImageName = "Action_CloneMerge_Clone_Object"
    Me.aCloneOfferOut_CRM.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aCloneOfferOut_CRM.ToolTip = Nothing
    '
    'aOffersOut_ChangeRows
    '
    Me.aOffersOut_ChangeRows.AcceptButtonCaption = Nothing
    Me.aOffersOut_ChangeRows.CancelButtonCaption = Nothing
    Me.aOffersOut_ChangeRows.Caption = "Change data in selected rows"
    Me.aOffersOut_ChangeRows.ConfirmationMessage = Nothing
    Me.aOffersOut_ChangeRows.Id = "aOffersOut_ChangeRows"
    Me.aOffersOut_ChangeRows.ImageName = "Action_EditModel"
    Me.aOffersOut_ChangeRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
    Me.aOffersOut_ChangeRows.ToolTip = Nothing
    '
    'aOffersOutFinalWidthVersion
    '
    Me.aOffersOutFinalWidthVersion.AcceptButtonCaption = Nothing
    Me.aOffersOutFinalWidthVersion.CancelButtonCaption = Nothing
    Me.aOffersOutFinalWidthVersion.Caption = "Offers Out Final Width Version"
    Me.aOffersOutFinalWidthVersion.Category = "RecordEdit"
    Me.aOffersOutFinalWidthVersion.ConfirmationMessage = Nothing
    Me.aOffersOutFinalWidthVersion.Id = "aOffersOutFinalWidthVersion"
    Me.aOffersOutFinalWidthVersion.ImageName = "MenuBar_SaveAndClose"
    Me.aOffersOutFinalWidthVersion.ToolTip = Nothing
    '
    'aGenerateOfferOutCost
    '
    Me.aGenerateOfferOutCost.Caption = "Generate Offer Out Cost"
    Me.aGenerateOfferOutCost.Category = "ObjectsCreation"
    Me.aGenerateOfferOutCost.ConfirmationMessage = Nothing
    Me.aGenerateOfferOutCost.Id = "aGenerateOfferOutCost"
    Me.aGenerateOfferOutCost.ImageName = "stopwatch_run"
    Me.aGenerateOfferOutCost.TargetViewId = "OfferOutHeader_OfferOutCostRows_ListView"
    Me.aGenerateOfferOutCost.ToolTip = Nothing
    '
    'aImportRecipe
    '
    Me.aImportRecipe.AcceptButtonCaption = Nothing
    Me.aImportRecipe.CancelButtonCaption = Nothing
    Me.aImportRecipe.Caption = "Import Recipe"
    Me.aImportRecipe.ConfirmationMessage = Nothing
    Me.aImportRecipe.Id = "aImportRecipe"
    Me.aImportRecipe.ToolTip = Nothing
    '
    'aInsert_Discount_RowOther
    '
    Me.aInsert_Discount_RowOther.AcceptButtonCaption = Nothing
    Me.aInsert_Discount_RowOther.CancelButtonCaption = Nothing
    Me.aInsert_Discount_RowOther.Caption = "Insert discount row"
    Me.aInsert_Discount_RowOther.Category = "aInsert_Discount_RowOther"
    Me.aInsert_Discount_RowOther.ConfirmationMessage = Nothing
    Me.aInsert_Discount_RowOther.Id = "aInsert_Discount_RowOther"
    Me.aInsert_Discount_RowOther.TargetViewId = ""
    Me.aInsert_Discount_RowOther.ToolTip = Nothing
    '
    'aInsertServicesToOfferOut
    '
    Me.aInsertServicesToOfferOut.AcceptButtonCaption = Nothing
    Me.aInsertServicesToOfferOut.CancelButtonCaption = Nothing
    Me.aInsertServicesToOfferOut.Caption = "aInsert Services To Offer Out"
    Me.aInsertServicesToOfferOut.ConfirmationMessage = Nothing
    Me.aInsertServicesToOfferOut.Id = "aInsertServicesToOfferOut"
    Me.aInsertServicesToOfferOut.TargetViewId = ""
    Me.aInsertServicesToOfferOut.ToolTip = Nothing
    '
    'aBackToRowEdit_OfferOut
    '
    Me.aBackToRowEdit_OfferOut.Caption = "Edit row"
    Me.aBackToRowEdit_OfferOut.Category = "aBackToRowEdit_OfferOut"
    Me.aBackToRowEdit_OfferOut.ConfirmationMessage = Nothing
    Me.aBackToRowEdit_OfferOut.Id = "aBackToRowEdit_OfferOut"
    Me.aBackToRowEdit_OfferOut.ImageName = "table_refresh"
    Me.aBackToRowEdit_OfferOut.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aBackToRowEdit_OfferOut.TargetViewId = ""
    Me.aBackToRowEdit_OfferOut.ToolTip = Nothing
    Me.aBackToRowEdit_OfferOut.TypeOfView = GetType(DevExpress.ExpressApp.View)
    '
    'aOfferOut_ChangeState
    '
    Me.aOfferOut_ChangeState.AcceptButtonCaption = Nothing
    Me.aOfferOut_ChangeState.CancelButtonCaption = Nothing
    Me.aOfferOut_ChangeState.Caption = "OfferOut Change State"
    Me.aOfferOut_ChangeState.ConfirmationMessage = Nothing
    Me.aOfferOut_ChangeState.Id = "aOfferOut_ChangeState"
    Me.aOfferOut_ChangeState.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
    Me.aOfferOut_ChangeState.TargetViewId = ""
    Me.aOfferOut_ChangeState.ToolTip = Nothing
    '
    'aGeneratePDFandSendDefaultMailClient
    '
    Me.aGeneratePDFandSendDefaultMailClient.Caption = "aGenerate PDFand Send Default Mail Client"
    Me.aGeneratePDFandSendDefaultMailClient.ConfirmationMessage = Nothing
    Me.aGeneratePDFandSendDefaultMailClient.Id = "aGeneratePDFandSendDefaultMailClient"
    Me.aGeneratePDFandSendDefaultMailClient.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aGeneratePDFandSendDefaultMailClient.TargetObjectType = GetType(OfferOutHeader)
    Me.aGeneratePDFandSendDefaultMailClient.ToolTip = Nothing
    '
    'aBackToEditOfferOut
    '
    Me.aBackToEditOfferOut.Caption = "aBackToEditOfferOut"
    Me.aBackToEditOfferOut.Category = "Edit"
    Me.aBackToEditOfferOut.ConfirmationMessage = Nothing
    Me.aBackToEditOfferOut.Id = "aBackToEditOfferOut"
    Me.aBackToEditOfferOut.ImageName = "table_refresh"
    Me.aBackToEditOfferOut.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aBackToEditOfferOut.TargetObjectType = GetType(OfferOutHeader)
    Me.aBackToEditOfferOut.TargetViewId = ""
    Me.aBackToEditOfferOut.ToolTip = Nothing
    Me.aBackToEditOfferOut.TypeOfView = GetType(DevExpress.ExpressApp.View)
    '
    'aProductVariableFinder
    '
    Me.aProductVariableFinder.AcceptButtonCaption = Nothing
    Me.aProductVariableFinder.CancelButtonCaption = Nothing
    Me.aProductVariableFinder.Caption = "aProductVariableFinder"
    Me.aProductVariableFinder.ConfirmationMessage = Nothing
    Me.aProductVariableFinder.Id = "aProductVariableFinder"
    Me.aProductVariableFinder.TargetObjectType = GetType(OfferOutRows)
    Me.aProductVariableFinder.TargetViewId = ""
    Me.aProductVariableFinder.ToolTip = Nothing
    '
    'aImportOrderInRows
    '
    Me.aImportOrderInRows.AcceptButtonCaption = Nothing
    Me.aImportOrderInRows.CancelButtonCaption = Nothing
    Me.aImportOrderInRows.Caption = "Import Order In Rows"
    Me.aImportOrderInRows.ConfirmationMessage = Nothing
    Me.aImportOrderInRows.Id = "aImportOrderInRows"
    Me.aImportOrderInRows.TargetObjectType = GetType(OfferOutRows)
    Me.aImportOrderInRows.TargetViewId = "OfferOutHeader_OfferOutRows_ListView"
    Me.aImportOrderInRows.ToolTip = Nothing
    '
    'aOfferOut_RecalculateDEV
    '
    Me.aOfferOut_RecalculateDEV.AcceptButtonCaption = Nothing
    Me.aOfferOut_RecalculateDEV.CancelButtonCaption = Nothing
    Me.aOfferOut_RecalculateDEV.Caption = "aOfferOut_RecalculateDEV"
    Me.aOfferOut_RecalculateDEV.ConfirmationMessage = Nothing
    Me.aOfferOut_RecalculateDEV.Id = "aOfferOut_RecalculateDEV"
    Me.aOfferOut_RecalculateDEV.TargetObjectType = GetType(OfferOutHeader)
    Me.aOfferOut_RecalculateDEV.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
    Me.aOfferOut_RecalculateDEV.ToolTip = Nothing
    Me.aOfferOut_RecalculateDEV.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
    '
    'aOfferOutHeader_AddOfferInHeader
    '
    Me.aOfferOutHeader_AddOfferInHeader.AcceptButtonCaption = Nothing
    Me.aOfferOutHeader_AddOfferInHeader.CancelButtonCaption = Nothing
    Me.aOfferOutHeader_AddOfferInHeader.Caption = "aOfferOutHeader_AddOfferInHeader"
    Me.aOfferOutHeader_AddOfferInHeader.Category = "ObjectsCreation"
    Me.aOfferOutHeader_AddOfferInHeader.ConfirmationMessage = Nothing
    Me.aOfferOutHeader_AddOfferInHeader.Id = "aOfferOutHeader_AddOfferInHeader"
    Me.aOfferOutHeader_AddOfferInHeader.TargetObjectType = GetType(OfferInHeader)
    Me.aOfferOutHeader_AddOfferInHeader.TargetViewId = ""
    Me.aOfferOutHeader_AddOfferInHeader.ToolTip = Nothing
    '
    'aOfferOutHeader_ImportOfferInRows
    '
    Me.aOfferOutHeader_ImportOfferInRows.AcceptButtonCaption = Nothing
    Me.aOfferOutHeader_ImportOfferInRows.CancelButtonCaption = Nothing
    Me.aOfferOutHeader_ImportOfferInRows.Caption = "aOfferOutHeader_ImportOfferInRows"
    Me.aOfferOutHeader_ImportOfferInRows.ConfirmationMessage = Nothing
    Me.aOfferOutHeader_ImportOfferInRows.Id = "aOfferOutHeader_ImportOfferInRows"
    Me.aOfferOutHeader_ImportOfferInRows.TargetObjectType = GetType(OfferOutRows)
    Me.aOfferOutHeader_ImportOfferInRows.TargetViewId = "OfferOutHeader_OfferOutRows_ListView"
    Me.aOfferOutHeader_ImportOfferInRows.ToolTip = Nothing
    '
    'OffersOutVC
    '
    Me.Actions.Add(Me.aOffersOutFinal)
    Me.Actions.Add(Me.aOrderOfferedRows)
    Me.Actions.Add(Me.aTotableD_OfferOut)
    Me.Actions.Add(Me.aTotable_OfferOut)
    Me.Actions.Add(Me.aUp_OfferOut)
    Me.Actions.Add(Me.aDown_OfferOut)
    Me.Actions.Add(Me.aCloneOfferOut)
    Me.Actions.Add(Me.aCreateOrderIn_From_OfferOut)
    Me.Actions.Add(Me.aCloneOfferOut_CRM)
    Me.Actions.Add(Me.aOffersOut_ChangeRows)
    Me.Actions.Add(Me.aOffersOutFinalWidthVersion)
    Me.Actions.Add(Me.aGenerateOfferOutCost)
    Me.Actions.Add(Me.aImportRecipe)
    Me.Actions.Add(Me.aInsert_Discount_RowOther)
    Me.Actions.Add(Me.aInsertServicesToOfferOut)
    Me.Actions.Add(Me.aBackToRowEdit_OfferOut)
    Me.Actions.Add(Me.aOfferOut_ChangeState)
    Me.Actions.Add(Me.aGeneratePDFandSendDefaultMailClient)
    Me.Actions.Add(Me.aBackToEditOfferOut)
    Me.Actions.Add(Me.aProductVariableFinder)
    Me.Actions.Add(Me.aImportOrderInRows)
    Me.Actions.Add(Me.aOfferOut_RecalculateDEV)
    Me.Actions.Add(Me.aOfferOutHeader_AddOfferInHeader)
    Me.Actions.Add(Me.aOfferOutHeader_ImportOfferInRows)

End Sub
  Friend WithEvents aOffersOutFinal As DevExpress.ExpressApp.Actions.SimpleAction
  Friend WithEvents aOrderOfferedRows As DevExpress.ExpressApp.Actions.SimpleAction
  Friend WithEvents aTotableD_OfferOut As DevExpress.ExpressApp.Actions.SimpleAction
  Friend WithEvents aTotable_OfferOut As DevExpress.ExpressApp.Actions.SimpleAction
  Friend WithEvents aUp_OfferOut As DevExpress.ExpressApp.Actions.SimpleAction
  Friend WithEvents aDown_OfferOut As DevExpress.ExpressApp.Actions.SimpleAction
  Friend WithEvents aCloneOfferOut As DevExpress.ExpressApp.Actions.SimpleAction
  Friend WithEvents aCreateOrderIn_From_OfferOut As DevExpress.ExpressApp.Actions.PopupWindowShowAction
  Friend WithEvents aCloneOfferOut_CRM As DevExpress.ExpressApp.Actions.PopupWindowShowAction
  Friend WithEvents aOffersOut_ChangeRows As DevExpress.ExpressApp.Actions.PopupWindowShowAction
  Friend WithEvents aOffersOutFinalWidthVersion As DevExpress.ExpressApp.Actions.PopupWindowShowAction
  Friend WithEvents aGenerateOfferOutCost As DevExpress.ExpressApp.Actions.SimpleAction
  Friend WithEvents aImportRecipe As DevExpress.ExpressApp.Actions.PopupWindowShowAction
  Friend WithEvents aInsert_Discount_RowOther As DevExpress.ExpressApp.Actions.PopupWindowShowAction
  Friend WithEvents aInsertServicesToOfferOut As DevExpress.ExpressApp.Actions.PopupWindowShowAction
  Friend WithEvents aBackToRowEdit_OfferOut As DevExpress.ExpressApp.Actions.SimpleAction
  Friend WithEvents aOfferOut_ChangeState As DevExpress.ExpressApp.Actions.PopupWindowShowAction
  Friend WithEvents aBackToEditOfferOut As DevExpress.ExpressApp.Actions.SimpleAction
  Friend WithEvents aProductVariableFinder As DevExpress.ExpressApp.Actions.PopupWindowShowAction
  Friend WithEvents aImportOrderInRows As DevExpress.ExpressApp.Actions.PopupWindowShowAction
  Friend WithEvents aOfferOut_RecalculateDEV As DevExpress.ExpressApp.Actions.PopupWindowShowAction
  Friend WithEvents aOfferOutHeader_AddOfferInHeader As DevExpress.ExpressApp.Actions.PopupWindowShowAction
  Friend WithEvents aOfferOutHeader_ImportOfferInRows As DevExpress.ExpressApp.Actions.PopupWindowShowAction
  Protected WithEvents aGeneratePDFandSendDefaultMailClient As DevExpress.ExpressApp.Actions.SimpleAction
End Class

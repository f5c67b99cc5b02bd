Partial Class OffersInVC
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
        Me.aTotableD_OfferIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aTotable_OfferIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aUp_OfferIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aDown_OfferIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aOffersInFinal = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aOffersIn_ChangeRows = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aInsertServicesToOfferIN = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aBackToRowEdit_OfferIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aOfferIn_ChangeState = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aCloneOfferIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aPrintOfferIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aOfferIn_CreateDeliveryNoteIn = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aOfferIn_RegenerateDEV = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aOfferInHeader_AddOfferOutHeader = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aTotableD_OfferIn
        '
        Me.aTotableD_OfferIn.Caption = "Delete row"
        Me.aTotableD_OfferIn.Category = "aTotableD_OfferIn"
        Me.aTotableD_OfferIn.ConfirmationMessage = Nothing
        Me.aTotableD_OfferIn.Id = "aTotableD_OfferIn"
        Me.aTotableD_OfferIn.ImageName = "table_delete"
        Me.aTotableD_OfferIn.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aTotableD_OfferIn.Shortcut = Nothing
        Me.aTotableD_OfferIn.Tag = Nothing
        Me.aTotableD_OfferIn.TargetObjectsCriteria = Nothing
        Me.aTotableD_OfferIn.TargetViewId = ""
        Me.aTotableD_OfferIn.ToolTip = Nothing
        Me.aTotableD_OfferIn.TypeOfView = Nothing
        '
        'aTotable_OfferIn
        '
        Me.aTotable_OfferIn.Caption = "Add row"
        Me.aTotable_OfferIn.Category = "aTotable_OfferIn"
        Me.aTotable_OfferIn.ConfirmationMessage = Nothing
        Me.aTotable_OfferIn.Id = "aTotable_OfferIn"
        Me.aTotable_OfferIn.ImageName = "table_add"
        Me.aTotable_OfferIn.Shortcut = Nothing
        Me.aTotable_OfferIn.Tag = Nothing
        Me.aTotable_OfferIn.TargetObjectsCriteria = Nothing
        Me.aTotable_OfferIn.TargetViewId = ""
        Me.aTotable_OfferIn.ToolTip = Nothing
        Me.aTotable_OfferIn.TypeOfView = Nothing
        '
        'aUp_OfferIn
        '
        Me.aUp_OfferIn.Caption = "Up"
        Me.aUp_OfferIn.Category = "RecordsNavigation"
        Me.aUp_OfferIn.ConfirmationMessage = Nothing
        Me.aUp_OfferIn.Id = "aUp_OfferIn"
        Me.aUp_OfferIn.ImageName = "arrow_up_green"
        Me.aUp_OfferIn.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aUp_OfferIn.Shortcut = Nothing
        Me.aUp_OfferIn.Tag = Nothing
        Me.aUp_OfferIn.TargetObjectsCriteria = Nothing
        Me.aUp_OfferIn.TargetViewId = Nothing
        Me.aUp_OfferIn.ToolTip = Nothing
        Me.aUp_OfferIn.TypeOfView = Nothing
        '
        'aDown_OfferIn
        '
        Me.aDown_OfferIn.Caption = "Down"
        Me.aDown_OfferIn.Category = "RecordsNavigation"
        Me.aDown_OfferIn.ConfirmationMessage = Nothing
        Me.aDown_OfferIn.Id = "aDown_OfferIn"
        Me.aDown_OfferIn.ImageName = "arrow_down_green"
        Me.aDown_OfferIn.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aDown_OfferIn.Shortcut = Nothing
        Me.aDown_OfferIn.Tag = Nothing
        Me.aDown_OfferIn.TargetObjectsCriteria = Nothing
        Me.aDown_OfferIn.TargetViewId = Nothing
        Me.aDown_OfferIn.ToolTip = Nothing
        Me.aDown_OfferIn.TypeOfView = Nothing
        '
        'aOffersInFinal
        '
        Me.aOffersInFinal.Caption = "aOffersInFinal"
        Me.aOffersInFinal.Category = "RecordEdit"
        Me.aOffersInFinal.ConfirmationMessage = Nothing
        Me.aOffersInFinal.Id = "aOffersInFinal"
        Me.aOffersInFinal.ImageName = "MenuBar_SaveAndClose"
        Me.aOffersInFinal.Shortcut = Nothing
        Me.aOffersInFinal.Tag = Nothing
        Me.aOffersInFinal.TargetObjectsCriteria = Nothing
        Me.aOffersInFinal.TargetViewId = Nothing
        Me.aOffersInFinal.ToolTip = Nothing
        Me.aOffersInFinal.TypeOfView = Nothing
        '
        'aOffersIn_ChangeRows
        '
        Me.aOffersIn_ChangeRows.AcceptButtonCaption = Nothing
        Me.aOffersIn_ChangeRows.CancelButtonCaption = Nothing
        Me.aOffersIn_ChangeRows.Caption = "Change data in selected rows"
        Me.aOffersIn_ChangeRows.ConfirmationMessage = Nothing
        Me.aOffersIn_ChangeRows.Id = "aOffersIn_ChangeRows"
        Me.aOffersIn_ChangeRows.ImageName = "Action_EditModel"
        Me.aOffersIn_ChangeRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aOffersIn_ChangeRows.Shortcut = Nothing
        Me.aOffersIn_ChangeRows.Tag = Nothing
        Me.aOffersIn_ChangeRows.TargetObjectsCriteria = Nothing
        Me.aOffersIn_ChangeRows.TargetViewId = Nothing
        Me.aOffersIn_ChangeRows.ToolTip = Nothing
        Me.aOffersIn_ChangeRows.TypeOfView = Nothing
        '
        'aInsertServicesToOfferIN
        '
        Me.aInsertServicesToOfferIN.AcceptButtonCaption = Nothing
        Me.aInsertServicesToOfferIN.CancelButtonCaption = Nothing
        Me.aInsertServicesToOfferIN.Caption = "aInsert Services To Offer IN"
        Me.aInsertServicesToOfferIN.ConfirmationMessage = Nothing
        Me.aInsertServicesToOfferIN.Id = "aInsertServicesToOfferIN"
        Me.aInsertServicesToOfferIN.ImageName = Nothing
        Me.aInsertServicesToOfferIN.Shortcut = Nothing
        Me.aInsertServicesToOfferIN.Tag = Nothing
        Me.aInsertServicesToOfferIN.TargetObjectsCriteria = Nothing
        Me.aInsertServicesToOfferIN.TargetViewId = ""
        Me.aInsertServicesToOfferIN.ToolTip = Nothing
        Me.aInsertServicesToOfferIN.TypeOfView = Nothing
        '
        'aBackToRowEdit_OfferIn
        '
        Me.aBackToRowEdit_OfferIn.Caption = "Edit row"
        Me.aBackToRowEdit_OfferIn.Category = "aBackToRowEdit_OfferIn"
        Me.aBackToRowEdit_OfferIn.ConfirmationMessage = Nothing
        Me.aBackToRowEdit_OfferIn.Id = "aBackToRowEdit_OfferIn"
        Me.aBackToRowEdit_OfferIn.ImageName = Nothing
        Me.aBackToRowEdit_OfferIn.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aBackToRowEdit_OfferIn.Shortcut = Nothing
        Me.aBackToRowEdit_OfferIn.Tag = Nothing
        Me.aBackToRowEdit_OfferIn.TargetObjectsCriteria = Nothing
        Me.aBackToRowEdit_OfferIn.TargetViewId = ""
        Me.aBackToRowEdit_OfferIn.ToolTip = Nothing
        Me.aBackToRowEdit_OfferIn.TypeOfView = GetType(DevExpress.ExpressApp.View)
        '
        'aOfferIn_ChangeState
        '
        Me.aOfferIn_ChangeState.AcceptButtonCaption = Nothing
        Me.aOfferIn_ChangeState.CancelButtonCaption = Nothing
        Me.aOfferIn_ChangeState.Caption = "OfferIn Change State"
        Me.aOfferIn_ChangeState.ConfirmationMessage = Nothing
        Me.aOfferIn_ChangeState.Id = "aOfferIn_ChangeState"
        Me.aOfferIn_ChangeState.ImageName = Nothing
        Me.aOfferIn_ChangeState.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aOfferIn_ChangeState.Shortcut = Nothing
        Me.aOfferIn_ChangeState.Tag = Nothing
        Me.aOfferIn_ChangeState.TargetObjectsCriteria = Nothing
        Me.aOfferIn_ChangeState.TargetViewId = ""
        Me.aOfferIn_ChangeState.ToolTip = Nothing
        Me.aOfferIn_ChangeState.TypeOfView = Nothing
        '
        'aCloneOfferIn
        '
        Me.aCloneOfferIn.Caption = "aClone Offer In"
        Me.aCloneOfferIn.Category = "ObjectsCreation"
        Me.aCloneOfferIn.ConfirmationMessage = Nothing
        Me.aCloneOfferIn.Id = "aCloneOfferIn"
        Me.aCloneOfferIn.ImageName = Nothing
        Me.aCloneOfferIn.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aCloneOfferIn.Shortcut = Nothing
        Me.aCloneOfferIn.Tag = Nothing
        Me.aCloneOfferIn.TargetObjectsCriteria = Nothing
        Me.aCloneOfferIn.TargetObjectType = GetType(OfferInHeader)
        Me.aCloneOfferIn.TargetViewId = Nothing
        Me.aCloneOfferIn.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aCloneOfferIn.ToolTip = Nothing
        Me.aCloneOfferIn.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'aPrintOfferIn
        '
        Me.aPrintOfferIn.Caption = "aPrint Offer In"
        Me.aPrintOfferIn.Category = "View"
        Me.aPrintOfferIn.ConfirmationMessage = Nothing
        Me.aPrintOfferIn.Id = "aPrintOfferIn"
        Me.aPrintOfferIn.ImageName = Nothing
        Me.aPrintOfferIn.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aPrintOfferIn.Shortcut = Nothing
        Me.aPrintOfferIn.Tag = Nothing
        Me.aPrintOfferIn.TargetObjectsCriteria = Nothing
        Me.aPrintOfferIn.TargetObjectType = GetType(OfferInHeader)
        Me.aPrintOfferIn.TargetViewId = Nothing
        Me.aPrintOfferIn.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aPrintOfferIn.ToolTip = Nothing
        Me.aPrintOfferIn.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'aOfferIn_CreateDeliveryNoteIn
        '
        Me.aOfferIn_CreateDeliveryNoteIn.AcceptButtonCaption = Nothing
        Me.aOfferIn_CreateDeliveryNoteIn.CancelButtonCaption = Nothing
        Me.aOfferIn_CreateDeliveryNoteIn.Caption = "aOfferIn_CreateDeliveryNoteIn"
        Me.aOfferIn_CreateDeliveryNoteIn.Category = "ObjectsCreation"
        Me.aOfferIn_CreateDeliveryNoteIn.ConfirmationMessage = Nothing
        Me.aOfferIn_CreateDeliveryNoteIn.Id = "aOfferIn_CreateDeliveryNoteIn"
        Me.aOfferIn_CreateDeliveryNoteIn.ImageName = Nothing
        Me.aOfferIn_CreateDeliveryNoteIn.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aOfferIn_CreateDeliveryNoteIn.Shortcut = Nothing
        Me.aOfferIn_CreateDeliveryNoteIn.Tag = Nothing
        Me.aOfferIn_CreateDeliveryNoteIn.TargetObjectsCriteria = Nothing
        Me.aOfferIn_CreateDeliveryNoteIn.TargetObjectType = GetType(OfferInHeader)
        Me.aOfferIn_CreateDeliveryNoteIn.TargetViewId = Nothing
        Me.aOfferIn_CreateDeliveryNoteIn.ToolTip = Nothing
        Me.aOfferIn_CreateDeliveryNoteIn.TypeOfView = Nothing
        '
        'aOfferIn_RegenerateDEV
        '
        Me.aOfferIn_RegenerateDEV.AcceptButtonCaption = Nothing
        Me.aOfferIn_RegenerateDEV.CancelButtonCaption = Nothing
        Me.aOfferIn_RegenerateDEV.Caption = "aOfferIn_RegenerateDEV"
        Me.aOfferIn_RegenerateDEV.ConfirmationMessage = Nothing
        Me.aOfferIn_RegenerateDEV.Id = "aOfferIn_RegenerateDEV"
        Me.aOfferIn_RegenerateDEV.ImageName = Nothing
        Me.aOfferIn_RegenerateDEV.Shortcut = Nothing
        Me.aOfferIn_RegenerateDEV.Tag = Nothing
        Me.aOfferIn_RegenerateDEV.TargetObjectsCriteria = Nothing
        Me.aOfferIn_RegenerateDEV.TargetObjectType = GetType(OfferInHeader)
        Me.aOfferIn_RegenerateDEV.TargetViewId = Nothing
        Me.aOfferIn_RegenerateDEV.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aOfferIn_RegenerateDEV.ToolTip = Nothing
        Me.aOfferIn_RegenerateDEV.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aOfferInHeader_AddOfferOutHeader
        '
        Me.aOfferInHeader_AddOfferOutHeader.AcceptButtonCaption = Nothing
        Me.aOfferInHeader_AddOfferOutHeader.CancelButtonCaption = Nothing
        Me.aOfferInHeader_AddOfferOutHeader.Caption = "aOfferInHeader_AddOfferOutHeader"
        Me.aOfferInHeader_AddOfferOutHeader.ConfirmationMessage = Nothing
        Me.aOfferInHeader_AddOfferOutHeader.Id = "aOfferInHeader_AddOfferOutHeader"
        Me.aOfferInHeader_AddOfferOutHeader.ImageName = Nothing
        Me.aOfferInHeader_AddOfferOutHeader.Shortcut = Nothing
        Me.aOfferInHeader_AddOfferOutHeader.Tag = Nothing
        Me.aOfferInHeader_AddOfferOutHeader.TargetObjectsCriteria = Nothing
        Me.aOfferInHeader_AddOfferOutHeader.TargetObjectType = GetType(OfferInHeader)
        Me.aOfferInHeader_AddOfferOutHeader.TargetViewId = Nothing
        Me.aOfferInHeader_AddOfferOutHeader.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aOfferInHeader_AddOfferOutHeader.ToolTip = Nothing
        Me.aOfferInHeader_AddOfferOutHeader.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)

    End Sub
    Friend WithEvents aTotableD_OfferIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aTotable_OfferIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aUp_OfferIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aDown_OfferIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aOffersInFinal As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aOffersIn_ChangeRows As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aInsertServicesToOfferIN As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aBackToRowEdit_OfferIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aOfferIn_ChangeState As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCloneOfferIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aPrintOfferIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aOfferIn_CreateDeliveryNoteIn As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aOfferIn_RegenerateDEV As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aOfferInHeader_AddOfferOutHeader As DevExpress.ExpressApp.Actions.PopupWindowShowAction

End Class

Partial Class StorageTransactionsOutVC
<System.Diagnostics.DebuggerNonUserCode()> _
Public Sub New(ByVal Container As System.ComponentModel.IContainer)
	MyClass.New()

	'Required for Windows.Forms Class Composition Designer support
	Container.Add(Me)

End Sub

<System.Diagnostics.DebuggerNonUserCode()> _
Protected Overrides Sub Dispose(ByVal disposing As Boolean)
	If disposing AndAlso (components IsNot Nothing) Then
		components.Dispose()
	End If
	MyBase.Dispose(disposing)
End Sub

'Required by the Windows.Forms Class Composition Designer
Private components As System.ComponentModel.IContainer

'NOTE: The following procedure is required by the Windows.Forms Class Composition Designer
'It can be modified using the Windows.Forms Class Composition Designer.  
'Do not modify it using the code editor.
<System.Diagnostics.DebuggerStepThrough()> _
Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.aFinalizeAndNew_StorageOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aToTable_StorageOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aSOFinList_Order = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aBackToEdit_StorageOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aToTableD_StorageOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aCreateDeliveryNote = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
    Me.aUp_StorageOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aDown_StorageOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aBackToStorageOutFromOrderIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aStorageOutStorno = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aFinalize_StorageOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aStorageOutFromPdaCollection = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
    Me.aCreatePDACollectionFromStorageOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aGenerateStorageOutPDACollection = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
    '
    'aFinalizeAndNew_StorageOut
    '
    Me.aFinalizeAndNew_StorageOut.Caption = "aStorage Out Final And New"
    Me.aFinalizeAndNew_StorageOut.Category = "RecordEdit"
    Me.aFinalizeAndNew_StorageOut.ConfirmationMessage = Nothing
    Me.aFinalizeAndNew_StorageOut.Id = "aFinalizeAndNew_StorageOut"
    Me.aFinalizeAndNew_StorageOut.ImageName = Nothing
    Me.aFinalizeAndNew_StorageOut.Shortcut = Nothing
    Me.aFinalizeAndNew_StorageOut.Tag = Nothing
    Me.aFinalizeAndNew_StorageOut.TargetObjectsCriteria = Nothing
    Me.aFinalizeAndNew_StorageOut.TargetViewId = Nothing
    Me.aFinalizeAndNew_StorageOut.ToolTip = Nothing
    Me.aFinalizeAndNew_StorageOut.TypeOfView = Nothing
    '
    'aToTable_StorageOut
    '
    Me.aToTable_StorageOut.Caption = "aSOHTo Table"
    Me.aToTable_StorageOut.Category = "aToTable_StorageOut"
    Me.aToTable_StorageOut.ConfirmationMessage = Nothing
    Me.aToTable_StorageOut.Id = "aToTable_StorageOut"
    Me.aToTable_StorageOut.ImageName = Nothing
    Me.aToTable_StorageOut.Shortcut = Nothing
    Me.aToTable_StorageOut.Tag = Nothing
    Me.aToTable_StorageOut.TargetObjectsCriteria = Nothing
    Me.aToTable_StorageOut.TargetViewId = Nothing
    Me.aToTable_StorageOut.ToolTip = Nothing
    Me.aToTable_StorageOut.TypeOfView = Nothing
    '
    'aSOFinList_Order
    '
    Me.aSOFinList_Order.Caption = "aSOFinList_Order"
    Me.aSOFinList_Order.ConfirmationMessage = Nothing
    Me.aSOFinList_Order.Id = "aSOFinList_Order"
    Me.aSOFinList_Order.ImageName = Nothing
    Me.aSOFinList_Order.Shortcut = Nothing
    Me.aSOFinList_Order.Tag = Nothing
    Me.aSOFinList_Order.TargetObjectsCriteria = Nothing
    Me.aSOFinList_Order.TargetViewId = "StorageOutRows_ListView_Order"
    Me.aSOFinList_Order.ToolTip = Nothing
    Me.aSOFinList_Order.TypeOfView = Nothing
    '
    'aBackToEdit_StorageOut
    '
    Me.aBackToEdit_StorageOut.Caption = "aBack To Edit SOH"
    Me.aBackToEdit_StorageOut.Category = "Edit"
    Me.aBackToEdit_StorageOut.ConfirmationMessage = Nothing
    Me.aBackToEdit_StorageOut.Id = "aBackToEdit_StorageOut"
    Me.aBackToEdit_StorageOut.ImageName = Nothing
    Me.aBackToEdit_StorageOut.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aBackToEdit_StorageOut.Shortcut = Nothing
    Me.aBackToEdit_StorageOut.Tag = Nothing
    Me.aBackToEdit_StorageOut.TargetObjectsCriteria = Nothing
    Me.aBackToEdit_StorageOut.TargetViewId = ""
    Me.aBackToEdit_StorageOut.ToolTip = Nothing
    Me.aBackToEdit_StorageOut.TypeOfView = Nothing
    '
    'aToTableD_StorageOut
    '
    Me.aToTableD_StorageOut.Caption = "Delete row"
    Me.aToTableD_StorageOut.Category = "aToTableD_StorageOut"
    Me.aToTableD_StorageOut.ConfirmationMessage = Nothing
    Me.aToTableD_StorageOut.Id = "aToTableD_StorageOut"
    Me.aToTableD_StorageOut.ImageName = Nothing
    Me.aToTableD_StorageOut.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aToTableD_StorageOut.Shortcut = Nothing
    Me.aToTableD_StorageOut.Tag = Nothing
    Me.aToTableD_StorageOut.TargetObjectsCriteria = Nothing
    Me.aToTableD_StorageOut.TargetViewId = ""
    Me.aToTableD_StorageOut.ToolTip = Nothing
    Me.aToTableD_StorageOut.TypeOfView = Nothing
    '
    'aCreateDeliveryNote
    '
    Me.aCreateDeliveryNote.AcceptButtonCaption = Nothing
    Me.aCreateDeliveryNote.CancelButtonCaption = Nothing
    Me.aCreateDeliveryNote.Caption = "Create Delivery Note"
    Me.aCreateDeliveryNote.ConfirmationMessage = Nothing
    Me.aCreateDeliveryNote.Id = "aCreateDeliveryNote"
    Me.aCreateDeliveryNote.ImageName = Nothing
    Me.aCreateDeliveryNote.Shortcut = Nothing
    Me.aCreateDeliveryNote.Tag = Nothing
    Me.aCreateDeliveryNote.TargetObjectsCriteria = Nothing
    Me.aCreateDeliveryNote.TargetViewId = Nothing
    Me.aCreateDeliveryNote.ToolTip = Nothing
    Me.aCreateDeliveryNote.TypeOfView = Nothing
    '
    'aUp_StorageOut
    '
    Me.aUp_StorageOut.Caption = "Up"
    Me.aUp_StorageOut.Category = "RecordsNavigation"
    Me.aUp_StorageOut.ConfirmationMessage = Nothing
    Me.aUp_StorageOut.Id = "aUp_StorageOut"
    Me.aUp_StorageOut.ImageName = "arrow_up_green"
    Me.aUp_StorageOut.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aUp_StorageOut.Shortcut = Nothing
    Me.aUp_StorageOut.Tag = Nothing
    Me.aUp_StorageOut.TargetObjectsCriteria = Nothing
    Me.aUp_StorageOut.TargetViewId = Nothing
    Me.aUp_StorageOut.ToolTip = Nothing
    Me.aUp_StorageOut.TypeOfView = Nothing
    '
    'aDown_StorageOut
    '
    Me.aDown_StorageOut.Caption = "Down"
    Me.aDown_StorageOut.Category = "RecordsNavigation"
    Me.aDown_StorageOut.ConfirmationMessage = Nothing
    Me.aDown_StorageOut.Id = "aDown_StorageOut"
    Me.aDown_StorageOut.ImageName = "arrow_down_green"
    Me.aDown_StorageOut.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aDown_StorageOut.Shortcut = Nothing
    Me.aDown_StorageOut.Tag = Nothing
    Me.aDown_StorageOut.TargetObjectsCriteria = Nothing
    Me.aDown_StorageOut.TargetViewId = Nothing
    Me.aDown_StorageOut.ToolTip = Nothing
    Me.aDown_StorageOut.TypeOfView = Nothing
    '
    'aBackToStorageOutFromOrderIn
    '
    Me.aBackToStorageOutFromOrderIn.Caption = "aBack To Storage Out From Order In"
    Me.aBackToStorageOutFromOrderIn.Category = "View"
    Me.aBackToStorageOutFromOrderIn.ConfirmationMessage = "Do you want to execute?"
    Me.aBackToStorageOutFromOrderIn.Id = "aBackToStorageOutFromOrderIn"
    Me.aBackToStorageOutFromOrderIn.ImageName = Nothing
    Me.aBackToStorageOutFromOrderIn.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aBackToStorageOutFromOrderIn.Shortcut = Nothing
    Me.aBackToStorageOutFromOrderIn.Tag = Nothing
    Me.aBackToStorageOutFromOrderIn.TargetObjectsCriteria = Nothing
    Me.aBackToStorageOutFromOrderIn.TargetViewId = ""
    Me.aBackToStorageOutFromOrderIn.ToolTip = Nothing
    Me.aBackToStorageOutFromOrderIn.TypeOfView = Nothing
    '
    'aStorageOutStorno
    '
    Me.aStorageOutStorno.Caption = "aStorage Out Storno"
    Me.aStorageOutStorno.Category = "Edit"
    Me.aStorageOutStorno.ConfirmationMessage = Nothing
    Me.aStorageOutStorno.Id = "aStorageOutStorno"
    Me.aStorageOutStorno.ImageName = "document_delete"
    Me.aStorageOutStorno.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aStorageOutStorno.Shortcut = Nothing
    Me.aStorageOutStorno.Tag = Nothing
    Me.aStorageOutStorno.TargetObjectsCriteria = Nothing
    Me.aStorageOutStorno.TargetObjectType = GetType(Business.StorageOutHeader)
    Me.aStorageOutStorno.TargetViewId = Nothing
    Me.aStorageOutStorno.ToolTip = Nothing
    Me.aStorageOutStorno.TypeOfView = Nothing
    '
    'aFinalize_StorageOut
    '
    Me.aFinalize_StorageOut.Caption = "aStorage Out Final"
    Me.aFinalize_StorageOut.Category = "RecordEdit"
    Me.aFinalize_StorageOut.ConfirmationMessage = Nothing
    Me.aFinalize_StorageOut.Id = "aFinalize_StorageOut"
    Me.aFinalize_StorageOut.ImageName = Nothing
    Me.aFinalize_StorageOut.Shortcut = Nothing
    Me.aFinalize_StorageOut.Tag = Nothing
    Me.aFinalize_StorageOut.TargetObjectsCriteria = Nothing
    Me.aFinalize_StorageOut.TargetObjectType = GetType(Business.StorageOutHeader)
    Me.aFinalize_StorageOut.TargetViewId = Nothing
    Me.aFinalize_StorageOut.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
    Me.aFinalize_StorageOut.ToolTip = Nothing
    Me.aFinalize_StorageOut.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
    '
    'aStorageOutFromPdaCollection
    '
    Me.aStorageOutFromPdaCollection.AcceptButtonCaption = Nothing
    Me.aStorageOutFromPdaCollection.CancelButtonCaption = Nothing
    Me.aStorageOutFromPdaCollection.Caption = "StorageOut From Pda Collection"
    Me.aStorageOutFromPdaCollection.Category = "aStorageOutFromPdaCollection"
    Me.aStorageOutFromPdaCollection.ConfirmationMessage = Nothing
    Me.aStorageOutFromPdaCollection.Id = "aStorageOutFromPdaCollection"
    Me.aStorageOutFromPdaCollection.ImageName = Nothing
    Me.aStorageOutFromPdaCollection.Shortcut = Nothing
    Me.aStorageOutFromPdaCollection.Tag = Nothing
    Me.aStorageOutFromPdaCollection.TargetObjectsCriteria = Nothing
    Me.aStorageOutFromPdaCollection.TargetViewId = Nothing
    Me.aStorageOutFromPdaCollection.ToolTip = Nothing
    Me.aStorageOutFromPdaCollection.TypeOfView = Nothing
    '
    'aCreatePDACollectionFromStorageOut
    '
    Me.aCreatePDACollectionFromStorageOut.Caption = "aCreatePDACollectionFromStorageOut"
    Me.aCreatePDACollectionFromStorageOut.Category = "aCreatePDACollectionFromStorageOut"
    Me.aCreatePDACollectionFromStorageOut.ConfirmationMessage = Nothing
    Me.aCreatePDACollectionFromStorageOut.Id = "aCreatePDACollectionFromStorageOut"
    Me.aCreatePDACollectionFromStorageOut.ImageName = "pda"
    Me.aCreatePDACollectionFromStorageOut.Shortcut = Nothing
    Me.aCreatePDACollectionFromStorageOut.Tag = Nothing
    Me.aCreatePDACollectionFromStorageOut.TargetObjectsCriteria = Nothing
    Me.aCreatePDACollectionFromStorageOut.TargetViewId = Nothing
    Me.aCreatePDACollectionFromStorageOut.ToolTip = Nothing
    Me.aCreatePDACollectionFromStorageOut.TypeOfView = Nothing
    '
    'aGenerateStorageOutPDACollection
    '
    Me.aGenerateStorageOutPDACollection.AcceptButtonCaption = Nothing
    Me.aGenerateStorageOutPDACollection.CancelButtonCaption = Nothing
    Me.aGenerateStorageOutPDACollection.Caption = "aGenerateStorageOutPDACollection"
    Me.aGenerateStorageOutPDACollection.Category = "Edit"
    Me.aGenerateStorageOutPDACollection.ConfirmationMessage = Nothing
    Me.aGenerateStorageOutPDACollection.Id = "aGenerateStorageOutPDACollection"
    Me.aGenerateStorageOutPDACollection.ImageName = Nothing
    Me.aGenerateStorageOutPDACollection.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aGenerateStorageOutPDACollection.Shortcut = Nothing
    Me.aGenerateStorageOutPDACollection.Tag = Nothing
    Me.aGenerateStorageOutPDACollection.TargetObjectsCriteria = Nothing
    Me.aGenerateStorageOutPDACollection.TargetObjectType = GetType(Business.StorageOutHeader)
    Me.aGenerateStorageOutPDACollection.TargetViewId = Nothing
    Me.aGenerateStorageOutPDACollection.ToolTip = Nothing
    Me.aGenerateStorageOutPDACollection.TypeOfView = Nothing

End Sub
    Friend WithEvents aFinalizeAndNew_StorageOut As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aToTable_StorageOut As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aSOFinList_Order As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aBackToEdit_StorageOut As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aToTableD_StorageOut As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCreateDeliveryNote As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aUp_StorageOut As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aDown_StorageOut As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aBackToStorageOutFromOrderIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aStorageOutStorno As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFinalize_StorageOut As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aStorageOutFromPdaCollection As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCreatePDACollectionFromStorageOut As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGenerateStorageOutPDACollection As DevExpress.ExpressApp.Actions.PopupWindowShowAction

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StorageTransactionsInVC
    Inherits DevExpress.ExpressApp.ViewController

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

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
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aDown_StorageIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aUp_StorageIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aToTableD_SIH = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aFinalizeAndNew_StorageIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aToTable_StorageIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aBackToEdit_StorageInHeader = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aStorageInStorno = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aStorageInFromPdaCollection = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aFinalize_StorageIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGenerateStorageInPDACollection = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aStorageInHeader_InsertInventoryTransfer = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aStorageInRows_Split = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aStorageInHeader_InsertInventoryTransfer_FIFO = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aCheckInventoryTransfer = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aDown_StorageIn
        '
        Me.aDown_StorageIn.Caption = "Down"
        Me.aDown_StorageIn.Category = "RecordsNavigation"
        Me.aDown_StorageIn.ConfirmationMessage = Nothing
        Me.aDown_StorageIn.Id = "aDown_StorageIn"
        Me.aDown_StorageIn.ImageName = "arrow_down_green"
        Me.aDown_StorageIn.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aDown_StorageIn.Shortcut = Nothing
        Me.aDown_StorageIn.Tag = Nothing
        Me.aDown_StorageIn.TargetObjectsCriteria = Nothing
        Me.aDown_StorageIn.TargetViewId = Nothing
        Me.aDown_StorageIn.ToolTip = Nothing
        Me.aDown_StorageIn.TypeOfView = Nothing
        '
        'aUp_StorageIn
        '
        Me.aUp_StorageIn.Caption = "Up"
        Me.aUp_StorageIn.Category = "RecordsNavigation"
        Me.aUp_StorageIn.ConfirmationMessage = Nothing
        Me.aUp_StorageIn.Id = "aUp_StorageIn"
        Me.aUp_StorageIn.ImageName = "arrow_up_green"
        Me.aUp_StorageIn.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aUp_StorageIn.Shortcut = Nothing
        Me.aUp_StorageIn.Tag = Nothing
        Me.aUp_StorageIn.TargetObjectsCriteria = Nothing
        Me.aUp_StorageIn.TargetViewId = Nothing
        Me.aUp_StorageIn.ToolTip = Nothing
        Me.aUp_StorageIn.TypeOfView = Nothing
        '
        'aToTableD_SIH
        '
        Me.aToTableD_SIH.Caption = "Delete row"
        Me.aToTableD_SIH.Category = "aToTableD_SIH"
        Me.aToTableD_SIH.ConfirmationMessage = Nothing
        Me.aToTableD_SIH.Id = "aToTableD_SIH"
        Me.aToTableD_SIH.ImageName = Nothing
        Me.aToTableD_SIH.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aToTableD_SIH.Shortcut = Nothing
        Me.aToTableD_SIH.Tag = Nothing
        Me.aToTableD_SIH.TargetObjectsCriteria = Nothing
        Me.aToTableD_SIH.TargetViewId = ""
        Me.aToTableD_SIH.ToolTip = Nothing
        Me.aToTableD_SIH.TypeOfView = Nothing
        '
        'aFinalizeAndNew_StorageIn
        '
        Me.aFinalizeAndNew_StorageIn.Caption = "aStorage In Final And New"
        Me.aFinalizeAndNew_StorageIn.Category = "RecordEdit"
        Me.aFinalizeAndNew_StorageIn.ConfirmationMessage = Nothing
        Me.aFinalizeAndNew_StorageIn.Id = "aFinalizeAndNew_StorageIn"
        Me.aFinalizeAndNew_StorageIn.ImageName = Nothing
        Me.aFinalizeAndNew_StorageIn.Shortcut = Nothing
        Me.aFinalizeAndNew_StorageIn.Tag = Nothing
        Me.aFinalizeAndNew_StorageIn.TargetObjectsCriteria = Nothing
        Me.aFinalizeAndNew_StorageIn.TargetViewId = Nothing
        Me.aFinalizeAndNew_StorageIn.ToolTip = Nothing
        Me.aFinalizeAndNew_StorageIn.TypeOfView = Nothing
        '
        'aToTable_StorageIn
        '
        Me.aToTable_StorageIn.Caption = "aSIHTo Table"
        Me.aToTable_StorageIn.Category = "aToTable_StorageIn"
        Me.aToTable_StorageIn.ConfirmationMessage = Nothing
        Me.aToTable_StorageIn.Id = "aToTable_StorageIn"
        Me.aToTable_StorageIn.ImageName = Nothing
        Me.aToTable_StorageIn.Shortcut = Nothing
        Me.aToTable_StorageIn.Tag = Nothing
        Me.aToTable_StorageIn.TargetObjectsCriteria = Nothing
        Me.aToTable_StorageIn.TargetViewId = Nothing
        Me.aToTable_StorageIn.ToolTip = Nothing
        Me.aToTable_StorageIn.TypeOfView = Nothing
        '
        'aBackToEdit_StorageInHeader
        '
        Me.aBackToEdit_StorageInHeader.Caption = "aBackToEdit_StorageInHeader"
        Me.aBackToEdit_StorageInHeader.Category = "Edit"
        Me.aBackToEdit_StorageInHeader.ConfirmationMessage = Nothing
        Me.aBackToEdit_StorageInHeader.Id = "aBackToEdit_StorageInHeader"
        Me.aBackToEdit_StorageInHeader.ImageName = Nothing
        Me.aBackToEdit_StorageInHeader.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aBackToEdit_StorageInHeader.Shortcut = Nothing
        Me.aBackToEdit_StorageInHeader.Tag = Nothing
        Me.aBackToEdit_StorageInHeader.TargetObjectsCriteria = Nothing
        Me.aBackToEdit_StorageInHeader.TargetViewId = Nothing
        Me.aBackToEdit_StorageInHeader.ToolTip = Nothing
        Me.aBackToEdit_StorageInHeader.TypeOfView = Nothing
        '
        'aStorageInStorno
        '
        Me.aStorageInStorno.Caption = "aStorage In Storno"
        Me.aStorageInStorno.Category = "Edit"
        Me.aStorageInStorno.ConfirmationMessage = Nothing
        Me.aStorageInStorno.Id = "aStorageInStorno"
        Me.aStorageInStorno.ImageName = "document_delete"
        Me.aStorageInStorno.Shortcut = Nothing
        Me.aStorageInStorno.Tag = Nothing
        Me.aStorageInStorno.TargetObjectsCriteria = Nothing
        Me.aStorageInStorno.TargetViewId = Nothing
        Me.aStorageInStorno.ToolTip = Nothing
        Me.aStorageInStorno.TypeOfView = GetType(DevExpress.ExpressApp.View)
        '
        'aStorageInFromPdaCollection
        '
        Me.aStorageInFromPdaCollection.AcceptButtonCaption = Nothing
        Me.aStorageInFromPdaCollection.CancelButtonCaption = Nothing
        Me.aStorageInFromPdaCollection.Caption = "StorageIn From Pda Collection"
        Me.aStorageInFromPdaCollection.Category = "aStorageInFromPdaCollection"
        Me.aStorageInFromPdaCollection.ConfirmationMessage = Nothing
        Me.aStorageInFromPdaCollection.Id = "aStorageInFromPdaCollection"
        Me.aStorageInFromPdaCollection.ImageName = Nothing
        Me.aStorageInFromPdaCollection.Shortcut = Nothing
        Me.aStorageInFromPdaCollection.Tag = Nothing
        Me.aStorageInFromPdaCollection.TargetObjectsCriteria = Nothing
        Me.aStorageInFromPdaCollection.TargetViewId = Nothing
        Me.aStorageInFromPdaCollection.ToolTip = Nothing
        Me.aStorageInFromPdaCollection.TypeOfView = Nothing
        '
        'aFinalize_StorageIn
        '
        Me.aFinalize_StorageIn.Caption = "aStorage In Final"
        Me.aFinalize_StorageIn.Category = "RecordEdit"
        Me.aFinalize_StorageIn.ConfirmationMessage = Nothing
        Me.aFinalize_StorageIn.Id = "aFinalize_StorageIn"
        Me.aFinalize_StorageIn.ImageName = Nothing
        Me.aFinalize_StorageIn.Shortcut = Nothing
        Me.aFinalize_StorageIn.Tag = Nothing
        Me.aFinalize_StorageIn.TargetObjectsCriteria = Nothing
        Me.aFinalize_StorageIn.TargetObjectType = GetType(StorageInHeader)
        Me.aFinalize_StorageIn.TargetViewId = Nothing
        Me.aFinalize_StorageIn.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aFinalize_StorageIn.ToolTip = Nothing
        Me.aFinalize_StorageIn.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aGenerateStorageInPDACollection
        '
        Me.aGenerateStorageInPDACollection.AcceptButtonCaption = Nothing
        Me.aGenerateStorageInPDACollection.CancelButtonCaption = Nothing
        Me.aGenerateStorageInPDACollection.Caption = "aGenerateStorageInPDACollection"
        Me.aGenerateStorageInPDACollection.Category = "Edit"
        Me.aGenerateStorageInPDACollection.ConfirmationMessage = Nothing
        Me.aGenerateStorageInPDACollection.Id = "aGenerateStorageInPDACollection"
        Me.aGenerateStorageInPDACollection.ImageName = Nothing
        Me.aGenerateStorageInPDACollection.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aGenerateStorageInPDACollection.Shortcut = Nothing
        Me.aGenerateStorageInPDACollection.Tag = Nothing
        Me.aGenerateStorageInPDACollection.TargetObjectsCriteria = Nothing
        Me.aGenerateStorageInPDACollection.TargetObjectType = GetType(StorageInHeader)
        Me.aGenerateStorageInPDACollection.TargetViewId = Nothing
        Me.aGenerateStorageInPDACollection.ToolTip = Nothing
        Me.aGenerateStorageInPDACollection.TypeOfView = Nothing
        '
        'aStorageInHeader_InsertInventoryTransfer
        '
        Me.aStorageInHeader_InsertInventoryTransfer.AcceptButtonCaption = Nothing
        Me.aStorageInHeader_InsertInventoryTransfer.CancelButtonCaption = Nothing
        Me.aStorageInHeader_InsertInventoryTransfer.Caption = "aStorageInHeader_InsertInventoryTransfer"
        Me.aStorageInHeader_InsertInventoryTransfer.Category = "aStorageInHeader_InsertInventoryTransfer"
        Me.aStorageInHeader_InsertInventoryTransfer.ConfirmationMessage = Nothing
        Me.aStorageInHeader_InsertInventoryTransfer.Id = "aStorageInHeader_InsertInventoryTransfer"
        Me.aStorageInHeader_InsertInventoryTransfer.ImageName = Nothing
        Me.aStorageInHeader_InsertInventoryTransfer.Shortcut = Nothing
        Me.aStorageInHeader_InsertInventoryTransfer.Tag = Nothing
        Me.aStorageInHeader_InsertInventoryTransfer.TargetObjectsCriteria = Nothing
        Me.aStorageInHeader_InsertInventoryTransfer.TargetObjectType = GetType(StorageInHeader)
        Me.aStorageInHeader_InsertInventoryTransfer.TargetViewId = Nothing
        Me.aStorageInHeader_InsertInventoryTransfer.ToolTip = Nothing
        Me.aStorageInHeader_InsertInventoryTransfer.TypeOfView = Nothing
        '
        'aStorageInRows_Split
        '
        Me.aStorageInRows_Split.AcceptButtonCaption = Nothing
        Me.aStorageInRows_Split.CancelButtonCaption = Nothing
        Me.aStorageInRows_Split.Caption = "aStorageInRows_Split"
        Me.aStorageInRows_Split.ConfirmationMessage = Nothing
        Me.aStorageInRows_Split.Id = "aStorageInRows_Split"
        Me.aStorageInRows_Split.ImageName = Nothing
        Me.aStorageInRows_Split.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aStorageInRows_Split.Shortcut = Nothing
        Me.aStorageInRows_Split.Tag = Nothing
        Me.aStorageInRows_Split.TargetObjectsCriteria = "QTT_Out_Will=0 AND QTT_Will=0"
        Me.aStorageInRows_Split.TargetObjectType = GetType(StorageInRows)
        Me.aStorageInRows_Split.TargetViewId = Nothing
        Me.aStorageInRows_Split.ToolTip = Nothing
        Me.aStorageInRows_Split.TypeOfView = Nothing
        '
        'aStorageInHeader_InsertInventoryTransfer_FIFO
        '
        Me.aStorageInHeader_InsertInventoryTransfer_FIFO.AcceptButtonCaption = Nothing
        Me.aStorageInHeader_InsertInventoryTransfer_FIFO.CancelButtonCaption = Nothing
        Me.aStorageInHeader_InsertInventoryTransfer_FIFO.Caption = "aStorageInHeader_InsertInventoryTransfer_FIFO"
        Me.aStorageInHeader_InsertInventoryTransfer_FIFO.Category = "aStorageInHeader_InsertInventoryTransfer_FIFO"
        Me.aStorageInHeader_InsertInventoryTransfer_FIFO.ConfirmationMessage = Nothing
        Me.aStorageInHeader_InsertInventoryTransfer_FIFO.Id = "aStorageInHeader_InsertInventoryTransfer_FIFO"
        Me.aStorageInHeader_InsertInventoryTransfer_FIFO.ImageName = Nothing
        Me.aStorageInHeader_InsertInventoryTransfer_FIFO.Shortcut = Nothing
        Me.aStorageInHeader_InsertInventoryTransfer_FIFO.Tag = Nothing
        Me.aStorageInHeader_InsertInventoryTransfer_FIFO.TargetObjectsCriteria = Nothing
        Me.aStorageInHeader_InsertInventoryTransfer_FIFO.TargetObjectType = GetType(StorageInHeader)
        Me.aStorageInHeader_InsertInventoryTransfer_FIFO.TargetViewId = Nothing
        Me.aStorageInHeader_InsertInventoryTransfer_FIFO.ToolTip = Nothing
        Me.aStorageInHeader_InsertInventoryTransfer_FIFO.TypeOfView = Nothing
        '
        'aCheckInventoryTransfer
        '
        Me.aCheckInventoryTransfer.Caption = "aCheckInventoryTransfer"
        Me.aCheckInventoryTransfer.Category = "aCheckInventoryTransfer"
        Me.aCheckInventoryTransfer.ConfirmationMessage = Nothing
        Me.aCheckInventoryTransfer.Id = "aCheckInventoryTransfer"
        Me.aCheckInventoryTransfer.ImageName = Nothing
        Me.aCheckInventoryTransfer.Shortcut = Nothing
        Me.aCheckInventoryTransfer.Tag = Nothing
        Me.aCheckInventoryTransfer.TargetObjectsCriteria = Nothing
        Me.aCheckInventoryTransfer.TargetObjectType = GetType(StorageInHeader)
        Me.aCheckInventoryTransfer.TargetViewId = Nothing
        Me.aCheckInventoryTransfer.ToolTip = Nothing
        Me.aCheckInventoryTransfer.TypeOfView = Nothing
        '
        'StorageTransactionsInVC
        '

    End Sub

    Friend WithEvents aStorageInStorno As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFinalize_StorageIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aDown_StorageIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aUp_StorageIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aToTableD_SIH As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFinalizeAndNew_StorageIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aToTable_StorageIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aBackToEdit_StorageInHeader As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aStorageInFromPdaCollection As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aGenerateStorageInPDACollection As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aStorageInHeader_InsertInventoryTransfer As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aStorageInRows_Split As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aStorageInHeader_InsertInventoryTransfer_FIFO As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCheckInventoryTransfer As DevExpress.ExpressApp.Actions.SimpleAction
End Class

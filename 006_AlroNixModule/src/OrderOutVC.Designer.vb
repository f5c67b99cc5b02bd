Partial Class OrderOutVC
    Inherits DevExpress.ExpressApp.ViewController

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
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
        Me.aToTable_OrderOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aToTableD_OrderOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aUp_OrderOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aDown_OrderOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aStornoOrderOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aFinalizeOrderOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aCorrOrderOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aOrderOutPrint = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGenerateDeliveryNoteIn_From_OrderOut = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aCloneOrderOutNEW = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aBackToRowEdit_OrderOut = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aCheckOrderOutRows = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGenerateDeliveryNoteIn_From_OrderOutForControlListView = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aToTable_OrderOut
        '
        Me.aToTable_OrderOut.Caption = "Add row"
        Me.aToTable_OrderOut.Category = "aToTable_OrderOut"
        Me.aToTable_OrderOut.ConfirmationMessage = Nothing
        Me.aToTable_OrderOut.Id = "aToTable_OrderOut"
        Me.aToTable_OrderOut.ImageName = "table_add"
        Me.aToTable_OrderOut.Shortcut = Nothing
        Me.aToTable_OrderOut.Tag = Nothing
        Me.aToTable_OrderOut.TargetObjectsCriteria = Nothing
        Me.aToTable_OrderOut.TargetViewId = ""
        Me.aToTable_OrderOut.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aToTable_OrderOut.ToolTip = Nothing
        Me.aToTable_OrderOut.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aToTableD_OrderOut
        '
        Me.aToTableD_OrderOut.Caption = "Delete row"
        Me.aToTableD_OrderOut.Category = "aToTableD_OrderOut"
        Me.aToTableD_OrderOut.ConfirmationMessage = Nothing
        Me.aToTableD_OrderOut.Id = "aToTableD_OrderOut"
        Me.aToTableD_OrderOut.ImageName = "table_delete"
        Me.aToTableD_OrderOut.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aToTableD_OrderOut.Shortcut = Nothing
        Me.aToTableD_OrderOut.Tag = Nothing
        Me.aToTableD_OrderOut.TargetObjectsCriteria = Nothing
        Me.aToTableD_OrderOut.TargetViewId = ""
        Me.aToTableD_OrderOut.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aToTableD_OrderOut.ToolTip = Nothing
        Me.aToTableD_OrderOut.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aUp_OrderOut
        '
        Me.aUp_OrderOut.Caption = "Up"
        Me.aUp_OrderOut.Category = "RecordsNavigation"
        Me.aUp_OrderOut.ConfirmationMessage = Nothing
        Me.aUp_OrderOut.Id = "aUp_OrderOut"
        Me.aUp_OrderOut.ImageName = "arrow_up_green"
        Me.aUp_OrderOut.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aUp_OrderOut.Shortcut = Nothing
        Me.aUp_OrderOut.Tag = Nothing
        Me.aUp_OrderOut.TargetObjectsCriteria = Nothing
        Me.aUp_OrderOut.TargetViewId = Nothing
        Me.aUp_OrderOut.ToolTip = Nothing
        Me.aUp_OrderOut.TypeOfView = Nothing
        '
        'aDown_OrderOut
        '
        Me.aDown_OrderOut.Caption = "Down"
        Me.aDown_OrderOut.Category = "RecordsNavigation"
        Me.aDown_OrderOut.ConfirmationMessage = Nothing
        Me.aDown_OrderOut.Id = "aDown_OrderOut"
        Me.aDown_OrderOut.ImageName = "arrow_down_green"
        Me.aDown_OrderOut.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aDown_OrderOut.Shortcut = Nothing
        Me.aDown_OrderOut.Tag = Nothing
        Me.aDown_OrderOut.TargetObjectsCriteria = Nothing
        Me.aDown_OrderOut.TargetViewId = Nothing
        Me.aDown_OrderOut.ToolTip = Nothing
        Me.aDown_OrderOut.TypeOfView = Nothing
        '
        'aStornoOrderOut
        '
        Me.aStornoOrderOut.Caption = "aStorno Order Out"
        Me.aStornoOrderOut.ConfirmationMessage = Nothing
        Me.aStornoOrderOut.Id = "aStornoOrderOut"
        Me.aStornoOrderOut.ImageName = "document_delete"
        Me.aStornoOrderOut.Shortcut = Nothing
        Me.aStornoOrderOut.Tag = Nothing
        Me.aStornoOrderOut.TargetObjectsCriteria = Nothing
        Me.aStornoOrderOut.TargetViewId = ""
        Me.aStornoOrderOut.ToolTip = Nothing
        Me.aStornoOrderOut.TypeOfView = Nothing
        '
        'aFinalizeOrderOut
        '
        Me.aFinalizeOrderOut.Caption = "aFinalize Order Out"
        Me.aFinalizeOrderOut.ConfirmationMessage = Nothing
        Me.aFinalizeOrderOut.Id = "aFinalizeOrderOut"
        Me.aFinalizeOrderOut.ImageName = Nothing
        Me.aFinalizeOrderOut.Shortcut = Nothing
        Me.aFinalizeOrderOut.Tag = Nothing
        Me.aFinalizeOrderOut.TargetObjectsCriteria = Nothing
        Me.aFinalizeOrderOut.TargetViewId = ""
        Me.aFinalizeOrderOut.ToolTip = Nothing
        Me.aFinalizeOrderOut.TypeOfView = Nothing
        '
        'aCorrOrderOut
        '
        Me.aCorrOrderOut.Caption = "Order corr"
        Me.aCorrOrderOut.ConfirmationMessage = Nothing
        Me.aCorrOrderOut.Id = "aCorrOrderOut"
        Me.aCorrOrderOut.ImageName = "Action_Clear"
        Me.aCorrOrderOut.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aCorrOrderOut.Shortcut = Nothing
        Me.aCorrOrderOut.Tag = Nothing
        Me.aCorrOrderOut.TargetObjectsCriteria = Nothing
        Me.aCorrOrderOut.TargetViewId = "OrderOutHeader_ListView"
        Me.aCorrOrderOut.ToolTip = Nothing
        Me.aCorrOrderOut.TypeOfView = Nothing
        '
        'aOrderOutPrint
        '
        Me.aOrderOutPrint.Caption = "Print document"
        Me.aOrderOutPrint.Category = "View"
        Me.aOrderOutPrint.ConfirmationMessage = Nothing
        Me.aOrderOutPrint.Id = "aOrderOutPrint"
        Me.aOrderOutPrint.ImageName = "Action_Printing_Print"
        Me.aOrderOutPrint.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aOrderOutPrint.Shortcut = Nothing
        Me.aOrderOutPrint.Tag = Nothing
        Me.aOrderOutPrint.TargetObjectsCriteria = Nothing
        Me.aOrderOutPrint.TargetViewId = "OrderOutHeader_ListView"
        Me.aOrderOutPrint.ToolTip = Nothing
        Me.aOrderOutPrint.TypeOfView = Nothing
        '
        'aGenerateDeliveryNoteIn_From_OrderOut
        '
        Me.aGenerateDeliveryNoteIn_From_OrderOut.AcceptButtonCaption = Nothing
        Me.aGenerateDeliveryNoteIn_From_OrderOut.CancelButtonCaption = Nothing
        Me.aGenerateDeliveryNoteIn_From_OrderOut.Caption = "Create DeliveryNoteIn"
        Me.aGenerateDeliveryNoteIn_From_OrderOut.Category = "ObjectsCreation"
        Me.aGenerateDeliveryNoteIn_From_OrderOut.ConfirmationMessage = Nothing
        Me.aGenerateDeliveryNoteIn_From_OrderOut.Id = "aGenerateDeliveryNoteIn_From_OrderOut"
        Me.aGenerateDeliveryNoteIn_From_OrderOut.ImageName = "box_into"
        Me.aGenerateDeliveryNoteIn_From_OrderOut.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aGenerateDeliveryNoteIn_From_OrderOut.Shortcut = Nothing
        Me.aGenerateDeliveryNoteIn_From_OrderOut.Tag = Nothing
        Me.aGenerateDeliveryNoteIn_From_OrderOut.TargetObjectsCriteria = Nothing
        Me.aGenerateDeliveryNoteIn_From_OrderOut.TargetViewId = ""
        Me.aGenerateDeliveryNoteIn_From_OrderOut.ToolTip = Nothing
        Me.aGenerateDeliveryNoteIn_From_OrderOut.TypeOfView = Nothing
        '
        'aCloneOrderOutNEW
        '
        Me.aCloneOrderOutNEW.AcceptButtonCaption = "Klónozás"
        Me.aCloneOrderOutNEW.CancelButtonCaption = Nothing
        Me.aCloneOrderOutNEW.Caption = "Clone selected OrderOut"
        Me.aCloneOrderOutNEW.Category = "RecordEdit"
        Me.aCloneOrderOutNEW.ConfirmationMessage = Nothing
        Me.aCloneOrderOutNEW.Id = "aCloneOrderOut"
        Me.aCloneOrderOutNEW.ImageName = Nothing
        Me.aCloneOrderOutNEW.Shortcut = Nothing
        Me.aCloneOrderOutNEW.Tag = Nothing
        Me.aCloneOrderOutNEW.TargetObjectsCriteria = Nothing
        Me.aCloneOrderOutNEW.TargetViewId = "OrderOutHeader_ListView"
        Me.aCloneOrderOutNEW.ToolTip = "A kiválasztott rendelés klónozása"
        Me.aCloneOrderOutNEW.TypeOfView = Nothing
        '
        'aBackToRowEdit_OrderOut
        '
        Me.aBackToRowEdit_OrderOut.Caption = "Edit row"
        Me.aBackToRowEdit_OrderOut.Category = "aBackToRowEdit_OrderOut"
        Me.aBackToRowEdit_OrderOut.ConfirmationMessage = Nothing
        Me.aBackToRowEdit_OrderOut.Id = "aBackToRowEdit_OrderOut"
        Me.aBackToRowEdit_OrderOut.ImageName = Nothing
        Me.aBackToRowEdit_OrderOut.Shortcut = Nothing
        Me.aBackToRowEdit_OrderOut.Tag = Nothing
        Me.aBackToRowEdit_OrderOut.TargetObjectsCriteria = Nothing
        Me.aBackToRowEdit_OrderOut.TargetViewId = ""
        Me.aBackToRowEdit_OrderOut.ToolTip = Nothing
        Me.aBackToRowEdit_OrderOut.TypeOfView = GetType(DevExpress.ExpressApp.View)
        '
        'aCheckOrderOutRows
        '
        Me.aCheckOrderOutRows.Caption = "aCheck Order Out Rows"
        Me.aCheckOrderOutRows.ConfirmationMessage = Nothing
        Me.aCheckOrderOutRows.Id = "aCheckOrderOutRows"
        Me.aCheckOrderOutRows.ImageName = Nothing
        Me.aCheckOrderOutRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aCheckOrderOutRows.Shortcut = Nothing
        Me.aCheckOrderOutRows.Tag = Nothing
        Me.aCheckOrderOutRows.TargetObjectsCriteria = Nothing
        Me.aCheckOrderOutRows.TargetObjectType = GetType(OrderOutRows)
        Me.aCheckOrderOutRows.TargetViewId = Nothing
        Me.aCheckOrderOutRows.ToolTip = Nothing
        Me.aCheckOrderOutRows.TypeOfView = Nothing
        '
        'aGenerateDeliveryNoteIn_From_OrderOutForControlListView
        '
        Me.aGenerateDeliveryNoteIn_From_OrderOutForControlListView.AcceptButtonCaption = Nothing
        Me.aGenerateDeliveryNoteIn_From_OrderOutForControlListView.CancelButtonCaption = Nothing
        Me.aGenerateDeliveryNoteIn_From_OrderOutForControlListView.Caption = "Create DeliveryNoteIn"
        Me.aGenerateDeliveryNoteIn_From_OrderOutForControlListView.Category = "ObjectsCreation"
        Me.aGenerateDeliveryNoteIn_From_OrderOutForControlListView.ConfirmationMessage = Nothing
        Me.aGenerateDeliveryNoteIn_From_OrderOutForControlListView.Id = "aGenerateDeliveryNoteIn_From_OrderOutForControlListView"
        Me.aGenerateDeliveryNoteIn_From_OrderOutForControlListView.ImageName = "box_into"
        Me.aGenerateDeliveryNoteIn_From_OrderOutForControlListView.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aGenerateDeliveryNoteIn_From_OrderOutForControlListView.Shortcut = Nothing
        Me.aGenerateDeliveryNoteIn_From_OrderOutForControlListView.Tag = Nothing
        Me.aGenerateDeliveryNoteIn_From_OrderOutForControlListView.TargetObjectsCriteria = Nothing
        Me.aGenerateDeliveryNoteIn_From_OrderOutForControlListView.TargetViewId = ""
        Me.aGenerateDeliveryNoteIn_From_OrderOutForControlListView.ToolTip = Nothing
        Me.aGenerateDeliveryNoteIn_From_OrderOutForControlListView.TypeOfView = Nothing

    End Sub
    Friend WithEvents aToTable_OrderOut As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aToTableD_OrderOut As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aUp_OrderOut As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aDown_OrderOut As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aStornoOrderOut As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFinalizeOrderOut As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCorrOrderOut As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aOrderOutPrint As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGenerateDeliveryNoteIn_From_OrderOut As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCloneOrderOutNEW As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aBackToRowEdit_OrderOut As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCheckOrderOutRows As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGenerateDeliveryNoteIn_From_OrderOutForControlListView As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class

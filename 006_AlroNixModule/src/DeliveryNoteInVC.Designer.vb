<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeliveryNoteInVC
    Inherits DevExpress.ExpressApp.ViewController

    'Component overrides dispose method - required for some controller forms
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
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the component forms
    'It can be modified using the form editor.  Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aTotable_DeliveryNoteIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aTotableD_DeliveryNoteIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aDown_DeliveryNoteIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aUp_DeliveryNoteIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aFinalize_DeliveryNoteIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aStorno_DeliveryNoteIn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGenerateStorageIn_From_DeliveryNoteInRows = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aFinalize_And_Storage_DeliveryNoteIn = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aRecalculateDeliveryNoteInRowsSumPrice = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aTotable_DeliveryNoteIn
        '
        Me.aTotable_DeliveryNoteIn.Caption = "Add row"
        Me.aTotable_DeliveryNoteIn.Category = "aTotable_DeliveryNoteIn"
        Me.aTotable_DeliveryNoteIn.ConfirmationMessage = Nothing
        Me.aTotable_DeliveryNoteIn.Id = "aTotable_DeliveryNoteIn"
        Me.aTotable_DeliveryNoteIn.ImageName = "table_add"
        Me.aTotable_DeliveryNoteIn.Shortcut = Nothing
        Me.aTotable_DeliveryNoteIn.Tag = Nothing
        Me.aTotable_DeliveryNoteIn.TargetObjectsCriteria = Nothing
        Me.aTotable_DeliveryNoteIn.TargetViewId = ""
        Me.aTotable_DeliveryNoteIn.ToolTip = Nothing
        Me.aTotable_DeliveryNoteIn.TypeOfView = Nothing
        '
        'aTotableD_DeliveryNoteIn
        '
        Me.aTotableD_DeliveryNoteIn.Caption = "Delete row"
        Me.aTotableD_DeliveryNoteIn.Category = "aTotableD_DeliveryNoteIn"
        Me.aTotableD_DeliveryNoteIn.ConfirmationMessage = Nothing
        Me.aTotableD_DeliveryNoteIn.Id = "aTotableD_DeliveryNoteIn"
        Me.aTotableD_DeliveryNoteIn.ImageName = "table_delete"
        Me.aTotableD_DeliveryNoteIn.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aTotableD_DeliveryNoteIn.Shortcut = Nothing
        Me.aTotableD_DeliveryNoteIn.Tag = Nothing
        Me.aTotableD_DeliveryNoteIn.TargetObjectsCriteria = Nothing
        Me.aTotableD_DeliveryNoteIn.TargetViewId = ""
        Me.aTotableD_DeliveryNoteIn.ToolTip = Nothing
        Me.aTotableD_DeliveryNoteIn.TypeOfView = Nothing
        '
        'aDown_DeliveryNoteIn
        '
        Me.aDown_DeliveryNoteIn.Caption = "Down"
        Me.aDown_DeliveryNoteIn.Category = "RecordsNavigation"
        Me.aDown_DeliveryNoteIn.ConfirmationMessage = Nothing
        Me.aDown_DeliveryNoteIn.Id = "aDown_DeliveryNoteIn"
        Me.aDown_DeliveryNoteIn.ImageName = "arrow_down_green"
        Me.aDown_DeliveryNoteIn.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aDown_DeliveryNoteIn.Shortcut = Nothing
        Me.aDown_DeliveryNoteIn.Tag = Nothing
        Me.aDown_DeliveryNoteIn.TargetObjectsCriteria = Nothing
        Me.aDown_DeliveryNoteIn.TargetViewId = Nothing
        Me.aDown_DeliveryNoteIn.ToolTip = Nothing
        Me.aDown_DeliveryNoteIn.TypeOfView = Nothing
        '
        'aUp_DeliveryNoteIn
        '
        Me.aUp_DeliveryNoteIn.Caption = "Up"
        Me.aUp_DeliveryNoteIn.Category = "RecordsNavigation"
        Me.aUp_DeliveryNoteIn.ConfirmationMessage = Nothing
        Me.aUp_DeliveryNoteIn.Id = "aUp_DeliveryNoteIn"
        Me.aUp_DeliveryNoteIn.ImageName = "arrow_up_green"
        Me.aUp_DeliveryNoteIn.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aUp_DeliveryNoteIn.Shortcut = Nothing
        Me.aUp_DeliveryNoteIn.Tag = Nothing
        Me.aUp_DeliveryNoteIn.TargetObjectsCriteria = Nothing
        Me.aUp_DeliveryNoteIn.TargetViewId = Nothing
        Me.aUp_DeliveryNoteIn.ToolTip = Nothing
        Me.aUp_DeliveryNoteIn.TypeOfView = Nothing
        '
        'aFinalize_DeliveryNoteIn
        '
        Me.aFinalize_DeliveryNoteIn.Caption = "aFinalize_DeliveryNoteIn"
        Me.aFinalize_DeliveryNoteIn.Category = "Save"
        Me.aFinalize_DeliveryNoteIn.ConfirmationMessage = Nothing
        Me.aFinalize_DeliveryNoteIn.Id = "aFinalize_DeliveryNoteIn"
        Me.aFinalize_DeliveryNoteIn.ImageName = Nothing
        Me.aFinalize_DeliveryNoteIn.Shortcut = Nothing
        Me.aFinalize_DeliveryNoteIn.Tag = Nothing
        Me.aFinalize_DeliveryNoteIn.TargetObjectsCriteria = Nothing
        Me.aFinalize_DeliveryNoteIn.TargetViewId = ""
        Me.aFinalize_DeliveryNoteIn.ToolTip = Nothing
        Me.aFinalize_DeliveryNoteIn.TypeOfView = Nothing
        '
        'aStorno_DeliveryNoteIn
        '
        Me.aStorno_DeliveryNoteIn.Caption = "aStorno_DeliveryNoteIn"
        Me.aStorno_DeliveryNoteIn.ConfirmationMessage = Nothing
        Me.aStorno_DeliveryNoteIn.Id = "aStorno_DeliveryNoteIn"
        Me.aStorno_DeliveryNoteIn.ImageName = Nothing
        Me.aStorno_DeliveryNoteIn.Shortcut = Nothing
        Me.aStorno_DeliveryNoteIn.Tag = Nothing
        Me.aStorno_DeliveryNoteIn.TargetObjectsCriteria = Nothing
        Me.aStorno_DeliveryNoteIn.TargetViewId = ""
        Me.aStorno_DeliveryNoteIn.ToolTip = Nothing
        Me.aStorno_DeliveryNoteIn.TypeOfView = Nothing
        '
        'aGenerateStorageIn_From_DeliveryNoteInRows
        '
        Me.aGenerateStorageIn_From_DeliveryNoteInRows.AcceptButtonCaption = Nothing
        Me.aGenerateStorageIn_From_DeliveryNoteInRows.CancelButtonCaption = Nothing
        Me.aGenerateStorageIn_From_DeliveryNoteInRows.Caption = "Create document"
        Me.aGenerateStorageIn_From_DeliveryNoteInRows.Category = "ObjectsCreation"
        Me.aGenerateStorageIn_From_DeliveryNoteInRows.ConfirmationMessage = Nothing
        Me.aGenerateStorageIn_From_DeliveryNoteInRows.Id = "aGenerateStorageIn_From_DeliveryNoteInRows"
        Me.aGenerateStorageIn_From_DeliveryNoteInRows.ImageName = "document_into"
        Me.aGenerateStorageIn_From_DeliveryNoteInRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aGenerateStorageIn_From_DeliveryNoteInRows.Shortcut = Nothing
        Me.aGenerateStorageIn_From_DeliveryNoteInRows.Tag = Nothing
        Me.aGenerateStorageIn_From_DeliveryNoteInRows.TargetObjectsCriteria = Nothing
        Me.aGenerateStorageIn_From_DeliveryNoteInRows.TargetViewId = ""
        Me.aGenerateStorageIn_From_DeliveryNoteInRows.ToolTip = Nothing
        Me.aGenerateStorageIn_From_DeliveryNoteInRows.TypeOfView = Nothing
        '
        'aFinalize_And_Storage_DeliveryNoteIn
        '
        Me.aFinalize_And_Storage_DeliveryNoteIn.AcceptButtonCaption = Nothing
        Me.aFinalize_And_Storage_DeliveryNoteIn.CancelButtonCaption = Nothing
        Me.aFinalize_And_Storage_DeliveryNoteIn.Caption = "aFinalize_And_Storage_DeliveryNoteIn"
        Me.aFinalize_And_Storage_DeliveryNoteIn.Category = "Save"
        Me.aFinalize_And_Storage_DeliveryNoteIn.ConfirmationMessage = Nothing
        Me.aFinalize_And_Storage_DeliveryNoteIn.Id = "aFinalize_And_Storage_DeliveryNoteIn"
        Me.aFinalize_And_Storage_DeliveryNoteIn.ImageName = Nothing
        Me.aFinalize_And_Storage_DeliveryNoteIn.Shortcut = Nothing
        Me.aFinalize_And_Storage_DeliveryNoteIn.Tag = Nothing
        Me.aFinalize_And_Storage_DeliveryNoteIn.TargetObjectsCriteria = Nothing
        Me.aFinalize_And_Storage_DeliveryNoteIn.TargetViewId = Nothing
        Me.aFinalize_And_Storage_DeliveryNoteIn.ToolTip = Nothing
        Me.aFinalize_And_Storage_DeliveryNoteIn.TypeOfView = Nothing
        '
        'aRecalculateDeliveryNoteInRowsSumPrice
        '
        Me.aRecalculateDeliveryNoteInRowsSumPrice.Caption = "aRecalculate Delivery Note In Rows Sum Price"
        Me.aRecalculateDeliveryNoteInRowsSumPrice.ConfirmationMessage = Nothing
        Me.aRecalculateDeliveryNoteInRowsSumPrice.Id = "aRecalculateDeliveryNoteInRowsSumPrice"
        Me.aRecalculateDeliveryNoteInRowsSumPrice.ImageName = Nothing
        Me.aRecalculateDeliveryNoteInRowsSumPrice.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aRecalculateDeliveryNoteInRowsSumPrice.Shortcut = Nothing
        Me.aRecalculateDeliveryNoteInRowsSumPrice.Tag = Nothing
        Me.aRecalculateDeliveryNoteInRowsSumPrice.TargetObjectsCriteria = Nothing
        Me.aRecalculateDeliveryNoteInRowsSumPrice.TargetObjectType = GetType(DeliveryNoteInRRFC)
        Me.aRecalculateDeliveryNoteInRowsSumPrice.TargetViewId = Nothing
        Me.aRecalculateDeliveryNoteInRowsSumPrice.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aRecalculateDeliveryNoteInRowsSumPrice.ToolTip = Nothing
        Me.aRecalculateDeliveryNoteInRowsSumPrice.TypeOfView = GetType(DevExpress.ExpressApp.ListView)

    End Sub
    Friend WithEvents aTotable_DeliveryNoteIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aTotableD_DeliveryNoteIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aDown_DeliveryNoteIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aUp_DeliveryNoteIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFinalize_DeliveryNoteIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aStorno_DeliveryNoteIn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGenerateStorageIn_From_DeliveryNoteInRows As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aFinalize_And_Storage_DeliveryNoteIn As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aRecalculateDeliveryNoteInRowsSumPrice As DevExpress.ExpressApp.Actions.SimpleAction

End Class

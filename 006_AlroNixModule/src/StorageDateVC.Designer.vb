<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StorageDateVC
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
        Me.aGenerateStorageDate = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGenerateStorageDateClearingPrice = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGenerateStorageDateClearingPrice_Products = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aStorageDateClearingPrice_ViewAttachments = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aStorageDateClearingPrice_DateAndValueReCalculate = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aStorageDateClearingPrice_GeneterateDate2Date = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aStorageDateClearingPrice_SetSIRPrice = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aSetBonusHUF = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aGenerateStorageDate
        '
        Me.aGenerateStorageDate.Caption = "aGenerate Storage Date"
        Me.aGenerateStorageDate.ConfirmationMessage = "Are you sure ?"
        Me.aGenerateStorageDate.Id = "aGenerateStorageDate"
        Me.aGenerateStorageDate.ImageName = Nothing
        Me.aGenerateStorageDate.Shortcut = Nothing
        Me.aGenerateStorageDate.Tag = Nothing
        Me.aGenerateStorageDate.TargetObjectsCriteria = Nothing
        Me.aGenerateStorageDate.TargetObjectType = GetType(StorageDate)
        Me.aGenerateStorageDate.TargetViewId = Nothing
        Me.aGenerateStorageDate.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aGenerateStorageDate.ToolTip = Nothing
        Me.aGenerateStorageDate.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'aGenerateStorageDateClearingPrice
        '
        Me.aGenerateStorageDateClearingPrice.Caption = "aGenerate Storage Date Clearing Price"
        Me.aGenerateStorageDateClearingPrice.ConfirmationMessage = "Are you sure ?"
        Me.aGenerateStorageDateClearingPrice.Id = "aGenerateStorageDateClearingPrice"
        Me.aGenerateStorageDateClearingPrice.ImageName = Nothing
        Me.aGenerateStorageDateClearingPrice.Shortcut = Nothing
        Me.aGenerateStorageDateClearingPrice.Tag = Nothing
        Me.aGenerateStorageDateClearingPrice.TargetObjectsCriteria = Nothing
        Me.aGenerateStorageDateClearingPrice.TargetObjectType = GetType(StorageDateClearingPrice)
        Me.aGenerateStorageDateClearingPrice.TargetViewId = Nothing
        Me.aGenerateStorageDateClearingPrice.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aGenerateStorageDateClearingPrice.ToolTip = Nothing
        Me.aGenerateStorageDateClearingPrice.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'aGenerateStorageDateClearingPrice_Products
        '
        Me.aGenerateStorageDateClearingPrice_Products.AcceptButtonCaption = Nothing
        Me.aGenerateStorageDateClearingPrice_Products.CancelButtonCaption = Nothing
        Me.aGenerateStorageDateClearingPrice_Products.Caption = "aGenerateStorageDateClearingPrice_Products"
        Me.aGenerateStorageDateClearingPrice_Products.ConfirmationMessage = Nothing
        Me.aGenerateStorageDateClearingPrice_Products.Id = "aGenerateStorageDateClearingPrice_Products"
        Me.aGenerateStorageDateClearingPrice_Products.ImageName = Nothing
        Me.aGenerateStorageDateClearingPrice_Products.Shortcut = Nothing
        Me.aGenerateStorageDateClearingPrice_Products.Tag = Nothing
        Me.aGenerateStorageDateClearingPrice_Products.TargetObjectsCriteria = Nothing
        Me.aGenerateStorageDateClearingPrice_Products.TargetObjectType = GetType(StorageDateClearingPrice)
        Me.aGenerateStorageDateClearingPrice_Products.TargetViewId = Nothing
        Me.aGenerateStorageDateClearingPrice_Products.ToolTip = Nothing
        Me.aGenerateStorageDateClearingPrice_Products.TypeOfView = Nothing
        '
        'aStorageDateClearingPrice_ViewAttachments
        '
        Me.aStorageDateClearingPrice_ViewAttachments.Caption = "aStorageDateClearingPrice_ViewAttachments"
        Me.aStorageDateClearingPrice_ViewAttachments.ConfirmationMessage = Nothing
        Me.aStorageDateClearingPrice_ViewAttachments.Id = "aStorageDateClearingPrice_ViewAttachments"
        Me.aStorageDateClearingPrice_ViewAttachments.ImageName = Nothing
        Me.aStorageDateClearingPrice_ViewAttachments.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aStorageDateClearingPrice_ViewAttachments.Shortcut = Nothing
        Me.aStorageDateClearingPrice_ViewAttachments.Tag = Nothing
        Me.aStorageDateClearingPrice_ViewAttachments.TargetObjectsCriteria = Nothing
        Me.aStorageDateClearingPrice_ViewAttachments.TargetObjectType = GetType(StorageDateClearingPrice)
        Me.aStorageDateClearingPrice_ViewAttachments.TargetViewId = Nothing
        Me.aStorageDateClearingPrice_ViewAttachments.ToolTip = Nothing
        Me.aStorageDateClearingPrice_ViewAttachments.TypeOfView = Nothing
        '
        'aStorageDateClearingPrice_DateAndValueReCalculate
        '
        Me.aStorageDateClearingPrice_DateAndValueReCalculate.Caption = "aStorageDateClearingPrice_DateAndValueReCalculate"
        Me.aStorageDateClearingPrice_DateAndValueReCalculate.ConfirmationMessage = Nothing
        Me.aStorageDateClearingPrice_DateAndValueReCalculate.Id = "aStorageDateClearingPrice_DateAndValueReCalculate"
        Me.aStorageDateClearingPrice_DateAndValueReCalculate.ImageName = Nothing
        Me.aStorageDateClearingPrice_DateAndValueReCalculate.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aStorageDateClearingPrice_DateAndValueReCalculate.Shortcut = Nothing
        Me.aStorageDateClearingPrice_DateAndValueReCalculate.Tag = Nothing
        Me.aStorageDateClearingPrice_DateAndValueReCalculate.TargetObjectsCriteria = Nothing
        Me.aStorageDateClearingPrice_DateAndValueReCalculate.TargetObjectType = GetType(StorageDateClearingPrice)
        Me.aStorageDateClearingPrice_DateAndValueReCalculate.TargetViewId = Nothing
        Me.aStorageDateClearingPrice_DateAndValueReCalculate.ToolTip = Nothing
        Me.aStorageDateClearingPrice_DateAndValueReCalculate.TypeOfView = Nothing
        '
        'aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows
        '
        Me.aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows.AcceptButtonCaption = Nothing
        Me.aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows.CancelButtonCaption = Nothing
        Me.aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows.Caption = "aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows"
        Me.aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows.ConfirmationMessage = Nothing
        Me.aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows.Id = "aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows"
        Me.aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows.ImageName = Nothing
        Me.aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows.Shortcut = Nothing
        Me.aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows.Tag = Nothing
        Me.aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows.TargetObjectsCriteria = "IsNull(InvoiceRows)=False"
        Me.aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows.TargetObjectType = GetType(StorageDateClearingPrice)
        Me.aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows.TargetViewId = Nothing
        Me.aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows.ToolTip = Nothing
        Me.aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows.TypeOfView = Nothing
        '
        'aStorageDateClearingPrice_GeneterateDate2Date
        '
        Me.aStorageDateClearingPrice_GeneterateDate2Date.AcceptButtonCaption = Nothing
        Me.aStorageDateClearingPrice_GeneterateDate2Date.CancelButtonCaption = Nothing
        Me.aStorageDateClearingPrice_GeneterateDate2Date.Caption = "aStorageDateClearingPrice_GeneterateDate2Date"
        Me.aStorageDateClearingPrice_GeneterateDate2Date.ConfirmationMessage = Nothing
        Me.aStorageDateClearingPrice_GeneterateDate2Date.Id = "aStorageDateClearingPrice_GeneterateDate2Date"
        Me.aStorageDateClearingPrice_GeneterateDate2Date.ImageName = Nothing
        Me.aStorageDateClearingPrice_GeneterateDate2Date.Shortcut = Nothing
        Me.aStorageDateClearingPrice_GeneterateDate2Date.Tag = Nothing
        Me.aStorageDateClearingPrice_GeneterateDate2Date.TargetObjectsCriteria = Nothing
        Me.aStorageDateClearingPrice_GeneterateDate2Date.TargetObjectType = GetType(StorageDateClearingPrice)
        Me.aStorageDateClearingPrice_GeneterateDate2Date.TargetViewId = Nothing
        Me.aStorageDateClearingPrice_GeneterateDate2Date.ToolTip = Nothing
        Me.aStorageDateClearingPrice_GeneterateDate2Date.TypeOfView = Nothing
        '
        'aStorageDateClearingPrice_SetSIRPrice
        '
        Me.aStorageDateClearingPrice_SetSIRPrice.AcceptButtonCaption = Nothing
        Me.aStorageDateClearingPrice_SetSIRPrice.CancelButtonCaption = Nothing
        Me.aStorageDateClearingPrice_SetSIRPrice.Caption = "aStorageDateClearingPrice_SetSIRPrice"
        Me.aStorageDateClearingPrice_SetSIRPrice.ConfirmationMessage = Nothing
        Me.aStorageDateClearingPrice_SetSIRPrice.Id = "aStorageDateClearingPrice_SetSIRPrice"
        Me.aStorageDateClearingPrice_SetSIRPrice.ImageName = Nothing
        Me.aStorageDateClearingPrice_SetSIRPrice.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aStorageDateClearingPrice_SetSIRPrice.Shortcut = Nothing
        Me.aStorageDateClearingPrice_SetSIRPrice.Tag = Nothing
        Me.aStorageDateClearingPrice_SetSIRPrice.TargetObjectsCriteria = "IsNull(StorageInRows)=False"
        Me.aStorageDateClearingPrice_SetSIRPrice.TargetObjectType = GetType(StorageDateClearingPrice)
        Me.aStorageDateClearingPrice_SetSIRPrice.TargetViewId = Nothing
        Me.aStorageDateClearingPrice_SetSIRPrice.ToolTip = Nothing
        Me.aStorageDateClearingPrice_SetSIRPrice.TypeOfView = Nothing
        '
        'aSetBonusHUF
        '
        Me.aSetBonusHUF.AcceptButtonCaption = Nothing
        Me.aSetBonusHUF.CancelButtonCaption = Nothing
        Me.aSetBonusHUF.Caption = "aSet Bonus HUF"
        Me.aSetBonusHUF.ConfirmationMessage = Nothing
        Me.aSetBonusHUF.Id = "aSetBonusHUF"
        Me.aSetBonusHUF.ImageName = Nothing
        Me.aSetBonusHUF.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aSetBonusHUF.Shortcut = Nothing
        Me.aSetBonusHUF.Tag = Nothing
        Me.aSetBonusHUF.TargetObjectsCriteria = Nothing
        Me.aSetBonusHUF.TargetObjectType = GetType(DeliveryNoteInRRFC)
        Me.aSetBonusHUF.TargetViewId = Nothing
        Me.aSetBonusHUF.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aSetBonusHUF.ToolTip = Nothing
        Me.aSetBonusHUF.TypeOfView = GetType(DevExpress.ExpressApp.ListView)

    End Sub
    Friend WithEvents aGenerateStorageDateClearingPrice As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGenerateStorageDateClearingPrice_Products As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aGenerateStorageDate As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aStorageDateClearingPrice_ViewAttachments As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aStorageDateClearingPrice_DateAndValueReCalculate As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aStorageDateClearingPrice_GeneterateDate2Date As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aStorageDateClearingPrice_SetSIRPrice As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aSetBonusHUF As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OrderOutStockVC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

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
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aGenerateOrderOutStock = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aCreateOrderfromOrderOutStock = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewStorageMoveInfo_OrderOutStockRows = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aGenerateOrderOutStock
        '
        Me.aGenerateOrderOutStock.Caption = "aGenerate Order Out Stock"
        Me.aGenerateOrderOutStock.ConfirmationMessage = "Do you want to execute command ?"
        Me.aGenerateOrderOutStock.Id = "aGenerateOrderOutStock"
        Me.aGenerateOrderOutStock.ImageName = Nothing
        Me.aGenerateOrderOutStock.Shortcut = Nothing
        Me.aGenerateOrderOutStock.Tag = Nothing
        Me.aGenerateOrderOutStock.TargetObjectsCriteria = Nothing
        Me.aGenerateOrderOutStock.TargetObjectType = GetType(AlroNix.Module.OrderOutStockHeader)
        Me.aGenerateOrderOutStock.TargetViewId = Nothing
        Me.aGenerateOrderOutStock.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aGenerateOrderOutStock.ToolTip = Nothing
        Me.aGenerateOrderOutStock.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aCreateOrderfromOrderOutStock
        '
        Me.aCreateOrderfromOrderOutStock.Caption = "aCreate Orderfrom Order Out Stock"
        Me.aCreateOrderfromOrderOutStock.ConfirmationMessage = Nothing
        Me.aCreateOrderfromOrderOutStock.Id = "aCreateOrderfromOrderOutStock"
        Me.aCreateOrderfromOrderOutStock.ImageName = Nothing
        Me.aCreateOrderfromOrderOutStock.Shortcut = Nothing
        Me.aCreateOrderfromOrderOutStock.Tag = Nothing
        Me.aCreateOrderfromOrderOutStock.TargetObjectsCriteria = Nothing
        Me.aCreateOrderfromOrderOutStock.TargetObjectType = GetType(AlroNix.Module.OrderOutStockHeader)
        Me.aCreateOrderfromOrderOutStock.TargetViewId = Nothing
        Me.aCreateOrderfromOrderOutStock.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aCreateOrderfromOrderOutStock.ToolTip = Nothing
        Me.aCreateOrderfromOrderOutStock.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aViewStorageMoveInfo_OrderOutStockRows
        '
        Me.aViewStorageMoveInfo_OrderOutStockRows.Caption = "aViewStorageMoveInfo_OrderOutStockRows"
        Me.aViewStorageMoveInfo_OrderOutStockRows.ConfirmationMessage = Nothing
        Me.aViewStorageMoveInfo_OrderOutStockRows.Id = "aViewStorageMoveInfo_OrderOutStockRows"
        Me.aViewStorageMoveInfo_OrderOutStockRows.ImageName = Nothing
        Me.aViewStorageMoveInfo_OrderOutStockRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewStorageMoveInfo_OrderOutStockRows.Shortcut = Nothing
        Me.aViewStorageMoveInfo_OrderOutStockRows.Tag = Nothing
        Me.aViewStorageMoveInfo_OrderOutStockRows.TargetObjectsCriteria = Nothing
        Me.aViewStorageMoveInfo_OrderOutStockRows.TargetObjectType = GetType(AlroNix.Module.OrderOutStockRows)
        Me.aViewStorageMoveInfo_OrderOutStockRows.TargetViewId = Nothing
        Me.aViewStorageMoveInfo_OrderOutStockRows.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aViewStorageMoveInfo_OrderOutStockRows.ToolTip = Nothing
        Me.aViewStorageMoveInfo_OrderOutStockRows.TypeOfView = GetType(DevExpress.ExpressApp.ListView)

    End Sub
    Friend WithEvents aGenerateOrderOutStock As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCreateOrderfromOrderOutStock As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewStorageMoveInfo_OrderOutStockRows As DevExpress.ExpressApp.Actions.SimpleAction
End Class

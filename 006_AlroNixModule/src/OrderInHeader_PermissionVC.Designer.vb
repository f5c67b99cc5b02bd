Partial Class OrderInHeader_PermissionVC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()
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
        Me.aOrderInHeader_Permission_Refresh = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aOrderInHeader_SetToApproval = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aOrderInHeader_Permission_Refresh
        '
        Me.aOrderInHeader_Permission_Refresh.Caption = "aOrderInHeader_Permission_Refresh"
        Me.aOrderInHeader_Permission_Refresh.ConfirmationMessage = Nothing
        Me.aOrderInHeader_Permission_Refresh.Id = "aOrderInHeader_Permission_Refresh"
        Me.aOrderInHeader_Permission_Refresh.ImageName = Nothing
        Me.aOrderInHeader_Permission_Refresh.Shortcut = Nothing
        Me.aOrderInHeader_Permission_Refresh.Tag = Nothing
        Me.aOrderInHeader_Permission_Refresh.TargetObjectsCriteria = Nothing
        Me.aOrderInHeader_Permission_Refresh.TargetObjectType = GetType(OrderInHeader)
        Me.aOrderInHeader_Permission_Refresh.TargetViewId = "OrderInHeader_ListView_Permission"
        Me.aOrderInHeader_Permission_Refresh.ToolTip = Nothing
        Me.aOrderInHeader_Permission_Refresh.TypeOfView = Nothing
        '
        'aOrderInHeader_SetToApproval
        '
        Me.aOrderInHeader_SetToApproval.Caption = "aOrderInHeader_SetToApproval"
        Me.aOrderInHeader_SetToApproval.ConfirmationMessage = Nothing
        Me.aOrderInHeader_SetToApproval.Id = "aOrderInHeader_SetToApproval"
        Me.aOrderInHeader_SetToApproval.ImageName = Nothing
        Me.aOrderInHeader_SetToApproval.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aOrderInHeader_SetToApproval.Shortcut = Nothing
        Me.aOrderInHeader_SetToApproval.Tag = Nothing
        Me.aOrderInHeader_SetToApproval.TargetObjectsCriteria = Nothing
        Me.aOrderInHeader_SetToApproval.TargetObjectType = GetType(OrderInHeader)
        Me.aOrderInHeader_SetToApproval.TargetViewId = "OrderInHeader_ListView_Permission"
        Me.aOrderInHeader_SetToApproval.ToolTip = Nothing
        Me.aOrderInHeader_SetToApproval.TypeOfView = Nothing

    End Sub

    Friend WithEvents aOrderInHeader_Permission_Refresh As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aOrderInHeader_SetToApproval As DevExpress.ExpressApp.Actions.SimpleAction
End Class

Partial Class StorageComputedLocations_VC
    Inherits DevExpress.ExpressApp.ViewController

    'Required by the Controls Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()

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

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aMoveProductsOtherLocation = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aMoveLocationOtherLocation = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aMoveProductsOtherLocation
        '
        Me.aMoveProductsOtherLocation.AcceptButtonCaption = Nothing
        Me.aMoveProductsOtherLocation.CancelButtonCaption = Nothing
        Me.aMoveProductsOtherLocation.Caption = "aMoveProductsOtherLocation"
        Me.aMoveProductsOtherLocation.ConfirmationMessage = Nothing
        Me.aMoveProductsOtherLocation.Id = "aMoveProductsOtherLocation"
        Me.aMoveProductsOtherLocation.ImageName = Nothing
        Me.aMoveProductsOtherLocation.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aMoveProductsOtherLocation.Shortcut = Nothing
        Me.aMoveProductsOtherLocation.Tag = Nothing
        Me.aMoveProductsOtherLocation.TargetObjectsCriteria = Nothing
        Me.aMoveProductsOtherLocation.TargetObjectType = GetType(StorageComputedLocations)
        Me.aMoveProductsOtherLocation.TargetViewId = Nothing
        Me.aMoveProductsOtherLocation.ToolTip = Nothing
        Me.aMoveProductsOtherLocation.TypeOfView = Nothing
        '
        'aMoveLocationOtherLocation
        '
        Me.aMoveLocationOtherLocation.AcceptButtonCaption = Nothing
        Me.aMoveLocationOtherLocation.CancelButtonCaption = Nothing
        Me.aMoveLocationOtherLocation.Caption = "aMoveLocationOtherLocation"
        Me.aMoveLocationOtherLocation.ConfirmationMessage = Nothing
        Me.aMoveLocationOtherLocation.Id = "aMoveLocationOtherLocation"
        Me.aMoveLocationOtherLocation.ImageName = Nothing
        Me.aMoveLocationOtherLocation.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aMoveLocationOtherLocation.Shortcut = Nothing
        Me.aMoveLocationOtherLocation.Tag = Nothing
        Me.aMoveLocationOtherLocation.TargetObjectsCriteria = Nothing
        Me.aMoveLocationOtherLocation.TargetObjectType = GetType(StorageComputedLocations)
        Me.aMoveLocationOtherLocation.TargetViewId = Nothing
        Me.aMoveLocationOtherLocation.ToolTip = Nothing
        Me.aMoveLocationOtherLocation.TypeOfView = Nothing

    End Sub
    Friend WithEvents aMoveProductsOtherLocation As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aMoveLocationOtherLocation As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class

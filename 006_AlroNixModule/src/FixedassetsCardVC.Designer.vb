Partial Class FixedassetsCardVC
    Inherits DevExpress.ExpressApp.ViewController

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

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aFinalize_FixedAssetsCard = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aFixedAssetsCard_Terminate = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aFixedAssetsCard_ReActivate = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aFixedAssetsCard_Activate_Storno = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aFixedAssetsCard_Terminate_Storno = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aFixedAssetsCard_Activate = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aFixedAssetsCard_OpenYear = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aFinalize_FixedAssetsCard
        '
        Me.aFinalize_FixedAssetsCard.Caption = "aFinalize_FixedAssetsCard"
        Me.aFinalize_FixedAssetsCard.ConfirmationMessage = Nothing
        Me.aFinalize_FixedAssetsCard.Id = "aFinalize_FixedAssetsCard"
        Me.aFinalize_FixedAssetsCard.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aFinalize_FixedAssetsCard.TargetObjectType = GetType(FixedAssetsCard)
        Me.aFinalize_FixedAssetsCard.ToolTip = Nothing
        Me.aFinalize_FixedAssetsCard.TypeOfView = GetType(DevExpress.ExpressApp.View)
        '
        'aFixedAssetsCard_Terminate
        '
        Me.aFixedAssetsCard_Terminate.AcceptButtonCaption = Nothing
        Me.aFixedAssetsCard_Terminate.CancelButtonCaption = Nothing
        Me.aFixedAssetsCard_Terminate.Caption = "aFixedAssetsCard_Terminate"
        Me.aFixedAssetsCard_Terminate.ConfirmationMessage = Nothing
        Me.aFixedAssetsCard_Terminate.Id = "aFixedAssetsCard_Terminate"
        Me.aFixedAssetsCard_Terminate.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aFixedAssetsCard_Terminate.TargetObjectType = GetType(FixedAssetsCard)
        Me.aFixedAssetsCard_Terminate.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aFixedAssetsCard_Terminate.ToolTip = Nothing
        Me.aFixedAssetsCard_Terminate.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'aFixedAssetsCard_ReActivate
        '
        Me.aFixedAssetsCard_ReActivate.AcceptButtonCaption = Nothing
        Me.aFixedAssetsCard_ReActivate.CancelButtonCaption = Nothing
        Me.aFixedAssetsCard_ReActivate.Caption = "aFixedAssetsCard_ReActivate"
        Me.aFixedAssetsCard_ReActivate.ConfirmationMessage = Nothing
        Me.aFixedAssetsCard_ReActivate.Id = "aFixedAssetsCard_ReActivate"
        Me.aFixedAssetsCard_ReActivate.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aFixedAssetsCard_ReActivate.TargetObjectType = GetType(FixedAssetsCard)
        Me.aFixedAssetsCard_ReActivate.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aFixedAssetsCard_ReActivate.ToolTip = Nothing
        Me.aFixedAssetsCard_ReActivate.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'aFixedAssetsCard_Activate_Storno
        '
        Me.aFixedAssetsCard_Activate_Storno.Caption = "aFixedAssetsCard_Activate_Storno"
        Me.aFixedAssetsCard_Activate_Storno.ConfirmationMessage = "Are you sure ?"
        Me.aFixedAssetsCard_Activate_Storno.Id = "aFixedAssetsCard_Activate_Storno"
        Me.aFixedAssetsCard_Activate_Storno.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aFixedAssetsCard_Activate_Storno.TargetObjectType = GetType(FixedAssetsCard)
        Me.aFixedAssetsCard_Activate_Storno.ToolTip = Nothing
        Me.aFixedAssetsCard_Activate_Storno.TypeOfView = GetType(DevExpress.ExpressApp.View)
        '
        'aFixedAssetsCard_Terminate_Storno
        '
        Me.aFixedAssetsCard_Terminate_Storno.Caption = "aFixedAssetsCard_Terminate_Storno"
        Me.aFixedAssetsCard_Terminate_Storno.ConfirmationMessage = "Are you sure ?"
        Me.aFixedAssetsCard_Terminate_Storno.Id = "aFixedAssetsCard_Terminate_Storno"
        Me.aFixedAssetsCard_Terminate_Storno.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aFixedAssetsCard_Terminate_Storno.TargetObjectType = GetType(FixedAssetsCard)
        Me.aFixedAssetsCard_Terminate_Storno.ToolTip = Nothing
        Me.aFixedAssetsCard_Terminate_Storno.TypeOfView = GetType(DevExpress.ExpressApp.View)
        '
        'aFixedAssetsCard_Activate
        '
        Me.aFixedAssetsCard_Activate.Caption = "aFixedAssetsCard_Activate"
        Me.aFixedAssetsCard_Activate.ConfirmationMessage = "Are you sure ?"
        Me.aFixedAssetsCard_Activate.Id = "aFixedAssetsCard_Activate"
        Me.aFixedAssetsCard_Activate.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aFixedAssetsCard_Activate.TargetObjectType = GetType(FixedAssetsCard)
        Me.aFixedAssetsCard_Activate.ToolTip = Nothing
        Me.aFixedAssetsCard_Activate.TypeOfView = GetType(DevExpress.ExpressApp.View)
        '
        'aFixedAssetsCard_OpenYear
        '
        Me.aFixedAssetsCard_OpenYear.AcceptButtonCaption = Nothing
        Me.aFixedAssetsCard_OpenYear.CancelButtonCaption = Nothing
        Me.aFixedAssetsCard_OpenYear.Caption = "aFixedAssetsCard_OpenYear"
        Me.aFixedAssetsCard_OpenYear.ConfirmationMessage = Nothing
        Me.aFixedAssetsCard_OpenYear.Id = "aFixedAssetsCard_OpenYear"
        Me.aFixedAssetsCard_OpenYear.TargetObjectType = GetType(FixedAssetsCard)
        Me.aFixedAssetsCard_OpenYear.ToolTip = Nothing

    End Sub
    Friend WithEvents aFinalize_FixedAssetsCard As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFixedAssetsCard_Terminate As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aFixedAssetsCard_ReActivate As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aFixedAssetsCard_Activate_Storno As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFixedAssetsCard_Terminate_Storno As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFixedAssetsCard_Activate As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFixedAssetsCard_OpenYear As DevExpress.ExpressApp.Actions.PopupWindowShowAction

End Class

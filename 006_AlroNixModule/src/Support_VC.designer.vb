Partial Class Support_VC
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
    'It can be modified using the Component Designer.  Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aCreateSupportUserRoles = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aCreateSupportUserRoles
        '
        Me.aCreateSupportUserRoles.AcceptButtonCaption = Nothing
        Me.aCreateSupportUserRoles.CancelButtonCaption = Nothing
        Me.aCreateSupportUserRoles.Caption = "aCreate Support User Roles"
        Me.aCreateSupportUserRoles.ConfirmationMessage = Nothing
        Me.aCreateSupportUserRoles.Id = "aCreateSupportUserRoles"
        Me.aCreateSupportUserRoles.ImageName = Nothing
        Me.aCreateSupportUserRoles.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aCreateSupportUserRoles.Shortcut = Nothing
        Me.aCreateSupportUserRoles.Tag = Nothing
        Me.aCreateSupportUserRoles.TargetObjectsCriteria = Nothing
        Me.aCreateSupportUserRoles.TargetObjectType = GetType(DevExpress.Persistent.BaseImpl.User)
        Me.aCreateSupportUserRoles.TargetViewId = "User_ListView_Support"
        Me.aCreateSupportUserRoles.ToolTip = Nothing
        Me.aCreateSupportUserRoles.TypeOfView = Nothing

    End Sub
    Friend WithEvents aCreateSupportUserRoles As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class

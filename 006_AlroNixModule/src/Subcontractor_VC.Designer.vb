<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Subcontractor_VC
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
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aSelectCustomersSubcontractor = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aCreateSubcontractorUserRoles = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aSelectCustomersSubcontractor
        '
        Me.aSelectCustomersSubcontractor.AcceptButtonCaption = Nothing
        Me.aSelectCustomersSubcontractor.CancelButtonCaption = Nothing
        Me.aSelectCustomersSubcontractor.Caption = "aSelect Customers Subcontractor"
        Me.aSelectCustomersSubcontractor.ConfirmationMessage = Nothing
        Me.aSelectCustomersSubcontractor.Id = "aSelectCustomersSubcontractor"
        Me.aSelectCustomersSubcontractor.ImageName = Nothing
        Me.aSelectCustomersSubcontractor.Shortcut = Nothing
        Me.aSelectCustomersSubcontractor.Tag = Nothing
        Me.aSelectCustomersSubcontractor.TargetObjectsCriteria = Nothing
        Me.aSelectCustomersSubcontractor.TargetViewId = Nothing
        Me.aSelectCustomersSubcontractor.ToolTip = Nothing
        Me.aSelectCustomersSubcontractor.TypeOfView = Nothing
        '
        'aCreateSubcontractorUserRoles
        '
        Me.aCreateSubcontractorUserRoles.AcceptButtonCaption = Nothing
        Me.aCreateSubcontractorUserRoles.CancelButtonCaption = Nothing
        Me.aCreateSubcontractorUserRoles.Caption = "aCreate Subcontractor User Roles"
        Me.aCreateSubcontractorUserRoles.ConfirmationMessage = Nothing
        Me.aCreateSubcontractorUserRoles.Id = "aCreateSubcontractorUserRoles"
        Me.aCreateSubcontractorUserRoles.ImageName = Nothing
        Me.aCreateSubcontractorUserRoles.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aCreateSubcontractorUserRoles.Shortcut = Nothing
        Me.aCreateSubcontractorUserRoles.Tag = Nothing
        Me.aCreateSubcontractorUserRoles.TargetObjectsCriteria = Nothing
        Me.aCreateSubcontractorUserRoles.TargetObjectType = GetType(DevExpress.Persistent.BaseImpl.User)
        Me.aCreateSubcontractorUserRoles.TargetViewId = "Subcontractor_SubcontractorUser_ListView"
        Me.aCreateSubcontractorUserRoles.ToolTip = Nothing
        Me.aCreateSubcontractorUserRoles.TypeOfView = Nothing

    End Sub
    Friend WithEvents aSelectCustomersSubcontractor As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCreateSubcontractorUserRoles As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class

Partial Class SubcontractorVC
    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    ''' <summary> 
    ''' Clean up any resources being used.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary> 
    ''' Required method for Designer support - do not modify 
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aSubcontractorNavigationEnable = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aSubcontractorNavigationDisable = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aSubcontractorDocuments_OpenDashboardWithViewer = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aSubcontractorNavigationEnable
        '
        Me.aSubcontractorNavigationEnable.AcceptButtonCaption = Nothing
        Me.aSubcontractorNavigationEnable.CancelButtonCaption = Nothing
        Me.aSubcontractorNavigationEnable.Caption = "aSubcontractor Navigation Enable"
        Me.aSubcontractorNavigationEnable.ConfirmationMessage = Nothing
        Me.aSubcontractorNavigationEnable.Id = "aSubcontractorNavigationEnable"
        Me.aSubcontractorNavigationEnable.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aSubcontractorNavigationEnable.TargetObjectType = GetType(Global.AlroNix.Module.SubcontractorRoles)
        Me.aSubcontractorNavigationEnable.ToolTip = Nothing
        '
        'aSubcontractorNavigationDisable
        '
        Me.aSubcontractorNavigationDisable.AcceptButtonCaption = Nothing
        Me.aSubcontractorNavigationDisable.CancelButtonCaption = Nothing
        Me.aSubcontractorNavigationDisable.Caption = "aSubcontractor Navigation Disable"
        Me.aSubcontractorNavigationDisable.ConfirmationMessage = Nothing
        Me.aSubcontractorNavigationDisable.Id = "aSubcontractorNavigationDisable"
        Me.aSubcontractorNavigationDisable.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aSubcontractorNavigationDisable.TargetObjectType = GetType(Global.AlroNix.Module.SubcontractorRoles)
        Me.aSubcontractorNavigationDisable.ToolTip = Nothing
        '
        'aSubcontractorDocuments_OpenDashboardWithViewer
        '
        Me.aSubcontractorDocuments_OpenDashboardWithViewer.Caption = "aSubcontractorDocuments_OpenDashboardWithViewer"
        Me.aSubcontractorDocuments_OpenDashboardWithViewer.ConfirmationMessage = Nothing
        Me.aSubcontractorDocuments_OpenDashboardWithViewer.Id = "aSubcontractorDocuments_OpenDashboardWithViewer"
        Me.aSubcontractorDocuments_OpenDashboardWithViewer.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aSubcontractorDocuments_OpenDashboardWithViewer.TargetObjectsCriteria = "IsDashboard = True"
        Me.aSubcontractorDocuments_OpenDashboardWithViewer.TargetViewId = "SubcontractorDocuments_ListView"
        Me.aSubcontractorDocuments_OpenDashboardWithViewer.ToolTip = Nothing

    End Sub
    Friend WithEvents aSubcontractorNavigationEnable As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aSubcontractorNavigationDisable As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aSubcontractorDocuments_OpenDashboardWithViewer As DevExpress.ExpressApp.Actions.SimpleAction
End Class

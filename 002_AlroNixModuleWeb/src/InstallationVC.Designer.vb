Partial Class InstallationVC
    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aInstallationDocumentations_OpenDashboardWithViewer = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aInstallationDocumentations_OpenDashboardWithViewer
        '
        Me.aInstallationDocumentations_OpenDashboardWithViewer.Caption = "aInstallationDocumentations_OpenDashboardWithViewer"
        Me.aInstallationDocumentations_OpenDashboardWithViewer.ConfirmationMessage = Nothing
        Me.aInstallationDocumentations_OpenDashboardWithViewer.Id = "aInstallationDocumentations_OpenDashboardWithViewer"
        Me.aInstallationDocumentations_OpenDashboardWithViewer.ImageName = Nothing
        Me.aInstallationDocumentations_OpenDashboardWithViewer.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aInstallationDocumentations_OpenDashboardWithViewer.Shortcut = Nothing
        Me.aInstallationDocumentations_OpenDashboardWithViewer.Tag = Nothing
        Me.aInstallationDocumentations_OpenDashboardWithViewer.TargetObjectsCriteria = "IsDashboard = True"
        Me.aInstallationDocumentations_OpenDashboardWithViewer.TargetObjectType = GetType(InstallationDocumentations)
        Me.aInstallationDocumentations_OpenDashboardWithViewer.TargetViewId = Nothing
        Me.aInstallationDocumentations_OpenDashboardWithViewer.ToolTip = Nothing
        Me.aInstallationDocumentations_OpenDashboardWithViewer.TypeOfView = Nothing

    End Sub

    Friend WithEvents aInstallationDocumentations_OpenDashboardWithViewer As DevExpress.ExpressApp.Actions.SimpleAction
End Class

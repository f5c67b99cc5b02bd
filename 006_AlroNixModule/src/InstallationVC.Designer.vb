Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Templates

Partial Class InstallationVC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aInstallation_ChangeGroups = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aInstallation_ChangeGroups
        '
        Me.aInstallation_ChangeGroups.AcceptButtonCaption = Nothing
        Me.aInstallation_ChangeGroups.CancelButtonCaption = Nothing
        Me.aInstallation_ChangeGroups.Caption = "aInstallation_ChangeGroups"
        Me.aInstallation_ChangeGroups.ConfirmationMessage = Nothing
        Me.aInstallation_ChangeGroups.Id = "aInstallation_ChangeGroups"
        Me.aInstallation_ChangeGroups.ImageName = Nothing
        Me.aInstallation_ChangeGroups.Shortcut = Nothing
        Me.aInstallation_ChangeGroups.Tag = Nothing
        Me.aInstallation_ChangeGroups.TargetObjectsCriteria = Nothing
        Me.aInstallation_ChangeGroups.TargetObjectType = GetType(AlroNix.[Module].InstallationDocumentations)
        Me.aInstallation_ChangeGroups.TargetViewId = ""
        Me.aInstallation_ChangeGroups.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aInstallation_ChangeGroups.ToolTip = Nothing
        Me.aInstallation_ChangeGroups.TypeOfView = GetType(DevExpress.ExpressApp.ListView)

    End Sub

    Friend WithEvents aInstallation_ChangeGroups As PopupWindowShowAction
End Class

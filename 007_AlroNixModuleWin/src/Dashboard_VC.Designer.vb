Partial Class Dashboard_VC
    Inherits AlroNix.Module.Dashboard_VC

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aDashboard_SaveDashDesForBusinessDirectory = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aDashboard_SaveDashDesForBusinessDirectory
        '
        Me.aDashboard_SaveDashDesForBusinessDirectory.Caption = "aDashboard_SaveDashDesForBusinessDirectory"
        Me.aDashboard_SaveDashDesForBusinessDirectory.ConfirmationMessage = Nothing
        Me.aDashboard_SaveDashDesForBusinessDirectory.Id = "aDashboard_SaveDashDesForBusinessDirectory"
        Me.aDashboard_SaveDashDesForBusinessDirectory.ImageName = Nothing
        Me.aDashboard_SaveDashDesForBusinessDirectory.Shortcut = Nothing
        Me.aDashboard_SaveDashDesForBusinessDirectory.Tag = Nothing
        Me.aDashboard_SaveDashDesForBusinessDirectory.TargetObjectsCriteria = Nothing
        Me.aDashboard_SaveDashDesForBusinessDirectory.TargetViewId = "Dashboard_DetailView_Designer"
        Me.aDashboard_SaveDashDesForBusinessDirectory.ToolTip = Nothing
        Me.aDashboard_SaveDashDesForBusinessDirectory.TypeOfView = Nothing

    End Sub

    Friend WithEvents aDashboard_SaveDashDesForBusinessDirectory As DevExpress.ExpressApp.Actions.SimpleAction
End Class

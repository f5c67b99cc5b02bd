Partial Class ResetSettingsVC
    Inherits DevExpress.ExpressApp.ViewController(Of DevExpress.ExpressApp.ListView)

    'Component overrides dispose to clean up the component list.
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
    'The component controller can be modified using the Component Designer.  Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aResetView = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aResetView
        '
        Me.aResetView.Caption = "aReset View"
        Me.aResetView.Category = "View"
        Me.aResetView.ConfirmationMessage = "Do you want to reset ListView ?"
        Me.aResetView.Id = "aResetView"
        Me.aResetView.ImageName = Nothing
        Me.aResetView.Shortcut = Nothing
        Me.aResetView.Tag = Nothing
        Me.aResetView.TargetObjectsCriteria = Nothing
        Me.aResetView.TargetViewId = Nothing
        Me.aResetView.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aResetView.ToolTip = Nothing
        Me.aResetView.TypeOfView = GetType(DevExpress.ExpressApp.ListView)

    End Sub
    Friend WithEvents aResetView As DevExpress.ExpressApp.Actions.SimpleAction
End Class

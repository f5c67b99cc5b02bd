Partial Class GLBaseVC
    Inherits AlroNix.Module.GLBaseVC

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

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
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aUpdateRolling = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aUpdateRolling
        '
        Me.aUpdateRolling.Caption = "aUpdate Rolling"
        Me.aUpdateRolling.ConfirmationMessage = Nothing
        Me.aUpdateRolling.Id = "aUpdateRolling"
        Me.aUpdateRolling.ImageName = Nothing
        Me.aUpdateRolling.Shortcut = Nothing
        Me.aUpdateRolling.Tag = Nothing
        Me.aUpdateRolling.TargetObjectsCriteria = Nothing
        Me.aUpdateRolling.TargetObjectType = GetType(AlroNix.Module.GLDetails)
        Me.aUpdateRolling.TargetViewId = Nothing
        Me.aUpdateRolling.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aUpdateRolling.ToolTip = Nothing
        Me.aUpdateRolling.TypeOfView = GetType(DevExpress.ExpressApp.ListView)

    End Sub
Friend WithEvents aUpdateRolling As DevExpress.ExpressApp.Actions.SimpleAction
End Class

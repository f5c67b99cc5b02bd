Partial Class RepairRegistryVC
    Inherits DevExpress.ExpressApp.ViewController

    Private components As System.ComponentModel.IContainer = Nothing

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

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
        Me.aRepairRegistryTask = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aRepairRegistryTask
        '
        Me.aRepairRegistryTask.Caption = "Repair registry task"
        Me.aRepairRegistryTask.ConfirmationMessage = "Do you want to check registry tasks ?"
        Me.aRepairRegistryTask.Id = "aRepairRegistryTask"
        Me.aRepairRegistryTask.ImageName = Nothing
        Me.aRepairRegistryTask.Shortcut = Nothing
        Me.aRepairRegistryTask.Tag = Nothing
        Me.aRepairRegistryTask.TargetObjectsCriteria = Nothing
        Me.aRepairRegistryTask.TargetViewId = "RegistryTasks_ListView_Not_Completed_Full"
        Me.aRepairRegistryTask.ToolTip = Nothing
        Me.aRepairRegistryTask.TypeOfView = Nothing
    End Sub
    Friend WithEvents aRepairRegistryTask As DevExpress.ExpressApp.Actions.SimpleAction

End Class

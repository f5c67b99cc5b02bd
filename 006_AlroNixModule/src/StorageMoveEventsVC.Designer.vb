<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StorageMoveEventsVC
    Inherits DevExpress.ExpressApp.ViewController

    'Required by the Controller Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Controller Designer
    'It can be modified using the Controller Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If (disposing AndAlso (Not components Is Nothing)) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Controller Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aRecalcStorageMoveEvents = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aRecalcStorageMoveEvents_StorageComputed = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aRecalcStorageMoveEvents
        '
        Me.aRecalcStorageMoveEvents.Caption = "aRecalc Storage Move Events"
        Me.aRecalcStorageMoveEvents.ConfirmationMessage = Nothing
        Me.aRecalcStorageMoveEvents.Id = "aRecalcStorageMoveEvents"
        Me.aRecalcStorageMoveEvents.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aRecalcStorageMoveEvents.TargetObjectType = GetType(AlroNix.Module.StorageMoveEvents)
        Me.aRecalcStorageMoveEvents.ToolTip = Nothing
        '
        'aRecalcStorageMoveEvents_StorageComputed
        '
        Me.aRecalcStorageMoveEvents_StorageComputed.Caption = "aRecalcStorageMoveEvents_StorageComputed"
        Me.aRecalcStorageMoveEvents_StorageComputed.ConfirmationMessage = Nothing
        Me.aRecalcStorageMoveEvents_StorageComputed.Id = "aRecalcStorageMoveEvents_StorageComputed"
        Me.aRecalcStorageMoveEvents_StorageComputed.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aRecalcStorageMoveEvents_StorageComputed.TargetObjectType = GetType(AlroNix.Module.StorageComputed)
        Me.aRecalcStorageMoveEvents_StorageComputed.ToolTip = Nothing

    End Sub
    Friend WithEvents aRecalcStorageMoveEvents As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aRecalcStorageMoveEvents_StorageComputed As DevExpress.ExpressApp.Actions.SimpleAction
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StorageLocation_VC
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
        Me.aStorageLocationsPrint = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aStorageLocationsPrint
        '
        Me.aStorageLocationsPrint.Caption = "aStorageLocationsPrint"
        Me.aStorageLocationsPrint.Category = "View"
        Me.aStorageLocationsPrint.ConfirmationMessage = Nothing
        Me.aStorageLocationsPrint.Id = "aStorageLocationsPrint"
        Me.aStorageLocationsPrint.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aStorageLocationsPrint.Shortcut = Nothing
        Me.aStorageLocationsPrint.Tag = Nothing
        Me.aStorageLocationsPrint.TargetObjectType = GetType(AlroNix.Module.StorageLocation)
        Me.aStorageLocationsPrint.TargetViewId = Nothing
        Me.aStorageLocationsPrint.ToolTip = Nothing
        Me.aStorageLocationsPrint.TypeOfView = Nothing

    End Sub
    Friend WithEvents aStorageLocationsPrint As DevExpress.ExpressApp.Actions.SimpleAction
End Class

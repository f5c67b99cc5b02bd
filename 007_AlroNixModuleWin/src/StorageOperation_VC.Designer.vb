Partial Class StorageOperation_VC
    Inherits DevExpress.ExpressApp.ViewController

    Private components As System.ComponentModel.IContainer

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aResetStorageForTest = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aResetStorageForTest
        '
        Me.aResetStorageForTest.Caption = "aReset Storage For Test"
        Me.aResetStorageForTest.ConfirmationMessage = Nothing
        Me.aResetStorageForTest.Id = "aResetStorageForTest"
        Me.aResetStorageForTest.ImageName = "data_delete"
        Me.aResetStorageForTest.Shortcut = Nothing
        Me.aResetStorageForTest.Tag = Nothing
        Me.aResetStorageForTest.TargetObjectsCriteria = Nothing
        Me.aResetStorageForTest.TargetViewId = Nothing
        Me.aResetStorageForTest.ToolTip = Nothing
        Me.aResetStorageForTest.TypeOfView = Nothing

    End Sub
    Friend WithEvents aResetStorageForTest As DevExpress.ExpressApp.Actions.SimpleAction
End Class

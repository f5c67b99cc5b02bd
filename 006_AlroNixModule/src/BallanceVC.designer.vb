Partial Class BallanceVC
    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If (disposing AndAlso components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aGenerateBallanceReport = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aGenerateBallanceReport
        '
        Me.aGenerateBallanceReport.Caption = "aGenerate Ballance Report"
        Me.aGenerateBallanceReport.ConfirmationMessage = Nothing
        Me.aGenerateBallanceReport.Id = "aGenerateBallanceReport"
        Me.aGenerateBallanceReport.TargetObjectType = GetType(Global.AlroNix.Module.BallanceHeader)
        Me.aGenerateBallanceReport.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aGenerateBallanceReport.ToolTip = Nothing
        Me.aGenerateBallanceReport.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
    End Sub
    Friend WithEvents aGenerateBallanceReport As DevExpress.ExpressApp.Actions.SimpleAction
End Class

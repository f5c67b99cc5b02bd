Partial Class GLAccountsVC
    Inherits DevExpress.ExpressApp.ViewController

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    'Required by Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by Component Designer
    'It can be modified using Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)

    End Sub
End Class

Partial Class ChartOfAccountsBallance_VC
    Inherits DevExpress.ExpressApp.ViewController

    'View controller overrides dispose method to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Visual Component Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents aCreateChartOfAccountsBallance As DevExpress.ExpressApp.Actions.SimpleAction

    'NOTE: The following procedure is required by the Visual Component Designer
    'It can be modified using the Visual Component Designer.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aCreateChartOfAccountsBallance = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aCreateChartOfAccountsBallance
        '
        Me.aCreateChartOfAccountsBallance.Caption = "aCreate Chart Of Accounts Ballance"
        Me.aCreateChartOfAccountsBallance.ConfirmationMessage = Nothing
        Me.aCreateChartOfAccountsBallance.Id = "aCreateChartOfAccountsBallance"
        Me.aCreateChartOfAccountsBallance.TargetObjectType = GetType(AlroNix.Module.ChartOfAccountsBallance)
        Me.aCreateChartOfAccountsBallance.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aCreateChartOfAccountsBallance.ToolTip = Nothing
        Me.aCreateChartOfAccountsBallance.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'ChartOfAccountsBallance_VC
        '
        Me.TypeOfView = GetType(DevExpress.ExpressApp.View)

    End Sub

End Class

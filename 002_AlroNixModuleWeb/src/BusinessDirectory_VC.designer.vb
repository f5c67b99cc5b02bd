Partial Class BusinessDirectory_VC
    Inherits DevExpress.ExpressApp.ViewController

    'Le composant requiert le Concepteur Windows Form.
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur de composants
    'Elle peut être modifiée à l'aide du Concepteur de composants.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Requise pour la prise en charge du Concepteur Composant Windows Forms
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'REMARQUE : la procédure suivante est requise par le Concepteur de composants
    'Elle peut être modifiée à l'aide du Concepteur de composants.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aOpenDashboardforView = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aOpenDashboardforView
        '
        Me.aOpenDashboardforView.Caption = "aOpen Dashboardfor View"
        Me.aOpenDashboardforView.ConfirmationMessage = Nothing
        Me.aOpenDashboardforView.Id = "aOpenDashboardforView"
        Me.aOpenDashboardforView.TargetObjectType = GetType(AlroNix.[Module].BusinessDirectory)
        Me.aOpenDashboardforView.TargetViewNesting = DevExpress.ExpressApp.Nesting.Root
        Me.aOpenDashboardforView.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aOpenDashboardforView.ToolTip = Nothing
        Me.aOpenDashboardforView.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
    End Sub
    Friend WithEvents aOpenDashboardforView As DevExpress.ExpressApp.Actions.SimpleAction

End Class

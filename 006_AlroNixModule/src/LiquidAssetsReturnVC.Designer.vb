Partial Class LiquidAssetsReturnVC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aPrintLiquidAssetsReturn_Cassa = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGetReturn_Cassa = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGLCassaClose = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGLCassaCloseBack = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGLCassaClosePreviewPDF = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aPrintLiquidAssetsReturn_Cassa
        '
        Me.aPrintLiquidAssetsReturn_Cassa.Caption = "aPrintLiquidAssetsReturn_Cassa"
        Me.aPrintLiquidAssetsReturn_Cassa.ConfirmationMessage = Nothing
        Me.aPrintLiquidAssetsReturn_Cassa.Id = "aPrintLiquidAssetsReturn_Cassa"
        Me.aPrintLiquidAssetsReturn_Cassa.ImageName = Nothing
        Me.aPrintLiquidAssetsReturn_Cassa.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aPrintLiquidAssetsReturn_Cassa.Shortcut = Nothing
        Me.aPrintLiquidAssetsReturn_Cassa.Tag = Nothing
        Me.aPrintLiquidAssetsReturn_Cassa.TargetObjectsCriteria = Nothing
        Me.aPrintLiquidAssetsReturn_Cassa.TargetViewId = Nothing
        Me.aPrintLiquidAssetsReturn_Cassa.ToolTip = Nothing
        Me.aPrintLiquidAssetsReturn_Cassa.TypeOfView = Nothing
        '
        'aGetReturn_Cassa
        '
        Me.aGetReturn_Cassa.Caption = "Get return cassa"
        Me.aGetReturn_Cassa.ConfirmationMessage = "Do you want to execute command ?"
        Me.aGetReturn_Cassa.Id = "aGetReturn_Cassa"
        Me.aGetReturn_Cassa.ImageName = "stopwatch_run"
        Me.aGetReturn_Cassa.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aGetReturn_Cassa.Shortcut = Nothing
        Me.aGetReturn_Cassa.Tag = Nothing
        Me.aGetReturn_Cassa.TargetObjectsCriteria = "isnull(GLClosingTime)=True"
        Me.aGetReturn_Cassa.TargetViewId = "LiquidAssetsReturnHeader_DetailView_Cassa"
        Me.aGetReturn_Cassa.ToolTip = Nothing
        Me.aGetReturn_Cassa.TypeOfView = Nothing
        '
        'aGLCassaClose
        '
        Me.aGLCassaClose.Caption = "aGLCassa Close"
        Me.aGLCassaClose.ConfirmationMessage = "Do you want to execute command ?"
        Me.aGLCassaClose.Id = "aGLCassaClose"
        Me.aGLCassaClose.ImageName = Nothing
        Me.aGLCassaClose.Shortcut = Nothing
        Me.aGLCassaClose.Tag = Nothing
        Me.aGLCassaClose.TargetObjectsCriteria = "isnull(GLClosingTime)=True"
        Me.aGLCassaClose.TargetViewId = Nothing
        Me.aGLCassaClose.ToolTip = Nothing
        Me.aGLCassaClose.TypeOfView = Nothing
        '
        'aGLCassaCloseBack
        '
        Me.aGLCassaCloseBack.Caption = "aGLCassa Close Back"
        Me.aGLCassaCloseBack.ConfirmationMessage = "Do you want to execute command ?"
        Me.aGLCassaCloseBack.Id = "aGLCassaCloseBack"
        Me.aGLCassaCloseBack.ImageName = Nothing
        Me.aGLCassaCloseBack.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aGLCassaCloseBack.Shortcut = Nothing
        Me.aGLCassaCloseBack.Tag = Nothing
        Me.aGLCassaCloseBack.TargetObjectsCriteria = "isnull(GLClosingTime)=False"
        Me.aGLCassaCloseBack.TargetViewId = Nothing
        Me.aGLCassaCloseBack.ToolTip = Nothing
        Me.aGLCassaCloseBack.TypeOfView = Nothing
        '
        'aGLCassaClosePreviewPDF
        '
        Me.aGLCassaClosePreviewPDF.Caption = "aGLCassa Close Preview PDF"
        Me.aGLCassaClosePreviewPDF.ConfirmationMessage = Nothing
        Me.aGLCassaClosePreviewPDF.Id = "aGLCassaClosePreviewPDF"
        Me.aGLCassaClosePreviewPDF.ImageName = Nothing
        Me.aGLCassaClosePreviewPDF.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aGLCassaClosePreviewPDF.Shortcut = Nothing
        Me.aGLCassaClosePreviewPDF.Tag = Nothing
        Me.aGLCassaClosePreviewPDF.TargetObjectsCriteria = "isnull(GLClosingTime)=False"
        Me.aGLCassaClosePreviewPDF.TargetViewId = Nothing
        Me.aGLCassaClosePreviewPDF.ToolTip = Nothing
        Me.aGLCassaClosePreviewPDF.TypeOfView = Nothing

    End Sub
    Friend WithEvents aPrintLiquidAssetsReturn_Cassa As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGetReturn_Cassa As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGLCassaClose As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGLCassaCloseBack As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGLCassaClosePreviewPDF As DevExpress.ExpressApp.Actions.SimpleAction

End Class

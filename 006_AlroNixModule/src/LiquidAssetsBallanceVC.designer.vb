Partial Class LiquidAssetsBallanceVC
    Inherits DevExpress.ExpressApp.ViewController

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
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aGetBallanceCassa = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGenerateCurrencyRateFIFO = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGenerateCurrencyRateAverage = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGenerateCurrencyRateAverageStart = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aGetBallanceCassa
        '
        Me.aGetBallanceCassa.Caption = "Get ballance cassa"
        Me.aGetBallanceCassa.ConfirmationMessage = "Do you want to execute command ?"
        Me.aGetBallanceCassa.Id = "aGetBallance_Cassa"
        Me.aGetBallanceCassa.ImageName = "stopwatch_run"
        Me.aGetBallanceCassa.Shortcut = Nothing
        Me.aGetBallanceCassa.Tag = Nothing
        Me.aGetBallanceCassa.TargetObjectsCriteria = Nothing
        Me.aGetBallanceCassa.TargetViewId = "LiquidAssetsBallanceHeader_DetailView_Cassa"
        Me.aGetBallanceCassa.ToolTip = Nothing
        Me.aGetBallanceCassa.TypeOfView = Nothing
        '
        'aGenerateCurrencyRateFIFO
        '
        Me.aGenerateCurrencyRateFIFO.Caption = "aGenerate Currency Rate FIFO"
        Me.aGenerateCurrencyRateFIFO.ConfirmationMessage = "Do you want to execute command ?"
        Me.aGenerateCurrencyRateFIFO.Id = "aGenerateCurrencyRateFIFO"
        Me.aGenerateCurrencyRateFIFO.ImageName = Nothing
        Me.aGenerateCurrencyRateFIFO.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aGenerateCurrencyRateFIFO.Shortcut = Nothing
        Me.aGenerateCurrencyRateFIFO.Tag = Nothing
        Me.aGenerateCurrencyRateFIFO.TargetObjectsCriteria = Nothing
        Me.aGenerateCurrencyRateFIFO.TargetObjectType = GetType(AlroNix.[Module].GLRows)
        Me.aGenerateCurrencyRateFIFO.TargetViewId = "GLRows_ListView_Regenerate"
        Me.aGenerateCurrencyRateFIFO.ToolTip = Nothing
        Me.aGenerateCurrencyRateFIFO.TypeOfView = Nothing
        '
        'aGenerateCurrencyRateAverage
        '
        Me.aGenerateCurrencyRateAverage.Caption = "aGenerate Currency Rate Average"
        Me.aGenerateCurrencyRateAverage.ConfirmationMessage = "Do you want to execute command ?"
        Me.aGenerateCurrencyRateAverage.Id = "aGenerateCurrencyRateAverage"
        Me.aGenerateCurrencyRateAverage.ImageName = Nothing
        Me.aGenerateCurrencyRateAverage.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aGenerateCurrencyRateAverage.Shortcut = Nothing
        Me.aGenerateCurrencyRateAverage.Tag = Nothing
        Me.aGenerateCurrencyRateAverage.TargetObjectsCriteria = Nothing
        Me.aGenerateCurrencyRateAverage.TargetObjectType = GetType(AlroNix.[Module].GLRows)
        Me.aGenerateCurrencyRateAverage.TargetViewId = "GLRows_ListView_Regenerate"
        Me.aGenerateCurrencyRateAverage.ToolTip = Nothing
        Me.aGenerateCurrencyRateAverage.TypeOfView = Nothing
        '
        'aGenerateCurrencyRateAverageStart
        '
        Me.aGenerateCurrencyRateAverageStart.AcceptButtonCaption = Nothing
        Me.aGenerateCurrencyRateAverageStart.CancelButtonCaption = Nothing
        Me.aGenerateCurrencyRateAverageStart.Caption = "aGenerate Currency Rate Average Start"
        Me.aGenerateCurrencyRateAverageStart.ConfirmationMessage = Nothing
        Me.aGenerateCurrencyRateAverageStart.Id = "aGenerateCurrencyRateAverageStart"
        Me.aGenerateCurrencyRateAverageStart.ImageName = Nothing
        Me.aGenerateCurrencyRateAverageStart.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aGenerateCurrencyRateAverageStart.Shortcut = Nothing
        Me.aGenerateCurrencyRateAverageStart.Tag = Nothing
        Me.aGenerateCurrencyRateAverageStart.TargetObjectsCriteria = Nothing
        Me.aGenerateCurrencyRateAverageStart.TargetObjectType = GetType(AlroNix.[Module].GLRows)
        Me.aGenerateCurrencyRateAverageStart.TargetViewId = "GLRows_ListView_Regenerate"
        Me.aGenerateCurrencyRateAverageStart.ToolTip = Nothing
        Me.aGenerateCurrencyRateAverageStart.TypeOfView = Nothing

    End Sub
    Friend WithEvents aGetBallanceCassa As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGenerateCurrencyRateFIFO As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGenerateCurrencyRateAverage As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGenerateCurrencyRateAverageStart As DevExpress.ExpressApp.Actions.PopupWindowShowAction

End Class

Partial Class RecipeExecutionSimpleVC
    Inherits DevExpress.ExpressApp.ViewController

    'Component overrides dispose to clean up the component list.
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

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aRecipeExecutionFrom = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aRecipeExecutionTo = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aRecipeExecutionFrom
        '
        Me.aRecipeExecutionFrom.AcceptButtonCaption = Nothing
        Me.aRecipeExecutionFrom.CancelButtonCaption = Nothing
        Me.aRecipeExecutionFrom.Caption = "Recipe Execution From"
        Me.aRecipeExecutionFrom.Category = "ObjectsCreation"
        Me.aRecipeExecutionFrom.Id = "aRecipeExecutionFrom"
        Me.aRecipeExecutionFrom.TargetViewId = "RecipeExecutionSimple_DetailView"
        Me.aRecipeExecutionFrom.ToolTip = Nothing
        '
        'aRecipeExecutionTo
        '
        Me.aRecipeExecutionTo.AcceptButtonCaption = Nothing
        Me.aRecipeExecutionTo.CancelButtonCaption = Nothing
        Me.aRecipeExecutionTo.Caption = "aRecipeExecutionTo"
        Me.aRecipeExecutionTo.Category = "ObjectsCreation"
        Me.aRecipeExecutionTo.Id = "aRecipeExecutionTo"
        Me.aRecipeExecutionTo.TargetViewId = "RecipeExecutionSimple_DetailView"
        Me.aRecipeExecutionTo.ToolTip = Nothing

    End Sub
    Friend WithEvents aRecipeExecutionFrom As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aRecipeExecutionTo As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class

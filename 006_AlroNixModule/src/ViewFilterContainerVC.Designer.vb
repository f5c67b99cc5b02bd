Partial Class ViewFilterContainerVC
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

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the component designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aResetRequireCriteriaBeforeView = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aFindRecords = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aLoadCriteria = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aSaveCriteria = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aDeleteCriteria = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aInitCriteria = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aResetRequireCriteriaBeforeView
        '
        Me.aResetRequireCriteriaBeforeView.Caption = "aReset Require Criteria Before View"
        Me.aResetRequireCriteriaBeforeView.Category = "aResetRequireCriteriaBeforeView"
        Me.aResetRequireCriteriaBeforeView.ConfirmationMessage = Nothing
        Me.aResetRequireCriteriaBeforeView.Id = "aResetRequireCriteriaBeforeView"
        Me.aResetRequireCriteriaBeforeView.TargetObjectType = GetType(AlroNix.Module.ViewFilterContainer)
        Me.aResetRequireCriteriaBeforeView.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aResetRequireCriteriaBeforeView.ToolTip = Nothing
        Me.aResetRequireCriteriaBeforeView.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aFindRecords
        '
        Me.aFindRecords.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        Me.aFindRecords.Caption = "aFind Records"
        Me.aFindRecords.Category = "aFindRecords"
        Me.aFindRecords.ConfirmationMessage = Nothing
        Me.aFindRecords.Id = "aFindRecords"
        Me.aFindRecords.TargetObjectType = GetType(AlroNix.Module.ViewFilterContainer)
        Me.aFindRecords.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aFindRecords.ToolTip = Nothing
        Me.aFindRecords.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aLoadCriteria
        '
        Me.aLoadCriteria.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        Me.aLoadCriteria.Caption = "aLoad Criteria"
        Me.aLoadCriteria.Category = "aLoadCriteria"
        Me.aLoadCriteria.ConfirmationMessage = Nothing
        Me.aLoadCriteria.Id = "aLoadCriteria"
        Me.aLoadCriteria.TargetObjectType = GetType(AlroNix.Module.ViewFilterContainer)
        Me.aLoadCriteria.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aLoadCriteria.ToolTip = Nothing
        Me.aLoadCriteria.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aSaveCriteria
        '
        Me.aSaveCriteria.AcceptButtonCaption = Nothing
        Me.aSaveCriteria.CancelButtonCaption = Nothing
        Me.aSaveCriteria.Caption = "aSave Criteria"
        Me.aSaveCriteria.Category = "aSaveCriteria"
        Me.aSaveCriteria.ConfirmationMessage = Nothing
        Me.aSaveCriteria.Id = "aSaveCriteria"
        Me.aSaveCriteria.TargetObjectType = GetType(AlroNix.Module.ViewFilterContainer)
        Me.aSaveCriteria.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aSaveCriteria.ToolTip = Nothing
        Me.aSaveCriteria.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aDeleteCriteria
        '
        Me.aDeleteCriteria.Caption = "aDelete Criteria"
        Me.aDeleteCriteria.Category = "ObjectsCreation"
        Me.aDeleteCriteria.ConfirmationMessage = Nothing
        Me.aDeleteCriteria.Id = "aDeleteCriteria"
        Me.aDeleteCriteria.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aDeleteCriteria.TargetObjectType = GetType(AlroNix.Module.ViewFilterContainerSaved)
        Me.aDeleteCriteria.ToolTip = Nothing
        '
        'aInitCriteria
        '
        Me.aInitCriteria.Caption = "aInit Criteria"
        Me.aInitCriteria.ConfirmationMessage = Nothing
        Me.aInitCriteria.Id = "aInitCriteria"
        Me.aInitCriteria.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aInitCriteria.ToolTip = Nothing
        Me.aInitCriteria.TypeOfView = GetType(DevExpress.ExpressApp.ListView)

    End Sub
    Friend WithEvents aResetRequireCriteriaBeforeView As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFindRecords As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aLoadCriteria As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aSaveCriteria As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aDeleteCriteria As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aInitCriteria As DevExpress.ExpressApp.Actions.SimpleAction

End Class

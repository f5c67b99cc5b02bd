' A view controller adds two toolbar actions in the View category that collapse or expand every
' node of the tree control behind the current list view. The constructor builds both actions in
' InitializeComponent, registers them, and limits activation to list views of ITreeNode objects,
' which is why both handlers can cast View to ListView. Each handler goes from the view to its
' editor to the TreeList and calls one method, and the two differ only in that call.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.ExpressApp.TreeListEditors.Win
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraEditors
Imports DevExpress.DashboardWin
Imports DevExpress.DashboardCommon
Imports DevExpress.XtraTreeList
Imports DevExpress.Persistent.Base.General

''' <summary>
''' Adds Collapse all and Expand all buttons, active only in list views of objects that
''' implement ITreeNode.
''' </summary>
Public Class TreeListVC
	Inherits DevExpress.ExpressApp.ViewController

	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New(ByVal Container As IContainer)
		' Runs the parameterless constructor so the actions exist before the container takes
		' ownership.
		MyClass.New()

		' Adding itself to the container makes the container dispose this controller along with
		' its other components.
		Container.Add(Me)
	End Sub

	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		' The check skips the work when finalizing, or when components was never created.
		If disposing AndAlso (Not Me.components Is Nothing) Then
			Me.components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

#Region "Component Designer generated code"
	''' <summary>
	''' Created in InitializeComponent, and it owns both actions, so disposing it releases them.
	''' </summary>
	Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.aTreeCollapseAll = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
		Me.aTreeExpandAll = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
		'
		'aTreeCollapseAll
		'
		Me.aTreeCollapseAll.Caption = "Collapse all"
		Me.aTreeCollapseAll.Category = "View"
		Me.aTreeCollapseAll.ConfirmationMessage = Nothing
		Me.aTreeCollapseAll.Id = "aTreeCollapseAll"
		Me.aTreeCollapseAll.ImageName = "arrow_up_blue"
		Me.aTreeCollapseAll.Shortcut = Nothing
		Me.aTreeCollapseAll.Tag = Nothing
		Me.aTreeCollapseAll.TargetObjectsCriteria = Nothing
		Me.aTreeCollapseAll.TargetViewId = Nothing
		Me.aTreeCollapseAll.ToolTip = Nothing
		Me.aTreeCollapseAll.TypeOfView = Nothing
		'
		'aTreeExpandAll
		'
		Me.aTreeExpandAll.Caption = "Expand all"
		Me.aTreeExpandAll.Category = "View"
		Me.aTreeExpandAll.ConfirmationMessage = Nothing
		Me.aTreeExpandAll.Id = "aTreeExpandAll"
		Me.aTreeExpandAll.ImageName = "arrow_down_blue"
		Me.aTreeExpandAll.Shortcut = Nothing
		Me.aTreeExpandAll.Tag = Nothing
		Me.aTreeExpandAll.TargetObjectsCriteria = Nothing
		Me.aTreeExpandAll.TargetViewId = Nothing
		Me.aTreeExpandAll.ToolTip = Nothing
		Me.aTreeExpandAll.TypeOfView = Nothing
	End Sub
	Friend WithEvents aTreeCollapseAll As DevExpress.ExpressApp.Actions.SimpleAction
	Friend WithEvents aTreeExpandAll As DevExpress.ExpressApp.Actions.SimpleAction
#End Region

	Public Sub New()
		MyBase.New()
		InitializeComponent()
		' This must follow InitializeComponent, which creates both actions in components.
		Me.RegisterActions(components)
		' Setting both target properties means the framework turns the actions on only for list
		' views whose object type is ITreeNode.
		TargetViewType = DevExpress.ExpressApp.ViewType.ListView
		Me.TargetObjectType = GetType(ITreeNode)
	End Sub

	Protected Overrides Sub OnActivated()
		MyBase.OnActivated()
	End Sub

	''' <summary>
	''' Assumes the list view uses the Windows tree list editor; either cast throws otherwise.
	''' </summary>
	Private Sub aTreeCollapseAll_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aTreeCollapseAll.Execute
		Dim mLV As DevExpress.ExpressApp.ListView
		mLV = CType(View, DevExpress.ExpressApp.ListView)
		Dim mWE As TreeListEditor
		mWE = CType(mLV.Editor, TreeListEditor)
		Dim mTL As TreeList
		mTL = mWE.TreeList
		' Collapses every level of the tree control, not just the selected node.
		mTL.CollapseAll()
	End Sub

	''' <summary>
	''' This uses the same casts as the collapse handler and fails the same way if the editor is not
	''' a TreeListEditor.
	''' </summary>
	Private Sub aTreeExpandAll_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aTreeExpandAll.Execute
		Dim mLV As DevExpress.ExpressApp.ListView
		mLV = CType(View, DevExpress.ExpressApp.ListView)
		Dim mWE As TreeListEditor
		mWE = CType(mLV.Editor, TreeListEditor)
		Dim mTL As TreeList
		mTL = mWE.TreeList
		mTL.ExpandAll()
	End Sub
End Class

' A DevExpress XAF view controller that declares four simple actions aimed at project plans and
' their rows. The designer code creates the actions inside the components container, and the
' constructor registers that container with the controller. The view-contract handler loads the
' selected plan row into a new object space. It then opens a list of ContractRows filtered to
' match that row's analytic fields, its year and month, and the plan's customer.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions

Partial Public Class ProjectPlanVC
    Inherits ViewController

    'Обязательный метод конструктора компонентов
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' The parameterless constructor runs first, so the actions are built and registered before
        ' the designer container takes ownership of this controller.
        Me.New()

        'Обязательная поддержка для конструктора Windows.Forms
        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The SimpleActions were created with the components container, so disposing it here also
        ' disposes all four actions.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aProjectPlanGenerateFact = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aProjectPlanEditPlan = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aProjectPlanViewContract = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aProjectPlanViewFact = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aProjectPlanGenerateFact
        '
        Me.aProjectPlanGenerateFact.Caption = "aProject Plan Generate Fact"
        Me.aProjectPlanGenerateFact.ConfirmationMessage = Nothing
        Me.aProjectPlanGenerateFact.Id = "aProjectPlanGenerateFact"
        Me.aProjectPlanGenerateFact.ImageName = Nothing
        Me.aProjectPlanGenerateFact.Shortcut = Nothing
        Me.aProjectPlanGenerateFact.Tag = Nothing
        Me.aProjectPlanGenerateFact.TargetObjectsCriteria = Nothing
        Me.aProjectPlanGenerateFact.TargetObjectType = GetType(AlroNix.[Module].ProjectPlan)
        Me.aProjectPlanGenerateFact.TargetViewId = Nothing
        Me.aProjectPlanGenerateFact.ToolTip = Nothing
        Me.aProjectPlanGenerateFact.TypeOfView = Nothing
        '
        'aProjectPlanEditPlan
        '
        Me.aProjectPlanEditPlan.Caption = "aProject Plan Edit Plan"
        Me.aProjectPlanEditPlan.ConfirmationMessage = Nothing
        Me.aProjectPlanEditPlan.Id = "aProjectPlanEditPlan"
        Me.aProjectPlanEditPlan.ImageName = Nothing
        Me.aProjectPlanEditPlan.Shortcut = Nothing
        Me.aProjectPlanEditPlan.Tag = Nothing
        Me.aProjectPlanEditPlan.TargetObjectsCriteria = Nothing
        Me.aProjectPlanEditPlan.TargetObjectType = GetType(AlroNix.[Module].ProjectPlanRows)
        Me.aProjectPlanEditPlan.TargetViewId = Nothing
        Me.aProjectPlanEditPlan.ToolTip = Nothing
        Me.aProjectPlanEditPlan.TypeOfView = Nothing
        '
        'aProjectPlanViewContract
        '
        Me.aProjectPlanViewContract.Caption = "aProject Plan View Contract"
        Me.aProjectPlanViewContract.ConfirmationMessage = Nothing
        Me.aProjectPlanViewContract.Id = "aProjectPlanViewContract"
        Me.aProjectPlanViewContract.ImageName = Nothing
        Me.aProjectPlanViewContract.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aProjectPlanViewContract.Shortcut = Nothing
        Me.aProjectPlanViewContract.Tag = Nothing
        Me.aProjectPlanViewContract.TargetObjectsCriteria = Nothing
        Me.aProjectPlanViewContract.TargetObjectType = GetType(AlroNix.[Module].ProjectPlanRows)
        Me.aProjectPlanViewContract.TargetViewId = Nothing
        Me.aProjectPlanViewContract.ToolTip = Nothing
        Me.aProjectPlanViewContract.TypeOfView = Nothing
        '
        'aProjectPlanViewFact
        '
        Me.aProjectPlanViewFact.Caption = "aProject Plan View Fact"
        Me.aProjectPlanViewFact.ConfirmationMessage = Nothing
        Me.aProjectPlanViewFact.Id = "aProjectPlanViewFact"
        Me.aProjectPlanViewFact.ImageName = Nothing
        Me.aProjectPlanViewFact.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aProjectPlanViewFact.Shortcut = Nothing
        Me.aProjectPlanViewFact.Tag = Nothing
        Me.aProjectPlanViewFact.TargetObjectsCriteria = Nothing
        Me.aProjectPlanViewFact.TargetObjectType = GetType(AlroNix.[Module].ProjectPlanRows)
        Me.aProjectPlanViewFact.TargetViewId = Nothing
        Me.aProjectPlanViewFact.ToolTip = Nothing
        Me.aProjectPlanViewFact.TypeOfView = Nothing

    End Sub
    ''' <summary>
    ''' WithEvents is needed so that the Handles clause below can bind to each action's Execute
    ''' event.
    ''' </summary>
    Friend WithEvents aProjectPlanGenerateFact As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aProjectPlanViewContract As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aProjectPlanViewFact As DevExpress.ExpressApp.Actions.SimpleAction
    Protected WithEvents aProjectPlanEditPlan As DevExpress.ExpressApp.Actions.SimpleAction

    Public Event InitWork As InitWorkEventHandler
    Public Event DoWork As DoWorkEventHandler
    Public Event FinalWork As FinalWorkEventHandler

    ''' <summary>
    ''' RegisterActions must come after InitializeComponent, because it registers whatever actions
    ''' the components container already holds.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Target required Views (via the TargetXXX properties) and create their Actions.
        Me.RegisterActions(components)
    End Sub


    Private Sub aProjectPlanViewContract_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aProjectPlanViewContract.Execute
        ' The new object space keeps the opened list apart from the current view, and GetObject
        ' brings the selected row into it.
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = Application.CreateObjectSpace()
        Dim projectplanrows As ProjectPlanRows = os.GetObject(TryCast(View.SelectedObjects(0), ProjectPlanRows))
        Dim cs As CollectionSource

        cs = New CollectionSource(os, GetType(ContractRows))
        With cs
            ' Batching the six named criteria between Begin and End makes the collection reload
            ' once rather than after each change.
            .BeginUpdateCriteria()
            ' Each analytic field is mirrored exactly, so a row with an empty CostPlace and a set
            ' Controlling shows only contract rows with an empty CostPlace and that same
            ' Controlling.
            If projectplanrows.Controlling Is Nothing Then
                .Criteria("Controlling") = CriteriaOperator.Parse("isnull(Controlling)=True")
            Else
                .Criteria("Controlling") = CriteriaOperator.Parse("Controlling=?", projectplanrows.Controlling)
            End If
            If projectplanrows.CostHolder Is Nothing Then
                .Criteria("CostHolder") = CriteriaOperator.Parse("isnull(CostHolder)=True")
            Else
                .Criteria("CostHolder") = CriteriaOperator.Parse("CostHolder=?", projectplanrows.CostHolder)
            End If
            If projectplanrows.CostPlace Is Nothing Then
                .Criteria("CostPlace") = CriteriaOperator.Parse("isnull(CostPlace)=True")
            Else
                .Criteria("CostPlace") = CriteriaOperator.Parse("CostPlace=?", projectplanrows.CostPlace)
            End If
            If projectplanrows.JobNumberObjects Is Nothing Then
                .Criteria("JobNumberObjects") = CriteriaOperator.Parse("isnull(JobNumberObjects)=True")
            Else
                .Criteria("JobNumberObjects") = CriteriaOperator.Parse("JobNumberObjects=?", projectplanrows.JobNumberObjects)
            End If
            If projectplanrows.UniqueObjects Is Nothing Then
                .Criteria("UniqueObjects") = CriteriaOperator.Parse("isnull(UniqueObjects)=True")
            Else
                .Criteria("UniqueObjects") = CriteriaOperator.Parse("UniqueObjects=?", projectplanrows.UniqueObjects)
            End If
            ' The DateExecution entry also carries the customer test, so contract rows must share
            ' the plan row's year and month and belong to a contract whose CustomersFrom matches
            ' the plan's.
            .Criteria("DateExecution") = CriteriaOperator.Parse("GetYear(DateExecution)=? and GetMonth(DateExecution)=?  and Contracts.CustomersFrom=?",
                                                                projectplanrows.DateYear, projectplanrows.DateMonth, projectplanrows.ProjectPlan.CustomersFrom)
            .EndUpdateCriteria()
        End With
        ' Passing True makes the filtered list the root view shown in place of the current view.
        e.ShowViewParameters.CreatedView = Application.CreateListView("ContractRows_ListView_ProjectPlan", cs, True)
    End Sub

End Class

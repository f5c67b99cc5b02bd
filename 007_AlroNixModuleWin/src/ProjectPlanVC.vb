' Adds Windows-side behaviour to the project plan controller: it opens a plan form from the detail
' view and lets users drill from a pivot cell into the records behind it. On the two pivot list
' views, a cell click turns the clicked cell's row and column field values into a criteria string
' kept in _Criteria. The drill-down actions later parse that string, limit it to the current plan,
' and open a list of ledger rows, contract rows or plan rows in a new object space. A cell must
' therefore be clicked before those actions open anything; until then they dispose their object
' space and return. The wait-form handlers and the grid click handler are attached on activation
' or when controls are created, and detached on deactivation.
Imports AlroNix.Win
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Win
Imports AlroNix.Module
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.PivotGrid
Imports DevExpress.ExpressApp.PivotGrid.Win
Imports DevExpress.XtraPivotGrid

''' <summary>
''' The DoWork, InitWork and FinalWork events and the aProjectPlanEditPlan action handled below come
''' from the base class, since this class declares none of them.
''' </summary>
Public Class ProjectPlanVC
    Inherits AlroNix.Module.ProjectPlanVC

    'Required by the Windows.Forms Class Composition Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents aBindPlan As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aProjectPlanViewFactPivot As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aProjectPlanViewContractsPivot As DevExpress.ExpressApp.Actions.SimpleAction
    ''' <summary>
    ''' Set only when the current view is one of the two pivot list views and its editor is a
    ''' PivotGridListEditor; otherwise it stays Nothing.
    ''' </summary>
    Private _PivotGridListEditor As PivotGridListEditor
    ''' <summary>
    ''' Kept so the CellClick handler attached in OnViewControlsCreated can be removed from the same
    ''' grid in OnDeactivated.
    ''' </summary>
    Private _PivotGrdidControl As PivotGridControl
    ''' <summary>
    ''' Shared by the cell click handler, which writes it, and the three drill-down actions, which
    ''' read it. It keeps the last clicked cell's filter until another value cell is clicked.
    ''' </summary>
    Private _Criteria As String = ""
    ''' <summary>
    ''' One wait-form helper per controller instance; its methods are bound to the base class's work
    ''' events while the controller is active.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Chains to the parameterless constructor so the actions are created and registered before
        ' the container takes ownership of this component.
        MyClass.New()
        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components exists only after InitializeComponent, so it is disposed only when managed
        ' disposal is requested and the designer container was built.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows.Forms Class Composition Designer
    'It can be modified using the Windows.Forms Class Composition Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.aBindPlan = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aProjectPlanViewFactPivot = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aProjectPlanViewContractsPivot = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        '
        'aBindPlan
        '
        Me.aBindPlan.Caption = "aBind Plan"
        Me.aBindPlan.ConfirmationMessage = Nothing
        Me.aBindPlan.Id = "aBindPlan"
        Me.aBindPlan.ImageName = Nothing
        Me.aBindPlan.Shortcut = Nothing
        Me.aBindPlan.Tag = Nothing
        Me.aBindPlan.TargetObjectsCriteria = Nothing
        Me.aBindPlan.TargetViewId = "ProjectPlan_DetailView"
        Me.aBindPlan.ToolTip = Nothing
        Me.aBindPlan.TypeOfView = Nothing
        '
        'aProjectPlanViewFactPivot
        '
        Me.aProjectPlanViewFactPivot.Caption = "aProject Plan View Fact Pivot"
        Me.aProjectPlanViewFactPivot.ConfirmationMessage = Nothing
        Me.aProjectPlanViewFactPivot.Id = "aProjectPlanViewFactPivot"
        Me.aProjectPlanViewFactPivot.ImageName = Nothing
        Me.aProjectPlanViewFactPivot.Shortcut = Nothing
        Me.aProjectPlanViewFactPivot.Tag = Nothing
        Me.aProjectPlanViewFactPivot.TargetObjectsCriteria = Nothing
        Me.aProjectPlanViewFactPivot.TargetObjectType = GetType(ProjectPlanRows)
        Me.aProjectPlanViewFactPivot.TargetViewId = Nothing
        Me.aProjectPlanViewFactPivot.ToolTip = Nothing
        Me.aProjectPlanViewFactPivot.TypeOfView = Nothing
        '
        'aProjectPlanViewContractsPivot
        '
        Me.aProjectPlanViewContractsPivot.Caption = "aProject Plan View Contracts Pivot"
        Me.aProjectPlanViewContractsPivot.ConfirmationMessage = Nothing
        Me.aProjectPlanViewContractsPivot.Id = "aProjectPlanViewContractsPivot"
        Me.aProjectPlanViewContractsPivot.ImageName = Nothing
        Me.aProjectPlanViewContractsPivot.Shortcut = Nothing
        Me.aProjectPlanViewContractsPivot.Tag = Nothing
        Me.aProjectPlanViewContractsPivot.TargetObjectsCriteria = Nothing
        Me.aProjectPlanViewContractsPivot.TargetObjectType = GetType(ProjectPlanRows)
        Me.aProjectPlanViewContractsPivot.TargetViewId = Nothing
        Me.aProjectPlanViewContractsPivot.ToolTip = Nothing
        Me.aProjectPlanViewContractsPivot.TypeOfView = Nothing

    End Sub

    Public Sub New()
        ' Required for designer support.
        InitializeComponent()
        ' Registers the three actions built in InitializeComponent so the framework can show them;
        ' this must follow InitializeComponent, or the actions would still be Nothing.
        Me.RegisterActions(components)
        ' Place any initialization code after InitializeComponent call.
    End Sub
    ''' <summary>
    ''' Runs only on ProjectPlan_DetailView, as set by TargetViewId, and hands the view's XPO
    ''' session to the form so it works on the same data the view shows.
    ''' </summary>
    Private Sub aBindPlan_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBindPlan.Execute
        Dim theForm As New ProjectPlanForm
        theForm.StartForm(TryCast(Me.View.ObjectSpace, XPObjectSpace).Session)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Hides the fact drill-down on every view first; the check below shows it again only on
        ' the two pivot views. Both calls use the same empty key, so the second call overrides the
        ' first.
        Frame.GetController(Of ProjectPlanVC).aProjectPlanViewFactPivot.Active.SetItemValue("", False)
        ' Each AddHandler here is paired with a RemoveHandler in OnDeactivated, so activating the
        ' controller again does not stack duplicate wait-form handlers.
        AddHandler DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler FinalWork, AddressOf _WaitFormClass.FinalWork
        If Me.View.Id = "ProjectPlan_ProjectPlanRows_ListView_Pivot" Or Me.View.Id = "ProjectPlan_ProjectPlanRows_ListView_Pivot_Controlling" Then
            Frame.GetController(Of ProjectPlanVC).aProjectPlanViewFactPivot.Active.SetItemValue("", True)
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' The grid is hooked only on pivot views, so the handler is removed only when a grid was
        ' captured.
        If _PivotGrdidControl IsNot Nothing Then
            RemoveHandler _PivotGrdidControl.CellClick, AddressOf PivotGrdidControl_CellClick
        End If
        RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        If Me.View.Id = "ProjectPlan_ProjectPlanRows_ListView_Pivot" Or Me.View.Id = "ProjectPlan_ProjectPlanRows_ListView_Pivot_Controlling" Then
            ' A view that is not a ListView, or whose editor is not a pivot editor, leaves the
            ' grid unhooked, and no criteria will ever be built for it.
            _PivotGridListEditor = TryCast(TryCast(Me.View, ListView).Editor, PivotGridListEditor)
            If _PivotGridListEditor IsNot Nothing Then
                _PivotGrdidControl = _PivotGridListEditor.PivotGridControl
                AddHandler _PivotGrdidControl.CellClick, AddressOf PivotGrdidControl_CellClick
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds _Criteria as an "and" chain of Field='value' terms: row fields read at e.RowIndex,
    ''' then column fields at e.ColumnIndex. For example, row AccountNumber 4000 and column
    ''' DateMonth 3 give "AccountNumber='4000'" and " and DateMonth='3'", each ending in a line
    ''' break. Clicks on total rows, or on columns that are neither values nor the grand total,
    ''' leave the previous criteria unchanged.
    ''' </summary>
    Private Sub PivotGrdidControl_CellClick(sender As Object, e As DevExpress.XtraPivotGrid.PivotCellEventArgs)
        If e.RowValueType = DevExpress.XtraPivotGrid.PivotGridValueType.Value Then
            Dim pgfield As PivotGridField
            Dim pgfield1 As PivotGridField
            If e.ColumnValueType = DevExpress.XtraPivotGrid.PivotGridValueType.Value Then
                _Criteria = ""
                For Each pgfield In e.GetRowFields
                    Dim valueRow As String = CStr(_PivotGrdidControl.GetFieldValue(pgfield, e.RowIndex))
                    ' Blank field values are skipped, so a cell under an empty row header adds no
                    ' term for that field.
                    If LTrim(RTrim(valueRow)) <> "" Then
                        If _Criteria = "" Then
                            _Criteria = pgfield.ExpressionFieldName.ToString & "='"
                            ' Doubling single quotes keeps a value such as A'B inside its string
                            ' literal as 'A''B' when the criteria is parsed.
                            _Criteria = _Criteria + valueRow.Replace("'", "''") + "'" & vbCrLf
                        Else
                            _Criteria = _Criteria & " and " & pgfield.ExpressionFieldName.ToString & "='"
                            _Criteria = _Criteria + valueRow.Replace("'", "''") + "'" & vbCrLf
                        End If
                    End If
                Next
                For Each pgfield1 In e.GetColumnFields
                    Dim valueRow As String = CStr(_PivotGrdidControl.GetFieldValue(pgfield1, e.ColumnIndex))
                    If LTrim(RTrim(valueRow)) <> "" Then
                        If _Criteria = "" Then
                            _Criteria = pgfield1.ExpressionFieldName.ToString & "='"
                            _Criteria = _Criteria + valueRow.Replace("'", "''") + "'" & vbCrLf
                        Else
                            _Criteria = _Criteria & " and " & pgfield1.ExpressionFieldName.ToString & "='"
                            _Criteria = _Criteria + valueRow.Replace("'", "''") + "'" & vbCrLf
                        End If
                    End If
                Next
            ElseIf e.ColumnValueType = DevExpress.XtraPivotGrid.PivotGridValueType.GrandTotal Then
                ' A grand total column builds the criteria the same way, so the drill-down uses
                ' whatever row and column field values the grid returns for that cell.
                _Criteria = ""
                For Each pgfield In e.GetRowFields
                    Dim valueRow As String = CStr(_PivotGrdidControl.GetFieldValue(pgfield, e.RowIndex))
                    If LTrim(RTrim(valueRow)) <> "" Then
                        If _Criteria = "" Then
                            _Criteria = pgfield.ExpressionFieldName.ToString & "='"
                            _Criteria = _Criteria + valueRow.Replace("'", "''") + "'" & vbCrLf
                        Else
                            _Criteria = _Criteria & " and " & pgfield.ExpressionFieldName.ToString & "='"
                            _Criteria = _Criteria + valueRow.Replace("'", "''") + "'" & vbCrLf
                        End If
                    End If
                Next
                For Each pgfield1 In e.GetColumnFields
                    Dim valueRow As String = CStr(_PivotGrdidControl.GetFieldValue(pgfield1, e.ColumnIndex))
                    If LTrim(RTrim(valueRow)) <> "" Then
                        If _Criteria = "" Then
                            _Criteria = pgfield1.ExpressionFieldName.ToString & "='"
                            _Criteria = _Criteria + valueRow.Replace("'", "''") + "'" & vbCrLf
                        Else
                            _Criteria = _Criteria & " and " & pgfield1.ExpressionFieldName.ToString & "='"
                            _Criteria = _Criteria + valueRow.Replace("'", "''") + "'" & vbCrLf
                        End If
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Finds the plan row matching the clicked cell and opens the posted ledger rows that share its
    ''' account, its analytic dimensions and its month. The new object space goes to the created
    ''' view, and it is disposed on every path that opens no view.
    ''' </summary>
    Private Sub aProjectPlanViewFactPivot_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aProjectPlanViewFactPivot.Execute
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim pp As ProjectPlan = Nothing
        ' In a nested list the plan is the master object; in a root list it is taken from the
        ' first row, so an empty root list yields no plan.
        If TypeOf TryCast(Me.View, ListView).CollectionSource Is PropertyCollectionSource Then
            pp = TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, ProjectPlan)
        Else
            If TryCast(Me.View, ListView).CollectionSource.List.Count > 0 Then
                pp = TryCast(TryCast(Me.View, ListView).CollectionSource.List(0), ProjectPlanRows).ProjectPlan
            End If
        End If
        ' The filter is looked up among this plan's rows only.
        If pp Is Nothing Then os.Dispose() : Return
        If LTrim(RTrim(_Criteria <> "")) Then
            ' GetObject brings the plan into the new object space so the comparison is made there.
            ' FindObject returns a single row, so if several rows match the criteria only one of
            ' them drives the drill-down.
            Dim pr As ProjectPlanRows = os.FindObject(Of ProjectPlanRows)(CriteriaOperator.And(CriteriaOperator.Parse(_Criteria), CriteriaOperator.Parse("ProjectPlan=?", os.GetObject(pp))))
            If pr IsNot Nothing Then
                Dim cs As New CollectionSource(os, GetType(GLRows))
                ' Batching the criteria changes between BeginUpdateCriteria and EndUpdateCriteria
                ' makes the collection apply them once rather than after each key.
                cs.BeginUpdateCriteria()
                ' A ledger row matches when the plan row's account number appears on either its
                ' debit or its credit side.
                cs.Criteria("Plan1") = CriteriaOperator.Parse("(DebitChartOfAccounts.AccountNumber=? or CreditChartOfAccounts.AccountNumber=?)", pr.AccountNumber, pr.AccountNumber)
                ' A plan row without a dimension value matches only ledger rows where that
                ' dimension is also empty, not every ledger row; the four checks below follow the
                ' same rule.
                If pr.Controlling Is Nothing Then
                    cs.Criteria("Controlling") = CriteriaOperator.Parse("isnull(Controlling)=True")
                Else
                    cs.Criteria("Controlling") = CriteriaOperator.Parse("Controlling=?", pr.Controlling)
                End If
                If pr.CostHolder Is Nothing Then
                    cs.Criteria("CostHolder") = CriteriaOperator.Parse("isnull(CostHolder)=True")
                Else
                    cs.Criteria("CostHolder") = CriteriaOperator.Parse("CostHolder=?", pr.CostHolder)
                End If
                If pr.CostPlace Is Nothing Then
                    cs.Criteria("CostPlace") = CriteriaOperator.Parse("isnull(CostPlace)=True")
                Else
                    cs.Criteria("CostPlace") = CriteriaOperator.Parse("CostPlace=?", pr.CostPlace)
                End If
                If pr.JobNumberObjects Is Nothing Then
                    cs.Criteria("JobNumberObjects") = CriteriaOperator.Parse("isnull(JobNumberObjects)=True")
                Else
                    cs.Criteria("JobNumberObjects") = CriteriaOperator.Parse("JobNumberObjects=?", pr.JobNumberObjects)
                End If
                If pr.UniqueObjects Is Nothing Then
                    cs.Criteria("UniqueObjects") = CriteriaOperator.Parse("isnull(UniqueObjects)=True")
                Else
                    cs.Criteria("UniqueObjects") = CriteriaOperator.Parse("UniqueObjects=?", pr.UniqueObjects)
                End If
                ' Restricts the rows to the plan row's year and month, to headers whose IsEditable
                ' is False, and to the plan's CustomersFrom value.
                cs.Criteria("DateExecution") = CriteriaOperator.Parse("GetYear(GLHeader.DateExecution)=? and GetMonth(GLHeader.DateExecution)=? and GLHeader.IsEditable=False and GLHeader.CustomersFrom=?", pr.DateYear, pr.DateMonth, pr.ProjectPlan.CustomersFrom)
                cs.EndUpdateCriteria()
                e.ShowViewParameters.CreatedView = Application.CreateListView("GLRows_ListView_ProjectPlan", cs, True)
            Else
                os.Dispose()
            End If
        Else
            os.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Unlike the other drill-downs, this action shows every plan row of the current plan that
    ''' matches the clicked cell's criteria, not a single looked-up row.
    ''' </summary>
    Private Sub aProjectPlanEditPlan_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aProjectPlanEditPlan.Execute
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim pp As ProjectPlan = Nothing
        If TypeOf TryCast(Me.View, ListView).CollectionSource Is PropertyCollectionSource Then
            pp = TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, ProjectPlan)
        Else
            If TryCast(Me.View, ListView).CollectionSource.List.Count > 0 Then
                pp = TryCast(TryCast(Me.View, ListView).CollectionSource.List(0), ProjectPlanRows).ProjectPlan
            End If
        End If
        If pp Is Nothing Then os.Dispose() : Return
        If LTrim(RTrim(_Criteria <> "")) Then
            Dim cs As New CollectionSource(os, GetType(ProjectPlanRows))
            cs.BeginUpdateCriteria()
            ' The clicked cell's filter and the plan filter are stored under separate keys, and
            ' the collection combines both when loading.
            cs.Criteria("Criteris") = CriteriaOperator.Parse(_Criteria)
            cs.Criteria("ProjectPlan") = CriteriaOperator.Parse("ProjectPlan=?", os.GetObject(pp))
            cs.EndUpdateCriteria()
            e.ShowViewParameters.CreatedView = Application.CreateListView("ProjectPlanRows_ListView_Controlling", cs, True)
        Else
            os.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Works like the fact drill-down but lists contract rows. There is no account filter, and the
    ''' month is taken from each contract row's own DateExecution.
    ''' </summary>
    Private Sub aProjectPlanViewContractsPivot_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aProjectPlanViewContractsPivot.Execute
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim pp As ProjectPlan = Nothing
        If TypeOf TryCast(Me.View, ListView).CollectionSource Is PropertyCollectionSource Then
            pp = TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, ProjectPlan)
        Else
            If TryCast(Me.View, ListView).CollectionSource.List.Count > 0 Then
                pp = TryCast(TryCast(Me.View, ListView).CollectionSource.List(0), ProjectPlanRows).ProjectPlan
            End If
        End If
        If pp Is Nothing Then os.Dispose() : Return
        If LTrim(RTrim(_Criteria <> "")) Then
            Dim pr As ProjectPlanRows = os.FindObject(Of ProjectPlanRows)(CriteriaOperator.And(CriteriaOperator.Parse(_Criteria), CriteriaOperator.Parse("ProjectPlan=?", os.GetObject(pp))))
            If pr IsNot Nothing Then
                Dim cs As New CollectionSource(os, GetType(ContractRows))
                cs.BeginUpdateCriteria()
                If pr.Controlling Is Nothing Then
                    cs.Criteria("Controlling") = CriteriaOperator.Parse("isnull(Controlling)=True")
                Else
                    cs.Criteria("Controlling") = CriteriaOperator.Parse("Controlling=?", pr.Controlling)
                End If
                If pr.CostHolder Is Nothing Then
                    cs.Criteria("CostHolder") = CriteriaOperator.Parse("isnull(CostHolder)=True")
                Else
                    cs.Criteria("CostHolder") = CriteriaOperator.Parse("CostHolder=?", pr.CostHolder)
                End If
                If pr.CostPlace Is Nothing Then
                    cs.Criteria("CostPlace") = CriteriaOperator.Parse("isnull(CostPlace)=True")
                Else
                    cs.Criteria("CostPlace") = CriteriaOperator.Parse("CostPlace=?", pr.CostPlace)
                End If
                If pr.JobNumberObjects Is Nothing Then
                    cs.Criteria("JobNumberObjects") = CriteriaOperator.Parse("isnull(JobNumberObjects)=True")
                Else
                    cs.Criteria("JobNumberObjects") = CriteriaOperator.Parse("JobNumberObjects=?", pr.JobNumberObjects)
                End If
                If pr.UniqueObjects Is Nothing Then
                    cs.Criteria("UniqueObjects") = CriteriaOperator.Parse("isnull(UniqueObjects)=True")
                Else
                    cs.Criteria("UniqueObjects") = CriteriaOperator.Parse("UniqueObjects=?", pr.UniqueObjects)
                End If
                ' CustomersFrom is compared through the contract row's Contracts reference,
                ' whereas the ledger drill-down reads it through GLHeader.
                cs.Criteria("DateExecution") = CriteriaOperator.Parse("GetYear(DateExecution)=? and GetMonth(DateExecution)=? and Contracts.CustomersFrom=?", pr.DateYear, pr.DateMonth, pr.ProjectPlan.CustomersFrom)
                cs.EndUpdateCriteria()
                ' On success the view takes the object space created above; every other branch
                ' disposes it before returning.
                e.ShowViewParameters.CreatedView = Application.CreateListView("ContractRows_ListView_ProjectPlan", cs, True)
            Else
                os.Dispose()
            End If
        Else
            os.Dispose()
        End If
    End Sub
End Class

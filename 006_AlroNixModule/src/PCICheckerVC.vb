' Compares per-partner balances from posted general-ledger lines with balances from PCIDetail
' records for one PCIGLChecker, and offers actions to drill into or reconfigure the resulting
' rows. The generate handler works in its own UnitOfWork. It clears the checker's rows, runs a GL
' aggregate query and then a PCIDetail aggregate query. Both results are merged into
' PCIGLCheckerRows keyed by customer, partner type, ConnectInfo and checker. While a query's rows
' are processed, progress goes out through InitWork, DoWork and FinalWork, and the other handlers
' pass the selected rows' keys on to GLFunctions or ViewPDCI.
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Xpo

''' <summary>
''' XAF view controller holding four simple actions; the generate action targets a single
''' PCIGLChecker, the others target PCIGLCheckerRows.
''' </summary>
Public Class PCICheckerVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Designer composition constructor: it runs the parameterless constructor first, so the
    ''' actions exist and are registered, then adds the controller to the supplied container.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aGeneratePCIChecker = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewPCIDGroup_PCIChecker = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewPCIDGroup_GLDetails_PCIChecker = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aPCICheck_PCIChecker = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aGeneratePCIChecker
        '
        Me.aGeneratePCIChecker.Caption = "aGenerate PCIChecker"
        Me.aGeneratePCIChecker.ConfirmationMessage = Nothing
        Me.aGeneratePCIChecker.Id = "aGeneratePCIChecker"
        Me.aGeneratePCIChecker.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aGeneratePCIChecker.TargetObjectType = GetType(AlroNix.[Module].PCIGLChecker)
        Me.aGeneratePCIChecker.ToolTip = Nothing
        '
        'aViewPCIDGroup_PCIChecker
        '
        Me.aViewPCIDGroup_PCIChecker.Caption = "aViewPCIDGroup_PCIChecker"
        Me.aViewPCIDGroup_PCIChecker.ConfirmationMessage = Nothing
        Me.aViewPCIDGroup_PCIChecker.Id = "aViewPCIDGroup_PCIChecker"
        Me.aViewPCIDGroup_PCIChecker.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewPCIDGroup_PCIChecker.TargetObjectType = GetType(AlroNix.[Module].PCIGLCheckerRows)
        Me.aViewPCIDGroup_PCIChecker.TargetViewId = ""
        Me.aViewPCIDGroup_PCIChecker.ToolTip = Nothing
        '
        'aViewPCIDGroup_GLDetails_PCIChecker
        '
        Me.aViewPCIDGroup_GLDetails_PCIChecker.Caption = "aViewPCIDGroup_GLDetails_PCIChecker"
        Me.aViewPCIDGroup_GLDetails_PCIChecker.ConfirmationMessage = Nothing
        Me.aViewPCIDGroup_GLDetails_PCIChecker.Id = "aViewPCIDGroup_GLDetails_PCIChecker"
        Me.aViewPCIDGroup_GLDetails_PCIChecker.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewPCIDGroup_GLDetails_PCIChecker.TargetObjectType = GetType(AlroNix.[Module].PCIGLCheckerRows)
        Me.aViewPCIDGroup_GLDetails_PCIChecker.TargetViewId = ""
        Me.aViewPCIDGroup_GLDetails_PCIChecker.ToolTip = Nothing
        '
        'aPCICheck_PCIChecker
        '
        Me.aPCICheck_PCIChecker.Caption = "aPCICheck_PCIChecker"
        Me.aPCICheck_PCIChecker.ConfirmationMessage = Nothing
        Me.aPCICheck_PCIChecker.Id = "aPCICheck_PCIChecker"
        Me.aPCICheck_PCIChecker.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aPCICheck_PCIChecker.TargetObjectType = GetType(AlroNix.[Module].PCIGLCheckerRows)
        Me.aPCICheck_PCIChecker.TargetViewId = ""
        Me.aPCICheck_PCIChecker.ToolTip = Nothing
        Me.aPCICheck_PCIChecker.TypeOfView = GetType(DevExpress.ExpressApp.View)

    End Sub
    Friend WithEvents aGeneratePCIChecker As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewPCIDGroup_PCIChecker As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewPCIDGroup_GLDetails_PCIChecker As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aPCICheck_PCIChecker As DevExpress.ExpressApp.Actions.SimpleAction

    ''' <summary>
    ''' Progress events for a listener: InitWork passes minimum 1, step 1 and the result row count
    ''' as maximum, DoWork fires once before each row is processed, and FinalWork fires after the
    ''' last row of a query.
    ''' </summary>
    Public Delegate Sub InitWorkEventHandler(ByVal _Minimum As Int64, ByVal _Step As Int64, ByVal _Maximum As Int64)
    Public Event InitWork As InitWorkEventHandler
    Public Delegate Sub DoWorkEventHandler()
    Public Event DoWork As DoWorkEventHandler
    Public Delegate Sub FinalWorkEventHandler()
    Public Event FinalWork As FinalWorkEventHandler


    ''' <summary>
    ''' InitializeComponent must create the actions before RegisterActions hands the components
    ''' container to the controller.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub

    ''' <summary>
    ''' Rebuilds the rows of the single selected checker. All work happens in a fresh UnitOfWork on
    ''' the view's data layer, not in the view's object space, so the view shows the result only
    ''' after the refresh at the end.
    ''' </summary>
    Private Sub aGeneratePCIChecker_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGeneratePCIChecker.Execute
        Dim OS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As New UnitOfWork(OS.Session.DataLayer)

        ' Loads the selected checker into the new UnitOfWork by its Oid, so the rows created below
        ' belong to the same session as their parent.
        Dim pciglchecked As PCIGLChecker = uow.GetObjectByKey(Of PCIGLChecker)(TryCast(View.SelectedObjects(0), PCIGLChecker).Oid)
        Dim pcicrows As PCIGLCheckerRows
        Dim strSQL As String = ""
        Dim strAccounts As String = ""

        Dim rowSelectSQL As SelectStatementResultRow
        Dim SelectedResult As SelectedData = Nothing


        ' Old rows are removed and committed first, so after this run every row comes from the two
        ' queries below.
        uow.Delete(pciglchecked.PCIGLCheckerRows)
        uow.CommitChanges()
        'Read PCI
        Dim xpcolCustomersGLParametersYear As New XPCollection(Of CustomersGLParametersYear)(uow, CriteriaOperator.Parse("IsNull(GCRecord)=True and IsNull(CustomersGLParameters.GCRecord)=True"))
        Dim GLParameterYear As CustomersGLParametersYear
        ' Collects the control account of every live yearly GL parameter: the Out account for
        ' receivables and the In account for payables. Quotes inside account numbers are doubled
        ' so the list can be embedded as SQL literals.
        For Each GLParameterYear In xpcolCustomersGLParametersYear
            If strAccounts = "" Then
                Select Case pciglchecked.PartnerType
                    Case ePartnerType.eReceivables
                        strAccounts = "'" & GLParameterYear.ChartOfAccountsOut.AccountNumber.Replace("'", "''") & "'"
                    Case ePartnerType.ePayabels
                        strAccounts = "'" & GLParameterYear.ChartOfAccountsIn.AccountNumber.Replace("'", "''") & "'"
                End Select
            Else
                Select Case pciglchecked.PartnerType
                    Case ePartnerType.eReceivables
                        strAccounts = strAccounts & ",'" & GLParameterYear.ChartOfAccountsOut.AccountNumber.Replace("'", "''") & "'"
                    Case ePartnerType.ePayabels
                        strAccounts = strAccounts & ",'" & GLParameterYear.ChartOfAccountsIn.AccountNumber.Replace("'", "''") & "'"
                End Select
            End If
        Next
        ' For account numbers 311 and 454 this yields " IN ('311','454')", used as the account
        ' filter on t6.
        strAccounts = " IN (" & strAccounts & ")"


        Select Case GeneralFunction.GLOBAL_SQLType
            Case eSQLType.MySQL
                strSQL = " SELECT MAX(t4.Oid) AS Customers,t2.ConnectInfo,"
                ' The sign follows the partner type: receivables take side T amounts minus side K
                ' amounts, payables the reverse.
                If pciglchecked.PartnerType = ePartnerType.eReceivables Then
                    strSQL = strSQL & " SUM((CASE t1.Side WHEN 'T' THEN t1.AmountHUF ELSE 0 END)-(CASE t1.Side WHEN 'K' THEN t1.AmountHUF ELSE 0 END)) AS BallanceHUF"
                Else
                    strSQL = strSQL & " SUM((CASE t1.Side WHEN 'K' THEN t1.AmountHUF ELSE 0 END)-(CASE t1.Side WHEN 'T' THEN t1.AmountHUF ELSE 0 END)) AS BallanceHUF"
                End If
                strSQL = strSQL & " FROM GLDetails t1 JOIN GLRows t2 ON"
                strSQL = strSQL & " t1.GLRows=t2.Oid LEFT JOIN Customers t3 ON"
                strSQL = strSQL & " t2.Customer=t3.Oid LEFT JOIN Organization t4 ON"
                strSQL = strSQL & " t3.Oid=t4.Oid LEFT JOIN GLHeader t5 ON"
                strSQL = strSQL & " t2.GLHeader=t5.Oid LEFT JOIN ChartOfAccounts t6 ON"
                strSQL = strSQL & " t1.ChartOfAccounts = t6.Oid"
                strSQL = strSQL & " WHERE t2.PartnerType=" & pciglchecked.PartnerType
                ' Only lines are summed whose GL header has IsEditable=0, is not soft-deleted and
                ' comes from the checker's CustomersFrom, and whose account is in the collected
                ' list.
                strSQL = strSQL & " AND t5.IsEditable=0 AND t6.AccountNumber " & strAccounts
                strSQL = strSQL & " and t5.GCRecord is null"
                strSQL = strSQL & " and t5.CustomersFrom='" & pciglchecked.CustomersFrom.Oid.ToString & "'"

                ' The upper bound is the day after DateClose with a strict less-than, so every
                ' posting dated on DateClose is included whatever its time. The parts are not
                ' zero-padded, and a month-end DateClose rolls over to day 1 of the next month.
                strSQL = strSQL & " AND t5.DateExecution<'" & pciglchecked.DateClose.AddDays(1).Year.ToString & "-" & pciglchecked.DateClose.AddDays(1).Month.ToString & "-" & pciglchecked.DateClose.AddDays(1).Day.ToString & "'"

                strSQL = strSQL & " GROUP BY t4.Oid,t2.ConnectInfo"
                ' Groups whose sum rounds to zero are dropped. The HAVING sum uses T minus K for
                ' both partner types, which only flips the sign and so does not change which
                ' groups pass the <>0 test.
                strSQL = strSQL & " HAVING ROUND(SUM((CASE t1.Side WHEN 'T' THEN t1.AmountHUF ELSE 0 END)-(CASE t1.Side WHEN 'K' THEN t1.AmountHUF ELSE 0 END)),0)<>0 "
            Case eSQLType.PostgreSQL
        End Select
        ' Columns come back in select order: Values(0) is the organization Oid, Values(1) is
        ' ConnectInfo and Values(2) is the balance.
        SelectedResult = uow.ExecuteQuery(strSQL)
        If SelectedResult.ResultSet.Length > 0 Then
            RaiseEvent InitWork(1, 1, SelectedResult.ResultSet(0).Rows.Count())
            For Each rowSelectSQL In SelectedResult.ResultSet(0).Rows
                RaiseEvent DoWork()
                ' Looks up an existing row for the same customer, partner type, ConnectInfo and
                ' checker, so a key seen again updates that row instead of adding a second.
                pcicrows = uow.FindObject(Of PCIGLCheckerRows)(CriteriaOperator.Parse("Customers.Oid=? and PartnerType=? and ConnectInfo=? and PCIGLChecker.Oid=?", rowSelectSQL.Values(0), pciglchecked.PartnerType, rowSelectSQL.Values(1), pciglchecked.Oid))
                If IsNothing(pcicrows) Then
                    pcicrows = New PCIGLCheckerRows(uow)
                    pcicrows.PCIGLChecker = pciglchecked
                    pcicrows.PartnerType = pciglchecked.PartnerType
                    pcicrows.Customers = uow.FindObject(Of Customers)(CriteriaOperator.Parse("Oid=?", rowSelectSQL.Values(0).ToString))
                    pcicrows.ConnectInfo = rowSelectSQL.Values(1)
                    pcicrows.BallanceHUF_GL = rowSelectSQL.Values(2)
                Else
                    pcicrows.BallanceHUF_GL = rowSelectSQL.Values(2)
                End If
                ' Committing after each row stores it before the next lookup. This lets the
                ' PCIDetail pass below find rows created here and fill in their PCI balance.
                uow.CommitChanges()
            Next
            RaiseEvent FinalWork()
        End If


        ' The second pass sums BallanceHUF from PCIDetail per organization and ConnectInfo, with
        ' the same partner type, CustomersFrom and date cutoff as the GL pass.
        Select Case GeneralFunction.GLOBAL_SQLType
            Case eSQLType.MySQL
                strSQL = " SELECT t2.Oid,t1.Connectinfo,SUM(t1.BallanceHUF)"
                strSQL = strSQL & " FROM PCIDetail t1 JOIN Organization t2 ON"
                strSQL = strSQL & " t1.Customers = t2.Oid"
                strSQL = strSQL & " WHERE t1.PartnerType=" & pciglchecked.PartnerType
                strSQL = strSQL & " AND t1.CustomersFrom=@p0"
                strSQL = strSQL & " AND t1.DateExecution<'" & pciglchecked.DateClose.AddDays(1).Year.ToString & "-" & pciglchecked.DateClose.AddDays(1).Month.ToString & "-" & pciglchecked.DateClose.AddDays(1).Day.ToString & "'"
                strSQL = strSQL & " GROUP BY t2.Oid,t1.ConnectInfo"
                strSQL = strSQL & " HAVING ROUND(SUM(t1.BallanceHUF),0) <> 0"
            Case eSQLType.PostgreSQL
        End Select
        ' @p0 receives the CustomersFrom Oid as a string through the query parameter array.
        SelectedResult = uow.ExecuteQuery(strSQL, New Object() {pciglchecked.CustomersFrom.Oid.ToString})
        If SelectedResult.ResultSet.Length > 0 Then
            RaiseEvent InitWork(1, 1, SelectedResult.ResultSet(0).Rows.Count())
            For Each rowSelectSQL In SelectedResult.ResultSet(0).Rows
                RaiseEvent DoWork()
                ' A key already present from the GL pass keeps its BallanceHUF_GL and only gets
                ' BallanceHUF_PCI set; a key found only here gets a new row with the GL balance
                ' left unset.
                pcicrows = uow.FindObject(Of PCIGLCheckerRows)(CriteriaOperator.Parse("Customers.Oid=? and PartnerType=? and ConnectInfo=? and PCIGLChecker.Oid=?", rowSelectSQL.Values(0), pciglchecked.PartnerType, rowSelectSQL.Values(1), pciglchecked.Oid))
                If IsNothing(pcicrows) Then
                    pcicrows = New PCIGLCheckerRows(uow)
                    pcicrows.PCIGLChecker = pciglchecked
                    pcicrows.PartnerType = pciglchecked.PartnerType
                    pcicrows.Customers = uow.FindObject(Of Customers)(CriteriaOperator.Parse("Oid=?", rowSelectSQL.Values(0).ToString))
                    pcicrows.ConnectInfo = rowSelectSQL.Values(1)
                    pcicrows.BallanceHUF_PCI = rowSelectSQL.Values(2)
                Else
                    pcicrows.BallanceHUF_PCI = rowSelectSQL.Values(2)
                End If
                uow.CommitChanges()
            Next
            RaiseEvent FinalWork()
        End If
        ' Refreshes the view so rows committed through the separate UnitOfWork become visible.
        Frame.GetController(Of RefreshController)().RefreshAction.DoExecute()
    End Sub
    ''' <summary>
    ''' Reconfigures PCI data for every selected row by passing the checker's CustomersFrom, the
    ''' customer, partner type and ConnectInfo to GLFunctions.ReconfigurePCI, all in one new
    ''' UnitOfWork committed once after the loop.
    ''' </summary>
    Private Sub aPCICheck_PCIChecker_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPCICheck_PCIChecker.Execute
        Dim xpoOS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(xpoOS.Session.DataLayer)
        Dim xCol As PCIGLCheckerRows = TryCast(View.SelectedObjects(0), PCIGLCheckerRows)
        ' The loop variable takes each selected object in turn, replacing the value assigned at
        ' its declaration, and Nothing entries are skipped.
        For Each xCol In View.SelectedObjects
            If Not IsNothing(xCol) Then
                GLFunctions.ReconfigurePCI(uow, xCol.PCIGLChecker.CustomersFrom, xCol.Customers, xCol.PartnerType, xCol.ConnectInfo)
            End If
        Next
        uow.CommitChanges()
    End Sub


    ''' <summary>
    ''' Opens the GL details for the first selected row's customer, partner type, ConnectInfo and
    ''' checker CustomersFrom in a newly created object space.
    ''' </summary>
    Private Sub aViewPCIDGroup_GLDetails_PCIChecker_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewPCIDGroup_GLDetails_PCIChecker.Execute
        Dim OS As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim xpoOS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim xCol As PCIGLCheckerRows = TryCast(View.SelectedObjects(0), PCIGLCheckerRows)
        ViewPDCI.ViewGLDetails(OS, Application, e, xCol.PCIGLChecker.CustomersFrom, xCol.Customers, xCol.PartnerType, xCol.ConnectInfo)
    End Sub
    ''' <summary>
    ''' Works like the GL-detail action, but opens the PCIDetail records for the selected row's key
    ''' through ViewPDCI.ViewPDCIDetail.
    ''' </summary>
    Private Sub aViewPCIDGroup_PCIChecker_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewPCIDGroup_PCIChecker.Execute
        Dim OS As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim xpoOS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim xCol As PCIGLCheckerRows = TryCast(View.SelectedObjects(0), PCIGLCheckerRows)
        ViewPDCI.ViewPDCIDetail(OS, Application, e, xCol.PCIGLChecker.CustomersFrom, xCol.Customers, xCol.PartnerType, xCol.ConnectInfo)
    End Sub

End Class

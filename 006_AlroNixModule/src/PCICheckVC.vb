' Builds a check list of accounting records that have no matching group or detail row, and lets
' the user act on the selected entries. When one of four list views opens, the controller attaches
' a matching handler to the refresh action and runs a refresh. The handler runs raw SQL, wraps
' each returned Oid in a new PCICheck object in the view's object space, and adds it to the list.
' The two actions then read whichever reference a selected PCICheck carries and pass its customer,
' partner-type and connection keys to ReconfigurePCI or ViewPDCI.ViewPDCIDetail. InitWork, DoWork
' and FinalWork are raised around each loop for listeners.
Imports System
Imports System.Linq
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Model.Core
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Data.Filtering

Partial Public Class PCICheckVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' The designer-created components must exist before RegisterActions runs, so
    ''' InitializeComponent comes first.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' Registers the designer-created actions with this controller, which makes
        ' aPCICheck_PCICheck and aViewPCI_PCICheck available to the Handles clauses below.
        RegisterActions(components)

    End Sub

    ''' <summary>
    ''' The three events are always raised in this order: InitWork once with the bounds 1, 1 and the
    ''' item count, DoWork once per item, then FinalWork once, which lets a listener track the loop.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()

    ''' <summary>
    ''' The four view ids are distinct, so at most one handler is attached per activation, and the
    ''' list is filled as soon as the view opens.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        If View.Id = "PCICheck_ListView_RegistryHeader" Then
            ' The handler is attached before DoExecute so that the forced refresh on the next line
            ' already triggers it. In the reverse order the first refresh would leave the list
            ' without PCICheck rows.
            AddHandler Frame.GetController(Of RefreshController)().RefreshAction.Executed, AddressOf PCICheck_ListView_RegistryHeader_RefreshAction_Executed

            Frame.GetController(Of RefreshController)().RefreshAction.DoExecute()
        End If

        If View.Id = "PCICheck_ListView_InvoiceHeader" Then
            AddHandler Frame.GetController(Of RefreshController)().RefreshAction.Executed, AddressOf PCICheck_ListView_InvoiceHeader_RefreshAction_Executed

            Frame.GetController(Of RefreshController)().RefreshAction.DoExecute()
        End If

        If View.Id = "PCICheck_ListView_GLAccounts" Then
            AddHandler Frame.GetController(Of RefreshController)().RefreshAction.Executed, AddressOf PCICheck_ListView_GLAccounts_RefreshAction_Executed

            Frame.GetController(Of RefreshController)().RefreshAction.DoExecute()
        End If

        If View.Id = "PCICheck_ListView_GLRows" Then
            AddHandler Frame.GetController(Of RefreshController)().RefreshAction.Executed, AddressOf PCICheck_ListView_GLRows_RefreshAction_Executed

            Frame.GetController(Of RefreshController)().RefreshAction.DoExecute()
        End If

    End Sub

    ''' <summary>
    ''' Lists registry headers that have no PCIGroup row with the same CustomersFrom, Customers and
    ''' connection info and PartnerType 1.
    ''' </summary>
    Private Sub PCICheck_ListView_RegistryHeader_RefreshAction_Executed(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.ActionBaseEventArgs)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim myPCICheck As PCICheck
        Dim _RegistryHeader As RegistryHeader = Nothing
        Dim ResultSets As SelectedData = Nothing
        Dim Sqlquery As String = ""
        Dim pp As SelectStatementResultRow

        ' The SQL text depends on the database kind. The MSSQL and MySQL branch adds two
        ' conditions, F_GLAccounts is null and IsStorno=0, that the PostgreSQL branch does not
        ' have.
        Select Case GLOBAL_SQLType
            Case eSQLType.PostgreSQL
                Sqlquery = " SELECT t1.Oid"
                Sqlquery += " FROM RegistryHeader t1 LEFT JOIN PCIGroup t2 ON"
                Sqlquery += " t1.CustomersFrom=t2.CustomersFrom AND "
                Sqlquery += " t1.Customers=t2.Customers AND "
                Sqlquery += " t1.F_ConnectInfo=t2.ConnectInfo AND "
                Sqlquery += " t2.PartnerType=1 LEFT JOIN RegistryType t3 ON"
                Sqlquery += " t1.RegistryType=t3.Oid LEFT JOIN Organization t4 ON"
                Sqlquery += " t1.CustomersFrom=t4.oid LEFT JOIN Organization t5 ON"
                Sqlquery += " t1.Customers = t5.Oid"
                ' The LEFT JOIN together with t2.Oid IS NULL keeps only headers with no matching
                ' PCIGroup row. It also keeps only rows that are not deleted (GCRecord IS NULL),
                ' are not editable, have accept state 0 and have a registry main type of 0.
                Sqlquery += " WHERE t2.Oid IS NULL AND t1.GCRecord IS NULL AND t1.IsEditable=0 AND"
                Sqlquery += " t1.RegistryAcceptState=0 AND t3.RegistryMainType=0"
            Case eSQLType.MSSQL, eSQLType.MySQL
                Sqlquery = " SELECT t1.Oid"
                Sqlquery += " FROM RegistryHeader t1 LEFT JOIN PCIGroup t2 ON"
                Sqlquery += " t1.CustomersFrom=t2.CustomersFrom AND "
                Sqlquery += " t1.Customers=t2.Customers AND "
                Sqlquery += " t1.F_ConnectInfo=t2.ConnectInfo AND "
                Sqlquery += " t2.PartnerType=1 LEFT JOIN RegistryType t3 ON"
                Sqlquery += " t1.RegistryType=t3.Oid LEFT JOIN Organization t4 ON"
                Sqlquery += " t1.CustomersFrom=t4.oid LEFT JOIN Organization t5 ON"
                Sqlquery += " t1.Customers = t5.Oid"
                Sqlquery += " WHERE t2.Oid IS NULL AND t1.GCRecord IS NULL AND t1.IsEditable=0 AND"
                Sqlquery += " t1.RegistryAcceptState=0 AND t3.RegistryMainType=0 and t1.F_GLAccounts is null and t1.IsStorno=0"
        End Select

        ' The query returns one column, so pp.Values(0) below is the Oid of a RegistryHeader.
        ResultSets = os.Session.ExecuteQuery(Sqlquery)
        ' An empty result set array means there is no work to do, and no event is raised. A set
        ' with zero rows still raises InitWork with a maximum of 0 and then FinalWork.
        If ResultSets.ResultSet.Length > 0 Then
            RaiseEvent InitWork(1, 1, ResultSets.ResultSet(0).Rows.Count)

            For Each pp In ResultSets.ResultSet(0).Rows
                ' DoWork is raised for every row, even when the lookup below finds nothing, so the
                ' number of steps always equals the count given in InitWork.
                RaiseEvent DoWork()

                ' This is one object-space lookup per returned row. A row whose object cannot be
                ' loaded is skipped without adding anything to the list.
                _RegistryHeader = os.FindObject(Of RegistryHeader)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", pp.Values(0)))
                If _RegistryHeader IsNot Nothing Then
                    ' A new PCICheck is created and gets only a RegistryHeader reference. The
                    ' actions later rely on that single reference to pick their branch.
                    myPCICheck = os.CreateObject(Of PCICheck)()
                    myPCICheck.RegistryHeader = _RegistryHeader

                    ' The object is added to the list view's collection source, so it appears in
                    ' the list alongside the other rows built by this refresh.
                    TryCast(View, DevExpress.ExpressApp.ListView).CollectionSource.Add(myPCICheck)
                End If
            Next

            RaiseEvent FinalWork()
        End If
    End Sub

    ''' <summary>
    ''' Does the same as the registry handler, but for invoice headers. The match is against
    ''' PCIGroup rows with PartnerType 0, and only headers with a non-empty DocumentNumber are
    ''' listed.
    ''' </summary>
    Private Sub PCICheck_ListView_InvoiceHeader_RefreshAction_Executed(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.ActionBaseEventArgs)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim myPCICheck As PCICheck
        Dim _InvoiceHeader As InvoiceHeader = Nothing
        Dim ResultSets As SelectedData = Nothing
        Dim Sqlquery As String = ""
        Dim pp As SelectStatementResultRow

        Select Case GLOBAL_SQLType
            Case eSQLType.PostgreSQL
                Sqlquery = " SELECT t1.Oid"
                Sqlquery += " FROM InvoiceHeader t1 LEFT JOIN PCIGroup t2 ON"
                Sqlquery += " t1.CustomersFrom=t2.CustomersFrom AND "
                Sqlquery += " t1.Customers=t2.Customers AND "
                Sqlquery += " t1.ConnectInfo=t2.ConnectInfo AND "
                Sqlquery += " t2.PartnerType=0 LEFT JOIN Organization t4 ON"
                Sqlquery += " t1.CustomersFrom=t4.oid LEFT JOIN Organization t5 ON"
                Sqlquery += " t1.Customers = t5.Oid"
                ' An invoice qualifies only when no group row matches, the invoice is not deleted
                ' and not editable, and its DocumentNumber is not empty. The MSSQL and MySQL
                ' branch also requires GLAccounts to be null.
                Sqlquery += " WHERE t2.Oid IS NULL AND t1.GCRecord IS NULL AND t1.IsEditable=0 AND"
                Sqlquery += " t1.DocumentNumber<>''"
            Case eSQLType.MSSQL, eSQLType.MySQL
                Sqlquery = " SELECT t1.Oid"
                Sqlquery += " FROM InvoiceHeader t1 LEFT JOIN PCIGroup t2 ON"
                Sqlquery += " t1.CustomersFrom=t2.CustomersFrom AND "
                Sqlquery += " t1.Customers=t2.Customers AND "
                Sqlquery += " t1.ConnectInfo=t2.ConnectInfo AND "
                Sqlquery += " t2.PartnerType=0 LEFT JOIN Organization t4 ON"
                Sqlquery += " t1.CustomersFrom=t4.oid LEFT JOIN Organization t5 ON"
                Sqlquery += " t1.Customers = t5.Oid"
                Sqlquery += " WHERE t2.Oid IS NULL AND t1.GCRecord IS NULL AND t1.IsEditable=0 AND"
                Sqlquery += " t1.DocumentNumber<>'' and t1.GLAccounts is null"
        End Select

        ResultSets = os.Session.ExecuteQuery(Sqlquery)
        If ResultSets.ResultSet.Length > 0 Then
            RaiseEvent InitWork(1, 1, ResultSets.ResultSet(0).Rows.Count)

            For Each pp In ResultSets.ResultSet(0).Rows
                RaiseEvent DoWork()

                _InvoiceHeader = os.FindObject(Of InvoiceHeader)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", pp.Values(0)))
                If _InvoiceHeader IsNot Nothing Then
                    myPCICheck = os.CreateObject(Of PCICheck)()
                    myPCICheck.InvoiceHeader = _InvoiceHeader

                    TryCast(View, DevExpress.ExpressApp.ListView).CollectionSource.Add(myPCICheck)
                End If
            Next

            RaiseEvent FinalWork()
        End If
    End Sub

    ''' <summary>
    ''' Lists GLAccounts records whose header has no PCIGroup row that matches on CustomersFrom,
    ''' Customers, connection info and the record's own PartnerType.
    ''' </summary>
    Private Sub PCICheck_ListView_GLAccounts_RefreshAction_Executed(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.ActionBaseEventArgs)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim myPCICheck As PCICheck
        Dim _GLAccounts As GLAccounts = Nothing
        Dim ResultSets As SelectedData = Nothing
        Dim Sqlquery As String = ""
        Dim pp As SelectStatementResultRow

        Select Case GLOBAL_SQLType
            Case eSQLType.PostgreSQL
                Sqlquery = " SELECT t1.Oid"
                ' GLHeader and GLAccounts are joined on equal Oid, so each GLAccounts row shares
                ' its key with its header. CustomersFrom, GCRecord, IsEditable and DocumentNumber
                ' are taken from the header (t0).
                Sqlquery += " FROM GLHeader t0 join GLAccounts t1 on "
                Sqlquery += " t0.Oid=t1.Oid LEFT JOIN PCIGroup t2 ON"
                Sqlquery += " t0.CustomersFrom=t2.CustomersFrom AND "
                Sqlquery += " t1.Customers=t2.Customers AND "
                Sqlquery += " t1.ConnectInfo=t2.ConnectInfo AND "
                ' The partner type is not a constant here: it is taken from each GLAccounts row,
                ' so a group row matches only if its partner type is the same as the record's.
                Sqlquery += " t2.PartnerType=t1.PartnerType LEFT JOIN Organization t4 ON"
                Sqlquery += " t0.CustomersFrom=t4.oid LEFT JOIN Organization t5 ON"
                Sqlquery += " t1.Customers = t5.Oid"
                Sqlquery += " WHERE t2.Oid IS NULL AND t0.GCRecord IS NULL AND t0.IsEditable=0 AND"
                Sqlquery += " t0.DocumentNumber<>''"
            Case eSQLType.MSSQL, eSQLType.MySQL
                Sqlquery = " SELECT t1.Oid"
                Sqlquery += " FROM GLHeader t0 join GLAccounts t1 on "
                Sqlquery += " t0.Oid=t1.Oid LEFT JOIN PCIGroup t2 ON"
                Sqlquery += " t0.CustomersFrom=t2.CustomersFrom AND "
                Sqlquery += " t1.Customers=t2.Customers AND "
                Sqlquery += " t1.ConnectInfo=t2.ConnectInfo AND "
                Sqlquery += " t2.PartnerType=t1.PartnerType LEFT JOIN Organization t4 ON"
                Sqlquery += " t0.CustomersFrom=t4.oid LEFT JOIN Organization t5 ON"
                Sqlquery += " t1.Customers = t5.Oid"
                Sqlquery += " WHERE t2.Oid IS NULL AND t0.GCRecord IS NULL AND t0.IsEditable=0 AND"
                Sqlquery += " t0.DocumentNumber<>''"
        End Select

        ResultSets = os.Session.ExecuteQuery(Sqlquery)
        If ResultSets.ResultSet.Length > 0 Then
            RaiseEvent InitWork(1, 1, ResultSets.ResultSet(0).Rows.Count)

            For Each pp In ResultSets.ResultSet(0).Rows
                RaiseEvent DoWork()

                _GLAccounts = os.FindObject(Of GLAccounts)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", pp.Values(0)))
                If _GLAccounts IsNot Nothing Then
                    myPCICheck = os.CreateObject(Of PCICheck)()
                    myPCICheck.GLAccounts = _GLAccounts

                    TryCast(View, DevExpress.ExpressApp.ListView).CollectionSource.Add(myPCICheck)
                End If
            Next

            RaiseEvent FinalWork()
        End If
    End Sub

    ''' <summary>
    ''' Lists individual GL rows that have no PCIDetail row (not PCIGroup) matching the header's
    ''' CustomersFrom and the row's Customer, connection info and partner type.
    ''' </summary>
    Private Sub PCICheck_ListView_GLRows_RefreshAction_Executed(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.ActionBaseEventArgs)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim myPCICheck As PCICheck
        Dim _GLRows As GLRows = Nothing
        Dim ResultSets As SelectedData = Nothing
        Dim Sqlquery As String = ""
        Dim pp As SelectStatementResultRow

        Select Case GLOBAL_SQLType
            Case eSQLType.PostgreSQL
                Sqlquery = " SELECT t1.Oid"
                Sqlquery += " FROM GLHeader t0 join GLRows t1 on "
                ' Rows are linked to their header through t1.GLHeader. The header supplies
                ' CustomersFrom and the document-level filters.
                Sqlquery += " t0.Oid=t1.GLHeader LEFT JOIN PCIDetail t2 ON"
                Sqlquery += " t0.CustomersFrom=t2.CustomersFrom AND "
                Sqlquery += " t1.Customer=t2.Customers AND "
                Sqlquery += " t1.ConnectInfo=t2.ConnectInfo AND "
                Sqlquery += " t2.PartnerType=t1.PartnerType "
                ' Besides the anti-join, the row itself must not be deleted, must have a Customer
                ' and must have a partner type of 0 or 1. Its header must have one of the listed
                ' GLDocumentType values.
                Sqlquery += " WHERE t2.Oid IS NULL AND t0.GCRecord IS NULL AND t0.IsEditable=0 AND"
                Sqlquery += " t0.DocumentNumber<>'' and t1.PartnerType in (0,1) and t1.Customer is not null and t1.GCRecord is null"
                Sqlquery += " and t0.GLDocumentType in (0,2,3,4,5)"
            Case eSQLType.MSSQL, eSQLType.MySQL
                Sqlquery = " SELECT t1.Oid"
                Sqlquery += " FROM GLHeader t0 join GLRows t1 on "
                Sqlquery += " t0.Oid=t1.GLHeader LEFT JOIN PCIDetail t2 ON"
                Sqlquery += " t0.CustomersFrom=t2.CustomersFrom AND "
                Sqlquery += " t1.Customer=t2.Customers AND "
                Sqlquery += " t1.ConnectInfo=t2.ConnectInfo AND "
                Sqlquery += " t2.PartnerType=t1.PartnerType "
                Sqlquery += " WHERE t2.Oid IS NULL AND t0.GCRecord IS NULL AND t0.IsEditable=0 AND"
                Sqlquery += " t0.DocumentNumber<>'' and t1.PartnerType in (0,1) and t1.Customer is not null and t1.GCRecord is null"
                Sqlquery += " and t0.GLDocumentType in (0,2,3,4,5)"
        End Select

        ResultSets = os.Session.ExecuteQuery(Sqlquery)
        If ResultSets.ResultSet.Length > 0 Then
            RaiseEvent InitWork(1, 1, ResultSets.ResultSet(0).Rows.Count)

            ' The loop follows the same pattern as the other handlers: one DoWork per row, and a
            ' PCICheck is added only when the GLRows object is found.
            For Each pp In ResultSets.ResultSet(0).Rows
                RaiseEvent DoWork()

                _GLRows = os.FindObject(Of GLRows)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", pp.Values(0)))
                If _GLRows IsNot Nothing Then
                    myPCICheck = os.CreateObject(Of PCICheck)()
                    myPCICheck.GLRows = _GLRows

                    TryCast(View, DevExpress.ExpressApp.ListView).CollectionSource.Add(myPCICheck)
                End If
            Next

            RaiseEvent FinalWork()
        End If
    End Sub

    ''' <summary>
    ''' Runs ReconfigurePCI once for each selected PCICheck, using keys taken from whichever source
    ''' record the check holds.
    ''' </summary>
    Private Sub aPCICheck_PCICheck_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPCICheck_PCICheck.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The work goes through a separate UnitOfWork on the same data layer instead of the view's
        ' object space, and the unit is disposed when the Using block ends.
        Using uow As New UnitOfWork(os.Session.DataLayer)
        Dim _PCICheck As PCICheck

        ' The progress maximum is the number of selected objects. A check that holds none of the
        ' four references still counts as a step.
        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)

        For Each _PCICheck In View.SelectedObjects
            RaiseEvent DoWork()

            ' The order of the branches decides precedence: GLAccounts first, then InvoiceHeader,
            ' RegistryHeader and GLRows. Checks built by the refresh handlers carry exactly one of
            ' these, so exactly one branch runs for them.
            If _PCICheck.GLAccounts IsNot Nothing Then
                ReconfigurePCI(uow, _PCICheck.GLAccounts.CustomersFrom, _PCICheck.GLAccounts.Customers, _PCICheck.GLAccounts.PartnerType, _PCICheck.GLAccounts.ConnectInfo)
            ElseIf _PCICheck.InvoiceHeader IsNot Nothing Then
                ' For invoice and registry headers the partner type is fixed by the branch, while
                ' the GLAccounts and GLRows branches pass the record's own PartnerType.
                ReconfigurePCI(uow, _PCICheck.InvoiceHeader.CustomersFrom, _PCICheck.InvoiceHeader.Customers, ePartnerType.eReceivables, _PCICheck.InvoiceHeader.ConnectInfo)
            ElseIf _PCICheck.RegistryHeader IsNot Nothing Then
                ReconfigurePCI(uow, _PCICheck.RegistryHeader.CustomersFrom, _PCICheck.RegistryHeader.Customers, ePartnerType.ePayabels, _PCICheck.RegistryHeader.F_ConnectInfo)
            ElseIf _PCICheck.GLRows IsNot Nothing Then
                ' For GL rows, CustomersFrom comes from the parent header, but the customer,
                ' partner type and connection info come from the row itself.
                ReconfigurePCI(uow, _PCICheck.GLRows.GLHeader.CustomersFrom, _PCICheck.GLRows.Customer, _PCICheck.GLRows.PartnerType, _PCICheck.GLRows.ConnectInfo)
            End If
        Next

        RaiseEvent FinalWork()
        End Using
    End Sub

    ''' <summary>
    ''' Opens the detail for the first selected PCICheck only, using the same precedence and key
    ''' mapping as the reconfigure action.
    ''' </summary>
    Private Sub aViewPCI_PCICheck_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewPCI_PCICheck.Execute
        ' A new object space is created from the application and handed to ViewPDCIDetail, so the
        ' detail it shows does not use the list view's object space.
        Dim os As XPObjectSpace = DirectCast(Application.CreateObjectSpace, XPObjectSpace)
        Dim os1 As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' Only index 0 is read, so the action works on the focused or first selected row even when
        ' several rows are selected.
        Dim _PCICheck As PCICheck = TryCast(View.SelectedObjects(0), PCICheck)

        ' The same four-way branch as in aPCICheck_PCICheck_Execute maps each source record to the
        ' CustomersFrom, Customers, partner type and connection info arguments. The action's event
        ' args e are passed along as well.
        If _PCICheck.GLAccounts IsNot Nothing Then
            ViewPDCI.ViewPDCIDetail(os, Application, e, _PCICheck.GLAccounts.CustomersFrom, _PCICheck.GLAccounts.Customers, _PCICheck.GLAccounts.PartnerType, _PCICheck.GLAccounts.ConnectInfo)
        ElseIf _PCICheck.InvoiceHeader IsNot Nothing Then
            ViewPDCI.ViewPDCIDetail(os, Application, e, _PCICheck.InvoiceHeader.CustomersFrom, _PCICheck.InvoiceHeader.Customers, ePartnerType.eReceivables, _PCICheck.InvoiceHeader.ConnectInfo)
        ElseIf _PCICheck.RegistryHeader IsNot Nothing Then
            ViewPDCI.ViewPDCIDetail(os, Application, e, _PCICheck.RegistryHeader.CustomersFrom, _PCICheck.RegistryHeader.Customers, ePartnerType.ePayabels, _PCICheck.RegistryHeader.F_ConnectInfo)
        ElseIf _PCICheck.GLRows IsNot Nothing Then
            ViewPDCI.ViewPDCIDetail(os, Application, e, _PCICheck.GLRows.GLHeader.CustomersFrom, _PCICheck.GLRows.Customer, _PCICheck.GLRows.PartnerType, _PCICheck.GLRows.ConnectInfo)
        End If
    End Sub
End Class

' Shows or hides standard and custom actions on general-ledger report views, depending on the view
' id and on who created the report, and rebuilds a report's rows when asked. A rebuild works in
' steps: it deletes the report's old rows with direct SQL, reads ledger rows through a criteria
' string built from the report settings, and writes one or two report rows per ledger row. For
' controlling reports it then adds registry and invoice lines and splits every report row across
' cost holders through CreateCostHolderInfoRows. All report data of a run goes through one
' UnitOfWork, while a second UnitOfWork on the same data layer records timing statistics. Progress
' goes out through InitWork, then DoWork per item, then FinalWork for each phase; the other
' actions re-code selected rows in bulk and add companies or account prefixes to a report's
' selection lists.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo.DB

Imports DevExpress.ExpressApp.Utils


Imports DevExpress.ExpressApp.Validation

Partial Public Class GLRowsVC
    Inherits ViewController

    ''' <summary>
    ''' Container constructor: MyClass.New runs this class's parameterless constructor without
    ''' virtual dispatch, so the actions are registered before the controller is added to the
    ''' container, which then disposes it along with its other components.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        ' Required for Visual Studio Windows.Forms Designer support.
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Parameterless constructor used when the framework creates the controller. Order matters:
    ''' RegisterActions registers the actions held in components with this controller, so
    ''' InitializeComponent must run before it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
        ' Target required Views (via the TargetXXX properties) and create their Actions.
    End Sub
    ''' <summary>
    ''' Decides, per view id, which actions are available. View ids are compared with the VB Like
    ''' operator, where a trailing * matches any suffix, so each test covers every variant of that
    ''' id. All SetItemValue calls here use one shared key, so a later call overwrites an earlier
    ''' one for the same action and the last call reached wins.
    ''' </summary>
    Protected Overrides Sub OnActivated()

        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UserActual As User

        If os IsNot Nothing Then

            ' GetKeyValue reads the key of the security user and GetObjectByKey loads the matching
            ' User into this object space, so comparisons and criteria below use an object of the
            ' same session. If the object space is not an XPObjectSpace, _UserActual stays
            ' Nothing.
            _UserActual = os.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(os.GetKeyValue(SecuritySystem.CurrentUser))

        End If

        ' Generation starts switched off for every view this controller runs in. The branches
        ' below switch it back on for report and report-row views, and the detail-view branch may
        ' switch it off again for a report of another user. GetController(Of GLRowsVC) reaches
        ' this controller through the frame.
        Me.Frame.GetController(Of GLRowsVC).aGenerateGLReport.Active.SetItemValue("", False)

        MyBase.OnActivated()


        ' Report-row list nested under a report: the new, link/unlink, open-current-object and
        ' delete controllers are switched off and export and generation are switched on, so the
        ' list offers export and generation but no command to add, link, open or delete rows.
        If View.Id Like "GLReport_GLReportRows_ListView*" Then

            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)

            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)

            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)

            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)

            Me.Frame.GetController(Of ExportController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of GLRowsVC).aGenerateGLReport.Active.SetItemValue("", True)

            ' Hiba kezelések. Ezek Módosításakor fontos
            '  lefuttatni mindkét esettel a modifikációt
            If TypeOf View Is ListView Then
                ' Each TypeOf test guards the TryCast chain on the next line, so a cast is only
                ' used once its type is known. The view-variant switcher is hidden only when the
                ' list is the detail collection of a GLReport whose InPublic flag is set; any
                ' other collection source or master leaves it as it was.
                If TypeOf (TryCast(Me.View, ListView).CollectionSource) Is PropertyCollectionSource Then
                    If TypeOf (TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject) Is GLReport Then
                        If TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, GLReport).InPublic Then
                            Me.Frame.GetController(Of ViewVariantsModule.ChangeVariantController).Active.SetItemValue("", False)
                        End If
                    End If
                End If
            End If
            ' Vége a hiba kezelésnek
        End If


        ' Cost-holder row list under a report: only generation is switched on here; the new and
        ' delete controllers are not touched, and the same InPublic check below hides the variant
        ' switcher.
        If View.Id Like "GLReport_GLReportRowsCostHolder_ListView*" Then

            Me.Frame.GetController(Of GLRowsVC).aGenerateGLReport.Active.SetItemValue("", True)

            ' Hiba kezelések. Ezek Módosításakor fontos
            '  lefuttatni mindkét esettel a modifikációt
            If TypeOf View Is ListView Then
                If TypeOf (TryCast(Me.View, ListView).CollectionSource) Is PropertyCollectionSource Then
                    If TypeOf (TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject) Is GLReport Then
                        If TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, GLReport).InPublic Then
                            Me.Frame.GetController(Of ViewVariantsModule.ChangeVariantController).Active.SetItemValue("", False)
                        End If
                    End If
                End If
            End If
            ' Vége a hiba kezelésnek
        End If

        If View.Id Like "GLReport_DetailView*" Then

            ' In a report detail view the first selected object is the report being edited; the
            ' code expects it to be a GLReport.
            Dim _GLReport As GLReport = TryCast(Me.View.SelectedObjects(0), GLReport)

            Me.Frame.GetController(Of GLRowsVC).aGenerateGLReport.Active.SetItemValue("", True)

            ' A report without UserCreated keeps every action. Only a report created by someone
            ' else loses save-and-close, save-and-new, delete, clone and generate; plain Save is
            ' not switched off here. OnDeactivated switches these back on.
            If _GLReport.UserCreated IsNot Nothing Then

                ' Equals compares with the user loaded at the top of this method. If that lookup
                ' did not run, _UserActual is Nothing, Equals returns False, and any set creator
                ' counts as a different user.
                If Not _GLReport.UserCreated.Equals(_UserActual) Then

                    Me.Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", False)

                    Me.Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", False)

                    Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)

                    Me.Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)

                    Me.Frame.GetController(Of GLRowsVC).aGenerateGLReport.Active.SetItemValue("", False)

                End If

            End If

        End If


        ' Matches every id that starts with GLReport_ListView, including the _Public and _Private
        ' ids handled below, so the delete rule applies to both.
        If View.Id Like "GLReport_ListView*" Then

            ' Delete targets only reports created by the current user, compared by Oid. When the
            ' current user name is SysAdmin, the constant comparison 'SysAdmin'='SysAdmin' is true
            ' for every object, so every report qualifies. Quotes in the name are doubled so the
            ' literal stays closed: a name ab'c is written as 'ab''c'.
            Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteria = "UserCreated.Oid='" & _UserActual.Oid.ToString & "' or 'SysAdmin'='" & Replace(SecuritySystem.CurrentUserName, "'", "''") & "'"
            ' TrueForAll: the delete action is enabled only when the criterion holds for every
            ' selected report; one report of another user in the selection disables it.
            Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteriaMode = DevExpress.ExpressApp.Actions.TargetObjectsCriteriaMode.TrueForAll

        End If

        ' Public report list: cloning and new-report creation are switched on explicitly for this
        ' view.
        If View.Id = "GLReport_ListView_Public" Then

            Me.Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)

        End If

        If View.Id = "GLReport_ListView_Private" Then

            ' SysAdmin sees every report, since the empty branch leaves the list criteria
            ' untouched; any other user gets the 'ByUser' filter.
            If SecuritySystem.CurrentUserName = "SysAdmin" Then

            Else

                ' Criteria is a keyed dictionary on the collection source; the fixed key 'ByUser'
                ' replaces an earlier entry of that name instead of adding a second filter, and
                ' the list shows only reports whose UserCreated is the current user.
                TryCast(View, ListView).CollectionSource.Criteria("ByUser") = CriteriaOperator.Parse("UserCreated=? ", _UserActual)

            End If

        End If

    End Sub
    ''' <summary>
    ''' Reverses the detail-view restrictions from OnActivated. Each call uses the same key as the
    ''' call that switched the action off, which is what lifts the restriction; base deactivation
    ''' runs first.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        If View.Id Like "GLReport_DetailView*" Then

            Me.Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", True)

            Me.Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", True)

            Me.Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", True)

            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)

            Me.Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)

            ' Generation is switched back on as well, since the detail view may have switched it
            ' off for a report created by another user.
            Me.Frame.GetController(Of GLRowsVC).aGenerateGLReport.Active.SetItemValue("", True)

        End If

    End Sub
    ''' <summary>
    ''' Progress notifications for whatever handles these events: InitWork gives minimum, step and
    ''' maximum, DoWork comes once per item, FinalWork closes a phase. Generation raises a fresh
    ''' InitWork for each phase and FinalWork can arrive several times in one run, so a handler must
    ''' accept repeated calls.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Int64, ByVal _Step As Int64, ByVal _Maximum As Int64)
    Public Event DoWork()
    Public Event FinalWork()

    ''' <summary>
    ''' Rebuilds the rows of one report, in this order: find the report from the view, record a
    ''' start time, delete its old rows, query ledger rows with criteria built from the report,
    ''' write report rows, for controlling reports add registry and invoice lines and then
    ''' cost-holder splits, record the stop time and refresh the view. Each phase commits on its
    ''' own, so an exception part-way leaves the phases already committed in the database.
    ''' </summary>
    Private Sub aGenerateGLReport_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGenerateGLReport.Execute

        ' Auditing is off for the bulk generation and is set back to True when it ends.
        GeneralFunction.GLOBAL_HAS_Audit = False
        ' The Try starts before the report lookup, so the early Exit Sub below also passes through
        ' Finally and the audit flag is set back to True.
        Try

        ' Filled by one of the view-type branches below; for a view that is neither a list nor a
        ' detail view it stays Nothing and the run stops.
        Dim _GLReport As GLReport = Nothing
        ' A fresh object space gives access to the data layer; both units of work are opened on
        ' it, so generation works apart from the view's own object space, which only sees the
        ' result after the refresh at the end.
        Dim _ObjSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _Uow As UnitOfWork = New UnitOfWork(_ObjSpace.Session.DataLayer)
        ' _UowReaded holds only the QueryStatistics record and is committed once, at the end,
        ' independent of the many commits on _Uow; if the run throws before that point, the
        ' statistics record is not stored.
        Dim _UowReaded As UnitOfWork = New UnitOfWork(_ObjSpace.Session.DataLayer)

        If TypeOf View Is ListView Then
            Dim lv As ListView = TryCast(View, ListView)

            ' Report-row list shown as a detail collection: the report is the master object of the
            ' PropertyCollectionSource.
            If TypeOf lv.CollectionSource Is PropertyCollectionSource Then
                'Az objektum master-detail kapcsolatban van létrehozva

                Dim ReportMaster As GLReport = TryCast(TryCast(lv.CollectionSource, PropertyCollectionSource).MasterObject, GLReport)

                ' The report is reloaded by Oid into _Uow, because every new row is created in
                ' _Uow and must reference an object of the same session.
                _GLReport = _Uow.GetObjectByKey(Of GLReport)(ReportMaster.Oid)

            Else


                ' Standalone list: the report is taken from the first row, so the list needs at
                ' least one row here. The first row is tried as GLReportRows first, then as
                ' GLReportRowsCostHolder; any other type leaves _GLReport Nothing and the run
                ' stops below.
                Dim _GLReportRows As GLReportRows = TryCast(lv.CollectionSource.List(0), GLReportRows)

                If _GLReportRows IsNot Nothing Then

                    ' Each report row points at its report; that report is reloaded by Oid into
                    ' _Uow as in the master case.
                    _GLReport = _Uow.GetObjectByKey(Of GLReport)(_GLReportRows.GLReport.Oid)

                Else


                    ' Checked only when the first row is not a GLReportRows, so cost-holder lists
                    ' are served by this second attempt.
                    Dim _GLReportRowsCostHolder As GLReportRowsCostHolder = TryCast(lv.CollectionSource.List(0), GLReportRowsCostHolder)

                    If _GLReportRowsCostHolder IsNot Nothing Then

                        _GLReport = _Uow.GetObjectByKey(Of GLReport)(_GLReportRowsCostHolder.GLReport.Oid)

                    End If


                End If

            End If

        ElseIf TypeOf Me.View Is DetailView Then
            ' Detail view: the selected object is the report itself; CType throws if it is
            ' anything else.
            _GLReport = _Uow.GetObjectByKey(Of GLReport)(CType(Me.View.SelectedObjects(0), GLReport).Oid)
        End If


        ' No report found: leave before anything is deleted; Finally still restores the audit
        ' flag.
        If _GLReport Is Nothing Then
            Exit Sub
        End If

        ' Holds the first character of an account number while the row type is chosen.
        Dim s As String

        Dim _Counter As Int64 = 0

        Dim _Query As QueryStatistics = Nothing

        ' The globally chosen database dialect decides below how table and column names are
        ' written in the delete statements.
        Dim _eSQLType As eSQLType = GeneralFunction.GLOBAL_SQLType

        _Query = New QueryStatistics(_UowReaded)
        ' Start time comes from the database server clock through GetSQLTime, so start and stop
        ' below are taken on the same clock.
        _Query.TimeStart = GeneralFunction.GetSQLTime(_UowReaded)
        ' ObjectKey and ObjectName tie the statistics record to this report; RecordNumber starts
        ' at 0 and grows with the size of each source collection read.
        _Query.ObjectKey = _GLReport.Oid
        _Query.ObjectName = "GLReport"
        _Query.RecordNumber = 0


        ' Old rows go first, cost-holder rows before report rows, since each cost-holder row
        ' references a report row and would otherwise be left pointing at a deleted one. The
        ' statements run as direct SQL keyed by the report Oid, outside the object layer.
        Select Case _eSQLType
            ' PostgreSQL folds unquoted names to lower case, so the mixed-case table and column
            ' names are double-quoted here.
            Case eSQLType.PostgreSQL

                _Uow.ExecuteNonQuery("delete from ""GLReportRowsCostHolder"" where ""GLReport""='" & _GLReport.Oid.ToString & "'")
                _Uow.ExecuteNonQuery("delete from ""GLReportRows"" where ""GLReport""='" & _GLReport.Oid.ToString & "'")

            ' Every other dialect takes the names unquoted.
            Case Else

                _Uow.ExecuteNonQuery("delete from GLReportRowsCostHolder where GLReport='" & _GLReport.Oid.ToString & "'")
                _Uow.ExecuteNonQuery("delete from GLReportRows where GLReport='" & _GLReport.Oid.ToString & "'")

        End Select


        '******************************************************************************************
        'Itt elkülönítem a riport lekérdezési feltételeit, a bizonylatok egyeznek vagy nagyon hasonlóak

        Dim _criteria As String = ""
        ' Four criteria variants follow: ledger or controlling report, each with IsCustomersFrom
        ' on or off. With it on, the companies come from the report's GLReportCustomersFrom list
        ' and are written into the string as Oid literals; with it off, the single company
        ' _GLReport.CustomersFrom is passed as the third ? parameter. Every variant takes only
        ' rows of closed headers, GLHeader.IsEditable=False.
        Dim _GLRows As XPCollection(Of GLRows)

        ' Ledger variant. The date mode eHeader filters on the header's execution date and any
        ' other mode on the row's own DateExecution; the same choice decides later which date is
        ' stored on each generated row.
        If _GLReport.ReportType = eGLReportType.GeneralLedger Then

            'This is part of the generation with search option detail level
            If _GLReport.IsCustomersFrom Then
                'Itt csak a két peremfeltételt kell megadok és a szöveges formából kód kell generáljak


                '*************************************************************************************
                'Dátumok esete. ***Itt paraméter kell.

                'On 29.01.2021 a Fejléc dátumra állítom a riport, miatt, hogy a bevallásba az expressz számlán fogadott összegek szerepelhessenek 
                If _GLReport.GLReportDateExecutionMode = eDateExecutionMode.eHeader Then
                    ' Ha ez van a paraméterben
                    _criteria = " GLHeader.DateExecution>=? and GLHeader.DateExecution<? and GLHeader.IsEditable=False"

                Else
                    ' Ha ez van a paraméterben vagy bármi más
                    _criteria = " DateExecution>=? and DateExecution<? and GLHeader.IsEditable=False"

                End If

                '*************************************************************************************
                ' Megrendelő esetek. Egy lehet több is, OR feltételekkel kezelve
                If _GLReport.GLReportCustomersFrom.Count > 0 Then

                    ' Builds an OR chain of company Oids. _Counter1 only marks whether the first
                    ' term has been written, so it never goes past 1. With two entries A and B the
                    ' chain reads GLHeader.CustomersFrom.Oid='A' OR
                    ' GLHeader.CustomersFrom.Oid='B'.
                    Dim _CustomersFrom As String = ""
                    Dim _Counter1 As Int64 = 0

                    For Each Item As GLReportCustomersFrom In _GLReport.GLReportCustomersFrom

                        If _Counter1 = 0 Then
                            _CustomersFrom = " GLHeader.CustomersFrom.Oid='" & Item.CustomersFrom.Oid.ToString & "'"
                            _Counter1 += 1
                        Else
                            _CustomersFrom = _CustomersFrom & " OR GLHeader.CustomersFrom.Oid='" & Item.CustomersFrom.Oid.ToString & "'"
                        End If

                    Next

                    If _CustomersFrom <> "" Then

                        ' The chain is wrapped in parentheses because AND binds tighter than OR;
                        ' without them, rows of every company after the first would bypass the
                        ' date and IsEditable conditions.
                        _criteria = _criteria & " and (" & _CustomersFrom & ") "

                    End If

                End If

                '*************************************************************************************
                'Számlaszám szintű összesítési esetek
                If _GLReport.GLReportChartOfAccounts.Count > 0 Then

                    ' Account prefixes: each entry matches rows whose debit or credit account
                    ' number starts with it, through like 'prefix%'. An entry 38 matches accounts
                    ' 381 and 3842 on either side. Single quotes inside the stored number are
                    ' doubled so the literal stays closed.
                    Dim _ChartOfAccounts As String = ""
                    Dim _Counter0 As Int64 = 0

                    For Each Item As GLReportChartOfAccounts In _GLReport.GLReportChartOfAccounts

                        If _Counter0 = 0 Then
                            _ChartOfAccounts = " DebitChartOfAccounts.AccountNumber like '" & Replace(Item.AccountNumber, "'", "''") & "%' or CreditChartOfAccounts.AccountNumber like '" & Replace(Item.AccountNumber, "'", "''") & "%'"
                            _Counter0 += 1
                        Else
                            _ChartOfAccounts = _ChartOfAccounts & " OR DebitChartOfAccounts.AccountNumber like '" & Replace(Item.AccountNumber, "'", "''") & "%' or CreditChartOfAccounts.AccountNumber like '" & Replace(Item.AccountNumber, "'", "''") & "%'"
                        End If

                    Next

                    If _ChartOfAccounts <> "" Then

                        ' Parenthesised for the same reason as the company chain, since each entry
                        ' adds two OR terms.
                        _criteria = _criteria & " and (" & _ChartOfAccounts & ") "

                    End If

                End If

                If _GLReport IsNot Nothing Then
                    ' The report's own free criterion is parsed and turned back into text, which
                    ' checks its syntax here, and it is ANDed with the built string inside
                    ' parentheses. A parse error throws out of the run before any new row exists,
                    ' while the old rows are already deleted by then.
                    If _GLReport.Criteria <> "" Then
                        If _criteria <> "" Then
                            _criteria = "(" & _criteria & ") and " & CriteriaOperator.Parse(_GLReport.Criteria).ToString
                        Else
                            _criteria = CriteriaOperator.Parse(_GLReport.Criteria).ToString
                        End If
                    End If
                End If


                ' Parameters fill the ? marks in order: first FromDate, then ToDate.Date plus 1440
                ' minutes, the start of the next day, so the whole last day counts. Any clause
                ' added later with a ? must keep this order.
                _GLRows = New XPCollection(Of GLRows)(_Uow, CriteriaOperator.Parse(_criteria, _GLReport.FromDate, DateAdd(DateInterval.Minute, 1440, _GLReport.ToDate.Date)))

            Else
                'Itt csak a két peremfeltételt kell megadok és a szöveges formából kód kell generáljak


                '*************************************************************************************
                'Dátumok esete. MŰKÖDIK

                'On 29.01.2021 a Fejléc dátumra állítom a riport, miatt, hogy a bevallásba az expressz számlán fogadott összegek szerepelhessenek 
                If _GLReport.GLReportDateExecutionMode = eDateExecutionMode.eHeader Then
                    ' Ha ez van a paraméterben
                    _criteria = " GLHeader.DateExecution>=? and GLHeader.DateExecution<? and GLHeader.IsEditable=False and GLHeader.CustomersFrom=?"

                Else
                    ' Ha ez van a paraméterben vagy bármi más
                    _criteria = " DateExecution>=? and DateExecution<? and GLHeader.IsEditable=False and GLHeader.CustomersFrom=?"

                End If


                '*************************************************************************************
                ' Működik
                If _GLReport.GLReportChartOfAccounts.Count > 0 Then

                    ' Same prefix chain as in the multi-company branch. The chain adds no ? marks,
                    ' so the three values passed below still line up with the two dates and the
                    ' company in the fixed part of the string.
                    Dim _ChartOfAccounts As String = ""
                    Dim _Counter0 As Int64 = 0

                    For Each Item As GLReportChartOfAccounts In _GLReport.GLReportChartOfAccounts

                        If _Counter0 = 0 Then
                            _ChartOfAccounts = " DebitChartOfAccounts.AccountNumber like '" & Replace(Item.AccountNumber, "'", "''") & "%' or CreditChartOfAccounts.AccountNumber like '" & Replace(Item.AccountNumber, "'", "''") & "%'"
                            _Counter0 += 1
                        Else
                            _ChartOfAccounts = _ChartOfAccounts & " OR DebitChartOfAccounts.AccountNumber like '" & Replace(Item.AccountNumber, "'", "''") & "%' or CreditChartOfAccounts.AccountNumber like '" & Replace(Item.AccountNumber, "'", "''") & "%'"
                        End If

                    Next

                    If _ChartOfAccounts <> "" Then

                        _criteria = _criteria & " and (" & _ChartOfAccounts & ") "

                    End If

                End If

                '*************************************************************************************

                If _GLReport IsNot Nothing Then
                    If _GLReport.Criteria <> "" Then
                        If _criteria <> "" Then
                            _criteria = "(" & _criteria & ") and " & CriteriaOperator.Parse(_GLReport.Criteria).ToString
                        Else
                            _criteria = CriteriaOperator.Parse(_GLReport.Criteria).ToString
                        End If
                    End If
                End If

                ' The company ? is the last mark in the string, so the report's single company is
                ' passed last, after the two dates.
                _GLRows = New XPCollection(Of GLRows)(_Uow, CriteriaOperator.Parse(_criteria, _GLReport.FromDate, DateAdd(DateInterval.Minute, 1440, _GLReport.ToDate.Date), _GLReport.CustomersFrom))

            End If
            '******************************************************************************************

        Else '_GLReport.ReportType = eGLReportType.Controlling Then

            'This is part of the generation with search option detail level
            If _GLReport.IsCustomersFrom Then
                'Itt csak a két peremfeltételt kell megadok és a szöveges formából kód kell generáljak


                '*************************************************************************************
                'Dátumok esete. MŰKÖDIK

                'On 29.01.2021 a Fejléc dátumra állítom a riport, miatt, hogy a bevallásba az expressz számlán fogadott összegek szerepelhessenek 
                If _GLReport.GLReportDateExecutionMode = eDateExecutionMode.eHeader Then
                    ' Ha ez van a paraméterben
                    _criteria = " GLRowsTypeVAT <> 1 and GLHeader.DateExecution>=? and GLHeader.DateExecution<? and GLHeader.IsEditable=False"
                    ' Controlling variants leave out rows whose GLRowsTypeVAT is 1 and rows
                    ' without a Controlling link, and the extra condition is ANDed with everything
                    ' else, so each ledger row reaching the loop below carries a Controlling link.
                    _criteria = _criteria & " and isnull(Controlling)=False "

                Else
                    ' Ha ez van a paraméterben vagy bármi más
                    _criteria = " GLRowsTypeVAT <> 1 and DateExecution>=? and DateExecution<? and GLHeader.IsEditable=False"
                    _criteria = _criteria & " and isnull(Controlling)=False "

                End If

                '*************************************************************************************
                ' Megrendelő esetek. Egy lehet több is, OR feltételekkel kezelve
                If _GLReport.GLReportCustomersFrom.Count > 0 Then

                    ' Same OR chain of company Oids as in the ledger variant, parenthesised for
                    ' the same reason.
                    Dim _CustomersFrom As String = ""
                    Dim _Counter1 As Int64 = 0

                    For Each Item As GLReportCustomersFrom In _GLReport.GLReportCustomersFrom

                        If _Counter1 = 0 Then
                            _CustomersFrom = " GLHeader.CustomersFrom.Oid='" & Item.CustomersFrom.Oid.ToString & "'"
                            _Counter1 += 1
                        Else
                            _CustomersFrom = _CustomersFrom & " OR GLHeader.CustomersFrom.Oid='" & Item.CustomersFrom.Oid.ToString & "'"
                        End If

                    Next

                    If _CustomersFrom <> "" Then

                        _criteria = _criteria & " and (" & _CustomersFrom & ") "

                    End If

                End If

                '*************************************************************************************

                If _GLReport IsNot Nothing Then
                    If _GLReport.Criteria <> "" Then
                        If _criteria <> "" Then
                            _criteria = "(" & _criteria & ") and " & CriteriaOperator.Parse(_GLReport.Criteria).ToString
                        Else
                            _criteria = CriteriaOperator.Parse(_GLReport.Criteria).ToString
                        End If
                    End If
                End If

                ' Only the two dates are passed; the companies are already inside the string as
                ' literals. Controlling reports apply no account-prefix chain, so the
                ' GLReportChartOfAccounts list plays no part in either controlling variant.
                _GLRows = New XPCollection(Of GLRows)(_Uow, CriteriaOperator.Parse(_criteria, _GLReport.FromDate, DateAdd(DateInterval.Minute, 1440, _GLReport.ToDate.Date)))

            Else
                'Itt csak a két peremfeltételt kell megadok és a szöveges formából kód kell generáljak


                '*************************************************************************************
                'Dátumok esete. MŰKÖDIK

                'On 29.01.2021 a Fejléc dátumra állítom a riport, miatt, hogy a bevallásba az expressz számlán fogadott összegek szerepelhessenek 
                If _GLReport.GLReportDateExecutionMode = eDateExecutionMode.eHeader Then
                    ' Ha ez van a paraméterben
                    _criteria = " GLRowsTypeVAT <> 1 and GLHeader.DateExecution>=? and GLHeader.DateExecution<? and GLHeader.IsEditable=False and GLHeader.CustomersFrom=?"
                    _criteria = _criteria & " and isnull(Controlling)=False "

                Else
                    ' Ha ez van a paraméterben vagy bármi más
                    _criteria = " GLRowsTypeVAT <> 1 and DateExecution>=? and DateExecution<? and GLHeader.IsEditable=False and GLHeader.CustomersFrom=?"
                    _criteria = _criteria & " and isnull(Controlling)=False "

                End If


                '*************************************************************************************
                ' Mükődik
                'Tartalék ha kellene
                If _GLReport IsNot Nothing Then
                    If _GLReport.Criteria <> "" Then
                        If _criteria <> "" Then
                            _criteria = "(" & _criteria & ") and " & CriteriaOperator.Parse(_GLReport.Criteria).ToString
                        Else
                            _criteria = CriteriaOperator.Parse(_GLReport.Criteria).ToString
                        End If
                    End If
                End If

                ' Third value is the single company, matching the ? after the two date marks.
                _GLRows = New XPCollection(Of GLRows)(_Uow, CriteriaOperator.Parse(_criteria, _GLReport.FromDate, DateAdd(DateInterval.Minute, 1440, _GLReport.ToDate.Date), _GLReport.CustomersFrom))

            End If
            '******************************************************************************************


        End If


        '******************************************************************************************
        'Ez  leválasztása
        ' Notification tábla feltöltése
        Dim _NotificationTotalRecords As Int64 = 0
        ' _NotificationCurrentRecords is never reset between phases: it keeps counting through the
        ' ledger, registry and invoice loops, and the every-5000 commits further down test this
        ' running total.
        Dim _NotificationCurrentRecords As Int64 = 0


        'Ez a futás közbeni aktuális rekord ciklus, ami az összes GLRows rekord lesz
        'Lefutás közbel itt root.od a teljes riport mozgásait újra kell generálni
        'Ezt a ciklust kell felosztanom kisebb dimenziókra és akkor a teljes dolgot lekószíteni. Például a számlára rögzített tételeket kell levágjam a GLRows-ból. 

        '******************************************************************************************
        'Ez megmarad

        Dim _CurrentGLRow As Date

        '*************************************************************************************
        'Ezt azért kellett bevezetni, mert a panelt előbb elakarta átadni a letöltési objektumnak
        RaiseEvent InitWork(1, 1, _GLRows.Count)
        ' Reading Count makes the collection load, so this is where the ledger query runs.
        ' RecordNumber adds the number of ledger rows read, not the number of report rows written,
        ' which for a ledger report is twice as many.
        _Query.RecordNumber += _GLRows.Count

        ' One pass per ledger row. A ledger report writes two report rows per ledger row, a
        ' debit-side one and a credit-side one; a controlling report writes only the first. Each
        ' pass ends with its own commit.
        For Each Item As GLRows In _GLRows

            ' Counts this phase's rows into the running counter that the registry and invoice
            ' phases keep using.
            _NotificationCurrentRecords += 1

            ' One DoWork per ledger row, matching the maximum passed to InitWork.
            RaiseEvent DoWork()

            ' Debit-side row: account, amounts and analysis links are copied from the ledger row.
            Dim _GLReportRows As GLReportRows = New GLReportRows(_Uow)

            ' GLRows keeps the link to the source ledger row; CreateCostHolderInfoRows reads its
            ' PartnerType when the report row has no registry or invoice link.
            _GLReportRows.GLRows = Item
            _GLReportRows.CurrencyName = Item.GLHeader.CurrencyName


            '******************************************************************************************
            s = Strings.Mid(Item.DebitChartOfAccounts.AccountNumber, 1, 1)

            ' The first character of the debit account number sets the row type: 5, 8 or 9 give
            ' eIncoming, anything else eBallance. Account 512 becomes eIncoming, account 311
            ' becomes eBallance.
            Select Case s

                Case "5", "8", "9" ' Bevételek és eredmény
                    _GLReportRows.GLReportRowsType = eGLReportRowsType.eIncoming
                Case Else
                    _GLReportRows.GLReportRowsType = eGLReportRowsType.eBallance
            End Select

            ' eGLFinal marks rows built from ledger rows; registry and invoice lines get eRegistry
            ' and eInvoice further down.
            _GLReportRows.GLReportRowsState = eGLReportRowsState.eGLFinal
            _GLReportRows.GLReport = _GLReport
            _GLReportRows.ChartOfAccounts = Item.DebitChartOfAccounts
            _GLReportRows.DebitAmount = Item.AmountHUF
            _GLReportRows.DebitAmountDEV = Item.AmountDEV
            ' The debit-side row carries no credit amount; the credit-side row below mirrors this
            ' with a zero debit.
            _GLReportRows.CreditAmount = 0
            ' Company comes from the ledger header; customer, ConnectInfo and the controlling,
            ' cost-holder, cost-place, job-number and unique-object links come from the ledger
            ' row.
            _GLReportRows.CustomersFrom = Item.GLHeader.CustomersFrom
            _GLReportRows.Customers = Item.Customer
            _GLReportRows.ConnectInfo = Item.ConnectInfo
            _GLReportRows.Controlling = Item.Controlling
            _GLReportRows.CostHolder = Item.CostHolder
            _GLReportRows.CostPlace = Item.CostPlace
            _GLReportRows.JobNumberObjects = Item.JobNumberObjects
            _GLReportRows.UniqueObjects = Item.UniqueObjects

            ' Balance sign for controlling reports depends on the direction of the row's
            ' Controlling; ledger reports take the amount as it is.
            If _GLReport.ReportType = eGLReportType.Controlling Then
                'Ha nincs controling kell, akkor van, vagy IN vagy OUT, akkor pedig van. Ezt kell választani. Tartalék ha mégsem.
                If Item.Controlling Is Nothing Then

                    Select Case Item.GLHeader.GLDocumentType

                        Case eGLDocumentType.eGLBank, eGLDocumentType.eGLCassa, eGLDocumentType.eGLCompensation, eGLDocumentType.eGLRateDiff
                            Select Case Item.PartnerType
                                Case ePartnerType.ePayabels
                                Case ePartnerType.eReceivables
                                Case ePartnerType.eNotSet

                                    If Item.InAmountHUF <> 0 Then
                                        _GLReportRows.BallanceAmount = Item.AmountHUF
                                        _GLReportRows.BallanceAmountDEV = Item.AmountDEV
                                    ElseIf Item.OutAmountHUF <> 0 Then
                                        _GLReportRows.BallanceAmount = Item.AmountHUF * (-1)
                                        _GLReportRows.BallanceAmountDEV = Item.AmountDEV * (-1)
                                    Else
                                        _GLReportRows.BallanceAmount = Item.AmountHUF
                                        _GLReportRows.BallanceAmountDEV = Item.AmountDEV
                                    End If
                            End Select


                        Case Else
                            'Ez a nem feltétlenül controllingoztatott részére van megadva
                            _GLReportRows.BallanceAmount = Item.AmountHUF
                            _GLReportRows.BallanceAmountDEV = Item.AmountDEV
                    End Select


                Else
                    ' eIn keeps the amount and eOut negates it, in forint and currency alike:
                    ' AmountHUF 1000 gives +1000 for eIn and -1000 for eOut. A direction that is
                    ' neither leaves the balance at the value the new row starts with.
                    If Item.Controlling.Controllingdirection = eControllingDirection.eIn Then
                        _GLReportRows.BallanceAmount = Item.AmountHUF
                        _GLReportRows.BallanceAmountDEV = Item.AmountDEV
                    ElseIf Item.Controlling.Controllingdirection = eControllingDirection.eOut Then
                        _GLReportRows.BallanceAmount = Item.AmountHUF * (-1)
                        _GLReportRows.BallanceAmountDEV = Item.AmountDEV * (-1)
                    End If
                End If
            Else
                ' Ledger report: the debit-side balance is the positive amount, and the
                ' credit-side row below gets the negated amount.
                _GLReportRows.BallanceAmount = Item.AmountHUF
                _GLReportRows.BallanceAmountDEV = Item.AmountDEV
            End If

            ' Stores the header's date in eHeader mode and the row's own date otherwise, matching
            ' the date the selection criteria filtered on.
            If _GLReport.GLReportDateExecutionMode = eDateExecutionMode.eHeader Then
                _CurrentGLRow = Item.GLHeader.DateExecution
            Else
                _CurrentGLRow = Item.DateExecution
            End If

            _GLReportRows.DateExecution = _CurrentGLRow

            ' Period keys as text: each DatePart result goes to AlignStr with direction Left, fill
            ' character 0 and width 4 for the year, 2 for quarter, month and week. May falls in
            ' quarter 2. DatePart runs with its defaults, so weeks start on Sunday and week 1 is
            ' the week holding 1 January, which differs from ISO week numbering.
            _GLReportRows.DateExecution_Y = GeneralFunction.AlignStr(DatePart(DateInterval.Year, _GLReportRows.DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 4)
            _GLReportRows.DateExecution_Q = GeneralFunction.AlignStr(DatePart(DateInterval.Quarter, _GLReportRows.DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 2)
            _GLReportRows.DateExecution_M = GeneralFunction.AlignStr(DatePart(DateInterval.Month, _GLReportRows.DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 2)
            _GLReportRows.DateExecution_W = GeneralFunction.AlignStr(DatePart(DateInterval.WeekOfYear, _GLReportRows.DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 2)

            ' Links to the registry header or invoice the ledger header was imported from.
            ' CreateCostHolderInfoRows tests these links before the ledger link, so a ledger-based
            ' row with an imported registry header takes the registry branch there.
            _GLReportRows.RegistryHeader = Item.GLHeader.ImportedRegistryHeader
            _GLReportRows.InvoiceHeader = Item.GLHeader.ImportedInvoice

            '***************************************************************************************
            'Itt az if-et ki kell szedjem, ha a cégkör paraméterességet ki kell szedni a generálásból
            If _GLReport.ReportType = eGLReportType.GeneralLedger Then

                'Itt a jóváírási oldal KREDIT
                _GLReportRows = New GLReportRows(_Uow)

                ' Credit-side row for the same ledger row: account from the credit side, debit
                ' amount 0, and a fresh row type from the credit account's first character by the
                ' same 5, 8, 9 rule.
                _GLReportRows.GLRows = Item
                _GLReportRows.CurrencyName = Item.GLHeader.CurrencyName

                s = Strings.Mid(Item.CreditChartOfAccounts.AccountNumber, 1, 1)

                Select Case s

                    Case "5", "8", "9" ' Bevételek és eredmény
                        _GLReportRows.GLReportRowsType = eGLReportRowsType.eIncoming
                    Case Else
                        _GLReportRows.GLReportRowsType = eGLReportRowsType.eBallance
                End Select

                _GLReportRows.GLReportRowsState = eGLReportRowsState.eGLFinal
                _GLReportRows.GLReport = _GLReport
                _GLReportRows.ChartOfAccounts = Item.CreditChartOfAccounts
                _GLReportRows.DebitAmount = 0
                _GLReportRows.CreditAmount = Item.AmountHUF
                _GLReportRows.CreditAmountDEV = Item.AmountDEV
                ' Negated amount: a ledger row of 1000 gives -1000 here, cancelling the +1000 of
                ' its debit-side row, so each ledger row nets to zero across its pair.
                _GLReportRows.BallanceAmount = Item.AmountHUF * (-1)
                _GLReportRows.BallanceAmountDEV = Item.AmountDEV * (-1)
                _GLReportRows.CustomersFrom = Item.GLHeader.CustomersFrom
                _GLReportRows.Customers = Item.Customer
                _GLReportRows.ConnectInfo = Item.ConnectInfo
                _GLReportRows.Controlling = Item.Controlling
                _GLReportRows.CostHolder = Item.CostHolder
                _GLReportRows.CostPlace = Item.CostPlace
                _GLReportRows.JobNumberObjects = Item.JobNumberObjects
                _GLReportRows.UniqueObjects = Item.UniqueObjects

                ' Same date-mode rule as for the debit-side row, so both rows of a pair carry the
                ' same date and period keys.
                If _GLReport.GLReportDateExecutionMode = eDateExecutionMode.eHeader Then
                    _CurrentGLRow = Item.GLHeader.DateExecution
                Else
                    _CurrentGLRow = Item.DateExecution
                End If

                _GLReportRows.DateExecution = _CurrentGLRow

                _GLReportRows.DateExecution_Y = GeneralFunction.AlignStr(DatePart(DateInterval.Year, _GLReportRows.DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 4)
                _GLReportRows.DateExecution_Q = GeneralFunction.AlignStr(DatePart(DateInterval.Quarter, _GLReportRows.DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 2)
                _GLReportRows.DateExecution_M = GeneralFunction.AlignStr(DatePart(DateInterval.Month, _GLReportRows.DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 2)
                _GLReportRows.DateExecution_W = GeneralFunction.AlignStr(DatePart(DateInterval.WeekOfYear, _GLReportRows.DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 2)


                _GLReportRows.RegistryHeader = Item.GLHeader.ImportedRegistryHeader
                _GLReportRows.InvoiceHeader = Item.GLHeader.ImportedInvoice

            End If

            ' Commit after every ledger row, so the rows of one pair are stored in the same
            ' commit.
            _Uow.CommitChanges()

        Next

        ' Ends the ledger phase for the event handlers.
        RaiseEvent FinalWork()

        _Uow.CommitChanges()
        '******************************************************************************************
        'Elmélszik az egész ciklus után, de csak a riportolási paraméterek alapján, mert meg nem magadtam 
        If _GLReport.ReportType = eGLReportType.Controlling Then

            'Remélhetőleg a Bizonylatok alapján generált banki tranzakciók is ellográf nélkül kijelentésre kerülnek.

            If _GLReport.IsRegistry Then

                ' Registry and invoice lines are added only for controlling reports, and each
                ' source only when its flag on the report, IsRegistry or IsInvoice, is set.
                Dim _XPCollectionRegistryHeader As XPCollection(Of RegistryHeader)

                If _GLReport.IsCustomersFrom Then
                    ' Registry headers are chosen by fixed type and accept-state codes, closed
                    ' (IsEditable=False) and with no F_GLAccounts set. GetDate of F_DateExecution
                    ' is compared with FromDate.Date and ToDate.Date using >= and <=, so both end
                    ' days count without the 1440-minute shift used for ledger rows. With
                    ' IsCustomersFrom on, no company filter is applied here and the
                    ' GLReportCustomersFrom list is not read.
                    _XPCollectionRegistryHeader = New XPCollection(Of RegistryHeader)(_Uow, CriteriaOperator.Parse("RegistryType.RegistryMainType=0 and RegistryAcceptState=0 and IsEditable=False and isnull(F_GLAccounts)=True and GetDate(F_DateExecution)>=? and GetDate(F_DateExecution) <=?", _GLReport.FromDate.Date, _GLReport.ToDate.Date))
                Else
                    ' IsCustomersFrom off: the report's single company fills the first ? and the
                    ' two dates follow, in the order of the marks.
                    _XPCollectionRegistryHeader = New XPCollection(Of RegistryHeader)(_Uow, CriteriaOperator.Parse("RegistryType.RegistryMainType=0 and RegistryAcceptState=0 and IsEditable=False and isnull(F_GLAccounts)=True and CustomersFrom=? and GetDate(F_DateExecution)>=? and GetDate(F_DateExecution) <=?", _GLReport.CustomersFrom, _GLReport.FromDate.Date, _GLReport.ToDate.Date))
                End If


                ' Notification tábla feltöltése
                'Ez a futás közbeni aktuális rekord ciklus, ami az összes GLRows rekord lesz
                'Lefutás közbel itt root.od a teljes riport mozgásait újra kell generálni
                Dim _CurrentRegistryHeader As RegistryHeader

                '*************************************************************************************
                'Ezt azért kellett bevezetni, mert a panelt előbb elakarta átadni a letöltési objektumnak
                RaiseEvent InitWork(1, 1, _XPCollectionRegistryHeader.Count)
                ' RecordNumber grows by the number of headers, not by the number of lines they
                ' hold.
                _Query.RecordNumber += _XPCollectionRegistryHeader.Count

                For Each _CurrentRegistryHeader In _XPCollectionRegistryHeader

                    ' One DoWork per header; the lines inside a header produce no separate
                    ' progress steps.
                    RaiseEvent DoWork()

                    _NotificationCurrentRecords += 1

                    For Each Item As RegistryRowsFinancialControlling In _CurrentRegistryHeader.RegistryRowsFinancialControlling

                        ' Each financial-controlling line of a header becomes one report row of
                        ' type eIncoming in state eRegistry.
                        Dim _GLReportRows As GLReportRows = New GLReportRows(_Uow)

                        _GLReportRows.GLReport = _GLReport
                        _GLReportRows.GLReportRowsType = eGLReportRowsType.eIncoming
                        _GLReportRows.GLReportRowsState = eGLReportRowsState.eRegistry

                        ' Any direction other than eIn gives a negative balance here, unlike the
                        ' ledger loop, where a direction that is neither eIn nor eOut leaves the
                        ' balance unset. Amount 500 with eOut gives -500. Each line is expected to
                        ' carry a Controlling link, since its direction is read directly.
                        If Item.Controlling.Controllingdirection = eControllingDirection.eIn Then
                            _GLReportRows.BallanceAmount = Item.Amount
                        Else
                            _GLReportRows.BallanceAmount = Item.Amount * (-1)
                        End If

                        ' Company and customer come from the header, the analysis links from the
                        ' line itself.
                        _GLReportRows.CustomersFrom = _CurrentRegistryHeader.CustomersFrom
                        _GLReportRows.Customers = _CurrentRegistryHeader.Customers
                        ' ConnectInfo holds the header's document number, the field the attachment
                        ' and registry actions later use to find the documents.
                        _GLReportRows.ConnectInfo = _CurrentRegistryHeader.DocumentNumber
                        _GLReportRows.Controlling = Item.Controlling
                        _GLReportRows.CostHolder = Item.CostHolder
                        _GLReportRows.CostPlace = Item.CostPlace
                        _GLReportRows.JobNumberObjects = Item.JobNumberObjects
                        _GLReportRows.UniqueObjects = Item.UniqueObjects

                        ' The header's F_DateExecution is stored whatever the report's date mode
                        ' is.
                        _GLReportRows.DateExecution = _CurrentRegistryHeader.F_DateExecution

                        _GLReportRows.DateExecution_Y = GeneralFunction.AlignStr(DatePart(DateInterval.Year, _CurrentRegistryHeader.F_DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 4)
                        _GLReportRows.DateExecution_Q = GeneralFunction.AlignStr(DatePart(DateInterval.Quarter, _CurrentRegistryHeader.F_DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 2)
                        _GLReportRows.DateExecution_M = GeneralFunction.AlignStr(DatePart(DateInterval.Month, _CurrentRegistryHeader.F_DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 2)
                        _GLReportRows.DateExecution_W = GeneralFunction.AlignStr(DatePart(DateInterval.WeekOfYear, _CurrentRegistryHeader.F_DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 2)

                        ' Links to the header and the exact line, so CreateCostHolderInfoRows
                        ' takes its registry branch for this row.
                        _GLReportRows.RegistryHeader = _CurrentRegistryHeader
                        _GLReportRows.RegistryRowsFinancialControlling = Item

                        _GLReportRows.Save()

                    Next

                    ' Commits when the running counter reaches a multiple of 5000. Because the
                    ' counter carried over from the ledger loop, 3000 ledger rows put the first
                    ' commit here at the 2000th header and the next at the 7000th; the commit
                    ' after the loop stores the rest.
                    If (_NotificationCurrentRecords Mod 5000) = 0 Then
                        _Uow.CommitChanges()
                    End If

                Next

                ' Ends the registry phase; the commit after it stores the headers since the last
                ' multiple of 5000.
                RaiseEvent FinalWork()

                _Uow.CommitChanges()

            End If

            If _GLReport.IsInvoice Then

                Dim _XPCollectionInvoiceHeader As XPCollection(Of InvoiceHeader)

                If _GLReport.IsCustomersFrom Then
                    ' Invoices are chosen by InvoiceTypeBase within a fixed set of codes, closed,
                    ' with no GLAccounts set, and dated inside the inclusive day range; as for
                    ' registry headers, IsCustomersFrom on means no company filter.
                    _XPCollectionInvoiceHeader = New XPCollection(Of InvoiceHeader)(_Uow, CriteriaOperator.Parse("InvoiceType.InvoiceTypeBase in (0,1,2,3) and IsEditable=False and isnull(GLAccounts)=True and GetDate(DateExecution)>=? and GetDate(DateExecution) <=?", _GLReport.FromDate.Date, _GLReport.ToDate.Date))
                Else
                    ' Single-company variant: the company comes first, then the two dates, in the
                    ' order of the ? marks.
                    _XPCollectionInvoiceHeader = New XPCollection(Of InvoiceHeader)(_Uow, CriteriaOperator.Parse("InvoiceType.InvoiceTypeBase in (0,1,2,3) and IsEditable=False and isnull(GLAccounts)=True and CustomersFrom=? and GetDate(DateExecution)>=? and GetDate(DateExecution) <=?", _GLReport.CustomersFrom, _GLReport.FromDate.Date, _GLReport.ToDate.Date))
                End If

                ' Notification tábla feltöltése
                'Ez a futás közbeni aktuális rekord ciklus, ami az összes GLRows rekord lesz
                'Lefutás közbel itt root.od a teljes riport mozgásait újra kell generálni
                Dim _CurrentInvoiceHeader As InvoiceHeader

                '*************************************************************************************
                'Ezt azért kellett bevezetni, mert a panelt előbb elakarta átadni a letöltési objektumnak
                RaiseEvent InitWork(1, 1, _XPCollectionInvoiceHeader.Count)
                ' Counts invoice headers, not invoice rows.
                _Query.RecordNumber += _XPCollectionInvoiceHeader.Count

                For Each _CurrentInvoiceHeader In _XPCollectionInvoiceHeader

                    RaiseEvent DoWork()

                    _NotificationCurrentRecords += 1

                    For Each Item As InvoiceRows In _CurrentInvoiceHeader.InvoiceRows

                        ' Each invoice row becomes one report row of type eIncoming in state
                        ' eInvoice; no currency balance is written for these rows.
                        Dim _GLReportRows As GLReportRows = New GLReportRows(_Uow)

                        _GLReportRows.GLReport = _GLReport
                        _GLReportRows.GLReportRowsType = eGLReportRowsType.eIncoming
                        _GLReportRows.GLReportRowsState = eGLReportRowsState.eInvoice

                        ' SumPriceHUF, negated for any direction other than eIn: a row of 2000
                        ' with eOut gives -2000. Each invoice row is expected to carry a
                        ' Controlling link.
                        If Item.Controlling.Controllingdirection = eControllingDirection.eIn Then
                            _GLReportRows.BallanceAmount = Item.SumPriceHUF
                        Else
                            _GLReportRows.BallanceAmount = Item.SumPriceHUF * (-1)
                        End If

                        _GLReportRows.CustomersFrom = _CurrentInvoiceHeader.CustomersFrom
                        _GLReportRows.Customers = _CurrentInvoiceHeader.Customers
                        ' The invoice's document number goes into ConnectInfo, as for registry
                        ' headers.
                        _GLReportRows.ConnectInfo = _CurrentInvoiceHeader.DocumentNumber
                        _GLReportRows.Controlling = Item.Controlling
                        _GLReportRows.CostHolder = Item.CostHolder
                        _GLReportRows.CostPlace = Item.CostPlace
                        _GLReportRows.JobNumberObjects = Item.JobNumberObjects
                        _GLReportRows.UniqueObjects = Item.UniqueObjects

                        ' The invoice header's date is stored whatever the report's date mode is.
                        _GLReportRows.DateExecution = _CurrentInvoiceHeader.DateExecution

                        _GLReportRows.DateExecution_Y = GeneralFunction.AlignStr(DatePart(DateInterval.Year, _CurrentInvoiceHeader.DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 4)
                        _GLReportRows.DateExecution_Q = GeneralFunction.AlignStr(DatePart(DateInterval.Quarter, _CurrentInvoiceHeader.DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 2)
                        _GLReportRows.DateExecution_M = GeneralFunction.AlignStr(DatePart(DateInterval.Month, _CurrentInvoiceHeader.DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 2)
                        _GLReportRows.DateExecution_W = GeneralFunction.AlignStr(DatePart(DateInterval.WeekOfYear, _CurrentInvoiceHeader.DateExecution).ToString, GeneralFunction.eDirection.Left, "0", 2)

                        ' These links send the row to the invoice branch of
                        ' CreateCostHolderInfoRows.
                        _GLReportRows.InvoiceHeader = _CurrentInvoiceHeader
                        _GLReportRows.InvoiceRows = Item

                        _GLReportRows.Save()

                    Next

                    ' Same running-counter commit as above; the counter now also includes the
                    ' registry headers.
                    If (_NotificationCurrentRecords Mod 5000) = 0 Then
                        _Uow.CommitChanges()
                    End If

                Next

                RaiseEvent FinalWork()
                _Uow.CommitChanges()

            End If

        End If

        ' Cost-holder phase, only for controlling reports. It runs after the commits above, so the
        ' report's GLReportRows collection holds the rows written from all three sources.
        If _GLReport.ReportType = eGLReportType.Controlling Then

            'Notification tábla feltöltése
            Dim _Counter1 As Int64 = 0

            '*************************************************************************************
            'Ezt azért kellett bevezetni, mert a panelt előbb elakarta átadni a letöltési objektumnak
            RaiseEvent InitWork(1, 1, _GLReport.GLReportRows.Count)

            ' Each row is handed over with the same _Uow, so the new cost-holder records go into
            ' its batch commits.
            For Each Item As GLReportRows In _GLReport.GLReportRows

                RaiseEvent DoWork()

                'Ez végigmegy a már Gszben lévő, megmozgatott és kontrollingos tételeken

                CreateCostHolderInfoRows(_Uow, Item)

                _Counter1 += 1

                ' _Counter1 is local to this phase, unlike the running counter above. With 12000
                ' rows the commits fall at 5000 and 10000, and the commit after the loop stores
                ' the splits of the last 2000 rows.
                If (_Counter1 Mod 5000) = 0 Then
                    _Uow.CommitChanges()
                End If

            Next

            ' Stores whatever is left after the last multiple of 5000.
            _Uow.CommitChanges()

            RaiseEvent FinalWork()

        End If

        ' Stop time from the same server clock; the elapsed value is stop minus start, and
        ' committing _UowReaded stores the statistics record only now, after all report data.
        _Query.TimeStop = GeneralFunction.GetSQLTime(_UowReaded)
        _Query.TimeEllapsed = _Query.TimeStop - _Query.TimeStart
        _UowReaded.CommitChanges()

        ' The view works in its own object space, so it is refreshed to show the new rows: a
        ' detail view through the standard refresh action when that action is enabled, a list view
        ' by reloading its collection source.
        If TypeOf Me.View Is DetailView Then
            If Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.Enabled Then
                Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
            End If
        ElseIf TypeOf Me.View Is ListView Then
            ' Reload queries the list again from the database, where the committed rows now are.
            CType(Me.View, ListView).CollectionSource.Reload()
        End If

        ' A last FinalWork after the refresh; a ledger report already had one after its row loop,
        ' so handlers get it twice in a row there.
        RaiseEvent FinalWork()

        Finally
            ' Runs on every exit path, including the early Exit Sub and exceptions.
            GeneralFunction.GLOBAL_HAS_Audit = True
        End Try

    End Sub

    ''' <summary>
    ''' Splits one report row across cost holders by creating GLReportRowsCostHolder records in the
    ''' given unit of work; nothing is committed here. The branch follows the row's source, tested
    ''' in this order: registry header link, invoice header link, ledger row. Inside a branch the
    ''' allocation looks, in order, for people linked to the row's customer, then for a fixed asset
    ''' or a person linked to the row's unique object, and otherwise books the full balance to the
    ''' row's own cost holder.
    ''' </summary>
    Private Sub CreateCostHolderInfoRows(ByVal _uow As UnitOfWork, ByVal _GLReportRows As GLReportRows)

        Dim _GLReportRowsCostHolder As GLReportRowsCostHolder
        Dim _criteria As String = ""

        ' Az új elv már nem tartalmaz fejlécet, lényegében a szabad főkönyvön keresztül lehet rögzíteni mindet.
        ' Erre kellene a teljes függvény
        ' Ez végigmegy a már Gszben lévő, megmozgatott és kontrollingos tételeken

        If _GLReportRows.RegistryHeader IsNot Nothing Then
            'Itt kell feldobnom ugyanazt, mint a bizonylatos variációban


            '***************************************************************************************************

            Dim _ColHRPersonCustomers As XPCollection(Of HRPersonCustomers)

            ' People linked to the row's customer. Only links whose DateFrom to DateTo range holds
            ' the row date count, both ends inclusive at day level, and every cost holder of a
            ' matching person gets a share; in this branch those cost-holder entries are not
            ' checked against their own dates.
            _criteria = "Customers=?"
            _ColHRPersonCustomers = New XPCollection(Of HRPersonCustomers)(_uow, CriteriaOperator.Parse(_criteria, _GLReportRows.Customers))

            Dim _ThisRow As HRPersonCustomers

            ' The unique-object path below runs only when the customer has no links at all. If
            ' links exist but none covers the row date, or a matching person has no cost holders,
            ' no record is written for this row.
            If _ColHRPersonCustomers.Count > 0 Then

                For Each _ThisRow In _ColHRPersonCustomers

                    If _ThisRow.DateFrom.Date <= _GLReportRows.DateExecution.Date And _ThisRow.DateTo.Date >= _GLReportRows.DateExecution.Date Then

                        If _ThisRow.HRPerson.HRPersonCostHolder.Count > 0 Then

                            For Each ItemCostHolder As HRPersonCostHolder In _ThisRow.HRPerson.HRPersonCostHolder

                                _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                _GLReportRowsCostHolder.CostHolder = ItemCostHolder.CostHolder
                                _GLReportRowsCostHolder.HRPerson = _ThisRow.HRPerson
                                ' Share by WorkPercent: a balance of -25000 with WorkPercent 60
                                ' gives -15000. The shares add up to the full balance only when
                                ' the person's percentages total 100.
                                _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount * (ItemCostHolder.WorkPercent / 100)

                            Next

                        End If

                    End If

                Next

            Else

                ' No customer links: the unique object is tried, first as a fixed asset, then as a
                ' person.
                If _GLReportRows.UniqueObjects IsNot Nothing Then

                    ' FindObject gives one fixed asset whose unique object has this Oid, or
                    ' Nothing.
                    Dim _FixedAsset As FixedAssets = _uow.FindObject(Of FixedAssets)(CriteriaOperator.Parse("UniqueObjects.Oid=?", _GLReportRows.UniqueObjects.Oid))

                    If _FixedAsset IsNot Nothing Then

                        ' A person using the asset comes first; only when none is set is the
                        ' asset's CostHolder_Using taken, and only when both are empty the row's
                        ' own cost holder.
                        If _FixedAsset.HRPerson_Using IsNot Nothing Then

                            If _FixedAsset.HRPerson_Using.HRPersonCostHolder.Count > 0 Then

                                For Each ItemCostHolder As HRPersonCostHolder In _FixedAsset.HRPerson_Using.HRPersonCostHolder

                                    ' Unlike the customer path above, each cost-holder entry must
                                    ' itself be valid on the row date, both ends inclusive;
                                    ' entries outside their range get no share, so the written
                                    ' shares can total less than the balance.
                                    If ItemCostHolder.DateFrom.Date <= _GLReportRows.DateExecution.Date And ItemCostHolder.DateTo.Date >= _GLReportRows.DateExecution.Date Then

                                        _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                        _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                        _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                        _GLReportRowsCostHolder.CostHolder = ItemCostHolder.CostHolder
                                        _GLReportRowsCostHolder.HRPerson = _FixedAsset.HRPerson_Using
                                        _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                                        _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount * (ItemCostHolder.WorkPercent / 100)

                                    End If

                                Next

                            Else

                                ' The using person has no cost holders: the full balance goes to
                                ' the cost holder already on the report row, with no person
                                ' recorded.
                                _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                'A rányomódott feltételezési értéket veszek, mivel a tovaűbbiakban egy mentett statikus dolog.
                                _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                                _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                            End If

                        ElseIf _FixedAsset.CostHolder_Using IsNot Nothing Then

                            'Ez arra a felhasználási helyre írja be a tényleges dolgot, ahol a mozgatso annak van megadva.
                            _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                            ' Asset assigned to a cost holder directly: the full balance goes to
                            ' that cost holder and the asset is recorded.
                            _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                            _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                            _GLReportRowsCostHolder.CostHolder = _FixedAsset.CostHolder_Using
                            _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                            _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                        Else
                            ' Asset with neither a person nor a cost holder: the full balance goes
                            ' to the row's own cost holder, with the asset recorded.
                            _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                            _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                            _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                            'Itt is ez kell, nem ha budapest sori-sori
                            _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                            _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                            _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                        End If


                    Else

                        ' No fixed asset matches: the unique object is looked up as a person, who
                        ' is split by date-valid cost holders like the asset user above; when no
                        ' person matches, the full balance goes to the row's own cost holder.
                        Dim _HRPerson As HRPerson = _uow.FindObject(Of HRPerson)(CriteriaOperator.Parse("UniqueObjects.Oid=?", _GLReportRows.UniqueObjects.Oid))

                        If _HRPerson IsNot Nothing Then

                            If _HRPerson.HRPersonCostHolder.Count > 0 Then

                                For Each ItemCostHolder As HRPersonCostHolder In _HRPerson.HRPersonCostHolder

                                    If ItemCostHolder.DateFrom.Date <= _GLReportRows.DateExecution.Date And ItemCostHolder.DateTo.Date >= _GLReportRows.DateExecution.Date Then

                                        _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                        _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                        _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                        _GLReportRowsCostHolder.CostHolder = ItemCostHolder.CostHolder
                                        _GLReportRowsCostHolder.HRPerson = _HRPerson
                                        _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                                        _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount * (ItemCostHolder.WorkPercent / 100)

                                    End If

                                Next

                            Else

                                _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                'A rányomódott feltételezési értéket veszek, mivel a tovaűbbiakban egy mentett statikus dolog.
                                _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                                _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                            End If

                        Else

                            _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                            _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                            _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                            _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                            _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                        End If

                    End If

                Else

                    ' No unique object on the row: the full balance goes to the row's own cost
                    ' holder.
                    _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                    _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                    _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                    _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                    _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                End If

            End If


            '***************************************************************************************************

        ElseIf _GLReportRows.InvoiceHeader IsNot Nothing Then

            ' Invoice-based rows follow the same steps and rules as the registry branch, including
            ' the customer path that does not check cost-holder dates.
            Dim _ColHRPersonCustomers As XPCollection(Of HRPersonCustomers)

            _criteria = "Customers=?"
            _ColHRPersonCustomers = New XPCollection(Of HRPersonCustomers)(_uow, CriteriaOperator.Parse(_criteria, _GLReportRows.Customers))

            Dim _ThisRow As HRPersonCustomers

            If _ColHRPersonCustomers.Count > 0 Then

                For Each _ThisRow In _ColHRPersonCustomers

                    If _ThisRow.DateFrom.Date <= _GLReportRows.DateExecution.Date And _ThisRow.DateTo.Date >= _GLReportRows.DateExecution.Date Then

                        If _ThisRow.HRPerson.HRPersonCostHolder.Count > 0 Then

                            For Each ItemCostHolder As HRPersonCostHolder In _ThisRow.HRPerson.HRPersonCostHolder

                                _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                _GLReportRowsCostHolder.CostHolder = ItemCostHolder.CostHolder
                                _GLReportRowsCostHolder.HRPerson = _ThisRow.HRPerson
                                _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount * (ItemCostHolder.WorkPercent / 100)

                            Next

                        End If

                    End If

                Next

            Else

                ' Same unique-object steps as in the registry branch: fixed asset first, then
                ' person, then the row's own cost holder.
                If _GLReportRows.UniqueObjects IsNot Nothing Then

                    Dim _FixedAsset As FixedAssets = _uow.FindObject(Of FixedAssets)(CriteriaOperator.Parse("UniqueObjects.Oid=?", _GLReportRows.UniqueObjects.Oid))

                    If _FixedAsset IsNot Nothing Then

                        If _FixedAsset.HRPerson_Using IsNot Nothing Then

                            If _FixedAsset.HRPerson_Using.HRPersonCostHolder.Count > 0 Then

                                For Each ItemCostHolder As HRPersonCostHolder In _FixedAsset.HRPerson_Using.HRPersonCostHolder

                                    If ItemCostHolder.DateFrom.Date <= _GLReportRows.DateExecution.Date And ItemCostHolder.DateTo.Date >= _GLReportRows.DateExecution.Date Then

                                        _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                        _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                        _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                        _GLReportRowsCostHolder.CostHolder = ItemCostHolder.CostHolder
                                        _GLReportRowsCostHolder.HRPerson = _FixedAsset.HRPerson_Using
                                        _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                                        _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount * (ItemCostHolder.WorkPercent / 100)

                                    End If

                                Next

                            Else

                                _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                'A rányomódott feltételezési értéket veszek, mivel a tovaűbbiakban egy mentett statikus dolog.
                                _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                                _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                            End If

                        ElseIf _FixedAsset.CostHolder_Using IsNot Nothing Then

                            'Ez arra a felhasználási helyre írja be a tényleges dolgot, ahol a mozgatso annak van megadva.
                            _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                            _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                            _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                            _GLReportRowsCostHolder.CostHolder = _FixedAsset.CostHolder_Using
                            _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                            _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                        Else
                            _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                            _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                            _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                            'Itt is ez kell, nem ha budapest sori-sori
                            _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                            _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                            _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                        End If


                    Else

                        Dim _HRPerson As HRPerson = _uow.FindObject(Of HRPerson)(CriteriaOperator.Parse("UniqueObjects.Oid=?", _GLReportRows.UniqueObjects.Oid))

                        If _HRPerson IsNot Nothing Then

                            If _HRPerson.HRPersonCostHolder.Count > 0 Then

                                For Each ItemCostHolder As HRPersonCostHolder In _HRPerson.HRPersonCostHolder

                                    If ItemCostHolder.DateFrom.Date <= _GLReportRows.DateExecution.Date And ItemCostHolder.DateTo.Date >= _GLReportRows.DateExecution.Date Then

                                        _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                        _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                        _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                        _GLReportRowsCostHolder.CostHolder = ItemCostHolder.CostHolder
                                        _GLReportRowsCostHolder.HRPerson = _HRPerson
                                        _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                                        _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount * (ItemCostHolder.WorkPercent / 100)

                                    End If

                                Next

                            Else

                                _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                'A rányomódott feltételezési értéket veszek, mivel a tovaűbbiakban egy mentett statikus dolog.
                                _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                                _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                            End If

                        Else

                            _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                            _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                            _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                            _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                            _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                        End If

                    End If

                Else

                    _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                    _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                    _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                    _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                    _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                End If

            End If


            '******************************************************************************************************
            'Újrafeltételezés. on 25.04.2019

        ElseIf _GLReportRows.GLRows IsNot Nothing Then

            ' Ledger-based rows without registry or invoice links are split by PartnerType; a
            ' partner type other than the three tested here gets no cost-holder record.
            ' Receivables follow the registry-branch rules, where customer-linked cost holders are
            ' not checked against their own dates.
            If _GLReportRows.GLRows.PartnerType = ePartnerType.eReceivables Then

                'Ha követelés a tranzakció

                Dim _ColHRPersonCustomers As XPCollection(Of HRPersonCustomers)

                _criteria = "Customers=?"
                _ColHRPersonCustomers = New XPCollection(Of HRPersonCustomers)(_uow, CriteriaOperator.Parse(_criteria, _GLReportRows.Customers))

                Dim _ThisRow As HRPersonCustomers

                If _ColHRPersonCustomers.Count > 0 Then

                    For Each _ThisRow In _ColHRPersonCustomers

                        If _ThisRow.DateFrom.Date <= _GLReportRows.DateExecution.Date And _ThisRow.DateTo.Date >= _GLReportRows.DateExecution.Date Then

                            If _ThisRow.HRPerson.HRPersonCostHolder.Count > 0 Then

                                For Each ItemCostHolder As HRPersonCostHolder In _ThisRow.HRPerson.HRPersonCostHolder

                                    _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                    _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                    _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                    _GLReportRowsCostHolder.CostHolder = ItemCostHolder.CostHolder
                                    _GLReportRowsCostHolder.HRPerson = _ThisRow.HRPerson
                                    _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount * (ItemCostHolder.WorkPercent / 100)

                                Next

                            End If

                        End If

                    Next

                Else

                    ' Same unique-object steps as in the registry branch.
                    If _GLReportRows.UniqueObjects IsNot Nothing Then

                        Dim _FixedAsset As FixedAssets = _uow.FindObject(Of FixedAssets)(CriteriaOperator.Parse("UniqueObjects.Oid=?", _GLReportRows.UniqueObjects.Oid))

                        If _FixedAsset IsNot Nothing Then

                            If _FixedAsset.HRPerson_Using IsNot Nothing Then

                                If _FixedAsset.HRPerson_Using.HRPersonCostHolder.Count > 0 Then

                                    For Each ItemCostHolder As HRPersonCostHolder In _FixedAsset.HRPerson_Using.HRPersonCostHolder

                                        If ItemCostHolder.DateFrom.Date <= _GLReportRows.DateExecution.Date And ItemCostHolder.DateTo.Date >= _GLReportRows.DateExecution.Date Then

                                            _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                            _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                            _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                            _GLReportRowsCostHolder.CostHolder = ItemCostHolder.CostHolder
                                            _GLReportRowsCostHolder.HRPerson = _FixedAsset.HRPerson_Using
                                            _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                                            _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount * (ItemCostHolder.WorkPercent / 100)

                                        End If

                                    Next

                                Else

                                    _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                    _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                    _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                    'A rányomódott feltételezési értéket veszek, mivel a tovaűbbiakban egy mentett statikus dolog.
                                    _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                                    _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                                End If

                            ElseIf _FixedAsset.CostHolder_Using IsNot Nothing Then

                                'Ez arra a felhasználási helyre írja be a tényleges dolgot, ahol a mozgatso annak van megadva.
                                _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                _GLReportRowsCostHolder.CostHolder = _FixedAsset.CostHolder_Using
                                _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                                _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                            Else
                                _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                'Itt is ez kell, nem ha budapest sori-sori
                                _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                                _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                                _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                            End If


                        Else

                            Dim _HRPerson As HRPerson = _uow.FindObject(Of HRPerson)(CriteriaOperator.Parse("UniqueObjects.Oid=?", _GLReportRows.UniqueObjects.Oid))

                            If _HRPerson IsNot Nothing Then

                                If _HRPerson.HRPersonCostHolder.Count > 0 Then

                                    For Each ItemCostHolder As HRPersonCostHolder In _HRPerson.HRPersonCostHolder

                                        If ItemCostHolder.DateFrom.Date <= _GLReportRows.DateExecution.Date And ItemCostHolder.DateTo.Date >= _GLReportRows.DateExecution.Date Then

                                            _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                            _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                            _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                            _GLReportRowsCostHolder.CostHolder = ItemCostHolder.CostHolder
                                            _GLReportRowsCostHolder.HRPerson = _HRPerson
                                            _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                                            _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount * (ItemCostHolder.WorkPercent / 100)

                                        End If

                                    Next

                                Else

                                    _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                    _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                    _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                    'A rányomódott feltételezési értéket veszek, mivel a tovaűbbiakban egy mentett statikus dolog.
                                    _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                                    _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                                End If

                            Else

                                _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                                _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                            End If

                        End If

                    Else

                        _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                        _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                        _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                        _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                        _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                    End If

                End If

            ElseIf _GLReportRows.GLRows.PartnerType = ePartnerType.ePayabels Then

                'Ha tartozik a tranzakció


                Dim _ColHRPersonCustomers As XPCollection(Of HRPersonCustomers)

                ' Payables: same steps as receivables, except that in the customer path each
                ' cost-holder entry must also be valid on the row date, so a person's expired
                ' entries get no share.
                _criteria = "Customers=?"
                _ColHRPersonCustomers = New XPCollection(Of HRPersonCustomers)(_uow, CriteriaOperator.Parse(_criteria, _GLReportRows.Customers))

                Dim _ThisRow As HRPersonCustomers

                If _ColHRPersonCustomers.Count > 0 Then

                    For Each _ThisRow In _ColHRPersonCustomers

                        If _ThisRow.DateFrom.Date <= _GLReportRows.DateExecution.Date And _ThisRow.DateTo.Date >= _GLReportRows.DateExecution.Date Then

                            If _ThisRow.HRPerson.HRPersonCostHolder.Count > 0 Then

                                For Each ItemCostHolder As HRPersonCostHolder In _ThisRow.HRPerson.HRPersonCostHolder

                                    ' Second date check on the cost-holder entry itself: an entry
                                    ' valid only up to the day before the row date is skipped,
                                    ' while its person still matched through the customer link.
                                    If ItemCostHolder.DateFrom.Date <= _GLReportRows.DateExecution.Date And ItemCostHolder.DateTo.Date >= _GLReportRows.DateExecution.Date Then
                                        _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                        _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                        _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                        _GLReportRowsCostHolder.CostHolder = ItemCostHolder.CostHolder
                                        _GLReportRowsCostHolder.HRPerson = _ThisRow.HRPerson
                                        _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount * (ItemCostHolder.WorkPercent / 100)
                                    End If

                                Next

                            End If

                        End If

                    Next

                Else

                    If _GLReportRows.UniqueObjects IsNot Nothing Then

                        Dim _FixedAsset As FixedAssets = _uow.FindObject(Of FixedAssets)(CriteriaOperator.Parse("UniqueObjects.Oid=?", _GLReportRows.UniqueObjects.Oid))

                        If _FixedAsset IsNot Nothing Then

                            If _FixedAsset.HRPerson_Using IsNot Nothing Then

                                If _FixedAsset.HRPerson_Using.HRPersonCostHolder.Count > 0 Then

                                    For Each ItemCostHolder As HRPersonCostHolder In _FixedAsset.HRPerson_Using.HRPersonCostHolder

                                        If ItemCostHolder.DateFrom.Date <= _GLReportRows.DateExecution.Date And ItemCostHolder.DateTo.Date >= _GLReportRows.DateExecution.Date Then

                                            _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                            _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                            _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                            _GLReportRowsCostHolder.CostHolder = ItemCostHolder.CostHolder
                                            _GLReportRowsCostHolder.HRPerson = _FixedAsset.HRPerson_Using
                                            _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                                            _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount * (ItemCostHolder.WorkPercent / 100)

                                        End If

                                    Next

                                Else

                                    _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                    _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                    _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                    'A rányomódott feltételezési értéket veszek, mivel a tovaűbbiakban egy mentett statikus dolog.
                                    _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                                    _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                                End If

                            ElseIf _FixedAsset.CostHolder_Using IsNot Nothing Then

                                'Ez arra a felhasználási helyre írja be a tényleges dolgot, ahol a mozgatso annak van megadva.
                                _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                _GLReportRowsCostHolder.CostHolder = _FixedAsset.CostHolder_Using
                                _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                                _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                            Else
                                _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                'Itt is ez kell, nem ha budapest sori-sori
                                _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                                _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                                _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                            End If


                        Else

                            Dim _HRPerson As HRPerson = _uow.FindObject(Of HRPerson)(CriteriaOperator.Parse("UniqueObjects.Oid=?", _GLReportRows.UniqueObjects.Oid))

                            If _HRPerson IsNot Nothing Then

                                If _HRPerson.HRPersonCostHolder.Count > 0 Then

                                    For Each ItemCostHolder As HRPersonCostHolder In _HRPerson.HRPersonCostHolder

                                        If ItemCostHolder.DateFrom.Date <= _GLReportRows.DateExecution.Date And ItemCostHolder.DateTo.Date >= _GLReportRows.DateExecution.Date Then

                                            _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                            _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                            _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                            _GLReportRowsCostHolder.CostHolder = ItemCostHolder.CostHolder
                                            _GLReportRowsCostHolder.HRPerson = _HRPerson
                                            _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                                            _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount * (ItemCostHolder.WorkPercent / 100)

                                        End If

                                    Next

                                Else

                                    _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                    _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                    _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                    'A rányomódott feltételezési értéket veszek, mivel a tovaűbbiakban egy mentett statikus dolog.
                                    _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                                    _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                                End If

                            Else

                                _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                                _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                            End If

                        End If

                    Else

                        _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                        _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                        _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                        _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                        _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount
                    End If

                End If

            ElseIf _GLReportRows.GLRows.PartnerType = ePartnerType.eNotSet Then

                'Ez a eseti megtérülő történet
                'Ha tartozik a tranzakció


                Dim _ColHRPersonCustomers As XPCollection(Of HRPersonCustomers)

                ' Partner type not set: the same rules as payables, including the second date
                ' check on customer-linked cost holders.
                _criteria = "Customers=?"
                _ColHRPersonCustomers = New XPCollection(Of HRPersonCustomers)(_uow, CriteriaOperator.Parse(_criteria, _GLReportRows.Customers))

                Dim _ThisRow As HRPersonCustomers

                If _ColHRPersonCustomers.Count > 0 Then

                    For Each _ThisRow In _ColHRPersonCustomers

                        If _ThisRow.DateFrom.Date <= _GLReportRows.DateExecution.Date And _ThisRow.DateTo.Date >= _GLReportRows.DateExecution.Date Then

                            If _ThisRow.HRPerson.HRPersonCostHolder.Count > 0 Then

                                For Each ItemCostHolder As HRPersonCostHolder In _ThisRow.HRPerson.HRPersonCostHolder

                                    ' Same second date check on the cost-holder entry as for
                                    ' payables.
                                    If ItemCostHolder.DateFrom.Date <= _GLReportRows.DateExecution.Date And ItemCostHolder.DateTo.Date >= _GLReportRows.DateExecution.Date Then

                                        _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                        _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                        _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                        _GLReportRowsCostHolder.CostHolder = ItemCostHolder.CostHolder
                                        _GLReportRowsCostHolder.HRPerson = _ThisRow.HRPerson
                                        _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount * (ItemCostHolder.WorkPercent / 100)
                                    End If

                                Next

                            End If

                        End If

                    Next

                Else

                    If _GLReportRows.UniqueObjects IsNot Nothing Then

                        Dim _FixedAsset As FixedAssets = _uow.FindObject(Of FixedAssets)(CriteriaOperator.Parse("UniqueObjects.Oid=?", _GLReportRows.UniqueObjects.Oid))

                        If _FixedAsset IsNot Nothing Then

                            If _FixedAsset.HRPerson_Using IsNot Nothing Then

                                If _FixedAsset.HRPerson_Using.HRPersonCostHolder.Count > 0 Then

                                    For Each ItemCostHolder As HRPersonCostHolder In _FixedAsset.HRPerson_Using.HRPersonCostHolder

                                        If ItemCostHolder.DateFrom.Date <= _GLReportRows.DateExecution.Date And ItemCostHolder.DateTo.Date >= _GLReportRows.DateExecution.Date Then

                                            _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                            _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                            _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                            _GLReportRowsCostHolder.CostHolder = ItemCostHolder.CostHolder
                                            _GLReportRowsCostHolder.HRPerson = _FixedAsset.HRPerson_Using
                                            _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                                            _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount * (ItemCostHolder.WorkPercent / 100)

                                        End If

                                    Next

                                Else

                                    _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                    _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                    _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                    'A rányomódott feltételezési értéket veszek, mivel a tovaűbbiakban egy mentett statikus dolog.
                                    _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                                    _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                                End If

                            ElseIf _FixedAsset.CostHolder_Using IsNot Nothing Then

                                'Ez arra a felhasználási helyre írja be a tényleges dolgot, ahol a mozgatso annak van megadva.
                                _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                _GLReportRowsCostHolder.CostHolder = _FixedAsset.CostHolder_Using
                                _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                                _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                            Else
                                _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                'Itt is ez kell, nem ha budapest sori-sori
                                _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                                _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                                _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                            End If


                        Else

                            Dim _HRPerson As HRPerson = _uow.FindObject(Of HRPerson)(CriteriaOperator.Parse("UniqueObjects.Oid=?", _GLReportRows.UniqueObjects.Oid))

                            If _HRPerson IsNot Nothing Then

                                If _HRPerson.HRPersonCostHolder.Count > 0 Then

                                    For Each ItemCostHolder As HRPersonCostHolder In _HRPerson.HRPersonCostHolder

                                        If ItemCostHolder.DateFrom.Date <= _GLReportRows.DateExecution.Date And ItemCostHolder.DateTo.Date >= _GLReportRows.DateExecution.Date Then

                                            _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                            _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                            _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                            _GLReportRowsCostHolder.CostHolder = ItemCostHolder.CostHolder
                                            _GLReportRowsCostHolder.HRPerson = _HRPerson
                                            _GLReportRowsCostHolder.FixedAssets = _FixedAsset
                                            _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount * (ItemCostHolder.WorkPercent / 100)

                                        End If

                                    Next

                                Else

                                    _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                    _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                    _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                    'A rányomódott feltételezési értéket veszek, mivel a tovaűbbiakban egy mentett statikus dolog.
                                    _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                                    _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                                End If

                            Else

                                _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                                _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                                _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                                _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                                _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount

                            End If

                        End If

                    Else

                        ' No unique object on the row: the full balance goes to the row's own cost
                        ' holder.
                        _GLReportRowsCostHolder = New GLReportRowsCostHolder(_uow)
                        _GLReportRowsCostHolder.GLReport = _GLReportRows.GLReport
                        _GLReportRowsCostHolder.GLReportRows = _GLReportRows
                        _GLReportRowsCostHolder.CostHolder = _GLReportRows.CostHolder
                        _GLReportRowsCostHolder.BallanceAmount = _GLReportRows.BallanceAmount
                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Opens the attachments for the first selected report row, looked up by its company, customer
    ''' and ConnectInfo text; a selection of at least one report row is needed. The view's object
    ''' space and frame are passed through to ViewAttachments.
    ''' </summary>
    Private Sub aViewAttachments_DTR_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewAttachments_DTR.Execute

        Dim _GLReportRows As GLReportRows = CType(View.SelectedObjects(0), GLReportRows)

        Dim _CustomersFrom As CustomersFrom = _GLReportRows.CustomersFrom
        Dim _Customers As Customers = _GLReportRows.Customers
        Dim _ConnectInfo As String = _GLReportRows.ConnectInfo

        ViewAttachments.ViewAttachments(CType(Me.View.ObjectSpace, XPObjectSpace), Me.Frame, _CustomersFrom, _Customers, _ConnectInfo, "", Nothing)

    End Sub

    ''' <summary>
    ''' Opens the registry entry behind the first selected report row, using the same company,
    ''' customer and ConnectInfo values and the action's event arguments.
    ''' </summary>
    Private Sub aViewRegistry_DTR_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewRegistry_DTR.Execute

        Dim _GLReportRows As GLReportRows = CType(View.SelectedObjects(0), GLReportRows)

        Dim _CustomersFrom As CustomersFrom = _GLReportRows.CustomersFrom
        Dim _Customers As Customers = _GLReportRows.Customers
        Dim _ConnectInfo As String = _GLReportRows.ConnectInfo

        ViewRegistry.ViewRegistry(CType(Me.View.ObjectSpace, XPObjectSpace), Application, e, _CustomersFrom, _Customers, _ConnectInfo)

    End Sub

    ''' <summary>
    ''' Prepares the bulk re-coding popup. A new GLRowsCheck is created in a separate object space,
    ''' apart from the view's data, and its ChartOfAccountsYear is preset from the selected row so
    ''' the account pickers start in the right year.
    ''' </summary>
    Private Sub aGLDTRChangeParam_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aGLDTRChangeParam.CustomizePopupWindowParams

        Dim _ObjectSpaceChangePar As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _nGLRowsCheck As GLRowsCheck = _ObjectSpaceChangePar.CreateObject(Of GLRowsCheck)()

        Dim _GLReportRows As GLReportRows = TryCast(View.SelectedObjects(0), GLReportRows)

        If _GLReportRows IsNot Nothing Then

            If _GLReportRows.GLRows IsNot Nothing Then

                ' Uses the year of the ledger header behind the first selected row: a header dated
                ' in year N picks the ChartOfAccountsYear whose AccountYear is N, and with no such
                ' record the field stays empty.
                _nGLRowsCheck.ChartOfAccountsYear = _ObjectSpaceChangePar.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", _GLReportRows.GLRows.GLHeader.DateExecution.Year))

            Else

                ' No ledger row behind the selection: the current year is taken from the database
                ' server clock.
                _nGLRowsCheck.ChartOfAccountsYear = _ObjectSpaceChangePar.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", GeneralFunction.GetSQLTime(_ObjectSpaceChangePar.Session).Year))

            End If

        Else

            ' First selected object is not a report row: the same current-year default applies.
            _nGLRowsCheck.ChartOfAccountsYear = _ObjectSpaceChangePar.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", GeneralFunction.GetSQLTime(_ObjectSpaceChangePar.Session).Year))

        End If

        ' The popup shows the check object in GLRowsCheck_DetailView, inside the object space
        ' created above.
        e.View = Application.CreateDetailView(_ObjectSpaceChangePar, "GLRowsCheck_DetailView", False, _nGLRowsCheck)

    End Sub

    ''' <summary>
    ''' Writes the values chosen in the popup onto every selected report row, its ledger row, and
    ''' the source line that ledger row points to.
    ''' </summary>
    Private Sub aGLDTRChangeParam_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aGLDTRChangeParam.Execute

        ' Persistence validation is off during the run and switched back on in Finally, also when
        ' a check below throws.
        Me.Frame.GetController(Of Validation.PersistenceValidationController).Active.SetItemValue("", False)
        Try

        ' Changes go into the view's own object space, which is committed in batches below.
        Dim _ObjSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ' The check object filled in the popup; its reference fields hold objects of the popup's
        ' object space.
        Dim _NewGLRowsCheck As GLRowsCheck = TryCast(e.PopupWindow.View.SelectedObjects(0), GLRowsCheck)
        Dim _GLRows As GLRows
        Dim _GLReportRows As GLReportRows


        'Megakarom nézni, hogy az egesz teljesen megváltozik, vagy nem áll rendelkezésre a szükséges információ

        Dim _Controlling As Controlling
        Dim _JobNumberObjects As JobNumberObjects
        Dim _CostHolder As CostHolder
        Dim _CostPlace As CostPlace
        Dim _UniqueObjects As UniqueObjects
        Dim _Counter As Int64 = 0


        ' Each chosen value is re-fetched by Oid into the view's object space, because the popup's
        ' objects belong to another session and cannot be assigned across sessions; the True
        ' argument lets FindObject see uncommitted objects of that space too. A field left empty
        ' gives Nothing, and that property is then left unchanged on every row.
        If _NewGLRowsCheck.Controlling IsNot Nothing Then
            _Controlling = _ObjSpace.FindObject(Of Controlling)(CriteriaOperator.Parse("Oid=?", _NewGLRowsCheck.Controlling.Oid), True)
            'Csak a gyermekeket
            If _Controlling.Children.Count > 0 Then
                ' Only a Controlling without children may be assigned; choosing one with children
                ' stops the run before any row changes.
                Throw New Exception(String.Format("Nem gyermekobjektum. <<{0}>> Csak gyermekobjektum választható ki !", _Controlling.Name))
            End If
        Else
            _Controlling = Nothing
        End If

        ' Job number, cost holder, cost place and unique object follow the same re-fetch pattern,
        ' with no check on children.
        If _NewGLRowsCheck.JobNumberObjects IsNot Nothing Then
            _JobNumberObjects = _ObjSpace.FindObject(Of JobNumberObjects)(CriteriaOperator.Parse("Oid=?", _NewGLRowsCheck.JobNumberObjects.Oid), True)
        Else
            _JobNumberObjects = Nothing
        End If

        If _NewGLRowsCheck.CostHolder IsNot Nothing Then
            _CostHolder = _ObjSpace.FindObject(Of CostHolder)(CriteriaOperator.Parse("Oid=?", _NewGLRowsCheck.CostHolder.Oid), True)
        Else
            _CostHolder = Nothing
        End If

        If _NewGLRowsCheck.CostPlace IsNot Nothing Then
            _CostPlace = _ObjSpace.FindObject(Of CostPlace)(CriteriaOperator.Parse("Oid=?", _NewGLRowsCheck.CostPlace.Oid), True)
        Else
            _CostPlace = Nothing
        End If

        If _NewGLRowsCheck.UniqueObjects IsNot Nothing Then
            _UniqueObjects = _ObjSpace.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Oid=?", _NewGLRowsCheck.UniqueObjects.Oid), True)
        Else
            _UniqueObjects = Nothing
        End If

        Dim _DebitChartOfAccounts As ChartOfAccounts
        Dim _CreditChartOfAccounts As ChartOfAccounts

        If _NewGLRowsCheck.DebitChartOfAccounts IsNot Nothing Then
            _DebitChartOfAccounts = _ObjSpace.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("Oid=?", _NewGLRowsCheck.DebitChartOfAccounts.Oid), True)
        Else
            _DebitChartOfAccounts = Nothing
        End If

        If _NewGLRowsCheck.CreditChartOfAccounts IsNot Nothing Then
            _CreditChartOfAccounts = _ObjSpace.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("Oid=?", _NewGLRowsCheck.CreditChartOfAccounts.Oid), True)
        Else
            _CreditChartOfAccounts = Nothing
        End If

        ' Choosing the same account on the debit and credit side stops the run with an exception
        ' before any row is touched.
        If _DebitChartOfAccounts IsNot Nothing And _CreditChartOfAccounts IsNot Nothing Then
            If _DebitChartOfAccounts.Oid = _CreditChartOfAccounts.Oid Then
                Throw New Exception("*A tartozik és a követel számlaszám NEM lehet azonos !")
            End If
        End If

        ' Progress runs over the selection; each selected object must be a GLReportRows, since the
        ' loop variable is typed that way.
        Dim _maxCounter As Int64 = Me.View.SelectedObjects.Count

        RaiseEvent InitWork(1, 1, _maxCounter)

        For Each _GLReportRows In Me.View.SelectedObjects

            _Counter += 1

            RaiseEvent DoWork()

            _GLRows = _GLReportRows.GLRows

            ' Report rows without a ledger row, built from registry or invoice lines, are skipped
            ' but still counted for the batch commits.
            If _GLRows IsNot Nothing Then

                ' A chosen value is written to the ledger row, to the report row, and to the
                ' registry financial-controlling line or invoice row behind the ledger row when it
                ' has one; each such source line is saved at once so it joins the same commit.
                If _Controlling IsNot Nothing Then
                    _GLRows.Controlling = _Controlling
                    _GLReportRows.Controlling = _Controlling

                    If _GLRows.RegistryRowsFinancialControlling IsNot Nothing Then
                        _GLRows.RegistryRowsFinancialControlling.Controlling = _Controlling
                        _GLRows.RegistryRowsFinancialControlling.Save()
                    End If

                    If _GLRows.InvoiceRows IsNot Nothing Then
                        _GLRows.InvoiceRows.Controlling = _Controlling
                        _GLRows.InvoiceRows.Save()
                    End If

                End If

                If _JobNumberObjects IsNot Nothing Then
                    _GLRows.JobNumberObjects = _JobNumberObjects
                    _GLReportRows.JobNumberObjects = _JobNumberObjects

                    If _GLRows.RegistryRowsFinancialControlling IsNot Nothing Then
                        _GLRows.RegistryRowsFinancialControlling.JobNumberObjects = _JobNumberObjects
                        _GLRows.RegistryRowsFinancialControlling.Save()
                    End If

                    If _GLRows.InvoiceRows IsNot Nothing Then
                        _GLRows.InvoiceRows.JobNumberObjects = _JobNumberObjects
                        _GLRows.InvoiceRows.Save()
                    End If

                End If

                If _CostHolder IsNot Nothing Then
                    _GLRows.CostHolder = _CostHolder
                    _GLReportRows.CostHolder = _CostHolder

                    If _GLRows.RegistryRowsFinancialControlling IsNot Nothing Then
                        _GLRows.RegistryRowsFinancialControlling.CostHolder = _CostHolder
                        _GLRows.RegistryRowsFinancialControlling.Save()
                    End If

                    If _GLRows.InvoiceRows IsNot Nothing Then
                        _GLRows.InvoiceRows.CostHolder = _CostHolder
                        _GLRows.InvoiceRows.Save()
                    End If

                End If

                If _CostPlace IsNot Nothing Then
                    _GLRows.CostPlace = _CostPlace
                    _GLReportRows.CostPlace = _CostPlace

                    If _GLRows.RegistryRowsFinancialControlling IsNot Nothing Then
                        _GLRows.RegistryRowsFinancialControlling.CostPlace = _CostPlace
                        _GLRows.RegistryRowsFinancialControlling.Save()
                    End If

                    If _GLRows.InvoiceRows IsNot Nothing Then
                        _GLRows.InvoiceRows.CostPlace = _CostPlace
                        _GLRows.InvoiceRows.Save()
                    End If

                End If

                ' The unique object is written to the ledger row only; the report row and the
                ' source lines keep theirs.
                If _UniqueObjects IsNot Nothing Then
                    _GLRows.UniqueObjects = _UniqueObjects
                End If

                ' Saving marks the ledger row for the next commit; the report row changes sit in
                ' the same object space.
                _GLRows.Save()

            End If


            ' Commits every 100 rows: 250 selected rows give commits at 100 and 200, and the
            ' commit after the loop stores the last 50.
            If _Counter Mod 100 = 0 Then
                _ObjSpace.CommitChanges()
            End If

        Next

        ' Stores the rows after the last multiple of 100.
        _ObjSpace.CommitChanges()

        RaiseEvent FinalWork()


        ' When this list sits in a nested frame, the object space of the frame's view is refreshed
        ' so the displayed rows are read again after the commits.
        Dim nestFrame As NestedFrame = TryCast(Frame, NestedFrame)

        If nestFrame IsNot Nothing Then
            Dim myview As DevExpress.ExpressApp.View = nestFrame.View
            myview.ObjectSpace.Refresh()
        End If

        Finally
            Me.Frame.GetController(Of Validation.PersistenceValidationController).Active.SetItemValue("", True)
        End Try

    End Sub

    ''' <summary>
    ''' Company picker: lists every CustomersFrom record in a fresh object space through the
    ''' CustomersFrom_ListView_Select view.
    ''' </summary>
    Private Sub aSelectCustomersFrom_DTR_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aSelectCustomersFrom_DTR.CustomizePopupWindowParams

        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim ObjectSpace As XPObjectSpace = TryCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _CollectionSource = New CollectionSource(ObjectSpace, GetType(CustomersFrom))
        e.View = Application.CreateListView("CustomersFrom_ListView_Select", _CollectionSource, False)


    End Sub

    Private Sub aSelectCustomersFrom_DTR_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aSelectCustomersFrom_DTR.Execute

        ' Adds one GLReportCustomersFrom link per company picked in the popup to the report that
        ' is master of this list; the cast expects the list to be a detail collection with a
        ' PropertyCollectionSource.
        Dim _GLReport As GLReport = CType(CType(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject
        Dim _ObjSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ' Links are created in a separate unit of work on the view's data layer and committed
        ' there, so the view's object space has to be refreshed afterwards to show them.
        Dim _Uow As UnitOfWork = New UnitOfWork(_ObjSpace.Session.DataLayer)

        ' A list without a master report leaves without creating anything.
        If _GLReport Is Nothing Then
            Exit Sub
        End If

        ' Nothing picked: nothing is created, but the refresh below still runs.
        If e.PopupWindow.View.SelectedObjects.Count > 0 Then

            For Each SelectedRowsFromUser As CustomersFrom In e.PopupWindow.View.SelectedObjects

                Dim _GLReportCustomersFrom As GLReportCustomersFrom = New GLReportCustomersFrom(_Uow)
                ' Report and company are reloaded by Oid into the unit of work, since objects of
                ' the view's and the popup's sessions cannot be linked in it. Picking a company
                ' that is already linked adds a second link, and the OR chain built from this list
                ' then repeats that term.
                _GLReportCustomersFrom.GLReport = _Uow.GetObjectByKey(Of GLReport)(_GLReport.Oid)
                _GLReportCustomersFrom.CustomersFrom = _Uow.GetObjectByKey(Of CustomersFrom)(SelectedRowsFromUser.Oid)

            Next

            ' One commit for all picked companies, so the links are stored together.
            _Uow.CommitChanges()

        End If


        'Test
        Dim nestFrame As NestedFrame = TryCast(Frame, NestedFrame)

        ' Re-reads the nested view's object space so the new links appear.
        If nestFrame IsNot Nothing Then
            Dim myview As DevExpress.ExpressApp.View = nestFrame.View
            myview.ObjectSpace.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Account picker over chart-of-accounts entries in a fresh object space.
    ''' </summary>
    Private Sub aSelectChartOfAccounts_DTR_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aSelectChartOfAccounts_DTR.CustomizePopupWindowParams

        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim ObjectSpace As XPObjectSpace = TryCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _CollectionSource = New CollectionSource(ObjectSpace, GetType(ChartOfAccounts))

        ' Criteria changes are bracketed by BeginUpdateCriteria and EndUpdateCriteria so the
        ' collection applies them once; clearing first leaves 'First' as the only filter.
        _CollectionSource.BeginUpdateCriteria()
        _CollectionSource.Criteria.Clear()
        ' Year(Now) reads the local clock, unlike the re-coding popup, which takes the current
        ' year from the database server.
        _CollectionSource.Criteria("First") = CriteriaOperator.Parse("AccountYear=?", Year(Now))
        _CollectionSource.EndUpdateCriteria()

        e.View = Application.CreateListView("ChartOfAccounts_ListView_Select", _CollectionSource, False)

    End Sub

    Private Sub aSelectChartOfAccounts_DTR_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aSelectChartOfAccounts_DTR.Execute

        ' Adds one GLReportChartOfAccounts entry per picked account to the master report, under
        ' the same list and master rules as the company picker.
        Dim _GLReport As GLReport = CType(CType(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject
        Dim _ObjSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _Uow As UnitOfWork = New UnitOfWork(_ObjSpace.Session.DataLayer)

        If _GLReport Is Nothing Then
            Exit Sub
        End If

        If e.PopupWindow.View.SelectedObjects.Count > 0 Then

            For Each SelectedRowsFromUser As ChartOfAccounts In e.PopupWindow.View.SelectedObjects

                Dim _GLReportChartOfAccounts As GLReportChartOfAccounts = New GLReportChartOfAccounts(_Uow)
                ' The report is reloaded by Oid into the unit of work, as in the company picker.
                _GLReportChartOfAccounts.GLReport = _Uow.GetObjectByKey(Of GLReport)(_GLReport.Oid)

                'Létrehozni megfelelő helyen a memóriaobjektumot kell feltétlenül ami tartalmársza a heléyes adatokat, megszünteti ezzel a gond.
                _GLReportChartOfAccounts.AccountNumber = SelectedRowsFromUser.AccountNumber
                ' Account number and name are copied as text rather than linked, so the entry
                ' keeps these values if the account is renamed later; generation uses the stored
                ' number as a like-prefix on both debit and credit accounts.
                _GLReportChartOfAccounts.ShortName = SelectedRowsFromUser.Name

            Next

            ' One commit for all picked accounts.
            _Uow.CommitChanges()

        End If

        'Test
        Dim nestFrame As NestedFrame = TryCast(Frame, NestedFrame)

        ' Re-reads the nested view's object space so the new entries appear.
        If nestFrame IsNot Nothing Then
            Dim myview As DevExpress.ExpressApp.View = nestFrame.View
            myview.ObjectSpace.Refresh()
        End If
    End Sub

End Class

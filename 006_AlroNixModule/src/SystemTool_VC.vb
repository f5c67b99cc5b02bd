' Copies reference data between two databases whose connection settings live on the selected
' SystemTool record, and exports object keys to a text file. Each copy action builds a source and
' a target connection string with GetConnectionString, opens one XPO Session per database, and
' reads through a UnitOfWork on the source. It creates fresh objects in a target UnitOfWork and
' commits them. The VAT, CostHolder, Controlling and CustomersGLParameters copies then overwrite
' each new row's generated Oid with the source Oid through raw SQL, so later rows can resolve
' references to it by key. Progress is reported through the InitWork, DoWork and FinalWork events,
' which every action raises in that order.
Imports System
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Utils
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB.Helpers

Partial Public Class SystemTool_VC
    Inherits ViewController


    ''' <summary>
    ''' Raised at the start of each copy phase with minimum 1, step 1 and maximum equal to the
    ''' number of rows the phase will walk, so a subscriber can size a progress display before any
    ''' DoWork arrives.
    ''' </summary>
    Public Delegate Sub InitWorkEventHandler(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long) ' typisierter Delegate
    Public Event InitWork As InitWorkEventHandler

    ''' <summary>
    ''' Raised once per walked row. In the chart-of-accounts copy it fires for skipped duplicates
    ''' too, but in the workflow copy it fires only for rows marked NeedToCopy, so there the count
    ''' can stay below the InitWork maximum.
    ''' </summary>
    Public Delegate Sub DoWorkEventHandler()
    Public Event DoWork As DoWorkEventHandler

    ''' <summary>
    ''' Raised after each phase and again from every Finally block, so subscribers can receive it
    ''' more than once per action: a successful chart-of-accounts copy raises it three times, the
    ''' other successful copies twice, and a failed or unconnected run once.
    ''' </summary>
    Public Delegate Sub FinalWorkEventHandler()
    Public Event FinalWork As FinalWorkEventHandler

    ''' <summary>
    ''' RegisterActions hands the actions held in the components container to the XAF controller,
    ''' which is what binds them to the Handles clauses below.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Register the actions of this controller in the Platform Agnostic Modules.
        RegisterActions(components)
    End Sub

    Private Sub aSystemTool_ConnectionValidator_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aSystemTool_ConnectionValidator.Execute

    End Sub

    ''' <summary>
    ''' Creates a separate object space and a new CopyChartOfAccounts_PopUp in its session, then
    ''' shows it in the named detail view; the Execute handler reads the source and target years
    ''' back from that object.
    ''' </summary>
    Private Sub aSystemTool_CopyChartOfAccounts_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aSystemTool_CopyChartOfAccounts.CustomizePopupWindowParams
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim pos As New CopyChartOfAccounts_PopUp(_ObjectSpace.Session)
        e.View = Application.CreateDetailView(_ObjectSpace, "CopyChartOfAccounts_PopUp_DetailView", False, pos)
    End Sub
    ''' <summary>
    ''' Runs in two phases against the target database. First it copies every source account of the
    ''' chosen year whose AccountNumber is not yet present in the target year, always with Parent
    ''' cleared. Then it rebuilds the hierarchy in the target with RecursiveSetParent, which matches
    ''' parents by account-number prefix rather than by the source Parent link.
    ''' </summary>
    Private Sub aSystemTool_CopyChartOfAccounts_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aSystemTool_CopyChartOfAccounts.Execute
        Dim _UnitOfWork_Actual As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)


        ' ActualYear->SystemTool
        Dim _ActualSystemTool As SystemTool = TryCast(View.SelectedObjects(0), SystemTool)

        ' Slave_ObjectSpace_CopyChartOfAccounts_PopUp -> read directly from the popup view
        Dim _Master_CopyChartOfAccounts_PopUp As CopyChartOfAccounts_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), CopyChartOfAccounts_PopUp)

        '-------------------------------
        ' Másolás az új évre
        '-------------------------------
        Dim _XpoSession_From As New Session
        Dim _XpoSession_To As New Session
        ' Type 0 reads the From settings and type 1 the To settings; an SQL type outside the three
        ' handled cases leaves an empty connection string.
        _XpoSession_From.ConnectionString = GetConnectionString(0, _ActualSystemTool)
        _XpoSession_To.ConnectionString = GetConnectionString(1, _ActualSystemTool)


        ' Any exception in either phase ends up in the message box below. Commits already made
        ' stay in the target database, because each phase commits on its own.
        Try
            _XpoSession_From.Connect()
            ' If either connection does not come up, nothing is copied and only the Finally block
            ' runs.
            If _XpoSession_From.IsConnected = True Then

                _XpoSession_To.Connect()
                If _XpoSession_To.IsConnected = True Then


                    ' UnitOfWork-ok létrehozása a két adatbázishoz
                    Dim _uow_From As New UnitOfWork(_XpoSession_From.DataLayer)
                    ' Each database gets its own UnitOfWork. Objects from one cannot be assigned
                    ' into the other, which is why every value below is copied field by field.
                    Dim _uow_To As New UnitOfWork(_XpoSession_To.DataLayer)

                    ' Selects the source accounts whose AccountYear equals the year chosen in the
                    ' popup.
                    Dim _XPCollection_From As New XPCollection(Of ChartOfAccounts)(_uow_From, CriteriaOperator.Parse("AccountYear=?", _Master_CopyChartOfAccounts_PopUp.ChartOfAccountsYear_From))
                    Dim _ChartOfAccountsYear_From As ChartOfAccountsYear = _uow_From.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", _Master_CopyChartOfAccounts_PopUp.ChartOfAccountsYear_From))
                    ' Looks up the target year record by the year typed in the popup; when it is
                    ' missing it is created and committed at once, before any account refers to
                    ' that year.
                    Dim _ChartOfAccountsYear_To As ChartOfAccountsYear = _uow_To.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", _Master_CopyChartOfAccounts_PopUp.ChartOfAccountsYear_To))


                    If _ChartOfAccountsYear_To Is Nothing Then
                        _ChartOfAccountsYear_To = New ChartOfAccountsYear(_uow_To)
                        With _ChartOfAccountsYear_To
                            .AccountYear = _Master_CopyChartOfAccounts_PopUp.ChartOfAccountsYear_To
                        End With
                        _uow_To.CommitChanges()
                    End If
                    ' Holds the accounts already in the target year. The copy below compares
                    ' against this list and does not reload it, so accounts added in this run are
                    ' not counted in it.
                    Dim _XPCollection_To_Existing As New XPCollection(Of ChartOfAccounts)(_uow_To, CriteriaOperator.Parse("AccountYear=?", _ChartOfAccountsYear_To.AccountYear))

                    ' The progress maximum is the number of source accounts, and both branches
                    ' below raise DoWork once per source account.
                    RaiseEvent InitWork(1, 1, _XPCollection_From.Count)

                    ' An empty target year takes the fast path and copies every account. Otherwise
                    ' each source account is checked with IsExistChartOfAccounts, a linear scan:
                    ' 500 source accounts against 400 existing ones make up to 200,000
                    ' comparisons.
                    If _XPCollection_To_Existing.Count = 0 Then

                        For Each row As ChartOfAccounts In _XPCollection_From
                            Dim _ChartOfAccounts_New As New ChartOfAccounts(_uow_To)
                            With _ChartOfAccounts_New
                                .Name = row.Name
                                ' Parent is left empty because the source parent lives in the
                                ' other session; the second phase derives it again from the
                                ' account number.
                                .Parent = Nothing
                                .AccountNumber = row.AccountNumber
                                .AccountYear = _ChartOfAccountsYear_To.AccountYear
                            End With
                            RaiseEvent DoWork()
                        Next
                    Else
                        For Each row As ChartOfAccounts In _XPCollection_From
                            If IsExistChartOfAccounts(row.AccountNumber, _XPCollection_To_Existing) = False Then
                                Dim _ChartOfAccounts_New As New ChartOfAccounts(_uow_To)
                                With _ChartOfAccounts_New
                                    .Name = row.Name
                                    .Parent = Nothing
                                    .AccountNumber = row.AccountNumber
                                    .AccountYear = _ChartOfAccountsYear_To.AccountYear
                                End With
                            End If
                            RaiseEvent DoWork()
                        Next
                    End If
                    ' All new accounts of the first phase are saved in this single commit.
                    _uow_To.CommitChanges()
                    RaiseEvent FinalWork()

                    '-------------------------------
                    ' Most jön az összekapcsolgatás
                    '-------------------------------

                    Dim _XPCollection_To As New XPCollection(Of ChartOfAccounts)(_uow_To, CriteriaOperator.Parse("AccountYear=?", _ChartOfAccountsYear_To.AccountYear))

                    ' This collection contains every account of the target year, including those
                    ' that existed before the copy, so RecursiveSetParent also reassigns the
                    ' Parent of pre-existing accounts whenever a prefix account is found.
                    RaiseEvent InitWork(1, 1, _XPCollection_To.Count)

                    For Each row As ChartOfAccounts In _XPCollection_To
                        ' Each account walks up its own number to find its nearest existing
                        ' prefix; RecursiveSetParent commits each link it sets.
                        RecursiveSetParent(_uow_To, _ChartOfAccountsYear_To.AccountYear, row.AccountNumber, row)
                        RaiseEvent DoWork()
                    Next
                    _uow_To.CommitChanges()
                    RaiseEvent FinalWork()

                End If
            End If
        Catch ex As Exception
            ' Shows only the message text; the exception is not rethrown, so the action ends
            ' normally after the Finally block.
            MsgBox(ex.Message)
        Finally
            ' Disconnects only the sessions that actually connected, so a failed Connect does not
            ' cause a second error here.
            If _XpoSession_From.IsConnected = True Then _XpoSession_From.Disconnect()
            If _XpoSession_To.IsConnected = True Then _XpoSession_To.Disconnect()

            RaiseEvent FinalWork()
        End Try

    End Sub

    ''' <summary>
    ''' Builds a provider-specific connection string from the server, user, password and database of
    ''' one side. _Type 0 selects the From fields and 1 the To fields. Any other _Type, or an SQL
    ''' type not listed, returns the initial empty string, and the Session then fails to connect.
    ''' </summary>
    Private Function GetConnectionString(_Type As Integer, _SystemTool As SystemTool) As String
        Dim _ConnectionString = ""

        If _Type = 0 Then
            ' FROM
            Select Case _SystemTool.SQLType_From
                Case eSQLType.MSSQL
                    _ConnectionString = DevExpress.Xpo.DB.MSSqlConnectionProvider.GetConnectionString(_SystemTool.SQLServer_From, _SystemTool.SQLUser_From, _SystemTool.SQLPassword_From, _SystemTool.SQLDatabase_From)
                Case eSQLType.MySQL
                    _ConnectionString = DevExpress.Xpo.DB.MySqlConnectionProvider.GetConnectionString(_SystemTool.SQLServer_From, _SystemTool.SQLUser_From, _SystemTool.SQLPassword_From, _SystemTool.SQLDatabase_From)
                Case eSQLType.PostgreSQL
                    _ConnectionString = DevExpress.Xpo.DB.PostgreSqlConnectionProvider.GetConnectionString(_SystemTool.SQLServer_From, _SystemTool.SQLUser_From, _SystemTool.SQLPassword_From, _SystemTool.SQLDatabase_From)
            End Select
        ElseIf _Type = 1 Then
            ' TO
            Select Case _SystemTool.SQLType_To
                Case eSQLType.MSSQL
                    _ConnectionString = DevExpress.Xpo.DB.MSSqlConnectionProvider.GetConnectionString(_SystemTool.SQLServer_To, _SystemTool.SQLUser_To, _SystemTool.SQLPassword_To, _SystemTool.SQLDatabase_To)
                Case eSQLType.MySQL
                    _ConnectionString = DevExpress.Xpo.DB.MySqlConnectionProvider.GetConnectionString(_SystemTool.SQLServer_To, _SystemTool.SQLUser_To, _SystemTool.SQLPassword_To, _SystemTool.SQLDatabase_To)
                Case eSQLType.PostgreSQL
                    _ConnectionString = DevExpress.Xpo.DB.PostgreSqlConnectionProvider.GetConnectionString(_SystemTool.SQLServer_To, _SystemTool.SQLUser_To, _SystemTool.SQLPassword_To, _SystemTool.SQLDatabase_To)
            End Select
        End If

        Return _ConnectionString
    End Function
    ''' <summary>
    ''' Finds the nearest existing ancestor by shortening the account number one character at a
    ''' time. For "3811" it drops the last character to get "381"; if no account "381" exists in
    ''' that year it tries "38", and if that exists, "38" becomes the Parent and is committed. A
    ''' single-character number shortens to "" and exits without changing Parent.
    ''' </summary>
    Private Sub RecursiveSetParent(_uow As UnitOfWork, _Year As Long, _AccountNumber As String, _ChartOfAccount_Set As ChartOfAccounts)

        Dim _NewAccountNumber As String
        ' Mid keeps all but the last character, and the trims strip spaces at both ends. An empty
        ' or Nothing account number gives a length of -1, which Mid rejects with an exception.
        _NewAccountNumber = LTrim(RTrim(Mid(_AccountNumber, 1, Len(_AccountNumber) - 1)))
        If _NewAccountNumber = "" Then
            Exit Sub
        Else
            ' Searches only within the same year, so a prefix account from another year never
            ' becomes a parent.
            Dim _ChartOfAccount_Structure As ChartOfAccounts = _uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountYear=? and AccountNumber=?", _Year, _NewAccountNumber))
            If _ChartOfAccount_Structure Is Nothing Then
                RecursiveSetParent(_uow, _Year, _NewAccountNumber, _ChartOfAccount_Set)
            Else
                _ChartOfAccount_Set.Parent = _ChartOfAccount_Structure
                ' Commits after every link, so each found parent is persisted separately rather
                ' than in one batch.
                _uow.CommitChanges()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies every VAT row from source to target. The two account references are resolved in the
    ''' target by the source accounts' Oids, so they only resolve when the target holds accounts
    ''' with those same keys. The new VAT row is then re-keyed to the source Oid.
    ''' </summary>
    Private Sub aSystemTool_CopyVAT_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aSystemTool_CopyVAT.Execute
        Dim _UnitOfWork_Actual As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)


        ' ActualYear
        Dim _ActualSystemTool As SystemTool = TryCast(View.SelectedObjects(0), SystemTool)

        '-------------------------------
        ' Másolás az új évre
        '-------------------------------
        Dim _XPCollection_VAT_From As XPCollection(Of VAT)
        Dim _XpoSession_From As New Session
        Dim _XpoSession_To As New Session
        _XpoSession_From.ConnectionString = GetConnectionString(0, _ActualSystemTool)
        _XpoSession_To.ConnectionString = GetConnectionString(1, _ActualSystemTool)
        Try
            _XpoSession_From.Connect()
            If _XpoSession_From.IsConnected = True Then

                _XpoSession_To.Connect()
                If _XpoSession_To.IsConnected = True Then

                    ' UnitOfWork-ok létrehozása a két adatbázishoz
                    Dim _uow_From As New UnitOfWork(_XpoSession_From.DataLayer)
                    Dim _uow_To As New UnitOfWork(_XpoSession_To.DataLayer)

                    ' The criteria 1=1 matches every row, so the whole VAT table is copied with no
                    ' year filter.
                    _XPCollection_VAT_From = New XPCollection(Of VAT)(_uow_From, CriteriaOperator.Parse("1=1"))

                    ' The progress maximum is the number of source VAT rows, and each copied row
                    ' raises DoWork once.
                    RaiseEvent InitWork(1, 1, _XPCollection_VAT_From.Count)

                    For Each row_VAT_From As VAT In _XPCollection_VAT_From

                        Dim _VAT_To As New VAT(_uow_To)
                        With _VAT_To
                            .ShortName = row_VAT_From.ShortName
                            .Description = row_VAT_From.Description
                            .KeyValue = row_VAT_From.KeyValue
                            ' A VAT whose ChartOfAccountsOut or ChartOfAccountsIn is Nothing fails
                            ' on .Oid here. The loop then stops at that row, and the rows
                            ' committed before it remain.
                            .ChartOfAccountsOut = _uow_To.GetObjectByKey(Of ChartOfAccounts)(row_VAT_From.ChartOfAccountsOut.Oid)
                            .ChartOfAccountsIn = _uow_To.GetObjectByKey(Of ChartOfAccounts)(row_VAT_From.ChartOfAccountsIn.Oid)
                            .ClaimState = row_VAT_From.ClaimState
                            .Active = row_VAT_From.Active
                            .InversState = row_VAT_From.InversState
                            .InversKeyValue = row_VAT_From.InversKeyValue
                            .DefaultForBusinnes = row_VAT_From.DefaultForBusinnes
                            .DefaultForExternalEUNoVAT = row_VAT_From.DefaultForExternalEUNoVAT
                            .DefaultForExternalOther = row_VAT_From.DefaultForExternalOther
                            .DefaultForInversVAT = row_VAT_From.DefaultForInversVAT
                        End With

                        ' Commits each row on its own so that it exists in the table, with its
                        ' generated Oid, before the raw UPDATE below replaces that Oid.
                        _uow_To.CommitChanges()
                        ' -------------------------------------
                        ' Másolt Oid edit

                        Select Case _ActualSystemTool.SQLType_To
                            ' MSSQL and MySQL accept the unquoted names. The PostgreSQL branch
                            ' quotes table and column names, because PostgreSQL folds unquoted
                            ' identifiers to lower case and would otherwise not match mixed-case
                            ' names.
                            Case eSQLType.MSSQL
                                _uow_To.ExecuteNonQuery("UPDATE VAT SET Oid='" & row_VAT_From.Oid.ToString & "' WHERE Oid='" & _VAT_To.Oid.ToString & "'")
                            Case eSQLType.MySQL
                                _uow_To.ExecuteNonQuery("UPDATE VAT SET Oid='" & row_VAT_From.Oid.ToString & "' WHERE Oid='" & _VAT_To.Oid.ToString & "'")
                            Case eSQLType.PostgreSQL
                                _uow_To.ExecuteNonQuery("UPDATE ""VAT"" SET ""Oid""='" & row_VAT_From.Oid.ToString & "' WHERE ""Oid""='" & _VAT_To.Oid.ToString & "'")
                        End Select

                        RaiseEvent DoWork()
                    Next

                    RaiseEvent FinalWork()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If _XpoSession_From.IsConnected = True Then _XpoSession_From.Disconnect()
            If _XpoSession_To.IsConnected = True Then _XpoSession_To.Disconnect()

            RaiseEvent FinalWork()
        End Try
    End Sub
    ''' <summary>
    ''' Copies every CostHolder and re-keys each new row to its source Oid. A Parent link is
    ''' resolved in the target by the parent's source Oid, so it is found only if that parent was
    ''' copied and re-keyed earlier in this loop, or already existed there with that key.
    ''' </summary>
    Private Sub aSystemTool_CopyCostHolder_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aSystemTool_CopyCostHolder.Execute
        Dim _UnitOfWork_Actual As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)


        ' ActualYear
        Dim _ActualSystemTool As SystemTool = TryCast(View.SelectedObjects(0), SystemTool)

        '-------------------------------
        ' Másolás az új évre
        '-------------------------------
        Dim _XPCollection_CostHolder_From As XPCollection(Of CostHolder)
        Dim _XpoSession_From As New Session
        Dim _XpoSession_To As New Session
        _XpoSession_From.ConnectionString = GetConnectionString(0, _ActualSystemTool)
        _XpoSession_To.ConnectionString = GetConnectionString(1, _ActualSystemTool)
        Try
            _XpoSession_From.Connect()
            If _XpoSession_From.IsConnected = True Then

                _XpoSession_To.Connect()
                If _XpoSession_To.IsConnected = True Then

                    ' UnitOfWork-ok létrehozása a két adatbázishoz
                    Dim _uow_From As New UnitOfWork(_XpoSession_From.DataLayer)
                    Dim _uow_To As New UnitOfWork(_XpoSession_To.DataLayer)

                    _XPCollection_CostHolder_From = New XPCollection(Of CostHolder)(_uow_From, CriteriaOperator.Parse("1=1"))

                    RaiseEvent InitWork(1, 1, _XPCollection_CostHolder_From.Count)

                    For Each row_CostHolder_From As CostHolder In _XPCollection_CostHolder_From

                        Dim _CostHolder_To As New CostHolder(_uow_To)
                        With _CostHolder_To
                            .Name = row_CostHolder_From.Name
                            If row_CostHolder_From.Parent IsNot Nothing Then
                                ' This lookup returns the same parent object from the source, so
                                ' its Oid equals row_CostHolder_From.Parent.Oid. That key is what
                                ' the target search below relies on.
                                Dim row_CostHolder_Parent = _uow_From.FindObject(Of CostHolder)(CriteriaOperator.Parse("Oid=?", row_CostHolder_From.Parent.Oid))
                                .Parent = _uow_To.GetObjectByKey(Of CostHolder)(row_CostHolder_Parent.Oid)
                            End If
                        End With

                        ' Commits the row before re-keying, because the UPDATE statements act on
                        ' the stored row that has the generated Oid.
                        _uow_To.CommitChanges()
                        ' -------------------------------------
                        ' Másolt Oid edit

                        Select Case _ActualSystemTool.SQLType_To
                            ' The row with the generated Oid is re-keyed in both HCategory and
                            ' CostHolder. Constraint checking is switched off on both tables
                            ' first, so changing a key that other rows may reference is not
                            ' rejected midway.
                            Case eSQLType.MSSQL
                                _uow_To.ExecuteNonQuery("ALTER TABLE HCategory NOCHECK CONSTRAINT ALL")
                                _uow_To.ExecuteNonQuery("ALTER TABLE CostHolder NOCHECK CONSTRAINT ALL")
                                ' The Finally block turns constraint checking back on even when an
                                ' UPDATE throws; the exception then reaches the outer Catch.
                                Try
                                    _uow_To.ExecuteNonQuery("UPDATE HCategory SET Oid='" & row_CostHolder_From.Oid.ToString & "' WHERE Oid='" & _CostHolder_To.Oid.ToString & "'")
                                    _uow_To.ExecuteNonQuery("UPDATE CostHolder SET Oid='" & row_CostHolder_From.Oid.ToString & "' WHERE Oid='" & _CostHolder_To.Oid.ToString & "'")
                                Finally
                                    _uow_To.ExecuteNonQuery("ALTER TABLE HCategory CHECK CONSTRAINT ALL")
                                    _uow_To.ExecuteNonQuery("ALTER TABLE CostHolder CHECK CONSTRAINT ALL")
                                End Try
                            Case eSQLType.MySQL
                                ' foreign_key_checks is a per-connection setting. Here it is
                                ' turned off and on again without a Finally, so a failing UPDATE
                                ' leaves it at 0 on that connection.
                                _uow_To.ExecuteNonQuery("SET foreign_key_checks = 0")
                                _uow_To.ExecuteNonQuery("UPDATE HCategory SET Oid='" & row_CostHolder_From.Oid.ToString & "' WHERE Oid='" & _CostHolder_To.Oid.ToString & "'")
                                _uow_To.ExecuteNonQuery("UPDATE CostHolder SET Oid='" & row_CostHolder_From.Oid.ToString & "' WHERE Oid='" & _CostHolder_To.Oid.ToString & "'")
                                _uow_To.ExecuteNonQuery("SET foreign_key_checks = 1")
                            Case eSQLType.PostgreSQL
                                ' DISABLE TRIGGER ALL also suspends the triggers PostgreSQL uses
                                ' to enforce foreign keys. This branch updates CostHolder before
                                ' HCategory, the reverse of the MSSQL and MySQL order.
                                _uow_To.ExecuteNonQuery("ALTER TABLE ""HCategory"" DISABLE TRIGGER ALL")
                                _uow_To.ExecuteNonQuery("ALTER TABLE ""CostHolder"" DISABLE TRIGGER ALL")
                                Try
                                    _uow_To.ExecuteNonQuery("UPDATE ""CostHolder"" SET ""Oid""='" & row_CostHolder_From.Oid.ToString & "' WHERE ""Oid""='" & _CostHolder_To.Oid.ToString & "'")
                                    _uow_To.ExecuteNonQuery("UPDATE ""HCategory"" SET ""Oid""='" & row_CostHolder_From.Oid.ToString & "' WHERE ""Oid""='" & _CostHolder_To.Oid.ToString & "'")
                                Finally
                                    _uow_To.ExecuteNonQuery("ALTER TABLE ""HCategory"" ENABLE TRIGGER ALL")
                                    _uow_To.ExecuteNonQuery("ALTER TABLE ""CostHolder"" ENABLE TRIGGER ALL")
                                End Try
                        End Select

                        ' Raised after the row is re-keyed, so each progress step covers one fully
                        ' copied CostHolder.
                        RaiseEvent DoWork()
                    Next

                    RaiseEvent FinalWork()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If _XpoSession_From.IsConnected = True Then _XpoSession_From.Disconnect()
            If _XpoSession_To.IsConnected = True Then _XpoSession_To.Disconnect()

            RaiseEvent FinalWork()
        End Try

    End Sub
    ''' <summary>
    ''' Copies every Controlling row, maps its Parent, its two account references and its five
    ''' Controlling references to target objects by source Oid, then re-keys the new row to its
    ''' source Oid in both HCategory and Controlling. References to Controlling rows resolve only
    ''' when the referenced row was copied and re-keyed earlier in the loop, or already existed with
    ''' that key.
    ''' </summary>
    Private Sub aSystemTool_CopyControlling_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aSystemTool_CopyControlling.Execute
        Dim _UnitOfWork_Actual As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)


        ' ActualYear
        Dim _ActualSystemTool As SystemTool = TryCast(View.SelectedObjects(0), SystemTool)

        '-------------------------------
        ' Másolás az új évre
        '-------------------------------
        Dim _XPCollection_Controlling_From As XPCollection(Of Controlling)
        Dim _XpoSession_From As New Session
        Dim _XpoSession_To As New Session
        _XpoSession_From.ConnectionString = GetConnectionString(0, _ActualSystemTool)
        _XpoSession_To.ConnectionString = GetConnectionString(1, _ActualSystemTool)
        Try
            _XpoSession_From.Connect()
            If _XpoSession_From.IsConnected = True Then

                _XpoSession_To.Connect()
                If _XpoSession_To.IsConnected = True Then

                    ' UnitOfWork-ok létrehozása a két adatbázishoz
                    Dim _uow_From As New UnitOfWork(_XpoSession_From.DataLayer)
                    Dim _uow_To As New UnitOfWork(_XpoSession_To.DataLayer)

                    _XPCollection_Controlling_From = New XPCollection(Of Controlling)(_uow_From, CriteriaOperator.Parse("1=1"))

                    RaiseEvent InitWork(1, 1, _XPCollection_Controlling_From.Count)

                    For Each row_Controlling_From As Controlling In _XPCollection_Controlling_From

                        Dim _Controlling_To As New Controlling(_uow_To)
                        With _Controlling_To
                            .Name = row_Controlling_From.Name
                            If row_Controlling_From.Parent IsNot Nothing Then
                                ' As in the CostHolder copy, this returns the source parent
                                ' itself, so only its Oid is used to search the target.
                                Dim row_CostHolder_Parent = _uow_From.FindObject(Of Controlling)(CriteriaOperator.Parse("Oid=?", row_Controlling_From.Parent.Oid))
                                .Parent = _uow_To.GetObjectByKey(Of Controlling)(row_CostHolder_Parent.Oid)
                            End If

                            ' When a source account reference is Nothing, the target property is
                            ' left at whatever the new object starts with, whereas Controlling1 to
                            ' Controlling5 below are set to Nothing explicitly.
                            If row_Controlling_From.ChartOfAccounts IsNot Nothing Then .ChartOfAccounts = _uow_To.GetObjectByKey(Of ChartOfAccounts)(row_Controlling_From.ChartOfAccounts.Oid)
                            If row_Controlling_From.ChartOfAccounts2 IsNot Nothing Then .ChartOfAccounts2 = _uow_To.GetObjectByKey(Of ChartOfAccounts)(row_Controlling_From.ChartOfAccounts2.Oid)

                            .IsCOCRequired = row_Controlling_From.IsCOCRequired
                            .COCAboveAmount = row_Controlling_From.COCAboveAmount
                            .IsParent = row_Controlling_From.IsParent
                            .Controllingdirection = row_Controlling_From.Controllingdirection
                            .IsReInvoiceReason = row_Controlling_From.IsReInvoiceReason
                            .ReInvoiceDescription = row_Controlling_From.ReInvoiceDescription
                            .TechnicalContractLimit = row_Controlling_From.TechnicalContractLimit

                            ' These five references point at other Controlling rows, so their
                            ' target lookup succeeds only for rows already re-keyed to their
                            ' source Oid.
                            If row_Controlling_From.Controlling1 IsNot Nothing Then .Controlling1 = _uow_To.GetObjectByKey(Of Controlling)(row_Controlling_From.Controlling1.Oid) Else .Controlling1 = Nothing
                            If row_Controlling_From.Controlling2 IsNot Nothing Then .Controlling2 = _uow_To.GetObjectByKey(Of Controlling)(row_Controlling_From.Controlling2.Oid) Else .Controlling2 = Nothing
                            If row_Controlling_From.Controlling3 IsNot Nothing Then .Controlling3 = _uow_To.GetObjectByKey(Of Controlling)(row_Controlling_From.Controlling3.Oid) Else .Controlling3 = Nothing
                            If row_Controlling_From.Controlling4 IsNot Nothing Then .Controlling4 = _uow_To.GetObjectByKey(Of Controlling)(row_Controlling_From.Controlling4.Oid) Else .Controlling4 = Nothing
                            If row_Controlling_From.Controlling5 IsNot Nothing Then .Controlling5 = _uow_To.GetObjectByKey(Of Controlling)(row_Controlling_From.Controlling5.Oid) Else .Controlling5 = Nothing

                            .IsAdvancePayment = row_Controlling_From.IsAdvancePayment
                            .IsEstateStatistics = row_Controlling_From.IsEstateStatistics

                        End With

                        ' Commits before re-keying, for the same reason as in the CostHolder copy.
                        _uow_To.CommitChanges()
                        ' -------------------------------------
                        ' Másolt Oid edit

                        Select Case _ActualSystemTool.SQLType_To
                            Case eSQLType.MSSQL
                                ' Constraint checks on both tables are switched off around the key
                                ' change and restored in the Finally block below.
                                _uow_To.ExecuteNonQuery("ALTER TABLE HCategory NOCHECK CONSTRAINT ALL")
                                _uow_To.ExecuteNonQuery("ALTER TABLE Controlling NOCHECK CONSTRAINT ALL")
                                Try
                                    _uow_To.ExecuteNonQuery("UPDATE HCategory SET Oid='" & row_Controlling_From.Oid.ToString & "' WHERE Oid='" & _Controlling_To.Oid.ToString & "'")
                                    _uow_To.ExecuteNonQuery("UPDATE Controlling SET Oid='" & row_Controlling_From.Oid.ToString & "' WHERE Oid='" & _Controlling_To.Oid.ToString & "'")
                                Finally
                                    _uow_To.ExecuteNonQuery("ALTER TABLE HCategory CHECK CONSTRAINT ALL")
                                    _uow_To.ExecuteNonQuery("ALTER TABLE Controlling CHECK CONSTRAINT ALL")
                                End Try
                            Case eSQLType.MySQL
                                ' Same per-connection switch as in the CostHolder copy, again with
                                ' no Finally around it.
                                _uow_To.ExecuteNonQuery("SET foreign_key_checks = 0")
                                _uow_To.ExecuteNonQuery("UPDATE HCategory SET Oid='" & row_Controlling_From.Oid.ToString & "' WHERE Oid='" & _Controlling_To.Oid.ToString & "'")
                                _uow_To.ExecuteNonQuery("UPDATE Controlling SET Oid='" & row_Controlling_From.Oid.ToString & "' WHERE Oid='" & _Controlling_To.Oid.ToString & "'")
                                _uow_To.ExecuteNonQuery("SET foreign_key_checks = 1")
                            Case eSQLType.PostgreSQL
                                ' Here HCategory is updated before Controlling, and triggers are
                                ' re-enabled in the Finally block whether or not the updates
                                ' succeed.
                                _uow_To.ExecuteNonQuery("ALTER TABLE ""HCategory"" DISABLE TRIGGER ALL")
                                _uow_To.ExecuteNonQuery("ALTER TABLE ""Controlling"" DISABLE TRIGGER ALL")
                                Try
                                    _uow_To.ExecuteNonQuery("UPDATE ""HCategory"" SET ""Oid""='" & row_Controlling_From.Oid.ToString & "' WHERE ""Oid""='" & _Controlling_To.Oid.ToString & "'")
                                    _uow_To.ExecuteNonQuery("UPDATE ""Controlling"" SET ""Oid""='" & row_Controlling_From.Oid.ToString & "' WHERE ""Oid""='" & _Controlling_To.Oid.ToString & "'")
                                Finally
                                    _uow_To.ExecuteNonQuery("ALTER TABLE ""HCategory"" ENABLE TRIGGER ALL")
                                    _uow_To.ExecuteNonQuery("ALTER TABLE ""Controlling"" ENABLE TRIGGER ALL")
                                End Try
                        End Select

                        RaiseEvent DoWork()
                    Next

                    RaiseEvent FinalWork()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If _XpoSession_From.IsConnected = True Then _XpoSession_From.Disconnect()
            If _XpoSession_To.IsConnected = True Then _XpoSession_To.Disconnect()

            RaiseEvent FinalWork()
        End Try

    End Sub
    ''' <summary>
    ''' Creates a fresh object space holding one ExportOids_PopUp, whose choices (which class to
    ''' export, whether to open the file) the Execute handler reads.
    ''' </summary>
    Private Sub aSystemTool_ExportOids_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aSystemTool_ExportOids.CustomizePopupWindowParams
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim pos As New ExportOids_PopUp(_ObjectSpace.Session)
        e.View = Application.CreateDetailView(_ObjectSpace, "ExportOids_PopUp_DetailView", False, pos)
    End Sub
    ''' <summary>
    ''' Writes the keys of one class into a fixed file in the temp folder as an XML-like fragment of
    ''' add elements, one per object and each preceded by a comment with its name. It reads through
    ''' the current view's object space, not the From or To connection.
    ''' </summary>
    Private Sub aSystemTool_ExportOids_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aSystemTool_ExportOids.Execute
        '------------------------
        ' Start method
        '------------------------

        Dim _UnitOfWork_Actual As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)


        Dim _ExportOids_PopUp As ExportOids_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), ExportOids_PopUp)

        ' Nothing is written when the popup did not yield an ExportOids_PopUp.
        If _ExportOids_PopUp Is Nothing = False Then

            '-------------------------------
            ' Exportálás a temp könyvtárba
            '-------------------------------

            Dim _ExportFileName As String = IO.Path.GetTempPath & "Export.txt"

            If IO.File.Exists(_ExportFileName) = True Then
                IO.File.Delete(_ExportFileName)
            End If

            ' The append flag has no effect on old content, because any earlier file was deleted
            ' just above, so every export starts from an empty file.
            Dim _StreamWriter As New System.IO.StreamWriter(_ExportFileName, True)

            ' An ExportOidClass outside the three cases still leaves an empty file, which is then
            ' closed and optionally opened.
            Select Case _ExportOids_PopUp.ExportOidClass
                Case eExportOidClass.Controlling
                    Dim _XPOCollection_Controlling As New XPCollection(Of Controlling)(_UnitOfWork_Actual.Session, CriteriaOperator.Parse("1=1"))

                    _StreamWriter.WriteLine("<Services_Controlling>")
                    _StreamWriter.WriteLine("<!--szolgaltatascsoport id - Controlling Oid-->")
                    ' Keys are a running number in collection order; three Controlling rows get
                    ' keys 1, 2 and 3, each paired with that row's Oid.
                    Dim _Counter As Integer = 1

                    For Each _Controlling As Controlling In _XPOCollection_Controlling
                        _StreamWriter.WriteLine("<!--" & _Controlling.Name & "-->")
                        _StreamWriter.WriteLine("<add key=""" & _Counter.ToString & """ value=""" & _Controlling.Oid.ToString & """></add>")
                        _Counter += 1
                    Next

                    _StreamWriter.WriteLine("</Services_Controlling>")
                Case eExportOidClass.CostHolder
                    Dim _XPOCollection_CostHolder As New XPCollection(Of CostHolder)(_UnitOfWork_Actual.Session, CriteriaOperator.Parse("1=1"))

                    _StreamWriter.WriteLine("<Services_CostHolder>")
                    _StreamWriter.WriteLine("<!--szolgaltatascsoport id - CostHolder Oid-->")
                    ' Same numbering as for Controlling, restarting at 1 within this element.
                    Dim _Counter As Integer = 1
                    For Each _CostHolder As CostHolder In _XPOCollection_CostHolder
                        _StreamWriter.WriteLine("<!--" & _CostHolder.Name & "-->")
                        _StreamWriter.WriteLine("<add key=""" & _Counter.ToString & """ value=""" & _CostHolder.Oid.ToString & """></add>")
                        _Counter += 1
                    Next

                    _StreamWriter.WriteLine("</Services_CostHolder>")
                Case eExportOidClass.VAT
                    Dim _XPOCollection_VAT As New XPCollection(Of VAT)(_UnitOfWork_Actual.Session, CriteriaOperator.Parse("1=1"))

                    _StreamWriter.WriteLine("<Services_VAT>")
                    _StreamWriter.WriteLine("<!--afanev - VAT Oid-->")
                    ' This counter is never used. The VAT key is KeyValuePercent instead, so two
                    ' VAT rows with the same percentage produce the same key.
                    Dim _Counter As Integer = 1

                    For Each _VAT As VAT In _XPOCollection_VAT

                        _StreamWriter.WriteLine("<!--" & _VAT.ShortName & "-->")
                        _StreamWriter.WriteLine("<add key=""" & _VAT.KeyValuePercent.ToString & """ value=""" & _VAT.Oid.ToString & """></add>")
                    Next

                    _StreamWriter.WriteLine("</Services_VAT>")

            End Select
            ' Closing flushes the buffered lines, so the file must be closed before it is opened
            ' below.
            _StreamWriter.Close()
            ' Process.Start on a file path opens it with the program associated with its extension
            ' in the shell.
            If _ExportOids_PopUp.OpenFileAfterExport = True Then Process.Start(_ExportFileName)
        End If
    End Sub

    ''' <summary>
    ''' Copies every CustomersGLParameters row, carrying only ShortName and DefaultforBusiness, and
    ''' re-keys each new row to its source Oid so references by key match the source.
    ''' </summary>
    Private Sub aSystemTool_CopyCustomersGLParameters_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aSystemTool_CopyCustomersGLParameters.Execute
        Dim _UnitOfWork_Actual As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)


        ' ActualYear
        Dim _ActualSystemTool As SystemTool = TryCast(View.SelectedObjects(0), SystemTool)

        '-------------------------------
        ' Másolás az új évre
        '-------------------------------
        Dim _XPCollection_CustomersGLParameters_From As XPCollection(Of CustomersGLParameters)
        Dim _XpoSession_From As New Session
        Dim _XpoSession_To As New Session
        _XpoSession_From.ConnectionString = GetConnectionString(0, _ActualSystemTool)
        _XpoSession_To.ConnectionString = GetConnectionString(1, _ActualSystemTool)
        Try
            _XpoSession_From.Connect()
            If _XpoSession_From.IsConnected = True Then

                _XpoSession_To.Connect()
                If _XpoSession_To.IsConnected = True Then

                    ' UnitOfWork-ok létrehozása a két adatbázishoz
                    Dim _uow_From As New UnitOfWork(_XpoSession_From.DataLayer)
                    Dim _uow_To As New UnitOfWork(_XpoSession_To.DataLayer)

                    _XPCollection_CustomersGLParameters_From = New XPCollection(Of CustomersGLParameters)(_uow_From, CriteriaOperator.Parse("1=1"))

                    RaiseEvent InitWork(1, 1, _XPCollection_CustomersGLParameters_From.Count)

                    For Each _CustomersGLParameters_From As CustomersGLParameters In _XPCollection_CustomersGLParameters_From

                        Dim _CustomersGLParameters_To As New CustomersGLParameters(_uow_To)
                        With _CustomersGLParameters_To
                            .ShortName = _CustomersGLParameters_From.ShortName
                            .DefaultforBusiness = _CustomersGLParameters_From.DefaultforBusiness
                        End With

                        ' Per-row commit, so the row exists with its generated Oid before the
                        ' UPDATE rewrites it.
                        _uow_To.CommitChanges()
                        ' -------------------------------------
                        ' Másolt Oid edit

                        Select Case _ActualSystemTool.SQLType_To
                            ' Only this one table is updated and no constraints are switched off,
                            ' unlike the CostHolder and Controlling copies.
                            Case eSQLType.MSSQL
                                _uow_To.ExecuteNonQuery("UPDATE CustomersGLParameters SET Oid='" & _CustomersGLParameters_From.Oid.ToString & "' WHERE Oid='" & _CustomersGLParameters_To.Oid.ToString & "'")
                            Case eSQLType.MySQL
                                _uow_To.ExecuteNonQuery("UPDATE CustomersGLParameters SET Oid='" & _CustomersGLParameters_From.Oid.ToString & "' WHERE Oid='" & _CustomersGLParameters_To.Oid.ToString & "'")
                            Case eSQLType.PostgreSQL
                                _uow_To.ExecuteNonQuery("UPDATE ""CustomersGLParameters"" SET ""Oid""='" & _CustomersGLParameters_From.Oid.ToString & "' WHERE ""Oid""='" & _CustomersGLParameters_To.Oid.ToString & "'")
                        End Select

                        RaiseEvent DoWork()
                    Next

                    RaiseEvent FinalWork()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If _XpoSession_From.IsConnected = True Then _XpoSession_From.Disconnect()
            If _XpoSession_To.IsConnected = True Then _XpoSession_To.Disconnect()

            RaiseEvent FinalWork()
        End Try

    End Sub

    Private Sub aSystemTool_CopyUnits_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aSystemTool_CopyUnits.Execute

    End Sub
    ''' <summary>
    ''' Builds the selection list for the workflow copy. Every WorkflowSystem in the source database
    ''' becomes a CopyWorkflowSystem_PopUp row, ticked by default, in a collection source shown as a
    ''' list view. When the source does not connect, e.View stays unset.
    ''' </summary>
    Private Sub aSystemTool_CopyWorkflowSystem_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aSystemTool_CopyWorkflowSystem.CustomizePopupWindowParams
        '-----------------------------
        '
        '           Start Method	 
        '
        '-----------------------------

        Dim _Actual_SystemTool As SystemTool = TryCast(View.SelectedObjects(0), SystemTool)
        ' The popup's object space is on the source database, whose workflows it lists.
        Dim _Actual_ObjectSpace As XPObjectSpace = CType(New XPObjectSpaceProvider(GetConnectionString(0, _Actual_SystemTool), Nothing).CreateObjectSpace(), XPObjectSpace)

        ' This session only reads the list of workflows; the rows shown in the popup are bound
        ' through the separate object space above.
        Dim _XpoSession_From As New Session

        _XpoSession_From.ConnectionString = GetConnectionString(0, _Actual_SystemTool)

        _XpoSession_From.Connect()
        If _XpoSession_From.IsConnected = True Then
            ' -------------------------------------
            ' SIS2 -> From Connection Check
            ' ___ And Create CollectionSource
            ' -------------------------------------
            Dim _CollectionSource As New CollectionSource(_Actual_ObjectSpace, GetType(CopyWorkflowSystem_PopUp))
            ' With no criteria the collection loads every WorkflowSystem in the source database.
            Dim _XPCollection_WorkflowSystem_From As New XPCollection(Of WorkflowSystem)(_XpoSession_From)

            ' With no source workflows the list view is still shown, just empty.
            If _XPCollection_WorkflowSystem_From.Count > 0 Then
                For Each row_WorkflowSystem As WorkflowSystem In _XPCollection_WorkflowSystem_From

                    ' -------------------------------------
                    ' 2. Load Rows From SIS2 to SIS10_NEW
                    ' ___ Create CollectionSource
                    ' -------------------------------------

                    Dim _Row_CopyWorkflowSystem_PopUp As New CopyWorkflowSystem_PopUp(_Actual_ObjectSpace.Session)
                    With _Row_CopyWorkflowSystem_PopUp
                        .NeedToCopy = True
                        ' GetObject maps the source row by its key into the popup's object space,
                        ' which is on the same source database.
                        .WorkflowSystem = _Actual_ObjectSpace.GetObject(Of WorkflowSystem)(row_WorkflowSystem)
                    End With

                    ' Added rows live only in the collection source and the popup's session;
                    ' nothing here commits them.
                    _CollectionSource.Add(_Row_CopyWorkflowSystem_PopUp)
                Next
            End If

            ' -------------------------------------
            ' Start a dialog and show the views
            ' -------------------------------------
            e.View = Application.CreateListView("CopyWorkflowSystem_PopUp_ListView", _CollectionSource, True)
            ' Disconnecting after the view is built is possible because the popup rows reference
            ' objects from _Actual_ObjectSpace, not from this session.
            _XpoSession_From.Disconnect()
        End If

    End Sub
    ''' <summary>
    ''' For each ticked popup row it creates a new WorkflowSystem and its steps in the target
    ''' database and commits them, one workflow per commit. Values are read through the popup row's
    ''' WorkflowSystem, so the source session here only has to connect.
    ''' </summary>
    Private Sub aSystemTool_CopyWorkflowSystem_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aSystemTool_CopyWorkflowSystem.Execute
        Dim _XpoSession_From As New Session
        Dim _XpoSession_To As New Session
        Try
            Dim _Actual_ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

            Dim _Actual_SystemTool As SystemTool = TryCast(View.SelectedObjects(0), SystemTool)

            _XpoSession_From.ConnectionString = GetConnectionString(0, _Actual_SystemTool)
            _XpoSession_To.ConnectionString = GetConnectionString(1, _Actual_SystemTool)

            _XpoSession_From.Connect()
            If _XpoSession_From.IsConnected = True Then

                _XpoSession_To.Connect()
                If _XpoSession_To.IsConnected = True Then
                    ' The maximum counts every row in the popup, ticked or not, while DoWork below
                    ' fires only for ticked rows.
                    RaiseEvent InitWork(1, 1, TryCast(e.PopupWindow.View, ListView).CollectionSource.GetCount())
                    ' UnitOfWork létrehozása a TO SQLServerhez
                    Dim _uow_To As New UnitOfWork(_XpoSession_To.DataLayer)

                    ' The popup view is cast to ListView, so this handler depends on the popup
                    ' built by the CustomizePopupWindowParams handler above.
                    For Each row_CopyWorkflowSystem_PopUp As CopyWorkflowSystem_PopUp In TryCast(e.PopupWindow.View, ListView).CollectionSource.Collection
                        If row_CopyWorkflowSystem_PopUp.NeedToCopy = True Then
                            '4.2. We insert the WorkflowSystem into the SIS10
                            Dim _WorkflowSystem_To As New WorkflowSystem(_uow_To)
                            With _WorkflowSystem_To
                                ' CustomersFrom is not copied from the source; it is set to the
                                ' target's record flagged IsDefault, and FindObject yields Nothing
                                ' when no record has that flag.
                                .CustomersFrom = _uow_To.FindObject(Of CustomersFrom)(CriteriaOperator.Parse("IsDefault=True"))
                                .PartnerType = row_CopyWorkflowSystem_PopUp.WorkflowSystem.PartnerType
                                ' The copied values come from the popup row's WorkflowSystem,
                                ' which lives in the popup's object space on the source database.
                                .ShortName = row_CopyWorkflowSystem_PopUp.WorkflowSystem.ShortName
                                .Description = row_CopyWorkflowSystem_PopUp.WorkflowSystem.Description
                            End With

                            '4.4. Insert the WorkflowSystemSteps into the SIS10
                            For Each row_WorkflowSystemSteps_From As WorkflowSystemSteps In row_CopyWorkflowSystem_PopUp.WorkflowSystem.WorkflowSystemSteps
                                ' Steps are read through the source workflow's association and
                                ' each is attached to the new target workflow, so the steps of the
                                ' whole workflow are saved by the single commit below.
                                Dim _WorkflowSystemSteps_To As New WorkflowSystemSteps(_uow_To)
                                With _WorkflowSystemSteps_To
                                    .WorkflowSystem = _WorkflowSystem_To
                                    .ShortName = row_WorkflowSystemSteps_From.ShortName
                                    .StepIndex = row_WorkflowSystemSteps_From.StepIndex
                                    .TaskDescription = row_WorkflowSystemSteps_From.TaskDescription
                                    .ExpirationDayofFailure = row_WorkflowSystemSteps_From.ExpirationDayofFailure
                                    .ActionOnSuccess = row_WorkflowSystemSteps_From.ActionOnSuccess
                                    .ActionOnFailure = row_WorkflowSystemSteps_From.ActionOnFailure
                                    .IsLastStep = row_WorkflowSystemSteps_From.IsLastStep
                                    .IsReadyForImport = row_WorkflowSystemSteps_From.IsReadyForImport
                                    .StepFinancialType = row_WorkflowSystemSteps_From.StepFinancialType
                                End With
                            Next

                            ' 5. Save it
                            _uow_To.CommitChanges()

                            ' Raised after the commit, so each progress step is one saved workflow
                            ' with all its steps.
                            RaiseEvent DoWork()
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' The critical-icon dialog reports the error, and any workflows committed before the
            ' failure remain in the target.
            MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Hiba!")
        Finally
            If _XpoSession_From.IsConnected = True Then _XpoSession_From.Disconnect()
            If _XpoSession_To.IsConnected = True Then _XpoSession_To.Disconnect()

            RaiseEvent FinalWork()
        End Try
    End Sub

    ''' <summary>
    ''' Decides by AccountNumber alone whether an account is already in the collection, scanning it
    ''' row by row and stopping at the first match. An empty collection returns False.
    ''' </summary>
    Private Function IsExistChartOfAccounts(_AccountNumberIn As String, _ChartOfAccounts_CollectionIn As XPCollection(Of ChartOfAccounts)) As Boolean
        Dim _ReturnValue As Boolean = False
        For Each _Row As ChartOfAccounts In _ChartOfAccounts_CollectionIn
            ' The comparison is an exact string equality with no trimming, so "38" and "38 " count
            ' as different accounts.
            If _Row.AccountNumber = _AccountNumberIn Then
                _ReturnValue = True
                Exit For
            End If
        Next
        Return _ReturnValue
    End Function
End Class

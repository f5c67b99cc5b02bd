' Imports SQL Server data into XPO business objects, with one action handler per kind of record:
' customer GL parameters, liquid assets, VAT keys, GL documents and invoices. Each handler builds
' a connection string from the selected SQLImports object and opens a fresh UnitOfWork on the
' view's data layer. It then runs a count query whose result is stored in the shared _Maximum
' field and used to size the _WaitFormClass progress. A second query is read row by row through a
' SqlDataReader, and each row is matched to an existing object by ShortName or AccountNumber or
' else creates a new one. Objects tied to a year are linked to the ChartOfAccounts of that year,
' and changes are committed as the loop goes, so rows already imported stay saved when a later row
' fails.
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Win
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation

Imports System.Data.SqlClient
Imports System.Data


Imports AlroNix.Module


Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu

Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Imports DevExpress.XtraSpreadsheet.Services
Imports DevExpress.XtraSpreadsheet.Import.Xls
Imports DevExpress.XtraSpreadsheet.Commands.Internal
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraSpreadsheet.Services.Implementation
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native

Imports DevExpress.Office.Utils

Imports AlroNix.Module.Win.RutinokWin

Partial Public Class SQLImportsVC
    Inherits ViewController

    ''' <summary>
    ''' Builds or updates one CustomersGLParameters per row of Ügyféltörzs_Mode, then puts its In
    ''' and Out accounts on year rows.
    ''' </summary>
    Private Sub Import_CustomersGLParameters_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles Import_CustomersGLParameters.Execute
        ' Writes go through a separate UnitOfWork on the view's data layer, so each commit goes
        ' straight to the database rather than through the view's object space.
        Dim _XObjectSpace As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UW As New UnitOfWork(_XObjectSpace.Session.DataLayer)

        ' SelectedObjects(0) needs at least one selected SQLImports; it supplies server, user and
        ' password for the connection.
        Dim sm As SQLImports = CType(Me.View.SelectedObjects(0), SQLImports)

        Dim _ss As SqlConnection
        Dim _sc As New SqlCommand

        Dim _sqlStr As String
        Dim _sqlStr1 As String

        ' Pooling=false means each Close below ends the physical connection, and the same
        ' SqlConnection is then opened again for the next query.
        _sqlStr1 = " User ID=" & sm.SQLUser & "; "
        _sqlStr1 += " Password=" & sm.SQLPassword & ";"
        _sqlStr1 += " Pooling=false;"
        _sqlStr1 += " Data Source=" & sm.SQLServer & ";"
        _sqlStr1 += " Initial Catalog=sql_Main"

        _ss = New SqlConnection(_sqlStr1)

        ' The frame's validation controller is switched off for the run; it is switched back on
        ' after the Try, so this also happens after an error has been caught and shown.
        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)

        ' _Maximum is a class field shared by all handlers, so it is reset before each count.
        _Maximum = 0

        Try
            'Tételszámok
            _sqlStr = "select DB=count(*)"
            _sqlStr += " from Ügyféltörzs_Mode "
            _sqlStr += " Where LastLevel=1"

            _sc.CommandTimeout = 60
            _sc.Connection = _ss
            _sc.CommandType = CommandType.Text
            _sc.CommandText = _sqlStr
            _ss.Open()

            ' The count query returns a single row; its value only sizes the progress and does not
            ' limit the import loop.
            If _ss.State = ConnectionState.Open Then
                Dim _sdr As SqlDataReader
                _sdr = _sc.ExecuteReader(CommandBehavior.SingleResult)
                Do While _sdr.Read
                    _Maximum = _sdr("DB")
                Loop
            End If
            ' Closing here also ends the count reader, which must happen before the same command
            ' is reused with new text on the reopened connection.
            _ss.Close()


            ' The joins reach into sql_Cassa from a connection whose catalog is sql_Main, so both
            ' databases must be on the same server; isnull turns a missing account into an empty
            ' string rather than DBNull.
            _sqlStr = "select t1.Leírás,InC=isnull(t2.Számlaszám,''),OutC=isnull(t3.Számlaszám,'')"
            _sqlStr += " from Ügyféltörzs_Mode t1 left join sql_Cassa.dbo.Költségek t2 on"
            _sqlStr += " t1.KöltségIDIn=t2.ID left join sql_Cassa.dbo.Költségek t3 on"
            _sqlStr += " t1.KöltségIDOut=t3.ID "

            _sc.CommandTimeout = 60
            _sc.Connection = _ss
            _sc.CommandType = CommandType.Text
            _sc.CommandText = _sqlStr
            _ss.Open()

            If _ss.State = ConnectionState.Open Then
                Dim _sdr As SqlDataReader
                _sdr = _sc.ExecuteReader(CommandBehavior.SingleResult)

                ' Progress is set up with the row count, advanced by DoWork once per row and
                ' closed by FinalWork after the Try.
                _WaitFormClass.Initwork(1, 1, _Maximum)

                Do While _sdr.Read
                    ' The second argument True lets the lookup also match objects marked deleted,
                    ' so such an object is reused and updated instead of a duplicate being
                    ' created.
                    Dim _item As CustomersGLParameters = _UW.FindObject(Of CustomersGLParameters)(CriteriaOperator.Parse("ShortName=?", _sdr("Leírás").ToString), True)

                    If _item Is Nothing Then
                        _item = New CustomersGLParameters(_UW)
                    End If

                    _item.ShortName = _sdr("Leírás")

                    ' Accounts are matched by number alone, in any year; the year of whichever
                    ' account is found decides which year row receives it.
                    Dim _InCI As ChartOfAccounts = _UW.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=?", _sdr("InC")))
                    Dim _OutCI As ChartOfAccounts = _UW.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=?", _sdr("OutC")))
                    ' The accounts are kept on the year rows: each found account is linked in the
                    ' row of its own year, which is made when missing.
                    Dim _Accounts As ChartOfAccounts() = {_InCI, _OutCI}
                    For _i As Integer = 0 To 1
                        If _Accounts(_i) Is Nothing Then Continue For
                        ' InTransaction also searches objects created but not yet committed in
                        ' _UW; for example, if both accounts belong to 2011, the year row created
                        ' for the In account is found again for the Out account, and one row holds
                        ' both.
                        Dim _GLY As CustomersGLParametersYear = _UW.FindObject(Of CustomersGLParametersYear)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("CustomersGLParameters=? and AccountYear=?", _item, _Accounts(_i).AccountYear))
                        If _GLY Is Nothing Then
                            _GLY = New CustomersGLParametersYear(_UW)
                            _GLY.AccountYear = _Accounts(_i).AccountYear
                            _GLY.CustomersGLParameters = _item
                        End If
                        ' Index 0 is the In account and index 1 the Out account, matching the
                        ' order of the array above.
                        If _i = 0 Then _GLY.ChartOfAccountsIn = _Accounts(_i) Else _GLY.ChartOfAccountsOut = _Accounts(_i)
                    Next

                    ' One commit per source row, so a failure on a later row does not undo earlier
                    ' ones.
                    _item.Save()
                    _UW.CommitChanges()
                    _WaitFormClass.DoWork()
                    ' DoEvents lets the UI repaint the progress while this loop runs on the UI
                    ' thread.
                    Application.DoEvents()
                Loop
            End If


        Catch ex As Exception
            ' Any error ends the loop at the failing row and is only shown to the user; rows
            ' committed before it remain.
            MsgBox(ex.Message)
        Finally
            ' Closing the connection here also ends an open reader, whether the loop finished or
            ' failed.
            _ss.Close()
        End Try
        _WaitFormClass.FinalWork()

        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)
    End Sub

    ''' <summary>
    ''' Imports the Cassa table into LiquidAssets, with bank records for bank type rows and account
    ''' links for three fixed years.
    ''' </summary>
    Private Sub Import_LiquidAssets_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles Import_LiquidAssets.Execute
        Dim _XObjectSpace As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UW As New UnitOfWork(_XObjectSpace.Session.DataLayer)

        Dim sm As SQLImports = CType(Me.View.SelectedObjects(0), SQLImports)

        ' The CustomersFrom selected in the import settings becomes the owner of all imported
        ' assets. It is fetched again through _UW. With none selected, the first one found is taken.
        Dim _ActualCustomersFrom As CustomersFrom = If(sm.CustomersFrom Is Nothing, _UW.FindObject(Of CustomersFrom)(CriteriaOperator.Parse("Oid=Oid")), _UW.GetObjectByKey(Of CustomersFrom)(sm.CustomersFrom.Oid))

        Dim _ss As SqlConnection
        Dim _sc As New SqlCommand

        Dim _sqlStr As String
        Dim _sqlStr1 As String

        _sqlStr1 = " User ID=" & sm.SQLUser & "; "
        _sqlStr1 += " Password=" & sm.SQLPassword & ";"
        _sqlStr1 += " Pooling=false;"
        _sqlStr1 += " Data Source=" & sm.SQLServer & ";"
        ' This catalog is sql_Cassa, so Költségek below is read from the same database as Cassa.
        _sqlStr1 += " Initial Catalog=sql_Cassa"

        _ss = New SqlConnection(_sqlStr1)

        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)

        _Maximum = 0
        Try
            ' This count only sizes the progress and does not filter the rows read below.
            _sqlStr = "select DB=count(*)"
            _sqlStr += " from Cassa "
            _sqlStr += " Where CégSzám=1"

            _sc.CommandTimeout = 60
            _sc.Connection = _ss
            _sc.CommandType = CommandType.Text
            _sc.CommandText = _sqlStr
            _ss.Open()

            If _ss.State = ConnectionState.Open Then
                Dim _sdr As SqlDataReader
                _sdr = _sc.ExecuteReader(CommandBehavior.SingleResult)
                Do While _sdr.Read
                    _Maximum = _sdr("DB")
                Loop
            End If
            _ss.Close()

            ' Comment is the match key, Deviza the currency short name, Tipus the type code and
            ' Számlaszám the GL account number used for the year rows.
            _sqlStr = "select t1.Comment,t1.Deviza,t1.Tipus,t2.Számlaszám,t1.Bankszámlaszám"
            _sqlStr += " from Cassa t1 left join Költségek t2 on"
            _sqlStr += " t1.KöltségID=t2.ID"

            _sc.CommandTimeout = 60
            _sc.Connection = _ss
            _sc.CommandType = CommandType.Text
            _sc.CommandText = _sqlStr
            _ss.Open()

            If _ss.State = ConnectionState.Open Then
                Dim _sdr As SqlDataReader
                _sdr = _sc.ExecuteReader(CommandBehavior.SingleResult)

                _WaitFormClass.Initwork(1, 1, _Maximum)

                Do While _sdr.Read
                    _WaitFormClass.DoWork()

                    ' Deleted objects are included in the match, as in the other handlers.
                    Dim _item As LiquidAssets = _UW.FindObject(Of LiquidAssets)(CriteriaOperator.Parse("ShortName=?", _sdr("Comment")), True)

                    If _item Is Nothing Then
                        _item = New LiquidAssets(_UW)
                    End If

                    _item.ShortName = _sdr("Comment")

                    ' If no CurrencyName has this short name, the asset and any bank record get
                    ' Nothing as currency.
                    Dim _itemCurrencyName As CurrencyName = _UW.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", _sdr("Deviza")), True)

                    ' Codes 0 to 8 map to fixed enum values; any other code leaves
                    ' LiquidAssetsType unchanged, so a new object keeps its default.
                    Select Case _sdr("Tipus")
                        Case 0
                            _item.LiquidAssetsType = eLiquidAssetsType.CassaHUF
                        Case 1
                            _item.LiquidAssetsType = eLiquidAssetsType.NormalBank
                            ' This lookup reads only the database; it can still find bank records
                            ' from earlier rows because each row is committed before the next one.
                            Dim _BI As BankInformation = _UW.FindObject(Of BankInformation)(CriteriaOperator.Parse("AccountNumber=?", _sdr("Bankszámlaszám")))
                            If _BI Is Nothing Then
                                _BI = New BankInformation(_UW)
                            End If
                            ' The account number is written back even on a found record, and the
                            ' record is linked to the current asset and currency.
                            _BI.AccountNumber = _sdr("Bankszámlaszám")
                            _BI.LiquidAssests = _item
                            _BI.CurrencyName = _itemCurrencyName

                            ' The bank account is matched by owner Oid and number, with
                            ' InTransaction so an uncommitted record from this same row is also
                            ' found.
                            Dim _ctr As CustomerBankAccounts = _UW.FindObject(Of CustomerBankAccounts)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("Customers.Oid=? and AccountNumber=?", _ActualCustomersFrom.Oid, _sdr("Bankszámlaszám")))
                            If _ctr Is Nothing Then
                                _ctr = New CustomerBankAccounts(_UW)
                                ' The owner is assigned only when the record is created; a found
                                ' record already matched this owner through the criteria.
                                _ctr.Customers = _ActualCustomersFrom

                            End If
                            _ctr.AccountNumber = _sdr("Bankszámlaszám")

                        Case 2
                            _item.LiquidAssetsType = eLiquidAssetsType.CassaMSC
                        Case 3
                            _item.LiquidAssetsType = eLiquidAssetsType.CassaMNB
                        Case 4
                            _item.LiquidAssetsType = eLiquidAssetsType.CassaEGyeb
                        Case 5
                            _item.LiquidAssetsType = eLiquidAssetsType.CassaEUR
                        Case 6
                            _item.LiquidAssetsType = eLiquidAssetsType.CassaBaby
                        Case 7
                            _item.LiquidAssetsType = eLiquidAssetsType.CassaHUN
                        Case 8
                            _item.LiquidAssetsType = eLiquidAssetsType.CassaFrt
                    End Select
                    _item.CurrencyName = _itemCurrencyName
                    ' Every imported asset gets the same owner, chosen once before the loop.
                    _item.CustomerFrom = _ActualCustomersFrom

                    ' Year rows exist for 2010, 2011 and 2012, each matched by asset and year with
                    ' InTransaction, so rerunning the import updates them instead of adding more.
                    Dim _LAY As LiquidAssetsYear = _UW.FindObject(Of LiquidAssetsYear)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("LiquidAssets=? and AccountYear=2010", _item))
                    If _LAY Is Nothing Then
                        _LAY = New LiquidAssetsYear(_UW)
                    End If
                    ' Year and owner are set on found rows too, which is harmless because they
                    ' already match the criteria.
                    _LAY.AccountYear = 2010
                    _LAY.LiquidAssets = _item

                    ' The account must have this number in 2010; if it only exists in 2011 and
                    ' 2012, this row's ChartOfAccounts becomes Nothing while the other two rows
                    ' are linked.
                    _LAY.ChartOfAccounts = _UW.FindObject(Of ChartOfAccounts)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("AccountNumber=? and AccountYear=2010", _sdr("Számlaszám")))

                    ' The same variable is reused for each year; the previous year's row is
                    ' already held by _UW until the commit.
                    _LAY = _UW.FindObject(Of LiquidAssetsYear)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("LiquidAssets=? and AccountYear=2011", _item))
                    If _LAY Is Nothing Then
                        _LAY = New LiquidAssetsYear(_UW)
                    End If
                    _LAY.AccountYear = 2011
                    _LAY.LiquidAssets = _item

                    _LAY.ChartOfAccounts = _UW.FindObject(Of ChartOfAccounts)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("AccountNumber=? and AccountYear=2011", _sdr("Számlaszám")))

                    _LAY = _UW.FindObject(Of LiquidAssetsYear)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("LiquidAssets=? and AccountYear=2012", _item))
                    If _LAY Is Nothing Then
                        _LAY = New LiquidAssetsYear(_UW)
                    End If
                    _LAY.AccountYear = 2012
                    _LAY.LiquidAssets = _item

                    _LAY.ChartOfAccounts = _UW.FindObject(Of ChartOfAccounts)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("AccountNumber=? and AccountYear=2012", _sdr("Számlaszám")))

                    ' A single commit covers the asset, the bank records and all three year rows
                    ' of this source row.
                    _UW.CommitChanges()

                    Application.DoEvents()

                Loop
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            _ss.Close()
        End Try

        _WaitFormClass.FinalWork()

        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)
    End Sub

    ''' <summary>
    ''' Imports VAT keys into VAT objects and links In and Out accounts on VATYear rows for 2010,
    ''' 2011 and 2012.
    ''' </summary>
    Private Sub Import_VAT_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_VAT.Execute
        Dim _XObjectSpace As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UW As New UnitOfWork(_XObjectSpace.Session.DataLayer)

        Dim _actVAT As VAT
        Dim _actVATYear As VATYear

        Dim sm As SQLImports = CType(Me.View.SelectedObjects(0), SQLImports)

        Dim _ss As SqlConnection
        Dim _sc As New SqlCommand

        Dim _sqlStr As String
        Dim _sqlStr1 As String

        _sqlStr1 = " User ID=" & sm.SQLUser & "; "
        _sqlStr1 += " Password=" & sm.SQLPassword & ";"
        _sqlStr1 += " Pooling=false;"
        _sqlStr1 += " Data Source=" & sm.SQLServer & ";"
        _sqlStr1 += " Initial Catalog=sql_Cassa"

        _ss = New SqlConnection(_sqlStr1)

        ' Unlike the liquid asset and customer GL imports, this handler leaves the validation
        ' controller as it is.
        _Maximum = 0
        Try
            _sqlStr = "select DB=count(*)"
            _sqlStr += " from VAT "
            _sqlStr += " Where CégSzám=1"

            _sc.CommandTimeout = 60
            _sc.Connection = _ss
            _sc.CommandType = CommandType.Text
            _sc.CommandText = _sqlStr
            _ss.Open()

            If _ss.State = ConnectionState.Open Then
                Dim _sdr As SqlDataReader
                _sdr = _sc.ExecuteReader(CommandBehavior.SingleResult)
                Do While _sdr.Read
                    _Maximum = _sdr("DB")
                Loop
            End If
            _ss.Close()

            ' Each column is wrapped in isnull so no DBNull reaches the typed properties assigned
            ' below; missing text becomes an empty string and missing numbers become 0.
            _sqlStr = "select ShortName=isnull(t1.ShortName,''),"
            _sqlStr += " Description=isnull(t1.Description,''),"
            _sqlStr += " Value=isnull(t1.Value,0),"
            _sqlStr += " CIn=isnull(t2.Számlaszám,''),"
            _sqlStr += " COut=isnull(t3.Számlaszám,''),"
            _sqlStr += " Fordított=isnull(t1.Fordított,0),"
            _sqlStr += " FordítottKulcs=isnull(t1.FordítottKulcs,0),"
            _sqlStr += " Igényelhető=isnull(t1.Igényelhető,0)"
            _sqlStr += " from VAT t1 left join Költségek t2 on"
            _sqlStr += " t1.KöltségIDIn=t2.ID left join Költségek t3 on"
            _sqlStr += " t1.KöltségIDOut=t3.ID"

            _sc.CommandTimeout = 60
            _sc.Connection = _ss
            _sc.CommandType = CommandType.Text
            _sc.CommandText = _sqlStr
            _ss.Open()

            If _ss.State = ConnectionState.Open Then
                Dim _sdr As SqlDataReader
                _sdr = _sc.ExecuteReader(CommandBehavior.SingleResult)

                _WaitFormClass.Initwork(1, 1, _Maximum)

                Do While _sdr.Read
                    ' The VAT is matched by short name, with deleted objects included.
                    _actVAT = _UW.FindObject(Of VAT)(CriteriaOperator.Parse("ShortName=?", _sdr("ShortName")), True)

                    If _actVAT Is Nothing Then
                        _actVAT = New VAT(_UW)
                    End If

                    _actVAT.ShortName = _sdr("ShortName")
                    _actVAT.Description = _sdr("Description")
                    ' The flag and key columns are converted implicitly by Visual Basic to the
                    ' property types on assignment; a value that cannot be converted raises an
                    ' error, which ends the loop.
                    _actVAT.KeyValue = _sdr("Value")
                    _actVAT.InversState = _sdr("Fordított")
                    _actVAT.InversKeyValue = _sdr("FordítottKulcs")
                    _actVAT.ClaimState = _sdr("Igényelhető")

                    ' Each VATYear is found by VAT and year with InTransaction, so rows made
                    ' earlier in this iteration, before the commit, are visible.
                    _actVATYear = _UW.FindObject(Of VATYear)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("VAT=? and AccountYear=2010", _actVAT))
                    If _actVATYear Is Nothing Then
                        _actVATYear = New VATYear(_UW)
                    End If
                    _actVATYear.AccountYear = 2010
                    ' The In and Out accounts must exist with these numbers in the given year;
                    ' otherwise that year's property is set to Nothing.
                    _actVATYear.ChartOfAccountsIn = _UW.FindObject(Of ChartOfAccounts)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("AccountNumber=? and AccountYear=2010", _sdr("CIn")))
                    _actVATYear.ChartOfAccountsOut = _UW.FindObject(Of ChartOfAccounts)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("AccountNumber=? and AccountYear=2010", _sdr("COut")))
                    ' The VAT link is set after the accounts; the order makes no difference
                    ' because nothing is saved before the commit below.
                    _actVATYear.VAT = _actVAT

                    _actVATYear = _UW.FindObject(Of VATYear)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("VAT=? and AccountYear=2011", _actVAT))
                    If _actVATYear Is Nothing Then
                        _actVATYear = New VATYear(_UW)
                    End If
                    _actVATYear.AccountYear = 2011
                    _actVATYear.ChartOfAccountsIn = _UW.FindObject(Of ChartOfAccounts)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("AccountNumber=? and AccountYear=2011", _sdr("CIn")))
                    _actVATYear.ChartOfAccountsOut = _UW.FindObject(Of ChartOfAccounts)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("AccountNumber=? and AccountYear=2011", _sdr("COut")))
                    _actVATYear.VAT = _actVAT

                    _actVATYear = _UW.FindObject(Of VATYear)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("VAT=? and AccountYear=2012", _actVAT))
                    If _actVATYear Is Nothing Then
                        _actVATYear = New VATYear(_UW)
                    End If
                    _actVATYear.AccountYear = 2012
                    _actVATYear.ChartOfAccountsIn = _UW.FindObject(Of ChartOfAccounts)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("AccountNumber=? and AccountYear=2012", _sdr("CIn")))
                    _actVATYear.ChartOfAccountsOut = _UW.FindObject(Of ChartOfAccounts)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("AccountNumber=? and AccountYear=2012", _sdr("COut")))
                    _actVATYear.VAT = _actVAT

                    ' Commit per VAT row, then progress is advanced.
                    _UW.CommitChanges()
                    _WaitFormClass.DoWork()
                    Application.DoEvents()
                Loop
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            _ss.Close()
        End Try
        _WaitFormClass.FinalWork()

    End Sub

    ''' <summary>
    ''' Nothing is caught here, so a failure while counting or importing propagates out of the action.
    ''' It also skips FinalWork and the final commit.
    ''' </summary>
    Private Sub Import_GL_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles Import_GL.Execute
        Dim _XObjectSpace As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UW As New UnitOfWork(_XObjectSpace.Session.DataLayer)

        Dim sm As SQLImports = CType(Me.View.SelectedObjects(0), SQLImports)

        Dim _ss As SqlConnection
        Dim _sc As New SqlCommand

        Dim _sqlStr As String
        Dim _sqlStr1 As String
        ' Counts the documents handed on so far; it is used to decide when to commit.
        Dim _iDB As Long = 0

        _sqlStr1 = " User ID=" & sm.SQLUser & "; "
        _sqlStr1 += " Password=" & sm.SQLPassword & ";"
        _sqlStr1 += " Pooling=false;"
        _sqlStr1 += " Data Source=" & sm.SQLServer & ";"
        _sqlStr1 += " Initial Catalog=sql_Cassa"

        _ss = New SqlConnection(_sqlStr1)

        ' Both parameters are added once to the shared command and serve both the count and the ID
        ' query; "/" in a .NET date format is replaced by the culture's date separator, so a
        ' culture using "." would give 2012.03.15, which Replace turns back into 2012/03/15.
        _sc.Parameters.AddWithValue("@DateTo", Replace(Format(sm.DateTo, "yyyy/MM/dd"), ".", "/"))
        _sc.Parameters.AddWithValue("@DateFrom", Replace(Format(sm.DateFrom, "yyyy/MM/dd"), ".", "/"))

        _Maximum = 0

        'Tételszám

        _sqlStr = " select DB=count(*) "
        _sqlStr += " from FKBizonylatok t1  "
        _sqlStr += " where t1.Feladásból=0 and "
        _sqlStr += " t1.ED <=@DateTo and t1.ED >=@DateFrom"

        Try

        _sc.CommandTimeout = 60
        _sc.Connection = _ss
        _sc.CommandType = CommandType.Text
        _sc.CommandText = _sqlStr
        _ss.Open()

        If _ss.State = ConnectionState.Open Then
            Dim _sdr As SqlDataReader
            _sdr = _sc.ExecuteReader(CommandBehavior.SingleResult)
            Do While _sdr.Read
                _Maximum = _sdr("DB")
            Loop
        End If
        _ss.Close()

        ' The same filter as the count, ordered by ID, so documents are processed in ascending ID
        ' order.
        _sqlStr = " select ID=t1.ID "
        _sqlStr += " from FKBizonylatok t1  "
        _sqlStr += " where t1.Feladásból=0 and "
        _sqlStr += " t1.ED <=@DateTo and t1.ED >=@DateFrom"
        _sqlStr += " order by t1.ID"

        _sc.CommandTimeout = 60
        _sc.Connection = _ss
        _sc.CommandType = CommandType.Text
        _sc.CommandText = _sqlStr
        _ss.Open()

        If _ss.State = ConnectionState.Open Then
            Dim _sdr As SqlDataReader
            _sdr = _sc.ExecuteReader(CommandBehavior.SingleResult)

            ' Progress runs from the count above; FinalWork is reached only if nothing throws.
            _WaitFormClass.Initwork(1, 1, _Maximum)

            Do While _sdr.Read
                _WaitFormClass.DoWork()

                _iDB += 1
                ' Import_GLMixed receives each document ID, this UnitOfWork, the selected
                ' CustomersFrom fetched again into _UW's session and the connection string;
                ' sm.CustomersFrom must be set, as there is no fallback here.
                BaseImport.Import_GLMixed(_sdr("ID"), _UW, _UW.GetObjectByKey(Of CustomersFrom)(sm.CustomersFrom.Oid), _sqlStr1)

                If _iDB Mod 1000 <> 0 Then
                    _UW.CommitChanges()
                End If
            Loop
        End If
        Finally
            ' The connection is closed on both success and failure, even though the error itself
            ' is not caught.
            _ss.Close()
        End Try
        ' Final commit for anything still pending after the loop; it runs only when no exception
        ' was raised.
        _UW.CommitChanges()
        _WaitFormClass.FinalWork()

    End Sub

    ''' <summary>
    ''' Sizes the progress from the Bill_Sum count, then steps through the rows of the VAT query,
    ''' advancing progress and committing; no column values are read.
    ''' </summary>
    Private Sub Import_Invoices_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles Import_Invoices.Execute
        Dim _XObjectSpace As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UW As New UnitOfWork(_XObjectSpace.Session.DataLayer)

        Dim sm As SQLImports = CType(Me.View.SelectedObjects(0), SQLImports)

        Dim _ss As SqlConnection
        Dim _sc As New SqlCommand

        Dim _sqlStr As String
        Dim _sqlStr1 As String
        Dim _iDB As Long = 0

        _sqlStr1 = " User ID=" & sm.SQLUser & "; "
        _sqlStr1 += " Password=" & sm.SQLPassword & ";"
        _sqlStr1 += " Pooling=false;"
        _sqlStr1 += " Data Source=" & sm.SQLServer & ";"
        _sqlStr1 += " Initial Catalog=sql_Cassa"

        _ss = New SqlConnection(_sqlStr1)

        _Maximum = 0
        Try
            _sqlStr = "select DB=count(*)"
            _sqlStr += " from Bill_Sum "
            _sqlStr += " Where CégSzám=1"

            _sc.CommandTimeout = 60
            _sc.Connection = _ss
            _sc.CommandType = CommandType.Text
            _sc.CommandText = _sqlStr
            _ss.Open()

            If _ss.State = ConnectionState.Open Then
                Dim _sdr As SqlDataReader
                _sdr = _sc.ExecuteReader(CommandBehavior.SingleResult)
                Do While _sdr.Read
                    _Maximum = _sdr("DB")
                Loop
            End If
            _ss.Close()

            ' Progress is set up before the second query opens, so it exists even when that query
            ' fails.
            _WaitFormClass.Initwork(1, 1, _Maximum)

            _sqlStr = "select t1.ShortName,t1.Description,t1.Value,CIn=t2.Számlaszám,COut=t3.Számlaszám"
            _sqlStr += " from VAT t1 left join Költségek t2 on"
            _sqlStr += " t1.KöltségIDIn=t2.ID left join Költségek t3 on"
            _sqlStr += " t1.KöltségIDOut=t3.ID"

            _sc.CommandTimeout = 60
            _sc.Connection = _ss
            _sc.CommandType = CommandType.Text
            _sc.CommandText = _sqlStr
            _ss.Open()

            If _ss.State = ConnectionState.Open Then
                Dim _sdr As SqlDataReader
                _sdr = _sc.ExecuteReader(CommandBehavior.SingleResult)

                Do While _sdr.Read

                    _WaitFormClass.DoWork()

                    _iDB += 1
                    ' The counter decides whether this row commits; no objects are created in this
                    ' loop.
                    If _iDB Mod 100 <> 0 Then
                        _UW.CommitChanges()
                    End If
                Loop
            End If

        Catch ex As Exception
            ' Errors are only shown; the code after the Try still runs.
            MsgBox(ex.Message)
        End Try
        ' Closing sits after the Try instead of in a Finally, and runs because every Exception is
        ' caught above.
        _ss.Close()
        ' Final commit and progress close, reached after both success and a caught error.
        _UW.CommitChanges()
        _WaitFormClass.FinalWork()

    End Sub

End Class

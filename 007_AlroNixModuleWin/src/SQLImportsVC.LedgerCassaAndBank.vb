' Copies general-ledger, cash, bank, compensation, unique-object and cost-holder data from a SQL
' Server catalog named sql_Cassa into XPO objects, with one action handler per kind of data. Each
' handler takes the SQLImports record selected in the view for server, login, date range and
' CustomersFrom, and opens a fresh UnitOfWork on the view's data layer. It runs a count query and
' then a row query with the same filter, using one SqlCommand whose parameters carry over. The
' count is passed to _WaitFormClass.Initwork, and DoWork is called once per row read. Most per-row
' work is passed to BaseImport with the connection string so it can query the source itself, and
' changes are committed during and after the loop.
Imports System
Imports System.Linq
Imports System.Security.Cryptography
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.Utils
Imports DevExpress.XtraPivotGrid


Imports System.Windows.Forms
Imports AlroNix.Module.BaseImport
Imports System.Net.Mail
Imports System.Data
Imports System.Drawing.Printing
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports
Imports DevExpress.ExpressApp.Win
Imports DevExpress.XtraEditors
Imports DevExpress.Spreadsheet
Imports System.Data.SqlClient
Partial Public Class SQLImportsVC
    Inherits ViewController


    ''' <summary>
    ''' Reads the IDs of Folyó_Bizonylatok rows whose TD falls in the selected date range and passes
    ''' each ID to BaseImport.Import_GLAccounts, together with the unit of work, the record's
    ''' CustomersFrom and the source connection string.
    ''' </summary>
    Private Sub Import_GLAccounts_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_GLAccounts.Execute

        ' The UnitOfWork shares the view's data layer but not its session, so imported objects
        ' reach the database through its own CommitChanges, not through the view's object space.
        Dim assist As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim uow As New UnitOfWork(assist.Session.DataLayer)
        ' Only the first selected SQLImports record is used; it supplies the server, login, date
        ' range and CustomersFrom for the whole run.
        Dim im As SQLImports = TryCast(Me.View.SelectedObjects(0), SQLImports)


        Dim strSQL As String
        Dim strConnection As String
        Dim _Count As Long = 0
        ' The connection string is assembled from the record's fields, with the catalog fixed to
        ' sql_Cassa; the same string is later handed to BaseImport so it connects to the same
        ' source.
        strConnection = String.Format(" User ID={0}; ", im.SQLUser)
        strConnection &= String.Format(" Password={0};", im.SQLPassword)
        ' With pooling off, every Open below makes a new physical connection and every Close ends
        ' it, so the two queries run on separate logins.
        strConnection &= " Pooling=false;"
        strConnection &= String.Format(" Data Source={0};", im.SQLServer)
        strConnection &= " Initial Catalog=sql_Cassa"
        Dim _SQLConnection As New SqlConnection(strConnection)
        Dim _SQLCommand As New SqlCommand()
        ' The dates are bound as strings, not DateTime values. The "/" in a Format pattern becomes
        ' the culture's date separator, so under a culture that uses "." this yields "yyyy.MM.dd".
        ' The Replace turns it back into "yyyy/MM/dd" for SQL Server to convert when comparing
        ' with TD.
        _SQLCommand.Parameters.AddWithValue("@DateTo", Replace(Format(im.DateTo, "yyyy/MM/dd"), ".", "/"))
        _SQLCommand.Parameters.AddWithValue("@DateFrom", Replace(Format(im.DateFrom, "yyyy/MM/dd"), ".", "/"))
        _Maximum = 0


        ' This count uses the same WHERE clause as the ID query below, so the progress maximum
        ' matches the number of rows the loop will read.
        strSQL = "select DB=count(*)"
        strSQL &= " from Folyó_Bizonylatok t1"
        strSQL &= " Where  t1.TD <=@DateTo and t1.TD >=@DateFrom"

        _SQLCommand.CommandTimeout = 60
        _SQLCommand.Connection = _SQLConnection
        _SQLCommand.CommandType = CommandType.Text
        _SQLCommand.CommandText = strSQL

        _SQLConnection.Open()
        Dim _SQLDataReader As SqlDataReader

        ' The count query returns a single row, so the loop reads _Maximum once; if the connection
        ' is not open, _Maximum stays 0.
        If _SQLConnection.State = ConnectionState.Open Then
            _SQLDataReader = _SQLCommand.ExecuteReader(CommandBehavior.SingleResult)
            While _SQLDataReader.Read
                _Maximum = _SQLDataReader("DB")
            End While
        End If
        _SQLConnection.Close()


        ' The command object is reused, so @DateTo and @DateFrom added above are still bound and
        ' need not be added again.
        strSQL = "select t1.ID "
        strSQL &= " from Folyó_Bizonylatok t1"
        strSQL &= " Where  t1.TD <=@DateTo and t1.TD >=@DateFrom"

        _SQLCommand.CommandTimeout = 60
        _SQLCommand.Connection = _SQLConnection
        _SQLCommand.CommandType = CommandType.Text
        _SQLCommand.CommandText = strSQL

        _SQLConnection.Open()
        If _SQLConnection.State = ConnectionState.Open Then
            _SQLDataReader = _SQLCommand.ExecuteReader(CommandBehavior.SingleResult)

            ' The row count from the first query becomes the progress maximum before any DoWork
            ' call.
            _WaitFormClass.Initwork(1, 1, _Maximum)
            Do While _SQLDataReader.Read
                _WaitFormClass.DoWork()

                _Count += 1
                BaseImport.Import_GLAccounts(_SQLDataReader("ID"), uow, im.CustomersFrom, strConnection)



                ' Commits after every row whose count is not a multiple of 1000. With 2,500 rows
                ' this commits after rows 1–999, 1001–1999 and 2001–2500, but not after rows 1000
                ' and 2000.
                If _Count Mod 1000 <> 0 Then
                    uow.CommitChanges()
                End If


            Loop

        End If
        _SQLConnection.Close()
        ' This final commit writes whatever the loop left pending, including the changes from a
        ' row whose count was a multiple of 1000 when it is the last row.
        uow.CommitChanges()
        _WaitFormClass.FinalWork()
        Exit Sub
    End Sub
    ''' <summary>
    ''' Imports cash-register entries for the liquid asset selected in the LiquidAssets_Cassa list.
    ''' Each distinct Cassa/LinkNumber pair of type-1 registers whose Comment equals the asset's
    ''' ShortName, within the date range, is passed to BaseImport.Import_GLCassa.
    ''' </summary>
    Private Sub Import_GCassa_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_GCassa.Execute

        Dim assist As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim uow As New UnitOfWork(assist.Session.DataLayer)
        Dim im As SQLImports = TryCast(Me.View.SelectedObjects(0), SQLImports)


        Dim strSQL As String
        Dim strConnection As String
        Dim _Count As Long = 0

        ' The nested list editor is looked up by item name, so this handler needs a DetailView
        ' that contains a LiquidAssets_Cassa list property.
        Dim _ListPropertyEditor As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("LiquidAssets_Cassa"), ListPropertyEditor)
        Dim _LiquidAsset As LiquidAssets = If(_ListPropertyEditor.ListView.SelectedObjects.Count > 0, TryCast(_ListPropertyEditor.ListView.SelectedObjects(0), LiquidAssets), Nothing)
        ' When no liquid asset is selected in that list, nothing is queried, committed or shown.
        If Not _LiquidAsset Is Nothing Then

            strConnection = String.Format(" User ID={0}; ", im.SQLUser)
            strConnection &= String.Format(" Password={0};", im.SQLPassword)
            strConnection &= " Pooling=false;"
            strConnection &= String.Format(" Data Source={0};", im.SQLServer)
            strConnection &= " Initial Catalog=sql_Cassa"
            Dim _SQLConnection As New SqlConnection(strConnection)
            Dim _SQLCommand As New SqlCommand()
            _SQLCommand.Parameters.AddWithValue("@DateTo", Replace(Format(im.DateTo, "yyyy/MM/dd"), ".", "/"))
            _SQLCommand.Parameters.AddWithValue("@DateFrom", Replace(Format(im.DateFrom, "yyyy/MM/dd"), ".", "/"))
            ' A Nothing ShortName is bound as an empty string, so it matches only registers whose
            ' Comment is empty.
            _SQLCommand.Parameters.AddWithValue("@Comment", If(_LiquidAsset.ShortName, String.Empty))
            _Maximum = 0


            ' The count is taken over a grouped subquery, so it counts groups, not Cassa_Sum rows.
            ' Three LinkNumbers spread over ten matching rows give DB=3.
            strSQL = " select DB=count(*) from "
            strSQL &= " (select t2.Comment"
            strSQL &= " from Cassa_Sum t1 join Cassa t2 on"
            strSQL &= " t1.Cassa = t2.Cassa"
            ' Only registers with Tipus = 1 are included; the compensation import below uses the
            ' same join without this filter.
            strSQL &= " where(t2.Tipus = 1) and "
            strSQL &= " t1.Date <=@DateTo and t1.Date >=@DateFrom and"
            strSQL &= " t2.Comment=@Comment"
            strSQL &= " group by t2.Comment,t1.LinkNumber) t1"

            _SQLCommand.CommandTimeout = 60
            _SQLCommand.Connection = _SQLConnection
            _SQLCommand.CommandType = CommandType.Text
            _SQLCommand.CommandText = strSQL

            _SQLConnection.Open()
            Dim _SQLDataReader As SqlDataReader

            If _SQLConnection.State = ConnectionState.Open Then
                _SQLDataReader = _SQLCommand.ExecuteReader(CommandBehavior.SingleResult)
                While _SQLDataReader.Read
                    _Maximum = _SQLDataReader("DB")
                End While
            End If
            _SQLConnection.Close()
            ' Each result row is one Cassa/Comment/LinkNumber group. Sorting by those columns
            ' hands the groups to BaseImport register by register, in link-number order.
            strSQL = " select t1.Cassa,t2.Comment,t1.LinkNumber"
            strSQL &= " from Cassa_Sum t1 join Cassa t2 on"
            strSQL &= " t1.Cassa = t2.Cassa"
            strSQL &= " where(t2.Tipus = 1) and "
            strSQL &= " t1.Date <=@DateTo and t1.Date >=@DateFrom and "
            strSQL &= " t2.Comment=@Comment"
            strSQL &= " group by t1.Cassa,t2.Comment,t1.LinkNumber"
            strSQL &= " order by t1.Cassa,t2.Comment,t1.LinkNumber"

            _SQLCommand.CommandTimeout = 60
            _SQLCommand.Connection = _SQLConnection
            _SQLCommand.CommandType = CommandType.Text
            _SQLCommand.CommandText = strSQL

            _SQLConnection.Open()
            If _SQLConnection.State = ConnectionState.Open Then
                _SQLDataReader = _SQLCommand.ExecuteReader(CommandBehavior.SingleResult)

                _WaitFormClass.Initwork(1, 1, _Maximum)

                Do While _SQLDataReader.Read
                    _WaitFormClass.DoWork()
                    _Count += 1
                    ' The selected asset and the record's CustomersFrom belong to the view's
                    ' session, so they are fetched again into uow by Oid before being passed on.
                    ' LinkNumber is trimmed on both sides, so " 12 " arrives as "12".
                    BaseImport.Import_GLCassa(_SQLDataReader("Cassa"), uow.GetObjectByKey(Of LiquidAssets)(_LiquidAsset.Oid), LTrim(RTrim(_SQLDataReader("LinkNumber"))), uow, uow.GetObjectByKey(Of CustomersFrom)(im.CustomersFrom.Oid), strConnection)

                    If _Count Mod 1000 <> 0 Then
                        uow.CommitChanges()
                    End If
                Loop

            End If
            _SQLConnection.Close()
            uow.CommitChanges()
            _WaitFormClass.FinalWork()
        End If
        Exit Sub
    End Sub
    ''' <summary>
    ''' Imports bank entries for the BankInformation selected in the BankInformation list. It
    ''' matches registers by the ShortName of that bank's linked liquid asset, groups them by
    ''' register and calendar day, and passes each group to BaseImport.Import_GLBank.
    ''' </summary>
    Private Sub Import_GLBank_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_GLBank.Execute

        Dim assist As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim uow As New UnitOfWork(assist.Session.DataLayer)
        Dim im As SQLImports = TryCast(Me.View.SelectedObjects(0), SQLImports)


        Dim strSQL As String
        Dim strConnection As String
        Dim _Count As Long = 0

        ' This needs a DetailView with a list property item named BankInformation; an empty
        ' selection skips the whole import.
        Dim _ListPropertyEditor As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("BankInformation"), ListPropertyEditor)
        Dim _BankInformation As BankInformation = If(_ListPropertyEditor.ListView.SelectedObjects.Count > 0, TryCast(_ListPropertyEditor.ListView.SelectedObjects(0), BankInformation), Nothing)
        If Not _BankInformation Is Nothing Then

            strConnection = String.Format(" User ID={0}; ", im.SQLUser)
            strConnection &= String.Format(" Password={0};", im.SQLPassword)
            strConnection &= " Pooling=false;"
            strConnection &= String.Format(" Data Source={0};", im.SQLServer)
            strConnection &= " Initial Catalog=sql_Cassa"
            Dim _SQLConnection As New SqlConnection(strConnection)
            Dim _SQLCommand As New SqlCommand()
            _SQLCommand.Parameters.AddWithValue("@DateTo", Replace(Format(im.DateTo, "yyyy/MM/dd"), ".", "/"))
            _SQLCommand.Parameters.AddWithValue("@DateFrom", Replace(Format(im.DateFrom, "yyyy/MM/dd"), ".", "/"))
            ' The Comment filter comes from the ShortName of the bank's linked LiquidAssests
            ' object, not from the BankInformation record itself.
            _SQLCommand.Parameters.AddWithValue("@Comment", If(_BankInformation.LiquidAssests.ShortName, String.Empty))
            _Maximum = 0


            strSQL = " select DB=count(*) from "
            strSQL &= " (select t2.Comment"
            strSQL &= " from Cassa_Sum t1 join Cassa t2 on"
            strSQL &= " t1.Cassa = t2.Cassa"
            strSQL &= " where  "
            strSQL &= " t1.Date <=@DateTo and "
            strSQL &= " t1.Date >=@DateFrom and "
            strSQL &= " t2.Comment=@Comment"
            ' Style 111 converts a date to a 'yyyy/mm/dd' string, so entries on the same day at
            ' different times fall into one group; the count is the number of distinct Comment/day
            ' groups.
            strSQL &= " group by t2.Comment,convert(varchar(10),t1.Date,111)) t1"

            _SQLCommand.CommandTimeout = 60
            _SQLCommand.Connection = _SQLConnection
            _SQLCommand.CommandType = CommandType.Text
            _SQLCommand.CommandText = strSQL

            _SQLConnection.Open()
            Dim _SQLDataReader As SqlDataReader

            If _SQLConnection.State = ConnectionState.Open Then
                _SQLDataReader = _SQLCommand.ExecuteReader(CommandBehavior.SingleResult)
                While _SQLDataReader.Read
                    _Maximum = _SQLDataReader("DB")
                End While
            End If
            _SQLConnection.Close()
            ' The row query groups by register and day with the same style-111 conversion. The
            ' max(TömbSorszám) column has no name and is not read below.
            strSQL = " select t1.Cassa,t2.Comment,Date=convert(varchar(10),t1.Date,111),max(t1.TömbSorszám)"
            strSQL &= " from Cassa_Sum t1 join Cassa t2 on"
            strSQL &= " t1.Cassa = t2.Cassa"
            strSQL &= " where  "
            strSQL &= " t1.Date <=@DateTo and t1.Date >=@DateFrom and "
            strSQL &= " t2.Comment=@Comment"
            strSQL &= " group by t1.Cassa,t2.Comment,convert(varchar(10),t1.Date,111)"
            strSQL &= " order by t1.Cassa,t2.Comment,convert(varchar(10),t1.Date,111)"

            _SQLCommand.CommandTimeout = 60
            _SQLCommand.Connection = _SQLConnection
            _SQLCommand.CommandType = CommandType.Text
            _SQLCommand.CommandText = strSQL

            _SQLConnection.Open()
            If _SQLConnection.State = ConnectionState.Open Then
                _SQLDataReader = _SQLCommand.ExecuteReader(CommandBehavior.SingleResult)

                _WaitFormClass.Initwork(1, 1, _Maximum)

                Do While _SQLDataReader.Read
                    _WaitFormClass.DoWork()
                    _Count += 1
                    ' Date is the 'yyyy/mm/dd' string from the query, not a DateTime, and it is
                    ' passed as-is together with the register and the asset fetched into uow.
                    BaseImport.Import_GLBank(_SQLDataReader("Cassa"), uow.GetObjectByKey(Of LiquidAssets)(_BankInformation.LiquidAssests.Oid), _SQLDataReader("Date"), uow, uow.GetObjectByKey(Of CustomersFrom)(im.CustomersFrom.Oid), strConnection)

                    If _Count Mod 1000 <> 0 Then
                        uow.CommitChanges()
                    End If
                Loop

            End If
            _SQLConnection.Close()
            uow.CommitChanges()
            _WaitFormClass.FinalWork()
        End If
        Exit Sub
    End Sub
    ''' <summary>
    ''' Imports compensation entries for the liquid asset selected in the LiquidAssets_Compensation
    ''' list. It passes each Cassa/LinkNumber group whose register Comment matches the asset's
    ''' ShortName to BaseImport.Import_GLCompensation.
    ''' </summary>
    Private Sub Import_GCompensation_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_GCompensation.Execute

        Dim assist As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim uow As New UnitOfWork(assist.Session.DataLayer)
        Dim im As SQLImports = TryCast(Me.View.SelectedObjects(0), SQLImports)


        Dim strSQL As String
        Dim strConnection As String
        Dim _Count As Long = 0

        Dim _ListPropertyEditor As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("LiquidAssets_Compensation"), ListPropertyEditor)
        Dim _LiquidAsset As LiquidAssets = If(_ListPropertyEditor.ListView.SelectedObjects.Count > 0, TryCast(_ListPropertyEditor.ListView.SelectedObjects(0), LiquidAssets), Nothing)
        If Not _LiquidAsset Is Nothing Then

            strConnection = String.Format(" User ID={0}; ", im.SQLUser)
            strConnection &= String.Format(" Password={0};", im.SQLPassword)
            strConnection &= " Pooling=false;"
            strConnection &= String.Format(" Data Source={0};", im.SQLServer)
            strConnection &= " Initial Catalog=sql_Cassa"
            Dim _SQLConnection As New SqlConnection(strConnection)
            Dim _SQLCommand As New SqlCommand()
            _SQLCommand.Parameters.AddWithValue("@DateTo", Replace(Format(im.DateTo, "yyyy/MM/dd"), ".", "/"))
            _SQLCommand.Parameters.AddWithValue("@DateFrom", Replace(Format(im.DateFrom, "yyyy/MM/dd"), ".", "/"))
            _SQLCommand.Parameters.AddWithValue("@Comment", If(_LiquidAsset.ShortName, String.Empty))
            _Maximum = 0


            strSQL = " select DB=count(*) from "
            strSQL &= " (select t2.Comment"
            strSQL &= " from Cassa_Sum t1 join Cassa t2 on"
            strSQL &= " t1.Cassa = t2.Cassa"
            ' Unlike the cash import, no Tipus filter is applied here, so registers of every type
            ' with a matching Comment are included.
            strSQL &= " where  "
            strSQL &= " t1.Date <=@DateTo and t1.Date >=@DateFrom and"
            strSQL &= " t2.Comment=@Comment"
            strSQL &= " group by t2.Comment,t1.LinkNumber) t1"

            _SQLCommand.CommandTimeout = 60
            _SQLCommand.Connection = _SQLConnection
            _SQLCommand.CommandType = CommandType.Text
            _SQLCommand.CommandText = strSQL

            _SQLConnection.Open()
            Dim _SQLDataReader As SqlDataReader

            If _SQLConnection.State = ConnectionState.Open Then
                _SQLDataReader = _SQLCommand.ExecuteReader(CommandBehavior.SingleResult)
                While _SQLDataReader.Read
                    _Maximum = _SQLDataReader("DB")
                End While
            End If
            _SQLConnection.Close()
            strSQL = " select t1.Cassa,t2.Comment,t1.LinkNumber"
            strSQL &= " from Cassa_Sum t1 join Cassa t2 on"
            strSQL &= " t1.Cassa = t2.Cassa"
            strSQL &= " where  "
            strSQL &= " t1.Date <=@DateTo and t1.Date >=@DateFrom and "
            strSQL &= " t2.Comment=@Comment"
            strSQL &= " group by t1.Cassa,t2.Comment,t1.LinkNumber"
            strSQL &= " order by t1.Cassa,t2.Comment,t1.LinkNumber"

            _SQLCommand.CommandTimeout = 60
            _SQLCommand.Connection = _SQLConnection
            _SQLCommand.CommandType = CommandType.Text
            _SQLCommand.CommandText = strSQL

            _SQLConnection.Open()
            If _SQLConnection.State = ConnectionState.Open Then
                _SQLDataReader = _SQLCommand.ExecuteReader(CommandBehavior.SingleResult)

                _WaitFormClass.Initwork(1, 1, _Maximum)

                Do While _SQLDataReader.Read
                    _WaitFormClass.DoWork()
                    _Count += 1
                    ' As in the cash import, the asset and CustomersFrom are re-fetched into uow
                    ' by Oid, and LinkNumber is trimmed before the call.
                    BaseImport.Import_GLCompensation(_SQLDataReader("Cassa"), uow.GetObjectByKey(Of LiquidAssets)(_LiquidAsset.Oid), LTrim(RTrim(_SQLDataReader("LinkNumber"))), uow, uow.GetObjectByKey(Of CustomersFrom)(im.CustomersFrom.Oid), strConnection)

                    If _Count Mod 1000 <> 0 Then
                        uow.CommitChanges()
                    End If
                Loop

            End If
            _SQLConnection.Close()
            uow.CommitChanges()
            _WaitFormClass.FinalWork()
        End If
        Exit Sub
    End Sub
    ''' <summary>
    ''' Rebuilds the Egyedi name hierarchy as UniqueObjects. Each source row's name becomes an
    ''' object, found by Name or newly created, and is linked to the object named by its parent row
    ''' when one exists.
    ''' </summary>
    Private Sub Import_UniqueObject_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_UniqueObject.Execute

        Dim assist As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim uow As New UnitOfWork(assist.Session.DataLayer)
        Dim im As SQLImports = TryCast(Me.View.SelectedObjects(0), SQLImports)


        Dim strSQL As String
        Dim strConnection As String
        strConnection = String.Format(" User ID={0}; ", im.SQLUser)
        strConnection &= String.Format(" Password={0};", im.SQLPassword)
        strConnection &= " Pooling=false;"
        strConnection &= String.Format(" Data Source={0};", im.SQLServer)
        strConnection &= " Initial Catalog=sql_Cassa"
        Dim _SQLConnection As New SqlConnection(strConnection)
        Dim _SQLCommand As New SqlCommand()
        _Maximum = 0
        ' Any exception stops the loop and is shown in a message box; the connection close and
        ' FinalWork after the Try still run.
        Try
            strSQL = "select DB=count(*)"
            strSQL &= " from Egyedi"

            _SQLCommand.CommandTimeout = 60
            _SQLCommand.Connection = _SQLConnection
            _SQLCommand.CommandType = CommandType.Text
            _SQLCommand.CommandText = strSQL

            _SQLConnection.Open()
            Dim _SQLDataReader As SqlDataReader

            If _SQLConnection.State = ConnectionState.Open Then
                _SQLDataReader = _SQLCommand.ExecuteReader(CommandBehavior.SingleResult)
                While _SQLDataReader.Read
                    _Maximum = _SQLDataReader("DB")
                End While
            End If
            _SQLConnection.Close()
            ' The left self-join keeps rows without a parent, giving them a null
            ' Megnevezés_Parent.
            strSQL = "select t1.Megnevezés,Megnevezés_Parent=t2.Megnevezés"
            strSQL &= " from Egyedi t1 left join Egyedi t2 on"
            strSQL &= " t1.ParentID=t2.ID"
            ' Ordering by LevelID first means that when a parent's LevelID is lower than its
            ' child's, the parent is created and committed before the child looks it up.
            strSQL &= " order by t1.LevelID,t1.Megnevezés"


            _SQLCommand.CommandTimeout = 60
            _SQLCommand.Connection = _SQLConnection
            _SQLCommand.CommandType = CommandType.Text
            _SQLCommand.CommandText = strSQL

            _SQLConnection.Open()
            If _SQLConnection.State = ConnectionState.Open Then
                _SQLDataReader = _SQLCommand.ExecuteReader(CommandBehavior.SingleResult)

                _WaitFormClass.Initwork(1, 1, _Maximum)
                Do While _SQLDataReader.Read
                    _WaitFormClass.DoWork()

                    ' Lookup is by name alone, so an existing UniqueObjects with that name is
                    ' updated instead of duplicated, and source rows sharing a name end up as one
                    ' object.
                    Dim obj As UniqueObjects = uow.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", _SQLDataReader("Megnevezés")))

                    Dim parentobj As UniqueObjects = uow.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", _SQLDataReader("Megnevezés_Parent")))
                    If obj Is Nothing Then
                        obj = New UniqueObjects(uow)
                    End If
                    obj.Name = _SQLDataReader("Megnevezés")
                    ' When no object carries the parent's name, Parent is left as it was, not
                    ' cleared.
                    If Not parentobj Is Nothing Then
                        obj.Parent = parentobj
                    End If
                    obj.Save()
                    ' Committing each row writes the new object to the database, so later rows
                    ' whose parent has this name can find it with FindObject.
                    uow.CommitChanges()
                    ' DoEvents lets the form process pending messages between rows during the long
                    ' loop.
                    System.Windows.Forms.Application.DoEvents()

                Loop

            End If
        Catch ex As Exception
            XtraMessageBox.Show(ex.Message)
        End Try
        ' This Close runs on both paths, after normal completion and after the Catch has shown an
        ' error.
        _SQLConnection.Close()

        _WaitFormClass.FinalWork()
        Exit Sub
    End Sub
    ''' <summary>
    ''' Counts the Számlaössz rows for the progress maximum and reads them in ascending ID order.
    ''' For each row it runs a query for the Számla rows with the same Bizonylatszám on a second
    ''' connection.
    ''' </summary>
    Private Sub Import_Invoices_Business_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_Invoices_Business.Execute
        ' Error 91 (object variable not set) and error 13 (type mismatch) resume at the next
        ' statement. Any other error leaves the sub through L0, which closes the connections,
        ' calls FinalWork and shows the error.
        On Error GoTo L0

        Dim assist As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim uow As New UnitOfWork(assist.Session.DataLayer)
        Dim im As SQLImports = TryCast(Me.View.SelectedObjects(0), SQLImports)


        Dim strSQL As String
        Dim strConnection As String
        strConnection = String.Format(" User ID={0}; ", im.SQLUser)
        strConnection &= String.Format(" Password={0};", im.SQLPassword)
        strConnection &= " Pooling=false;"
        strConnection &= String.Format(" Data Source={0};", im.SQLServer)
        strConnection &= " Initial Catalog=sql_Cassa"
        Dim _SQLConnection As New SqlConnection(strConnection)
        Dim _SQLCommand As New SqlCommand()
        ' A second connection and command are needed because the outer reader keeps _SQLConnection
        ' busy for the whole loop, and a connection cannot run another command while its reader is
        ' open.
        Dim _SQLCommand_1 As New SqlCommand()
        Dim _SQLConnection_1 As New SqlConnection(strConnection)

        _Maximum = 0

        strSQL = "select DB=count(*)"
        strSQL &= " from Számlaössz"

        _SQLCommand.CommandTimeout = 60
        _SQLCommand.Connection = _SQLConnection
        _SQLCommand.CommandType = CommandType.Text
        _SQLCommand.CommandText = strSQL

        _SQLConnection.Open()
        Dim _SQLDataReader As SqlDataReader

        If _SQLConnection.State = ConnectionState.Open Then
            _SQLDataReader = _SQLCommand.ExecuteReader(CommandBehavior.SingleResult)
            While _SQLDataReader.Read
                _Maximum = _SQLDataReader("DB")
            End While
        End If
        _SQLConnection.Close()
        strSQL = "select *"
        strSQL &= " from Számlaössz"
        strSQL &= " order by ID asc"


        _SQLCommand.CommandTimeout = 60
        _SQLCommand.Connection = _SQLConnection
        _SQLCommand.CommandType = CommandType.Text
        _SQLCommand.CommandText = strSQL

        _SQLConnection.Open()
        If _SQLConnection.State = ConnectionState.Open Then
            _SQLDataReader = _SQLCommand.ExecuteReader(CommandBehavior.SingleResult)

            _WaitFormClass.Initwork(1, 1, _Maximum)
            Dim existingHeader As InvoiceHeader
            Dim _SQLDataReader_1 As SqlDataReader
            ' The second connection is opened once, before the loop, and serves every per-row
            ' query; it is closed after the loop or in the handler at L0.
            _SQLConnection_1.Open()
            Do While _SQLDataReader.Read
                _WaitFormClass.DoWork()
                existingHeader = uow.FindObject(Of InvoiceHeader)(CriteriaOperator.Parse("DocumentNumber=? and CustomersFrom.Oid=?", _SQLDataReader("Bizonylatszám"), im.CustomersFrom.Oid))

                strSQL = "select * from Számla"
                strSQL &= " Where Bizonylatszám=@Bizonylatszam"

                ' Clearing first keeps exactly one @Bizonylatszam parameter on the reused command,
                ' bound to the current row's document number.
                _SQLCommand_1.Parameters.Clear()
                _SQLCommand_1.Parameters.AddWithValue("@Bizonylatszam", _SQLDataReader("Bizonylatszám"))
                _SQLCommand_1.CommandTimeout = 60
                _SQLCommand_1.Connection = _SQLConnection_1
                _SQLCommand_1.CommandType = CommandType.Text
                _SQLCommand_1.CommandText = strSQL

                If _SQLConnection_1.State = ConnectionState.Open Then
                    _SQLDataReader_1 = _SQLCommand_1.ExecuteReader(CommandBehavior.SingleResult)

                    Do While _SQLDataReader_1.Read

                    Loop
                    ' The inner reader must be closed before the next outer row, or the next
                    ' ExecuteReader on _SQLConnection_1 would fail while it is still open.
                    _SQLDataReader_1.Close()

                End If

            Loop

        End If

        _SQLConnection_1.Close()
        _SQLConnection.Close()
        _WaitFormClass.FinalWork()
        ' Exit Sub keeps the normal path from falling through into the error handler.
        Exit Sub
L0:
        If Err.Number = 91 Or Err.Number = 13 Then Resume Next
        ' The description is copied before the cleanup calls, so the message box shows the error
        ' that sent control to L0.
        Dim _ErrorText As String = Err.Description
        If Not _SQLConnection_1 Is Nothing Then
            _SQLConnection_1.Close()
        End If
        If Not _SQLConnection Is Nothing Then
            _SQLConnection.Close()
        End If
        _WaitFormClass.FinalWork()
        XtraMessageBox.Show(_ErrorText)
    End Sub
    ''' <summary>
    ''' Rebuilds the Költségviselő name hierarchy as CostHolder objects in the same way as the
    ''' unique-object import: by name lookup, creation when missing, and a parent link when the
    ''' parent's name is found.
    ''' </summary>
    Private Sub Import_CostHolder_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_CostHolder.Execute

        Dim assist As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim uow As New UnitOfWork(assist.Session.DataLayer)
        Dim im As SQLImports = TryCast(Me.View.SelectedObjects(0), SQLImports)


        Dim strSQL As String
        Dim strConnection As String
        strConnection = String.Format(" User ID={0}; ", im.SQLUser)
        strConnection &= String.Format(" Password={0};", im.SQLPassword)
        strConnection &= " Pooling=false;"
        strConnection &= String.Format(" Data Source={0};", im.SQLServer)
        strConnection &= " Initial Catalog=sql_Cassa"
        Dim _SQLConnection As New SqlConnection(strConnection)
        Dim _SQLCommand As New SqlCommand()
        _Maximum = 0
        Try

            strSQL = "select DB=count(*)"
            strSQL &= " from Költségviselő"

            _SQLCommand.CommandTimeout = 60
            _SQLCommand.Connection = _SQLConnection
            _SQLCommand.CommandType = CommandType.Text
            _SQLCommand.CommandText = strSQL

            _SQLConnection.Open()
            Dim _SQLDataReader As SqlDataReader

            If _SQLConnection.State = ConnectionState.Open Then
                _SQLDataReader = _SQLCommand.ExecuteReader(CommandBehavior.SingleResult)
                While _SQLDataReader.Read
                    _Maximum = _SQLDataReader("DB")
                End While
            End If
            _SQLConnection.Close()
            ' The left self-join keeps top-level rows, and ordering by LevelID then name lets
            ' parents with lower levels be created before their children.
            strSQL = "select t1.Megnevezés,Megnevezés_Parent=t2.Megnevezés"
            strSQL &= " from Költségviselő t1 left join Költségviselő t2 on"
            strSQL &= " t1.ParentID=t2.ID"
            strSQL &= " order by t1.LevelID,t1.Megnevezés"


            _SQLCommand.CommandTimeout = 60
            _SQLCommand.Connection = _SQLConnection
            _SQLCommand.CommandType = CommandType.Text
            _SQLCommand.CommandText = strSQL

            _SQLConnection.Open()
            If _SQLConnection.State = ConnectionState.Open Then
                _SQLDataReader = _SQLCommand.ExecuteReader(CommandBehavior.SingleResult)

                _WaitFormClass.Initwork(1, 1, _Maximum)
                Do While _SQLDataReader.Read
                    _WaitFormClass.DoWork()

                    ' An existing CostHolder with the same Name is reused, so running the import
                    ' again updates names and parents instead of adding copies.
                    Dim obj As CostHolder = uow.FindObject(Of CostHolder)(CriteriaOperator.Parse("Name=?", _SQLDataReader("Megnevezés")))

                    Dim parentobj As CostHolder = uow.FindObject(Of CostHolder)(CriteriaOperator.Parse("Name=?", _SQLDataReader("Megnevezés_Parent")))
                    If obj Is Nothing Then
                        obj = New CostHolder(uow)
                    End If
                    obj.Name = _SQLDataReader("Megnevezés")
                    If Not parentobj Is Nothing Then
                        obj.Parent = parentobj
                    End If
                    obj.Save()
                    ' Each row is committed at once so that later FindObject calls for parent
                    ' names see the objects created earlier in the loop; there is no DoEvents
                    ' here, unlike the unique-object import.
                    uow.CommitChanges()

                Loop

            End If
        Catch ex As Exception
            XtraMessageBox.Show(ex.Message)
        End Try
        ' Runs after both the normal path and the Catch, so the connection is closed and FinalWork
        ' is called even when an exception was shown.
        _SQLConnection.Close()

        _WaitFormClass.FinalWork()

        Exit Sub
    End Sub
End Class

' Imports customers, countries, a controlling hierarchy and a chart of accounts from SQL Server
' into XPO business objects, one action handler per kind of data. Each handler reads the server,
' user and password from the selected SQLImports object, runs a count query to size the shared
' _WaitFormClass progress through the class field _Maximum, and then reads the source rows. For
' each row it finds or creates the matching object in its own UnitOfWork on the view's data layer
' and commits at once. Customer rows link to CountryExtend and CustomersGLParameters records found
' by ShortName, so those records must already exist for the links to be set.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Xpo
Imports System.Data
Imports AlroNix.Module
Imports AlroNix.Module.BusinessObjects
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Validation

Partial Public Class SQLImportsVC
    Inherits ViewController

    ''' <summary>
    ''' Imports the Ügyféltörzs table from sql_Main into one of three customer classes, chosen per
    ''' row. PersistenceValidationController is switched off for the whole run so that validation
    ''' rules cannot block Save or CommitChanges, and the Finally block switches it back on.
    ''' Exceptions are not caught here, so they reach the caller, unlike the other three handlers,
    ''' which show them in a message box.
    ''' </summary>
    Private Sub Import_Customers_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_Customers.Execute
        Dim _PersistentValidationController As PersistenceValidationController = Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)()
        _PersistentValidationController.Active.SetItemValue("", False)
        Try
        ' The UnitOfWork shares only the data layer with the view, so imported objects are
        ' committed on their own, apart from any edits pending in the view's object space.
        Dim _ObjectSpaceP As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _SessionP As New UnitOfWork(_ObjectSpaceP.Session.DataLayer)
        ' Requires the first selected object to be a SQLImports record, since it supplies the
        ' credentials and server used below.
        Dim _CurrentSQlImports As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)
        Dim _Command As String
        ' For user u, password p and server s, the result is " User ID=u;  Password=p;
        ' Pooling=false; Data Source=s; Initial Catalog=sql_Main". With Pooling=false, each Open
        ' creates a new physical connection and each Close ends it.
        Dim _ConnectionString As String = String.Format(" User ID={0}; ",
                                                     _CurrentSQlImports.SQLUser)
        _ConnectionString += String.Format(" Password={0};",
                                         _CurrentSQlImports.SQLPassword)
        _ConnectionString += " Pooling=false;"
        _ConnectionString += String.Format(" Data Source={0};",
                                         _CurrentSQlImports.SQLServer)
        _ConnectionString += " Initial Catalog=sql_Main"
        Dim _Connection As New SqlClient.SqlConnection(_ConnectionString)
        Dim _Command_Main As New SqlClient.SqlCommand
        Dim _DataReader_Main As SqlClient.SqlDataReader
        ' _Maximum is a class-level field that every import handler shares. It is reset here so
        ' that a count left over from an earlier import cannot size this progress bar.
        _Maximum = 0
        ' The count repeats the main query's left join to Ügyféltörzs_Kapcsolat, so the progress
        ' total counts the same joined rows the main loop reads.
        _Command = "select DB=count(*)"
        _Command += " from Ügyféltörzs t1 left join "
        _Command += " Ügyféltörzs_Kapcsolat t2 on"
        _Command += " t1.Ügyfélszám=t2.Ügyfélszám"
        _Command_Main.CommandTimeout = 60
        _Command_Main.Connection = _Connection
        _Command_Main.CommandType = CommandType.Text
        _Command_Main.CommandText = _Command
        _Connection.Open()
        If _Connection.State = ConnectionState.Open Then
            _DataReader_Main = _Command_Main.ExecuteReader(CommandBehavior.SingleResult)
            ' The count query returns one row, so the loop leaves _Maximum holding that single
            ' value.
            While _DataReader_Main.Read
                _Maximum = _DataReader_Main("DB")
            End While
        End If
        ' The connection is closed before the next query so that the same connection and command
        ' objects can be reused for the row query.
        _Connection.Close()
        ' Every column is wrapped in isnull, so no DBNull reaches the direct assignments below,
        ' such as Name = reader("Név"). Beszállító is 1 when the customer number appears in the
        ' grouped t4 subquery built from Rendelés_Lezárt joined to vv_Ügyféltörzs_Telephely2 on
        ' Ügyfélszámx10. Otherwise it is 0.
        _Command = "select Ügyfélszám=isnull(t1.Ügyfélszám,0),Név=isnull(t1.Név,''),Országjel=isnull(t1.Országjel,''),"
        _Command += " Irányítószám=isnull(t1.Irányítószám,''), Város=isnull(t1.Város,''), Utca=isnull(t1.Utca,''), "
        _Command += " Bankszámlaszám=isnull(t1.Bankszámlaszám,''),AdószámEU=isnull(t1.AdószámEU,''),"
        _Command += " Adószám=isnull(t1.Adószám,''),Leírás=isnull(t3.Leírás,''),Tipus=isnull(t1.Tipus,0),"
        _Command += " Beszállító=case when t4.Ügyfélszám is null then 0 else 1 end,"
        _Command += " Hitelkeret_Összeg=isnull(t1.Hitelkeret_Összeg,0),Hitelkeret_Nap=isnull(t1.Hitelkeret_Nap,0),"
        _Command += " Telefon=isnull(t1.Telefon,''),Fax=isnull(t1.Fax,''),EMail=isnull(t1.EMail,''),WEB=isnull(t1.WEB,'')"
        _Command += " from Ügyféltörzs t1 left join "
        _Command += " Ügyféltörzs_Kapcsolat t2 on"
        _Command += " t1.Ügyfélszám=t2.Ügyfélszám left join Ügyféltörzs_Mode t3 on"
        _Command += " t1.Mode=t3.Mode left join "
        _Command += " (select Ügyfélszám=t2.Ügyfélszám"
        _Command += " from sql_Main..Rendelés_Lezárt t1 left join sql_Main..vv_Ügyféltörzs_Telephely2 t2 on"
        _Command += " t1.Ügyfélszám = t2.Ügyfélszámx10"
        _Command += " group by t2.Ügyfélszám) t4 on"
        _Command += " t1.Ügyfélszám=t4.Ügyfélszám"

        ' The same command object is reused, so only its text actually changes. The other settings
        ' are assigned again to the same values.
        _Command_Main.CommandTimeout = 60
        _Command_Main.Connection = _Connection
        _Command_Main.CommandType = CommandType.Text
        _Command_Main.CommandText = _Command

        _Connection.Open()
        Dim _xCustomers As Customers
        Dim _in_xCustomers As CustomersOrder
        Dim _in_xCustomersFrom As CustomersFrom
        Dim _in_xAddress As DevExpress.Persistent.BaseImpl.Address
        Dim _in_xCountry As CountryExtend
        Dim _in_xCustomersGLParameters As CustomersGLParameters

        If _Connection.State = ConnectionState.Open Then
            _DataReader_Main = _Command_Main.ExecuteReader(CommandBehavior.SingleResult)
            ' Progress starts with the count from the first query as its maximum, and DoWork
            ' advances it once per row read.
            _WaitFormClass.Initwork(1, 1, _Maximum)
            While _DataReader_Main.Read
                _WaitFormClass.DoWork()
                ' Tipus is tested before Beszállító. A row with Tipus 4 and Beszállító 1 becomes a
                ' CustomersFrom. A row with Tipus 2 and Beszállító 1 becomes a CustomersOrder. A
                ' row with Tipus 2 and Beszállító 0 becomes a Customers.
                If _DataReader_Main("Tipus") = 4 Then
                    ' The True argument makes the lookup include deleted objects, so a record
                    ' deleted earlier with the same customer number is reused instead of created
                    ' again. The number is matched as a string, for example 1234 becomes "1234".
                    _in_xCustomersFrom = _SessionP.FindObject(Of CustomersFrom)(CriteriaOperator.Parse("CustomerNumber=?", CStr(_DataReader_Main("Ügyfélszám"))), True)
                    If _in_xCustomersFrom Is Nothing Then
                        _in_xCustomersFrom = New CustomersFrom(_SessionP)
                    End If
                    _in_xCustomersFrom.CustomerNumber = _DataReader_Main("Ügyfélszám").ToString
                    _in_xCustomersFrom.Name = _DataReader_Main("Név")
                    _in_xCustomersFrom.FullName = _DataReader_Main("Név")

                    ' If no CountryExtend has this ShortName, the result is Nothing, and the
                    ' address below is stored without a country.
                    _in_xCountry = _SessionP.FindObject(Of CountryExtend)(CriteriaOperator.Parse("ShortName=?", _DataReader_Main("Országjel")))
                    ' An existing Address with the same city, zip, street and country is reused.
                    ' As a result, several imported customers can end up pointing to one shared
                    ' Address object.
                    _in_xAddress = _SessionP.FindObject(Of DevExpress.Persistent.BaseImpl.Address)(CriteriaOperator.Parse("City=? and ZipPostal=? and Street=? and Country=?", _DataReader_Main("Város"), _DataReader_Main("Irányítószám"), _DataReader_Main("Utca"), _in_xCountry))

                    ' An address that is already linked keeps its city, zip and street. Only its
                    ' country is refreshed. If that Address is shared, the new country applies to
                    ' every customer that uses it.
                    If _in_xCustomersFrom.Address1 Is Nothing Then
                        If _in_xAddress Is Nothing Then
                            _in_xAddress = New DevExpress.Persistent.BaseImpl.Address(_SessionP)
                        End If
                        _in_xAddress.Country = _in_xCountry
                        _in_xAddress.City = _DataReader_Main("Város").ToString
                        _in_xAddress.ZipPostal = _DataReader_Main("Irányítószám").ToString
                        _in_xAddress.Street = _DataReader_Main("Utca").ToString
                        _in_xCustomersFrom.Address1 = _in_xAddress
                    Else
                        _in_xCustomersFrom.Address1.Country = _in_xCountry
                    End If

                    _in_xCustomersFrom.VATNumber = _DataReader_Main("Adószám").ToString
                    _in_xCustomersFrom.VATNumberEU = _DataReader_Main("AdószámEU").ToString
                    _in_xCustomersFrom.Email = _DataReader_Main("EMail")
                    _in_xCustomersFrom.WebSite = _DataReader_Main("WEB")

                    ' The Leírás value comes from Ügyféltörzs_Mode through the customer's Mode.
                    ' When no CustomersGLParameters has that ShortName, the customer's link is set
                    ' to Nothing, which replaces any earlier link.
                    _in_xCustomersGLParameters = _SessionP.FindObject(Of CustomersGLParameters)(CriteriaOperator.Parse("ShortName=?", _DataReader_Main("Leírás")))
                    _in_xCustomersFrom.CustomersGLParameters = _in_xCustomersGLParameters
                    ' CustomersFrom records get no credit line values. Only the two other branches
                    ' copy Hitelkeret_Összeg and Hitelkeret_Nap.
                    _in_xCustomersFrom.Save()
                Else

                    ' This branch copies the same fields as the Tipus 4 branch and adds the credit
                    ' line amount and day count.
                    If _DataReader_Main("Beszállító") = 1 Then
                        _in_xCustomers = _SessionP.FindObject(Of CustomersOrder)(CriteriaOperator.Parse("CustomerNumber=?", CStr(_DataReader_Main("Ügyfélszám"))), True)
                        If _in_xCustomers Is Nothing Then
                            _in_xCustomers = New CustomersOrder(_SessionP)
                        End If
                        _in_xCustomers.CustomerNumber = _DataReader_Main("Ügyfélszám").ToString
                        _in_xCustomers.Name = _DataReader_Main("Név")
                        _in_xCustomers.FullName = _DataReader_Main("Név")

                        _in_xCountry = _SessionP.FindObject(Of CountryExtend)(CriteriaOperator.Parse("ShortName=?", _DataReader_Main("Országjel")))
                        _in_xAddress = _SessionP.FindObject(Of DevExpress.Persistent.BaseImpl.Address)(CriteriaOperator.Parse("City=? and ZipPostal=? and Street=? and Country=?", _DataReader_Main("Város"), _DataReader_Main("Irányítószám"), _DataReader_Main("Utca"), _in_xCountry))

                        If _in_xCustomers.Address1 Is Nothing Then
                            If _in_xAddress Is Nothing Then
                                _in_xAddress = New DevExpress.Persistent.BaseImpl.Address(_SessionP)
                            End If
                            _in_xAddress.Country = _in_xCountry
                            _in_xAddress.City = _DataReader_Main("Város").ToString
                            _in_xAddress.ZipPostal = _DataReader_Main("Irányítószám").ToString
                            _in_xAddress.Street = _DataReader_Main("Utca").ToString
                            _in_xCustomers.Address1 = _in_xAddress
                        Else
                            _in_xCustomers.Address1.Country = _in_xCountry
                        End If

                        _in_xCustomers.VATNumber = _DataReader_Main("Adószám").ToString
                        _in_xCustomers.VATNumberEU = _DataReader_Main("AdószámEU").ToString
                        _in_xCustomers.Email = _DataReader_Main("EMail")
                        _in_xCustomers.WebSite = _DataReader_Main("WEB")

                        _in_xCustomersGLParameters = _SessionP.FindObject(Of CustomersGLParameters)(CriteriaOperator.Parse("ShortName=?", _DataReader_Main("Leírás")))
                        _in_xCustomers.CustomersGLParameters = _in_xCustomersGLParameters

                        _in_xCustomers.CreditlineAmountHUF = _DataReader_Main("Hitelkeret_Összeg")
                        _in_xCustomers.CreditlineDay = _DataReader_Main("Hitelkeret_Nap")

                        _in_xCustomers.Save()
                        _xCustomers = _in_xCustomers
                    Else
                        ' Ordinary customers are matched by customer number, including deleted
                        ' records, the same way the other two branches match theirs.
                        _xCustomers = _SessionP.FindObject(Of Customers)(CriteriaOperator.Parse("CustomerNumber=?", CStr(_DataReader_Main("Ügyfélszám"))), True)
                        If _xCustomers Is Nothing Then
                            _xCustomers = New Customers(_SessionP)
                        End If
                        _xCustomers.CustomerNumber = _DataReader_Main("Ügyfélszám").ToString
                        _xCustomers.Name = _DataReader_Main("Név")

                        _xCustomers.FullName = _DataReader_Main("Név")

                        _in_xCountry = _SessionP.FindObject(Of CountryExtend)(CriteriaOperator.Parse("ShortName=?", _DataReader_Main("Országjel")))
                        _in_xAddress = _SessionP.FindObject(Of DevExpress.Persistent.BaseImpl.Address)(CriteriaOperator.Parse("City=? and ZipPostal=? and Street=? and Country=?", _DataReader_Main("Város"), _DataReader_Main("Irányítószám"), _DataReader_Main("Utca"), _in_xCountry))

                        If _xCustomers.Address1 Is Nothing Then
                            If _in_xAddress Is Nothing Then
                                _in_xAddress = New DevExpress.Persistent.BaseImpl.Address(_SessionP)
                            End If
                            _in_xAddress.Country = _in_xCountry
                            _in_xAddress.City = _DataReader_Main("Város").ToString
                            _in_xAddress.ZipPostal = _DataReader_Main("Irányítószám").ToString
                            _in_xAddress.Street = _DataReader_Main("Utca").ToString
                            _xCustomers.Address1 = _in_xAddress
                        Else
                            _xCustomers.Address1.Country = _in_xCountry
                        End If

                        _xCustomers.VATNumber = _DataReader_Main("Adószám").ToString
                        _xCustomers.VATNumberEU = _DataReader_Main("AdószámEU").ToString
                        _xCustomers.Email = _DataReader_Main("EMail")
                        _xCustomers.WebSite = _DataReader_Main("WEB")

                        _in_xCustomersGLParameters = _SessionP.FindObject(Of CustomersGLParameters)(CriteriaOperator.Parse("ShortName=?", _DataReader_Main("Leírás")))
                        _xCustomers.CustomersGLParameters = _in_xCustomersGLParameters

                        ' Both credit line columns default to 0 through isnull, so a customer with
                        ' no credit line in the source gets 0 for the amount and 0 for the days.
                        _xCustomers.CreditlineAmountHUF = _DataReader_Main("Hitelkeret_Összeg")
                        _xCustomers.CreditlineDay = _DataReader_Main("Hitelkeret_Nap")

                        _xCustomers.Save()
                    End If

                End If

                ' The commit happens after every row. This lets the next row's database lookups
                ' find addresses and customers created by earlier rows, and it means a failure
                ' partway through keeps all rows committed before it.
                _SessionP.CommitChanges()
            End While
        End If
        _Connection.Close()
        _SessionP.Dispose()
        Finally
        ' The Finally block runs even when an exception escapes. It closes the progress display
        ' and turns validation back on for the rest of the application.
        _WaitFormClass.FinalWork()
        _PersistentValidationController.Active.SetItemValue("", True)
        End Try

    End Sub

    ''' <summary>
    ''' Imports country codes from Ügyféltörzs_Országjel in sql_Cassa into CountryExtend. Only
    ''' countries that are not yet present are created, and existing ones are left unchanged. Any
    ''' exception is shown in a message box, after which the progress display is still closed.
    ''' </summary>
    Private Sub Import_Country_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_Country.Execute
        Dim _ObjectSpaceP As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _SessionP As New UnitOfWork(_ObjectSpaceP.Session.DataLayer)
        Dim _CurrentSQlImports As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)
        Dim _Command As String
        Dim _ConnectionString As String = String.Format(" User ID={0}; ",
                                                     _CurrentSQlImports.SQLUser)
        _ConnectionString += String.Format(" Password={0};",
                                         _CurrentSQlImports.SQLPassword)
        _ConnectionString += " Pooling=false;"
        _ConnectionString += String.Format(" Data Source={0};",
                                         _CurrentSQlImports.SQLServer)
        _ConnectionString += " Initial Catalog=sql_Cassa"
        Dim _Connection As New SqlClient.SqlConnection(_ConnectionString)
        Dim _Command_Main As New SqlClient.SqlCommand
        Dim _DataReader_Main As SqlClient.SqlDataReader
        Dim _xCountryExtend As CountryExtend
        ' _Maximum is reset before the Try block, so a failure in the count query leaves it at 0
        ' and not at a value from another import.
        _Maximum = 0
        Try

            _Command = "select DB=count(*)"
            _Command += " from Ügyféltörzs_Országjel"
            _Command_Main.CommandTimeout = 60
            _Command_Main.Connection = _Connection
            _Command_Main.CommandType = CommandType.Text
            _Command_Main.CommandText = _Command
            _Connection.Open()
            If _Connection.State = ConnectionState.Open Then
                _DataReader_Main = _Command_Main.ExecuteReader(CommandBehavior.SingleResult)
                While _DataReader_Main.Read
                    _Maximum = _DataReader_Main("DB")
                End While
            End If
            _Connection.Close()
            _Command = "select t1.Megnevezés,t1.Országjel"
            _Command += " from Ügyféltörzs_Országjel t1 "

            _Command_Main.CommandTimeout = 60
            _Command_Main.Connection = _Connection
            _Command_Main.CommandType = CommandType.Text
            _Command_Main.CommandText = _Command

            _Connection.Open()
            If _Connection.State = ConnectionState.Open Then
                _DataReader_Main = _Command_Main.ExecuteReader(CommandBehavior.SingleResult)
                _WaitFormClass.Initwork(1, 1, _Maximum)
                While _DataReader_Main.Read
                    _WaitFormClass.DoWork()

                    ' The lookup includes deleted objects, so a deleted country with the same
                    ' ShortName counts as present and is not created again.
                    _xCountryExtend = _SessionP.FindObject(Of CountryExtend)(CriteriaOperator.Parse("ShortName=?", _DataReader_Main("Országjel")), True)
                    If _xCountryExtend Is Nothing Then
                        _xCountryExtend = New CountryExtend(_SessionP)
                        ' Name and ShortName are set only on new objects. A country whose
                        ' Megnevezés changed in the source keeps its old name here.
                        _xCountryExtend.Name = _DataReader_Main("Megnevezés")
                        _xCountryExtend.ShortName = _DataReader_Main("Országjel")
                        _xCountryExtend.Save()
                    Else

                    End If

                    _SessionP.CommitChanges()
                    ' DoEvents lets the form process pending messages between rows, so the
                    ' progress display can repaint during a long import.
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If
            _Connection.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        _WaitFormClass.FinalWork()
    End Sub

    ''' <summary>
    ''' Imports the self-referencing Controlling table from sql_Cassa. Each row gets its name, and
    ''' gets its parent when a parent with that name already exists. Rows come ordered by LevelID
    ''' and then by name, and a parent is linked only if it was committed in an earlier row or an
    ''' earlier run.
    ''' </summary>
    Private Sub Import_Controlling_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_Controlling.Execute
        Dim _ObjectSpaceP As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _SessionP As New UnitOfWork(_ObjectSpaceP.Session.DataLayer)
        Dim _CurrentSQlImports As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)
        Dim _Command As String
        Dim _ConnectionString As String = String.Format(" User ID={0}; ",
                                                     _CurrentSQlImports.SQLUser)
        _ConnectionString += String.Format(" Password={0};",
                                         _CurrentSQlImports.SQLPassword)
        _ConnectionString += " Pooling=false;"
        _ConnectionString += String.Format(" Data Source={0};",
                                         _CurrentSQlImports.SQLServer)
        _ConnectionString += " Initial Catalog=sql_Cassa"
        Dim _Connection As New SqlClient.SqlConnection(_ConnectionString)
        Dim _Command_Main As New SqlClient.SqlCommand
        Dim _DataReader_Main As SqlClient.SqlDataReader

        _Maximum = 0
        Try
            _Command = "select DB=count(*)"
            _Command += " from Controlling"
            _Command_Main.CommandTimeout = 60
            _Command_Main.Connection = _Connection
            _Command_Main.CommandType = CommandType.Text
            _Command_Main.CommandText = _Command
            _Connection.Open()
            If _Connection.State = ConnectionState.Open Then
                _DataReader_Main = _Command_Main.ExecuteReader(CommandBehavior.SingleResult)
                While _DataReader_Main.Read
                    _Maximum = _DataReader_Main("DB")
                End While
            End If
            _Connection.Close()
            ' The self-join turns ParentID into the parent's name, because the target objects are
            ' matched by Name rather than by source ID.
            _Command = "select t1.Megnevezés,Megnevezés_Parent=t2.Megnevezés"
            _Command += " from Controlling t1 left join Controlling t2 on"
            _Command += " t1.ParentID=t2.ID"
            _Command += " order by t1.LevelID,t1.Megnevezés"

            _Command_Main.CommandTimeout = 60
            _Command_Main.Connection = _Connection
            _Command_Main.CommandType = CommandType.Text
            _Command_Main.CommandText = _Command

            _Connection.Open()
            Dim _xControlling As Controlling
            Dim _x_par_Controlling As Controlling

            If _Connection.State = ConnectionState.Open Then
                _DataReader_Main = _Command_Main.ExecuteReader(CommandBehavior.SingleResult)
                _WaitFormClass.Initwork(1, 1, _Maximum)
                While _DataReader_Main.Read
                    _WaitFormClass.DoWork()
                    ' Name is the matching key, so duplicate names in the source merge into one
                    ' Controlling object, and the last row read decides its Parent. Without the
                    ' True argument, deleted objects are not matched here.
                    _xControlling = _SessionP.FindObject(Of Controlling)(CriteriaOperator.Parse("Name=?", _DataReader_Main("Megnevezés")))
                    _x_par_Controlling = _SessionP.FindObject(Of Controlling)(CriteriaOperator.Parse("Name=?", _DataReader_Main("Megnevezés_Parent")))

                    If _xControlling Is Nothing Then
                        _xControlling = New Controlling(_SessionP)
                    End If
                    _xControlling.Name = _DataReader_Main("Megnevezés")
                    ' When no parent is found, any Parent already set on an existing object is
                    ' left as it was, not cleared.
                    If _x_par_Controlling Is Nothing Then
                    Else
                        _xControlling.Parent = _x_par_Controlling
                    End If
                    _xControlling.Save()

                    ' Committing each row makes the new object visible to the parent lookups of
                    ' the rows that follow.
                    _SessionP.CommitChanges()
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If
            _Connection.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        _WaitFormClass.FinalWork()
    End Sub

    ''' <summary>
    ''' Imports the self-referencing Költségek table from sql_Cassa into ChartOfAccounts, setting
    ''' name, account number and parent. Rows are ordered only by name. A child read before its
    ''' parent is saved without a Parent in that run, and a later run links it because the parent
    ''' then exists.
    ''' </summary>
    Private Sub Import_ChartsOfAccounts_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_ChartsOfAccounts.Execute
        Dim _ObjectSpaceP As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _SessionP As New UnitOfWork(_ObjectSpaceP.Session.DataLayer)
        Dim _CurrentSQlImports As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)
        Dim _Command As String
        Dim _ConnectionString As String = String.Format(" User ID={0}; ",
                                                     _CurrentSQlImports.SQLUser)
        _ConnectionString += String.Format(" Password={0};",
                                         _CurrentSQlImports.SQLPassword)
        _ConnectionString += " Pooling=false;"
        _ConnectionString += String.Format(" Data Source={0};",
                                         _CurrentSQlImports.SQLServer)
        _ConnectionString += " Initial Catalog=sql_Cassa"
        Dim _Connection As New SqlClient.SqlConnection(_ConnectionString)
        Dim _Command_Main As New SqlClient.SqlCommand
        Dim _DataReader_Main As SqlClient.SqlDataReader
        ' These are declared outside the Try block but are assigned and used only inside the row
        ' loop.
        Dim _xChartOfAccounts As ChartOfAccounts
        Dim _x_par_ChartOfAccounts As ChartOfAccounts
        _Maximum = 0
        Try
            _Command = "select DB=count(*)"
            _Command += " from Költségek"
            _Command_Main.CommandTimeout = 60
            _Command_Main.Connection = _Connection
            _Command_Main.CommandType = CommandType.Text
            _Command_Main.CommandText = _Command
            _Connection.Open()
            If _Connection.State = ConnectionState.Open Then
                _DataReader_Main = _Command_Main.ExecuteReader(CommandBehavior.SingleResult)
                While _DataReader_Main.Read
                    _Maximum = _DataReader_Main("DB")
                End While
            End If
            _Connection.Close()
            _Command = "select t1.Számlaszám,t1.Megnevezés,Megnevezés_Parent=t2.Megnevezés"
            _Command += " from Költségek t1 left join Költségek t2 on"
            _Command += " t1.ParentID=t2.ID"
            _Command += " order by t1.Megnevezés"

            _Command_Main.CommandTimeout = 60
            _Command_Main.Connection = _Connection
            _Command_Main.CommandType = CommandType.Text
            _Command_Main.CommandText = _Command

            _Connection.Open()

            If _Connection.State = ConnectionState.Open Then
                _DataReader_Main = _Command_Main.ExecuteReader(CommandBehavior.SingleResult)
                _WaitFormClass.Initwork(1, 1, _Maximum)
                While _DataReader_Main.Read
                    _WaitFormClass.DoWork()
                    ' InTransaction evaluates the criteria against objects in the unit of work,
                    ' including uncommitted ones, as well as the database. Name is the matching
                    ' key, so two source rows with the same Megnevezés update one object.
                    _xChartOfAccounts = _SessionP.FindObject(Of ChartOfAccounts)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("Name=?", _DataReader_Main("Megnevezés")))
                    _x_par_ChartOfAccounts = _SessionP.FindObject(Of ChartOfAccounts)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("Name=?", _DataReader_Main("Megnevezés_Parent")))

                    If _xChartOfAccounts Is Nothing Then
                        _xChartOfAccounts = New ChartOfAccounts(_SessionP)
                    End If
                    ' The parent is assigned before the name. A row naming itself as its own
                    ' parent is found by the first lookup only if it already exists.
                    If _x_par_ChartOfAccounts Is Nothing Then
                    Else
                        _xChartOfAccounts.Parent = _x_par_ChartOfAccounts
                    End If
                    _xChartOfAccounts.Name = _DataReader_Main("Megnevezés")
                    ' Számlaszám is copied without isnull, unlike the customer columns, and it
                    ' overwrites the account number on every run.
                    _xChartOfAccounts.AccountNumber = _DataReader_Main("Számlaszám")
                    _xChartOfAccounts.Save()

                    _SessionP.CommitChanges()
                    ' The commit and the DoEvents call follow every row, as in the other two cassa
                    ' imports, so a failure keeps all rows committed before it.
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If
            _Connection.Close()
        Catch ex As Exception
            ' The message box reports the error, and the method then continues to FinalWork, so
            ' the progress display closes even after a failure.
            MsgBox(ex.Message)
        End Try
        _WaitFormClass.FinalWork()
    End Sub

End Class

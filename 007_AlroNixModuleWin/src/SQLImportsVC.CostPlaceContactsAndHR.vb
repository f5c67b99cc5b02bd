' Imports cost places, job numbers, cash transactions, contacts and staff from SQL Server catalogs
' into the XPO store. Each action takes the server, user and password from the first selected
' SQLImports object. Every handler follows the same pattern: it builds a connection string to a
' fixed catalog and runs a count(*) query to set _Maximum for the wait form's progress. It then
' reopens the same connection for the data query and upserts objects row by row into a new
' UnitOfWork on the view's data layer. _Maximum and _WaitFormClass are shared with the rest of the
' partial class, and each run calls Initwork, then DoWork once per row, then FinalWork. Commits go
' straight to the database, not through the view's object space.
Imports Microsoft.VisualBasic
Imports System.Linq
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Utils
Imports AlroNix.Module.Win.WaitingForm
Imports DevExpress.ExpressApp.Model
Imports devexpress.persistent.base
Imports System

Partial Public Class SQLImportsVC
    Inherits ViewController

#Region "Master"
    ''' <summary>
    ''' Copies the Költséghely hierarchy into CostPlace objects, matching them by Name. Rows come
    ''' ordered by LevelID, so a child finds its parent by name only if the parent's level sorts
    ''' first; otherwise the child is saved with no Parent.
    ''' </summary>
    Private Sub Import_CostPlace_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_CostPlace.Execute
        Dim ObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ' A fresh UnitOfWork on the same data layer keeps the import apart from the view's object
        ' space, and each CommitChanges writes directly to the database.
        Dim UnitOfWork As New UnitOfWork(ObjectSpace.Session.DataLayer)
        ' Only the first selected object supplies the connection details; any other selected
        ' objects are ignored.
        Dim iSQLImports As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)

        Dim strSQLCommand As String
        ' Pooling is off, so each Open makes a new physical connection. The catalog is fixed to
        ' sql_Cassa whatever the SQLImports record holds.
        Dim strSQLConnection As String = " User ID=" & iSQLImports.SQLUser & "; "
        strSQLConnection &= " Password=" & iSQLImports.SQLPassword & ";"
        strSQLConnection &= " Pooling=false;"
        strSQLConnection &= " Data Source=" & iSQLImports.SQLServer & ";"
        strSQLConnection &= " Initial Catalog=sql_Cassa"

        Dim SQLConnection As New SqlClient.SqlConnection(strSQLConnection)
        Dim SQLCommand As New SqlClient.SqlCommand
        Dim drd As SqlClient.SqlDataReader

        ' Resetting _Maximum means a count query that returns no row leaves the progress maximum
        ' at 0 rather than at the previous import's value.
        _Maximum = 0
        Try
            ' The alias DB names the single count column read back below; the loop keeps the value
            ' of the only row.
            strSQLCommand = "select DB=count(*)"
            strSQLCommand &= " from Költséghely"

            SQLCommand.CommandTimeout = 60
            SQLCommand.Connection = SQLConnection
            SQLCommand.CommandType = CommandType.Text
            SQLCommand.CommandText = strSQLCommand
            SQLConnection.Open()
            If SQLConnection.State = ConnectionState.Open Then
                drd = SQLCommand.ExecuteReader(CommandBehavior.SingleResult)
                Do While drd.Read()
                    _Maximum = drd("DB")
                Loop
            End If
            ' Closing the connection also ends the open reader, which lets the same SqlCommand be
            ' reused with new text on the reopened connection.
            SQLConnection.Close()

            ' The self left join gives each row its parent's Megnevezés, or NULL for a top-level
            ' row.
            strSQLCommand = "select t1.Megnevezés,Megnevezés_Parent=t2.Megnevezés"
            strSQLCommand &= " from Költséghely t1 left join Költséghely t2 on"
            strSQLCommand &= " t1.ParentID=t2.ID"
            strSQLCommand &= " order by t1.LevelID,t1.Megnevezés"

            SQLCommand.CommandTimeout = 60
            SQLCommand.Connection = SQLConnection
            SQLCommand.CommandType = CommandType.Text
            SQLCommand.CommandText = strSQLCommand
            SQLConnection.Open()
            If SQLConnection.State = ConnectionState.Open Then
                drd = SQLCommand.ExecuteReader(CommandBehavior.SingleResult)
                ' The count from the first query becomes the progress maximum, and DoWork advances
                ' it one step per row read.
                _WaitFormClass.Initwork(1, 1, _Maximum)
                Do While drd.Read()
                    _WaitFormClass.DoWork()
                    ' Looking up by Name makes the import safe to rerun: an existing CostPlace
                    ' with that name is updated rather than duplicated. Two source rows with the
                    ' same name end up as one object.
                    Dim ChildObject As CostPlace = UnitOfWork.FindObject(Of CostPlace) _
                        (CriteriaOperator.Parse("Name=?", drd.Item("Megnevezés")))
                    Dim ParentObject As CostPlace = UnitOfWork.FindObject(Of CostPlace) _
                    (CriteriaOperator.Parse("Name=?", drd.Item("Megnevezés_Parent")))

                    If ChildObject Is Nothing Then
                        ChildObject = New CostPlace(UnitOfWork)
                    End If
                    ChildObject.Name = drd.Item("Megnevezés")
                    ' When no parent is found, any Parent set earlier is left untouched, so a
                    ' re-import never detaches a child.
                    If ParentObject Is Nothing Then
                    Else
                        ChildObject.Parent = ParentObject
                    End If
                    ChildObject.Save()
                    ' Committing after every row is what lets later rows find this object as their
                    ' parent, because FindObject without an evaluation behavior searches the
                    ' database rather than uncommitted objects.
                    UnitOfWork.CommitChanges()
                    ' Pumps the UI message queue between rows, so the wait form repaints while the
                    ' loop runs on the UI thread.
                    System.Windows.Forms.Application.DoEvents()
                Loop
            End If
        Catch ex As Exception
            ' Any error ends the import at that row; rows committed before it stay in the
            ' database.
            MsgBox(ex.Message)
        End Try
        SQLConnection.Close()
        _WaitFormClass.FinalWork()
    End Sub
    ''' <summary>
    ''' Does the same import as Import_CostPlace, from Munkaszám into JobNumberObjects. Unlike that
    ''' handler, it calls Initwork before opening the connection and never calls DoEvents inside the
    ''' loop.
    ''' </summary>
    Private Sub JobNumberObject_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles JobNumberObject.Execute
        Dim ObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim UnitOfWork As New UnitOfWork(ObjectSpace.Session.DataLayer)
        Dim iSQLImports As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)

        Dim strSQLCommand As String
        Dim strSQLConnection As String = " User ID=" & iSQLImports.SQLUser & "; "
        strSQLConnection &= " Password=" & iSQLImports.SQLPassword & ";"
        strSQLConnection &= " Pooling=false;"
        strSQLConnection &= " Data Source=" & iSQLImports.SQLServer & ";"
        strSQLConnection &= " Initial Catalog=sql_Cassa"


        Dim SQLConnection As New SqlClient.SqlConnection(strSQLConnection)
        Dim SQLCommand As New SqlClient.SqlCommand
        Dim drd As SqlClient.SqlDataReader

        _Maximum = 0
        Try
            strSQLCommand = "select DB=count(*)"
            strSQLCommand &= " from Munkaszám"

            SQLCommand.CommandTimeout = 60
            SQLCommand.Connection = SQLConnection
            SQLCommand.CommandType = CommandType.Text
            SQLCommand.CommandText = strSQLCommand
            SQLConnection.Open()
            If SQLConnection.State = ConnectionState.Open Then
                drd = SQLCommand.ExecuteReader(CommandBehavior.SingleResult)
                Do While drd.Read()
                    _Maximum = drd("DB")
                Loop
            End If
            SQLConnection.Close()

            strSQLCommand = "select t1.Megnevezés,Megnevezés_Parent=t2.Megnevezés"
            strSQLCommand &= " from Munkaszám t1 left join Munkaszám t2 on"
            strSQLCommand &= " t1.ParentID=t2.ID"
            strSQLCommand &= " order by t1.LevelID,t1.Megnevezés"

            SQLCommand.CommandTimeout = 60
            SQLCommand.Connection = SQLConnection
            SQLCommand.CommandType = CommandType.Text
            SQLCommand.CommandText = strSQLCommand
            ' The progress maximum is set here, before the connection opens, from the count read
            ' above.
            _WaitFormClass.Initwork(1, 1, _Maximum)
            SQLConnection.Open()

            If SQLConnection.State = ConnectionState.Open Then
                drd = SQLCommand.ExecuteReader(CommandBehavior.SingleResult)
                Do While drd.Read()
                    _WaitFormClass.DoWork()
                    Dim ChildObject As JobNumberObjects = UnitOfWork.FindObject(Of JobNumberObjects) _
                        (CriteriaOperator.Parse("Name=?", drd.Item("Megnevezés")))
                    Dim ParentObject As JobNumberObjects = UnitOfWork.FindObject(Of JobNumberObjects) _
                    (CriteriaOperator.Parse("Name=?", drd.Item("Megnevezés_Parent")))

                    If ChildObject Is Nothing Then
                        ChildObject = New JobNumberObjects(UnitOfWork)
                    End If
                    ChildObject.Name = drd.Item("Megnevezés")
                    If ParentObject Is Nothing Then
                    Else
                        ChildObject.Parent = ParentObject
                    End If
                    ChildObject.Save()
                    ' Committed per row so that later rows can find this object as a parent
                    ' through FindObject.
                    UnitOfWork.CommitChanges()
                Loop
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        SQLConnection.Close()
        _WaitFormClass.FinalWork()
    End Sub
#End Region
#Region "Tranzakciók"
    ''' <summary>
    ''' Imports cash transactions for the liquid asset selected in the LiquidAssets_SpecTran list,
    ''' limited to DateFrom through DateTo with both ends included. It makes one
    ''' BaseImport.Import_GLCompensation call for each distinct Cassa, Comment and LinkNumber group.
    ''' </summary>
    Private Sub Import_SpecTran_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_SpecTran.Execute
        Dim ObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim UnitOfWork As New UnitOfWork(ObjectSpace.Session.DataLayer)
        Dim iSQLImports As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)

        Dim strSQLCommand As String
        Dim strSQLConnection As String
        Dim ListPropertyEditor As ListPropertyEditor
        Dim _Count As Int64 = 0

        ' The view must be a DetailView that holds a list item with this id.
        ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("LiquidAssets_SpecTran"), ListPropertyEditor)
        ' With nothing selected in that list, the handler returns before opening any connection.
        Dim LiquidAssets_Anal As LiquidAssets = If(ListPropertyEditor.ListView.SelectedObjects.Count > 0, TryCast(ListPropertyEditor.ListView.SelectedObjects(0), LiquidAssets), Nothing)
        If LiquidAssets_Anal Is Nothing Then
            Exit Sub
        End If

        strSQLConnection = " User ID=" & iSQLImports.SQLUser & "; "
        strSQLConnection &= " Password=" & iSQLImports.SQLPassword & ";"
        strSQLConnection &= " Pooling=false;"
        strSQLConnection &= " Data Source=" & iSQLImports.SQLServer & ";"
        strSQLConnection &= " Initial Catalog=sql_Cassa"


        Dim SQLConnection As New SqlClient.SqlConnection(strSQLConnection)
        Dim SQLCommand As New SqlClient.SqlCommand
        Dim drd As SqlClient.SqlDataReader

        _Maximum = 0
        strSQLCommand = " select DB=count(*) from "
        strSQLCommand &= " (select t2.Comment"
        strSQLCommand &= " from Cassa_Sum t1 join Cassa t2 on"
        strSQLCommand &= " t1.Cassa = t2.Cassa"
        strSQLCommand &= " where "
        ' Dates are written as yyyy/MM/dd text. Format puts the culture's date separator where the
        ' pattern has '/', and Replace turns a '.' separator back into '/', so yyyy.MM.dd becomes
        ' yyyy/MM/dd.
        strSQLCommand &= " t1.Date <='" & Replace(Format(iSQLImports.DateTo, "yyyy/MM/dd"), ".", "/") & "' and t1.Date >='" & Replace(Format(iSQLImports.DateFrom, "yyyy/MM/dd"), ".", "/") & "' and"
        strSQLCommand &= " t2.Comment=@Comment"
        ' The count groups by Comment and LinkNumber, while the data query also groups by Cassa.
        ' When one LinkNumber appears under several Cassa values, more rows are read than the
        ' progress maximum.
        strSQLCommand &= " group by t2.Comment,t1.LinkNumber) t1"

        SQLCommand.CommandTimeout = 60
        SQLCommand.Connection = SQLConnection
        SQLCommand.CommandType = CommandType.Text
        SQLCommand.CommandText = strSQLCommand
        ' A ShortName of Nothing is sent as an empty string, so only rows whose Comment equals ''
        ' match, not NULL ones.
        SQLCommand.Parameters.AddWithValue("@Comment", If(LiquidAssets_Anal.ShortName, ""))
        SQLConnection.Open()

        If SQLConnection.State = ConnectionState.Open Then
            drd = SQLCommand.ExecuteReader(CommandBehavior.SingleResult)
            Do While drd.Read()
                _Maximum = drd("DB")
            Loop
        End If
        SQLConnection.Close()

        strSQLCommand = " select t1.Cassa,t2.Comment,t1.LinkNumber"
        strSQLCommand &= " from Cassa_Sum t1 join Cassa t2 on"
        strSQLCommand &= " t1.Cassa = t2.Cassa"
        strSQLCommand &= " where "
        strSQLCommand &= " t1.Date <='" & Replace(Format(iSQLImports.DateTo, "yyyy/MM/dd"), ".", "/") & "' and t1.Date >='" & Replace(Format(iSQLImports.DateFrom, "yyyy/MM/dd"), ".", "/") & "' and "
        strSQLCommand &= " t2.Comment=@Comment"
        strSQLCommand &= " group by t1.Cassa,t2.Comment,t1.LinkNumber"
        strSQLCommand &= " order by t1.Cassa,t2.Comment,t1.LinkNumber"

        ' The same SqlCommand is reused, so the @Comment parameter added for the count query is
        ' still bound for this one.
        SQLCommand.CommandTimeout = 60
        SQLCommand.Connection = SQLConnection
        SQLCommand.CommandType = CommandType.Text
        SQLCommand.CommandText = strSQLCommand
        SQLConnection.Open()
        If SQLConnection.State = ConnectionState.Open Then
            drd = SQLCommand.ExecuteReader(CommandBehavior.SingleResult)
            _WaitFormClass.Initwork(1, 1, _Maximum)
            Do While drd.Read()
                _WaitFormClass.DoWork()
                _Count += 1
                Dim aStr As String = ""
                ' LinkNumber is trimmed on both sides before it is passed on.
                aStr = LTrim(RTrim(drd.Item("LinkNumber")))
                ' The asset and the CustomersFrom record are fetched again by key into this
                ' UnitOfWork, because objects from the view's object space belong to another
                ' session. The connection string is passed so the callee can query the source
                ' itself.
                BaseImport.Import_GLCompensation(drd.Item("Cassa"), _
                                                 UnitOfWork.GetObjectByKey(Of LiquidAssets)(LiquidAssets_Anal.Oid), _
                                                 aStr, _
                                                 UnitOfWork, _
                                                 UnitOfWork.GetObjectByKey(Of CustomersFrom)(iSQLImports.CustomersFrom.Oid), _
                                                 strSQLConnection)
                ' _Count Mod 1000 <> 0 commits after every row except each thousandth one (1000,
                ' 2000, …). That row's changes go out with the next row's commit, and the
                ' CommitChanges after the loop covers the last rows.
                If _Count Mod 1000 <> 0 Then UnitOfWork.CommitChanges()
            Loop
        End If
        SQLConnection.Close()
        UnitOfWork.CommitChanges()
        _WaitFormClass.FinalWork()
    End Sub
#End Region
#Region "Partners"
    ''' <summary>
    ''' Imports contacts from Ügyféltörzs_Kapcsolat in sql_Main into Contacts, linked to Customers
    ''' by Ügyfélszám. The join to Ügyféltörzs supplies EMail, Fax and Telefon when the contact's
    ''' own values are NULL.
    ''' </summary>
    Private Sub Import_Contacts_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_Contacts.Execute
        Dim ObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim UnitOfWork As New UnitOfWork(ObjectSpace.Session.DataLayer)
        Dim iSQLImports As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)

        ' On Error GoTo routes every runtime error in this handler to Err01, which decides whether
        ' to resume or stop.
        On Error GoTo Err01
        Dim strSQLCommand As String
        Dim strSQLConnection As String = " User ID=" & iSQLImports.SQLUser & "; "
        strSQLConnection &= " Password=" & iSQLImports.SQLPassword & ";"
        strSQLConnection &= " Pooling=false;"
        strSQLConnection &= " Data Source=" & iSQLImports.SQLServer & ";"
        strSQLConnection &= " Initial Catalog=sql_Main"


        Dim SQLConnection As New SqlClient.SqlConnection(strSQLConnection)
        Dim SQLCommand As New SqlClient.SqlCommand
        Dim drd As SqlClient.SqlDataReader

        _Maximum = 0
        strSQLCommand = "select DB=count(*)"
        strSQLCommand &= " from Ügyféltörzs_Kapcsolat t1 "

        SQLCommand.CommandTimeout = 60
        SQLCommand.Connection = SQLConnection
        SQLCommand.CommandType = CommandType.Text
        SQLCommand.CommandText = strSQLCommand
        SQLConnection.Open()
        If SQLConnection.State = ConnectionState.Open Then
            drd = SQLCommand.ExecuteReader(CommandBehavior.SingleResult)
            Do While drd.Read()
                _Maximum = drd("DB")
            Loop
        End If
        SQLConnection.Close()

        strSQLCommand = "select ID=t1.ID,Keresztnév=isnull(t1.Keresztnév,''),Vezetéknév=isnull(t1.Vezetéknév,''),Beosztás=isnull(t1.Beosztás,''), "
        strSQLCommand &= " Egyéb=isnull(t1.Egyéb,''),EMail=isnull(isnull(t1.EMail,t2.EMail),''),"
        ' Fax and Telefon take the contact's value, or the joined one when the contact's is NULL,
        ' trimmed. If that comes out empty, the joined value is used instead, so a contact Fax of
        ' '' with a joined '123' gives '123'.
        strSQLCommand &= " Fax=case when ltrim(rtrim(isnull(isnull(t1.Fax,t2.Fax),'')))='' then isnull(t2.Fax,'') else ltrim(rtrim(isnull(isnull(t1.Fax,t2.Fax),''))) end,"
        strSQLCommand &= " Telefon=case when ltrim(rtrim(isnull(isnull(t1.Telefon,t2.Telefon),'')))='' then isnull(t2.Telefon,'') else ltrim(rtrim(isnull(isnull(t1.Telefon,t2.Telefon),''))) end,"
        strSQLCommand &= " Mobil=isnull(t1.Mobil,''),Ügyfélszám=t1.Ügyfélszám"
        strSQLCommand &= " from Ügyféltörzs_Kapcsolat t1 left join Ügyféltörzs t2 on"
        strSQLCommand &= " t1.Ügyfélszám=t2.Ügyfélszám"


        SQLCommand.CommandTimeout = 60
        SQLCommand.Connection = SQLConnection
        SQLCommand.CommandType = CommandType.Text
        SQLCommand.CommandText = strSQLCommand
        SQLConnection.Open()
        If SQLConnection.State = ConnectionState.Open Then
            drd = SQLCommand.ExecuteReader(CommandBehavior.SingleResult)
            _WaitFormClass.Initwork(1, 1, _Maximum)
            Do While drd.Read()
                _WaitFormClass.DoWork()
                Dim OldObject As Int64 = drd.Item("ID")
                Dim ChildObject As Contacts
                Dim ParentObject As Customers


                ' Matching first by ImportedID makes reruns skip contacts already imported: a
                ' contact found this way is left unchanged.
                ChildObject = UnitOfWork.FindObject(Of Contacts) _
                    (CriteriaOperator.Parse("ImportedID=?", OldObject))
                If ChildObject Is Nothing Then
                    ' Otherwise, an existing contact with the same first name, last name and
                    ' customer number is adopted by stamping its ImportedID, again without
                    ' changing its other fields.
                    ChildObject = UnitOfWork.FindObject(Of Contacts) _
                    (CriteriaOperator.Parse("FirstName=? and LastName=? and Customers.CustomerNumber=?", drd.Item("Keresztnév"), drd.Item("Vezetéknév"), drd.Item("Ügyfélszám")))
                    If ChildObject Is Nothing Then
                        ChildObject = New Contacts(UnitOfWork)
                        ChildObject.FirstName = drd.Item("Keresztnév")
                        ChildObject.LastName = drd.Item("Vezetéknév")
                        ChildObject.Position = drd.Item("Beosztás")
                        ChildObject.Email = drd.Item("EMail")

                        UnitOfWork.Delete(ChildObject.PhoneNumbers)

                        ' Three PhoneNumber rows are added even when a number is empty, since the
                        ' query turns NULLs into ''.
                        Dim OfficePhone As New PhoneNumber(UnitOfWork)
                        OfficePhone.PhoneType = "OfficePhone"
                        OfficePhone.Number = drd.Item("Telefon")
                        ChildObject.PhoneNumbers.Add(OfficePhone)



                        Dim Fax As New PhoneNumber(UnitOfWork)
                        Fax.PhoneType = "Fax"
                        Fax.Number = drd.Item("Fax")
                        ChildObject.PhoneNumbers.Add(Fax)

                        Dim Mobil As New PhoneNumber(UnitOfWork)
                        Mobil.PhoneType = "MobilePhone"
                        Mobil.Number = drd.Item("Mobil")
                        ChildObject.PhoneNumbers.Add(Mobil)


                        ' If no customer has this number, ParentObject is Nothing and reading
                        ' Customers.Address1 below raises error 91. The handler resumes past it,
                        ' so the contact is still saved with its ImportedID and no customer.
                        ParentObject = UnitOfWork.FindObject(Of Customers) _
                        (CriteriaOperator.Parse("CustomerNumber=?", drd.Item("Ügyfélszám")))

                        ChildObject.Customers = ParentObject
                        ChildObject.MobileTelephoneNumber = drd.Item("Mobil")
                        ChildObject.BusinessTelephoneNumber = drd.Item("Telefon")
                        ChildObject.BusinessFaxNumber = drd.Item("Fax")

                        If Not ChildObject.Customers.Address1 Is Nothing Then
                            ChildObject.Address1 = ChildObject.Customers.Address1
                        End If

                        ChildObject.ImportedID = OldObject
                        ChildObject.Save()
                    Else
                        ChildObject.ImportedID = OldObject
                        ChildObject.Save()
                    End If
                End If
                ' Committed per row so that the next row's FindObject lookups see this contact in
                ' the database.
                UnitOfWork.CommitChanges()
            Loop
        End If
        SQLConnection.Close()
        _WaitFormClass.FinalWork()
        ' Exit Sub keeps the normal path from falling into the error block.
        Exit Sub
Err01:
        ' Error 91 (object not set) and error 13 (type mismatch) resume at the statement after the
        ' failing one. The faulty assignment is skipped, and the row and the loop go on.
        If Err.Number = 91 Then
            Resume Next
        End If
        If Err.Number = 13 Then
            Resume Next
        End If
        ' Any other error ends the import: the connection is closed, the wait form is ended and
        ' the message is shown, while rows committed so far stay saved.
        Dim ErrorText As String = Err.Description
        If Not SQLConnection Is Nothing Then SQLConnection.Close()
        _WaitFormClass.FinalWork()
        MsgBox(ErrorText)
    End Sub
#End Region
#Region "HR"
    ''' <summary>
    ''' Imports staff not flagged Törölve from Személyzet in sql_Permission into HRPerson. Each
    ''' person gets one group, three phone numbers and, when a UserName is given, a linked User.
    ''' </summary>
    Private Sub Import_HRPerson_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_HRPerson.Execute
        Dim ObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim UnitOfWork As New UnitOfWork(ObjectSpace.Session.DataLayer)
        Dim iSQLImports As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)
        Dim strSQLCommand As String

        Dim strSQLConnection As String = " User ID=" & iSQLImports.SQLUser & "; "
        strSQLConnection &= " Password=" & iSQLImports.SQLPassword & ";"
        strSQLConnection &= " Pooling=false;"
        strSQLConnection &= " Data Source=" & iSQLImports.SQLServer & ";"
        strSQLConnection &= " Initial Catalog=sql_Permission"
        Dim SQLConnection As New SqlClient.SqlConnection(strSQLConnection)
        Dim SQLCommand As New SqlClient.SqlCommand
        Dim drd As SqlClient.SqlDataReader

        Dim ChildObject As HRPerson
        Dim ChildObject_Groups As HRGroups
        Dim Address As DevExpress.Persistent.BaseImpl.Address = Nothing
        Dim User As DevExpress.Persistent.BaseImpl.User
        ' Looked up once before the loop and given to every user created below; it is Nothing when
        ' no role has that name.
        Dim Role As DevExpress.Persistent.BaseImpl.Role = UnitOfWork.FindObject(Of DevExpress.Persistent.BaseImpl.Role) _
                (CriteriaOperator.Parse("Name='Administrators'"))
        ' FirstName and LastName live outside the loop, so a name with four or more words matches
        ' none of the UBound cases and keeps the previous row's split values.
        Dim FirstName As String = ""
        Dim LastName As String = ""

        _Maximum = 0

        Try
            strSQLCommand = "select DB=count(*)"
            strSQLCommand &= " from  Személyzet t1"
            strSQLCommand &= " Where isnull(t1.Törölve,0)=0"
            SQLCommand.CommandTimeout = 60
            SQLCommand.Connection = SQLConnection
            SQLCommand.CommandType = CommandType.Text
            SQLCommand.CommandText = strSQLCommand
            SQLConnection.Open()
            If SQLConnection.State = ConnectionState.Open Then
                drd = SQLCommand.ExecuteReader(CommandBehavior.SingleResult)
                Do While drd.Read()
                    _Maximum = drd("DB")
                Loop
            End If
            SQLConnection.Close()

            strSQLCommand = ""
            strSQLCommand &= "select "
            strSQLCommand &= " Név=isnull(t1.Név,''),"
            strSQLCommand &= " Cím=isnull(t1.Cím,''),"
            strSQLCommand &= " Telefon=isnull(t1.Telefon,''),"
            strSQLCommand &= " Mobil=isnull(t1.Mobil,''),"
            strSQLCommand &= " Fax=isnull(t1.Fax,''),"
            strSQLCommand &= " EMail=isnull(t1.EMail,''),"
            strSQLCommand &= " Munkacsoport=isnull(t1.Munkacsoport,''),"
            strSQLCommand &= " Munkakör=isnull(t1.Munkakör,''),"
            strSQLCommand &= " Vonalkód=isnull(t1.Vonalkód,''),"
            strSQLCommand &= " UserName=isnull(t1.UserName,'')"
            strSQLCommand &= " from Személyzet t1"
            ' Names that are empty or only spaces are filtered out here but are still counted by
            ' the query above, so the rows read can fall short of the progress maximum.
            strSQLCommand &= " Where isnull(t1.Törölve,0)=0 and replace(isnull(t1.Név,''),' ','')<>''"
            strSQLCommand &= " order by isnull(Név,'')"

            SQLCommand.CommandTimeout = 60
            SQLCommand.Connection = SQLConnection
            SQLCommand.CommandType = CommandType.Text
            SQLCommand.CommandText = strSQLCommand
            SQLConnection.Open()

            If SQLConnection.State = ConnectionState.Open Then
                drd = SQLCommand.ExecuteReader(CommandBehavior.SingleResult)
                _WaitFormClass.Initwork(1, 1, _Maximum)
                Do While drd.Read()
                    Dim aStr() As String
                    _WaitFormClass.DoWork()
                    ' Splits on single spaces. For 'A B C', FirstName is 'C' and LastName is 'A
                    ' B'; for 'A B', FirstName is 'B' and LastName is 'A'; a single word goes to
                    ' LastName. A double space produces an empty part and shifts these cases.
                    aStr = drd.Item("Név").ToString.Split(" ")
                    If UBound(aStr) = 2 Then
                        FirstName = aStr(2)
                        LastName = aStr(0) & " " & aStr(1)
                    End If
                    If UBound(aStr) = 1 Then
                        FirstName = aStr(1)
                        LastName = aStr(0)
                    End If
                    If UBound(aStr) = 0 Then
                        FirstName = ""
                        LastName = aStr(0)
                    End If

                    FirstName = LTrim(RTrim(FirstName))
                    LastName = LTrim(RTrim(LastName))

                    If FirstName <> "" Or LastName <> "" Then

                        ' People are matched by their split first and last names, so two staff
                        ' members with the same name merge into one HRPerson.
                        ChildObject = UnitOfWork.FindObject(Of HRPerson) _
                            (CriteriaOperator.Parse("FirstName=? and LastName=?", FirstName, LastName))
                        If ChildObject Is Nothing Then
                            ChildObject = New HRPerson(UnitOfWork)

                            ChildObject.FirstName = FirstName
                            ChildObject.LastName = LastName
                        End If

                        ' Groups are cleared and rebuilt, so each person ends up with just the
                        ' group from the current row.
                        ChildObject.HRGroups.Clear()

                        ' Groups are found or created by ShortName. An empty Munkacsoport yields
                        ' one group with an empty ShortName, shared by everyone without a group.
                        ChildObject_Groups = UnitOfWork.FindObject(Of HRGroups) _
                        (CriteriaOperator.Parse("ShortName=?", drd.Item("Munkacsoport")))
                        If ChildObject_Groups Is Nothing Then
                            ChildObject_Groups = New HRGroups(UnitOfWork)
                        End If
                        ChildObject_Groups.ShortName = drd.Item("Munkacsoport")
                        ChildObject_Groups.Description = drd.Item("Munkacsoport")
                        ChildObject.HRGroups.Add(ChildObject_Groups)
                        ChildObject.Barcode = drd.Item("Vonalkód")
                        ChildObject.Post = drd.Item("Munkakör")

                        ' Existing phone numbers are deleted before three new ones are added, so a
                        ' rerun replaces them instead of piling them up.
                        UnitOfWork.Delete(ChildObject.PhoneNumbers)

                        Dim OfficePhone As New PhoneNumber(UnitOfWork)
                        OfficePhone.PhoneType = "OfficePhone"
                        OfficePhone.Number = drd.Item("Telefon")
                        ChildObject.PhoneNumbers.Add(OfficePhone)

                        Dim Fax As New PhoneNumber(UnitOfWork)
                        Fax.PhoneType = "Fax"
                        Fax.Number = drd.Item("Fax")
                        ChildObject.PhoneNumbers.Add(Fax)

                        Dim Mobil As New PhoneNumber(UnitOfWork)
                        Mobil.PhoneType = "MobilePhone"
                        Mobil.Number = drd.Item("Mobil")
                        ChildObject.PhoneNumbers.Add(Mobil)

                        ' An empty UserName leaves any User already linked in place. Otherwise, a
                        ' user with that name is reused as it is, or created with
                        ' ChangePasswordOnFirstLogon set and the role found above.
                        If drd.Item("UserName") <> "" Then
                            User = UnitOfWork.FindObject(Of DevExpress.Persistent.BaseImpl.User) _
                                   (CriteriaOperator.Parse("UserName=?", drd.Item("UserName")))
                            If User Is Nothing Then
                                User = New DevExpress.Persistent.BaseImpl.User(UnitOfWork)
                                User.UserName = drd.Item("UserName")
                                User.FirstName = FirstName
                                User.LastName = LastName
                                User.ChangePasswordOnFirstLogon = True
                                User.Roles.Add(Role)
                            End If
                            ChildObject.User = User
                        End If
                        ChildObject.Email = drd.Item("EMail")

                        ' Committing per person makes the groups and users created here findable
                        ' by later rows.
                        UnitOfWork.CommitChanges()
                    End If
                    ' Runs for every row, skipped ones included, so the wait form keeps repainting
                    ' throughout the loop.
                    System.Windows.Forms.Application.DoEvents()
                Loop
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        SQLConnection.Close()

        _WaitFormClass.FinalWork()
    End Sub

#End Region
End Class

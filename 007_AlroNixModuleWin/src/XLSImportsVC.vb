' Imports worksheets of an Excel workbook into XPO business objects, with one view-controller
' action per sheet, plus a popup-driven import of immovables from a file the user picks. The
' spreadsheet handlers follow one pattern. Each opens the workbook through the ACE OLEDB provider
' and reads a sheet row by row. For each row it finds an existing object by a key column or
' creates one, and copies the cells onto it. It then ticks the shared wait form and commits a
' UnitOfWork built on the view's data layer, either after each row or after each created record.
' The customer, product and service handlers read their sheet twice: first to count rows for the
' progress total, then to import. They stop at the first row with an empty key cell and report how
' many records were new and how many were updated. The immovables import works in a fresh object
' space that is committed once at the end, and aOpenFileDialog fills in the popup object's file
' name beforehand.
Imports System.Windows.Forms
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl

Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports DevExpress.ExpressApp.Utils

Imports System.IO

Partial Public Class XLSImportsVC
    Inherits DevExpress.ExpressApp.ViewController
    ''' <summary>
    ''' Progress window shared by every handler except the immovables import. Each handler calls
    ''' Initwork with a total, DoWork once per processed row, and FinalWork after its Try block, so
    ''' FinalWork runs even when the import ended with a caught error or an early Exit Try.
    ''' </summary>
    Dim _WaitFormClass As New WaitFormClass

    ''' <summary>
    ''' RegisterActions receives the components container that InitializeComponent fills, so the
    ''' actions wired to the Handles clauses below are registered only after the designer code has
    ''' run.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Nothing is prepared on activation; each action builds its own unit of work, connection and
    ''' command when it executes.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub


    ''' <summary>
    ''' Imports the Ügyfelek sheet in two passes over the same command. The first pass counts rows
    ''' with a non-blank Név cell so the wait form has a total. The second pass creates or updates
    ''' one customer per row, with its address and up to three phone numbers. The loop stops at the
    ''' first blank name, shows how many customers were new and how many were updated, and then
    ''' re-enables validation.
    ''' </summary>
    Private Sub Import_XLS_Customers_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles Import_XLS_Customers.Execute
        Dim _objectSpace As XPObjectSpace
        _objectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ' A separate UnitOfWork over the view's data layer keeps the imported objects out of the
        ' view's own object space. The per-row CommitChanges below writes each row to the
        ' database, so later lookups in the same run find records created by earlier rows.
        Dim _UnitOfWork As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)
        ' SelectedObjects is indexed before the Try, so running the action with nothing selected
        ' throws out of the handler before the workbook is opened.
        Dim _XLSImports As XLSImports = TryCast(Me.View.SelectedObjects(0), XLSImports)

        ' Persistence validation is switched off under the empty key so that Save and
        ' CommitChanges on partly filled customers are not blocked by validation rules; the last
        ' statement of the handler turns the same key back on.
        Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)

        Dim S As String

        ' The workbook path is relative, so it resolves against the process's current directory.
        ' HDR=YES makes the first sheet row the header, which is what lets the cells be read by
        ' column name, such as Reader2("Név").
        S = "Provider=Microsoft.ACE.OLEDB.12.0;"
        S += "Data Source=Excels\XLSImports.xlsx;"
        S += "Extended Properties=""Excel 12.0 Xml;HDR=YES;"""

        Dim _Customers As CustomersFrom
        Dim _Country As CountryExtend
        Dim _Address As Address
        Dim _Customers2 As Customers

        ' One connection and one command serve both passes.
        Dim Connection As New OleDbConnection(S)
        Dim Command As New OleDbCommand()

        Dim Reader1 As OleDbDataReader
        Dim Reader2 As OleDbDataReader

        Dim Query As String
        Dim _PhoneNumber As PhoneNumber

        ' _CountRow starts as the number of non-blank names from the first pass, and _Variance
        ' counts rows that matched an existing customer. At the end, _CountRow minus _Variance is
        ' reported as new: 10 named rows with 3 matches give 7 new and 3 updated.
        Dim _CountRow As Long = 0
        Dim _Variance As Long = 0

        Dim CriteriaHelper As String

        Try
            ' The $ suffix addresses the whole worksheet by name in ACE SQL; the same command text
            ' is executed twice below.
            Query = " select * from [Ügyfelek$]"

            Command.CommandTimeout = 60
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = Query

            Connection.Open()

            If Connection.State = ConnectionState.Open Then

                ' First pass: counting only, nothing is written. A row counts when its trimmed
                ' name is non-empty, wherever it lies in the sheet.
                Reader1 = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)

                While Reader1.Read
                    If Reader1("Név").ToString.Trim.Length > 0 Then
                        _CountRow += 1
                    End If
                End While
                ' The first reader must be closed before the command is executed again, because an
                ' OleDbConnection allows only one open data reader at a time.
                Reader1.Close()

                ' Second pass over the same rows, this time creating or updating objects and
                ' committing after each row.
                Reader2 = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)
                While Reader2.Read
                    ' The wait form is initialised with the counted total on every row, before the
                    ' blank-name check.
                    _WaitFormClass.Initwork(1, 1, _CountRow)

                    ' A blank or whitespace-only name ends the import at this row. The Else branch
                    ' reports the totals and leaves the Try, so rows below the first blank name
                    ' are never imported, although the first pass may have counted them.
                    If Not Reader2("Név").ToString.Trim = "" Then

                        ' Rows with type 4 are stored as CustomersFrom and matched on Name.
                        ' All other types are stored as Customers and matched on FullName. A type
                        ' cell that is empty or not numeric throws here and ends the import.
                        If Reader2("Ügyfél tipus") = 4 Then
                            Dim Escape As String

                            Escape = Reader2("Név").ToString

                            ' The trimmed name is wrapped in % wildcards for a Like match. A row
                            ' named Alfa therefore matches a stored record whose Name merely
                            ' contains Alfa, such as Alfa Trade, and that first match is updated
                            ' instead of a new record being created.
                            CriteriaHelper = "%" + Escape.ToString.Trim + "%"

                            ' Returns Nothing when no stored name contains the text, which sends
                            ' the row to the create branch.
                            _Customers = _UnitOfWork.FindObject(Of CustomersFrom)(CriteriaOperator.Parse("Name Like ?", CriteriaHelper))

                            If _Customers Is Nothing Then
                                _Customers = New CustomersFrom(_UnitOfWork)
                                ' The customer number is written only when the cell has text. An
                                ' empty cell leaves a new record's number at its default and an
                                ' existing record's number unchanged.
                                If Reader2("Ügyfélszám").ToString.Trim.Length > 0 Then
                                    _Customers.CustomerNumber = Reader2("Ügyfélszám").ToString.Trim
                                End If
                                _Customers.Name = Reader2("Név").ToString.Trim
                                ' Name and FullName both take the same trimmed cell text.
                                _Customers.FullName = Reader2("Név").ToString.Trim
                                ' The country is matched on the raw Ország cell. When no country
                                ' has that ShortName, the result is Nothing, and the address below
                                ' is looked up and stored without a country.
                                _Country = _UnitOfWork.FindObject(Of CountryExtend)(CriteriaOperator.Parse("ShortName=?", Reader2("Ország")), True)

                                ' An existing address is reused only when city, postal code,
                                ' street and country all match the raw cell values. The matched or
                                ' new address is then overwritten with trimmed values and linked
                                ' as Address1, so customers with identical address cells share one
                                ' Address object.
                                _Address = _UnitOfWork.FindObject(Of Address)(CriteriaOperator.Parse("City=? and ZipPostal=? and Street=? and Country=?",
                                                        Reader2("Város"), Reader2("Irányítószám"), Reader2("Utca házszám"), _Country))
                                If _Address Is Nothing Then
                                    _Address = New Address(_UnitOfWork)
                                End If

                                _Address.Country = _Country
                                _Address.City = Reader2("Város").ToString.Trim
                                _Address.ZipPostal = Reader2("Irányítószám").ToString.Trim
                                _Address.Street = Reader2("Utca házszám").ToString.Trim
                                _Customers.Address1 = _Address

                                ' Text fields are copied as trimmed strings. An empty cell reads
                                ' as DBNull, whose ToString is empty, so it overwrites an earlier
                                ' value with an empty string rather than keeping it.
                                _Customers.VATNumber = Reader2("Adószám").ToString.Trim
                                _Customers.VATNumberEU = Reader2("EU adószám").ToString.Trim
                                _Customers.Email = Reader2("Email").ToString.Trim
                                _Customers.WebSite = Reader2("WEB").ToString.Trim

                                ' Each phone cell is handled the same way. An empty cell is
                                ' skipped; otherwise a stored PhoneNumber whose Number equals the
                                ' raw cell is reused, or a new one is created. It is labelled with
                                ' the column name as PhoneType and added to the customer's
                                ' collection, so a number already on record has its PhoneType
                                ' overwritten by the column it appears in here.
                                If Not Reader2("Telefon1").ToString = "" Then
                                    _PhoneNumber = _UnitOfWork.FindObject(Of PhoneNumber)(CriteriaOperator.Parse("Number=?", Reader2("Telefon1")), True)
                                    If _PhoneNumber Is Nothing Then _PhoneNumber = New PhoneNumber(_UnitOfWork)
                                    _PhoneNumber.PhoneType = "Telefon1"
                                    _PhoneNumber.Number = Reader2("Telefon1").ToString.Trim
                                    _Customers.PhoneNumbers.Add(_PhoneNumber)
                                    _PhoneNumber.Save()
                                End If

                                If Not Reader2("Telefon2").ToString = "" Then
                                    _PhoneNumber = _UnitOfWork.FindObject(Of PhoneNumber)(CriteriaOperator.Parse("Number=?", Reader2("Telefon2")), True)
                                    If _PhoneNumber Is Nothing Then _PhoneNumber = New PhoneNumber(_UnitOfWork)
                                    _PhoneNumber.PhoneType = "Telefon2"
                                    _PhoneNumber.Number = Reader2("Telefon2").ToString.Trim
                                    _Customers.PhoneNumbers.Add(_PhoneNumber)
                                    _PhoneNumber.Save()
                                End If

                                If Not Reader2("Fax").ToString = "" Then
                                    _PhoneNumber = _UnitOfWork.FindObject(Of PhoneNumber)(CriteriaOperator.Parse("Number=?", Reader2("Fax")), True)
                                    If _PhoneNumber Is Nothing Then _PhoneNumber = New PhoneNumber(_UnitOfWork)
                                    _PhoneNumber.PhoneType = "Fax"
                                    _PhoneNumber.Number = Reader2("Fax").ToString.Trim
                                    _Customers.PhoneNumbers.Add(_PhoneNumber)
                                    _PhoneNumber.Save()
                                End If
                                ' Save only marks the object for the unit of work; nothing reaches
                                ' the database until CommitChanges at the end of the row.
                                _Customers.Save()
                            Else
                                ' Matched record: it is counted as an update, then every field is
                                ' rewritten from the row exactly as in the create branch.
                                _Variance += 1
                                If Reader2("Ügyfélszám").ToString.Trim.Length > 0 Then
                                    _Customers.CustomerNumber = Reader2("Ügyfélszám").ToString.Trim
                                End If
                                _Customers.Name = Reader2("Név").ToString.Trim
                                _Customers.FullName = Reader2("Név").ToString.Trim
                                _Country = _UnitOfWork.FindObject(Of CountryExtend)(CriteriaOperator.Parse("ShortName=?", Reader2("Ország")), True)

                                _Address = _UnitOfWork.FindObject(Of Address)(CriteriaOperator.Parse("City=? and ZipPostal=? and Street=? and Country=?",
                                                        Reader2("Város"), Reader2("Irányítószám"), Reader2("Utca házszám"), _Country))
                                If _Address Is Nothing Then
                                    _Address = New Address(_UnitOfWork)
                                End If

                                _Address.Country = _Country
                                _Address.City = Reader2("Város").ToString.Trim
                                _Address.ZipPostal = Reader2("Irányítószám").ToString.Trim
                                _Address.Street = Reader2("Utca házszám").ToString.Trim
                                _Customers.Address1 = _Address

                                _Customers.VATNumber = Reader2("Adószám").ToString.Trim
                                _Customers.VATNumberEU = Reader2("EU adószám").ToString.Trim
                                _Customers.Email = Reader2("Email").ToString.Trim
                                _Customers.WebSite = Reader2("WEB").ToString.Trim

                                If Not Reader2("Telefon1").ToString = "" Then
                                    _PhoneNumber = _UnitOfWork.FindObject(Of PhoneNumber)(CriteriaOperator.Parse("Number=?", Reader2("Telefon1")), True)
                                    If _PhoneNumber Is Nothing Then _PhoneNumber = New PhoneNumber(_UnitOfWork)
                                    _PhoneNumber.PhoneType = "Telefon1"
                                    _PhoneNumber.Number = Reader2("Telefon1").ToString.Trim
                                    _Customers.PhoneNumbers.Add(_PhoneNumber)
                                    _PhoneNumber.Save()
                                End If

                                If Not Reader2("Telefon2").ToString = "" Then
                                    _PhoneNumber = _UnitOfWork.FindObject(Of PhoneNumber)(CriteriaOperator.Parse("Number=?", Reader2("Telefon2")), True)
                                    If _PhoneNumber Is Nothing Then _PhoneNumber = New PhoneNumber(_UnitOfWork)
                                    _PhoneNumber.PhoneType = "Telefon2"
                                    _PhoneNumber.Number = Reader2("Telefon2").ToString.Trim
                                    _Customers.PhoneNumbers.Add(_PhoneNumber)
                                    _PhoneNumber.Save()
                                End If

                                If Not Reader2("Fax").ToString = "" Then
                                    _PhoneNumber = _UnitOfWork.FindObject(Of PhoneNumber)(CriteriaOperator.Parse("Number=?", Reader2("Fax")), True)
                                    If _PhoneNumber Is Nothing Then _PhoneNumber = New PhoneNumber(_UnitOfWork)
                                    _PhoneNumber.PhoneType = "Fax"
                                    _PhoneNumber.Number = Reader2("Fax").ToString.Trim
                                    _Customers.PhoneNumbers.Add(_PhoneNumber)
                                    _PhoneNumber.Save()
                                End If
                                _Customers.Save()
                            End If
                        Else
                            ' Same wildcard construction as the CustomersFrom branch, here applied
                            ' to FullName: a row named Beta also matches a stored FullName such as
                            ' Beta Service.
                            Dim Escape As String

                            Escape = Reader2("Név").ToString
                            CriteriaHelper = "%" + Escape.ToString.Trim + "%"

                            _Customers2 = _UnitOfWork.FindObject(Of Customers)(CriteriaOperator.Parse("FullName Like ?", CriteriaHelper))

                            ' No stored FullName contains the name, so a new Customers record is
                            ' filled from the row with the same address and phone handling as
                            ' above.
                            If _Customers2 Is Nothing Then
                                _Customers2 = New Customers(_UnitOfWork)
                                If Reader2("Ügyfélszám").ToString.Trim.Length > 0 Then
                                    _Customers2.CustomerNumber = Reader2("Ügyfélszám").ToString.Trim
                                End If
                                _Customers2.Name = Reader2("Név").ToString.Trim
                                _Customers2.FullName = Reader2("Név").ToString.Trim
                                _Country = _UnitOfWork.FindObject(Of CountryExtend)(CriteriaOperator.Parse("ShortName=?", Reader2("Ország")))

                                _Address = _UnitOfWork.FindObject(Of Address)(CriteriaOperator.Parse("City=? and ZipPostal=? and Street=? and Country=?",
                                                        Reader2("Város"), Reader2("Irányítószám"), Reader2("Utca házszám"), _Country))
                                If _Address Is Nothing Then
                                    _Address = New Address(_UnitOfWork)
                                End If

                                _Address.Country = _Country
                                _Address.City = Reader2("Város").ToString.Trim
                                _Address.ZipPostal = Reader2("Irányítószám").ToString.Trim
                                _Address.Street = Reader2("Utca házszám").ToString.Trim
                                _Customers2.Address1 = _Address

                                _Customers2.VATNumber = Reader2("Adószám").ToString.Trim
                                _Customers2.VATNumberEU = Reader2("EU adószám").ToString.Trim
                                _Customers2.Email = Reader2("Email").ToString.Trim
                                _Customers2.WebSite = Reader2("WEB").ToString.Trim

                                If Not Reader2("Telefon1").ToString = "" Then
                                    _PhoneNumber = _UnitOfWork.FindObject(Of PhoneNumber)(CriteriaOperator.Parse("Number=?", Reader2("Telefon1")), True)
                                    If _PhoneNumber Is Nothing Then _PhoneNumber = New PhoneNumber(_UnitOfWork)
                                    _PhoneNumber.PhoneType = "Telefon1"
                                    _PhoneNumber.Number = Reader2("Telefon1").ToString.Trim
                                    _Customers2.PhoneNumbers.Add(_PhoneNumber)
                                    _PhoneNumber.Save()
                                End If

                                If Not Reader2("Telefon2").ToString = "" Then
                                    _PhoneNumber = _UnitOfWork.FindObject(Of PhoneNumber)(CriteriaOperator.Parse("Number=?", Reader2("Telefon2")), True)
                                    If _PhoneNumber Is Nothing Then _PhoneNumber = New PhoneNumber(_UnitOfWork)
                                    _PhoneNumber.PhoneType = "Telefon2"
                                    _PhoneNumber.Number = Reader2("Telefon2").ToString.Trim
                                    _Customers2.PhoneNumbers.Add(_PhoneNumber)
                                    _PhoneNumber.Save()
                                End If

                                If Not Reader2("Fax").ToString = "" Then
                                    _PhoneNumber = _UnitOfWork.FindObject(Of PhoneNumber)(CriteriaOperator.Parse("Number=?", Reader2("Fax")), True)
                                    If _PhoneNumber Is Nothing Then _PhoneNumber = New PhoneNumber(_UnitOfWork)
                                    _PhoneNumber.PhoneType = "Fax"
                                    _PhoneNumber.Number = Reader2("Fax").ToString.Trim
                                    _Customers2.PhoneNumbers.Add(_PhoneNumber)
                                    _PhoneNumber.Save()
                                End If
                                _Customers2.Save()
                            Else
                                ' Matched Customers record: counted in _Variance and refreshed
                                ' field by field like a new one.
                                _Variance += 1
                                If Reader2("Ügyfélszám").ToString.Trim.Length > 0 Then
                                    _Customers2.CustomerNumber = Reader2("Ügyfélszám").ToString.Trim
                                End If
                                _Customers2.Name = Reader2("Név").ToString.Trim
                                _Customers2.FullName = Reader2("Név").ToString.Trim
                                _Country = _UnitOfWork.FindObject(Of CountryExtend)(CriteriaOperator.Parse("ShortName=?", Reader2("Ország")))

                                _Address = _UnitOfWork.FindObject(Of Address)(CriteriaOperator.Parse("City=? and ZipPostal=? and Street=? and Country=?",
                                                        Reader2("Város"), Reader2("Irányítószám"), Reader2("Utca házszám"), _Country))
                                If _Address Is Nothing Then
                                    _Address = New Address(_UnitOfWork)
                                End If

                                _Address.Country = _Country
                                _Address.City = Reader2("Város").ToString.Trim
                                _Address.ZipPostal = Reader2("Irányítószám").ToString.Trim
                                _Address.Street = Reader2("Utca házszám").ToString.Trim
                                _Customers2.Address1 = _Address

                                _Customers2.VATNumber = Reader2("Adószám").ToString.Trim
                                _Customers2.VATNumberEU = Reader2("EU adószám").ToString.Trim
                                _Customers2.Email = Reader2("Email").ToString.Trim
                                _Customers2.WebSite = Reader2("WEB").ToString.Trim

                                If Not Reader2("Telefon1").ToString = "" Then
                                    _PhoneNumber = _UnitOfWork.FindObject(Of PhoneNumber)(CriteriaOperator.Parse("Number=?", Reader2("Telefon1")), True)
                                    If _PhoneNumber Is Nothing Then _PhoneNumber = New PhoneNumber(_UnitOfWork)
                                    _PhoneNumber.PhoneType = "Telefon1"
                                    _PhoneNumber.Number = Reader2("Telefon1").ToString.Trim
                                    _Customers2.PhoneNumbers.Add(_PhoneNumber)
                                    _PhoneNumber.Save()
                                End If

                                If Not Reader2("Telefon2").ToString = "" Then
                                    _PhoneNumber = _UnitOfWork.FindObject(Of PhoneNumber)(CriteriaOperator.Parse("Number=?", Reader2("Telefon2")), True)
                                    If _PhoneNumber Is Nothing Then _PhoneNumber = New PhoneNumber(_UnitOfWork)
                                    _PhoneNumber.PhoneType = "Telefon2"
                                    _PhoneNumber.Number = Reader2("Telefon2").ToString.Trim
                                    _Customers2.PhoneNumbers.Add(_PhoneNumber)
                                    _PhoneNumber.Save()
                                End If

                                If Not Reader2("Fax").ToString = "" Then
                                    _PhoneNumber = _UnitOfWork.FindObject(Of PhoneNumber)(CriteriaOperator.Parse("Number=?", Reader2("Fax")), True)
                                    If _PhoneNumber Is Nothing Then _PhoneNumber = New PhoneNumber(_UnitOfWork)
                                    _PhoneNumber.PhoneType = "Fax"
                                    _PhoneNumber.Number = Reader2("Fax").ToString.Trim
                                    _Customers2.PhoneNumbers.Add(_PhoneNumber)
                                    _PhoneNumber.Save()
                                End If
                                _Customers2.Save()
                            End If
                        End If

                    Else

                        ' Converts the first-pass total into the number of new customers. With 12
                        ' counted names and 4 matches, the message reports 8 new and 4 updated.
                        _CountRow = _CountRow - _Variance

                        MsgBox(_CountRow.ToString + " darab új ügyfél importálása és " + _Variance.ToString + " darab ügyfél frissítése sikeresen bejefeződött!")
                        Reader2.Close()
                        ' Exit Try skips the rest of the loop but still reaches FinalWork and the
                        ' validation re-enable after End Try. If the sheet has no blank name row,
                        ' the loop ends at the last row and no summary is shown.
                        Exit Try
                    End If

                    ' Each row is committed on its own, so an exception in a later row leaves the
                    ' earlier rows saved. DoEvents lets the wait form repaint between rows.
                    _WaitFormClass.DoWork()
                    _UnitOfWork.CommitChanges()
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If
        Catch exp As Exception
            ' Any failure, such as a missing column or an unreadable workbook, ends the import
            ' with the exception message, while rows committed before it stay in the database.
            MsgBox(exp.Message)
        End Try
        _WaitFormClass.FinalWork()

        ' Re-enables persistence validation for the frame; it runs after both normal completion
        ' and a caught exception.
        Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)
    End Sub
    ''' <summary>
    ''' Imports the Kapcsolatok sheet in a single pass with no row count and no stop condition, so
    ''' every row is read. A contact is found through its mobile number or created. Its name, email,
    ''' account name and birthday are then overwritten, and the mobile, two phone and fax cells are
    ''' attached as PhoneNumber records before the row is committed.
    ''' </summary>
    Private Sub Import_XLS_Contacts_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles Import_XLS_Contacts.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UnitOfWork As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _XLSImports As XLSImports = TryCast(Me.View.SelectedObjects(0), XLSImports)


        Dim S As String

        S = "Provider=Microsoft.ACE.OLEDB.12.0;"
        S += "Data Source=Excels\XLSImports.xlsx;"
        S += "Extended Properties=""Excel 12.0 Xml;HDR=YES;"""

        Dim _PhoneNumber As PhoneNumber
        Dim _Contacts As Contacts
        Dim _Customers As Customers

        Dim Connection As New OleDbConnection(S)
        Dim Command As New OleDbCommand()
        Dim Reader As OleDbDataReader

        Try


            Dim Query As String
            Query = "select * from [Kapcsolatok$]"

            Command.CommandTimeout = 60
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = Query

            Connection.Open()

            If Connection.State = ConnectionState.Open Then

                Reader = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)

                While Reader.Read
                    ' The progress total is a fixed constant here rather than a count taken from
                    ' the sheet.
                    _WaitFormClass.Initwork(1, 1, 4986)

                    ' The collection criterion PhoneNumbers[Number=?] matches a contact owning any
                    ' phone number equal to the Mobil cell. A row whose mobile number is not on
                    ' record therefore creates a new contact, even if a contact with the same name
                    ' exists.
                    _Contacts = _UnitOfWork.FindObject(Of Contacts)(CriteriaOperator.Parse("PhoneNumbers[Number=?]", Reader("Mobil")), True)
                    If _Contacts Is Nothing Then _Contacts = New Contacts(_UnitOfWork)

                    _Contacts.FirstName = Reader("Keresztnév").ToString.Trim
                    _Contacts.LastName = Reader("Vezetéknév").ToString.Trim
                    _Contacts.Email = Reader("Email").ToString.Trim
                    _Contacts.AccountName = Reader("Account Name").ToString.Trim

                    ' Only a non-empty birthday cell is converted. The text is wrapped in #
                    ' delimiters and passed to CDate; text it cannot convert throws into the Catch
                    ' and stops the import at this row.
                    If Reader("Születésnap").ToString.ToUpper <> "" Then
                        _Contacts.Birthday = CDate("#" & Reader("Születésnap") & "#")
                    End If
                    ' The contact is saved before its phone numbers are created, and all of them
                    ' are committed together at the end of the row.
                    _Contacts.Save()


                    ' Mobil, Telefon1, Telefon2 and Fax follow the same reuse-or-create pattern,
                    ' with PhoneType set to the column name.
                    If Not Reader("Mobil").ToString = "" Then
                        _PhoneNumber = _UnitOfWork.FindObject(Of PhoneNumber)(CriteriaOperator.Parse("Number=?", Reader("Mobil")), True)
                        If _PhoneNumber Is Nothing Then _PhoneNumber = New PhoneNumber(_UnitOfWork)
                        _PhoneNumber.PhoneType = "Mobil"
                        _PhoneNumber.Number = Reader("Mobil").ToString.Trim
                        _Contacts.PhoneNumbers.Add(_PhoneNumber)
                        _PhoneNumber.Save()
                    End If

                    If Not Reader("Telefon1").ToString = "" Then
                        _PhoneNumber = _UnitOfWork.FindObject(Of PhoneNumber)(CriteriaOperator.Parse("Number=?", Reader("Telefon1")), True)
                        If _PhoneNumber Is Nothing Then _PhoneNumber = New PhoneNumber(_UnitOfWork)
                        _PhoneNumber.PhoneType = "Telefon1"
                        _PhoneNumber.Number = Reader("Telefon1").ToString.Trim
                        _Contacts.PhoneNumbers.Add(_PhoneNumber)
                        _PhoneNumber.Save()
                    End If

                    If Not Reader("Telefon2").ToString = "" Then
                        _PhoneNumber = _UnitOfWork.FindObject(Of PhoneNumber)(CriteriaOperator.Parse("Number=?", Reader("Telefon2")), True)
                        If _PhoneNumber Is Nothing Then _PhoneNumber = New PhoneNumber(_UnitOfWork)
                        _PhoneNumber.PhoneType = "Telefon2"
                        _PhoneNumber.Number = Reader("Telefon2").ToString.Trim
                        _Contacts.PhoneNumbers.Add(_PhoneNumber)
                        _PhoneNumber.Save()
                    End If

                    If Not Reader("Fax").ToString = "" Then
                        _PhoneNumber = _UnitOfWork.FindObject(Of PhoneNumber)(CriteriaOperator.Parse("Number=?", Reader("Fax")), True)
                        If _PhoneNumber Is Nothing Then _PhoneNumber = New PhoneNumber(_UnitOfWork)
                        _PhoneNumber.PhoneType = "Fax"
                        _PhoneNumber.Number = Reader("Fax").ToString.Trim
                        _Contacts.PhoneNumbers.Add(_PhoneNumber)
                        _PhoneNumber.Save()
                    End If

                    _WaitFormClass.DoWork()
                    _UnitOfWork.CommitChanges()
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        _WaitFormClass.FinalWork()
    End Sub
    ''' <summary>
    ''' Imports the Termékek sheet. A first pass counts rows up to the first empty Cikkszám. The
    ''' second pass creates or updates products by product number, together with their group,
    ''' customs tariff and reference lookups. It stops at that same empty cell with a summary of new
    ''' and updated products.
    ''' </summary>
    Private Sub Import_XLS_Products_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles Import_XLS_Products.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UnitOfWork As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _XLSImports As XLSImports = TryCast(Me.View.SelectedObjects(0), XLSImports)

        Dim S As String

        S = "Provider=Microsoft.ACE.OLEDB.12.0;"
        S += "Data Source=Excels\XLSImports.xlsx;"
        S += "Extended Properties=""Excel 12.0 Xml;HDR=YES;"""

        Dim _ProductsGroups As ProductsGroups
        Dim _Products As Products
        Dim _CustomsTariffs As CustomsTariffs


        Dim Connection As New OleDbConnection(S)
        Dim Command As New OleDbCommand()
        Dim Reader1 As OleDbDataReader
        Dim Reader2 As OleDbDataReader


        Dim Query As String
        Dim _CountRow As Long = 0
        Dim _Variance As Long = 0
        Try


            Query = "select * from [Termékek$]"

            Command.CommandTimeout = 60
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = Query

            Connection.Open()

            If Connection.State = ConnectionState.Open Then
                Reader2 = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)
                ' AndAlso stops the count at the first empty Cikkszám, so the total matches the
                ' rows the second pass will process. Example: product numbers in rows 1 to 5, row
                ' 6 empty and row 7 filled give a count of 5.
                While Reader2.Read AndAlso Not Reader2("Cikkszám").ToString = ""
                    _CountRow += 1
                End While

                Reader2.Close()

                Reader1 = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)

                While Reader1.Read
                    If Not Reader1("Cikkszám").ToString = "" Then

                        ' Initialised with the counted total on each processed row.
                        _WaitFormClass.Initwork(1, 1, _CountRow)

                        ' The group is looked up by the raw Termékcsoport cell and the product by
                        ' the raw Cikkszám. Finding the product decides between create and update
                        ' before any field is written.
                        _ProductsGroups = _UnitOfWork.FindObject(Of ProductsGroups)(CriteriaOperator.Parse("ShortName=?", Reader1("Termékcsoport")), True)
                        _Products = _UnitOfWork.FindObject(Of Products)(CriteriaOperator.Parse("ProductNumber=?", Reader1("Cikkszám")), True)

                        If _Products Is Nothing Then
                            _Products = New Products(_UnitOfWork)
                        Else
                            ' Counted as an update as soon as the product number matches, whatever
                            ' the other cells contain.
                            _Variance += 1
                        End If

                        ' In VB a string compared with Nothing is compared with the empty string,
                        ' so a group is created only when the group cell has text and no group
                        ' with that ShortName exists. An empty cell with no match leaves
                        ' _ProductsGroups as Nothing, which clears the product's group below.
                        If _ProductsGroups Is Nothing And Not Reader1("Termékcsoport").ToString.Trim = Nothing Then
                            _ProductsGroups = New ProductsGroups(_UnitOfWork)
                            _Products.ProductGroups = _ProductsGroups
                            _ProductsGroups.ShortName = Reader1("Termékcsoport").ToString.Trim
                            _ProductsGroups.Description = Reader1("Termékcsoport").ToString.Trim
                        End If

                        ' Assigned on every row, so an existing product always takes the group
                        ' named in the sheet, or none.
                        _Products.ProductGroups = _ProductsGroups

                        ' The product number is rewritten in trimmed form, so a stored number that
                        ' matched with surrounding spaces is normalised on update.
                        _Products.ProductNumber = Reader1("Cikkszám").ToString.Trim
                        _Products.Description = Reader1("Leírás").ToString.Trim
                        _Products.Description_De = Reader1("LeírásNémet").ToString.Trim
                        _Products.Description_Gb = Reader1("LeírásAngol").ToString.Trim

                        ' Country and currency, like VAT and unit further down, are looked up by
                        ' trimmed ShortName and assigned even when not found, in which case the
                        ' reference becomes Nothing. These lookups never create records.
                        _Products.CountryFrom = _UnitOfWork.FindObject(Of CountryExtend)(CriteriaOperator.Parse("ShortName=?", Reader1("Származási hely").ToString.Trim))
                        _Products.CurrencyName = _UnitOfWork.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", Reader1("Devizanem").ToString.Trim))

                        ' Unlike the other lookups, customs tariffs are created on demand with a
                        ' placeholder description. An empty VTSZ cell yields a tariff with an
                        ' empty number, and later rows with an empty VTSZ reuse it because each
                        ' row is committed.
                        _CustomsTariffs = _UnitOfWork.FindObject(Of CustomsTariffs)(CriteriaOperator.Parse("CustomsTariffNumber=?", Reader1("VTSZ").ToString.Trim))
                        If _CustomsTariffs Is Nothing Then
                            _CustomsTariffs = New CustomsTariffs(_UnitOfWork)
                            _CustomsTariffs.CustomsTariffNumber = Reader1("VTSZ").ToString.Trim
                            _CustomsTariffs.Description = "-"
                        End If
                        _Products.CustomsTariff = _CustomsTariffs

                        ' CDbl throws on an empty price cell, since the reader returns DBNull
                        ' there. The Catch then ends the import at this row, with earlier rows
                        ' already committed.
                        _Products.ListPriceOutDEV = CDbl(Reader1("Lista ár (DEV)"))
                        _Products.ListPriceOutHUF = CDbl(Reader1("Lista ár (HUF)"))

                        _Products.ShortName = Reader1("Megnevezés").ToString.Trim
                        _Products.ShortName_De = Reader1("MegnevezésNémet").ToString.Trim
                        _Products.ShortName_Gb = Reader1("MegnevezésAngol").ToString.Trim

                        _Products.VAT = _UnitOfWork.FindObject(Of VAT)(CriteriaOperator.Parse("ShortName=?", Reader1("ÁFA kód").ToString.Trim))
                        _Products.Units = _UnitOfWork.FindObject(Of Units)(CriteriaOperator.Parse("ShortName=?", Reader1("Megys").ToString.Trim))

                        _Products.Parameter_01 = Reader1("Paraméter_01").ToString.Trim
                        _Products.Parameter_02 = Reader1("Paraméter_02").ToString.Trim
                        _Products.Parameter_03 = Reader1("Paraméter_03").ToString.Trim
                        _Products.Parameter_04 = Reader1("Paraméter_04").ToString.Trim
                        _Products.Parameter_05 = Reader1("Paraméter_05").ToString.Trim
                        _Products.Parameter_06 = Reader1("Paraméter_06").ToString.Trim
                        _Products.Parameter_07 = Reader1("Paraméter_07").ToString.Trim
                        _Products.Parameter_08 = Reader1("Paraméter_08").ToString.Trim
                        _Products.Parameter_09 = Reader1("Paraméter_09").ToString.Trim
                        _Products.Parameter_10 = Reader1("Paraméter_10").ToString.Trim

                        ' Prices are rounded after assignment: HUF to whole units and DEV to two
                        ' decimals, both away from zero. For example, 1234.5 becomes 1235 and
                        ' 10.125 becomes 10.13, where the default banker's rounding would give
                        ' 1234 and 10.12.
                        _Products.ListPriceOutHUF = Math.Round(_Products.ListPriceOutHUF, 0, MidpointRounding.AwayFromZero)
                        _Products.ListPriceOutDEV = Math.Round(_Products.ListPriceOutDEV, 2, MidpointRounding.AwayFromZero)

                        _WaitFormClass.DoWork()
                        _UnitOfWork.CommitChanges()
                        System.Windows.Forms.Application.DoEvents()
                    Else
                        ' Blank product number: convert the counted total into new products and
                        ' report. With 20 counted rows and 6 updates, the message says 14 new and
                        ' 6 updated.
                        _CountRow = _CountRow - _Variance

                        MsgBox(_CountRow.ToString + " darab új termék importálása és " + _Variance.ToString + " darab termék frissítése sikeresen bejefeződött!")
                        Reader1.Close()
                        Exit Try
                    End If
                End While
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        _WaitFormClass.FinalWork()
    End Sub
    ''' <summary>
    ''' Imports the Termékcsoportok sheet. Each row finds a ProductsGroups record by the raw
    ''' Megnevezés cell or creates one, sets its short name and description from the trimmed cells,
    ''' and commits. There is no row count or blank-row stop, so every row of the sheet is
    ''' processed.
    ''' </summary>
    Private Sub Import_XLS_ProductGroups_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles Import_XLS_ProductGroups.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UnitOfWork As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _XLSImports As XLSImports = TryCast(Me.View.SelectedObjects(0), XLSImports)

        Dim S As String

        S = "Provider=Microsoft.ACE.OLEDB.12.0;"
        S += "Data Source=Excels\XLSImports.xlsx;"
        S += "Extended Properties=""Excel 12.0 Xml;HDR=YES;"""

        Dim _ProductsGroups As ProductsGroups

        Dim Connection As New OleDbConnection(S)
        Dim Command As New OleDbCommand()
        Dim Reader As OleDbDataReader


        Try


            Dim Query As String
            Query = "select * from [Termékcsoportok$]"

            Command.CommandTimeout = 60
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = Query

            Connection.Open()

            ' The progress total is a fixed constant, set before the connection state is checked.
            _WaitFormClass.Initwork(1, 1, 100)

            If Connection.State = ConnectionState.Open Then

                Reader = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)

                While Reader.Read
                    ' An existing group keeps its identity and only its ShortName and Description
                    ' are rewritten, so products already linked to it stay linked.
                    _ProductsGroups = _UnitOfWork.FindObject(Of ProductsGroups)(CriteriaOperator.Parse("ShortName=?", Reader("Megnevezés")), True)
                    If _ProductsGroups Is Nothing Then _ProductsGroups = New ProductsGroups(_UnitOfWork)

                    _ProductsGroups.ShortName = Reader("Megnevezés").ToString.Trim
                    _ProductsGroups.Description = Reader("Leírás").ToString.Trim
                    _ProductsGroups.Save()

                    _WaitFormClass.DoWork()
                    _UnitOfWork.CommitChanges()
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        _WaitFormClass.FinalWork()
    End Sub
    ''' <summary>
    ''' Imports the Bankszámlák sheet. Each row finds a CustomerBankAccounts record by its
    ''' normalised account number or creates one. It links the account to the customer whose
    ''' CustomerNumber equals the Ügyfélszám cell and copies bank name, IBAN and SWIFT before
    ''' committing.
    ''' </summary>
    Private Sub Import_XLS_CustomersBankAccounts_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles Import_XLS_CustomersBankAccounts.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UnitOfWork As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _XLSImports As XLSImports = TryCast(Me.View.SelectedObjects(0), XLSImports)

        Dim S As String

        S = "Provider=Microsoft.ACE.OLEDB.12.0;"
        S += "Data Source=Excels\XLSImports.xlsx;"
        S += "Extended Properties=""Excel 12.0 Xml;HDR=YES;"""
        Dim _CustomerBankAccounts As CustomerBankAccounts
        Dim _Customers As Customers

        Dim Connection As New OleDbConnection(S)
        Dim Command As New OleDbCommand()
        Dim Reader As OleDbDataReader


        Try


            Dim Query As String
            Query = "select * from [Bankszámlák$]"

            Command.CommandTimeout = 60
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = Query

            Connection.Open()

            ' Fixed progress total, independent of the sheet's row count.
            _WaitFormClass.Initwork(1, 1, 1000)

            If Connection.State = ConnectionState.Open Then

                Reader = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)

                While Reader.Read
                    ' Accounts are matched on the account number as it is stored, after the padding
                    ' below.
                    _CustomerBankAccounts = _UnitOfWork.FindObject(Of CustomerBankAccounts)(CriteriaOperator.Parse("AccountNumber=?", Reader("Bankszámlaszám").ToString.Trim + If(Reader("Bankszámlaszám").ToString.Trim.Length = 16, "00000000", "")), True)
                    ' The customer lookup uses the raw Ügyfélszám cell. When it finds nothing, the
                    ' account keeps its current customer (or none, if it is new) instead of being
                    ' unlinked.
                    _Customers = _UnitOfWork.FindObject(Of Customers)(CriteriaOperator.Parse("CustomerNumber=?", Reader("Ügyfélszám")), True)

                    If _CustomerBankAccounts Is Nothing Then _CustomerBankAccounts = New CustomerBankAccounts(_UnitOfWork)
                    If Not _Customers Is Nothing Then _CustomerBankAccounts.Customers = _Customers

                    _CustomerBankAccounts.ShortName = Reader("Bank megnevezése").ToString.Trim
                    ' A 16-character account number is padded with eight zeros to 24 characters,
                    ' so a re-import finds the stored account. For example, 1111222233334444 is
                    ' stored as 111122223333444400000000, while a 24-character number is stored
                    ' unchanged.
                    If Reader("Bankszámlaszám").ToString.Trim.Length = 16 Then
                        _CustomerBankAccounts.AccountNumber = Reader("Bankszámlaszám").ToString.Trim + "00000000"
                    Else
                        _CustomerBankAccounts.AccountNumber = Reader("Bankszámlaszám").ToString.Trim
                    End If


                    _CustomerBankAccounts.IBAN = Reader("IBAN").ToString.Trim
                    _CustomerBankAccounts.SWIFT = Reader("SWIFT").ToString.Trim
                    _CustomerBankAccounts.Save()

                    _WaitFormClass.DoWork()
                    _UnitOfWork.CommitChanges()
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        _WaitFormClass.FinalWork()
    End Sub
    ''' <summary>
    ''' Imports the Pénzeszközök sheet. Each row finds or creates a LiquidAssets record by name and
    ''' maps the numeric Tipus cell onto the asset type. It also makes sure a ChartOfAccounts record
    ''' exists for the FK számlaszám cell, and finds or creates the currency named in Deviza and
    ''' links it to the asset.
    ''' </summary>
    Private Sub Import_XLS_LiquidAssets_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles Import_XLS_LiquidAssets.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UnitOfWork As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _XLSImports As XLSImports = TryCast(Me.View.SelectedObjects(0), XLSImports)

        Dim S As String

        S = "Provider=Microsoft.ACE.OLEDB.12.0;"
        S += "Data Source=Excels\XLSImports.xlsx;"
        S += "Extended Properties=""Excel 12.0 Xml;HDR=YES;"""

        Dim _LiquidAssets As LiquidAssets
        Dim _ChartOfAccounts As ChartOfAccounts
        Dim _CurrencyName As CurrencyName

        Dim Connection As New OleDbConnection(S)
        Dim Command As New OleDbCommand()
        Dim Reader As OleDbDataReader

        Try


            Dim Query As String
            Query = "select * from [Pénzeszközök$]"

            Command.CommandTimeout = 60
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = Query

            Connection.Open()

            _WaitFormClass.Initwork(1, 1, 1000)

            If Connection.State = ConnectionState.Open Then

                Reader = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)

                While Reader.Read
                    ' Matched by the raw name cell, then rewritten in trimmed form.
                    _LiquidAssets = _UnitOfWork.FindObject(Of LiquidAssets)(CriteriaOperator.Parse("ShortName=?", Reader("Megnevezés")), True)
                    If _LiquidAssets Is Nothing Then _LiquidAssets = New LiquidAssets(_UnitOfWork)

                    _LiquidAssets.ShortName = Reader("Megnevezés").ToString.Trim

                    ' Tipus values 0 to 8 each select one asset type. Any other value matches no
                    ' Case, leaving a new asset at its default type and an existing one at its
                    ' previous type.
                    Select Case Reader("Tipus")
                        Case 0
                            _LiquidAssets.LiquidAssetsType = eLiquidAssetsType.NormalCheckout
                        Case 1
                            _LiquidAssets.LiquidAssetsType = eLiquidAssetsType.Pénztáros
                        Case 2
                            _LiquidAssets.LiquidAssetsType = eLiquidAssetsType.Óvadék
                        Case 3
                            _LiquidAssets.LiquidAssetsType = eLiquidAssetsType.Érték
                        Case 4
                            _LiquidAssets.LiquidAssetsType = eLiquidAssetsType.Áfa_körön_kivül
                        Case 5
                            _LiquidAssets.LiquidAssetsType = eLiquidAssetsType.Önkormányzatok_bevételei
                        Case 6
                            _LiquidAssets.LiquidAssetsType = eLiquidAssetsType.Kezességvállalás_értéke
                        Case 7
                            _LiquidAssets.LiquidAssetsType = eLiquidAssetsType.Kaució
                        Case 8
                            _LiquidAssets.LiquidAssetsType = eLiquidAssetsType.Biztosíték
                    End Select

                    ' Runs only for a non-empty cell; the account is found or created by its
                    ' number, which is then rewritten in trimmed form.
                    If Reader("FK számlaszám").ToString <> "" Then
                        _ChartOfAccounts = _UnitOfWork.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=?", Reader("FK számlaszám")), True)
                        If _ChartOfAccounts Is Nothing Then _ChartOfAccounts = New ChartOfAccounts(_UnitOfWork)
                        _ChartOfAccounts.AccountNumber = Reader("FK számlaszám").ToString.Trim

                        _ChartOfAccounts.Save()
                    End If

                    ' The currency is created on the fly when no CurrencyName has that ShortName,
                    ' so a misspelt cell creates a new currency instead of failing.
                    If Reader("Deviza").ToString <> "" Then
                        _CurrencyName = _UnitOfWork.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", Reader("Deviza")), True)
                        If _CurrencyName Is Nothing Then _CurrencyName = New CurrencyName(_UnitOfWork)

                        _CurrencyName.ShortName = Reader("Deviza").ToString.Trim
                        _LiquidAssets.CurrencyName = _CurrencyName
                        _CurrencyName.Save()
                    End If

                    ' Saved after the currency link has been set; the row is committed right
                    ' after.
                    _LiquidAssets.Save()

                    _WaitFormClass.DoWork()
                    _UnitOfWork.CommitChanges()
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        _WaitFormClass.FinalWork()
    End Sub
    ''' <summary>
    ''' Imports the Számlatükör sheet into a chart of accounts tree. Each account's parent is the
    ''' account whose number is its own number without the last character: for 3841 the parent is
    ''' 384, and for 38 it is 3. A one-character number has no parent.
    ''' </summary>
    Private Sub Import_XLS_ChartsOfAccounts_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles Import_XLS_ChartsOfAccounts.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UnitOfWork As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _XLSImports As XLSImports = TryCast(Me.View.SelectedObjects(0), XLSImports)

        Dim S As String

        S = "Provider=Microsoft.ACE.OLEDB.12.0;"
        S += "Data Source=Excels\XLSImports.xlsx;"
        S += "Extended Properties=""Excel 12.0 Xml;HDR=YES;"""

        Dim _ChartOfAccounts1 As ChartOfAccounts
        Dim _ChartOfAccounts2 As ChartOfAccounts
        Dim _AccountNumberString As String
        Dim _AccountNumberString2 As String
        Dim Connection As New OleDbConnection(S)
        Dim Command As New OleDbCommand()
        Dim Reader As OleDbDataReader

        Try


            Dim Query As String
            Query = "select * from [Számlatükör$]"

            Command.CommandTimeout = 60
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = Query

            Connection.Open()

            ' Fixed progress total, independent of the sheet's row count.
            _WaitFormClass.Initwork(1, 1, 1000)

            If Connection.State = ConnectionState.Open Then

                Reader = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)

                While Reader.Read
                    ' The cell is converted to a string implicitly, so a numeric cell such as 3841
                    ' becomes the text 3841.
                    _AccountNumberString = Reader("Számlaszám")
                    ' Mid with length Len - 1 drops the last character. For a single character it
                    ' yields the empty string, which skips the parent lookup below.
                    _AccountNumberString2 = Mid(_AccountNumberString, 1, Len(_AccountNumberString) - 1)
                    ' The account and its parent are both looked up before anything is created.
                    ' The parent must already be in the database, so the sheet has to list each
                    ' parent above its children. A child listed first gets no parent; re-importing
                    ' fixes this because Parent is reassigned on every row.
                    _ChartOfAccounts1 = _UnitOfWork.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=?", _AccountNumberString), True)

                    ' Reset for each row so that a parent found for an earlier row is never
                    ' carried over.
                    _ChartOfAccounts2 = Nothing
                    If Not _AccountNumberString2 = "" Then
                        _ChartOfAccounts2 = _UnitOfWork.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=?", _AccountNumberString2), True)
                    End If


                    If _ChartOfAccounts1 Is Nothing Then _ChartOfAccounts1 = New ChartOfAccounts(_UnitOfWork)

                    _ChartOfAccounts1.AccountNumber = Reader("Számlaszám").ToString.Trim
                    ' The name joins number and description with a space: 384 with Bank gives 384
                    ' Bank.
                    _ChartOfAccounts1.Name = Reader("Számlaszám").ToString.Trim + " " + Reader("Megnevezés").ToString.Trim
                    ' Assigned even when no parent was found, which clears any parent an existing
                    ' account had.
                    _ChartOfAccounts1.Parent = _ChartOfAccounts2

                    _WaitFormClass.DoWork()
                    _UnitOfWork.CommitChanges()
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        _WaitFormClass.FinalWork()
    End Sub
    ''' <summary>
    ''' Imports the Szerzõdések sheet. A contract is created only when both the own company
    ''' (Vállalat) and the partner (Szállító szám) exist and no contract with the same name already
    ''' links them; existing contracts are left untouched. The contract template is chosen by the
    ''' contract type column and the own company, and each new contract is committed on its own.
    ''' </summary>
    Private Sub Import_XLS_Contracts_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles Import_XLS_Contracts.Execute
        Dim _objectSpace As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UnitOfWork As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _XLSImports As XLSImports = TryCast(Me.View.SelectedObjects(0), XLSImports)

        Dim S As String

        S = "Provider=Microsoft.ACE.OLEDB.12.0;"
        S += "Data Source=Excels\XLSImports.xlsx;"
        S += "Extended Properties=""Excel 12.0 Xml;HDR=YES;"""

        Dim _ContractTemplate As ContractTemplate

        Dim Connection As New OleDbConnection(S)
        Dim Command As New OleDbCommand()
        Dim Reader As OleDbDataReader

        Try


            Dim Query As String
            Query = "select * from [Szerzõdések$]"

            Command.CommandTimeout = 60
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = Query

            Connection.Open()

            If Connection.State = ConnectionState.Open Then

                Reader = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)

                While Reader.Read
                    _WaitFormClass.Initwork(1, 1, 10)

                    Dim _CustomersFrom As CustomersFrom = _UnitOfWork.FindObject(Of CustomersFrom)(CriteriaOperator.Parse("CustomerNumber=?", Reader("Vállalat").ToString.Trim))
                    Dim _Customers As Customers = _UnitOfWork.FindObject(Of Customers)(CriteriaOperator.Parse("CustomerNumber=?", Reader("Szállító szám").ToString.Trim))
                    ' The duplicate lookup runs before the existence check. When the company or
                    ' partner is missing, it compares against Nothing, and the row is skipped
                    ' anyway by the condition below.
                    Dim _Contracts As Contracts = _UnitOfWork.FindObject(Of Contracts)(CriteriaOperator.Parse("ShortName=? AND Customers=? AND CustomersFrom=?", Reader("Megnevezés").ToString.Trim, _Customers, _CustomersFrom))

                    If Not _Customers Is Nothing And Not _CustomersFrom Is Nothing Then
                        ' Type OS selects the own company's template with PartnerType 1 whose name
                        ' contains the given word. Every other type selects a template with
                        ' PartnerType 0. When several templates match, FindObject returns one of
                        ' them.
                        If Reader("Szerzõdés típus").ToString.Trim = "OS" Then
                            _ContractTemplate = _UnitOfWork.FindObject(Of ContractTemplate)(CriteriaOperator.Parse("CustomersFrom=? And PartnerType=1 And ShortName LIKE '%szállítói%'", _CustomersFrom))
                        Else
                            _ContractTemplate = _UnitOfWork.FindObject(Of ContractTemplate)(CriteriaOperator.Parse("CustomersFrom=? And PartnerType=0", _CustomersFrom))
                        End If

                        If _Contracts Is Nothing Then
                            Dim _Contract1 As New Contracts(_UnitOfWork)

                            _Contract1.ContractTemplate = _ContractTemplate
                            ' New contracts start in the Hatályos state whatever the sheet says.
                            _Contract1.State = State.Hatályos
                            _Contract1.ShortName = Reader("Megnevezés").ToString.Trim
                            _Contract1.CustomersFrom = _CustomersFrom
                            _Contract1.Customers = _Customers
                            ' Dates are parsed with CDate from the text wrapped in # delimiters. A
                            ' value that fails to convert is silently ignored and the date keeps
                            ' the new contract's default, whereas in the contact and
                            ' opening-balance imports a bad date ends the import.
                            If Not Reader("Szerzõdéskötés dátuma").ToString.Trim = "" Then
                                Try
                                    _Contract1.DateCreated = CDate("#" + Reader("Szerzõdéskötés dátuma").ToString.Trim + "#")
                                Catch
                                End Try
                            End If
                            If Not Reader("Szerzõdés lejárat").ToString.Trim = "" Then
                                Try
                                    _Contract1.DateExpectClose = CDate("#" + Reader("Szerzõdés lejárat").ToString.Trim + "#")
                                Catch
                                End Try
                            End If

                            ' A template must have been found: with none, this line throws and the
                            ' outer Catch ends the import at this row. The template's number
                            ' generator is reloaded immediately before the contract is saved and
                            ' committed.
                            _ContractTemplate.NumberGenerator.Reload()
                            _Contract1.Save()
                            ' Committed only when a contract was created; skipped rows leave
                            ' nothing pending.
                            _UnitOfWork.CommitChanges()
                        End If
                    End If

                    _WaitFormClass.DoWork()
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        _WaitFormClass.FinalWork()
    End Sub
    ''' <summary>
    ''' Imports opening balances from the Folyószámla nyitó sheet as GLAccounts documents, each with
    ''' one posting group. A row is imported only when its own company and partner exist and no
    ''' GLRows already carries the same company, partner, partner type and header document number.
    ''' The ledger account found by a fixed number goes on the credit side for receivables and the
    ''' debit side otherwise. Foreign-currency amounts are converted to HUF, and the document is
    ''' locked and committed.
    ''' </summary>
    Private Sub Import_XLS_GLAccounts_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles Import_XLS_GLAccounts.Execute 'Folyószámla nyitó 
        ' Validation is switched off before anything else and switched back on after the Try, so
        ' partly filled documents can be saved during the run.
        Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)

        Dim _objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UnitOfWork As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _XLSImports As XLSImports = TryCast(Me.View.SelectedObjects(0), XLSImports)

        Dim CriteriaHelper As String = ""

        Dim S As String

        S = "Provider=Microsoft.ACE.OLEDB.12.0;"
        S += "Data Source=Excels\XLSImports.xlsx;"
        S += "Extended Properties=""Excel 12.0 Xml;HDR=YES;"""


        Dim Connection As New OleDbConnection(S)
        Dim Command As New OleDbCommand()
        Dim Reader As OleDbDataReader

        Try


            Dim Query As String
            Query = "select * from [Folyószámla nyitó$]"

            Command.CommandTimeout = 60
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = Query

            Connection.Open()

            ' Fixed progress total, independent of the sheet's row count.
            _WaitFormClass.Initwork(1, 1, 1000)

            If Connection.State = ConnectionState.Open Then
                Dim _GLAccounts As GLAccounts
                Dim _GLHeader As GLHeader
                Dim _GLRows As GLRows

                Dim _CustomersFrom As CustomersFrom
                Dim _Customer As Customers
                Dim _ChartOfAccounts As ChartOfAccounts
                Dim _PaymentOption As PaymentOption
                Dim _CurrencyName As CurrencyName
                Dim _PartnerType As ePartnerType

                Reader = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)

                While Reader.Read
                    _CustomersFrom = _UnitOfWork.FindObject(Of CustomersFrom)(CriteriaOperator.Parse("CustomerNumber=?", Reader("Sajátcég").ToString.Trim))
                    _Customer = _UnitOfWork.FindObject(Of Customers)(CriteriaOperator.Parse("CustomerNumber=?", Reader("Partner sorszáma").ToString.Trim))
                    ' The ledger account and payment option come from fixed criteria and are
                    ' looked up again on every row; if either is missing, Nothing is used.
                    _ChartOfAccounts = _UnitOfWork.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber='491'"))
                    _PaymentOption = _UnitOfWork.FindObject(Of PaymentOption)(CriteriaOperator.Parse("PayMode = 1"))
                    _CurrencyName = _UnitOfWork.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", Reader("Deviza").ToString.Trim))
                    ' CInt on the trimmed text: an empty or non-numeric partner type throws and
                    ' ends the import through the Catch.
                    _PartnerType = CInt(Reader("Partner típusa").ToString.Trim)
                    ' Duplicate check: a row counts as already imported when a GLRows exists for
                    ' the same own company, partner and partner type under a header whose
                    ' DocumentNumber equals the Pontozási Információ cell.
                    _GLRows = _UnitOfWork.FindObject(Of GLRows)(CriteriaOperator.Parse("GLHeader.CustomersFrom=? AND Customer=? AND PartnerType=? AND GLHeader.DocumentNumber=?", _CustomersFrom, _Customer, _PartnerType, Reader("Pontozási Információ").ToString.Trim))


                    If Not _Customer Is Nothing And Not _CustomersFrom Is Nothing And _GLRows Is Nothing Then
                        ' The document is created only for a row that is imported, so a skipped
                        ' row leaves nothing in the unit of work for the next commit.
                        _GLAccounts = New GLAccounts(_UnitOfWork)
                        ' _GLHeader and _GLAccounts refer to the same new document. Fields defined
                        ' on the header are set through _GLHeader and the rest through
                        ' _GLAccounts.
                        _GLHeader = _GLAccounts
                        _GLHeader.CustomersFrom = _CustomersFrom
                        _GLAccounts.Customers = _Customer
                        _GLHeader.row_ConnectInfo = Reader("Pontozási információ").ToString.Trim
                        ' Both balances go through CDbl and all three dates through CDate on
                        ' #-delimited text. An empty or unparsable value in any of them throws and
                        ' ends the import at this row, with earlier rows already committed.
                        _GLHeader.row_AmountHUF = CDbl(Reader("Egyenleg HUF").ToString.Trim)
                        _GLHeader.row_AmountDEV = CDbl(Reader("Egyenleg DEV").ToString.Trim)
                        _GLHeader.DateCreated = CDate("#" + Reader("Kiállítás dátuma").ToString.Trim + "#")
                        _GLHeader.DateExecution = CDate("#" + Reader("Teljesítés dátuma").ToString.Trim + "#")
                        _GLHeader.DatePayment = CDate("#" + Reader("Fizetési határidõ").ToString.Trim + "#")
                        _GLAccounts.PaymentOption = _PaymentOption
                        _GLHeader.CurrencyName = _CurrencyName

                        ' Only the two recognised partner types are copied. Any other value leaves
                        ' the document's default and falls to the non-receivables side below.
                        If _PartnerType = ePartnerType.eReceivables Then
                            _GLAccounts.PartnerType = ePartnerType.eReceivables
                        ElseIf _PartnerType = ePartnerType.CustomersFrom Then
                            _GLAccounts.PartnerType = ePartnerType.CustomersFrom
                        End If

                        _GLHeader = _GLAccounts
                        ' Saved once before the posting data is attached, then saved again with
                        ' the totals at the end.
                        _GLHeader.Save()

                        Dim _RowsGroupGuid As System.Guid
                        Dim _AmountDEV As Double
                        Dim _AmountHUF As Double

                        ' A fresh group id for the posting rows created for this one document.
                        _RowsGroupGuid = System.Guid.NewGuid

                        ' Receivables put the looked-up ledger account on the credit side and
                        ' everything else on the debit side; the opposite side keeps whatever the
                        ' header already holds.
                        If _GLAccounts.PartnerType = ePartnerType.eReceivables Then
                            _GLAccounts.PartnerType = ePartnerType.eReceivables
                            _GLHeader.row_CreditChartOfAccounts = _ChartOfAccounts
                        Else
                            _GLAccounts.PartnerType = ePartnerType.CustomersFrom
                            _GLHeader.row_DebitChartOfAccounts = _ChartOfAccounts
                        End If

                        ' The currency must exist, since its ShortName is read here. For HUF the
                        ' HUF balance is used as read. Otherwise the HUF amount is recomputed from
                        ' the DEV balance and the document's CurrencyRate, rounded to whole units
                        ' away from zero: 100.5 at a rate of 390 gives 39195, and 10.25 at 2 gives
                        ' 20.5, rounded to 21. The result replaces row_AmountHUF.
                        If _GLHeader.CurrencyName.ShortName = "HUF" Then
                            _AmountHUF = _GLHeader.row_AmountHUF
                            _AmountDEV = 0
                        Else
                            _AmountDEV = _GLHeader.row_AmountDEV
                            _AmountHUF = Math.Round((_GLHeader.row_AmountDEV * _GLHeader.CurrencyRate), 0, MidpointRounding.AwayFromZero)
                            _GLHeader.row_AmountHUF = _AmountHUF
                        End If

                        ' A new GLRows carrying the amounts on the side matching the partner type:
                        ' debit for receivables, credit otherwise.
                        _GLRows = New GLRows(_UnitOfWork)
                        _GLRows.PartnerType = _GLAccounts.PartnerType

                        If _GLRows.PartnerType = ePartnerType.eReceivables Then
                            _GLRows.DebitAmountHUF = _GLHeader.row_AmountHUF
                            _GLRows.DebitAmountDEV = _GLHeader.row_AmountDEV
                        Else
                            _GLRows.CreditAmountHUF = _GLHeader.row_AmountHUF
                            _GLRows.CreditAmountDEV = _GLHeader.row_AmountDEV
                        End If

                        ' AddGLRows receives the header's row fields, the partner, the execution
                        ' date and the group id. The amounts passed are the header values after
                        ' any recomputation above.
                        _GLRows.AddGLRows(_GLHeader,
                                          _GLHeader.row_DebitChartOfAccounts,
                                          _GLHeader.row_CreditChartOfAccounts,
                                          _GLHeader.row_AmountDEV,
                                          _GLHeader.row_AmountHUF,
                                          _GLHeader.row_LiquidAssets,
                                          _Customer,
                                          _GLHeader.DateExecution,
                                          Nothing,
                                          _GLHeader.row_NoteRows,
                                          _GLHeader.row_UniqueObjects,
                                          _GLHeader.row_Controlling,
                                          _GLHeader.row_JobNumberObjects,
                                          _GLHeader.row_CostPlace,
                                          _GLHeader.row_CostHolder,
                                          _GLHeader.row_ConnectInfo,
                                          0,
                                          _RowsGroupGuid,
                                          4,
                                          1,
                                          _GLAccounts.PartnerType)

                        ' The document is locked against editing and its totals are recalculated
                        ' before the final save and commit.
                        _GLHeader.IsEditable = False

                        _GLAccounts.RecalculateTotal(False)

                        _GLAccounts.Save()
                        _GLHeader.Save()
                        _UnitOfWork.CommitChanges()
                    End If

                    ' Progress ticks for every row, including skipped ones.
                    _WaitFormClass.DoWork()
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        _WaitFormClass.FinalWork()

        ' Restores validation after normal completion and after a caught exception alike.
        Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)
    End Sub

    ''' <summary>
    ''' Imports the Szolgáltatások sheet in two passes, like the product import. A service counts as
    ''' existing only when its name, description and both list prices all equal the cells. Units and
    ''' VAT are set from lookups, while recipe and customs tariff are set only when their cells are
    ''' filled. The loop stops at the first empty Megnevezés and shows a summary.
    ''' </summary>
    Private Sub Import_XLS_Services_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles Import_XLS_Services.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UnitOfWork As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _XLSImports As XLSImports = TryCast(Me.View.SelectedObjects(0), XLSImports)

        Dim S As String

        S = "Provider=Microsoft.ACE.OLEDB.12.0;"
        S += "Data Source=Excels\XLSImports.xlsx;"
        S += "Extended Properties=""Excel 12.0 Xml;HDR=YES;"""

        Dim _Services As Services

        Dim Connection As New OleDbConnection(S)
        Dim Command As New OleDbCommand()
        Dim Reader1, Reader2 As OleDbDataReader

        Dim _CountRow As Long = 0
        Dim _Variance As Long = 0

        Try
            Dim Query As String
            Query = "select * from [Szolgáltatások$]"

            Command.CommandTimeout = 60
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = Query

            Connection.Open()

            If Connection.State = ConnectionState.Open Then

                Reader2 = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)

                ' Counting stops at the first empty name, which is the point where the second pass
                ' stops too.
                While Reader2.Read AndAlso Reader2("Megnevezés").ToString.Length > 0
                    _CountRow += 1
                End While
                Reader2.Close()

                _WaitFormClass.Initwork(1, 1, _CountRow)

                Reader1 = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)

                While Reader1.Read
                    If Not Reader1("Megnevezés").ToString = "" Then

                        ' All four key values are passed as trimmed text. Example: a stored
                        ' service with HUF price 1000 and a row reading 1200 finds nothing, so a
                        ' second service with the same name is created and counted as new.
                        _Services = _UnitOfWork.FindObject(Of Services)(CriteriaOperator.Parse("ShortName=? and Description=? and ListPriceHUF=? and ListPriceDEV=?", Reader1("Megnevezés").ToString.Trim, Reader1("Leírás").ToString.Trim, Reader1("Lista ár (HUF)").ToString.Trim, Reader1("Lista ár (DEV)").ToString.Trim), True)

                        If _Services Is Nothing Then
                            _Services = New Services(_UnitOfWork)
                        Else
                            ' Counted as an update only when all four key values matched.
                            _Variance += 1
                        End If

                        _Services.Description = Reader1("Leírás").ToString.Trim
                        ' CDbl throws on an empty price cell and ends the import through the
                        ' Catch.
                        _Services.ListPriceDEV = CDbl(Reader1("Lista ár (DEV)"))
                        _Services.ListPriceHUF = CDbl(Reader1("Lista ár (HUF)"))
                        _Services.RowGroup1 = Reader1("Csoport 1").ToString.Trim
                        _Services.RowGroup2 = Reader1("Csoport 2").ToString.Trim
                        _Services.ShortName = Reader1("Megnevezés").ToString.Trim

                        ' Unit and VAT are assigned even when not found, which sets them to
                        ' Nothing.
                        _Services.Units = _UnitOfWork.FindObject(Of Units)(CriteriaOperator.Parse("ShortName=?", Reader1("ME").ToString.Trim))
                        _Services.VAT = _UnitOfWork.FindObject(Of VAT)(CriteriaOperator.Parse("ShortName=?", Reader1("ÁFA kód").ToString.Trim))

                        ' Recipe and tariff are looked up only for non-empty cells, so an empty
                        ' cell keeps the current reference; neither is created when missing.
                        If Reader1("Recept sorszáma").ToString.Trim <> "" Then _Services.Recipe = _UnitOfWork.FindObject(Of Recipe)(CriteriaOperator.Parse("DocumentNumber=?", Reader1("Recept sorszáma").ToString.Trim))

                        If Reader1("VTSZ").ToString.Trim <> "" Then _Services.CustomsTariffs = _UnitOfWork.FindObject(Of CustomsTariffs)(CriteriaOperator.Parse("CustomsTariffNumber=?", Reader1("VTSZ").ToString.Trim))
                        _Services.Save()

                        _WaitFormClass.DoWork()
                        _UnitOfWork.CommitChanges()
                        System.Windows.Forms.Application.DoEvents()
                    Else
                        ' Turn the count into new services and report: 8 counted and 2 matched
                        ' gives 6 new and 2 updated.
                        _CountRow = _CountRow - _Variance

                        MsgBox(_CountRow.ToString + " darab új szolgáltatás importálása és " + _Variance.ToString + " darab szolgáltatás frissítése sikeresen bejefeződött!")
                        Reader1.Close()
                        Exit Try
                    End If
                End While
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        _WaitFormClass.FinalWork()
    End Sub
    ''' <summary>
    ''' Imports invoices listed in a fixed workbook through BaseImport, passing it a SQL Server
    ''' connection string. It picks the first own company found and imports one fixed document code
    ''' before reading the sheet. Then, for each row, a column 1 value starting with F triggers
    ''' Import_FN_1 with the number after its first two characters. A value starting with P, with
    ''' column 2 filled, triggers Import_FN with column 4. Each import is committed before the next
    ''' row is read.
    ''' </summary>
    Private Sub Import_XLS_KSZ_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles Import_XLS_KSZ.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _UnitOfWork As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)

        Dim S As String

        S = "Provider=Microsoft.ACE.OLEDB.12.0;"
        S += "Data Source=c:\data\fetools\R20110101.xls;"
        S += "Extended Properties=""Excel 12.0 Xml;HDR=YES;"""

        Dim Connection As New OleDbConnection(S)
        Dim Command As New OleDbCommand()
        Dim Reader1, Reader2 As OleDbDataReader

        Dim Query As String
        Dim _CountRow As Long = 0
        Dim _Variance As Long = 0

        Dim UniqueObjectsName As String

        Dim _CustomersFrom As CustomersFrom

        ' Oid=Oid holds for every stored object, so this takes whichever CustomersFrom comes back
        ' first; with none, the action does nothing.
        _CustomersFrom = _UnitOfWork.FindObject(Of CustomersFrom)(CriteriaOperator.Parse("Oid=Oid"))

        If _CustomersFrom Is Nothing Then Exit Sub

        ' Connection string for the SQL Server database, handed to the BaseImport calls rather
        ' than opened here; the password is taken from an environment variable at run time.
        Dim _InvoiceConnStr As String = " User ID=sa; "

        _InvoiceConnStr += " Password=" & Environment.GetEnvironmentVariable("ALRONIX_KSZ_SQLPASSWORD") & ";"
        _InvoiceConnStr += " Pooling=false;"
        _InvoiceConnStr += " Data Source=192.168.1.143,1777;"
        _InvoiceConnStr += " Initial Catalog=sql_Cassa"

        Dim _InvoiceConnection As New SqlConnection(_InvoiceConnStr)
        Dim _InvoiceCommand As New SqlCommand

        ' This call sits outside the Try, so a failure here leaves the handler without a message
        ' box and without opening the workbook.
        BaseImport.Import_FN(_UnitOfWork, "P40001038-11", _CustomersFrom, _InvoiceConnStr)
        _UnitOfWork.CommitChanges()

        Dim _sqlReader As SqlDataReader
        Try
            Query = "select * from [Munkafüzet$]"

            Command.CommandTimeout = 60
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = Query

            Connection.Open()

            If Connection.State = ConnectionState.Open Then
                Reader2 = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)
                ' First pass: counts rows with text in column 2 to size the progress bar. Columns
                ' are read by position throughout this sheet.
                While Reader2.Read
                    If Reader2(2).ToString.Length > 0 Then
                        _CountRow += 1
                    End If
                End While

                Reader2.Close()
                _WaitFormClass.Initwork(1, 1, _CountRow)

                Reader1 = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)

                While Reader1.Read

                    If Not Reader1(1) Is Nothing Then
                        ' F rows: column 1 must start with F. Progress ticks for every F row,
                        ' whether or not an import happened.
                        If Not Reader1(1).ToString = "" And Mid(Reader1(1).ToString, 1, 1) = "F" Then
                            ' Val parses from the third character on and stops at the first
                            ' character that cannot belong to a number. F-1234 gives 1234 and
                            ' F-12AB gives 12. F-ABC gives 0, which skips the import but still
                            ' ticks progress.
                            If Val(Mid(Reader1(1), 3, 20)) > 0 Then
                                BaseImport.Import_FN_1(Val(Mid(Reader1(1).ToString, 3, 20)), _UnitOfWork, _CustomersFrom, _InvoiceConnStr)
                                _UnitOfWork.CommitChanges()
                            End If
                            _WaitFormClass.DoWork()
                            System.Windows.Forms.Application.DoEvents()
                        End If

                        ' Column 1 cannot start with both F and P, so each row triggers at most
                        ' one of the two imports. Column 4 is passed to Import_FN as read.
                        If Not Reader1(2).ToString = "" And Mid(Reader1(1).ToString, 1, 1) = "P" Then
                            BaseImport.Import_FN(_UnitOfWork, Reader1(4), _CustomersFrom, _InvoiceConnStr)
                            _WaitFormClass.DoWork()
                            _UnitOfWork.CommitChanges()
                            System.Windows.Forms.Application.DoEvents()
                        End If
                    End If


                End While
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        _WaitFormClass.FinalWork()
    End Sub

    ''' <summary>
    ''' Builds the popup for the immovables import: a new object space holding a fresh
    ''' Import_PH_Immovables_PopUp, shown in its named detail view as a root view. On failure the
    ''' error is shown with a localised caption and no view is assigned.
    ''' </summary>
    Private Sub Import_PH_Immovables_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles Import_PH_Immovables.CustomizePopupWindowParams
        Try
            Dim NewObjectSpace As XPObjectSpace = Me.Application.CreateObjectSpace
            Dim _PopupObject As New Import_PH_Immovables_PopUp(NewObjectSpace.Session)
            e.View = Me.Application.CreateDetailView(NewObjectSpace, "Import_PH_Immovables_PopUp_DetailView", True, _PopupObject)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Imports immovables from the file chosen in the popup, in a new object space committed once
    ''' at the end. The popup's ImportPHType picks the worksheet and the object type. Each type
    ''' other than invoice rows creates, for every tag not yet stored, a UniqueObjects record plus
    ''' an Apartments, Container, Garages or Offices record, resolving building group, stairway and
    ''' floor from the parts of the tag.
    ''' </summary>
    Private Sub Import_PH_Immovables_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles Import_PH_Immovables.Execute
        Try
            Dim NewObjectSpace As XPObjectSpace = Me.Application.CreateObjectSpace
            ' GetObject brings the popup object into this object space so its properties can be
            ' read here; it is Nothing when the popup's selection is not of this type.
            Dim _PopupObject As Import_PH_Immovables_PopUp = NewObjectSpace.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), Import_PH_Immovables_PopUp))

            If _PopupObject Is Nothing Then
                Throw New Exception("*Váratlan hiba történt a folyamat megszakadt!")
            End If

            ' The file must have been chosen and must exist before any connection is made.
            If String.IsNullOrEmpty(_PopupObject.FileName) Then
                Throw New Exception("*Nem lett kiválasztva egyetlen file sem, melyből importálni lehetne!")
            Else
                If Not File.Exists(_PopupObject.FileName) Then
                    Throw New Exception("*A kiválsztott file nem létezik!")
                End If
            End If

            Dim _XLSC As String
            Dim Connection As OleDbConnection
            Dim Command As OleDbCommand

            ' Here the data source is the chosen file. HDR=YES still treats the first row as a
            ' header, although the cases below read columns by position.
            _XLSC = "Provider=Microsoft.ACE.OLEDB.12.0;"
            _XLSC = _XLSC + "Data Source=" + _PopupObject.FileName + ";"
            _XLSC += "Extended Properties=""Excel 12.0;HDR=YES;"""

            Connection = New OleDbConnection(_XLSC)
            Command = New OleDbCommand()

            Dim Query As String
            Dim _CountRow As Long = 0
            Dim _Keresleme As String = ""

            ' Sheet name per import type. Invoice rows also require both a customer and an own
            ' company on the popup object, checked before the file is opened.
            Select Case _PopupObject.ImportPHType
                Case eImportPHType.eApartments
                    _Keresleme = "Lakas"
                Case eImportPHType.eContainers
                    _Keresleme = "Tarolo"
                Case eImportPHType.eGarages
                    _Keresleme = "Garazs"
                Case eImportPHType.eOffices
                    _Keresleme = "Uzlet"
                Case eImportPHType.eInvoiceRows
                    _Keresleme = "Szerzodeses sorok"

                    If _PopupObject.Customers Is Nothing Then
                        Throw New Exception("*Nincs beállítva ügyfél!")
                    End If
                    If _PopupObject.CustomersFrom Is Nothing Then
                        Throw New Exception("*Nincs beállítva saját cég!")
                    End If
            End Select

            Dim _sqlReader As OleDbDataReader

            Query = "select * from [" + _Keresleme + "$]"

            Command.CommandTimeout = 60
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            Command.CommandText = Query

            Connection.Open()

            If Connection.State = ConnectionState.Open Then
                Select Case _PopupObject.ImportPHType
                    Case eImportPHType.eApartments
                        _sqlReader = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)
                        While _sqlReader.Read
                            ' Column 0 holds the tag. CType throws when the cell is empty, since
                            ' the reader returns DBNull there.
                            Dim _UniqueTag As String = CType(_sqlReader(0), String)
                            Dim _UniqueTagArray() As String = _UniqueTag.Split(CType("-", Char))
                            ' Tags already stored as a UniqueObjects name are skipped entirely, so
                            ' re-running the import never updates existing immovables.
                            Dim _UniqueObject As UniqueObjects = NewObjectSpace.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", _UniqueTag))

                            If _UniqueObject Is Nothing Then
                                ' Apartment tags split on hyphens into group parts, a stairway
                                ' part and a unit part. With more than three parts, every part but
                                ' the last two forms the group tag: H1-X-L2-0305 gives group H1-X,
                                ' stairway L2 and floor 03, while H1-L2-0305 gives group H1.
                                Dim _UniqueTagImmovablesGroups As String = _UniqueTagArray(0)

                                If _UniqueTagArray.Length > 3 Then
                                    For _i As Integer = 1 To _UniqueTagArray.Length - 3
                                        _UniqueTagImmovablesGroups += "-" + _UniqueTagArray(_i)
                                    Next
                                End If

                                Dim _ImmovablesGroups As ImmovablesGroups = NewObjectSpace.FindObject(Of ImmovablesGroups)(CriteriaOperator.Parse("UniqueTag=?", _UniqueTagImmovablesGroups))
                                Dim _Stairway As Stairways = NewObjectSpace.FindObject(Of Stairways)(CriteriaOperator.Parse("ImmovablesGroups=? AND UniqueTag=?", _ImmovablesGroups, _UniqueTagArray(_UniqueTagArray.Length - 2)))
                                ' Remove(2, length - 2) keeps the first two characters of the last
                                ' part as the floor tag, so that part needs at least two
                                ' characters or Remove throws. A group, stairway or floor that is
                                ' not found is stored as Nothing.
                                Dim _Floors As Floors = NewObjectSpace.FindObject(Of Floors)(CriteriaOperator.Parse("ImmovablesGroups=? AND UniqueTag=?", _ImmovablesGroups, _UniqueTagArray(_UniqueTagArray.Length - 1).Remove(2, _UniqueTagArray(_UniqueTagArray.Length - 1).Length - 2)))

                                _UniqueObject = New UniqueObjects(NewObjectSpace.Session)

                                With _UniqueObject
                                    .Name = _UniqueTag
                                End With

                                Dim _Apartments As New Apartments(NewObjectSpace.Session)

                                With _Apartments
                                    .UniqueObjects = _UniqueObject

                                    ' Only Eladva changes anything: the apartment is marked sold
                                    ' and withdrawn from rent and sale. Érdeklődő and all other
                                    ' statuses keep the new apartment's defaults.
                                    Select Case _sqlReader(1).ToString
                                        Case "Eladva"
                                            .ImmovableSoldState = eImmovableSoldState.eSold
                                            .CanForRent = False
                                            .CanForSale = False
                                        Case "Érdeklődő"

                                        Case Else

                                    End Select

                                    .ImmovableGroups = _ImmovablesGroups
                                    .Stairway = _Stairway
                                    .Floor = _Floors
                                    ' The apartment's own tag is an asterisk; the full tag lives
                                    ' on the linked UniqueObjects name.
                                    .UniqueTag = "*"
                                    .ImmovablesTypes = eImmovablesTypes.eApartment
                                    'Room
                                    If Not String.IsNullOrEmpty(_sqlReader(4).ToString) Then .RoomString = _sqlReader(4).ToString
                                    If Not String.IsNullOrEmpty(_sqlReader(5).ToString) Then .AreaNetto = Convert.ToDouble(_sqlReader(5).ToString)
                                    ' alapterulet < 190
                                    If Not String.IsNullOrEmpty(_sqlReader(6).ToString) Then .AreaNettoUnder190 = Convert.ToDouble(_sqlReader(6).ToString)
                                    ' erkély terasz
                                    If Not String.IsNullOrEmpty(_sqlReader(7).ToString) Then .AreaTerrace = Convert.ToDouble(_sqlReader(7).ToString)
                                    ' A positive terrace area marks the apartment as having a
                                    ' terrace; zero or an empty cell leaves the flag unchanged.
                                    If .AreaTerrace > 0 Then .IsTerrace = True
                                    'Netto eladó terület
                                    If Not String.IsNullOrEmpty(_sqlReader(9).ToString) Then .AreaNettoForSale = Convert.ToDouble(_sqlReader(9).ToString)
                                    'Netto eladó ar általában HUF 
                                    If Not String.IsNullOrEmpty(_sqlReader(11).ToString) Then .PriceNettoHUF = Convert.ToDouble(_sqlReader(11).ToString)
                                End With
                            End If
                        End While

                    Case eImportPHType.eContainers
                        _sqlReader = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)
                        While _sqlReader.Read
                            Dim _UniqueTag As String = CType(_sqlReader(0), String)
                            Dim _UniqueTagArray() As String = _UniqueTag.Split(CType("-", Char))

                            Dim _UniqueObject As UniqueObjects = NewObjectSpace.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", _UniqueTag))

                            If _UniqueObject Is Nothing Then
                                ' Containers have no stairway part: every part but the last forms
                                ' the group tag. H1-X-05 gives group H1-X and H1-05 gives group
                                ' H1.
                                Dim _UniqueTagImmovablesGroups As String = _UniqueTagArray(0)

                                If _UniqueTagArray.Length > 2 Then
                                    For _i As Integer = 1 To _UniqueTagArray.Length - 2
                                        _UniqueTagImmovablesGroups += "-" + _UniqueTagArray(_i)
                                    Next
                                End If

                                Dim _ImmovablesGroups As ImmovablesGroups = NewObjectSpace.FindObject(Of ImmovablesGroups)(CriteriaOperator.Parse("UniqueTag=?", _UniqueTagImmovablesGroups))
                                ' Remove(1, length - 1) keeps only the first character of the last
                                ' part as the floor tag, so H1-X-05 gives floor 0; an empty last
                                ' part makes Remove throw.
                                Dim _Floors As Floors = NewObjectSpace.FindObject(Of Floors)(CriteriaOperator.Parse("ImmovablesGroups=? AND UniqueTag=?", _ImmovablesGroups, _UniqueTagArray(_UniqueTagArray.Length - 1).Remove(1, _UniqueTagArray(_UniqueTagArray.Length - 1).Length - 1)))

                                _UniqueObject = New UniqueObjects(NewObjectSpace.Session)

                                With _UniqueObject
                                    .Name = _UniqueTag
                                End With

                                Dim _Container As New Container(NewObjectSpace.Session)

                                With _Container
                                    .UniqueObjects = _UniqueObject
                                    .ImmovableGroups = _ImmovablesGroups
                                    .Floor = _Floors
                                    .ImmovablesTypes = eImmovablesTypes.eContainer
                                    .UniqueTag = "*"

                                    ' Eladva marks the container sold; unlike apartments, no rent
                                    ' or sale flag is touched.
                                    Select Case _sqlReader(1).ToString
                                        Case "Eladva"
                                            .ImmovableSoldState = eImmovableSoldState.eSold
                                        Case "Érdeklődő"

                                        Case Else

                                    End Select

                                    'Netto eladó ar általában HUF 
                                    If Not String.IsNullOrEmpty(_sqlReader(3).ToString) Then .PriceNettoHUF = Convert.ToDouble(_sqlReader(3).ToString)
                                End With
                            End If
                        End While

                    Case eImportPHType.eGarages
                        _sqlReader = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)
                        While _sqlReader.Read
                            Dim _UniqueTag As String = CType(_sqlReader(0), String)
                            Dim _UniqueTagArray() As String = _UniqueTag.Split(CType("-", Char))

                            Dim _UniqueObject As UniqueObjects = NewObjectSpace.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", _UniqueTag))

                            If _UniqueObject Is Nothing Then
                                ' Garages use the same tag layout as containers: the group from
                                ' all parts but the last, and the floor from the first character
                                ' of the last part.
                                Dim _UniqueTagImmovablesGroups As String = _UniqueTagArray(0)

                                If _UniqueTagArray.Length > 2 Then
                                    For _i As Integer = 1 To _UniqueTagArray.Length - 2
                                        _UniqueTagImmovablesGroups += "-" + _UniqueTagArray(_i)
                                    Next
                                End If

                                Dim _ImmovablesGroups As ImmovablesGroups = NewObjectSpace.FindObject(Of ImmovablesGroups)(CriteriaOperator.Parse("UniqueTag=?", _UniqueTagImmovablesGroups))
                                Dim _Floors As Floors = NewObjectSpace.FindObject(Of Floors)(CriteriaOperator.Parse("ImmovablesGroups=? AND UniqueTag=?", _ImmovablesGroups, _UniqueTagArray(_UniqueTagArray.Length - 1).Remove(1, _UniqueTagArray(_UniqueTagArray.Length - 1).Length - 1)))

                                _UniqueObject = New UniqueObjects(NewObjectSpace.Session)

                                With _UniqueObject
                                    .Name = _UniqueTag
                                End With

                                Dim _Garages As New Garages(NewObjectSpace.Session)

                                With _Garages
                                    .UniqueObjects = _UniqueObject
                                    .ImmovableGroups = _ImmovablesGroups
                                    .Floor = _Floors
                                    .ImmovablesTypes = eImmovablesTypes.eGarage
                                    .UniqueTag = "*"

                                    Select Case _sqlReader(1).ToString
                                        Case "Eladva"
                                            .ImmovableSoldState = eImmovableSoldState.eSold
                                        Case "Érdeklődő"

                                        Case Else

                                    End Select

                                    'Netto eladó ar általában HUF 
                                    If Not String.IsNullOrEmpty(_sqlReader(3).ToString) Then .PriceNettoHUF = Convert.ToDouble(_sqlReader(3).ToString)
                                End With
                            End If
                        End While


                    Case eImportPHType.eOffices
                        _sqlReader = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)
                        While _sqlReader.Read
                            Dim _UniqueTag As String = CType(_sqlReader(0), String)
                            Dim _UniqueTagArray() As String = _UniqueTag.Split(CType("-", Char))


                            Dim _UniqueObject As UniqueObjects = NewObjectSpace.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", _UniqueTag))

                            If _UniqueObject Is Nothing Then
                                ' Offices split like apartments into group, stairway and unit
                                ' parts, but the floor tag is only the first character of the last
                                ' part: H1-X-L2-0305 gives group H1-X, stairway L2 and floor 0.
                                Dim _UniqueTagImmovablesGroups As String = _UniqueTagArray(0)

                                If _UniqueTagArray.Length > 3 Then
                                    For _i As Integer = 1 To _UniqueTagArray.Length - 3
                                        _UniqueTagImmovablesGroups += "-" + _UniqueTagArray(_i)
                                    Next
                                End If

                                Dim _ImmovablesGroups As ImmovablesGroups = NewObjectSpace.FindObject(Of ImmovablesGroups)(CriteriaOperator.Parse("UniqueTag=?", _UniqueTagImmovablesGroups))
                                Dim _Stairway As Stairways = NewObjectSpace.FindObject(Of Stairways)(CriteriaOperator.Parse("ImmovablesGroups=? AND UniqueTag=?", _ImmovablesGroups, _UniqueTagArray(_UniqueTagArray.Length - 2)))
                                Dim _Floors As Floors = NewObjectSpace.FindObject(Of Floors)(CriteriaOperator.Parse("ImmovablesGroups=? AND UniqueTag=?", _ImmovablesGroups, _UniqueTagArray(_UniqueTagArray.Length - 1).Remove(1, _UniqueTagArray(_UniqueTagArray.Length - 1).Length - 1)))

                                _UniqueObject = New UniqueObjects(NewObjectSpace.Session)

                                With _UniqueObject
                                    .Name = _UniqueTag
                                End With

                                Dim _Offices As New Offices(NewObjectSpace.Session)

                                With _Offices
                                    .UniqueObjects = _UniqueObject
                                    .ImmovableGroups = _ImmovablesGroups
                                    .Stairway = _Stairway
                                    .Floor = _Floors
                                    .ImmovablesTypes = eImmovablesTypes.Uzlet
                                    .UniqueTag = "*"


                                    Select Case _sqlReader(1).ToString
                                        Case "Eladva"
                                            .ImmovableSoldState = eImmovableSoldState.eSold
                                        Case "Érdeklődő"

                                        Case Else

                                    End Select

                                    'Netto eladó terület
                                    If Not String.IsNullOrEmpty(_sqlReader(3).ToString) Then .AreaNettoForSale = Convert.ToDouble(_sqlReader(3).ToString)
                                    'Netto eladó ar négyzetméterenként
                                    If Not String.IsNullOrEmpty(_sqlReader(4).ToString) Then .AreaPriceNettoHUF = Convert.ToDouble(_sqlReader(4).ToString)
                                    ' The total price comes from its own column and is not
                                    ' computed from area and unit price.
                                    If Not String.IsNullOrEmpty(_sqlReader(5).ToString) Then .PriceNettoHUF = Convert.ToDouble(_sqlReader(5).ToString)
                                End With

                            End If
                        End While

                    Case eImportPHType.eInvoiceRows
                        Dim _Contracts As Contracts
                        ' One contract per customer and own-company pair is reused for all rows.
                        ' The popup's references are brought into this object space with GetObject
                        ' before they are compared or assigned.
                        _Contracts = NewObjectSpace.FindObject(Of Contracts)(CriteriaOperator.Parse("Customers=? AND CustomersFrom=?", NewObjectSpace.GetObject(Of Customers)(_PopupObject.Customers), NewObjectSpace.GetObject(Of CustomersFrom)(_PopupObject.CustomersFrom)))

                        ' A missing contract is created in HUF and named after the imported file,
                        ' without its folder.
                        If _Contracts Is Nothing Then
                            _Contracts = New Contracts(NewObjectSpace.Session)

                            With _Contracts
                                .Customers = NewObjectSpace.GetObject(Of Customers)(_PopupObject.Customers)
                                .CustomersFrom = NewObjectSpace.GetObject(Of CustomersFrom)(_PopupObject.CustomersFrom)
                                .CurrencyName = NewObjectSpace.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
                                .ShortName = Path.GetFileName(_PopupObject.FileName)
                            End With

                        End If

                        _sqlReader = Command.ExecuteReader(System.Data.CommandBehavior.SingleResult)

                        While _sqlReader.Read
                            Dim _UniqueTag As String = CType(_sqlReader(0), String)
                            Dim _UniqueTagArray() As String = _UniqueTag.Split(CType("-", Char))
                            Dim _UniqueObject As UniqueObjects = NewObjectSpace.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", _UniqueTag))

                            ' Rows whose tag has no UniqueObjects record are skipped.
                            If Not _UniqueObject Is Nothing Then
                                ' The immovable is looked up as an Apartments record through its
                                ' UniqueObjects link.
                                Dim _Immovables As Immovables = NewObjectSpace.FindObject(Of Apartments)(CriteriaOperator.Parse("UniqueObjects=?", _UniqueObject))

                                If Not _Immovables Is Nothing Then
                                    ' Each matching row adds a new ContractRows linked to the
                                    ' contract, with no duplicate check, so importing the same
                                    ' file twice adds the rows twice.
                                    Dim _ContractRows As New ContractRows(NewObjectSpace.Session)

                                    With _ContractRows
                                        .Contracts = _Contracts
                                    End With

                                    Select Case _Immovables.ImmovablesTypes
                                        Case eImmovablesTypes.eApartment

                                        Case eImmovablesTypes.eContainer

                                        Case eImmovablesTypes.eGarage

                                        Case eImmovablesTypes.Uzlet

                                    End Select

                                End If
                            End If
                        End While
                End Select

                _sqlReader.Close()
            End If

            ' Single commit for the whole file: every object created above is saved together here,
            ' and an exception anywhere before this point leaves nothing saved.
            NewObjectSpace.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick the workbook for the immovables popup. The chosen path goes into the
    ''' popup object's FileName, which the import action later checks for existence; cancelling the
    ''' dialog keeps the previous value. The action must run where the selected object is the popup
    ''' object, otherwise it reports an error.
    ''' </summary>
    Private Sub aOpenFileDialog_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aOpenFileDialog.Execute

        Try
            Dim _OpenFileDialog As New OpenFileDialog
            ' The filter offers .xls, .xlsx and any file, with the first entry selected by
            ' default.
            _OpenFileDialog.Filter = "Xls Files (.xls)|*.xls|Xlsx Files (.xlsx)|*.xlsx|All Files (*.*)|*.*"

            Dim _PopupObject As Import_PH_Immovables_PopUp = TryCast(Me.View.SelectedObjects(0), Import_PH_Immovables_PopUp)

            If _PopupObject Is Nothing Then
                Throw New Exception("*Váratlan hiba történt a folyamat megszakadt!")
            End If

            If _OpenFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                _PopupObject.FileName = _OpenFileDialog.FileName
            End If


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
End Class

' Four actions pull data from an external SQL Server into XPO business objects, or rebook existing
' registry documents. Each handler takes the first selected SQLImports record for login, server
' and other settings, builds a connection string with a fixed catalog, and opens a UnitOfWork on
' the view's data layer. Each first runs a COUNT query with the same filter as its main query to
' fill the class's _Maximum field and hands that count to _WaitFormClass. It then reads the main
' query row by row, matching existing objects by a business key and updating or creating them.
' Changes are committed per row or per document, so an exception, which is only shown in a message
' box, leaves earlier rows saved.
Imports DevExpress.ExpressApp
Imports System
Imports System.ComponentModel
Imports System.Linq
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Utils
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports System.Windows.Forms
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.XtraEditors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.XtraReports.UI
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.ExpressApp.Win.Templates
Imports DevExpress.ExpressApp.Win.Utils
Imports DevExpress.XtraBars
Imports DevExpress.ExpressApp.Win
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data
Imports DevExpress.XtraEditors.DXErrorProvider


Partial Public Class SQLImportsVC
    Inherits ViewController

    ''' <summary>
    ''' Imports offer requests from sql_Cassa. Every Iktatás_Mark row whose IktatóRendszer has
    ''' IktatóTipus 3 becomes or updates an OfferAskIn, with customer, contact, job and validity
    ''' fields taken from the Mark columns and the state taken from Mark01.
    ''' </summary>
    Private Sub Import_Offers_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles Import_Offers.Execute

        Dim t_OS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' Writes go through this separate UnitOfWork on the view's data layer rather than through
        ' the view's object space. Objects such as CustomersFrom must therefore be fetched by key
        ' into it before being assigned.
        Dim t_UW As New UnitOfWork(t_OS.Session.DataLayer)

        ' The first selected SQLImports record supplies login, server and the CustomersFrom for
        ' new records, so the action needs at least one selected object.
        Dim t_SQLImports As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)

        Dim t_StrSQL As String
        Dim t_StrCon As String

        t_StrCon = " User ID=" + t_SQLImports.SQLUser + "; "
        t_StrCon += " Password=" + t_SQLImports.SQLPassword + ";"
        ' With pooling off, each Open below makes a new physical connection and each Close ends
        ' it.
        t_StrCon += " Pooling=false;"
        t_StrCon += " Data Source=" + t_SQLImports.SQLServer + ";"
        t_StrCon += " Initial Catalog=sql_Cassa"

        Dim t_ConnectionSQL As SqlClient.SqlConnection
        Dim t_Command As SqlClient.SqlCommand
        Dim t_Reader As SqlClient.SqlDataReader

        t_ConnectionSQL = New SqlConnection(t_StrCon)
        t_Command = New SqlCommand
        _Maximum = 0

        Try
            ' The count uses the same join and filter as the main query, so _Maximum matches the
            ' number of rows the loop will step through.
            t_StrSQL = " select DB=COUNT(*) from (select t1.ID "
            t_StrSQL += " from Iktatás_Mark t1 join IktatóRendszer t2 on"
            t_StrSQL += " t1.ID_IktatóRendszer = t2.ID"
            t_StrSQL += " where t2.IktatóTipus = 3) t1"

            t_Command.CommandTimeout = 60
            t_Command.Connection = t_ConnectionSQL
            t_Command.CommandType = CommandType.Text
            t_Command.CommandText = t_StrSQL

            t_ConnectionSQL.Open()

            If t_ConnectionSQL.State = ConnectionState.Open Then
                t_Reader = t_Command.ExecuteReader(CommandBehavior.SingleResult)

                ' COUNT(*) returns a single row, so the loop leaves _Maximum at that count; if no
                ' row comes back it stays 0.
                Do While t_Reader.Read
                    _Maximum = t_Reader("DB")
                Loop
            End If

            ' The connection is closed here so the same command and connection can be reused for
            ' the main query.
            t_ConnectionSQL.Close()


            'END **************************************************************************
            '       14.Mark IMPORT
            'END **************************************************************************

            t_StrSQL = " select t1.ID,IktatóSzám=isnull(t2.IktatóSzám,''),t2.ÜgyfélszámFrom,t2.ÜgyfélszámTo,t2.IktatóTipus,"
            ' isnull turns missing text into an empty string, so the assignments and the Mark02
            ' empty check below never see DBNull.
            t_StrSQL += " Mark01=isnull(t1.Mark01,''),"
            t_StrSQL += " Mark02=isnull(t1.Mark02,''),"
            t_StrSQL += " Mark03=isnull(t1.Mark03,''),"
            t_StrSQL += " Mark04=isnull(t1.Mark04,''),"
            t_StrSQL += " Mark05=isnull(t1.Mark05,''),"
            t_StrSQL += " Mark06=isnull(t1.Mark06,''),"
            t_StrSQL += " Mark07=isnull(t1.Mark07,''),"
            t_StrSQL += " Mark08=isnull(t1.Mark08,''),"
            t_StrSQL += " Mark09=isnull(t1.Mark09,''),"
            t_StrSQL += " Mark10=isnull(t1.Mark10,''),"
            t_StrSQL += " Mark11=isnull(t1.Mark11,'')"
            t_StrSQL += " from Iktatás_Mark t1 join IktatóRendszer t2 on"
            t_StrSQL += " t1.ID_IktatóRendszer = t2.ID"
            t_StrSQL += " where t2.IktatóTipus = 3"

            t_Command.CommandTimeout = 60
            t_Command.Connection = t_ConnectionSQL
            t_Command.CommandType = CommandType.Text
            t_Command.CommandText = t_StrSQL

            t_ConnectionSQL.Open()

            If t_ConnectionSQL.State = ConnectionState.Open Then
                t_Reader = t_Command.ExecuteReader(CommandBehavior.SingleResult)

                _WaitFormClass.Initwork(1, 1, _Maximum)

                Do While t_Reader.Read
                    _WaitFormClass.DoWork()

                    ' Offers are matched on DocumentNumber alone, so a re-run updates the found
                    ' record instead of adding a duplicate. CustomersFrom is set only when the
                    ' record is created.
                    Dim t_OfferAskIn As OfferAskIn = t_UW.FindObject(Of OfferAskIn)(CriteriaOperator.Parse("DocumentNumber=?", t_Reader("IktatóSzám")))
                    If t_OfferAskIn Is Nothing Then
                        t_OfferAskIn = New OfferAskIn(t_UW)
                        t_OfferAskIn.CustomersFrom = t_UW.GetObjectByKey(Of CustomersFrom)(t_SQLImports.CustomersFrom.Oid)
                    End If
                    t_OfferAskIn.DocumentNumber = t_Reader("IktatóSzám")
                    t_OfferAskIn.CustomersName = t_Reader("Mark05")
                    t_OfferAskIn.ContactsName = t_Reader("Mark06")
                    t_OfferAskIn.ContactsPhone = t_Reader("Mark07")
                    t_OfferAskIn.ContactsEMail = t_Reader("Mark08")
                    t_OfferAskIn.JobNumberName = t_Reader("Mark09")
                    ' Mark02 is text converted to a date on assignment; an empty value leaves the
                    ' date as it was, and an unparsable value throws, which ends the run.
                    If t_Reader("Mark02").ToString <> "" Then
                        t_OfferAskIn.DateValid = t_Reader("Mark02")
                    End If
                    ' Only these seven Mark01 texts set a state. Any other value leaves the state
                    ' as it was, or at the default for a new record.
                    Select Case t_Reader("Mark01")
                        Case "01-Döntésre vár"
                            t_OfferAskIn.OfferAskInState = eOfferAskInState.Bid
                        Case "01-Feldolgozás alatt"
                            t_OfferAskIn.OfferAskInState = eOfferAskInState.eInProgress
                        Case "01-Következő körös"
                            t_OfferAskIn.OfferAskInState = eOfferAskInState.NextBid
                        Case "01-Visszajelzést várunk"
                            t_OfferAskIn.OfferAskInState = eOfferAskInState.Feedback
                        Case "02-Lemondott"
                            t_OfferAskIn.OfferAskInState = eOfferAskInState.Canceled
                        Case "02-Lezárult elvesztett"
                            t_OfferAskIn.OfferAskInState = eOfferAskInState.eLost
                        Case "02-Lezárult megnyert"
                            t_OfferAskIn.OfferAskInState = eOfferAskInState.Done
                    End Select

                    ' Committing each row keeps earlier rows saved if a later row throws.
                    t_UW.CommitChanges()
                Loop
            End If

        Catch ex As Exception
            ' Any error ends the whole run after the message, and rows already committed stay in
            ' the database.
            MsgBox(ex.Message)
        Finally
            t_ConnectionSQL.Close()
        End Try

        ' FinalWork sits after the Try, so it runs whether the import finished or stopped on an
        ' error.
        _WaitFormClass.FinalWork()
    End Sub

    ''' <summary>
    ''' Rebooks registry documents in the AlroNix catalog. It collects each distinct
    ''' ImportedRegistryHeader referenced by a GLHeader that is not deleted (GCRecord null) and has
    ''' GLRows with PartnerType 1 and neither RegistryRowsFinancialControlling nor Controlling set.
    ''' It then removes and redoes that header's book entries.
    ''' </summary>
    Private Sub aScriptUpdate_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aScriptUpdate.Execute

        Dim t_OS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim t_UW As New UnitOfWork(t_OS.Session.DataLayer)

        Dim t_SQLImports As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)

        Dim t_StrSQL As String
        Dim t_StrCon As String

        t_StrCon = " User ID=" + t_SQLImports.SQLUser + "; "
        t_StrCon += " Password=" + t_SQLImports.SQLPassword + ";"
        t_StrCon += " Pooling=false;"
        t_StrCon += " Data Source=" + t_SQLImports.SQLServer + ";"
        t_StrCon += " Initial Catalog=AlroNix"

        Dim t_ConnectionSQL As SqlClient.SqlConnection
        Dim t_Command As SqlClient.SqlCommand
        Dim t_Reader As SqlClient.SqlDataReader

        t_ConnectionSQL = New SqlConnection(t_StrCon)
        t_Command = New SqlCommand
        _Maximum = 0

        Try
            ' Grouping by ImportedRegistryHeader inside the count makes _Maximum the number of
            ' distinct headers, matching the grouped main query.
            t_StrSQL = " select DB=COUNT(*) from (select t2.ImportedRegistryHeader"
            t_StrSQL += " from GLRows t1 join GLHeader t2 on"
            t_StrSQL += " t1.GLHeader = t2.Oid"
            t_StrSQL += " where t2.ImportedRegistryHeader Is Not null And t1.RegistryRowsFinancialControlling Is null And t1.Controlling Is null And t2.GCRecord Is null And t1.PartnerType = 1 "
            t_StrSQL += " group by t2.ImportedRegistryHeader) t1"

            t_Command.CommandTimeout = 60
            t_Command.Connection = t_ConnectionSQL
            t_Command.CommandType = CommandType.Text
            t_Command.CommandText = t_StrSQL

            t_ConnectionSQL.Open()

            If t_ConnectionSQL.State = ConnectionState.Open Then
                t_Reader = t_Command.ExecuteReader(CommandBehavior.SingleResult)

                Do While t_Reader.Read
                    _Maximum = t_Reader("DB")
                Loop
            End If

            t_ConnectionSQL.Close()

            t_StrSQL = " select t2.ImportedRegistryHeader "
            t_StrSQL += " from GLRows t1 join GLHeader t2 on"
            t_StrSQL += " t1.GLHeader = t2.Oid"
            t_StrSQL += " where t2.ImportedRegistryHeader Is Not null And t1.RegistryRowsFinancialControlling Is null And t1.Controlling Is null And t2.GCRecord Is null And t1.PartnerType = 1 "
            t_StrSQL += " group by t2.ImportedRegistryHeader"

            t_Command.CommandTimeout = 60
            t_Command.Connection = t_ConnectionSQL
            t_Command.CommandType = CommandType.Text
            t_Command.CommandText = t_StrSQL

            t_ConnectionSQL.Open()

            If t_ConnectionSQL.State = ConnectionState.Open Then
                t_Reader = t_Command.ExecuteReader(CommandBehavior.SingleResult)

                _WaitFormClass.Initwork(1, 1, _Maximum)

                Do While t_Reader.Read
                    _WaitFormClass.DoWork()

                    ' The grouped value is looked up as a RegistryHeader Oid. A value with no
                    ' matching RegistryHeader is skipped but still advances progress.
                    Dim t_RegistryHeader As RegistryHeader = t_UW.FindObject(Of RegistryHeader)(CriteriaOperator.Parse("Oid=?", t_Reader("ImportedRegistryHeader")))
                    If t_RegistryHeader IsNot Nothing Then
                        ' BookEntryRemove runs before BookEntry, so the header's existing entries
                        ' are cleared before new ones are made in the same UnitOfWork.
                        t_RegistryHeader.BookEntryRemove(t_RegistryHeader, t_UW, False, False)
                        t_RegistryHeader.BookEntry(1, t_RegistryHeader, t_UW, False)
                    End If

                    ' Each header's removal and rebooking are committed together before the next
                    ' header is read.
                    t_UW.CommitChanges()
                Loop
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            t_ConnectionSQL.Close()
        End Try

        _WaitFormClass.FinalWork()

    End Sub


    ''' <summary>
    ''' Imports HUF orders from sql_Main's Megbízás_Új that have MegbMode 1 or 4 and a DátumA within
    ''' the SQLImports DateFrom to DateTo range, both ends inclusive. They go into OrderInHeader
    ''' records, with their OrderInRows taken from Megbízás_Alkatrész.
    ''' </summary>
    Private Sub Import_OrderIn_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles Import_OrderIn.Execute

        Dim t_OS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim t_UW As New UnitOfWork(t_OS.Session.DataLayer)

        Dim t_SQLImports As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)

        Dim t_StrSQL As String
        Dim t_StrCon As String

        Dim t_CurrencyName As CurrencyName = Nothing

        t_StrCon = " User ID=" + t_SQLImports.SQLUser + "; "
        t_StrCon += " Password=" + t_SQLImports.SQLPassword + ";"
        t_StrCon += " Pooling=false;"
        t_StrCon += " Data Source=" + t_SQLImports.SQLServer + ";"
        t_StrCon += " Initial Catalog=sql_Main"

        Dim t_ConnectionSQL As SqlClient.SqlConnection
        Dim t_Command As SqlClient.SqlCommand
        Dim t_Reader As SqlClient.SqlDataReader

        Dim t_ConnectionSQLHeader As SqlClient.SqlConnection
        Dim t_CommandHeader As SqlClient.SqlCommand
        Dim t_ReaderHeader As SqlClient.SqlDataReader

        Dim t_Customers As Customers
        Dim t_Products As Products = Nothing

        Dim t_OrderInHeader As OrderInHeader
        Dim t_OrderInRows As OrderInRows

        t_ConnectionSQL = New SqlConnection(t_StrCon)
        t_Command = New SqlCommand

        ' A second connection is needed for the line query because the header reader stays open on
        ' the first one, and a SqlConnection without MARS allows only one open reader.
        t_ConnectionSQLHeader = New SqlConnection(t_StrCon)
        t_CommandHeader = New SqlCommand

        _Maximum = 0
        Try

            t_StrSQL = " select DB=COUNT(*) from ("
            t_StrSQL += "  select MegbSzám"
            t_StrSQL += " from Megbízás_Új "
            t_StrSQL += " where MegbMode in (1,4) and Deviza='HUF' "
            ' In a VB Format pattern the slash stands for the culture's date separator, so the
            ' Replace turns a dot-separated result back into slash-separated yyyy/MM/dd text for
            ' the SQL literal.
            t_StrSQL += " and  DátumA <='" + Replace(Format(t_SQLImports.DateTo, "yyyy/MM/dd"), ".", "/") + "' and DátumA >='" + Replace(Format(t_SQLImports.DateFrom, "yyyy/MM/dd"), ".", "/") + "'"
            t_StrSQL += " ) t1"

            t_Command.CommandTimeout = 60
            t_Command.Connection = t_ConnectionSQL
            t_Command.CommandType = CommandType.Text
            t_Command.CommandText = t_StrSQL

            t_ConnectionSQL.Open()

            If t_ConnectionSQL.State = ConnectionState.Open Then
                t_Reader = t_Command.ExecuteReader(CommandBehavior.SingleResult)

                Do While t_Reader.Read
                    _Maximum = t_Reader("DB")
                Loop
            End If

            t_ConnectionSQL.Close()


            t_StrSQL = "select DátumA,MegbSzám,Ügyfélszám,Deviza"
            t_StrSQL += " "
            t_StrSQL += " from Megbízás_Új"
            t_StrSQL += " where MegbMode in (1,4) and Deviza='HUF'"
            ' The date filter is built exactly as in the count, so both queries cover the same
            ' rows.
            t_StrSQL += " and  DátumA <='" + Replace(Format(t_SQLImports.DateTo, "yyyy/MM/dd"), ".", "/") + "' and DátumA >='" + Replace(Format(t_SQLImports.DateFrom, "yyyy/MM/dd"), ".", "/") + "'"
            t_StrSQL += " "

            t_Command.CommandTimeout = 60
            t_Command.Connection = t_ConnectionSQL
            t_Command.CommandType = CommandType.Text
            t_Command.CommandText = t_StrSQL


            t_ConnectionSQL.Open()

            If t_ConnectionSQL.State = ConnectionState.Open Then
                t_Reader = t_Command.ExecuteReader(CommandBehavior.SingleResult)

                _WaitFormClass.Initwork(1, 1, _Maximum)

                Do While t_Reader.Read
                    _WaitFormClass.DoWork()

                    ' Customers are matched by CustomerNumber as text. An order whose customer is
                    ' not found is skipped without a commit, though progress still advances.
                    t_Customers = t_UW.FindObject(Of Customers)(CriteriaOperator.Parse("CustomerNumber=?", t_Reader("Ügyfélszám").ToString))
                    t_CurrencyName = t_UW.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", t_Reader("Deviza")))
                    If t_Customers IsNot Nothing Then
                        ' An order is identified by customer plus document number, so the same
                        ' MegbSzám under two customers gives two separate headers.
                        t_OrderInHeader = t_UW.FindObject(Of OrderInHeader)(CriteriaOperator.Parse("Customers=? and DocumentNumber=?", t_Customers, t_Reader("MegbSzám")))
                        Dim t_NewHeader As Boolean = t_OrderInHeader Is Nothing
                        If t_OrderInHeader Is Nothing Then
                            t_OrderInHeader = New OrderInHeader(t_UW)
                        End If
                        ' Header fields are overwritten on every run, whether the header was found
                        ' or newly created.
                        t_OrderInHeader.Customers = t_Customers
                        t_OrderInHeader.CustomersFrom = t_UW.GetObjectByKey(Of CustomersFrom)(t_SQLImports.CustomersFrom.Oid)
                        t_OrderInHeader.DateCreated = t_Reader("DátumA")
                        t_OrderInHeader.DateExecution = t_Reader("DátumA")
                        t_OrderInHeader.DocumentNumber = t_Reader("MegbSzám")

                        t_OrderInHeader.IsEditable = True
                        t_OrderInHeader.IsStorno = False
                        ' OrderInParameters is picked through its currency's short name. Because
                        ' the query returns only HUF rows, headers get the HUF parameters when
                        ' such a record exists; otherwise the lookup gives Nothing.
                        t_OrderInHeader.OrderInParameters = t_UW.FindObject(Of OrderInParameters)(CriteriaOperator.Parse("CurrencyName.ShortName=?", t_Reader("Deviza")))



                        t_StrSQL = "select   Cikkszám=isnull(Cikkszám,''),"
                        t_StrSQL += "  Megjegyzés=isnull(Megjegyzés,''),"
                        t_StrSQL += "  DAE=isnull(DAE,0),"
                        t_StrSQL += "  AE=isnull(AE,0),"
                        t_StrSQL += "  Ár=isnull(Ár,0),"
                        t_StrSQL += "  Kiírt=isnull(Kiírt,0),"
                        t_StrSQL += "  Áfahiv=isnull(Áfahiv,''),"
                        t_StrSQL += "  DÁr=isnull(DÁr,0)"
                        t_StrSQL += " from Megbízás_Alkatrész"
                        t_StrSQL += " Where MegbSzám=@MegbSzam"

                        t_CommandHeader.CommandTimeout = 60
                        t_CommandHeader.Connection = t_ConnectionSQLHeader
                        t_CommandHeader.CommandType = CommandType.Text
                        t_CommandHeader.CommandText = t_StrSQL
                        t_CommandHeader.Parameters.Clear()
                        ' The document number is passed as a parameter. Clear removes the previous
                        ' order's value so the same parameter name can be added again.
                        t_CommandHeader.Parameters.AddWithValue("@MegbSzam", t_Reader("MegbSzám").ToString)

                        ' The line connection is opened and closed once per newly created order;
                        ' an existing order keeps the line items it already has.
                        If t_NewHeader Then
                            t_ConnectionSQLHeader.Open()
                        End If

                        ' For an existing header the line connection is still closed at this
                        ' point, so this check skips reading its lines.
                        If t_ConnectionSQLHeader.State = ConnectionState.Open Then
                            t_ReaderHeader = t_CommandHeader.ExecuteReader(CommandBehavior.SingleResult)

                            Do While t_ReaderHeader.Read
                                ' Each line row always creates a new OrderInRows and never matches
                                ' or removes existing lines. Reading lines again for a found
                                ' header would therefore add duplicates.
                                t_OrderInRows = New OrderInRows(t_UW)
                                t_OrderInRows.OrderInHeader = t_OrderInHeader
                                t_OrderInRows.Description = t_ReaderHeader("Megjegyzés")

                                t_OrderInRows.DiscountPriceDEV = t_ReaderHeader("DAE")
                                t_OrderInRows.DiscountPriceHUF = t_ReaderHeader("AE")

                                t_OrderInRows.ListPriceDEV = t_ReaderHeader("DÁr")
                                t_OrderInRows.ListPriceHUF = t_ReaderHeader("Ár")

                                ' The original HUF list price is Ár minus AE; for example, Ár 1000
                                ' and AE 150 give 850.
                                t_OrderInRows.ListPriceOriginalHUF = t_ReaderHeader("Ár") - t_ReaderHeader("AE")

                                ' The product and VAT lookups return Nothing when Cikkszám or
                                ' Áfahiv has no match, and the line is then saved without that
                                ' reference.
                                t_OrderInRows.Products = t_UW.FindObject(Of Products)(CriteriaOperator.Parse("ProductNumber=?", t_ReaderHeader("Cikkszám")))
                                t_OrderInRows.QTT = t_ReaderHeader("Kiírt")
                                t_OrderInRows.VAT = t_UW.FindObject(Of VAT)(CriteriaOperator.Parse("ShortName=?", t_ReaderHeader("Áfahiv")))
                            Loop
                        End If
                        ' Closing after each order lets the next new header reopen the line
                        ' connection; closing a connection that is already closed does nothing.
                        t_ConnectionSQLHeader.Close()

                        ' One commit per order saves the header and all of its new lines together.
                        t_UW.CommitChanges()
                    End If
                Loop
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' Both connections are closed on every path, and the line connection may already be
            ' closed here.
            t_ConnectionSQLHeader.Close()
            t_ConnectionSQL.Close()
        End Try

        _WaitFormClass.FinalWork()

    End Sub

    ''' <summary>
    ''' Imports customer price lists from sql_Main's Ügyféltörzs_Ármátrix. Each row whose Ügyfélszám
    ''' matches a customer goes into that customer's Pricing, with one PricingFix per product.
    ''' </summary>
    Private Sub Import_Pricing_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles Import_Pricing.Execute

        Dim t_OS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim t_UW As New UnitOfWork(t_OS.Session.DataLayer)

        Dim t_SQLImports As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)

        Dim t_StrSQL As String
        Dim t_StrCon As String

        t_StrCon = " User ID=" + t_SQLImports.SQLUser + "; "
        t_StrCon += " Password=" + t_SQLImports.SQLPassword + ";"
        t_StrCon += " Pooling=false;"
        t_StrCon += " Data Source=" + t_SQLImports.SQLServer + ";"
        t_StrCon += " Initial Catalog=sql_Main"

        Dim t_ConnectionSQL As SqlClient.SqlConnection
        Dim t_Command As SqlClient.SqlCommand
        Dim t_Reader As SqlClient.SqlDataReader

        Dim t_ConnectionSQLLine As SqlClient.SqlConnection
        Dim t_CommandLine As SqlClient.SqlCommand
        Dim t_ReaderLine As SqlClient.SqlDataReader

        Dim t_Customers As Customers
        Dim t_Pricing As Pricing
        Dim t_PricingFix As PricingFix

        Dim t_Products As Products = Nothing

        t_ConnectionSQL = New SqlConnection(t_StrCon)
        t_Command = New SqlCommand

        t_ConnectionSQLLine = New SqlConnection(t_StrCon)
        t_CommandLine = New SqlCommand

        _Maximum = 0
        Try

            ' There is no filter here, so _Maximum counts every price row, including rows later
            ' skipped for an unknown customer.
            t_StrSQL = " select DB=COUNT(*) from Ügyféltörzs_Ármátrix"

            t_Command.CommandTimeout = 60
            t_Command.Connection = t_ConnectionSQL
            t_Command.CommandType = CommandType.Text
            t_Command.CommandText = t_StrSQL

            t_ConnectionSQL.Open()

            If t_ConnectionSQL.State = ConnectionState.Open Then
                t_Reader = t_Command.ExecuteReader(CommandBehavior.SingleResult)

                Do While t_Reader.Read
                    _Maximum = t_Reader("DB")
                Loop
            End If

            t_ConnectionSQL.Close()

            t_StrSQL = "select Ár, Cikkszám, Devizanem, DevizásÁr, FM, ID, LM, Ügyfélszám, Ügyintéző"
            t_StrSQL += " "
            t_StrSQL += " from Ügyféltörzs_Ármátrix"

            t_Command.CommandTimeout = 60
            t_Command.Connection = t_ConnectionSQL
            t_Command.CommandType = CommandType.Text
            t_Command.CommandText = t_StrSQL

            t_ConnectionSQL.Open()

            If t_ConnectionSQL.State = ConnectionState.Open Then
                t_Reader = t_Command.ExecuteReader(CommandBehavior.SingleResult)

                _WaitFormClass.Initwork(1, 1, _Maximum)

                Do While t_Reader.Read
                    _WaitFormClass.DoWork()

                    t_Customers = t_UW.FindObject(Of Customers)(CriteriaOperator.Parse("CustomerNumber=?", t_Reader("Ügyfélszám").ToString))
                    If t_Customers IsNot Nothing Then
                        Dim t_Pricingname As String
                        ' The Pricing is found by a name built from the customer number; customer
                        ' number 1234 gives "1234 árképzése". Rows of one customer therefore share
                        ' one Pricing, and a re-run reuses it.
                        t_Pricingname = t_Reader("Ügyfélszám").ToString + " árképzése"
                        t_Pricing = t_UW.FindObject(Of Pricing)(CriteriaOperator.Parse("ShortName=?", t_Pricingname))
                        If t_Pricing Is Nothing Then
                            t_Pricing = New Pricing(t_UW)
                        End If
                        ' The found or new Pricing is set as the customer's pricing on every row,
                        ' replacing any pricing the customer had before.
                        t_Customers.Pricing = t_Pricing
                        t_Pricing.ShortName = t_Pricingname
                        t_Pricing.PartnerType = ePartnerType.eReceivables

                        ' A price line is keyed by pricing plus product; a row whose product is not
                        ' found uses the line without a product, so a re-run updates PriceNetto in place.
                        t_Products = t_UW.FindObject(Of Products)(CriteriaOperator.Parse("ProductNumber=?", t_Reader("Cikkszám")))
                        If t_Products Is Nothing Then
                            t_PricingFix = t_UW.FindObject(Of PricingFix)(CriteriaOperator.Parse("Pricing=? and Products Is Null", t_Pricing))
                        Else
                            t_PricingFix = t_UW.FindObject(Of PricingFix)(CriteriaOperator.Parse("Pricing=? and Products=?", t_Pricing, t_Products))
                        End If
                        If t_PricingFix Is Nothing Then
                            t_PricingFix = New PricingFix(t_UW)
                        End If
                        ' Rows with the same pricing and product update one PricingFix, so the
                        ' last such row read decides its price and currency.
                        t_PricingFix.Pricing = t_Pricing
                        t_PricingFix.CurrencyName = t_UW.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", t_Reader("Devizanem")))
                        t_PricingFix.Products = t_Products
                        ' The price follows the row's currency, matching the CurrencyName set
                        ' above: Ár for HUF, and DevizásÁr for any other Devizanem.
                        If t_Reader("Devizanem") = "HUF" Then
                            t_PricingFix.PriceNetto = t_Reader("Ár")
                        Else
                            t_PricingFix.PriceNetto = t_Reader("DevizásÁr")
                        End If


                    End If
                    ' The commit runs for every row, including rows skipped because the customer
                    ' was not found.
                    t_UW.CommitChanges()
                Loop
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            t_ConnectionSQL.Close()
        End Try

        _WaitFormClass.FinalWork()

    End Sub

End Class

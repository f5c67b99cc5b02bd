' These handlers copy data from SQL Server databases into XPO persistent objects. Each one reads
' the server, login and (for two of them) a date range from the first selected SQLImports object.
' It then runs a COUNT query to set _Maximum for the progress form and runs the data query. For
' each row it finds or creates an object in a UnitOfWork built on the view's data layer and
' commits after that row or header. Closed orders become OrderOutHeader objects with OrderOutRows,
' invoice income becomes monthly StorageOutCirculation totals per storage, product and year, and a
' name list becomes Operations.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports DevExpress.Data.Filtering
Imports System.Windows.Forms
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraEditors 
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo.Helpers
Imports DevExpress.Xpo.Metadata
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Actions

Partial Public Class SQLImportsVC 
    Inherits ViewController

 
    'Rendelés_Lezárt

    Private Sub Import_OrderOut_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles Import_OrderOut.Execute
        ' The object space must be an XPObjectSpace. The UnitOfWork shares its data layer but is a
        ' separate session, so commits go straight to the database rather than through the view's
        ' object space.
        Dim Optspace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(Optspace.Session.DataLayer)

        ' Only the first selected object is used. With nothing selected, the index fails here,
        ' before the Try block, so no message box is shown.
        Dim obj As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)
        Dim sql As String
        Dim conStr As String

        ' The connection string is assembled from the SQLImports fields. Pooling=false makes every
        ' Open create a new physical connection, and the catalog is fixed to sql_Main.
        conStr = " User ID=" + obj.SQLUser + "; "
        conStr = conStr + " Password=" + obj.SQLPassword + ";"
        conStr = conStr + " Pooling=false;"
        conStr = conStr + " Data Source=" + obj.SQLServer + ";"
        conStr = conStr + " Initial Catalog=sql_Main"

        ' Two connections are needed. The header reader stays open on this one while the row query
        ' for each header runs on the second, because a connection can serve only one open reader
        ' at a time.
        Dim sqlCnnHeadWait As New SqlConnection(conStr)
        Dim sqlCmdHeadWait As New SqlCommand
        Dim sqlDtrHeadWait As SqlDataReader

        Dim sqlCnn As New SqlConnection(conStr)
        Dim sqlCmd As New SqlCommand
        Dim sqlDtr As SqlDataReader

        Dim oEntity As Products = Nothing
        Dim oOHead As OrderOutHeader = Nothing
        Dim oVTetel As OrderOutRows = Nothing
        Dim oOrder As CustomersOrder = Nothing
        Dim oCurr As CurrencyName = Nothing

        ' _Maximum is shared with the progress form, which receives it through Initwork once the
        ' count is known.
        _Maximum = 0
        Try

            ' Counts the customer/order/document groups in the date range. The number only sets
            ' the progress maximum; it does not limit how many rows are read.
            sql = " select DB=COUNT(*) from ("
            sql = sql & "  select Ügyfélszám,RendSzám,TömbSorszám"
            sql = sql & " from Rendelés_Lezárt "
            sql = sql & " where Ügyfélszám > 0 "
            sql = sql & " and  Time <=@DateTo and Time >=@DateFrom"
            sql = sql & " group by Ügyfélszám,RendSzám,TömbSorszám) t1"


            With sqlCmdHeadWait
                .CommandTimeout = 60
                .Connection = sqlCnnHeadWait
                .CommandType = CommandType.Text
                .CommandText = sql
                .Parameters.Clear()
                ' Dates are sent as text. Format replaces "/" with the current culture's date
                ' separator, and Replace turns dots back into slashes so the server always
                ' receives yyyy/MM/dd. DateTo is sent as the end of its day, so the records
                ' of the last day are included.
                .Parameters.AddWithValue("@DateTo", Replace(Format(obj.DateTo, "yyyy/MM/dd"), ".", "/") & " 23:59:59")
                ' DateFrom carries no time, so the range starts at the beginning of that day.
                .Parameters.AddWithValue("@DateFrom", Replace(Format(obj.DateFrom, "yyyy/MM/dd"), ".", "/"))
                sqlCnnHeadWait.Open()

                If sqlCnnHeadWait.State = ConnectionState.Open Then
                    sqlDtrHeadWait = .ExecuteReader(CommandBehavior.SingleResult)

                    While sqlDtrHeadWait.Read()
                        ' COUNT returns a single row, so the loop stores that one value.
                        _Maximum = sqlDtrHeadWait("DB")
                    End While
                End If
                ' Closing the connection also ends the open reader, so the same command and
                ' connection can be reused for the header query.
                sqlCnnHeadWait.Close()
            End With

            ' Returns one row per customer, order and document group. A blank TömbSorszám becomes
            ' 'BR-' plus RendSzám, so RendSzám 1234 with an empty TömbSorszám yields 'BR-1234'.
            ' Totals multiply the price difference by the quantity: ÁrS 100, AES 10, Rendelt 2,
            ' Foglalt 1 gives 90*3=270.
            sql = "select Ügyfélszám,RendSzám,TömbSorszám=case when ltrim(rtrim(isnull(TömbSorszám,'')))='' then 'BR-'+convert(varchar(10),RendSzám) else TömbSorszám end ,"
            sql = sql & " Time=MAX(Time),Deviza=max(Deviza),ÖsszesenHUF=SUM((ÁrS-AES)*(Rendelt+Foglalt)),ÖsszesenDEV=SUM((DÁrS-DAES)*(Rendelt+Foglalt))"
            sql = sql & " from Rendelés_Lezárt"
            ' Only lines with Megjött between 0 and just below Rendelt+Foglalt are taken, so lines
            ' that are fully delivered or have negative Megjött are left out of both the header
            ' totals and the rows.
            sql = sql & " where Ügyfélszám > 0 and Megjött<Rendelt+Foglalt and Megjött>=0"
            sql = sql & " and  Time <=@DateTo and Time >=@DateFrom"
            sql = sql & " group by Ügyfélszám,RendSzám,TömbSorszám"

            With sqlCmdHeadWait
                .CommandTimeout = 60
                .Connection = sqlCnnHeadWait
                .CommandType = CommandType.Text
                .CommandText = sql
                .Parameters.Clear()
                .Parameters.AddWithValue("@DateTo", Replace(Format(obj.DateTo, "yyyy/MM/dd"), ".", "/") & " 23:59:59")
                .Parameters.AddWithValue("@DateFrom", Replace(Format(obj.DateFrom, "yyyy/MM/dd"), ".", "/"))
                sqlCnnHeadWait.Open()
                
                If sqlCnnHeadWait.State = ConnectionState.Open Then
                    sqlDtrHeadWait = .ExecuteReader(CommandBehavior.SingleResult)

                    ' DoWork advances the progress form once per header row read below.
                    _WaitFormClass.Initwork(1, 1, _Maximum)

                    While sqlDtrHeadWait.Read()
                        _WaitFormClass.DoWork()

                        ' The customer is matched on CustomerNumber as text. Without a match the
                        ' whole group is skipped and nothing is written for it. oCurr stays
                        ' Nothing when no currency has that ShortName.
                        oOrder = uow.FindObject(Of CustomersOrder)(CriteriaOperator.Parse("CustomerNumber=?", sqlDtrHeadWait("Ügyfélszám").ToString))
                        oCurr = uow.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", sqlDtrHeadWait("Deviza")))

                        If Not oOrder Is Nothing Then
                            ' A header is identified by customer order plus document number.
                            ' Running the import again updates that header's fields instead of
                            ' creating a second one.
                            oOHead = uow.FindObject(Of OrderOutHeader)(CriteriaOperator.Parse("CustomersOrder=? and DocumentNumber=?", oOrder, sqlDtrHeadWait("TömbSorszám")))
                            ' The flag is captured before the header is created, because the row
                            ' import further down depends on whether the header existed already.
                            Dim bNewHead As Boolean = oOHead Is Nothing
                            If oOHead Is Nothing Then
                                oOHead = New OrderOutHeader(uow)
                            End If
                            oOHead.CurrencyName = oCurr
                            ' The SQLImports CustomersFrom belongs to the view's session, so it is
                            ' reloaded into this UnitOfWork by Oid. If it is not set, the
                            ' resulting exception ends the whole import in the Catch block.
                            oOHead.CustomersFrom = uow.GetObjectByKey(Of CustomersFrom)(obj.CustomersFrom.Oid)
                            oOHead.CustomersOrder = oOrder
                            ' Both dates take MAX(Time) of the group, meaning the latest line time
                            ' of that document.
                            oOHead.DateCreated = sqlDtrHeadWait("Time")
                            oOHead.DateExecution = sqlDtrHeadWait("Time")
                            oOHead.DocumentNumber = sqlDtrHeadWait("TömbSorszám")
                            oOHead.IsEditable = False
                            oOHead.IsStorno = False
                            ' The payment option is looked up by PayMode for every header. It is
                            ' Nothing when no 'InTransfer' option exists.
                            oOHead.PaymentOption = uow.FindObject(Of PaymentOption)(CriteriaOperator.Parse("PayMode='InTransfer'"))
                            oOHead.TotalNettoHUF = sqlDtrHeadWait("ÖsszesenHUF")
                            oOHead.TotalNettoDEV = sqlDtrHeadWait("ÖsszesenDEV")


                            ' Per-line query for the current group. Perc is AES/ÁrS rounded to
                            ' four decimals, and it is 0 when ÁrS is 0 or null, which avoids a
                            ' division by zero.
                            sql = "select   Cikkszám=isnull(Cikkszám,''),"
                            sql = sql & "  Rendelt=isnull(Rendelt+Foglalt,0),"
                            sql = sql & "  ÁrS=isnull(ÁrS,0),"
                            sql = sql & "  AES=isnull(ÁrS,0),"
                            sql = sql & "  RM=isnull(Rendelt+Foglalt,0),"
                            sql = sql & "  DÁrS=isnull(DÁrS,0),"
                            sql = sql & "  DAES=isnull(DÁrS,0),"
                            sql = sql & "  Perc=isnull(case when ÁrS<>0 then round(AES/ÁrS ,4) end,0)  "
                            sql = sql & " from Rendelés_Lezárt"
                            ' Rows are selected by the header's group, with the same date and
                            ' Megjött filters used for the header.
                            sql = sql & " Where Ügyfélszám=@CustomerNumber and RendSzám=@OrderNumber"
                            ' The same CASE expression as in the header query is required here,
                            ' otherwise 'BR-' documents would match no lines.
                            sql = sql & " and case when ltrim(rtrim(isnull(TömbSorszám,'')))='' then 'BR-'+convert(varchar(10),RendSzám) else TömbSorszám end=@DocumentNumber"
                            sql = sql & " and Megjött<Rendelt+Foglalt and Megjött>=0"
                            sql = sql & " and  Time <=@DateTo and Time >=@DateFrom"

                            With sqlCmd
                                .CommandTimeout = 60
                                .Connection = sqlCnn
                                .CommandType = CommandType.Text
                                .CommandText = sql
                                .Parameters.Clear()
                                ' The values come from the current header row, which is why the
                                ' header reader must stay open on its own connection.
                                .Parameters.AddWithValue("@CustomerNumber", sqlDtrHeadWait("Ügyfélszám"))
                                .Parameters.AddWithValue("@OrderNumber", sqlDtrHeadWait("RendSzám"))
                                .Parameters.AddWithValue("@DocumentNumber", sqlDtrHeadWait("TömbSorszám"))
                                .Parameters.AddWithValue("@DateTo", Replace(Format(obj.DateTo, "yyyy/MM/dd"), ".", "/") & " 23:59:59")
                                .Parameters.AddWithValue("@DateFrom", Replace(Format(obj.DateFrom, "yyyy/MM/dd"), ".", "/"))
                                ' The connection is opened and closed for every header, including
                                ' existing headers whose rows are skipped.
                                sqlCnn.Open()

                                ' Rows are read only for a new header; an existing header keeps
                                ' the rows it already has.
                                If sqlCnn.State = ConnectionState.Open AndAlso bNewHead Then
                                    sqlDtr = .ExecuteReader(CommandBehavior.SingleResult)


                                    While sqlDtr.Read()
                                        ' Each source line becomes a new OrderOutRows attached to
                                        ' the header. Products is Nothing when no product has that
                                        ' ProductNumber, and QTT receives Rendelt+Foglalt.
                                        oVTetel = New OrderOutRows(uow)
                                        oVTetel.DiscountPercent = sqlDtr("Perc")
                                        oVTetel.ListPriceDEV = sqlDtr("DÁrS")
                                        oVTetel.ListPriceHUF = sqlDtr("ÁrS")
                                        oVTetel.OrderOutHeader = oOHead
                                        oVTetel.Products = uow.FindObject(Of Products)(CriteriaOperator.Parse("ProductNumber=?", sqlDtr("Cikkszám")))
                                        oVTetel.QTT = sqlDtr("Rendelt")
                                    End While
                                End If
                                sqlCnn.Close()
                            End With
                            ' Commits once per header. After a later failure, headers committed
                            ' before it remain saved, and later lookups of the same header see it
                            ' in the database.
                            uow.CommitChanges()
                        End If
                    End While
                End If
            End With
        Catch ex As Exception
            ' Any exception stops the remaining import and is only reported in a message box.
            MsgBox(ex.Message)
        Finally
            ' Close may be called on a connection that is already closed, so both are closed here
            ' whatever state the code reached.
            sqlCnn.Close()
            sqlCnnHeadWait.Close()
        End Try
        ' The progress form is finished after the Try block, whether or not an exception occurred.
        _WaitFormClass.FinalWork()

    End Sub


    ''' <summary>
    ''' Sums invoice income per storage name, product and month, and stores it in one
    ''' StorageOutCirculation record per storage, product and year.
    ''' </summary>
    Private Sub Import_Circulation_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles Import_Circulation.Execute
        Dim Optspace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(Optspace.Session.DataLayer)
        Dim imp As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)
        Dim sql As String
        Dim conStr As String

        conStr = " User ID=" + imp.SQLUser + "; "
        conStr = conStr + " Password=" + imp.SQLPassword + ";"
        conStr = conStr + " Pooling=false;"
        conStr = conStr + " Data Source=" + imp.SQLServer + ";"
        conStr = conStr + " Initial Catalog=sql_Main"

        ' One connection is enough, because the loop runs no nested SQL; lookups go through the
        ' UnitOfWork.
        Dim sqlCnn As New SqlConnection(conStr)
        Dim sqlCmd As New SqlCommand
        Dim sqlDtr As SqlDataReader


        Dim oEntity As Products = Nothing
        Dim oStorage As Storage = Nothing

        Dim oCirculation As StorageOutCirculation = Nothing

        _Maximum = 0
        Try

            ' Counts the storage/product/month groups so the progress form gets its maximum.
            sql = " select DB=COUNT(*) from ("
            sql = sql & " select Raktár=''"
            sql = sql & " from Számla_Bevétel t1 join Számlaössz t2 on"
            sql = sql & " t1.Bizonylatszám=t2.Bizonylatszám join Raktár_Új t3 on"
            sql = sql & " t1.RaktáriSzám=t3.RaktáriSzám join Raktár_Tipus t4 on"
            sql = sql & " t3.Raktár = t4.Raktár"
            ' The date condition sits in the ON clause of an inner join, which filters like a
            ' WHERE. DateTo has no time here, so when TD carries a time of day, entries later on
            ' the last day fall outside the range.
            sql = sql & " and  t2.TD <=@DateTo and t2.TD >=@DateFrom"
            sql = sql & " group by t4.megnevezés,t1.Cikkszám,CONVERT(varchar(7),t2.TD,111)) t1"


            With sqlCmd
                .CommandTimeout = 60
                .Connection = sqlCnn
                .CommandType = CommandType.Text
                .CommandText = sql
                .Parameters.Clear()
                .Parameters.AddWithValue("@DateTo", Replace(Format(imp.DateTo, "yyyy/MM/dd"), ".", "/"))
                .Parameters.AddWithValue("@DateFrom", Replace(Format(imp.DateFrom, "yyyy/MM/dd"), ".", "/"))
                sqlCnn.Open()

                If sqlCnn.State = ConnectionState.Open Then
                    sqlDtr = .ExecuteReader(CommandBehavior.SingleResult)

                    While sqlDtr.Read()
                        _Maximum = sqlDtr("DB")
                    End While
                End If
                sqlCnn.Close()
            End With

            ' Style 111 formats TD as yyyy/mm/dd, and varchar(7) keeps only yyyy/mm, so the
            ' grouping is by month. Within one group the year and month are constant, so MAX
            ' simply returns them.
            sql = " select Raktár=t4.Megnevezés,Cikkszám=t1.Cikkszám,Dátum=CONVERT(varchar(7),t2.TD,111),Mennyiség=isnull(SUM(t1.Mennyiség),0),"
            sql = sql & " YearExecution=MAX(YEAR(t2.TD)),MonthExecution=MAX(month(t2.TD))"
            sql = sql & " from Számla_Bevétel t1 join Számlaössz t2 on"
            sql = sql & " t1.Bizonylatszám=t2.Bizonylatszám join Raktár_Új t3 on"
            sql = sql & " t1.RaktáriSzám=t3.RaktáriSzám join Raktár_Tipus t4 on"
            sql = sql & " t3.Raktár = t4.Raktár"
            sql = sql & " and  t2.TD <=@DateTo and t2.TD >=@DateFrom"
            sql = sql & " group by t4.megnevezés,t1.Cikkszám,CONVERT(varchar(7),t2.TD,111)"


            With sqlCmd
                .CommandTimeout = 60
                .Connection = sqlCnn
                .CommandType = CommandType.Text
                .CommandText = sql
                .Parameters.Clear()
                .Parameters.AddWithValue("@DateTo", Replace(Format(imp.DateTo, "yyyy/MM/dd"), ".", "/"))
                .Parameters.AddWithValue("@DateFrom", Replace(Format(imp.DateFrom, "yyyy/MM/dd"), ".", "/"))
                sqlCnn.Open()

                If sqlCnn.State = ConnectionState.Open Then
                    sqlDtr = .ExecuteReader(CommandBehavior.SingleResult)

                    _WaitFormClass.Initwork(1, 1, _Maximum)

                    While sqlDtr.Read()
                        _WaitFormClass.DoWork()
                        ' The storage is matched by ShortName against the storage name, and the
                        ' product by ProductNumber. If either is missing, the row is skipped.
                        oStorage = uow.FindObject(Of Storage)(CriteriaOperator.Parse("ShortName=?", sqlDtr("Raktár")))
                        oEntity = uow.FindObject(Of Products)(CriteriaOperator.Parse("ProductNumber=?", sqlDtr("Cikkszám")))
                        If Not oStorage Is Nothing AndAlso Not oEntity Is Nothing Then
                            ' One record per storage, product and year of type eAccaount. Rows for
                            ' different months of the same year fill different month slots of that
                            ' record.
                            oCirculation = uow.FindObject(Of StorageOutCirculation)(CriteriaOperator.Parse("Storage=? and Products=? and CirculationType='eAccaount' and YearExecution=?", oStorage, oEntity, sqlDtr("YearExecution")))
                            If oCirculation Is Nothing Then
                                oCirculation = New StorageOutCirculation(uow)
                            End If
                            oCirculation.CirculationType = eCirculationType.eAccaount
                            oCirculation.Storage = oStorage
                            oCirculation.Products = oEntity
                            ' CLng converts the SQL value to the Long type used for the lookup
                            ' key.
                            oCirculation.YearExecution = CLng(sqlDtr("YearExecution"))
                            ' The month slot is assigned, and Total is then set to the sum of the
                            ' twelve months, so Month01=4 and Month02=6 give Total=10. Month
                            ' values outside 1 to 12 set no month.
                            Select Case sqlDtr("MonthExecution")
                                Case 1
                                    oCirculation.Month01 = sqlDtr("Mennyiség")
                                    oCirculation.Total += sqlDtr("Mennyiség")
                                Case 2
                                    oCirculation.Month02 = sqlDtr("Mennyiség")
                                    oCirculation.Total += sqlDtr("Mennyiség")

                                Case 3

                                    oCirculation.Month03 = sqlDtr("Mennyiség")
                                    oCirculation.Total += sqlDtr("Mennyiség")

                                Case 4

                                    oCirculation.Month04 = sqlDtr("Mennyiség")
                                    oCirculation.Total += sqlDtr("Mennyiség")

                                Case 5

                                    oCirculation.Month05 = sqlDtr("Mennyiség")
                                    oCirculation.Total += sqlDtr("Mennyiség")

                                Case 6
                                    oCirculation.Month06 = sqlDtr("Mennyiség")
                                    oCirculation.Total += sqlDtr("Mennyiség")

                                Case 7
                                    oCirculation.Month07 = sqlDtr("Mennyiség")
                                    oCirculation.Total += sqlDtr("Mennyiség")

                                Case 8
                                    oCirculation.Month08 = sqlDtr("Mennyiség")
                                    oCirculation.Total += sqlDtr("Mennyiség")

                                Case 9
                                    oCirculation.Month09 = sqlDtr("Mennyiség")
                                    oCirculation.Total += sqlDtr("Mennyiség")

                                Case 10
                                    oCirculation.Month10 = sqlDtr("Mennyiség")
                                    oCirculation.Total += sqlDtr("Mennyiség")

                                Case 11
                                    oCirculation.Month11 = sqlDtr("Mennyiség")
                                    oCirculation.Total += sqlDtr("Mennyiség")

                                Case 12
                                    oCirculation.Month12 = sqlDtr("Mennyiség")
                                    oCirculation.Total += sqlDtr("Mennyiség")

                            End Select
                            ' Months are assigned rather than added. Importing the same range
                            ' again leaves the Month values and Total unchanged, and months
                            ' outside the range keep their earlier values.
                            oCirculation.Total = oCirculation.Month01 + oCirculation.Month02 + oCirculation.Month03 + oCirculation.Month04 + oCirculation.Month05 + oCirculation.Month06 + oCirculation.Month07 + oCirculation.Month08 + oCirculation.Month09 + oCirculation.Month10 + oCirculation.Month11 + oCirculation.Month12
                            ' Commits per row, so the next month of the same storage, product and
                            ' year finds this record in the database.
                            uow.CommitChanges()
                        End If
                    End While
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            sqlCnn.Close()
        End Try
        _WaitFormClass.FinalWork()

    End Sub



    ''' <summary>
    ''' Creates an Operations object for each active name under the fixed parent in the sql_Cassa
    ''' database that is not yet present.
    ''' </summary>
    Private Sub Import_Operations_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles Import_Operations.Execute
        Dim Optspace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(Optspace.Session.DataLayer)
        Dim imp As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)
        Dim sql As String
        Dim conStr As String

        conStr = " User ID=" + imp.SQLUser + "; "
        conStr = conStr + " Password=" + imp.SQLPassword + ";"
        conStr = conStr + " Pooling=false;"
        conStr = conStr + " Data Source=" + imp.SQLServer + ";"
        ' This import reads a different catalog than the other two.
        conStr = conStr + " Initial Catalog=sql_Cassa"

        Dim sqlCnn As New SqlConnection(conStr)
        Dim sqlCmd As New SqlCommand
        Dim sqlDtr As SqlDataReader

        _Maximum = 0
        Try

            ' The count uses the same filter as the data query, so the progress maximum matches
            ' the number of rows read. The command has no parameters.
            sql = " select DB=COUNT(*) from Egyedi Where   (ParentID = 126) AND (Active = 1)"

            With sqlCmd
                .CommandTimeout = 60
                .Connection = sqlCnn
                .CommandType = CommandType.Text
                .CommandText = sql
                sqlCnn.Open()

                If sqlCnn.State = ConnectionState.Open Then
                    sqlDtr = .ExecuteReader(CommandBehavior.SingleResult)

                    While sqlDtr.Read()
                        _Maximum = sqlDtr("DB")
                    End While
                End If
                sqlCnn.Close()
            End With

            sql = " select Megnevezés"
            sql = sql & " from Egyedi Where   (ParentID = 126) AND (Active = 1)"

            With sqlCmd
                .CommandTimeout = 60
                .Connection = sqlCnn
                .CommandType = CommandType.Text
                .CommandText = sql
                sqlCnn.Open()

                If sqlCnn.State = ConnectionState.Open Then
                    sqlDtr = .ExecuteReader(CommandBehavior.SingleResult)

                    _WaitFormClass.Initwork(1, 1, _Maximum)

                    While sqlDtr.Read()
                        _WaitFormClass.DoWork()
                        Dim oOper As Operations
                        ' Only names with no matching ShortName create a new Operations. Existing
                        ' ones are left unchanged, so running the import again adds nothing.
                        oOper = uow.FindObject(Of Operations)(XpoObjectInCriteriaProcessingHelper.ParseCriteria(uow, "ShortName=?", sqlDtr("Megnevezés")))
                        If oOper Is Nothing Then

                            oOper = New Operations(uow)
                            oOper.ShortName = sqlDtr("Megnevezés")
                        End If
                        ' Commits each row, so a repeated name later in the list finds the object
                        ' already saved and does not create a duplicate.
                        uow.CommitChanges()
                    End While
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            sqlCnn.Close()
        End Try
        ' As in the other imports, the progress form is finished after the Try block, whether or
        ' not an error was reported.
        _WaitFormClass.FinalWork()

    End Sub


     
End Class

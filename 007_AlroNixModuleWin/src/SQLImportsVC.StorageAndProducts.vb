' Copies reference data from an external SQL Server catalog, sql_Main, into XPO objects through
' three action handlers: storages from Raktár_Tipus, products with their groups, units, tariffs
' and supplier priorities from ET and its joined lookups, and a two-level product-group tree from
' FõcsoportokM and FõCsoportok. Each handler builds its connection string from the first selected
' SQLImports object. It runs a count(*) query to size the progress shown through the shared
' _WaitFormClass and _Maximum fields, then reopens the same connection to stream the rows. Each
' row is matched on a key property, created when missing, filled in and committed on its own, so
' rows committed before an error stay saved. Any exception is shown in a message box and ends that
' loop.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation

Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Layout

Imports DevExpress.XtraBars.Docking2010.Views.WindowsUI
Imports DevExpress.XtraBars.Docking2010
Imports DevExpress.XtraLayout

Imports DevExpress.Office.History

Imports System.Net.Mail

Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Win
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors
Imports DevExpress.ExpressApp.Win.Controls
Imports System.Data.SqlClient
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports System.Windows.Forms

Partial Public Class SQLImportsVC
    Inherits DevExpress.ExpressApp.ViewController


#Region "Watch Cursor"
#End Region

    ''' <summary>
    ''' Imports each Raktár_Tipus row as a Storage matched on ShortName = Megnevezés. Only a newly
    ''' created Storage gets its number-generator group and four NumberGenerator objects. An
    ''' existing Storage keeps its generators and only has ShortName, Description and CustomersFrom
    ''' rewritten.
    ''' </summary>
    Private Sub Import_Storage_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_Storage.Execute
        Dim _Validation As DevExpress.ExpressApp.Validation.PersistenceValidationController
        ' The persistence validation controller is switched off at 61 and back on at 199 under the
        ' same key "". Both calls must use the same key so that they toggle the same item.
        _Validation = Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)()

        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The UnitOfWork is a separate session on the view's data layer, so every commit below
        ' goes to the data store directly rather than through the view's object space.
        Dim uow As New UnitOfWork(os.Session.DataLayer)

        ' Only the first selected object is read. Server, user, password and the CustomersFrom
        ' reference for every imported row all come from it.
        Dim _SQLImports As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)


        Dim sYSQL As String
        Dim sYSQLConnectionString As String
        ' For SQLUser u, SQLPassword p and SQLServer srv, this builds " User ID=u;  Password=p;
        ' Pooling=false; Data Source=srv; Initial Catalog=sql_Main". With pooling off, each Open
        ' below creates a new physical connection.
        sYSQLConnectionString = String.Format(" User ID={0}; ", _SQLImports.SQLUser)
        sYSQLConnectionString &= String.Format(" Password={0};", _SQLImports.SQLPassword)
        sYSQLConnectionString &= " Pooling=false;"
        sYSQLConnectionString &= String.Format(" Data Source={0};", _SQLImports.SQLServer)
        sYSQLConnectionString &= " Initial Catalog=sql_Main"
        Dim _SqlConnection As New SqlConnection(sYSQLConnectionString)
        Dim _SqlCommand As New SqlCommand()

        ' _Maximum is shared with the other handlers, so it is reset here. It stays 0 if the count
        ' query yields no row.
        _Maximum = 0

        Try
            _Validation.Active.SetItemValue("", False)
            ' The count is aliased DB so that it can be read by name at 74. It sizes the progress
            ' range at 94 for the second query over the same table.
            sYSQL = "select DB=count(*)"
            sYSQL += " from Raktár_Tipus"

            _SqlCommand.CommandTimeout = 60
            _SqlCommand.Connection = _SqlConnection
            _SqlCommand.CommandType = CommandType.Text
            _SqlCommand.CommandText = sYSQL
            _SqlConnection.Open()

            If _SqlConnection.State = ConnectionState.Open Then
                ' The loop keeps the last value read, and count(*) returns exactly one row.
                Dim _SqlDataReader1 As SqlDataReader = _SqlCommand.ExecuteReader(CommandBehavior.SingleResult)
                Do While _SqlDataReader1.Read()
                    _Maximum = _SqlDataReader1("DB")
                Loop
            End If

            ' The connection is closed before the same command is given its second query, so the
            ' second reader starts on a freshly opened connection.
            _SqlConnection.Close()



            sYSQL = "select *"
            sYSQL += " from Raktár_Tipus"

            _SqlCommand.CommandTimeout = 60
            _SqlCommand.Connection = _SqlConnection
            _SqlCommand.CommandType = CommandType.Text
            _SqlCommand.CommandText = sYSQL
            _SqlConnection.Open()

            If _SqlConnection.State = ConnectionState.Open Then
                Dim _SqlDataReader As SqlDataReader = _SqlCommand.ExecuteReader(CommandBehavior.SingleResult)

                ' The range comes from the count above, and DoWork at 100 is called once per
                ' streamed row to match it.
                _WaitFormClass.Initwork(1, 1, _Maximum)

                Do While _SqlDataReader.Read()
                    Dim _Storage As Storage


                    _WaitFormClass.DoWork()
                    ' The True argument makes XPO's FindObject also return objects marked as
                    ' deleted. A duplicate Megnevezés in the source updates the Storage created by
                    ' the earlier row, because that row was already committed at 186.
                    _Storage = uow.FindObject(Of Storage)(CriteriaOperator.Parse("ShortName=?", _SqlDataReader("Megnevezés")), True)
                    If _Storage Is Nothing Then
                        '** Új karton létrehozása... **
                        _Storage = New Storage(uow)

                        Dim _NumberGeneratorGroups As NumberGeneratorGroups
                        ' The group is looked up in the database. It is created only by the first
                        ' new Storage when no 'Raktár' group exists, and the commit at 186 lets
                        ' later rows find it instead of creating another.
                        _NumberGeneratorGroups = uow.FindObject(Of NumberGeneratorGroups)(CriteriaOperator.Parse("ShortName='Raktár'"))
                        If _NumberGeneratorGroups Is Nothing Then
                            _NumberGeneratorGroups = New NumberGeneratorGroups(uow)
                            _NumberGeneratorGroups.Description = "Raktár"
                            _NumberGeneratorGroups.ShortName = "Raktár"

                        End If


                        Dim _NumberGenerator As NumberGenerator

                        ' The four generators share every setting except PrefixString, ShortName
                        ' and the Storage property they are assigned to. Each prefix ends with the
                        ' trimmed source ID formatted by AlignStr, which keeps one storage's
                        ' number series apart from another's.
                        _NumberGenerator = New NumberGenerator(uow)
                        _NumberGenerator.MonthAfterYear = False
                        _NumberGenerator.NewNumberPerYear = True
                        _NumberGenerator.NumberGeneratorGroups = _NumberGeneratorGroups
                        _NumberGenerator.PrefixString = "R-BE-" & AlignStr(LTrim(RTrim(_SqlDataReader("ID").ToString)), GeneralFunction.eDirection.Left, "0", 2)
                        _NumberGenerator.PrefixTag = "-"
                        _NumberGenerator.SerialNumber = 1
                        _NumberGenerator.SerialNumberDigit = 4
                        _NumberGenerator.SerialNumberPlace = ePlace.Right
                        _NumberGenerator.ShortName = "Betárolás : " & _SqlDataReader("Megnevezés")
                        _NumberGenerator.SuffixString = "-"
                        _NumberGenerator.SuffixTag = ""
                        _NumberGenerator.YearFormat = eYearFormat.YearTwoDigit
                        _Storage.NumberGeneratorIn = _NumberGenerator

                        ' Second generator, assigned to NumberGeneratorInS, with the R-BES-
                        ' prefix.
                        _NumberGenerator = New NumberGenerator(uow)
                        _NumberGenerator.MonthAfterYear = False
                        _NumberGenerator.NewNumberPerYear = True
                        _NumberGenerator.NumberGeneratorGroups = _NumberGeneratorGroups
                        _NumberGenerator.PrefixString = "R-BES-" & AlignStr(LTrim(RTrim(_SqlDataReader("ID").ToString)), GeneralFunction.eDirection.Left, "0", 2)
                        _NumberGenerator.PrefixTag = "-"
                        _NumberGenerator.SerialNumber = 1
                        _NumberGenerator.SerialNumberDigit = 4
                        _NumberGenerator.SerialNumberPlace = ePlace.Right
                        _NumberGenerator.ShortName = "Betárolás stornó : " & _SqlDataReader("Megnevezés")
                        _NumberGenerator.SuffixString = "-"
                        _NumberGenerator.SuffixTag = ""
                        _NumberGenerator.YearFormat = eYearFormat.YearTwoDigit
                        _Storage.NumberGeneratorInS = _NumberGenerator

                        ' Third generator, assigned to NumberGeneratorOut, with the R-KI- prefix.
                        _NumberGenerator = New NumberGenerator(uow)
                        _NumberGenerator.MonthAfterYear = False
                        _NumberGenerator.NewNumberPerYear = True
                        _NumberGenerator.NumberGeneratorGroups = _NumberGeneratorGroups
                        _NumberGenerator.PrefixString = "R-KI-" & AlignStr(LTrim(RTrim(_SqlDataReader("ID").ToString)), GeneralFunction.eDirection.Left, "0", 2)
                        _NumberGenerator.PrefixTag = "-"
                        _NumberGenerator.SerialNumber = 1
                        _NumberGenerator.SerialNumberDigit = 4
                        _NumberGenerator.SerialNumberPlace = ePlace.Right
                        _NumberGenerator.ShortName = "Kitárolás : " & _SqlDataReader("Megnevezés")
                        _NumberGenerator.SuffixString = "-"
                        _NumberGenerator.SuffixTag = ""
                        _NumberGenerator.YearFormat = eYearFormat.YearTwoDigit
                        _Storage.NumberGeneratorOut = _NumberGenerator

                        ' Fourth generator, assigned to NumberGeneratorOutS, with the R-KIS-
                        ' prefix.
                        _NumberGenerator = New NumberGenerator(uow)
                        _NumberGenerator.MonthAfterYear = False
                        _NumberGenerator.NewNumberPerYear = True
                        _NumberGenerator.NumberGeneratorGroups = _NumberGeneratorGroups
                        _NumberGenerator.PrefixString = "R-KIS-" & AlignStr(LTrim(RTrim(_SqlDataReader("ID").ToString)), GeneralFunction.eDirection.Left, "0", 2)
                        _NumberGenerator.PrefixTag = "-"
                        _NumberGenerator.SerialNumber = 1
                        _NumberGenerator.SerialNumberDigit = 4
                        _NumberGenerator.SerialNumberPlace = ePlace.Right
                        _NumberGenerator.ShortName = "Kitárolás stornó : " & _SqlDataReader("Megnevezés")
                        _NumberGenerator.SuffixString = "-"
                        _NumberGenerator.SuffixTag = ""
                        _NumberGenerator.YearFormat = eYearFormat.YearTwoDigit
                        _Storage.NumberGeneratorOutS = _NumberGenerator

                        '** Karton adatok feltöltése. **
                    End If

                    ' These assignments run for new and existing storages alike, so the source
                    ' text always overwrites what is stored.
                    _Storage.ShortName = _SqlDataReader("Megnevezés")
                    _Storage.Description = _SqlDataReader("Leírás")

                    ' _SQLImports belongs to the view's session, and an XPO reference must point
                    ' to an object of the same session. The CustomersFrom is therefore fetched
                    ' again by Oid inside uow. If the selected import has no CustomersFrom,
                    ' reading Oid throws, and the Catch ends the import.
                    _Storage.CustomersFrom = uow.GetObjectByKey(Of CustomersFrom)(_SQLImports.CustomersFrom.Oid)

                    ' Committing per row keeps the find-or-create lookups above consistent with
                    ' rows already imported.
                    uow.CommitChanges()
                    ' The import runs on the UI thread, so pumping messages here lets the window
                    ' and the wait form repaint between rows.
                    System.Windows.Forms.Application.DoEvents()


                Loop

            End If

        Catch ex As Exception
            ' The exception is swallowed, so the cleanup below always runs afterwards.
            MsgBox(ex.Message)
        End Try
        _SqlConnection.Close()
        _WaitFormClass.FinalWork()
        ' Re-enables validation with the same key used at 61.
        _Validation.Active.SetItemValue("", True)
    End Sub

    ''' <summary>
    ''' Imports each ET row as a Products object matched on ProductNumber = Cikkszám. Groups, units
    ''' and tariffs are created on the way, supplier priorities are added, and existing products are
    ''' overwritten. Validation is not switched off in this handler.
    ''' </summary>
    Private Sub Import_Procucts_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_Procucts.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As New UnitOfWork(os.Session.DataLayer)

        Dim _SQLImports As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)


        Dim sYSQL As String
        Dim sYSQLConnectionString As String
        sYSQLConnectionString = String.Format(" User ID={0}; ", _SQLImports.SQLUser)
        sYSQLConnectionString &= String.Format(" Password={0};", _SQLImports.SQLPassword)
        sYSQLConnectionString &= " Pooling=false;"
        sYSQLConnectionString &= String.Format(" Data Source={0};", _SQLImports.SQLServer)
        sYSQLConnectionString &= " Initial Catalog=sql_Main"
        Dim _SqlConnection As New SqlConnection(sYSQLConnectionString)
        Dim _SqlCommand As New SqlCommand()

        _Maximum = 0

        Try
            ' Counts ET rows for the progress range. The main query below starts from ET and uses
            ' only left joins, so an ET row without matching lookups still comes back, filled with
            ' the isnull defaults.
            sYSQL = "select DB=count(*)"
            sYSQL += " from  ET "

            _SqlCommand.CommandTimeout = 60
            _SqlCommand.Connection = _SqlConnection
            _SqlCommand.CommandType = CommandType.Text
            _SqlCommand.CommandText = sYSQL
            _SqlConnection.Open()

            If _SqlConnection.State = ConnectionState.Open Then
                Dim _SqlDataReader1 As SqlDataReader = _SqlCommand.ExecuteReader(CommandBehavior.SingleResult)
                Do While _SqlDataReader1.Read()
                    _Maximum = _SqlDataReader1("DB")
                Loop
            End If

            _SqlConnection.Close()


            sYSQL = ""
            ' Every selected column is wrapped in isnull: text falls back to '', numbers to 0,
            ' Csoport and FőCsoport to '<Nincs>' and CsoportMegnevezés to '-'. The direct
            ' assignments from 300 to 357 therefore never receive DBNull.
            sYSQL += "select Cikkszám=isnull(t1.Cikkszám,''),"
            sYSQL += "       Megnevezés=isnull(t1.Megnevezés,''),"
            sYSQL += "       Megnevezés_Angol=isnull(t1.Megnevezés_Angol,''),"
            sYSQL += "       Csoport=isnull(t1.Csoport,'<Nincs>'),"
            sYSQL += "       CsoportMegnevezés=isnull(t2.Megnevezés,'-'),"
            sYSQL += "       FőCsoport=isnull(t2.FőCsoport,'<Nincs>'),"
            sYSQL += "       MEgys=isnull(t1.MEgys,''),"
            sYSQL += "       Description=isnull(t1.Description,''),"
            sYSQL += "       Description_Belső=isnull(t1.Description_Belső,''),"
            sYSQL += "       Ár=isnull(t1.Ár,0),"
            sYSQL += "       DevizásÁr=isnull(t1.DevizásÁr,0),"
            sYSQL += "       Ár_Deviza=isnull(t1.Ár_Deviza,0),"
            sYSQL += "       Vonalkód=isnull(t1.Vonalkód,''),"
            sYSQL += "       Áfahiv=isnull(t1.Áfahiv,''),"
            sYSQL += "       ITJ=isnull(t1.ITJ,''),"
            sYSQL += "       CsEgys=isnull(t1.CsEgys,0),"
            sYSQL += "       BeszCsEgys=isnull(t1.BeszCsEgys,0),"
            sYSQL += "       Termékkód=isnull(t1.Termékkód,''),"
            sYSQL += "       StratégiaiKód=isnull(t1.StratégiaiKód,''),"
            ' A missing supplier yields 0 here, which the checks at 361, 371 and 382 skip.
            sYSQL += "       Beszállító1=isnull(t4.Ügyfélszám,0), "
            sYSQL += "       Beszállító2=isnull(t5.Ügyfélszám,0), "
            sYSQL += "       Beszállító3=isnull(t6.Ügyfélszám,0), "
            sYSQL += "       Súly=isnull(t1.Súly,0), "
            sYSQL += "       ITJ_Leírás=isnull(t7.Leírás,''), "
            sYSQL += "       Devizanem=isnull(t1.Devizanem,''), "
            sYSQL += "       Származás=isnull(t1.Származás,'') "
            sYSQL += " from ET t1 left join Főcsoportok t2 on"
            sYSQL += " t1.Csoport=t2.Csoport left join FőCsoportokM t3 on"
            sYSQL += " t2.FőCsoport=t3.FőCsoport left join vv_Ügyféltörzs_Telephely2 t4 on"
            sYSQL += " t1.Ügyfélszám_Beszállító1=t4.ÜgyfélszámX10 left join vv_Ügyféltörzs_Telephely2 t5 on"
            sYSQL += " t1.Ügyfélszám_Beszállító2=t5.ÜgyfélszámX10 left join vv_Ügyféltörzs_Telephely2 t6 on"
            ' Auto_VSZ is read from the sql_Auto catalog by a three-part name on the same server
            ' connection.
            sYSQL += " t1.Ügyfélszám_Beszállító3=t6.ÜgyfélszámX10 left join sql_Auto..Auto_VSZ t7 on"
            sYSQL += " t1.ID_Auto_VSZ=t7.ID"

            _SqlCommand.CommandTimeout = 60
            _SqlCommand.Connection = _SqlConnection
            _SqlCommand.CommandType = CommandType.Text
            _SqlCommand.CommandText = sYSQL

            _SqlConnection.Open()

            If _SqlConnection.State = ConnectionState.Open Then
                Dim _SqlDataReader As SqlDataReader = _SqlCommand.ExecuteReader(CommandBehavior.SingleResult)

                _WaitFormClass.Initwork(1, 1, _Maximum)

                Do While _SqlDataReader.Read()
                    _WaitFormClass.DoWork()

                    Dim _Products As Products
                    Dim _ProductGrioupsF As ProductsGroups
                    Dim _ProductGrioups As ProductsGroups
                    Dim _Units As Units
                    Dim _CustomsTariff As CustomsTariffs
                    Dim _VAT As VAT
                    Dim _CustomersOrderPriority As CustomersOrderPriority


                    ' The main group is found by ShortName in the database. A new one takes
                    ' ShortName, Description and Name all from FőCsoport, and an existing one is
                    ' left unchanged.
                    _ProductGrioupsF = uow.FindObject(Of ProductsGroups)(CriteriaOperator.Parse("ShortName=?", _SqlDataReader("FőCsoport")))
                    If _ProductGrioupsF Is Nothing Then
                        _ProductGrioupsF = New ProductsGroups(uow)
                        _ProductGrioupsF.ShortName = _SqlDataReader("FőCsoport")
                        _ProductGrioupsF.Description = _SqlDataReader("FőCsoport")
                        _ProductGrioupsF.Name = _SqlDataReader("FőCsoport")
                    End If

                    ' InTransaction also searches objects created in this uncommitted row. When
                    ' both Csoport and FőCsoport come back as '<Nincs>', the group just created at
                    ' 302 is found and reused instead of being created a second time.
                    _ProductGrioups = uow.FindObject(Of ProductsGroups)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("ShortName=?", _SqlDataReader("Csoport")))
                    If _ProductGrioups Is Nothing Then
                        _ProductGrioups = New ProductsGroups(uow)
                        _ProductGrioups.ShortName = _SqlDataReader("Csoport")
                        _ProductGrioups.Description = _SqlDataReader("CsoportMegnevezés")
                        ' Parent is set only on creation, so an existing group keeps the parent it
                        ' already has.
                        _ProductGrioups.Parent = _ProductGrioupsF
                        _ProductGrioups.Name = _SqlDataReader("Csoport")
                    End If
                    ' Units are matched on ShortName = MEgys and created with only that property
                    ' when missing.
                    _Units = uow.FindObject(Of Units)(CriteriaOperator.Parse("ShortName=?", _SqlDataReader("MEgys")))
                    If _Units Is Nothing Then
                        _Units = New Units(uow)
                        _Units.ShortName = _SqlDataReader("MEgys")
                    End If

                    ' Unlike groups and units, a found tariff is still updated: its number and
                    ' description are rewritten on every row.
                    _CustomsTariff = uow.FindObject(Of CustomsTariffs)(CriteriaOperator.Parse("CustomsTariffNumber=?", _SqlDataReader("ITJ")))
                    If _CustomsTariff Is Nothing Then
                        _CustomsTariff = New CustomsTariffs(uow)
                    End If
                    _CustomsTariff.CustomsTariffNumber = _SqlDataReader("ITJ")
                    _CustomsTariff.Description = _SqlDataReader("ITJ_Leírás")

                    ' An existing product with this number is updated in place, and otherwise a
                    ' new one is created.
                    _Products = uow.FindObject(Of Products)(CriteriaOperator.Parse("ProductNumber=?", _SqlDataReader("Cikkszám")))
                    If _Products Is Nothing Then
                        _Products = New Products(uow)
                    End If

                    ' VAT is only looked up, never created. When no VAT matches Áfahiv, the
                    ' assignment at 345 sets the product's VAT to Nothing, replacing any earlier
                    ' value.
                    _VAT = uow.FindObject(Of VAT)(CriteriaOperator.Parse("ShortName=?", _SqlDataReader("Áfahiv")))

                    _Products.ProductGroups = _ProductGrioups
                    _Products.ProductNumber = _SqlDataReader("Cikkszám")
                    _Products.ShortName = _SqlDataReader("Megnevezés")
                    _Products.ShortName_Gb = _SqlDataReader("Megnevezés_Angol")
                    _Products.Description = _SqlDataReader("Description")
                    _Products.Description_Private = _SqlDataReader("Description_Belső")
                    _Products.Units = _Units
                    ' The reader returns Object values, which are converted implicitly on
                    ' assignment to each property.
                    _Products.ListPriceOutHUF = _SqlDataReader("Ár")
                    _Products.Barcode = _SqlDataReader("Vonalkód")
                    _Products.VAT = _VAT
                    _Products.CustomsTariff = _CustomsTariff
                    _Products.PacketUnitIn = _SqlDataReader("BeszCsEgys")
                    _Products.PacketUnitOut = _SqlDataReader("CsEgys")

                    _Products.ProductCode = _SqlDataReader("Termékkód")
                    _Products.ProductStrategyCode = _SqlDataReader("StratégiaiKód")
                    _Products.NettoWeight = _SqlDataReader("Súly")
                    _Products.ListPriceInDEV = _SqlDataReader("DevizásÁr")
                    _Products.ListPriceOutDEV = _SqlDataReader("Ár_Deviza")

                    ' As with VAT, currency and country are looked up only, so an unmatched name
                    ' clears the reference.
                    _Products.CurrencyName = uow.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", _SqlDataReader("Devizanem")))
                    _Products.CountryFrom = uow.FindObject(Of CountryExtend)(CriteriaOperator.Parse("ShortName=?", _SqlDataReader("Származás")))

                    ' Save marks the product for this session, and the whole row, with its
                    ' priorities, is committed together at 393.
                    _Products.Save()

                    ' RowIndex records the supplier slot rather than a running count. For
                    ' Beszállító1 = 1234, Beszállító2 = 0 and Beszállító3 = 567, two priorities
                    ' are created, with RowIndex 1 and 3.
                    If _SqlDataReader("Beszállító1") > 0 Then
                        ' The number is compared as text, so 1234 becomes "1234" to match
                        ' CustomerNumber. An existing priority for this supplier and product is
                        ' left untouched, including its RowIndex.
                        _CustomersOrderPriority = uow.FindObject(Of CustomersOrderPriority)(CriteriaOperator.Parse("CustomersOrder.CustomerNumber=? and Products=?", _SqlDataReader("Beszállító1").ToString, _Products))
                        If _CustomersOrderPriority Is Nothing Then
                            _CustomersOrderPriority = New CustomersOrderPriority(uow)
                            _CustomersOrderPriority.Products = _Products
                            ' If no CustomersOrder has this number, the new priority is created
                            ' without one.
                            _CustomersOrderPriority.CustomersOrder = uow.FindObject(Of CustomersOrder)(CriteriaOperator.Parse("CustomerNumber=?", _SqlDataReader("Beszállító1").ToString))
                            _CustomersOrderPriority.RowIndex = 1
                        End If
                    End If

                    If _SqlDataReader("Beszállító2") > 0 Then
                        _CustomersOrderPriority = uow.FindObject(Of CustomersOrderPriority)(CriteriaOperator.Parse("CustomersOrder.CustomerNumber=? and Products=?", _SqlDataReader("Beszállító2").ToString, _Products))
                        If _CustomersOrderPriority Is Nothing Then
                            _CustomersOrderPriority = New CustomersOrderPriority(uow)
                            _CustomersOrderPriority.Products = _Products
                            _CustomersOrderPriority.CustomersOrder = uow.FindObject(Of CustomersOrder)(CriteriaOperator.Parse("CustomerNumber=?", _SqlDataReader("Beszállító2").ToString))
                            _CustomersOrderPriority.RowIndex = 2
                        End If
                    End If


                    If _SqlDataReader("Beszállító3") > 0 Then
                        _CustomersOrderPriority = uow.FindObject(Of CustomersOrderPriority)(CriteriaOperator.Parse("CustomersOrder.CustomerNumber=? and Products=?", _SqlDataReader("Beszállító3").ToString, _Products))
                        If _CustomersOrderPriority Is Nothing Then
                            _CustomersOrderPriority = New CustomersOrderPriority(uow)
                            _CustomersOrderPriority.Products = _Products
                            _CustomersOrderPriority.CustomersOrder = uow.FindObject(Of CustomersOrder)(CriteriaOperator.Parse("CustomerNumber=?", _SqlDataReader("Beszállító3").ToString))
                            _CustomersOrderPriority.RowIndex = 3
                        End If
                    End If


                    ' The per-row commit lets later rows find the groups, units and tariffs
                    ' created here through database lookups.
                    uow.CommitChanges()
                    System.Windows.Forms.Application.DoEvents()
                Loop
            End If
        Catch ex As Exception
            ' Ends the loop, and rows committed before the error remain.
            MsgBox(ex.Message)
        End Try
        _SqlConnection.Close()
        _WaitFormClass.FinalWork()
    End Sub

    ''' <summary>
    ''' Runs two passes on one connection: main groups from FõcsoportokM first, then groups from
    ''' FõCsoportok linked to them by ShortName. The order matters, because the second pass finds
    ''' parents only among main groups the first pass has already committed.
    ''' </summary>
    Private Sub Import_ProcuctsGroups_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles Import_ProcuctsGroups.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As New UnitOfWork(os.Session.DataLayer)

        Dim _SQLImports As SQLImports = TryCast(View.SelectedObjects(0), SQLImports)


        Dim sYSQL As String
        Dim sYSQLConnectionString As String
        ' Builds the same string as the String.Format form used by the other two handlers.
        sYSQLConnectionString = " User ID=" & _SQLImports.SQLUser & "; "
        sYSQLConnectionString &= " Password=" & _SQLImports.SQLPassword & ";"
        sYSQLConnectionString &= " Pooling=false;"
        sYSQLConnectionString &= " Data Source=" & _SQLImports.SQLServer & ";"
        sYSQLConnectionString &= " Initial Catalog=sql_Main"
        Dim _SqlConnection As New SqlConnection(sYSQLConnectionString)
        Dim _SqlCommand As New SqlCommand()

        ' One reader variable is reused for all four queries, each run after the connection has
        ' been closed and reopened.
        Dim _SqlDataReader As SqlDataReader
        Dim _ProductGrioupsF As ProductsGroups
        Dim _ProductGrioups As ProductsGroups

        _Maximum = 0

        Try
            sYSQL = "select DB=count(*)"
            sYSQL += " from FõcsoportokM "

            _SqlCommand.CommandTimeout = 60
            _SqlCommand.Connection = _SqlConnection
            _SqlCommand.CommandType = CommandType.Text
            _SqlCommand.CommandText = sYSQL

            _SqlConnection.Open()
            If _SqlConnection.State = ConnectionState.Open Then
                _SqlDataReader = _SqlCommand.ExecuteReader(CommandBehavior.SingleResult)
                Do While _SqlDataReader.Read()
                    _Maximum = _SqlDataReader("DB")
                Loop
            End If
            _SqlConnection.Close()


            sYSQL = "select * "
            sYSQL += " from FõCsoportokM"

            _SqlCommand.CommandTimeout = 60
            _SqlCommand.Connection = _SqlConnection
            _SqlCommand.CommandType = CommandType.Text
            _SqlCommand.CommandText = sYSQL

            _SqlConnection.Open()
            If _SqlConnection.State = ConnectionState.Open Then
                _SqlDataReader = _SqlCommand.ExecuteReader(CommandBehavior.SingleResult)

                _WaitFormClass.Initwork(1, 1, _Maximum)

                Do While _SqlDataReader.Read()
                    ' Unlike the product import, a found main group is also updated here:
                    ' ShortName, Name and Description are rewritten, with Description taken from
                    ' Leírás.
                    _ProductGrioupsF = uow.FindObject(Of ProductsGroups)(CriteriaOperator.Parse("ShortName=?", _SqlDataReader("FõCsoport")))
                    If _ProductGrioupsF Is Nothing Then
                        _ProductGrioupsF = New ProductsGroups(uow)
                    End If
                    _ProductGrioupsF.ShortName = _SqlDataReader("FõCsoport")
                    _ProductGrioupsF.Name = _SqlDataReader("FõCsoport")
                    _ProductGrioupsF.Description = _SqlDataReader("Leírás")
                    _ProductGrioupsF.Save()

                    _WaitFormClass.DoWork()

                    ' Each main group is committed at once, so the second pass can find it with a
                    ' database lookup.
                    uow.CommitChanges()
                    System.Windows.Forms.Application.DoEvents()

                Loop
            End If

        Catch ex As Exception
            ' The first Catch does not return, so the group pass below still runs even after a
            ' failure here.
            MsgBox(ex.Message)
        End Try
        _WaitFormClass.FinalWork()

        ' Closes the connection before the second count query reopens it.
        _SqlConnection.Close()

        '** Csoportok **
        _Maximum = 0

        Try
            sYSQL = "select DB=count(*)"
            sYSQL += " from Fõcsoportok "

            _SqlCommand.CommandTimeout = 60
            _SqlCommand.Connection = _SqlConnection
            _SqlCommand.CommandType = CommandType.Text
            _SqlCommand.CommandText = sYSQL

            _SqlConnection.Open()
            If _SqlConnection.State = ConnectionState.Open Then
                _SqlDataReader = _SqlCommand.ExecuteReader(CommandBehavior.SingleResult)
                Do While _SqlDataReader.Read()
                    _Maximum = _SqlDataReader("DB")
                Loop
            End If
            _SqlConnection.Close()


            sYSQL = "select * "
            sYSQL += " from FõCsoportok"

            _SqlCommand.CommandTimeout = 60
            _SqlCommand.Connection = _SqlConnection
            _SqlCommand.CommandType = CommandType.Text
            _SqlCommand.CommandText = sYSQL

            _SqlConnection.Open()
            If _SqlConnection.State = ConnectionState.Open Then
                _SqlDataReader = _SqlCommand.ExecuteReader(CommandBehavior.SingleResult)

                ' The range is doubled because DoWork is called twice per row, at 522 and 535.
                ' With 50 rows, the range is 100 and exactly 100 calls are made.
                _WaitFormClass.Initwork(1, 1, _Maximum * 2)

                Do While _SqlDataReader.Read()
                    _WaitFormClass.DoWork()

                    ' If the main group was never imported, this returns Nothing and the group is
                    ' saved with no Parent.
                    _ProductGrioupsF = uow.FindObject(Of ProductsGroups)(CriteriaOperator.Parse("ShortName=?", _SqlDataReader("FõCsoport")))
                    ' Groups are matched on ShortName = Csoport. A found group is updated, so its
                    ' Parent, Name and Description follow the source on every run.
                    _ProductGrioups = uow.FindObject(Of ProductsGroups)(CriteriaOperator.Parse("ShortName=?", _SqlDataReader("Csoport")))
                    If _ProductGrioups Is Nothing Then
                        _ProductGrioups = New ProductsGroups(uow)
                    End If
                    _ProductGrioups.Parent = _ProductGrioupsF
                    _ProductGrioups.ShortName = _SqlDataReader("Csoport")
                    ' Name and Description both take Megnevezés, whereas main groups use the code
                    ' as Name.
                    _ProductGrioups.Name = _SqlDataReader("Megnevezés")
                    _ProductGrioups.Description = _SqlDataReader("Megnevezés")
                    _ProductGrioups.Save()

                    _WaitFormClass.DoWork()

                    ' Commits the group row by row, as in the first pass.
                    uow.CommitChanges()
                    System.Windows.Forms.Application.DoEvents()
                Loop
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' Reached whether or not the second pass failed, because its Catch also swallows the
        ' exception.
        _SqlConnection.Close()
        _WaitFormClass.FinalWork()

    End Sub
End Class

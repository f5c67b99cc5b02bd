' Seeds and repairs application data each time the XAF database updater runs, after XPO has
' brought the schema up to date. UpdateDatabaseAfterUpdateSchema is the public entry point. It
' swaps read-only tables for views, then finds or creates reference records. It then runs data
' migrations gated on the stored database version and ends by relinking stock-out storno rows. All
' steps share the object space given to the constructor, cast to XPObjectSpace where an XPO
' Session is needed. Find-before-create keeps reruns from duplicating seed records. Order matters,
' because later steps look up records made earlier, such as the HUF currency.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Updating
Imports DevExpress.ExpressApp.Security
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

''' <summary>
''' As a ModuleUpdater, this class is built by XAF with the module's object space and the version
''' stored in the database before this update. The version-gated helpers compare against that stored
''' version, not the new one.
''' </summary>
Public Class Updater
    Inherits ModuleUpdater
    ''' <summary>
    ''' The base constructor keeps both arguments. They come back below as the ObjectSpace and
    ''' CurrentDBVersion members, which every helper receives.
    ''' </summary>
    Public Sub New(ByVal ObjectSpace As IObjectSpace, ByVal currentDBVersion As Version)
        MyBase.New(ObjectSpace, currentDBVersion)
    End Sub
    ''' <summary>
    ''' Runs the whole update in a fixed order: base processing, the views script, reference-data
    ''' seeding, the version-gated migrations, and finally the storno relink. Only helpers that call
    ''' CommitChanges themselves write to the database here. Everything else created or changed
    ''' stays pending in the object space when this method returns.
    ''' </summary>
    Public Overrides Sub UpdateDatabaseAfterUpdateSchema()
        MyBase.UpdateDatabaseAfterUpdateSchema()
        ' The database views of the read-only classes (Views.sql) take the place of the tables the
        ' schema update made for them.
        Using sql As New IO.StreamReader(GetType(Updater).Assembly.GetManifestResourceStream("Views.sql"))
            ' IObjectSpace exposes no XPO Session, so the cast to XPObjectSpace is needed to run
            ' raw SQL. A non-XPO object space would make the cast throw. The same cast is repeated
            ' below wherever raw XPCollections are built.
            CType(ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace).Session.ExecuteNonQuery(sql.ReadToEnd())
        End Using
        ' Find-or-create on UserName keeps a single administrator across runs. The name, first
        ' name and password are set only when the user is created, so a password changed later is
        ' not reset by the next update.
        Dim adminUser As User = ObjectSpace.FindObject(Of User)(New BinaryOperator("UserName", "SysAdmin"))
        If adminUser Is Nothing Then
            adminUser = ObjectSpace.CreateObject(Of User)()
            adminUser.UserName = "SysAdmin"
            adminUser.FirstName = "SysAdmin"
            adminUser.SetPassword("SysAdmin")
        End If
        ' Both roles are looked up by Name and created only when missing. The second role is only
        ' created in this method; no permissions are given to it here and it is not attached to
        ' the user.
        Dim defaultRole As Role = ObjectSpace.FindObject(Of Role)(New BinaryOperator("Name", "Administrators"))
        If defaultRole Is Nothing Then
            defaultRole = ObjectSpace.CreateObject(Of Role)()
            defaultRole.Name = "Administrators"
        End If
        Dim defaultRole2 As Role = ObjectSpace.FindObject(Of Role)(New BinaryOperator("Name", "ListViewModelManager"))
        If defaultRole2 Is Nothing Then
            defaultRole2 = ObjectSpace.CreateObject(Of Role)()
            defaultRole2.Name = "ListViewModelManager"
        End If
        ' Clears every stored permission of the administrators role before the two below are added
        ' back, so each run leaves exactly those two whatever was edited in between. The loop
        ' always deletes item 0 and relies on each Delete removing that item from
        ' PersistentPermissions; if deletion did not shrink the collection, the loop would not
        ' end.
        While defaultRole.PersistentPermissions.Count > 0
            ObjectSpace.Delete(defaultRole.PersistentPermissions(0))
        End While

        ' An ObjectAccessPermission on GetType(Object) with AllAccess covers every persistent
        ' type. EditModelPermission with Allow lets members of the role edit the application
        ' model.
        defaultRole.AddPermission(New ObjectAccessPermission(GetType(Object), ObjectAccess.AllAccess))
        defaultRole.AddPermission(New EditModelPermission(ModelAccessModifier.Allow))
        ' In XPO, Save on the object space's session marks the object for storage. The database
        ' write happens when the object space is committed, which some helpers below do
        ' themselves.
        defaultRole.Save()

        ' The role is added to the administrator's Roles on every run, whether the user was just
        ' created or already existed.
        adminUser.Roles.Add(defaultRole)
        adminUser.Save()

        ' HUF, EUR and USD are each found by ShortName or created, and Save runs in both branches.
        ' The variable cu is reused for all three. HUF must exist before SetDefaultStorage, which
        ' looks it up for the incoming-order parameters.
        Dim cu As CurrencyName = ObjectSpace.FindObject(Of CurrencyName)(New BinaryOperator("ShortName", "HUF"))
        If cu Is Nothing Then
            cu = ObjectSpace.CreateObject(Of CurrencyName)()
            cu.ShortName = "HUF"
        End If
        cu.Save()
        cu = ObjectSpace.FindObject(Of CurrencyName)(New BinaryOperator("ShortName", "EUR"))
        If cu Is Nothing Then
            cu = ObjectSpace.CreateObject(Of CurrencyName)()
            cu.ShortName = "EUR"
        End If
        cu.Save()
        cu = ObjectSpace.FindObject(Of CurrencyName)(New BinaryOperator("ShortName", "USD"))
        If cu Is Nothing Then
            cu = ObjectSpace.CreateObject(Of CurrencyName)()
            cu.ShortName = "USD"
        End If
        cu.Save()

        ' The 'Support' group is saved only when it is created. It must be resolved first because
        ' it is assigned to the three support generators below and also to the customer and
        ' contact generators.
        Dim supportNumberGeneratorGroups As NumberGeneratorGroups = ObjectSpace.FindObject(Of NumberGeneratorGroups)(New BinaryOperator("ShortName", "Support"))
        If supportNumberGeneratorGroups Is Nothing Then
            supportNumberGeneratorGroups = ObjectSpace.CreateObject(Of NumberGeneratorGroups)()
            supportNumberGeneratorGroups.ShortName = "Support"
            supportNumberGeneratorGroups.Description = "Support"
            supportNumberGeneratorGroups.Save()
        End If

        ' There is one SupportNG per support type, matched on SupportType. When a type has none, a
        ' new NumberGenerator is built with its own prefix: Q here, A for answers and PE for
        ' customer meetings. Each uses a five-digit serial placed on the right, no yearly restart
        ' and the no-digit year format. Existing SupportNG records and their generators are never
        ' changed by these blocks.
        Dim SNG As SupportNG = ObjectSpace.FindObject(Of SupportNG)(New BinaryOperator("SupportType", eSupportType.eQuestion))
        If SNG Is Nothing Then
            Dim ng As NumberGenerator = ObjectSpace.CreateObject(Of NumberGenerator)()
            ng.NumberGeneratorGroups = supportNumberGeneratorGroups
            ng.PrefixString = "Q"
            ng.NewNumberPerYear = False
            ng.YearFormat = eYearFormat.YearNoDigit
            ng.SerialNumberDigit = 5
            ng.SerialNumberPlace = ePlace.Right
            ng.Save()
            ' The generator is saved before the SupportNG that references it. Each support type
            ' gets its own generator object, so the three types never draw from the same generator
            ' record.
            SNG = ObjectSpace.CreateObject(Of SupportNG)()
            SNG.SupportType = eSupportType.eQuestion
            SNG.NumberGenerator = ng
            SNG.Save()
        End If
        SNG = ObjectSpace.FindObject(Of SupportNG)(New BinaryOperator("SupportType", eSupportType.eAnswer))
        If SNG Is Nothing Then
            Dim ng As NumberGenerator = ObjectSpace.CreateObject(Of NumberGenerator)()
            ng.NumberGeneratorGroups = supportNumberGeneratorGroups
            ng.PrefixString = "A"
            ng.NewNumberPerYear = False
            ng.YearFormat = eYearFormat.YearNoDigit
            ng.SerialNumberDigit = 5
            ng.SerialNumberPlace = ePlace.Right
            ng.Save()
            SNG = ObjectSpace.CreateObject(Of SupportNG)()
            SNG.SupportType = eSupportType.eAnswer
            SNG.NumberGenerator = ng
            SNG.Save()
        End If
        SNG = ObjectSpace.FindObject(Of SupportNG)(New BinaryOperator("SupportType", eSupportType.eCustomersMeeting))
        If SNG Is Nothing Then
            Dim ng As NumberGenerator = ObjectSpace.CreateObject(Of NumberGenerator)()
            ng.NumberGeneratorGroups = supportNumberGeneratorGroups
            ng.PrefixString = "PE"
            ng.NewNumberPerYear = False
            ng.YearFormat = eYearFormat.YearNoDigit
            ng.SerialNumberDigit = 5
            ng.SerialNumberPlace = ePlace.Right
            ng.Save()
            SNG = ObjectSpace.CreateObject(Of SupportNG)()
            SNG.SupportType = eSupportType.eCustomersMeeting
            SNG.NumberGenerator = ng
            SNG.Save()
        End If

        ' Every update removes all liquid-asset balance rows and then all their headers. Rows go
        ' first, so no row is left referring to a deleted header. One fresh header stamped with
        ' the current local time is then created. Balance rows therefore do not survive an update;
        ' a single header with no rows is what remains.
        Dim LAs As New XPCollection(Of LiquidAssetsBallanceRows)(DirectCast(ObjectSpace, Xpo.XPObjectSpace).Session)
        ObjectSpace.Delete(LAs)
        Dim LAHs As New XPCollection(Of LiquidAssetsBallanceHeader)(DirectCast(ObjectSpace, Xpo.XPObjectSpace).Session)
        ObjectSpace.Delete(LAHs)

        Dim LAH As LiquidAssetsBallanceHeader
        LAH = ObjectSpace.CreateObject(Of LiquidAssetsBallanceHeader)
        LAH.DateExecution = Now
        LAH.Save()

        Dim cFirst As CustomersNG
        ' The criterion "Oid=Oid" is true for every stored row, so FindObject returns some
        ' existing CustomersNG if there is one, and only an empty table leads to creation. The new
        ' generator uses prefix S with five digits in the 'Support' group. The CustomersNG itself
        ' is not saved here and stays pending in the object space.
        cFirst = ObjectSpace.FindObject(Of CustomersNG)(CriteriaOperator.Parse("Oid=Oid"))
        If cFirst Is Nothing Then
            Dim ContactNumberGenerator As NumberGenerator = ObjectSpace.CreateObject(Of NumberGenerator)()
            ContactNumberGenerator.NumberGeneratorGroups = supportNumberGeneratorGroups
            ContactNumberGenerator.PrefixString = "S"
            ContactNumberGenerator.NewNumberPerYear = False
            ContactNumberGenerator.YearFormat = eYearFormat.YearNoDigit
            ContactNumberGenerator.SerialNumberDigit = 5
            ContactNumberGenerator.SerialNumberPlace = ePlace.Right
            ContactNumberGenerator.Save()
            cFirst = ObjectSpace.CreateObject(Of CustomersNG)()
            cFirst.NumberGenerator = ContactNumberGenerator
            cFirst.ShortName = "Ügyfelek sorszámai"
        End If

        Dim cContact As ContactsNG
        ' Same pattern as the customer numbering above, with prefix K. The ContactsNG is likewise
        ' left pending rather than saved.
        cContact = ObjectSpace.FindObject(Of ContactsNG)(CriteriaOperator.Parse("Oid=Oid"))
        If cContact Is Nothing Then
            Dim ng As NumberGenerator = ObjectSpace.CreateObject(Of NumberGenerator)()
            ng.NumberGeneratorGroups = supportNumberGeneratorGroups
            ng.PrefixString = "K"
            ng.NewNumberPerYear = False
            ng.YearFormat = eYearFormat.YearNoDigit
            ng.SerialNumberDigit = 5
            ng.SerialNumberPlace = ePlace.Right
            ng.Save()
            cContact = ObjectSpace.CreateObject(Of ContactsNG)()
            cContact.NumberGenerator = ng
            cContact.ShortName = "Kapcsolatok sorszámai"
        End If

        ' The storage, workflow and CRM helpers each take the first CustomersFrom found and return
        ' at once when none exists, so on a database without a company record they create nothing.
        ' The fixed-asset helper instead walks every CustomersFrom.
        Me.SetDefaultStorage(ObjectSpace)
        Me.SetWorkflow(ObjectSpace)
        Me.SetCRM(ObjectSpace)
        Me.SetDefaultfixedAssets(ObjectSpace)

        ' The version-gated migrations run in the order written. Each compares CurrentDBVersion,
        ' the version stored before this update, with its own threshold and does nothing on newer
        ' databases. A few in this list have no gate and run on every update. Several commit the
        ' object space themselves, and each such commit also writes the seed objects still pending
        ' from above.
        _2012_03_01(ObjectSpace, CurrentDBVersion)
        _2012_03_10(ObjectSpace, CurrentDBVersion)
        _2012_04_13(ObjectSpace, CurrentDBVersion)
        _2012_05_02(ObjectSpace, CurrentDBVersion)
        _2012_05_08(ObjectSpace, CurrentDBVersion)
        _2012_08_31(ObjectSpace, CurrentDBVersion)
        _2012_10_29(ObjectSpace, CurrentDBVersion)
        _2012_11_08(ObjectSpace, CurrentDBVersion)
        _2013_04_17(ObjectSpace, CurrentDBVersion)
        _2013_04_25(ObjectSpace, CurrentDBVersion)
        _2013_07_23(ObjectSpace, CurrentDBVersion)
        _2013_07_23_1(ObjectSpace, CurrentDBVersion)
        _2014_02_14(ObjectSpace, CurrentDBVersion)
        _2014_03_07(ObjectSpace, CurrentDBVersion)
        _2016_01_28(ObjectSpace, CurrentDBVersion)
        ' Ensures one ProductsGant record per company; this runs on every update.
        Me.ProductsGant(ObjectSpace)

        ' Runs on every update with no version gate, after all seeding and migrations.
        StorageOut_Storno_Regenerate(ObjectSpace)
    End Sub

    ''' <summary>
    ''' Creates missing bank-transfer records on registry headers. The criterion selects headers
    ''' whose registry type has main type 0 and whose gross HUF or foreign-currency amount is
    ''' positive. Of those, only headers with no RegistryBankTransfer at all and pay mode InTransfer
    ''' or InContinuous get one. That transfer copies the payment date and both gross amounts.
    ''' Example: a header with 1,270 HUF, 0 DEV and pay mode InTransfer gains one transfer of 1,270
    ''' HUF dated F_DatePayment. A rerun adds none, because the count is then 1.
    ''' </summary>
    Private Sub _2011_01_07(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim rhs As New XPCollection(Of RegistryHeader)(ObjectSpace.Session, CriteriaOperator.Parse("RegistryType.RegistryMainType=0 and (F_AmountBruttoHUF>0 or F_AmountBruttoDEV > 0)"))
        For Each r As RegistryHeader In rhs
            If r.RegistryBankTransfer.Count = 0 Then
                If r.F_PayMode = ePayMode.InTransfer Or r.F_PayMode = ePayMode.InContinuous Then
                    Dim rbt As RegistryBankTransfer
                    rbt = ObjectSpace.CreateObject(Of RegistryBankTransfer)
                    rbt.RegistryHeader = r
                    rbt.DatePayment = r.F_DatePayment
                    rbt.AmountDEV = r.F_AmountBruttoDEV
                    rbt.AmountHUF = r.F_AmountBruttoHUF
                    rbt.Save()
                End If
            End If
        Next
    End Sub
    Private Sub _2011_03_08(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace)

    End Sub
    ''' <summary>
    ''' FindObject returns a single ChartOfAccounts whose ChartOfAccounts1 is null, and that record
    ''' reconfigures itself through Reconfigure_ChartOfAccounts. If several records qualify, only
    ''' the one returned is passed. When none qualifies, nothing happens.
    ''' </summary>
    Private Sub _2011_04_20(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim cof As ChartOfAccounts
        cof = ObjectSpace.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("isnull(ChartOfAccounts1)=True"))
        If Not cof Is Nothing Then
            cof.Reconfigure_ChartOfAccounts(ObjectSpace)
        End If
    End Sub
    ''' <summary>
    ''' Three independent cleanups in the object space session. First, GL rows on HUF-currency
    ''' headers get a foreign-currency amount of 0, so a HUF document keeps its amounts only in the
    ''' HUF field. Second, null ReadyforBookEntryRows flags on invoice rows become False. Third,
    ''' null F_ReadyforBookEntryRows flags on financial-controlling registry rows become False.
    ''' Later filters on these flags then see an explicit value instead of null.
    ''' </summary>
    Private Sub _2011_05_10(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim i As Int64 = 0
        Dim glrs As New XPCollection(Of GLRows)(
            ObjectSpace.Session,
            CriteriaOperator.Parse("GLHeader.CurrencyName.ShortName='HUF' and AmountDEV<>0"))
        For Each glr As GLRows In glrs
            glr.AmountDEV = 0
            glr.Save()
        Next

        ' Each row is saved one by one and no commit happens in this method, so the changes stay
        ' pending in the object space.
        Dim irs As New XPCollection(Of InvoiceRows)(ObjectSpace.Session, CriteriaOperator.Parse("isnull(ReadyforBookEntryRows)=True"))
        For Each ir As InvoiceRows In irs
            ir.ReadyforBookEntryRows = False
            ir.Save()
        Next
        Dim rfcs As XPCollection(Of RegistryRowsFinancialControlling) = New XPCollection(Of RegistryRowsFinancialControlling)(ObjectSpace.Session, CriteriaOperator.Parse("isnull(F_ReadyforBookEntryRows)=True"))
        For Each rfc As RegistryRowsFinancialControlling In rfcs
            rfc.F_ReadyforBookEntryRows = False
            rfc.Save()
        Next
    End Sub
    ''' <summary>
    ''' ReconfigureGroup is called on every Controlling record, passing the record itself as the
    ''' group argument and False as the flag. What reconfiguration does is defined inside
    ''' Controlling.
    ''' </summary>
    Private Sub _2011_06_01(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim cs As New XPCollection(Of Controlling)(ObjectSpace.Session)
        For Each c As Controlling In cs
            c.ReconfigureGroup(ObjectSpace, c, False)
        Next
    End Sub
    ''' <summary>
    ''' Works in two UnitOfWork sessions on the same data layer, separate from the object space's
    ''' own session. The first serves the storno invoice repair and the second the GL-row storno
    ''' removal. Each is committed at the end of its own part, so the invoice repair is already
    ''' stored before the second part begins.
    ''' </summary>
    Private Sub _2011_06_28(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim s_registry As New UnitOfWork(ObjectSpace.Session.DataLayer)
        Dim s_gl As New UnitOfWork(ObjectSpace.Session.DataLayer)

        'Stornozott bizonylatok javítása a bizonylathoz tartozó ragszám, nettóérték, kiadási hely és felelős adatokkal
        Dim ihs As New XPCollection(s_registry, GetType(InvoiceHeader), CriteriaOperator.Parse("IsStorno=True"))
        For Each istr As InvoiceHeader In ihs
            Dim change_relationsip As Boolean
            Dim change_booking As Boolean = False
            ' Rows already linked to an original row are skipped. For an unlinked row, the
            ' original header is the one whose DocumentNumber equals the storno header's
            ' ConnectInfo, and the original row is the row on that header with the same ShortName.
            ' When found, the job number, unique object, controlling, cost holder and cost place
            ' are copied and the link is set. Found or not, the row is marked not ready for
            ' booking.
            For Each irs As InvoiceRows In istr.InvoiceRows
                If irs.InvoiceRows Is Nothing Then
                    Dim ir As InvoiceRows
                    Dim ih As InvoiceHeader
                    ' If no header has that DocumentNumber, ih is Nothing and the row lookup still
                    ' runs, with a null header parameter.
                    ih = s_registry.FindObject(Of InvoiceHeader)(CriteriaOperator.Parse("DocumentNumber=?", istr.ConnectInfo))
                    ir = s_registry.FindObject(Of InvoiceRows)(CriteriaOperator.Parse("InvoiceHeader=? AND ShortName=?", ih, irs.ShortName))
                    ' change_booking turns True once any unlinked row is seen, but
                    ' change_relationsip is reset to False for each such row. After the loop it
                    ' therefore reflects only the last unlinked row visited.
                    change_booking = True
                    change_relationsip = False
                    If Not ir Is Nothing Then
                        irs.JobNumberObjects = ir.JobNumberObjects
                        irs.UniqueObjects = ir.UniqueObjects
                        irs.Controlling = ir.Controlling
                        irs.CostHolder = ir.CostHolder
                        irs.CostPlace = ir.CostPlace
                        irs.InvoiceRows = ir
                        change_relationsip = True
                    End If
                    irs.ReadyforBookEntryRows = False
                End If
            Next
            ' Only headers that already have GLAccounts are rebooked. The old booking is removed
            ' whenever a row changed. A new booking is made only when the relationship was
            ' restored, and only after ReadyforBookEntry is cleared.
            If change_booking And istr.GLAccounts IsNot Nothing Then
                istr.BookEntryRemove(istr, s_registry, True)
                If change_relationsip Then
                    istr.ReadyforBookEntry = False
                    istr.BookEntry(0, istr, s_registry, True)
                End If
            End If
        Next
        s_registry.CommitChanges()

        'Számla beszámítási folyószámla sztornózása
        Dim gls_select As New XPCollection(s_gl, GetType(GLRows), CriteriaOperator.Parse("GLHeader.GLRows.Count=1 AND GLHeader.GLDocumentType=1"))
        Dim rhs As New XPCollection(s_gl, GetType(RegistryHeader), CriteriaOperator.Parse("1=2"))
        For i As Int32 = 0 To gls_select.Count - 1
            If gls_select(i).GLRowsTypeVAT = eGLRowsTypeVAT.eVATRow Then
                Dim rh As RegistryHeader
                rh = s_gl.FindObject(Of RegistryHeader)(CriteriaOperator.Parse("F_GLAccounts.Oid=?", gls_select(i).GLHeader.Oid))
                rhs.Add(rh)
            End If
        Next
        For Each rh As RegistryHeader In rhs
            rh.BookEntryRemove(rh, s_gl, True, False)
        Next
        s_gl.CommitChanges()
    End Sub
    Private Sub _2011_09_09(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace)

    End Sub
    ''' <summary>
    ''' A series of one-way data repairs in the object space session. Cash-book entries with a null
    ''' IsStorno get False, and those with a null DocumentNumber get an empty string. Invoice and
    ''' registry headers that are not ready for booking while one of their rows is ready are
    ''' switched to ready. GL documents holding a row with an inverse-state VAT have their totals
    ''' recalculated. VAT rows on documents of type 3 take the header's execution date. Every
    ''' GLAccounts copies IsRegistry into IsRegistryGLAccounts.
    ''' </summary>
    Private Sub _2011_09_25(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace)
        'pénztárkönyv tétel stornó beállítása
        Dim gcs_true As New XPCollection(Of GLCassa)(ObjectSpace.Session, CriteriaOperator.Parse("isnull(IsStorno)=True"))
        For Each gc As GLCassa In gcs_true
            gc.IsStorno = False
            gc.Save()
        Next
        Dim gcs_null As New XPCollection(Of GLCassa)(ObjectSpace.Session, CriteriaOperator.Parse("isnull(DocumentNumber)=True"))
        For Each gc As GLCassa In gcs_null
            gc.DocumentNumber = ""
            gc.Save()
        Next
        'bevétel javítása - " " helyett ""
        Dim irs As XPCollection(Of InvoiceRows) = New XPCollection(Of InvoiceRows)(ObjectSpace.Session, CriteriaOperator.Parse("ReadyforBookEntryRows = True and InvoiceHeader.ReadyforBookEntry = False"))
        ' A header with several qualifying rows is visited once per row and gets the same value
        ' and Save each time.
        For Each ir As InvoiceRows In irs
            ir.InvoiceHeader.ReadyforBookEntry = True
            ir.InvoiceHeader.Save()
        Next
        Dim ivrs As XPCollection(Of InvoiceVATRows) = New XPCollection(Of InvoiceVATRows)(ObjectSpace.Session, CriteriaOperator.Parse("ReadyforBookEntryRows = True and InvoiceHeader.ReadyforBookEntry = False"))
        For Each ivr As InvoiceVATRows In ivrs
            ivr.InvoiceHeader.ReadyforBookEntry = True
            ivr.InvoiceHeader.Save()
        Next
        Dim rfrs As XPCollection(Of RegistryRowsFinancial) = New XPCollection(Of RegistryRowsFinancial)(ObjectSpace.Session, CriteriaOperator.Parse("F_ReadyforBookEntryRows = True and RegistryHeader.F_ReadyforBookEntry = False"))
        For Each rfr As RegistryRowsFinancial In rfrs
            rfr.RegistryHeader.F_ReadyforBookEntry = True
            rfr.RegistryHeader.Save()
        Next
        Dim rfcs As XPCollection(Of RegistryRowsFinancialControlling) = New XPCollection(Of RegistryRowsFinancialControlling)(ObjectSpace.Session, CriteriaOperator.Parse("F_ReadyforBookEntryRows = True and RegistryHeader.F_ReadyforBookEntry = False"))
        For Each rfc As RegistryRowsFinancialControlling In rfcs
            rfc.RegistryHeader.F_ReadyforBookEntry = True
            rfc.RegistryHeader.Save()
        Next

        'CalculateVATTotalAmountin numbers formatu értékeket számmá alakítom
        Dim glrs As New XPCollection(Of GLRows)(ObjectSpace.Session, CriteriaOperator.Parse("VAT.InversState=True"))
        ' A GL document with several inverse-state VAT rows is recalculated once per such row.
        ' GetObjectByKey loads the header by its Oid, and a Nothing result is skipped.
        For Each glr As GLRows In glrs
            Dim gls As GLAccounts
            gls = ObjectSpace.GetObjectByKey(Of GLAccounts)(glr.GLHeader.Oid)
            If Not gls Is Nothing Then
                gls.RecalculateTotal(False)
                gls.Save()
            End If

        Next

        'ÁFA nyilvántartásra kerülés dátum beállítása
        Dim glrsv As New XPCollection(Of GLRows)(ObjectSpace.Session, CriteriaOperator.Parse("GLHeader.GLDocumentType=3 and isnull(VAT)=False"))
        ' Only rows with a VAT set, on documents of GLDocumentType 3, are touched. DateVAT is
        ' overwritten even when it already holds a value.
        For Each glr As GLRows In glrsv
            glr.DateVAT = glr.GLHeader.DateExecution
            glr.Save()
        Next

        'Nyilvántartásra kerülés beállítása
        Dim gl As XPCollection(Of GLAccounts) = New XPCollection(Of GLAccounts)(ObjectSpace.Session)
        ' Every GLAccounts is loaded and saved here, whatever its current values, so on a large
        ' table this is the heaviest step of the method.
        For Each g As GLAccounts In gl
            g.IsRegistryGLAccounts = g.IsRegistry
            g.Save()
        Next
    End Sub
    ''' <summary>
    ''' Back-fills creation time and creating user from the audit trail on six record types: VAT
    ''' reports, contracts, trial balances, revaluations, GL reports and GL card headers. A record
    ''' qualifies when either value is null. All users are loaded once into ucol and scanned
    ''' linearly by UserName for each ObjectCreated entry. Each ObjectCreated entry found writes the
    ''' values again, so the last one read wins. Only the contracts block checks the audit
    ''' collection for Nothing before looping.
    ''' </summary>
    Private Sub _2011_09_30(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim Vcol As New XPCollection(Of VATReport)(ObjectSpace.Session, CriteriaOperator.Parse("isnull(ObjectCreated)=True Or isnull(UserCreated)=True"))
        Dim ucol As XPCollection(Of User) = New XPCollection(Of User)(ObjectSpace.Session, CriteriaOperator.Parse("1=1"))
        Dim u As User = Nothing
        For Each V As VATReport In Vcol
            Dim dataitems As XPCollection(Of AuditDataItemPersistent)
            dataitems = AuditedObjectWeakReference.GetAuditTrail(ObjectSpace.Session, V)
            For Each di As AuditDataItemPersistent In dataitems
                If di.OperationType = "ObjectCreated" Then
                    ' u is declared outside the loops, so each For Each reuses it. Exit For leaves
                    ' u on the user whose UserName equals the audit entry's user name.
                    For Each u In ucol
                        If u.UserName = di.UserName Then Exit For
                    Next
                    V.ObjectCreated = di.ModifiedOn
                    V.UserCreated = u
                    V.Save()
                End If
            Next
        Next
        Dim cols As New XPCollection(Of Contracts)(ObjectSpace.Session, CriteriaOperator.Parse("isnull(ObjectCreated)=True Or isnull(UserCreated)=True"))
        For Each co As Contracts In cols
            Dim dataitems As XPCollection(Of AuditDataItemPersistent)
            dataitems = AuditedObjectWeakReference.GetAuditTrail(ObjectSpace.Session, co)
            If Not dataitems Is Nothing Then
                For Each di As AuditDataItemPersistent In dataitems
                    If di.OperationType = "ObjectCreated" Then
                        For Each u In ucol
                            If u.UserName = di.UserName Then Exit For
                        Next
                        co.ObjectCreated = di.ModifiedOn
                        co.UserCreated = u
                        co.Save()
                    End If
                Next
            End If
        Next
        Dim tbhs As New XPCollection(Of TrialBalanceHeader)(ObjectSpace.Session, CriteriaOperator.Parse("isnull(ObjectCreated)=True Or isnull(UserCreated)=True"))
        For Each V As TrialBalanceHeader In tbhs
            Dim dataitems As XPCollection(Of AuditDataItemPersistent)
            dataitems = AuditedObjectWeakReference.GetAuditTrail(ObjectSpace.Session, V)
            For Each di As AuditDataItemPersistent In dataitems
                If di.OperationType = "ObjectCreated" Then
                    For Each u In ucol
                        If u.UserName = di.UserName Then Exit For
                    Next
                    V.ObjectCreated = di.ModifiedOn
                    V.UserCreated = u
                    V.Save()
                End If
            Next
        Next
        Dim strrs As New XPCollection(Of SpecTranRevaluation)(ObjectSpace.Session, CriteriaOperator.Parse("isnull(ObjectCreated)=True Or isnull(UserCreated)=True"))
        For Each V As SpecTranRevaluation In strrs
            Dim dataitems As XPCollection(Of AuditDataItemPersistent)
            dataitems = AuditedObjectWeakReference.GetAuditTrail(ObjectSpace.Session, V)
            For Each di As AuditDataItemPersistent In dataitems
                If di.OperationType = "ObjectCreated" Then
                    For Each u In ucol
                        If u.UserName = di.UserName Then Exit For
                    Next
                    V.ObjectCreated = di.ModifiedOn
                    V.UserCreated = u
                    V.Save()
                End If
            Next
        Next
        Dim gclrs As New XPCollection(Of GLReport)(ObjectSpace.Session, CriteriaOperator.Parse("isnull(ObjectCreated)=True Or isnull(UserCreated)=True"))
        For Each V As GLReport In gclrs
            Dim dataitems As XPCollection(Of AuditDataItemPersistent)
            dataitems = AuditedObjectWeakReference.GetAuditTrail(ObjectSpace.Session, V)
            For Each di As AuditDataItemPersistent In dataitems
                If di.OperationType = "ObjectCreated" Then
                    For Each u In ucol
                        If u.UserName = di.UserName Then Exit For
                    Next
                    V.ObjectCreated = di.ModifiedOn
                    V.UserCreated = u
                    V.Save()
                End If
            Next
        Next
        Dim gclhd As New XPCollection(Of GLCardsHeader)(ObjectSpace.Session, CriteriaOperator.Parse("isnull(ObjectCreated)=True Or isnull(UserCreated)=True"))
        For Each V As GLCardsHeader In gclhd
            Dim dataitems As XPCollection(Of AuditDataItemPersistent)
            dataitems = AuditedObjectWeakReference.GetAuditTrail(ObjectSpace.Session, V)
            For Each di As AuditDataItemPersistent In dataitems
                If di.OperationType = "ObjectCreated" Then
                    For Each u In ucol
                        If u.UserName = di.UserName Then Exit For
                    Next
                    V.ObjectCreated = di.ModifiedOn
                    V.UserCreated = u
                    V.Save()
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Gated on the stored version being at or below the one shown. It copies each account-type
    ''' registry header's DocumentNumber into F_ConnectInfo, overwriting any value already there.
    ''' </summary>
    Private Sub _2011_11_22(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal currentDBVersion As Version)
        If currentDBVersion <= New Version("11.1.8.1083") Then
            Dim rhs As XPCollection(Of RegistryHeader)
            rhs = New XPCollection(Of RegistryHeader)(ObjectSpace.Session, CriteriaOperator.Parse("RegistryType.RegistryMainType='eAccount'"))
            For Each rh As RegistryHeader In rhs
                rh.F_ConnectInfo = rh.DocumentNumber
                ' Each header is saved individually; no commit happens in this method.
                rh.Save()
            Next
        End If
    End Sub
    ''' <summary>
    ''' Regardless of version, this ensures at least one ChartOfAccountsYear exists, using the same
    ''' account year the rows below receive. The criterion "1=1" makes FindObject return any record,
    ''' so creation happens only on an empty table.
    ''' </summary>
    Private Sub _2012_03_01(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal currentDBVersion As Version)
        Dim coy As ChartOfAccountsYear
        coy = ObjectSpace.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("1=1"))
        If coy Is Nothing Then
            coy = ObjectSpace.CreateObject(Of ChartOfAccountsYear)
            coy.AccountYear = 2011
            coy.Save()
        End If

        ' Runs only for databases whose version is at or below "11.2.8.1018". Accounts
        ' without a year are placed in 2011. Each liquid asset, VAT, customer
        ' GL parameter, controlling and rate-difference parameter record with no year rows
        ' gets a 2011 row that copies its account links, so per-year lookups find a value. The
        ' Count <= 0 tests keep a rerun from adding a second 2011 row.
        If currentDBVersion <= New Version("11.2.8.1018") Then
            Dim cocol As XPCollection(Of ChartOfAccounts)
            Dim co As ChartOfAccounts
            cocol = New XPCollection(Of ChartOfAccounts)(ObjectSpace.Session, CriteriaOperator.Parse("isnull(AccountYear)=True or AccountYear<=0"))
            For Each co In cocol
                co.AccountYear = 2011
                co.Save()
            Next
            Dim lacol As XPCollection(Of LiquidAssets)
            Dim la As LiquidAssets
            Dim lay As LiquidAssetsYear
            lacol = New XPCollection(Of LiquidAssets)(ObjectSpace.Session)
            For Each la In lacol
                If la.LiquidAssetsYear.Count <= 0 Then
                    ' The year rows created in these loops are not saved here. They stay pending
                    ' in the object space and are written only when it is committed.
                    lay = ObjectSpace.CreateObject(Of LiquidAssetsYear)
                    lay.AccountYear = 2011
                    lay.LiquidAssets = la
                    lay.ChartOfAccounts = la.ChartOfAccounts
                    lay.ChartOfAccountsMinus = la.ChartOfAccountsMinus
                    lay.ChartOfAccountsPlus = la.ChartOfAccountsPlus
                End If
            Next
            Dim vcol As XPCollection(Of VAT)
            Dim v As VAT
            Dim vy As VATYear
            vcol = New XPCollection(Of VAT)(ObjectSpace.Session)
            For Each v In vcol
                If v.VATYear.Count <= 0 Then
                    vy = ObjectSpace.CreateObject(Of VATYear)
                    vy.AccountYear = 2011
                    vy.VAT = v
                    vy.ChartOfAccountsIn = v.ChartOfAccountsIn
                    vy.ChartOfAccountsOut = v.ChartOfAccountsOut
                End If
            Next
            Dim cgcol As XPCollection(Of CustomersGLParameters)
            Dim cg As CustomersGLParameters
            Dim cgy As CustomersGLParametersYear
            cgcol = New XPCollection(Of CustomersGLParameters)(ObjectSpace.Session)
            For Each cg In cgcol
                ' Unlike the other year blocks, this one sets only the year and the parent record.
                ' No account links are copied to CustomersGLParametersYear.
                If cg.CustomersGLParametersYear.Count <= 0 Then
                    cgy = ObjectSpace.CreateObject(Of CustomersGLParametersYear)
                    cgy.AccountYear = 2011
                    cgy.CustomersGLParameters = cg
                End If
            Next
            Dim Ccol As XPCollection(Of Controlling)
            Dim C As Controlling
            Dim Cy As ControllingYear
            Ccol = New XPCollection(Of Controlling)(ObjectSpace.Session)
            For Each C In Ccol
                If C.ControllingYear.Count <= 0 Then
                    Cy = ObjectSpace.CreateObject(Of ControllingYear)
                    Cy.AccountYear = 2011
                    Cy.Controlling = C
                    Cy.ChartOfAccounts = C.ChartOfAccounts
                    Cy.ChartOfAccounts2 = C.ChartOfAccounts2
                End If
            Next
            Dim s_GLHeader_RateDiffParameter As XPCollection(Of GLHeader_RateDiffParameter)
            s_GLHeader_RateDiffParameter = New XPCollection(Of GLHeader_RateDiffParameter)(ObjectSpace.Session)
            For Each i_RateDiffParameter As GLHeader_RateDiffParameter In s_GLHeader_RateDiffParameter
                If i_RateDiffParameter.GLHeader_RateDiffParameterYear.Count <= 0 Then
                    Dim l_GLHeader_RateDiffParameterYear As GLHeader_RateDiffParameterYear
                    l_GLHeader_RateDiffParameterYear = ObjectSpace.CreateObject(Of GLHeader_RateDiffParameterYear)
                    l_GLHeader_RateDiffParameterYear.AccountYear = 2011
                    l_GLHeader_RateDiffParameterYear.GLHeader_RateDiffParameter = i_RateDiffParameter
                    l_GLHeader_RateDiffParameterYear.ChartOfAccounts_RateDiff_Loss = i_RateDiffParameter.ChartOfAccounts_RateDiff_Loss
                    l_GLHeader_RateDiffParameterYear.ChartOfAccounts_RateDiff_Win = i_RateDiffParameter.ChartOfAccounts_RateDiff_Win
                    l_GLHeader_RateDiffParameterYear.ChartOfAccounts_Rounding_Loss = i_RateDiffParameter.ChartOfAccounts_Rounding_Loss
                    l_GLHeader_RateDiffParameterYear.ChartOfAccounts_Rounding_Win = i_RateDiffParameter.ChartOfAccounts_Rounding_Win
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Runs only for databases whose version is at or below "11.2.8.1020". Where the
    ''' cost-record area is still 0, it copies the sale area for apartments and the net area for
    ''' garages, offices and containers. A non-zero value is never overwritten. Example: an
    ''' apartment with AreaNettoForSale 54.2 and AreaNettoForCostRecord 0 ends with 54.2 in
    ''' both.
    ''' </summary>
    Private Sub _2012_04_13(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal currentDBVersion As Version)
        If currentDBVersion <= New Version("11.2.8.1020") Then
            Dim s_Apartments As XPCollection(Of Apartments)
            s_Apartments = New XPCollection(Of Apartments)(ObjectSpace.Session)
            For Each i_Apartmentst As Apartments In s_Apartments
                If i_Apartmentst.AreaNettoForCostRecord = 0 Then
                    i_Apartmentst.AreaNettoForCostRecord = i_Apartmentst.AreaNettoForSale
                    i_Apartmentst.Save()
                End If
            Next

            Dim s_Garages As XPCollection(Of Garages)
            s_Garages = New XPCollection(Of Garages)(ObjectSpace.Session)
            For Each i_Garages As Garages In s_Garages
                If i_Garages.AreaNettoForCostRecord = 0 Then
                    i_Garages.AreaNettoForCostRecord = i_Garages.AreaNetto
                    i_Garages.Save()
                End If
            Next

            Dim s_Offices As XPCollection(Of Offices)
            s_Offices = New XPCollection(Of Offices)(ObjectSpace.Session)
            For Each i_Offices As Offices In s_Offices
                If i_Offices.AreaNettoForCostRecord = 0 Then
                    i_Offices.AreaNettoForCostRecord = i_Offices.AreaNetto
                    i_Offices.Save()
                End If
            Next

            Dim s_Containers As XPCollection(Of Container)
            s_Containers = New XPCollection(Of Container)(ObjectSpace.Session)
            For Each i_Containers As Container In s_Containers
                If i_Containers.AreaNettoForCostRecord = 0 Then
                    i_Containers.AreaNettoForCostRecord = i_Containers.AreaNetto
                    i_Containers.Save()
                End If
            Next
        End If
    End Sub
    Private Sub _2012_03_10(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal currentDBVersion As Version)
        If currentDBVersion < New Version("11.2.8.1026") Then
        End If
    End Sub
    ''' <summary>
    ''' Runs only for databases whose version is at or below "11.2.8.1027". For each
    ''' CustomersFrom it ensures a GLMixedNG and fills any of its four generators that is still
    ''' missing: general, rate difference, revaluation and rounding. All four restart every
    ''' year, use a two-digit year and a three-digit serial, and sit in the 'Vegyes könyvelési
    ''' tranzakciók' group.
    ''' </summary>
    Private Sub _2012_05_02(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal currentDBVersion As Version)
        If currentDBVersion <= New Version("11.2.8.1027") Then
            Dim s_CustomersFrom As XPCollection(Of CustomersFrom)
            s_CustomersFrom = New XPCollection(Of CustomersFrom)(ObjectSpace.Session)
            Dim l_NumberGeneratorGroups As NumberGeneratorGroups
            ' The group is resolved once before the loop and shared by every generator created for
            ' every company.
            l_NumberGeneratorGroups = ObjectSpace.FindObject(Of NumberGeneratorGroups)(New BinaryOperator("ShortName", "Vegyes könyvelési tranzakciók"))
            ' A newly created group is saved at once, before any generator is made to reference
            ' it.
            If l_NumberGeneratorGroups Is Nothing Then
                l_NumberGeneratorGroups = ObjectSpace.CreateObject(Of NumberGeneratorGroups)()
                l_NumberGeneratorGroups.ShortName = "Vegyes könyvelési tranzakciók"
                l_NumberGeneratorGroups.Description = "Vegyes könyvelési tranzakciók"
                l_NumberGeneratorGroups.Save()
            End If

            For Each i_CustomersFrom As CustomersFrom In s_CustomersFrom
                Dim l_CustomerMixed As GLMixedNG
                l_CustomerMixed = ObjectSpace.FindObject(Of GLMixedNG)(CriteriaOperator.Parse("CustomersFrom=?", i_CustomersFrom))
                If l_CustomerMixed Is Nothing Then
                    l_CustomerMixed = ObjectSpace.CreateObject(Of GLMixedNG)()
                    l_CustomerMixed.CustomersFrom = i_CustomersFrom
                End If
                ' Each of the four generator slots is filled only when it is empty. An existing or
                ' hand-edited generator therefore survives a rerun.
                If l_CustomerMixed.NumberGenerator Is Nothing Then
                    Dim l_NumberGenerator As NumberGenerator
                    l_NumberGenerator = ObjectSpace.CreateObject(Of NumberGenerator)
                    l_NumberGenerator.NumberGeneratorGroups = l_NumberGeneratorGroups
                    l_NumberGenerator.PrefixString = "VN-"
                    l_NumberGenerator.SuffixString = "-"
                    l_NumberGenerator.NewNumberPerYear = True
                    l_NumberGenerator.YearFormat = eYearFormat.YearTwoDigit
                    l_NumberGenerator.SerialNumberDigit = 3
                    l_NumberGenerator.SerialNumberPlace = ePlace.Right
                    l_NumberGenerator.Save()
                    ' The new generator goes into its slot, and the GLMixedNG is saved once after
                    ' all four checks.
                    l_CustomerMixed.NumberGenerator = l_NumberGenerator
                End If

                If l_CustomerMixed.NumberGenerator_RateDiff Is Nothing Then
                    Dim l_NumberGenerator As NumberGenerator
                    l_NumberGenerator = ObjectSpace.CreateObject(Of NumberGenerator)
                    l_NumberGenerator.NumberGeneratorGroups = l_NumberGeneratorGroups
                    l_NumberGenerator.PrefixString = "V-ÁRFOLY-"
                    l_NumberGenerator.SuffixString = "-"
                    l_NumberGenerator.NewNumberPerYear = True
                    l_NumberGenerator.YearFormat = eYearFormat.YearTwoDigit
                    l_NumberGenerator.SerialNumberDigit = 3
                    l_NumberGenerator.SerialNumberPlace = ePlace.Right
                    l_NumberGenerator.Save()
                    l_CustomerMixed.NumberGenerator_RateDiff = l_NumberGenerator
                End If

                If l_CustomerMixed.NumberGenerator_Revaluation Is Nothing Then
                    Dim l_NumberGenerator As NumberGenerator
                    l_NumberGenerator = ObjectSpace.CreateObject(Of NumberGenerator)
                    l_NumberGenerator.NumberGeneratorGroups = l_NumberGeneratorGroups
                    l_NumberGenerator.PrefixString = "V-ÁTÉRT-"
                    l_NumberGenerator.SuffixString = "-"
                    l_NumberGenerator.NewNumberPerYear = True
                    l_NumberGenerator.YearFormat = eYearFormat.YearTwoDigit
                    l_NumberGenerator.SerialNumberDigit = 3
                    l_NumberGenerator.SerialNumberPlace = ePlace.Right
                    l_NumberGenerator.Save()
                    l_CustomerMixed.NumberGenerator_Revaluation = l_NumberGenerator
                End If

                If l_CustomerMixed.NumberGenerator_Rounding Is Nothing Then
                    Dim l_NumberGenerator As NumberGenerator
                    l_NumberGenerator = ObjectSpace.CreateObject(Of NumberGenerator)
                    l_NumberGenerator.NumberGeneratorGroups = l_NumberGeneratorGroups
                    l_NumberGenerator.PrefixString = "V-ELENG-"
                    l_NumberGenerator.SuffixString = "-"
                    l_NumberGenerator.NewNumberPerYear = True
                    l_NumberGenerator.YearFormat = eYearFormat.YearTwoDigit
                    l_NumberGenerator.SerialNumberDigit = 3
                    l_NumberGenerator.SerialNumberPlace = ePlace.Right
                    l_NumberGenerator.Save()
                    l_CustomerMixed.NumberGenerator_Rounding = l_NumberGenerator
                End If

                ' Saved whether or not any slot changed; nothing is committed in this method.
                l_CustomerMixed.Save()
            Next
        End If
    End Sub
    ''' <summary>
    ''' Runs on every update with no version check and keeps at least one WebParameters record. The
    ''' record is created with its default values, and "1=1" matches any existing record.
    ''' </summary>
    Private Sub _2012_05_08(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal currentDBVersion As Version)
        Dim l_ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace
        l_ObjectSpace = ObjectSpace
        Dim l_WebParameters As WebParameters
        l_WebParameters = l_ObjectSpace.FindObject(Of WebParameters)(CriteriaOperator.Parse("1=1"))
        If l_WebParameters Is Nothing Then
            l_WebParameters = l_ObjectSpace.CreateObject(Of WebParameters)()
            l_WebParameters.Save()
        End If
    End Sub
    ''' <summary>
    ''' Runs on every update. Trial-balance headers with a null IsGLOpenClose get False, each saved
    ''' individually and left pending in the object space.
    ''' </summary>
    Private Sub _2012_08_31(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal currentDBVersion As Version)
        Dim l_ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace
        l_ObjectSpace = ObjectSpace
        Dim s_TrialBalanceHeader As XPCollection(Of TrialBalanceHeader)
        s_TrialBalanceHeader = New XPCollection(Of TrialBalanceHeader)(l_ObjectSpace.Session, CriteriaOperator.Parse("isnull(IsGLOpenClose)=True"))
        For Each header As TrialBalanceHeader In s_TrialBalanceHeader
            header.IsGLOpenClose = False
            header.Save()
        Next
    End Sub
    ''' <summary>
    ''' Runs only while the stored version is below "12.1.7.1002". It recalculates
    ''' sums on invoice rows whose header is no longer editable.
    ''' </summary>
    Private Sub _2012_10_29(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal currentDBVersion As Version)
        ' Commits after every row, so each recalculated row is stored at once and a failure
        ' partway leaves the earlier rows committed. Each commit also writes any other pending
        ' changes in the object space, including seed objects created earlier in this update.
        If currentDBVersion < New Version("12.1.7.1002") Then
            Dim l_ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace
            l_ObjectSpace = ObjectSpace
            Dim s_InvoiceRows As XPCollection(Of InvoiceRows)
            s_InvoiceRows = New XPCollection(Of InvoiceRows)(l_ObjectSpace.Session, CriteriaOperator.Parse("InvoiceHeader.IsEditable=False"))
            For Each i_InvoiceRows As InvoiceRows In s_InvoiceRows
                i_InvoiceRows.CalculateSum()
                l_ObjectSpace.CommitChanges()
            Next
        End If
    End Sub
    ''' <summary>
    ''' Runs only while the stored version is below "12.1.7.1002". It restores
    ''' FundingAmountAvailableHUF = FundingAmountHUF − FundingAmountUsedHUF on rows where the
    ''' equation does not hold. Example: funding 1,000,000 and used 250,000 give available
    ''' 750,000. Each row is committed right after it is fixed.
    ''' </summary>
    Private Sub _2012_11_08(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal currentDBVersion As Version)
        If currentDBVersion < New Version("12.1.7.1002") Then
            Dim l_ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace
            l_ObjectSpace = ObjectSpace
            Dim s_APCSheetByProducts As XPCollection(Of APCSheetByProducts)
            ' The criterion is evaluated in the database, so only rows where the equation fails
            ' are loaded. After the fix, a rerun selects none.
            s_APCSheetByProducts = New XPCollection(Of APCSheetByProducts)(l_ObjectSpace.Session, CriteriaOperator.Parse("FundingAmountHUF-FundingAmountUsedHUF<>FundingAmountAvailableHUF"))
            For Each i_APCSheetByProducts As APCSheetByProducts In s_APCSheetByProducts
                i_APCSheetByProducts.FundingAmountAvailableHUF = i_APCSheetByProducts.FundingAmountHUF - i_APCSheetByProducts.FundingAmountUsedHUF
                l_ObjectSpace.CommitChanges()
            Next
        End If
    End Sub
    ''' <summary>
    ''' Runs only while the stored version is below "12.1.8.1036". GL documents
    ''' without ConnectInfo take their own DocumentNumber as ConnectInfo.
    ''' </summary>
    Private Sub _2013_04_17(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal currentDBVersion As Version)
        If currentDBVersion < New Version("12.1.8.1036") Then
            Dim l_ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace
            l_ObjectSpace = ObjectSpace
            Dim s_uow As New UnitOfWork(l_ObjectSpace.Session.DataLayer)

            Dim s_GLAccounts As XPCollection(Of GLAccounts)
            s_GLAccounts = New XPCollection(Of GLAccounts)(l_ObjectSpace.Session, CriteriaOperator.Parse("IsNull(ConnectInfo)=True or ConnectInfo=''"))
            For Each i_GLAccounts As GLAccounts In s_GLAccounts
                ' DocumentNumber becomes ConnectInfo. If DocumentNumber is empty as well, the
                ' document still matches the criterion on the next run while the gate holds.
                i_GLAccounts.ConnectInfo = i_GLAccounts.DocumentNumber
                i_GLAccounts.Save()

                ' ReconfigurePCI receives a separate UnitOfWork on the same data layer, not the
                ' object space session. It is passed the document's company, customer and partner
                ' type, together with the ConnectInfo just copied.
                GLFunctions.ReconfigurePCI(s_uow, i_GLAccounts.CustomersFrom, i_GLAccounts.Customers, i_GLAccounts.PartnerType, i_GLAccounts.ConnectInfo)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Runs only while the stored version is below "12.1.8.1036". It aligns the
    ''' payment date of each GL document imported from a registry header with that header's
    ''' F_DatePayment.
    ''' </summary>
    Private Sub _2013_04_25(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal currentDBVersion As Version)
        If currentDBVersion < New Version("12.1.8.1036") Then
            Dim l_ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace
            l_ObjectSpace = ObjectSpace

            Dim s_GLAccounts As XPCollection(Of GLAccounts)
            ' GetDate drops the time part, so only a different calendar day selects a document. A
            ' DatePayment of 10:30 and an F_DatePayment of 00:00 on the same day do not qualify.
            s_GLAccounts = New XPCollection(Of GLAccounts)(l_ObjectSpace.Session, CriteriaOperator.Parse("IsNull(ImportedRegistryHeader)=False and GetDate(DatePayment)<>GetDate(ImportedRegistryHeader.F_DatePayment)"))
            For Each i_GLAccounts As GLAccounts In s_GLAccounts
                i_GLAccounts.DatePayment = i_GLAccounts.ImportedRegistryHeader.F_DatePayment

                Dim l_PCIGroup As PCIGroup
                ' The matching PCIGroup must have the same company, customer and ConnectInfo, and
                ' PartnerType 1. Its DatePayment_Account and that of each of its PCIDetail rows
                ' take the document's new payment date. A commit follows each document.
                l_PCIGroup = l_ObjectSpace.FindObject(Of PCIGroup)(CriteriaOperator.Parse("CustomersFrom=? and PartnerType=1 and Customers=? and ConnectInfo=?", i_GLAccounts.CustomersFrom, i_GLAccounts.Customers, i_GLAccounts.ConnectInfo))
                If Not l_PCIGroup Is Nothing Then
                    l_PCIGroup.DatePayment_Account = i_GLAccounts.DatePayment

                    Dim s_PCIDetail As XPCollection(Of PCIDetail)
                    s_PCIDetail = New XPCollection(Of PCIDetail)(l_ObjectSpace.Session, CriteriaOperator.Parse("PCIGroup=?", l_PCIGroup))
                    For Each i_PCIDetail As PCIDetail In s_PCIDetail
                        ' Details take the group's value after it has been updated, so the group
                        ' and its details end with the same date.
                        i_PCIDetail.DatePayment_Account = l_PCIGroup.DatePayment_Account
                    Next
                End If

                l_ObjectSpace.CommitChanges()
            Next
        End If
    End Sub
    ''' <summary>
    ''' Runs only while the stored version is below "12.2.11.1001". Factored
    ''' invoices that were sent but have no InvoiceFactoringBank are grouped into one bank
    ''' record per Factoring_Send_Number. Send date and partner are taken from the first invoice
    ''' seen with that number.
    ''' </summary>
    Private Sub _2013_07_23(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal currentDBVersion As Version)
        If currentDBVersion < New Version("12.2.11.1001") Then
            Dim l_ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace
            l_ObjectSpace = ObjectSpace

            Dim s_InvoiceHeader As XPCollection(Of InvoiceHeader)
            ' Only invoices marked as factoring are grouped, and only those already sent, with a
            ' non-empty send number and no bank record yet.
            s_InvoiceHeader = New XPCollection(Of InvoiceHeader)(l_ObjectSpace.Session, CriteriaOperator.Parse("IsFactoring=True and IsNull(InvoiceFactoringBank)=True and Factoring_Send_Number<>'' and Factoring_Send=True"))
            For Each i_InvoiceHeader As InvoiceHeader In s_InvoiceHeader

                Dim l_InvoiceFactoringBank As InvoiceFactoringBank
                ' Committing after each invoice stores a new bank record before the next lookup.
                ' Later invoices with the same send number then find it and join it instead of
                ' creating another.
                l_InvoiceFactoringBank = l_ObjectSpace.FindObject(Of InvoiceFactoringBank)(CriteriaOperator.Parse("Factoring_Send_Number=?", i_InvoiceHeader.Factoring_Send_Number))
                If l_InvoiceFactoringBank Is Nothing Then
                    l_InvoiceFactoringBank = l_ObjectSpace.CreateObject(Of InvoiceFactoringBank)
                    l_InvoiceFactoringBank.Factoring_Send_Number = i_InvoiceHeader.Factoring_Send_Number
                    ' Send date, customer and company come from the invoice that creates the
                    ' record. Later invoices with the same number only link to it, and their own
                    ' values are not compared.
                    l_InvoiceFactoringBank.Factoring_Send_Date = i_InvoiceHeader.Factoring_Send_Date
                    l_InvoiceFactoringBank.Customers = i_InvoiceHeader.Customers
                    l_InvoiceFactoringBank.CustomersFrom = i_InvoiceHeader.CustomersFrom
                End If
                i_InvoiceHeader.InvoiceFactoringBank = l_InvoiceFactoringBank
                l_ObjectSpace.CommitChanges()
            Next

        End If
    End Sub
    Private Sub _2013_07_23_1(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal currentDBVersion As Version)
        If currentDBVersion < New Version("12.2.11.1001") Then
            Dim l_ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace
            l_ObjectSpace = ObjectSpace

            Dim s_InvoiceFactoringBank As XPCollection(Of InvoiceFactoringBank)
            ' Each bank record with no FileData takes the signed factoring PDF of the first of its
            ' invoices that has one. Records whose invoices have none stay without file data. All
            ' changes are committed once at the end.
            s_InvoiceFactoringBank = New XPCollection(Of InvoiceFactoringBank)(l_ObjectSpace.Session, CriteriaOperator.Parse(" IsNull(FileData)=True"))
            For Each i_InvoiceFactoringBank As InvoiceFactoringBank In s_InvoiceFactoringBank
                For Each l_InvoiceHeader As InvoiceHeader In i_InvoiceFactoringBank.InvoiceHeader
                    If Not l_InvoiceHeader.Factoring_PDF_Signed Is Nothing Then
                        i_InvoiceFactoringBank.FileData = l_InvoiceHeader.Factoring_PDF_Signed
                        Exit For
                    End If
                Next
            Next
            l_ObjectSpace.CommitChanges()
        End If
    End Sub
    ''' <summary>
    ''' Runs only while the stored version is below "13.2.6.1001". GL rows with
    ''' PartnerType not -1 and no ConnectInfo inherit ConnectInfo from their header.
    ''' </summary>
    Private Sub _2014_02_14(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal currentDBVersion As Version)
        If currentDBVersion < New Version("13.2.6.1001") Then
            Dim l_ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace
            l_ObjectSpace = ObjectSpace

            Dim s_GLRows As XPCollection(Of GLRows)
            Dim l_GLRows As GLRows = Nothing
            Dim l_GLAccounts As GLAccounts = Nothing
            s_GLRows = New XPCollection(Of GLRows)(l_ObjectSpace.Session, CriteriaOperator.Parse("PartnerType<>-1 and (ConnectInfo='' or IsNull(ConnectInfo)=True)"))
            For Each l_GLRows In s_GLRows
                ' Only rows whose header is a GLAccounts are handled. A header with empty
                ' ConnectInfo leaves the row unchanged, so such rows are picked up again on a
                ' rerun while the gate still holds.
                If TypeOf l_GLRows.GLHeader Is GLAccounts Then
                    l_GLAccounts = TryCast(l_GLRows.GLHeader, GLAccounts)
                    If Not String.IsNullOrEmpty(l_GLAccounts.ConnectInfo) Then
                        ' No row is saved individually; the single commit after the loop writes
                        ' every changed row.
                        l_GLRows.ConnectInfo = l_GLAccounts.ConnectInfo
                    End If
                End If
            Next

            l_ObjectSpace.CommitChanges()
        End If
    End Sub
    ''' <summary>
    ''' Runs only while the stored version is below "13.2.6.1004".
    ''' </summary>
    Private Sub _2014_03_07(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal currentDBVersion As Version)
        If currentDBVersion < New Version("13.2.6.1004") Then
            Dim l_ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace
            l_ObjectSpace = ObjectSpace

            Dim s_NumberGeneratorSemafor As XPCollection(Of NumberGeneratorSemafor)
            s_NumberGeneratorSemafor = New XPCollection(Of NumberGeneratorSemafor)(l_ObjectSpace.Session)
            For Each i_NumberGeneratorSemafor As NumberGeneratorSemafor In s_NumberGeneratorSemafor
                ' Semaphores whose NewNumberPerMonth is already True are left alone, and every
                ' other one gets False written explicitly. The single commit after the loop stores
                ' all of them.
                If i_NumberGeneratorSemafor.NewNumberPerMonth = True Then

                Else
                    i_NumberGeneratorSemafor.NewNumberPerMonth = False
                End If
            Next

            l_ObjectSpace.CommitChanges()
        End If
    End Sub
    ''' <summary>
    ''' Runs only while the stored version is below "15.1.8.1002". It sets
    ''' Parameter_10 to "-" on each product that a CustomersOrderPriority points to and that
    ''' lacks CustomersOrder01 or CustomersOrder02.
    ''' </summary>
    Private Sub _2016_01_28(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal currentDBVersion As Version)
        If currentDBVersion < New Version("15.1.8.1002") Then
            Dim l_ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace
            l_ObjectSpace = ObjectSpace

            Dim s_CustomersOrderPriority As XPCollection(Of CustomersOrderPriority)
            s_CustomersOrderPriority = New XPCollection(Of CustomersOrderPriority)(l_ObjectSpace.Session, CriteriaOperator.Parse("IsNull(Products.CustomersOrder01)=True or IsNull(Products.CustomersOrder02)=True"))
            For Each i_CustomersOrderPriority As CustomersOrderPriority In s_CustomersOrderPriority
                ' The criterion's paths go through Products, so a priority record without a
                ' product can also match. This check skips those before Parameter_10 is written.
                If Not i_CustomersOrderPriority.Products Is Nothing Then
                    ' A product referenced by several priority records receives the same value
                    ' once per record.
                    i_CustomersOrderPriority.Products.Parameter_10 = "-"
                End If
            Next

            l_ObjectSpace.CommitChanges()
        End If
    End Sub
    Private Sub ExecuteSQLCommands(ByVal _FileName As String)
    End Sub
    ''' <summary>
    ''' Seeds storage-related defaults for the first company found: a storage with four number
    ''' generators, incoming-order parameters, incoming-offer and outgoing-offer parameters, and
    ''' outgoing and incoming delivery-note types. Each block is guarded by whether any record of
    ''' its own type exists. A database missing only some of them therefore gets just those.
    ''' Generator groups are created unsaved and stay pending until the object space is committed.
    ''' </summary>
    Private Sub SetDefaultStorage(ByVal _ocur As DevExpress.ExpressApp.Xpo.XPObjectSpace)

        Dim l_CustomersFrom As CustomersFrom
        l_CustomersFrom = _ocur.FindObject(Of CustomersFrom)(CriteriaOperator.Parse("Oid=Oid"))
        ' Without a company there is nothing to attach the storage or parameters to, so the method
        ' ends before creating anything.
        If l_CustomersFrom Is Nothing Then
            Exit Sub
        End If

        Dim i_Storage As Storage
        i_Storage = _ocur.FindObject(Of Storage)(CriteriaOperator.Parse("Oid=Oid"))
        ' A storage is created only when the Storage table is empty. An existing storage is not
        ' given any generators it lacks.
        If i_Storage Is Nothing Then
            Dim l_NumberGeneratorGroups As NumberGeneratorGroups
            l_NumberGeneratorGroups = _ocur.FindObject(Of NumberGeneratorGroups)(CriteriaOperator.Parse("ShortName='Raktári sorszámok'"))
            If l_NumberGeneratorGroups Is Nothing Then
                l_NumberGeneratorGroups = _ocur.CreateObject(Of NumberGeneratorGroups)()
                l_NumberGeneratorGroups.Description = "Raktári sorszámok"
                l_NumberGeneratorGroups.ShortName = "Raktári sorszámok"
            End If

            i_Storage = _ocur.CreateObject(Of Storage)()
            ' The storage's address is the company's Address1 value.
            i_Storage.Address = l_CustomersFrom.Address1
            i_Storage.CustomersFrom = l_CustomersFrom
            i_Storage.Description = "1. Raktár"

            ' The variable is declared As Object, so the With block's assignments are late-bound:
            ' they compile without type checks, and a misspelled member fails only at run time.
            ' Every generator in this method shares one layout. It has a four-digit serial on the
            ' right starting at 1, a two-digit year, a yearly restart and '-' as prefix tag and
            ' suffix.
            Dim l_NumberGenerator As Object

            l_NumberGenerator = _ocur.CreateObject(Of NumberGenerator)()
            With l_NumberGenerator
                .MonthAfterYear = False
                .NewNumberPerYear = True
                .NumberGeneratorGroups = l_NumberGeneratorGroups
                .PrefixString = "BETÁR-1"
                .PrefixTag = "-"
                .SerialNumber = 1
                .SerialNumberDigit = 4
                .SerialNumberPlace = ePlace.Right
                .ShortName = "Betárolás 1. raktár"
                .SuffixString = "-"
                .SuffixTag = ""
                .YearFormat = eYearFormat.YearTwoDigit
            End With
            ' The storage gets four separate generators for its NumberGeneratorIn,
            ' NumberGeneratorInS, NumberGeneratorOut and NumberGeneratorOutS slots, told apart by
            ' the prefixes BETÁR-1, BETÁR-1-S, KITÁR-1 and KITÁR-1-S.
            i_Storage.NumberGeneratorIn = l_NumberGenerator

            l_NumberGenerator = _ocur.CreateObject(Of NumberGenerator)()
            With l_NumberGenerator
                .MonthAfterYear = False
                .NewNumberPerYear = True
                .NumberGeneratorGroups = l_NumberGeneratorGroups
                .PrefixString = "BETÁR-1-S"
                .PrefixTag = "-"
                .SerialNumber = 1
                .SerialNumberDigit = 4
                .SerialNumberPlace = ePlace.Right
                .ShortName = "Betárolás 1. raktár stornó"
                .SuffixString = "-"
                .SuffixTag = ""
                .YearFormat = eYearFormat.YearTwoDigit
            End With
            i_Storage.NumberGeneratorInS = l_NumberGenerator

            l_NumberGenerator = _ocur.CreateObject(Of NumberGenerator)()
            With l_NumberGenerator
                .MonthAfterYear = False
                .NewNumberPerYear = True
                .NumberGeneratorGroups = l_NumberGeneratorGroups
                .PrefixString = "KITÁR-1"
                .PrefixTag = "-"
                .SerialNumber = 1
                .SerialNumberDigit = 4
                .SerialNumberPlace = ePlace.Right
                .ShortName = "Kitárolás 1. raktár"
                .SuffixString = "-"
                .SuffixTag = ""
                .YearFormat = eYearFormat.YearTwoDigit
            End With
            i_Storage.NumberGeneratorOut = l_NumberGenerator

            l_NumberGenerator = _ocur.CreateObject(Of NumberGenerator)()
            With l_NumberGenerator
                .MonthAfterYear = False
                .NewNumberPerYear = True
                .NumberGeneratorGroups = l_NumberGeneratorGroups
                .PrefixString = "KITÁR-1-S"
                .PrefixTag = "-"
                .SerialNumber = 1
                .SerialNumberDigit = 4
                .SerialNumberPlace = ePlace.Right
                .ShortName = "Kitárolás 1. raktár stornó"
                .SuffixString = "-"
                .SuffixTag = ""
                .YearFormat = eYearFormat.YearTwoDigit
            End With
            i_Storage.NumberGeneratorOutS = l_NumberGenerator

            i_Storage.ShortName = "1. Raktár"
            ' Only the storage is saved explicitly; its generators and the group remain pending
            ' until a commit.
            i_Storage.Save()
        End If

        Dim i_OrderInParameters As OrderInParameters
        i_OrderInParameters = _ocur.FindObject(Of OrderInParameters)(CriteriaOperator.Parse("Oid=Oid"))
        ' Incoming-order parameters get a new StorageMoveType of type Sales and two generators:
        ' V-REND for orders and V-REND-IG for acknowledgements. They also get the HUF currency. If
        ' HUF is missing, CurrencyName stays Nothing, which is why the currencies are seeded
        ' before this method runs.
        If i_OrderInParameters Is Nothing Then
            'Bejövő megrendelés típusának meghatározása
            Dim l_StorageMoveType As StorageMoveType
            l_StorageMoveType = _ocur.CreateObject(Of StorageMoveType)()
            l_StorageMoveType.MoveType = eMoveType.Sales
            'Sorszámgenerátor meghatározása

            Dim l_NumberGeneratorGroups As NumberGeneratorGroups
            l_NumberGeneratorGroups = _ocur.FindObject(Of NumberGeneratorGroups)(CriteriaOperator.Parse("ShortName='Rendelési sorszámok'"))
            If l_NumberGeneratorGroups Is Nothing Then
                l_NumberGeneratorGroups = _ocur.CreateObject(Of NumberGeneratorGroups)()
                l_NumberGeneratorGroups.Description = "Rendelési sorszámok"
                l_NumberGeneratorGroups.ShortName = "Rendelési sorszámok"
            End If

            Dim l_NumberGenertor As Object
            l_NumberGenertor = _ocur.CreateObject(Of NumberGenerator)()
            With l_NumberGenertor
                .MonthAfterYear = False
                .NewNumberPerYear = True
                .NumberGeneratorGroups = l_NumberGeneratorGroups
                .PrefixString = "V-REND"
                .PrefixTag = "-"
                .SerialNumber = 1
                .SerialNumberDigit = 4
                .SerialNumberPlace = ePlace.Right
                .ShortName = "Vevői rendelés"
                .SuffixString = "-"
                .SuffixTag = ""
                .YearFormat = eYearFormat.YearTwoDigit
            End With


            i_OrderInParameters = _ocur.CreateObject(Of OrderInParameters)()
            i_OrderInParameters.CustomersFrom = l_CustomersFrom
            i_OrderInParameters.CurrencyName = _ocur.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            i_OrderInParameters.Description = "Bejövő megrendelés HUF paraméter"
            i_OrderInParameters.ShortName = "Bejövő megrendelés HUF paraméter"
            i_OrderInParameters.NumberGenerator = l_NumberGenertor

            l_NumberGenertor = _ocur.CreateObject(Of NumberGenerator)()
            With l_NumberGenertor
                .MonthAfterYear = False
                .NewNumberPerYear = True
                .NumberGeneratorGroups = l_NumberGeneratorGroups
                .PrefixString = "V-REND-IG"
                .PrefixTag = "-"
                .SerialNumber = 1
                .SerialNumberDigit = 4
                .SerialNumberPlace = ePlace.Right
                .ShortName = "Vevői rendelés visszaigazolása"
                .SuffixString = "-"
                .SuffixTag = ""
                .YearFormat = eYearFormat.YearTwoDigit
            End With

            i_OrderInParameters.NumberGeneratorAcknowledgement = l_NumberGenertor
            i_OrderInParameters.StorageMoveType = l_StorageMoveType

            i_OrderInParameters.Save()
        End If

        Dim l_OfferInParameters As OfferInParameters
        l_OfferInParameters = _ocur.FindObject(Of OfferInParameters)(CriteriaOperator.Parse("Oid=Oid"))
        ' Incoming and outgoing offer parameters each look up the 'Ajánlati sorszámok' group by
        ' name and create it if it is absent. They differ only in prefix (AJ-BE and AJ-KI) and in
        ' their labels.
        If l_OfferInParameters Is Nothing Then
            Dim l_NumberGeneratorGroups As NumberGeneratorGroups
            l_NumberGeneratorGroups = _ocur.FindObject(Of NumberGeneratorGroups)(CriteriaOperator.Parse("ShortName='Ajánlati sorszámok'"))
            If l_NumberGeneratorGroups Is Nothing Then
                l_NumberGeneratorGroups = _ocur.CreateObject(Of NumberGeneratorGroups)()
                l_NumberGeneratorGroups.Description = "Ajánlati sorszámok"
                l_NumberGeneratorGroups.ShortName = "Ajánlati sorszámok"
            End If


            Dim l_NumberGenertor As Object
            l_NumberGenertor = _ocur.CreateObject(Of NumberGenerator)()
            With l_NumberGenertor
                .MonthAfterYear = False
                .NewNumberPerYear = True
                .NumberGeneratorGroups = l_NumberGeneratorGroups
                .PrefixString = "AJ-BE"
                .PrefixTag = "-"
                .SerialNumber = 1
                .SerialNumberDigit = 4
                .SerialNumberPlace = ePlace.Right
                .ShortName = "Bejövő ajánlat"
                .SuffixString = "-"
                .SuffixTag = ""
                .YearFormat = eYearFormat.YearTwoDigit
            End With

            l_OfferInParameters = _ocur.CreateObject(Of OfferInParameters)()
            l_OfferInParameters.CustomersFrom = l_CustomersFrom
            l_OfferInParameters.Description = "Bejövő ajánlat paraméter"
            l_OfferInParameters.ShortName = "Bejövő ajánlat paraméter"
            l_OfferInParameters.NumberGenerator = l_NumberGenertor
            l_OfferInParameters.Save()

        End If

        Dim l_OfferOutParameters As OfferOutParameters
        l_OfferOutParameters = _ocur.FindObject(Of OfferOutParameters)(CriteriaOperator.Parse("Oid=Oid"))
        If l_OfferOutParameters Is Nothing Then
            Dim l_NumberGeneratorGroups As NumberGeneratorGroups
            l_NumberGeneratorGroups = _ocur.FindObject(Of NumberGeneratorGroups)(CriteriaOperator.Parse("ShortName='Ajánlati sorszámok'"))
            If l_NumberGeneratorGroups Is Nothing Then
                l_NumberGeneratorGroups = _ocur.CreateObject(Of NumberGeneratorGroups)()
                l_NumberGeneratorGroups.Description = "Ajánlati sorszámok"
                l_NumberGeneratorGroups.ShortName = "Ajánlati sorszámok"
            End If

            Dim l_NumberGenertor As Object
            l_NumberGenertor = _ocur.CreateObject(Of NumberGenerator)()
            With l_NumberGenertor
                .MonthAfterYear = False
                .NewNumberPerYear = True
                .NumberGeneratorGroups = l_NumberGeneratorGroups
                .PrefixString = "AJ-KI"
                .PrefixTag = "-"
                .SerialNumber = 1
                .SerialNumberDigit = 4
                .SerialNumberPlace = ePlace.Right
                .ShortName = "Kimenő ajánlat"
                .SuffixString = "-"
                .SuffixTag = ""
                .YearFormat = eYearFormat.YearTwoDigit
            End With

            l_OfferOutParameters = _ocur.CreateObject(Of OfferOutParameters)
            l_OfferOutParameters.CustomersFrom = l_CustomersFrom
            l_OfferOutParameters.Description = "Kimenő ajánlat paraméter"
            l_OfferOutParameters.ShortName = "Kimenő ajánlat paraméter"
            l_OfferOutParameters.NumberGenerator = l_NumberGenertor
            l_OfferOutParameters.Save()

        End If

        Dim l_DeliveryNoteType As DeliveryNoteOutType
        l_DeliveryNoteType = _ocur.FindObject(Of DeliveryNoteOutType)(CriteriaOperator.Parse("Oid=Oid"))
        ' The outgoing delivery-note type uses export mode eInternalwithVAT with IsPrice True. The
        ' incoming type below uses import mode eInternalwithVAT with IsPrice False. Both draw
        ' numbers from the 'Szállítólevél sorszámok' group, with the prefixes V-SZÁLL and S-SZÁLL.
        If l_DeliveryNoteType Is Nothing Then
            l_DeliveryNoteType = _ocur.CreateObject(Of DeliveryNoteOutType)()
            l_DeliveryNoteType.Description = "Vevői szállítólevél"
            l_DeliveryNoteType.ExportMode = eExportMode.eInternalwithVAT
            l_DeliveryNoteType.IsPrice = True

            Dim l_NumberGeneratorGroups As NumberGeneratorGroups
            l_NumberGeneratorGroups = _ocur.FindObject(Of NumberGeneratorGroups)(CriteriaOperator.Parse("ShortName='Szállítólevél sorszámok'"))
            If l_NumberGeneratorGroups Is Nothing Then
                l_NumberGeneratorGroups = _ocur.CreateObject(Of NumberGeneratorGroups)()
                l_NumberGeneratorGroups.Description = "Szállítólevél sorszámok"
                l_NumberGeneratorGroups.ShortName = "Szállítólevél sorszámok"
            End If


            Dim l_NumberGenertor As Object
            l_NumberGenertor = _ocur.CreateObject(Of NumberGenerator)()
            With l_NumberGenertor
                .MonthAfterYear = False
                .NewNumberPerYear = True
                .NumberGeneratorGroups = l_NumberGeneratorGroups
                .PrefixString = "V-SZÁLL"
                .PrefixTag = "-"
                .SerialNumber = 1
                .SerialNumberDigit = 4
                .SerialNumberPlace = ePlace.Right
                .ShortName = "Vevői szállítólevél"
                .SuffixString = "-"
                .SuffixTag = ""
                .YearFormat = eYearFormat.YearTwoDigit
            End With

            l_DeliveryNoteType.NumberGenerator = l_NumberGenertor
            l_DeliveryNoteType.ShortName = "Vevői szállítólevél"
            l_DeliveryNoteType.Save()

        End If

        Dim l_DeliveryNoteTypeIn As DeliveryNoteInType
        l_DeliveryNoteTypeIn = _ocur.FindObject(Of DeliveryNoteInType)(CriteriaOperator.Parse("Oid=Oid"))
        If l_DeliveryNoteTypeIn Is Nothing Then
            l_DeliveryNoteTypeIn = _ocur.CreateObject(Of DeliveryNoteInType)()
            l_DeliveryNoteTypeIn.Description = "Szállítói szállítólevél"
            l_DeliveryNoteTypeIn.ImportMode = eImportMode.eInternalwithVAT
            l_DeliveryNoteTypeIn.IsPrice = False

            Dim l_NumberGeneratorGroups As NumberGeneratorGroups
            l_NumberGeneratorGroups = _ocur.FindObject(Of NumberGeneratorGroups)(CriteriaOperator.Parse("ShortName='Szállítólevél sorszámok'"))
            If l_NumberGeneratorGroups Is Nothing Then
                l_NumberGeneratorGroups = _ocur.CreateObject(Of NumberGeneratorGroups)()
                l_NumberGeneratorGroups.Description = "Szállítólevél sorszámok"
                l_NumberGeneratorGroups.ShortName = "Szállítólevél sorszámok"
            End If


            Dim l_NumberGenertor As Object
            l_NumberGenertor = _ocur.CreateObject(Of NumberGenerator)()
            With l_NumberGenertor
                .MonthAfterYear = False
                .NewNumberPerYear = True
                .NumberGeneratorGroups = l_NumberGeneratorGroups
                .PrefixString = "S-SZÁLL"
                .PrefixTag = "-"
                .SerialNumber = 1
                .SerialNumberDigit = 4
                .SerialNumberPlace = ePlace.Right
                .ShortName = "Szállítói szállítólevél"
                .SuffixString = "-"
                .SuffixTag = ""
                .YearFormat = eYearFormat.YearTwoDigit
            End With

            l_DeliveryNoteTypeIn.NumberGenerator = l_NumberGenertor
            l_DeliveryNoteTypeIn.ShortName = "Szállítói szállítólevél"
            l_DeliveryNoteTypeIn.Save()

        End If

    End Sub
    ''' <summary>
    ''' Seeds two document-registration workflows for the first company, but only when no
    ''' WorkflowSystem exists at all. Each workflow gets a registry type that binds it to a new
    ''' number generator in the 'Iktatórendszer' group, plus three steps with StepIndex 1 to 3. The
    ''' workflows and steps are saved. The generators and registry types are not saved explicitly
    ''' and remain pending in the object space.
    ''' </summary>
    Private Sub SetWorkflow(ByVal _ocur As DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim l_CustomersFrom As CustomersFrom
        l_CustomersFrom = _ocur.FindObject(Of CustomersFrom)(CriteriaOperator.Parse("Oid=Oid"))
        If l_CustomersFrom Is Nothing Then
            Exit Sub
        End If
        Dim i_WorkflowSystemSteps As WorkflowSystemSteps
        Dim i_RegistryType As RegistryType
        i_RegistryType = _ocur.FindObject(Of RegistryType)(CriteriaOperator.Parse("Oid=Oid"))
        Dim i_WorkflowSystem As WorkflowSystem
        i_WorkflowSystem = _ocur.FindObject(Of WorkflowSystem)(CriteriaOperator.Parse("Oid=Oid"))
        Dim i_NumberGeneratorGroups As NumberGeneratorGroups
        Dim i_NumberGenerator As NumberGenerator

        ' A single existing workflow of any kind skips this whole block, including the lookup or
        ' creation of the generator group.
        If i_WorkflowSystem Is Nothing Then
            'Számla iktatási folyamat létrehozása
            i_WorkflowSystem = _ocur.CreateObject(Of WorkflowSystem)()
            i_WorkflowSystem.CustomersFrom = l_CustomersFrom
            i_WorkflowSystem.Description = "Szállítói számla iktatása"
            i_WorkflowSystem.PartnerType = ePartnerType.ePayabels
            i_WorkflowSystem.ShortName = "Szállítói számla iktatása"
            i_WorkflowSystem.Save()

            'Számla iktatási sorszámgenerátor létrehozása
            i_NumberGeneratorGroups = _ocur.FindObject(Of NumberGeneratorGroups)(CriteriaOperator.Parse("ShortName='Iktatórendszer'"))
            If i_NumberGeneratorGroups Is Nothing Then
                i_NumberGeneratorGroups = _ocur.CreateObject(Of NumberGeneratorGroups)()
                i_NumberGeneratorGroups.Description = "Iktatórendszer"
                i_NumberGeneratorGroups.ShortName = "Iktatórendszer"
            End If
            i_NumberGenerator = _ocur.CreateObject(Of NumberGenerator)()
            With i_NumberGenerator
                .MonthAfterYear = False
                .NewNumberPerYear = True
                .NumberGeneratorGroups = i_NumberGeneratorGroups
                .PrefixString = "BSZ"
                .PrefixTag = "-"
                .SerialNumber = 1
                .SerialNumberDigit = 4
                .SerialNumberPlace = ePlace.Right
                .ShortName = "Bejövő számla iktatási sorszáma"
                .SuffixString = "-"
                .SuffixTag = ""
                .YearFormat = eYearFormat.YearTwoDigit
            End With

            'Számla iktatása folyamatához tartozó iratszámok
            i_RegistryType = _ocur.CreateObject(Of RegistryType)()
            i_RegistryType.CustomersFrom = l_CustomersFrom
            i_RegistryType.NumberGenerator = i_NumberGenerator
            i_RegistryType.RegistryCRMType = eRegistryCRMType.eNotSet
            i_RegistryType.RegistryDirection = eRegistryDirection.eInput
            ' This registry type has main type eAccount and direction eInput, and it links the
            ' invoice workflow. The workflow's steps check VAT first, then controlling, and the
            ' final step performs no check.
            i_RegistryType.RegistryMainType = eRegistryMainType.eAccount
            i_RegistryType.WorkflowSystem = i_WorkflowSystem
            i_RegistryType.ShortName = "Bejövő számla iktatása"

            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "1. Számla iktatása + ÁFA"
                .StepFinancialType = eStepFinancialType.eCheckVAT
                .StepIndex = 1
                .TaskDescription = "Szállítói számla iktatása + ÁFA bontása"
                .Save()
            End With
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "2. Számla igazolása"
                .StepFinancialType = eStepFinancialType.eCheckControlling
                .StepIndex = 2
                .TaskDescription = "Szállítói számla igazolása"
                .Save()
            End With
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "3. Számla könyvelése"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 3
                .TaskDescription = "Szállítói számla könyvelése"
                ' Only the third step of this workflow carries IsLastStep and IsReadyForImport.
                .IsLastStep = True
                .IsReadyForImport = True
                .Save()
            End With

            'Bejövő postai folyamat létrehozása
            i_WorkflowSystem = _ocur.CreateObject(Of WorkflowSystem)()
            i_WorkflowSystem.CustomersFrom = l_CustomersFrom
            i_WorkflowSystem.Description = "Bejövő posta iktatása"
            i_WorkflowSystem.PartnerType = ePartnerType.ePayabels
            i_WorkflowSystem.ShortName = "Bejövő posta iktatása"
            i_WorkflowSystem.Save()

            i_NumberGenerator = _ocur.CreateObject(Of NumberGenerator)()
            With i_NumberGenerator
                .MonthAfterYear = False
                .NewNumberPerYear = True
                .NumberGeneratorGroups = i_NumberGeneratorGroups
                .PrefixString = "BL"
                .PrefixTag = "-"
                .SerialNumber = 1
                .SerialNumberDigit = 4
                .SerialNumberPlace = ePlace.Right
                .ShortName = "Bejövő posta iktatása"
                .SuffixString = "-"
                .SuffixTag = ""
                .YearFormat = eYearFormat.YearTwoDigit
            End With

            'Bejöv posta iktatása folyamathoz tartozó iratszámok
            i_RegistryType = _ocur.CreateObject(Of RegistryType)()
            i_RegistryType.CustomersFrom = l_CustomersFrom
            i_RegistryType.NumberGenerator = i_NumberGenerator
            i_RegistryType.RegistryCRMType = eRegistryCRMType.eNotSet
            i_RegistryType.RegistryDirection = eRegistryDirection.eInput
            ' The mail registry type uses main type eOther and the 'Iktatórendszer' group resolved
            ' above. None of its three steps performs a financial check, and again only the third
            ' is flagged last and ready for import.
            i_RegistryType.RegistryMainType = eRegistryMainType.eOther
            i_RegistryType.WorkflowSystem = i_WorkflowSystem
            i_RegistryType.ShortName = "Bejövő posta iktatása"

            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "1. Postabontás + iktatás"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 1
                .TaskDescription = "Postabontás + iktatás"
                .Save()
            End With
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "2. Felelős áttekintése"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 2
                .TaskDescription = "Felelős áttekintése"
                .Save()
            End With
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "3. Irattározva"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 3
                .TaskDescription = "Irattározva"
                .IsLastStep = True
                .IsReadyForImport = True
                .Save()
            End With
        End If
    End Sub
    ''' <summary>
    ''' Gives every company that has no FixedAssetsNGParameters one such record with six generators
    ''' in the 'Tárgyieszköz sorszámok' group. They fill the Activation, Decrepation, Disposal,
    ''' Sold, InventoryShortage and UniqueObjects slots. All six use a four-digit serial, a
    ''' two-digit year, a yearly restart and '-' tags, and differ only in ShortName and prefix.
    ''' Unlike the storage and workflow helpers, this one needs no company to exist; with none, only
    ''' the group is created.
    ''' </summary>
    Private Sub SetDefaultfixedAssets(ByVal ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim s_CustomersFrom As New XPCollection(Of CustomersFrom)(ObjectSpace.Session)
        Dim l_NumberGenerator As NumberGenerator

        Dim l_NumberGeneratorGroups As NumberGeneratorGroups = ObjectSpace.FindObject(Of NumberGeneratorGroups)(CriteriaOperator.Parse("ShortName='Tárgyieszköz sorszámok'"))
        If l_NumberGeneratorGroups Is Nothing Then
            l_NumberGeneratorGroups = ObjectSpace.CreateObject(Of NumberGeneratorGroups)()
            l_NumberGeneratorGroups.ShortName = "Tárgyieszköz sorszámok"
            l_NumberGeneratorGroups.Description = "Tárgyieszköz sorszámok"
            l_NumberGeneratorGroups.Save()
        End If
        ' A company gets parameters only if no FixedAssetsNGParameters record points at it, so a
        ' rerun does not add a second set.
        For Each i_CustomersFrom As CustomersFrom In s_CustomersFrom

            Dim l_FixedAssetsNGParameters As FixedAssetsNGParameters
            l_FixedAssetsNGParameters = ObjectSpace.FindObject(Of FixedAssetsNGParameters)(CriteriaOperator.Parse("CustomersFrom=?", i_CustomersFrom))

            If l_FixedAssetsNGParameters Is Nothing Then

                l_FixedAssetsNGParameters = ObjectSpace.CreateObject(Of FixedAssetsNGParameters)()
                l_FixedAssetsNGParameters.CustomersFrom = i_CustomersFrom

                l_NumberGenerator = ObjectSpace.CreateObject(Of NumberGenerator)()
                l_NumberGenerator.NumberGeneratorGroups = l_NumberGeneratorGroups
                l_NumberGenerator.ShortName = "Aktiválás"
                l_NumberGenerator.PrefixString = "TE-AKT"
                l_NumberGenerator.PrefixTag = "-"
                l_NumberGenerator.SuffixString = "-"
                l_NumberGenerator.NewNumberPerYear = True
                l_NumberGenerator.YearFormat = eYearFormat.YearTwoDigit
                l_NumberGenerator.SerialNumberDigit = 4
                l_NumberGenerator.SerialNumberPlace = ePlace.Right
                l_NumberGenerator.Save()
                l_FixedAssetsNGParameters.NumberGenerator_Activation = l_NumberGenerator

                l_NumberGenerator = ObjectSpace.CreateObject(Of NumberGenerator)()
                l_NumberGenerator.NumberGeneratorGroups = l_NumberGeneratorGroups
                l_NumberGenerator.ShortName = "Értékcsökkenés"
                l_NumberGenerator.PrefixString = "TE-ÉCS"
                l_NumberGenerator.PrefixTag = "-"
                l_NumberGenerator.SuffixString = "-"
                l_NumberGenerator.NewNumberPerYear = True
                l_NumberGenerator.YearFormat = eYearFormat.YearTwoDigit
                l_NumberGenerator.SerialNumberDigit = 4
                l_NumberGenerator.SerialNumberPlace = ePlace.Right
                l_NumberGenerator.Save()
                l_FixedAssetsNGParameters.NumberGenerator_Decrepation = l_NumberGenerator

                l_NumberGenerator = ObjectSpace.CreateObject(Of NumberGenerator)()
                l_NumberGenerator.NumberGeneratorGroups = l_NumberGeneratorGroups
                l_NumberGenerator.ShortName = "Kivezetés selejtezés"
                l_NumberGenerator.PrefixString = "TE-SEL"
                l_NumberGenerator.PrefixTag = "-"
                l_NumberGenerator.SuffixString = "-"
                l_NumberGenerator.NewNumberPerYear = True
                l_NumberGenerator.YearFormat = eYearFormat.YearTwoDigit
                l_NumberGenerator.SerialNumberDigit = 4
                l_NumberGenerator.SerialNumberPlace = ePlace.Right
                l_NumberGenerator.Save()
                l_FixedAssetsNGParameters.NumberGenerator_Disposal = l_NumberGenerator

                l_NumberGenerator = ObjectSpace.CreateObject(Of NumberGenerator)()
                l_NumberGenerator.NumberGeneratorGroups = l_NumberGeneratorGroups
                l_NumberGenerator.ShortName = "Kivezetés értékesítés"
                l_NumberGenerator.PrefixString = "TE-ÉRT"
                l_NumberGenerator.PrefixTag = "-"
                l_NumberGenerator.SuffixString = "-"
                l_NumberGenerator.NewNumberPerYear = True
                l_NumberGenerator.YearFormat = eYearFormat.YearTwoDigit
                l_NumberGenerator.SerialNumberDigit = 4
                l_NumberGenerator.SerialNumberPlace = ePlace.Right
                l_NumberGenerator.Save()
                l_FixedAssetsNGParameters.NumberGenerator_Sold = l_NumberGenerator

                l_NumberGenerator = ObjectSpace.CreateObject(Of NumberGenerator)()
                l_NumberGenerator.NumberGeneratorGroups = l_NumberGeneratorGroups
                l_NumberGenerator.ShortName = "Kivezetés leltárhiány"
                l_NumberGenerator.PrefixString = "TE-LEH"
                l_NumberGenerator.PrefixTag = "-"
                l_NumberGenerator.SuffixString = "-"
                l_NumberGenerator.NewNumberPerYear = True
                l_NumberGenerator.YearFormat = eYearFormat.YearTwoDigit
                l_NumberGenerator.SerialNumberDigit = 4
                l_NumberGenerator.SerialNumberPlace = ePlace.Right
                l_NumberGenerator.Save()
                l_FixedAssetsNGParameters.NumberGenerator_InventoryShortage = l_NumberGenerator

                l_NumberGenerator = ObjectSpace.CreateObject(Of NumberGenerator)()
                l_NumberGenerator.NumberGeneratorGroups = l_NumberGeneratorGroups
                l_NumberGenerator.ShortName = "Tárgyieszközök"
                l_NumberGenerator.PrefixString = "TE"
                l_NumberGenerator.PrefixTag = "-"
                l_NumberGenerator.SuffixString = "-"
                l_NumberGenerator.NewNumberPerYear = True
                l_NumberGenerator.YearFormat = eYearFormat.YearTwoDigit
                l_NumberGenerator.SerialNumberDigit = 4
                l_NumberGenerator.SerialNumberPlace = ePlace.Right
                l_NumberGenerator.Save()
                l_FixedAssetsNGParameters.NumberGenerator_UniqueObjects = l_NumberGenerator

                ' Each generator is saved as it is built, and the parameter record is saved last,
                ' after all six slots are filled.
                l_FixedAssetsNGParameters.Save()

            End If
        Next
    End Sub
    ''' <summary>
    ''' Seeds CRM reference lists and workflows for the first company. The workflow block is guarded
    ''' by whether any workflow has PartnerType stored as 0, not by the presence of the four
    ''' workflows it creates. Those four are for incoming offer requests, incoming offers, incoming
    ''' orders and incoming complaints. Each gets its own registry type with main type eCRM and
    ''' direction eInput, plus its own generator in the 'Iktatórendszer' group.
    ''' </summary>
    Private Sub SetCRM(ByVal _ocur As DevExpress.ExpressApp.Xpo.XPObjectSpace)


        Dim l_CustomersFrom As CustomersFrom
        l_CustomersFrom = _ocur.FindObject(Of CustomersFrom)(CriteriaOperator.Parse("Oid=Oid"))
        If l_CustomersFrom Is Nothing Then
            Exit Sub
        End If

        Dim i_Probability As CRM_Opportunities_Probability
        i_Probability = _ocur.FindObject(Of CRM_Opportunities_Probability)(CriteriaOperator.Parse("Oid=Oid"))
        ' Creates five probability stages, 0, 30, 50, 80 and 100, only when the table is empty.
        ' None is saved explicitly; they stay pending in the object space.
        If i_Probability Is Nothing Then
            i_Probability = _ocur.CreateObject(Of CRM_Opportunities_Probability)()
            i_Probability.Probability = 0
            i_Probability.ShortName = "Elvesztett"
            i_Probability = _ocur.CreateObject(Of CRM_Opportunities_Probability)()
            i_Probability.Probability = 30
            i_Probability.ShortName = "Árajánlatot kér"
            i_Probability = _ocur.CreateObject(Of CRM_Opportunities_Probability)()
            i_Probability.Probability = 50
            i_Probability.ShortName = "Árajánlat kiadva"
            i_Probability = _ocur.CreateObject(Of CRM_Opportunities_Probability)()
            i_Probability.Probability = 80
            i_Probability.ShortName = "Áralku"
            i_Probability = _ocur.CreateObject(Of CRM_Opportunities_Probability)()
            i_Probability.Probability = 100
            i_Probability.ShortName = "Megnyert"
        End If
        Dim i_CRM_FirstMeet As CRM_FirstMeet
        i_CRM_FirstMeet = _ocur.FindObject(Of CRM_FirstMeet)(CriteriaOperator.Parse("Oid=Oid"))
        ' Five first-meet sources are created only when the table is empty. Only the first,
        ' 'Meglévő ügyfelünk', is marked DefaultforBusiness, and none is saved explicitly.
        If i_CRM_FirstMeet Is Nothing Then
            i_CRM_FirstMeet = _ocur.CreateObject(Of CRM_FirstMeet)()
            i_CRM_FirstMeet.DefaultforBusiness = True
            i_CRM_FirstMeet.ShortName = "Meglévő ügyfelünk"
            i_CRM_FirstMeet = _ocur.CreateObject(Of CRM_FirstMeet)()
            i_CRM_FirstMeet.DefaultforBusiness = False
            i_CRM_FirstMeet.ShortName = "Direkt marketing"
            i_CRM_FirstMeet = _ocur.CreateObject(Of CRM_FirstMeet)()
            i_CRM_FirstMeet.DefaultforBusiness = False
            i_CRM_FirstMeet.ShortName = "Ügyfél ajánlás"
            i_CRM_FirstMeet = _ocur.CreateObject(Of CRM_FirstMeet)()
            i_CRM_FirstMeet.DefaultforBusiness = False
            i_CRM_FirstMeet.ShortName = "Kiállítás alatti ismerkedés"
            i_CRM_FirstMeet = _ocur.CreateObject(Of CRM_FirstMeet)()
            i_CRM_FirstMeet.DefaultforBusiness = False
            i_CRM_FirstMeet.ShortName = "Hirdetés, reklám, kampány"
        End If

        Dim i_WorkflowSystem As WorkflowSystem
        ' Whether the block below runs depends on any existing workflow with PartnerType 0, of any
        ' origin, not only on those this method would create.
        i_WorkflowSystem = _ocur.FindObject(Of WorkflowSystem)(CriteriaOperator.Parse("PartnerType=0"))
        Dim i_NumberGeneratorGroups As NumberGeneratorGroups
        Dim i_NumberGenerator As NumberGenerator
        Dim i_RegistryType As RegistryType
        Dim i_WorkflowSystemSteps As WorkflowSystemSteps
        If i_WorkflowSystem Is Nothing Then
            'Bejövő árajánlatkérés folyamat létrehozása
            i_NumberGeneratorGroups = _ocur.FindObject(Of NumberGeneratorGroups)(CriteriaOperator.Parse("ShortName='Iktatórendszer'"))
            If i_NumberGeneratorGroups Is Nothing Then
                i_NumberGeneratorGroups = _ocur.CreateObject(Of NumberGeneratorGroups)()
                i_NumberGeneratorGroups.Description = "Iktatórendszer"
                i_NumberGeneratorGroups.ShortName = "Iktatórendszer"
            End If

            i_WorkflowSystem = _ocur.CreateObject(Of WorkflowSystem)()
            i_WorkflowSystem.CustomersFrom = l_CustomersFrom
            i_WorkflowSystem.Description = "Bejövő árajánlat kérés"
            i_WorkflowSystem.PartnerType = ePartnerType.eReceivables
            i_WorkflowSystem.ShortName = "Bejövő árajánlat kérés"
            i_WorkflowSystem.Save()

            i_NumberGenerator = _ocur.CreateObject(Of NumberGenerator)()
            With i_NumberGenerator
                .MonthAfterYear = False
                .NewNumberPerYear = True
                .NumberGeneratorGroups = i_NumberGeneratorGroups
                .PrefixString = "B-AJK"
                .PrefixTag = "-"
                .SerialNumber = 1
                .SerialNumberDigit = 4
                .SerialNumberPlace = ePlace.Right
                .ShortName = "Bejövő ajánlat kérés iktatási sorszáma"
                .SuffixString = "-"
                .SuffixTag = ""
                .YearFormat = eYearFormat.YearTwoDigit
            End With

            i_RegistryType = _ocur.CreateObject(Of RegistryType)()
            i_RegistryType.CustomersFrom = l_CustomersFrom
            i_RegistryType.NumberGenerator = i_NumberGenerator
            i_RegistryType.RegistryCRMType = eRegistryCRMType.eOfferInAsk
            i_RegistryType.RegistryDirection = eRegistryDirection.eInput
            i_RegistryType.RegistryMainType = eRegistryMainType.eCRM
            i_RegistryType.WorkflowSystem = i_WorkflowSystem
            i_RegistryType.ShortName = "Bejövő ajánlat kérés"

            'Bejövő ajánlatkérés lépései
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            ' Steps of the offer-request workflow carry StepIndex 1, 2, 4, 5 and 6. Steps 5 and 6
            ' are both marked IsLastStep, so the workflow can finish at either one.
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "1. Ajánlatkérés iktatása"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 1
                .TaskDescription = "Ajánlatkérés iktatása"
                .Save()
            End With
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "2. Ajánlatkérés feldolgozása"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 2
                .TaskDescription = "Ajánlatkérés feldolgozása"
                .Save()
            End With
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "4. Ajánlat vezetői ellenőrzése"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 4
                .TaskDescription = "Ajánlat vezetői ellenőrzése"
                .Save()
            End With
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "5. Ajánlat kiadva"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 5
                .TaskDescription = "Ajánlat kiadva"
                .IsLastStep = True
                .Save()
            End With
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "6. Ajánlatkérés elvetése"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 6
                .TaskDescription = "Ajánlatkérés elvetése"
                .IsLastStep = True
                .Save()
            End With

            'Bejövő árajánlat folyamat létrehozása
            i_WorkflowSystem = _ocur.CreateObject(Of WorkflowSystem)()
            i_WorkflowSystem.CustomersFrom = l_CustomersFrom
            i_WorkflowSystem.Description = "Bejövő árajánlat"
            i_WorkflowSystem.PartnerType = ePartnerType.ePayabels
            i_WorkflowSystem.ShortName = "Bejövő árajánlat"
            i_WorkflowSystem.Save()

            i_NumberGenerator = _ocur.CreateObject(Of NumberGenerator)()
            With i_NumberGenerator
                .MonthAfterYear = False
                .NewNumberPerYear = True
                .NumberGeneratorGroups = i_NumberGeneratorGroups
                .PrefixString = "B-AJ"
                .PrefixTag = "-"
                .SerialNumber = 1
                .SerialNumberDigit = 4
                .SerialNumberPlace = ePlace.Right
                .ShortName = "Bejövő ajánlat iktatási sorszáma"
                .SuffixString = "-"
                .SuffixTag = ""
                .YearFormat = eYearFormat.YearTwoDigit
            End With

            i_RegistryType = _ocur.CreateObject(Of RegistryType)()
            i_RegistryType.CustomersFrom = l_CustomersFrom
            i_RegistryType.NumberGenerator = i_NumberGenerator
            i_RegistryType.RegistryCRMType = eRegistryCRMType.eOfferIn
            i_RegistryType.RegistryDirection = eRegistryDirection.eInput
            i_RegistryType.RegistryMainType = eRegistryMainType.eCRM
            i_RegistryType.WorkflowSystem = i_WorkflowSystem
            i_RegistryType.ShortName = "Bejövő ajánlat"

            'Bejövő árajánlat lépései
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "1. Ajánlat iktatása"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 1
                .TaskDescription = "Ajánlat iktatása"
                .Save()
            End With
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "2. Ajánlat feldolgozása"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 2
                .TaskDescription = "Ajánlatkérés feldolgozása"
                .Save()
            End With
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                ' The incoming-offer workflow likewise can finish at step 3 or step 4, both
                ' flagged IsLastStep.
                .ShortName = "3. Ajánlat elfogadása"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 3
                .TaskDescription = "Ajánlat elfogadása"
                .IsLastStep = True
                .Save()
            End With
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "4. Ajánlat elutasítása"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 4
                .TaskDescription = "Ajánlat elutasítása"
                .IsLastStep = True
                .Save()
            End With

            'Bejövő megrendelés folyamat létrehozása
            i_WorkflowSystem = _ocur.CreateObject(Of WorkflowSystem)()
            i_WorkflowSystem.CustomersFrom = l_CustomersFrom
            i_WorkflowSystem.Description = "Bejövő megrendelés"
            i_WorkflowSystem.PartnerType = ePartnerType.eReceivables
            i_WorkflowSystem.ShortName = "Bejövő megrendelés"
            i_WorkflowSystem.Save()

            i_NumberGenerator = _ocur.CreateObject(Of NumberGenerator)()
            With i_NumberGenerator
                .MonthAfterYear = False
                .NewNumberPerYear = True
                .NumberGeneratorGroups = i_NumberGeneratorGroups
                .PrefixString = "B-MR"
                .PrefixTag = "-"
                .SerialNumber = 1
                .SerialNumberDigit = 4
                .SerialNumberPlace = ePlace.Right
                .ShortName = "Bejövő megrendelés iktatási sorszáma"
                .SuffixString = "-"
                .SuffixTag = ""
                .YearFormat = eYearFormat.YearTwoDigit
            End With

            i_RegistryType = _ocur.CreateObject(Of RegistryType)()
            i_RegistryType.CustomersFrom = l_CustomersFrom
            i_RegistryType.NumberGenerator = i_NumberGenerator
            i_RegistryType.RegistryCRMType = eRegistryCRMType.eOrderIn
            i_RegistryType.RegistryDirection = eRegistryDirection.eInput
            i_RegistryType.RegistryMainType = eRegistryMainType.eCRM
            i_RegistryType.WorkflowSystem = i_WorkflowSystem
            i_RegistryType.ShortName = "Bejövő megrendelés"

            'Bejövő megrendelés lépései
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "1. Megrendelés iktatása"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 1
                .TaskDescription = "Megrendelés iktatása"
                .Save()
            End With
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "2. Megrendelés feldolgozása"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 2
                .TaskDescription = "Megrendelés feldolgozása"
                .Save()
            End With
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "3. Vezetői ellenőrzés"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 3
                .TaskDescription = "Vezetői ellenőrzés"
                .IsLastStep = True
                .Save()
            End With

            'Bejövő reklamáció folyamat létrehozása
            i_WorkflowSystem = _ocur.CreateObject(Of WorkflowSystem)()
            i_WorkflowSystem.CustomersFrom = l_CustomersFrom
            i_WorkflowSystem.Description = "Bejövő reklamáció"
            ' The complaint workflow uses PartnerType eNotSet. The order and offer-request
            ' workflows use eReceivables, and the incoming-offer workflow uses ePayabels.
            i_WorkflowSystem.PartnerType = ePartnerType.eNotSet
            i_WorkflowSystem.ShortName = "Bejövő reklamáció"
            i_WorkflowSystem.Save()

            i_NumberGenerator = _ocur.CreateObject(Of NumberGenerator)()
            With i_NumberGenerator
                .MonthAfterYear = False
                .NewNumberPerYear = True
                .NumberGeneratorGroups = i_NumberGeneratorGroups
                .PrefixString = "B-RK"
                .PrefixTag = "-"
                .SerialNumber = 1
                .SerialNumberDigit = 4
                .SerialNumberPlace = ePlace.Right
                .ShortName = "Bejövő reklamáció iktatási sorszáma"
                .SuffixString = "-"
                .SuffixTag = ""
                .YearFormat = eYearFormat.YearTwoDigit
            End With

            i_RegistryType = _ocur.CreateObject(Of RegistryType)()
            i_RegistryType.CustomersFrom = l_CustomersFrom
            i_RegistryType.NumberGenerator = i_NumberGenerator
            i_RegistryType.RegistryCRMType = eRegistryCRMType.eComplaintIn
            i_RegistryType.RegistryDirection = eRegistryDirection.eInput
            i_RegistryType.RegistryMainType = eRegistryMainType.eCRM
            i_RegistryType.WorkflowSystem = i_WorkflowSystem
            i_RegistryType.ShortName = "Bejövő reklamáció"

            'Bejövő reklamáció lépései
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "1. Reklamáció iktatása"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 1
                .TaskDescription = "Reklamáció iktatása"
                .Save()
            End With
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "2. Ügyintézés folyamatban"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 2
                .TaskDescription = "Ügyintézés folyamatban"
                .Save()
            End With
            i_WorkflowSystemSteps = _ocur.CreateObject(Of WorkflowSystemSteps)()
            With i_WorkflowSystemSteps
                .WorkflowSystem = i_WorkflowSystem
                .ShortName = "3. Reklamáció lezárása"
                .StepFinancialType = eStepFinancialType.eNoCheck
                .StepIndex = 3
                .TaskDescription = " Reklamáció lezárása"
                .IsLastStep = True
                .Save()
            End With
        End If
    End Sub
    ''' <summary>
    ''' Creates one ProductsGant per company through its XPO constructor on the object space's
    ''' session and saves it. Companies that already have one are left alone.
    ''' </summary>
    Private Sub ProductsGant(ByVal _ocur As DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim s_cf As New XPCollection(Of CustomersFrom)(_ocur.Session)
        For Each cf As CustomersFrom In s_cf
            Dim pg As ProductsGant
            pg = _ocur.FindObject(Of ProductsGant)(CriteriaOperator.Parse("CustomersFrom=?", cf))
            If pg Is Nothing Then
                pg = New ProductsGant(_ocur.Session)
                pg.CustomersFrom = cf
                pg.Save()
            End If
        Next
    End Sub
    ''' <summary>
    ''' For each address whose ZipPostal matches a ZIPHU record, City and StateProvince are
    ''' overwritten with that record's City and County. When several records match, FindObject
    ''' returns one of them. Addresses with no match are not touched.
    ''' </summary>
    Private Sub ZIPHUUpdate(ByVal _ocur As DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim s_address As New XPCollection(Of DevExpress.Persistent.BaseImpl.Address)(_ocur.Session)
        For Each i_address As DevExpress.Persistent.BaseImpl.Address In s_address
            Dim l_ZIPHU As ZIPHU

            l_ZIPHU = _ocur.FindObject(Of ZIPHU)(CriteriaOperator.Parse("Zip=?", i_address.ZipPostal))
            If Not l_ZIPHU Is Nothing Then
                i_address.City = l_ZIPHU.City
                i_address.StateProvince = l_ZIPHU.County
                i_address.Save()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Relinks stock-out storno data. Each inactive storno stock-out header with a ConnectInfo
    ''' cancels the header whose DocumentNumber equals that ConnectInfo, and that header is marked
    ''' storno, inactive and not editable. For each row of the cancelled header, its
    ''' StorageOutRowsInRows links with negative QTT are moved to the storno header's row with the
    ''' same QTT. Example: a link with QTT -3 is repointed to the storno row whose QTT is -3.
    ''' Without such a row, the link keeps its row but is still saved.
    ''' </summary>
    Private Sub StorageOut_Storno_Regenerate(ByVal _ocur As DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim l_StOHs_storno As New XPCollection(Of StorageOutHeader)(_ocur.Session, CriteriaOperator.Parse("IsStorno=True AND Active=False"))

        If l_StOHs_storno.Count > 0 Then

            For Each l_StOH As StorageOutHeader In l_StOHs_storno
                If Not String.IsNullOrEmpty(l_StOH.ConnectInfo) Then
                    Dim l_StOH_LogicalMatch As StorageOutHeader
                    ' When no header has that DocumentNumber, the storno header is skipped and
                    ' nothing else changes for it.
                    l_StOH_LogicalMatch = _ocur.FindObject(Of StorageOutHeader)(CriteriaOperator.Parse("DocumentNumber=?", l_StOH.ConnectInfo))
                    If Not l_StOH_LogicalMatch Is Nothing Then
                        With l_StOH_LogicalMatch
                            .IsStorno = True
                            .Active = False
                            .IsEditable = False
                        End With
                        l_StOH_LogicalMatch.Save()

                        For Each l_StOH_LogicalMatch_Rows As StorageOutRows In l_StOH_LogicalMatch.StorageOutRows
                            ' Only links with negative QTT are moved; links with a positive
                            ' quantity stay on the original row.
                            Dim l_StOH_LogicalMatch_Rows_MinusIn As New XPCollection(Of StorageOutRowsInRows)(_ocur.Session, CriteriaOperator.Parse("StorageOutRows=? AND QTT<0", l_StOH_LogicalMatch_Rows))
                            If l_StOH_LogicalMatch_Rows_MinusIn.Count > 0 Then
                                For Each l_StOH_LogicalMatch_Rows_i As StorageOutRowsInRows In l_StOH_LogicalMatch_Rows_MinusIn
                                    Dim l_StOH_storno_row As StorageOutRows

                                    ' The match uses FindObject, so if several storno rows share
                                    ' the same QTT, one of them is taken. Every update repeats
                                    ' this relink.
                                    l_StOH_storno_row = _ocur.FindObject(Of StorageOutRows)(CriteriaOperator.Parse("StorageOutHeader=? AND QTT=?", l_StOH, l_StOH_LogicalMatch_Rows_i.QTT))
                                    If Not l_StOH_storno_row Is Nothing Then
                                        ' Each link is saved whether or not it was repointed.
                                        l_StOH_LogicalMatch_Rows_i.StorageOutRows = l_StOH_storno_row
                                    End If
                                    l_StOH_LogicalMatch_Rows_i.Save()
                                Next
                            End If
                        Next
                    End If

                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Fills UserCreated on registry headers where it is null, taking the user from the first
    ''' ObjectCreated entry in each header's audit trail. Any exception is caught and discarded.
    ''' That ends the pass quietly, with the headers handled so far already changed in the session.
    ''' </summary>
    Private Sub RegistryHeader_UserCreated(ByVal _ocur As DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Try
            Dim s_rhds As XPCollection(Of RegistryHeader) = New XPCollection(Of RegistryHeader)(_ocur.Session, CriteriaOperator.Parse("IsNull(UserCreated)=True "))
            If s_rhds.Count > 0 Then
                For Each r As RegistryHeader In s_rhds
                    Dim RegistryHeader_DataItems As XPCollection(Of AuditDataItemPersistent) = AuditedObjectWeakReference.GetAuditTrail(_ocur.Session, r)
                    If Not RegistryHeader_DataItems Is Nothing Then
                        If RegistryHeader_DataItems.Count > 0 Then
                            For Each ai As AuditDataItemPersistent In RegistryHeader_DataItems
                                If ai.OperationType = "ObjectCreated" Then
                                    ' The user is looked up by UserName for the audit entry. A
                                    ' missing user leaves UserCreated null, but the header is
                                    ' still saved, and Exit For stops after the first
                                    ' ObjectCreated entry.
                                    Dim u As User = _ocur.FindObject(Of User)(CriteriaOperator.Parse("UserName=?", ai.UserName))
                                    If Not u Is Nothing Then
                                        r.UserCreated = u
                                    End If
                                    r.Save()
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

    End Sub


End Class

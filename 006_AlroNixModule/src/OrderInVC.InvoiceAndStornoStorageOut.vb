' Two action handlers on the incoming-order controller. The first turns the selected order's
' pending quantities into a proforma invoice, using the values the user entered in a popup. It
' also raises each order row's invoiced quantity. The second reverses whole storage-out documents
' that the user reached through rows picked in the order's detail view. It builds negated mirror
' headers, rows and allocations, returns stock to free quantity and logs a reversal movement. It
' holds a type-wide lock on StorageComputed for the whole run and commits only once, at the end.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports SISCommon
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base

Partial Public Class OrderInVC
    Inherits ViewController

    ''' <summary>
    ''' Runs in the view's own object space, so the new invoice and the changed order rows are
    ''' committed together. All invoice fields come from the first selected object in the popup's
    ''' view.
    ''' </summary>
    Private Sub aGenerateInvoicefromOrderIn_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aGenerateInvoicefromOrderIn.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim new_InvoiceHeader As InvoiceHeader = os.CreateObject(Of InvoiceHeader)()
        Dim new_InvoiceRow As InvoiceRows
        Dim orderInHeader As OrderInHeader
        Dim currencyRate As Double
        Dim orderInRow As OrderInRows
        Dim orderInRowOther As OrderInRowsOther

        ' These two reads come before the On Error statement, so a failure here is not handled by
        ' the error handler at the end of the method.
        orderInHeader = os.GetObject(CType(View.SelectedObjects(0), OrderInHeader))
        currencyRate = os.GetObject(CType(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).CurrencyRate)


        ' From here on, error 91 (a Nothing object) and error 13 (a type mismatch) resume at the
        ' next statement. For example, a customer with no Address1 skips only that one Saved_
        ' field, and the invoice is still built.
        On Error GoTo ErrorHandler
        ' Cash-on-offer payment skips the approval check. For any other pay mode, an order that
        ' needs approval but lacks permission shows a message and leaves before anything is
        ' committed. The header created above is left uncommitted in the object space.
        If os.GetObject(CType(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).PaymentOption).PayMode <> ePayMode.eCashOnOffer Then
            If orderInHeader.SubjectToApproval(orderInHeader, os) = True Then
                If orderInHeader.PermissionAllowed = False Then
                    MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\OrderInHeader", "PermissionNotAllowedToCreateInvoice")), MsgBoxStyle.Exclamation, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                    Exit Sub
                End If
            End If
        End If

        new_InvoiceHeader.IsProforma = True
        new_InvoiceHeader.IsEditable = False
        new_InvoiceHeader.CustomersFrom = orderInHeader.CustomersFrom
        new_InvoiceHeader.Customers = orderInHeader.Customers
        new_InvoiceHeader.InvoiceType = orderInHeader.OrderInParameters.InvoiceType
        ' A proforma number is drawn only when the invoice type has a proforma generator;
        ' otherwise DocumentNumberProforma is left unset.
        If Not new_InvoiceHeader.InvoiceType.NumberGeneratorProforma Is Nothing Then
            Dim lastNumber As NumberGenerator = new_InvoiceHeader.InvoiceType.NumberGeneratorProforma
            new_InvoiceHeader.DocumentNumberProforma = lastNumber.GetNewNumber(lastNumber)
        End If
        new_InvoiceHeader.DateCreated = os.GetObject(CType(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).DateCreated)
        new_InvoiceHeader.DateExecution = os.GetObject(CType(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).DateExecution)
        new_InvoiceHeader.Description = os.GetObject(CType(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).Description)
        new_InvoiceHeader.DescriptionHeader = os.GetObject(CType(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).Description_Header)
        new_InvoiceHeader.BankInformation = os.GetObject(CType(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).BankInformation)
        new_InvoiceHeader.CurrencyName = os.GetObject(CType(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).CurrencyName)
        new_InvoiceHeader.CurrencyRate = os.GetObject(CType(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).CurrencyRate)
        new_InvoiceHeader.PaymentOption = os.GetObject(CType(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).PaymentOption)
        ' The due date is the base date plus PayDay. For example, with DateCreated on the 1st and
        ' PayDay 8, DatePayment falls on the 9th. When the mode is not eDateCreated, DateExecution
        ' is the base instead.
        new_InvoiceHeader.DatePaymentMode = new_InvoiceHeader.PaymentOption.DatePaymentMode
        If new_InvoiceHeader.PaymentOption.DatePaymentMode = eDatePaymentMode.eDateCreated Then
            new_InvoiceHeader.DatePayment = new_InvoiceHeader.DateCreated.AddDays(new_InvoiceHeader.PaymentOption.PayDay)
        Else
            new_InvoiceHeader.DatePayment = new_InvoiceHeader.DateExecution.AddDays(new_InvoiceHeader.PaymentOption.PayDay)
        End If
        ' For APC-sheet orders, the date typed in the popup replaces the computed due date.
        If orderInHeader.OrderInParameters.IsAPCSheet = True Then
            new_InvoiceHeader.DatePayment = os.GetObject(CType(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).DatePayment)
        End If

        '2013.03.12
        new_InvoiceHeader.Saved_Customers_Name = orderInHeader.Customers.Name.ToString
        ' The receiving customer's and the issuing party's names, address parts and VAT numbers
        ' are copied as text into the invoice's Saved_ fields. The bank fields come from the
        ' BankInformation chosen in the popup.
        new_InvoiceHeader.Saved_Customers_Address_Country = orderInHeader.Customers.Address1.Country.ToString
        new_InvoiceHeader.Saved_Customers_Address_ZipPostal = orderInHeader.Customers.Address1.ZipPostal.ToString
        new_InvoiceHeader.Saved_Customers_Address_Street = orderInHeader.Customers.Address1.Street.ToString
        new_InvoiceHeader.Saved_Customers_Address_City = orderInHeader.Customers.Address1.City.ToString
        new_InvoiceHeader.Saved_Customers_Address_StateProvince = orderInHeader.Customers.Address1.StateProvince.ToString
        new_InvoiceHeader.Saved_Customers_VATNumber = orderInHeader.Customers.VATNumber.ToString
        new_InvoiceHeader.Saved_Customers_VATNumberEU = orderInHeader.Customers.VATNumberEU.ToString

        new_InvoiceHeader.Saved_CustomersFrom_Name = orderInHeader.CustomersFrom.Name.ToString
        new_InvoiceHeader.Saved_CustomersFrom_Address_ZipPostal = orderInHeader.CustomersFrom.Address1.ZipPostal.ToString
        new_InvoiceHeader.Saved_CustomersFrom_Address_Street = orderInHeader.CustomersFrom.Address1.Street.ToString
        new_InvoiceHeader.Saved_CustomersFrom_Address_City = orderInHeader.CustomersFrom.Address1.City.ToString
        new_InvoiceHeader.Saved_CustomersFrom_Address_StateProvince = orderInHeader.CustomersFrom.Address1.StateProvince.ToString
        new_InvoiceHeader.Saved_CustomersFrom_VATNumber = orderInHeader.CustomersFrom.VATNumber.ToString
        new_InvoiceHeader.Saved_CustomersFrom_VATNumberEU = orderInHeader.CustomersFrom.VATNumberEU.ToString
        new_InvoiceHeader.Saved_CustomersFrom_Bank_ShortName = new_InvoiceHeader.BankInformation.FullBankAccount.ToString
        new_InvoiceHeader.Saved_CustomersFrom_Bank_IBAN = new_InvoiceHeader.BankInformation.IBAN.ToString
        new_InvoiceHeader.Saved_CustomersFrom_Bank_SWIFT = new_InvoiceHeader.BankInformation.SWIFT.ToString
        new_InvoiceHeader.Saved_CustomersFrom_Bank_AccountNumber = new_InvoiceHeader.BankInformation.AccountNumber.ToString

        ' The header is saved before any row points to it.
        new_InvoiceHeader.Save()

        ' Sorting both collections by RowIndex makes the invoice rows follow the order's row
        ' sequence. Main rows are numbered first and other rows continue the count. With three
        ' main rows taken as 0, 1 and 2, the first other row gets 3.
        orderInHeader.OrderInRows.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
        orderInHeader.OrderInRowsOther.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
        Dim aktRowIndex As Short = 0

        'főrenddelés
        For Each orderInRow In orderInHeader.OrderInRows
            ' Main rows need a positive QTT_Process. Other rows, further down, only need a
            ' non-zero one, so negative quantities pass there.
            If orderInRow.QTT_Process > 0 Then
                ' A row is invoiced only if the total would not go past the ordered quantity. With
                ' QTT 10 and QTT_Invoiced 6, a QTT_Process of 4 gives 0 and is taken. A
                ' QTT_Process of 5 gives -1 and the row is skipped without notice.
                If (orderInRow.QTT - (orderInRow.QTT_Process + orderInRow.QTT_Invoiced)) >= 0 Then
                    new_InvoiceRow = os.CreateObject(Of InvoiceRows)
                    new_InvoiceRow.InvoiceHeader = new_InvoiceHeader
                    new_InvoiceRow.OrderInRows = orderInRow
                    new_InvoiceRow.QTT = orderInRow.QTT_Process
                    ' The order row's invoiced total grows here, so the next invoice from the same
                    ' order sees a smaller remainder in the check above.
                    orderInRow.QTT_Invoiced += orderInRow.QTT_Process
                    ' HUF invoices copy the HUF prices directly. Other currencies keep the foreign
                    ' price and derive the HUF price with the popup rate. For example, a DEV
                    ' discount price of 10 at rate 390 gives 3900 HUF.
                    If new_InvoiceHeader.CurrencyName.ShortName = "HUF" Then
                        new_InvoiceRow.DiscountPriceHUF = orderInRow.DiscountPriceHUF
                        new_InvoiceRow.ListPriceHUF = orderInRow.ListPriceHUF
                    Else
                        new_InvoiceRow.DiscountPriceDEV = orderInRow.DiscountPriceDEV
                        new_InvoiceRow.DiscountPriceHUF = orderInRow.DiscountPriceDEV * currencyRate
                        new_InvoiceRow.ListPriceDEV = orderInRow.ListPriceDEV
                        new_InvoiceRow.ListPriceHUF = orderInRow.ListPriceDEV * currencyRate
                    End If
                    new_InvoiceRow.InvoiceRowtype = eInvoiceRowType.FromOrder
                    new_InvoiceRow.VAT = orderInRow.VAT
                    ' Units, names, description and customs tariff come from the linked product,
                    ' not from the order row itself.
                    new_InvoiceRow.Units = orderInRow.Products.Units
                    new_InvoiceRow.ShortName = orderInRow.Products.ShortName
                    new_InvoiceRow.Description = orderInRow.Products.Description
                    'ÚJ: 2010-04-22
                    new_InvoiceRow.CustomsTariffs = orderInRow.Products.CustomsTariff
                    ' The controlling default for main rows applies only when the order parameters
                    ' define one; otherwise Controlling stays unset.
                    If Not orderInHeader.OrderInParameters Is Nothing Then
                        If Not orderInHeader.OrderInParameters.Controlling_Rows_Default Is Nothing Then
                            new_InvoiceRow.Controlling = orderInHeader.OrderInParameters.Controlling_Rows_Default
                        End If
                    End If
                    ' aktRowIndex is a Short shared by both loops, so every invoice row gets a
                    ' distinct running index.
                    new_InvoiceRow.RowIndex = aktRowIndex
                    aktRowIndex += 1
                End If
            End If
        Next

        'egyéb rendelés
        For Each orderInRowOther In orderInHeader.OrderInRowsOther
            ' Other rows go through the same quantity check and bookkeeping as the main rows.
            ' Their units, names, cost fields and quality option come from the row itself, since
            ' other rows are read without a product.
            If orderInRowOther.QTT_Process <> 0 Then
                If (orderInRowOther.QTT - (orderInRowOther.QTT_Process + orderInRowOther.QTT_Invoiced)) >= 0 Then
                    new_InvoiceRow = os.CreateObject(Of InvoiceRows)
                    new_InvoiceRow.InvoiceHeader = new_InvoiceHeader
                    new_InvoiceRow.OrderInRowsOther = orderInRowOther
                    new_InvoiceRow.QTT = orderInRowOther.QTT_Process
                    orderInRowOther.QTT_Invoiced += orderInRowOther.QTT_Process
                    If new_InvoiceHeader.CurrencyName.ShortName = "HUF" Then
                        new_InvoiceRow.DiscountPriceHUF = orderInRowOther.DiscountPriceHUF
                        new_InvoiceRow.ListPriceHUF = orderInRowOther.ListPriceHUF
                    Else
                        new_InvoiceRow.DiscountPriceDEV = orderInRowOther.DiscountPriceDEV
                        new_InvoiceRow.DiscountPriceHUF = orderInRowOther.DiscountPriceDEV * currencyRate
                        new_InvoiceRow.ListPriceDEV = orderInRowOther.ListPriceDEV
                        new_InvoiceRow.ListPriceHUF = orderInRowOther.ListPriceDEV * currencyRate
                    End If
                    new_InvoiceRow.InvoiceRowtype = eInvoiceRowType.FromOrder
                    new_InvoiceRow.VAT = orderInRowOther.VAT
                    new_InvoiceRow.Units = orderInRowOther.Units
                    new_InvoiceRow.UniqueObjects = orderInRowOther.UniqueObjects
                    new_InvoiceRow.CostHolder = orderInRowOther.CostHolder
                    new_InvoiceRow.CostPlace = orderInRowOther.CostPlace
                    new_InvoiceRow.QualityOption = orderInRowOther.QualityOption
                    new_InvoiceRow.Description = orderInRowOther.Description
                    new_InvoiceRow.ShortName = orderInRowOther.ShortName
                    'ÚJ: 2010-04-22
                    new_InvoiceRow.CustomsTariffs = orderInRowOther.CustomsTariffs
                    ' Other rows use their own controlling default, Controlling_OtherRows_Default,
                    ' rather than the one for main rows.
                    If Not orderInHeader.OrderInParameters Is Nothing Then
                        If Not orderInHeader.OrderInParameters.Controlling_OtherRows_Default Is Nothing Then
                            new_InvoiceRow.Controlling = orderInHeader.OrderInParameters.Controlling_OtherRows_Default
                        End If
                    End If
                    new_InvoiceRow.RowIndex = aktRowIndex
                    aktRowIndex += 1
                End If
            End If

        Next

        ' The check counts order rows, not created invoice rows. An order whose rows all have zero
        ' QTT_Process still passes and yields a header with no rows.
        If orderInHeader.OrderInRows.Count = 0 And orderInHeader.OrderInRowsOther.Count = 0 Then
            Throw New UserFriendlyException("Nincs egy sor sem a kiválasztott bejövő megrendelés fejlécén, így nem készül el a számla!")
        End If

        ' The header and rows are committed first, and RecalculateInvoice then runs over the
        ' stored rows. The second commit saves whatever the recalculation changed.
        os.CommitChanges()

        new_InvoiceHeader.RecalculateInvoice(new_InvoiceHeader, os)
        os.CommitChanges()

        Exit Sub
ErrorHandler:
        ' Error 91 and error 13 go back to the statement after the failing one. Error 5 is passed
        ' to the user as a UserFriendlyException carrying the VB error text.
        If Err.Number = 91 Then
            Resume Next
        End If
        If Err.Number = 13 Then
            Resume Next
        End If
        If Err.Number = 5 Then
            Throw New UserFriendlyException(Err.Description)
        End If
    End Sub

    ''' <summary>
    ''' Works in a fresh object space, so nothing reaches the database unless the final commit is
    ''' reached. A separate UnitOfWork on the same data layer holds the lock. Both, and the lock,
    ''' are released in the Finally block.
    ''' </summary>
    Private Sub aORI_Storno_StorageOut_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aORI_Storno_StorageOut.Execute
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim ssUnlock As New UnitOfWork(os.Session.DataLayer)
        Dim actUser As User = os.GetObject(TryCast(SecuritySystem.CurrentUser, User))
        Try
            ' The selected order is only checked for presence; the rows to reverse come from the
            ' nested list below.
            Dim orderInHeader As OrderInHeader = os.GetObject(TryCast(View.SelectedObjects(0), OrderInHeader))
            If orderInHeader Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            ' The user's selection in the StorageOutRowsInRows list of the detail view decides
            ' which storage-out documents are reversed. An empty selection stops the run before
            ' any lock is taken.
            Dim lpe As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("StorageOutRowsInRows"), ListPropertyEditor)
            If lpe Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If
            If lpe.ListView.SelectedObjects.Count = 0 Then
                Throw New Exception("*nincs kijelölve egyetlen kitárolási sor sem!")
            End If

            '' ellenőrzés 1
            Dim scHibaSorok As ArrayList = New ArrayList
            'kiválasztott mozgások ellenőrzése
            For Each srir As StorageOutRowsInRows In lpe.ListView.SelectedObjects
                'ha már szállítva lett vagy stornozott, akkor nem választható ki
                If srir.QTT_To_DeliveryOut > 0 Then
                    ' A selected allocation is rejected if any of it was already delivered, or if
                    ' its header is already a reversal. A row meeting both conditions is listed
                    ' twice in the message.
                    scHibaSorok.Add(srir)
                End If
                If srir.StorageOutRows.StorageOutHeader.IsStorno Then
                    scHibaSorok.Add(srir)
                End If
            Next
            ' Each problem row is reported with its row index, product short name and quantity.
            ' The exception is caught below and shown in a message box, so nothing is committed.
            If scHibaSorok.Count > 0 Then
                Dim sUzi As String = "Probléma merült fel a következő kitárolásokkal:" & vbCrLf
                Dim srir As StorageOutRowsInRows
                For Each srir In scHibaSorok
                    sUzi &= srir.StorageOutRows.RowIndex.ToString & " " & srir.StorageOutRows.Products.ShortName & " " & srir.StorageOutRows.QTT.ToString & vbCrLf
                Next
                sUzi &= "Kérem, ellenőrizze!"
                Throw New Exception(sUzi)
            End If


            '' kitárolás-fejlécek kiegyenlítése
            Dim scShList As New ArrayList
            ' Builds the distinct set of headers by Oid. Selections from headers A, A and B give
            ' the list A, B, so each document is reversed once. bVanIlyen stays True only while no
            ' match is found.
            For Each srir As StorageOutRowsInRows In lpe.ListView.SelectedObjects
                If scShList.Count = 0 Then
                    scShList.Add(srir.StorageOutRows.StorageOutHeader)
                Else
                    Dim bVanIlyen As Boolean = True
                    Dim sh As StorageOutHeader
                    For Each sh In scShList
                        If sh.Oid = srir.StorageOutRows.StorageOutHeader.Oid Then bVanIlyen = False
                    Next
                    If bVanIlyen Then scShList.Add(srir.StorageOutRows.StorageOutHeader)
                End If
            Next

            '' stornó fejlécek elkészítése, rendszer mezők feltöltése
            If scShList.Count > 0 Then

                '' foglaltság ellenőrzése
                If Not LockingModule.LockObject(ssUnlock, GetType(StorageComputed), "-", actUser) Then
                    Dim lo As LockingObject
                    lo = os.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name & "--"))
                    Dim msgText As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking")
                    Dim msgCaption As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError")
                    MsgBox(String.Format(msgText, lo.User.FullName, lo.ObjectCreated), MsgBoxStyle.Information, msgCaption)
                    Exit Sub
                End If
                Dim sh As StorageOutHeader
                For Each sh In scShList
                    ' Each original header gets a new reversal header. The new header copies the
                    ' storage, move type and both parties, and records the original's
                    ' DocumentNumber in ConnectInfo. It is created inactive, not editable and
                    ' marked IsStorno.
                    Dim sh_ As New StorageOutHeader(os.Session)
                    With sh_
                        .ConnectInfo = sh.DocumentNumber
                        .Storage = os.GetObject(sh.Storage)
                        .StorageMoveType = os.GetObject(sh.StorageMoveType)
                        .CustomersFrom = os.GetObject(sh.CustomersFrom)
                        .Customers = os.GetObject(sh.Customers)
                        .Active = False
                        .IsStorno = True 'Stornó vagy sem
                        .IsEditable = False
                    End With

                    ' The original, brought into this object space, is marked the same way, so
                    ' later runs reject it through the IsStorno check above.
                    sh = os.GetObject(sh)
                    sh.IsEditable = False
                    sh.IsStorno = True 'Stornó vagy sem
                    sh.Active = False

                    ' kijelölt sorok keresése ebben a kitárolásban
                    For Each sr As StorageOutRows In sh.StorageOutRows
                        Dim sr_ As New StorageOutRows(os.Session)
                        With sr_
                            .RowIndex = sr.RowIndex
                            .StorageOutHeader = sh_
                            .StorageComputed = os.GetObject(sr.StorageComputed)
                            .OrderInRows = os.GetObject(sr.OrderInRows)
                            .QTT = sr.QTT * (-1)
                            .QTT_Will = 0
                            .QTT_To_DeliveryOut = 0
                            .Products = os.GetObject(sr.Products)
                            .OnStorno = True
                        End With
                        ' InTransaction evaluation makes the query see objects changed but not yet
                        ' committed in this session.
                        Dim so As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(PersistentCriteriaEvaluationBehavior.InTransaction, os.Session, CriteriaOperator.Parse("StorageOutRows=?", os.GetObject(sr)))
                        For Each sori As StorageOutRowsInRows In so
                            ' The whole issue is reversed, so a delivered row that was not selected stops it too.
                            If sori.QTT_To_DeliveryOut > 0 Then Throw New Exception("Probléma merült fel a következő kitárolásokkal:" & vbCrLf & sr.RowIndex.ToString & " " & sr.Products.ShortName & " " & sr.QTT.ToString & vbCrLf & "Kérem, ellenőrizze!")
                            ' Looks up the stock record for this storage and product. If none
                            ' exists, the next use throws, and the catch block reports it without
                            ' committing.
                            Dim aru As StorageComputed = os.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? AND Products=?", os.GetObject(sh.Storage), os.GetObject(sr.Products)))
                            Dim moveEvents As XPCollection(Of StorageMoveEvents) = New XPCollection(Of StorageMoveEvents)(os.Session, CriteriaOperator.Parse("StorageInRows=? AND StorageOutRows=?", os.GetObject(sori.StorageInRows), os.GetObject(sr)))
                            ' Newest first, so moveEvents(0) is the latest movement for this
                            ' receipt/issue pair and supplies the running free quantity.
                            moveEvents.Sorting.Add(New SortProperty("ObjectCreated", DevExpress.Xpo.DB.SortingDirection.Descending))
                            ' The reversed quantity goes back into free stock.
                            aru.QTTFree += sori.QTT

                            'új kitárolás sor létrehozása  stornó keretén belül
                            Dim sori_ As New StorageOutRowsInRows(os.Session)
                            ' The mirror allocation negates the quantity. The receipt row's issued
                            ' quantity drops by the same amount, so the receipt can be issued
                            ' again.
                            With sori_
                                .StorageInRows = sori.StorageInRows
                                .StorageOutRows = sr_
                                .QTT = sori.QTT * (-1)
                                .QTT_Will = 0
                                .QTT_To_DeliveryOut = 0
                                .StorageInRows.QTT_Out -= sori.QTT
                            End With


                            'ha a lefoglalt mennyiség kisebb mint a behozott, akkor csökkenteni kell a rendelésfejléc lefoglalt mennyiségét
                            '2012.02.28.
                            If Not sori.StorageOutRows.OrderInRows Is Nothing Then
                                ' Orders linked to the row have their stored quantity reduced by
                                ' what is being returned. Rows with no order skip this.
                                sori.StorageOutRows.OrderInRows.QTT_Storaged -= sori.QTT
                            End If

                            'a stornó is rögzítve lesz a mozgáselem fájlban
                            Dim mve_ As New StorageMoveEvents(os.Session)
                            ' The movement log continues from the newest event. If its
                            ' QTT_Free_After was 12 and 3 units come back, this event records 12
                            ' before and 15 after. The time comes from GeneralFunction.GetSQLTime
                            ' on the session.
                            With mve_
                                .QTT = sori.QTT
                                .StorageOutRows = os.GetObject(sr)
                                .StorageInRows = os.GetObject(sori.StorageInRows)
                                .QTT_Free_Before = moveEvents(0).QTT_Free_After
                                .QTT_Free_After = .QTT_Free_Before + .QTT
                                .MoveEventsType = eMoveEventsType.StorageOutStorno
                                .ExecutionDate = GeneralFunction.GetSQLTime(os.Session)
                            End With
                            ' The original row's quantity is zeroed inside the allocation loop, so
                            ' a row with no allocations keeps its quantity.
                            sr.QTT = 0
                        Next
                    Next
                Next
            End If
            ' A single commit covers all headers, so a failure on any of them leaves every
            ' document unchanged. The refresh then reloads the current view.
            os.CommitChanges()
            Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        Catch ex As Exception
            ' Every failure above, including the validation messages, ends here as a critical
            ' message box.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
            Exit Sub
        Finally
            ' Runs on every exit: normal completion, caught exception, and the early return after
            ' a failed lock.
            LockingModule.UnLockObject(ssUnlock, GetType(StorageComputed), "-", actUser)
            ssUnlock.Dispose()
            os.Dispose()
        End Try
    End Sub

End Class

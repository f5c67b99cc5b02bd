' Turns an incoming order's pending storage-out quantities into a delivery note, and optionally an
' invoice, and prepares the popup used to cancel (storno) delivery notes. Both create handlers
' open a fresh object space, load the order selected in the current view into it, and check that
' at least one row with a positive QTT_Will exists. They then build a DeliveryNoteOutHeader with
' one DeliveryNoteOutRows per such row and move each QTT_Will amount into the row's and the order
' row's delivered counters. The invoice handler also builds an InvoiceHeader whose rows copy the
' delivery-note rows and the order's other rows that have a positive QTT_Process, then commits,
' recalculates and commits again. Only the delivery handler takes a lock on StorageComputed,
' through a separate UnitOfWork that its Finally block unlocks and disposes.
Imports System.Collections
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Model.Core
Imports DevExpress.ExpressApp.Model.DomainLogics
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.Base.Security
Imports DevExpress.Persistent.BaseImpl.Security
Imports DevExpress.XtraReports.UI
Imports DevExpress.ExpressApp.Xpo

Partial Public Class OrderInVC
    Inherits ViewController

#Region "ActiononClick Event-ek"

    ''' <summary>
    ''' Builds a delivery note from the popup's DeliveryNoteView. Every change is made in aOS and
    ''' saved by the single CommitChanges at the end, so an exception thrown earlier leaves nothing
    ''' stored.
    ''' </summary>
    Private Sub aORI_Create_Delivery_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aORI_Create_Delivery.Execute
        Dim aOS As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        ' This UnitOfWork shares aOS's data layer but is used only by LockObject and UnLockObject.
        ' The lock calls therefore run outside aOS, whose changes are committed separately.
        Dim nUoW As UnitOfWork = New UnitOfWork(aOS.Session.DataLayer)
        Dim OwnerUser As DevExpress.Persistent.BaseImpl.User = aOS.GetObject(Of DevExpress.Persistent.BaseImpl.User)(TryCast(SecuritySystem.CurrentUser, DevExpress.Persistent.BaseImpl.User))
        Try
            ' Takes the first selected object and loads it into the new object space so that later
            ' edits belong to aOS. An empty selection makes the index throw, and the Catch block
            ' shows that exception's message.
            Dim aOIH As OrderInHeader = aOS.GetObject(Of OrderInHeader)(TryCast(Me.View.SelectedObjects(0), OrderInHeader))
            If aOIH Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If
            Dim aDeliveryNoteView As DeliveryNoteView = TryCast(e.PopupWindow.View.SelectedObjects(0), DeliveryNoteView)
            If aDeliveryNoteView Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            ' The view is cast to DetailView first. If the action runs from a list view, this cast
            ' throws InvalidCastException instead of returning Nothing, and the Catch block
            ' reports it.
            Dim aStorageOutRowsInRowsListEditor As ListPropertyEditor = CType(CType(Me.View, DetailView).FindItem("StorageOutRowsInRows"), ListPropertyEditor)
            If aStorageOutRowsInRowsListEditor Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            ' aselected collects the rows whose storage-out header is not storno and whose
            ' QTT_Will is above zero, skipping any row whose Oid is already in the list. Example:
            ' three rows with QTT_Will 5, 0 and 2, the third on a storno header, leave one entry,
            ' so processing continues. The list serves only the emptiness check below.
            Dim aselected As ArrayList = New ArrayList

            For Each itm In aOIH.StorageOutRowsInRows
                If Not itm.StorageOutRows.StorageOutHeader.IsStorno Then
                    If itm.QTT_Will > 0 Then
                        If aselected.Count = 0 Then
                            aselected.Add(itm)
                        Else
                            Dim nToAdd As Boolean = True
                            For Each tmp As StorageOutRowsInRows In aselected
                                If itm.Oid = tmp.Oid Then
                                    nToAdd = False
                                End If
                            Next
                            If nToAdd Then
                                aselected.Add(itm)
                            End If
                        End If
                    End If
                End If
            Next

            ' Stops when no row qualifies, for instance when every QTT_Will is zero, so an empty
            ' delivery note is never created.
            If aselected.Count = 0 Then
                Throw New Exception("*Nincs egyetlen olyan kitárolás sem kijelölve, amelyről kiszállítást lehetne készíteni" + vbNewLine + "Ez abban az esetben fordulhat elő, ha a kiszállítási szándék érétke nulla." + vbNewLine + "Kérem, ellenőrizze!")
            End If

            'Feltétek vizsgálata!
            If Not LockingModule.LockObject(nUoW, GetType(StorageComputed), "-", OwnerUser) Then
                ' When the lock cannot be taken, this looks up the LockingObject whose TableName
                ' is the type name followed by "--" to show who holds the lock and when it was
                ' created. Exit Sub still passes through the Finally block.
                Dim Obj As LockingObject = aOS.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name + "--"))
                Dim nMsgServerText As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking")
                Dim nMsgServerCaption As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError")
                MsgBox(String.Format(nMsgServerText, CType(Obj.User, DevExpress.Persistent.BaseImpl.Person).FullName, Obj.ObjectCreated), MsgBoxStyle.Information, nMsgServerCaption)
                Exit Sub
            End If

            ' The header is created in aOS's session, and each lookup value is loaded into aOS
            ' from the popup object. IsEditable is set to False while the header is being built.
            Dim aDNH As DeliveryNoteOutHeader = New DeliveryNoteOutHeader(aOS.Session)
            With aDNH
                .CurrencyName = aOS.GetObject(Of CurrencyName)(aDeliveryNoteView.CurrencyName)
                .Customers = aOS.GetObject(Of Customers)(aDeliveryNoteView.Customers)
                .CustomersFrom = aOS.GetObject(Of CustomersFrom)(aDeliveryNoteView.CustomersFrom)

                .DateCreated = GeneralFunction.GetSQLTime(aOS.Session)

                .DateExecution = aOS.GetObject(Of DateTime)(aDeliveryNoteView.DateExecution)
                .Note = aOS.GetObject(Of String)(aDeliveryNoteView.Note)
                .QualityOption = aOS.GetObject(Of QualityOption)(aDeliveryNoteView.QualityOption)
                .ShipmentOption = aOS.GetObject(Of ShipmentOption)(aDeliveryNoteView.ShipmentOption)
                .TransportAddress = aOS.GetObject(Of DevExpress.Persistent.BaseImpl.Address)(aDeliveryNoteView.TransportAddress)
                .DeliveryNoteOutType = aOS.GetObject(Of DeliveryNoteOutType)(aDeliveryNoteView.DeliveryNoteOutType)
                .IsEditable = False
            End With

            ' This pass tests only QTT_Will > 0, not IsStorno, so it can produce rows for entries
            ' that the eligibility pass above left out.
            For Each itm In aOIH.StorageOutRowsInRows
                If itm.QTT_Will > 0 Then
                    Dim aDNR As DeliveryNoteOutRows = New DeliveryNoteOutRows(aOS.Session)
                    With aDNR
                        .DeliveryNoteOutHeader = aDNH
                        ' RowIndex takes the current count of the header's DeliveryNoteOutRows
                        ' collection. Rows added one after another in loop order therefore get 0,
                        ' 1, 2 and so on.
                        .RowIndex = aDNH.DeliveryNoteOutRows.Count
                        .QTT = itm.QTT_Will
                        .StorageOutRowsInRows = aOS.GetObject(Of StorageOutRowsInRows)(itm)
                    End With
                    ' Diff is captured before QTT_Will is zeroed. Example: QTT_Will 4 and
                    ' QTT_To_DeliveryOut 6 give QTT_To_DeliveryOut 10 and QTT_Will 0, and the
                    ' order row's QTT_DeliveryNoted grows by 4.
                    Dim Diff As Double = itm.QTT_Will

                    ' Loads the row again by key from aOS, so the instance whose quantities change
                    ' is the one that CommitChanges saves.
                    itm = aOS.GetObjectByKey(Of StorageOutRowsInRows)(itm.Oid)
                    itm.QTT_To_DeliveryOut += Diff
                    itm.QTT_Will = 0

                    ' The matching order row is loaded from aOS by its Oid, so its delivered total
                    ' is saved in the same commit.
                    Dim aOR As OrderInRows = aOS.GetObjectByKey(Of OrderInRows)(itm.StorageOutRows.OrderInRows.Oid)
                    aOR.QTT_DeliveryNoted += Diff
                End If
            Next

            aOS.CommitChanges()
            ' Runs the frame's refresh action so the view shows the updated quantities and the new
            ' delivery note.
            Me.Frame.GetController(Of RefreshController)().RefreshAction.DoExecute()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            ' Runs on success, on error and on the lock-failure exit alike. It releases the
            ' StorageComputed lock and then disposes the lock UnitOfWork and the object space.
            LockingModule.UnLockObject(nUoW, GetType(StorageComputed), "-", OwnerUser)
            nUoW.Dispose()
            aOS.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Creates a delivery note and an invoice for the order in one object space. Both documents are
    ''' saved by the first CommitChanges, and the second commit stores the recalculated invoice
    ''' totals.
    ''' </summary>
    Private Sub aORI_Create_DeliveryInvoice_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aORI_Create_DeliveryInvoice.Execute
        Try
            Dim aOs As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

            Dim aOIH As OrderInHeader = aOs.GetObject(Of OrderInHeader)(TryCast(Me.View.SelectedObjects(0), OrderInHeader))
            If aOIH Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            Dim aStorageOutRowsInRowsListEditor As ListPropertyEditor = CType(CType(Me.View, DetailView).FindItem("StorageOutRowsInRows"), ListPropertyEditor)
            If aStorageOutRowsInRowsListEditor Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            ' A selection in the storage-out list is required, yet the rows processed below are
            ' still chosen by QTT_Will, not by what is selected.
            If aStorageOutRowsInRowsListEditor.ListView.SelectedObjects.Count = 0 Then
                Throw New Exception("*nincs kijelölve egyetlen kitárolási sor sem!")
            End If

            ' The popup object that carries the invoice settings is loaded into aOs, and later
            ' fields are read from it.
            Dim aORI_Invoice_Popup As ORI_Invoice_Popup = aOs.GetObject(Of ORI_Invoice_Popup)(TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup))

            ' The invoice is refused before anything is created when PayMode is not InCash and the
            ' order needs approval that has not been granted. Because this uses And rather
            ' than AndAlso, SubjectToApproval always runs once the PayMode test passes.
            If (aOs.GetObject(Of PaymentOption)(TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).PaymentOption).PayMode <> ePayMode.InCash) _
                AndAlso (aOIH.SubjectToApproval(aOIH, aOs) And Not aOIH.PermissionAllowed) Then
                MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\OrderInHeader", "PermissionNotAllowedToCreateInvoice")), MsgBoxStyle.Exclamation, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))

                Exit Sub
            End If

            Dim aselected As ArrayList = New ArrayList
            For Each itm In aOIH.StorageOutRowsInRows
                If Not itm.StorageOutRows.StorageOutHeader.IsStorno Then
                    If itm.QTT_Will > 0 Then
                        If aselected.Count = 0 Then
                            aselected.Add(itm)
                        Else
                            Dim nToAdd As Boolean = True
                            For Each tmp As StorageOutRowsInRows In aselected
                                If itm.Oid = tmp.Oid Then
                                    nToAdd = False
                                End If
                            Next
                            If nToAdd Then
                                aselected.Add(itm)
                            End If
                        End If
                    End If
                End If
            Next

            If aselected.Count = 0 Then
                Throw New Exception("*Nincs egyetlen olyan kitárolás sem kijelölve, amelyről kiszállítást lehetne készíteni" + vbNewLine + "Ez abban az esetben fordulhat elő, ha a kiszállítási szándék érétke nulla." + vbNewLine + "Kérem, ellenőrizze!")
            End If

            ' Header fields come from the invoice popup. Note takes the popup's Description, and
            ' IsEditable is set only after the rows are added.
            Dim aDeliveryNoteOutHeader As DeliveryNoteOutHeader = New DeliveryNoteOutHeader(aOs.Session)
            With aDeliveryNoteOutHeader
                .CurrencyName = aOs.GetObject(Of CurrencyName)(aORI_Invoice_Popup.CurrencyName)
                .Customers = aOs.GetObject(Of Customers)(aORI_Invoice_Popup.Customers)
                .CustomersFrom = aOs.GetObject(Of CustomersFrom)(aORI_Invoice_Popup.CustomersFrom)
                .DateCreated = GeneralFunction.GetSQLTime(aOs.Session)
                .DateExecution = aOs.GetObject(Of DateTime)(aORI_Invoice_Popup.DateExecution)
                .Note = aOs.GetObject(Of String)(aORI_Invoice_Popup.Description)
                .QualityOption = aOs.GetObject(Of QualityOption)(aORI_Invoice_Popup.QualityOption)
                .ShipmentOption = aOs.GetObject(Of ShipmentOption)(aORI_Invoice_Popup.ShipmentOption)
                .TransportAddress = aOs.GetObject(Of DevExpress.Persistent.BaseImpl.Address)(aORI_Invoice_Popup.TransportAddress)
                .DeliveryNoteOutType = aOs.GetObject(Of DeliveryNoteOutType)(aORI_Invoice_Popup.DeliveryNoteOutType)
            End With

            ' This loop neither filters IsStorno nor reloads the row by key, because aOIH, and so
            ' its rows, already belong to aOs.
            For Each itm In aOIH.StorageOutRowsInRows
                If itm.QTT_Will > 0 Then
                    Dim aDeliveryNoteOutRows As DeliveryNoteOutRows = New DeliveryNoteOutRows(aOs.Session)
                    With aDeliveryNoteOutRows
                        .DeliveryNoteOutHeader = aDeliveryNoteOutHeader
                        .RowIndex = aDeliveryNoteOutHeader.DeliveryNoteOutRows.Count
                        .QTT = itm.QTT_Will
                        .StorageOutRowsInRows = aOs.GetObject(Of StorageOutRowsInRows)(itm)
                    End With
                    Dim Diff As Double = itm.QTT_Will
                    itm.QTT_To_DeliveryOut += Diff
                    itm.QTT_Will = 0

                    Dim aOR As OrderInRows = aOs.GetObjectByKey(Of OrderInRows)(itm.StorageOutRows.OrderInRows.Oid)
                    aOR.QTT_DeliveryNoted += Diff

                End If
            Next

            aDeliveryNoteOutHeader.IsEditable = False

            ' Each lookup reads .Oid from the popup value, so InvoiceType, CustomersFrom,
            ' Customers, PaymentOption, ShipmentOption and CurrencyName must be filled. A missing
            ' value raises NullReferenceException before anything is committed.
            Dim aInvoice As InvoiceHeader = New InvoiceHeader(aOs.Session)
            With aInvoice
                .InvoiceType = aOs.GetObjectByKey(Of InvoiceType)(aORI_Invoice_Popup.InvoiceType.Oid)
                .CustomersFrom = aOs.GetObjectByKey(Of CustomersFrom)(aORI_Invoice_Popup.CustomersFrom.Oid)
                .Customers = aOs.GetObjectByKey(Of Customers)(aORI_Invoice_Popup.Customers.Oid)
                .DateCreated = aORI_Invoice_Popup.DateCreated
                .DateExecution = aORI_Invoice_Popup.DateExecution
                .DatePayment = aORI_Invoice_Popup.DatePayment

                .PaymentOption = aOs.GetObjectByKey(Of PaymentOption)(aORI_Invoice_Popup.PaymentOption.Oid)
                .DatePaymentMode = .PaymentOption.DatePaymentMode

                .ShipmentOption = aOs.GetObjectByKey(Of ShipmentOption)(aORI_Invoice_Popup.ShipmentOption.Oid)
                .CurrencyName = aOs.GetObjectByKey(Of CurrencyName)(aORI_Invoice_Popup.CurrencyName.Oid)
                If .PaymentOption.PayMode <> ePayMode.InCash Then
                    ' BankInformation is read only for payment modes other than InCash, so a cash
                    ' invoice may leave it empty in the popup.
                    .BankInformation = aOs.GetObjectByKey(Of BankInformation)(aORI_Invoice_Popup.BankInformation.Oid)
                End If
                .Description = aORI_Invoice_Popup.Description

                ' Runs after the popup values are copied and before DatePayment is recomputed
                ' below. In the InContinuous and non-APC branches, any DatePayment it sets is
                ' replaced.
                InvoiceHeaderSavedSettings(aInvoice)

                ' For InContinuous, the payment date equals the execution date. Otherwise, unless
                ' IsAPCSheet is set, it is the creation or the execution date plus PayDay, chosen
                ' by DatePaymentMode. Example: eDateCreated with PayDay 8 and creation on day 1
                ' gives day 9. With IsAPCSheet, the date copied from the popup is kept.
                If .PaymentOption.PayMode = ePayMode.InContinuous Then
                    .DatePayment = aInvoice.DateExecution
                Else
                    If aORI_Invoice_Popup.IsAPCSheet Then
                        'Elõleg fizetési mód esetén, ha egy paraggal a számlát állítjuk ki és nem teljes a kiszállítások mennyisége, akkor a számlán lévő elõleget nem fizetik ki
                    Else
                        If .PaymentOption.DatePaymentMode = eDatePaymentMode.eDateCreated Then
                            .DatePayment = aInvoice.DateCreated.AddDays(aInvoice.PaymentOption.PayDay)
                        Else
                            .DatePayment = aInvoice.DateExecution.AddDays(aInvoice.PaymentOption.PayDay)
                        End If
                    End If
                End If
                ' The proforma number is drawn whenever the invoice type has a proforma generator,
                ' including for final invoices.
                If .InvoiceType.NumberGeneratorProforma IsNot Nothing Then
                    aInvoice.DocumentNumberProforma =
                        aInvoice.InvoiceType.NumberGeneratorProforma.GetNewNumber(aInvoice.InvoiceType.NumberGeneratorProforma,
                                                                                    "", "")
                End If
            End With

            'Ez csak a proformás végszámlás részeket tartalmazza!
            If aORI_Invoice_Popup.IsFinalInvoice Then
                ' For a final invoice, ConnectInfo and DocumentNumber get the same number from the
                ' type's NumberGenerator, which must exist or the whole operation aborts before
                ' the commit.
                With aInvoice
                    .IsEditable = False
                    .IsProforma = False
                    .IsStorno = False
                    .ConnectInfo = .InvoiceType.NumberGenerator.GetNewNumber(.InvoiceType.NumberGenerator, "", "")
                    .DocumentNumber = .ConnectInfo

                    ' Both cash sub-branches are empty, so the cash-register choice has no effect
                    ' here.
                    If aORI_Invoice_Popup.PaymentOption.PayMode = ePayMode.InCash Then
                        If aORI_Invoice_Popup.IsLiquidAssets Then
                            'Logika elmarad
                        Else
                            'Fizetési mód készpénz, de nincs pénztár megadva, ez az alapbeállítás esete!
                        End If
                    End If
                End With
            Else
                ' Ez az elõlega kiállítása miatt kell!
                With aInvoice
                    ' For a proforma, ConnectInfo comes from a separate GetNewNumber call on the
                    ' proforma generator, apart from the one that filled DocumentNumberProforma.
                    ' The generator must be non-null here.
                    .IsEditable = False
                    .IsProforma = True
                    .IsStorno = False
                    .ConnectInfo = .InvoiceType.NumberGeneratorProforma.GetNewNumber(.InvoiceType.NumberGeneratorProforma, "", "")
                End With
            End If

            ' Each delivery-note row just created becomes one invoice row. Prices, VAT, units and
            ' tariff come from the order row linked through the storage-out row, and both the DEV
            ' and HUF prices are copied unchanged.
            For Each itm In aDeliveryNoteOutHeader.DeliveryNoteOutRows
                Dim aInvoiceRows As InvoiceRows = New InvoiceRows(aOs.Session)
                With aInvoiceRows
                    .InvoiceHeader = aInvoice
                    .RowIndex = aInvoice.InvoiceRows.Count
                    .OrderInRows = aOs.GetObject(Of OrderInRows)(itm.StorageOutRowsInRows.StorageOutRows.OrderInRows)
                    .InvoiceRowtype = eInvoiceRowType.FromOrder

                    .DiscountPriceDEV = itm.StorageOutRowsInRows.StorageOutRows.OrderInRows.DiscountPriceDEV
                    .DiscountPriceHUF = itm.StorageOutRowsInRows.StorageOutRows.OrderInRows.DiscountPriceHUF

                    .ListPriceDEV = itm.StorageOutRowsInRows.StorageOutRows.OrderInRows.ListPriceDEV
                    .ListPriceHUF = itm.StorageOutRowsInRows.StorageOutRows.OrderInRows.ListPriceHUF

                    .QTT = itm.QTT
                    .QualityOption = aOs.GetObject(Of QualityOption)(itm.StorageOutRowsInRows.StorageOutRows.OrderInRows.QualityOption)
                    ' The row's display name is the product number and the product's short name on
                    ' two lines.
                    .ShortName = itm.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.ProductNumber + vbNewLine + itm.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.ShortName
                    .Units = aOs.GetObject(Of Units)(itm.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.Units)
                    .VAT = aOs.GetObject(Of VAT)(itm.StorageOutRowsInRows.StorageOutRows.OrderInRows.VAT)
                    .Description = itm.StorageOutRowsInRows.StorageOutRows.OrderInRows.Description
                    .CustomsTariffs = aOs.GetObject(Of CustomsTariffs)(itm.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.CustomsTariff)
                    .DeliveryNoteOutRows = aOs.GetObject(Of DeliveryNoteOutRows)(itm)

                    ' Controlling is filled only when the order has parameters with a default
                    ' controlling value; otherwise it stays unset.
                    If Not aOIH.OrderInParameters Is Nothing Then
                        If Not aOIH.OrderInParameters.Controlling_Rows_Default Is Nothing Then
                            .Controlling = aOIH.OrderInParameters.Controlling_Rows_Default
                        End If
                    End If
                End With
                ' Adds the delivery row's quantity to its own QTT_Invoiced and to the order row's
                ' QTT_Invoiced, and zeroes the delivery row's QTT_Will.
                Dim Diff As Double = itm.QTT
                itm.QTT_Invoiced += Diff
                itm.QTT_Will = 0
                Dim aOR As OrderInRows = aOs.GetObject(Of OrderInRows)(itm.StorageOutRowsInRows.StorageOutRows.OrderInRows)
                aOR.QTT_Invoiced += Diff
            Next
            ' Adds the order's other rows that have a positive QTT_Process, and adds that quantity
            ' to each one's QTT_Invoiced.
            If aOIH.OrderInRowsOther.Count > 0 Then
                For Each itm In aOIH.OrderInRowsOther
                    If itm.QTT_Process > 0 Then
                        Dim aInvoiceRows1 As InvoiceRows = New InvoiceRows(aOs.Session)
                        With aInvoiceRows1
                            .InvoiceHeader = aInvoice
                            .OrderInRowsOther = itm
                            .QTT = itm.QTT_Process
                            itm.QTT_Invoiced += itm.QTT_Process
                            ' For HUF invoices, the HUF prices are copied directly. For any other
                            ' currency, the DEV prices are copied and the HUF prices are DEV times
                            ' the popup's CurrencyRate. Example: DEV 10 at rate 400 gives HUF
                            ' 4000.
                            If aInvoice.CurrencyName.ShortName = "HUF" Then
                                .DiscountPriceHUF = itm.DiscountPriceHUF
                                .ListPriceHUF = itm.ListPriceHUF
                            Else
                                .DiscountPriceDEV = itm.DiscountPriceDEV
                                .DiscountPriceHUF = itm.DiscountPriceDEV * aORI_Invoice_Popup.CurrencyRate
                                .ListPriceDEV = itm.ListPriceDEV
                                .ListPriceHUF = itm.ListPriceDEV * aORI_Invoice_Popup.CurrencyRate
                            End If
                            .InvoiceRowtype = eInvoiceRowType.FromOrder
                            .VAT = itm.VAT
                            .Units = itm.Units
                            .UniqueObjects = itm.UniqueObjects
                            .CostHolder = itm.CostHolder
                            .CostPlace = itm.CostPlace
                            .QualityOption = itm.QualityOption
                            .Description = itm.Description
                            .ShortName = itm.ShortName
                            .CustomsTariffs = itm.CustomsTariffs
                            ' RowIndex is the invoice's current row count, so these rows are
                            ' numbered after the rows built from the delivery note.
                            .RowIndex = aInvoice.InvoiceRows.Count
                        End With
                    End If
                Next
            End If
            ' The first commit saves the delivery note, the invoice and the quantity changes. If
            ' RecalculateInvoice then throws, those records stay saved without the recalculated
            ' values.
            aOs.CommitChanges()

            aInvoice.RecalculateInvoice(aInvoice, aOs)
            aOs.CommitChanges()

            ' Refreshes the view so the new documents and quantities appear.
            Me.Frame.GetController(Of RefreshController)().RefreshAction.DoExecute()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Supplies the storno popup's view: a new ORI_Storno_DeliveryNoteOut_PopUp object in its own
    ''' object space, shown in the named detail view. An error is shown as a message box, and e.View
    ''' then stays unset.
    ''' </summary>
    Private Sub aORI_Storno_DeliveryNoteOut_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aORI_Storno_DeliveryNoteOut.CustomizePopupWindowParams
        Try
            Dim aOS As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

            Dim aPersistentObject As ORI_Storno_DeliveryNoteOut_PopUp = New ORI_Storno_DeliveryNoteOut_PopUp(aOS.Session)
            e.View = Application.CreateDetailView(aOS, "ORI_Storno_DeliveryNoteOut_PopUp_DetailView", False, aPersistentObject)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

#End Region

End Class

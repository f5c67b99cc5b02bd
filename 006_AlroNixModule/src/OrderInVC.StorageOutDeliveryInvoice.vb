' Turns an incoming order into three documents in one action: a finalized storage-out, an outgoing
' delivery note and an invoice (final or proforma), then previews their reports. The single
' Execute handler validates the order rows and then locks the StorageComputed stock table. It
' allocates each row's process quantity first-in-first-out across finalized stock intake rows,
' then writes the movement events and chains delivery note rows and invoice rows off the same
' storage allocations. All edits go through one object space that is committed at the end, and the
' lock is released in the Finally block on every exit path.
Imports System.Linq
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports AlroNix.Module.Reporting
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.XtraReports.UI

Partial Public Class OrderInVC
    Inherits ViewController


    ''' <summary>
    ''' Runs after the popup is confirmed: the popup object supplies storage, move type, customer,
    ''' currency, payment and numbering choices, while the order rows supply products, quantities
    ''' and prices.
    ''' </summary>
    Private Sub aOrderInStorageOutDeliveryNoteOutInvoice_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aOrderInStorageOutDeliveryNoteOutInvoice.Execute
        ' All documents are built in this object space and saved together by the commits near the
        ' end; the separate unit of work on the same data layer serves only the lock calls.
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)
        ' The current user is reloaded into this object space so it can be passed to the locking
        ' module and the Finally block.
        Dim curUser As User = os.GetObject(Of User)(TryCast(SecuritySystem.CurrentUser, User))

        Try
            ' Only the first selected order is processed, reloaded by key so its rows belong to
            ' this object space.
            Dim _OrderInHeader As OrderInHeader = os.GetObjectByKey(Of OrderInHeader)(TryCast(View.SelectedObjects(0), OrderInHeader).Oid)
            Dim _POPUP As ORI_Invoice_Popup = os.GetObject(Of ORI_Invoice_Popup)(TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup))
            Dim tmpStorageComputed As StorageComputed

            ' An order with no rows throws; the Catch block shows the message, so no document is
            ' created.
            If _OrderInHeader.OrderInRows.Count = 0 Then
                Throw New Exception("*A megrendelésnek nincs egyetlen sora sem!")
            End If
            ' Collects the rows that will be stored out and invoiced; any failed check below
            ' returns at once, so nothing is created unless every row passes.
            Dim SelectedObjects As New ArrayList
            'Nemely sort ki kell venni a Tárolt / számlára kerülhető sorok közül
            For Each v As OrderInRows In _OrderInHeader.OrderInRows
                ' Rows with zero or negative QTT_Process are skipped silently and appear on no
                ' document.
                If v.QTT_Process > 0 Then
                    ' Each check adds the pending quantity to what was already moved and compares
                    ' it with the ordered quantity: with QTT 10, QTT_Storaged 6, QTT_Storaged_Will
                    ' 0 and QTT_Process 5 the sum is 11, so the row is rejected.
                    If v.QTT_Process + v.QTT_Storaged + v.QTT_Storaged_Will > v.QTT Then
                        MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\OrderInRows", "TooMutchQuantityInOrderIn"), v.RowIndex, v.QTT_Process + v.QTT_Storaged + v.QTT_Storaged_Will, v.QTT), MsgBoxStyle.Information, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                        Return
                    End If
                    If v.QTT_Process + v.QTT_DeliveryNoted > v.QTT Then
                        MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\OrderInRows", "TooMutchQuantityInOrderIn"), v.RowIndex, v.QTT_Process + v.QTT_DeliveryNoted, v.QTT), MsgBoxStyle.Information, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                        Return
                    End If
                    If v.QTT_Process + v.QTT_Invoiced > v.QTT Then
                        MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\OrderInRows", "TooMutchQuantityInOrderIn"), v.RowIndex, v.QTT_Process + v.QTT_Invoiced, v.QTT), MsgBoxStyle.Information, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                        Return
                    End If

                    ' Stock is looked up by the popup's storage and the row's product; no
                    ' StorageComputed record means the product was never stocked there.
                    tmpStorageComputed = os.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? AND Products=?", os.GetObjectByKey(Of Storage)(_POPUP.Storage.Oid), os.GetObjectByKey(Of Products)(v.Products.Oid)))
                    If tmpStorageComputed Is Nothing Then
                        MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "NoProductsInStorage"), v.RowIndex, v.Products.ShortName, _POPUP.Storage.ShortName), MsgBoxStyle.Information, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                        Return
                    End If
                    ' The free quantity must cover the whole process quantity of this row; rows of
                    ' the same product are each checked against the same unreduced free quantity.
                    If tmpStorageComputed.QTTFree < v.QTT_Process Then
                        MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "NoProductsInStorage"), v.RowIndex, v.Products.ShortName, _POPUP.Storage.ShortName), MsgBoxStyle.Information, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                        Return
                    End If
                    ' The minimum selling price check runs only when the model option
                    ' RequreMinimumPriceCheck is on, comparing the stock's minimum HUF price with
                    ' the row's final HUF price.
                    If tmpStorageComputed IsNot Nothing AndAlso TryCast(Application.Model.Options, IModelOptionsExtender).RequreMinimumPriceCheck = True Then
                        If tmpStorageComputed.MimumumPriceOutHUF > v.FinalPriceHUF Then
                            MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "BadMinimumPrice"), v.RowIndex, v.Products.ShortName, tmpStorageComputed.MimumumPriceOutHUF, v.FinalPriceHUF), MsgBoxStyle.Information, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                            Return
                        End If
                    End If

                    SelectedObjects.Add(os.GetObjectByKey(Of OrderInRows)(v.Oid))
                End If
            Next
            ' Reached when no row had a positive process quantity.
            If SelectedObjects.Count = 0 Then
                MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\OrderInRows", "NoSelectionforStorageOutandDeliveryNoteOut")), MsgBoxStyle.Information, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                Return
            End If
            Dim iLock As LockingObject, _Er As String, _MBError As String

            ' Locks the StorageComputed table with key "-" for the current user; if someone else
            ' holds it, the lock record is found under the table name plus "--" so the holder's
            ' name and the lock time can be shown.
            If LockingModule.LockObject(uow, GetType(StorageComputed), "-", curUser) = False Then
                ' Tábla objektum lekérdezése / Fetch table object
                iLock = os.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name & "--"))

                ' Felhasználó név lekérdezése a mező kitöltése előtt / Get User Name before cell edit
                _Er = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageOutByLocking")
                _MBError = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError")

                MsgBox(String.Format(_Er, iLock.User.FullName, iLock.ObjectCreated), MsgBoxStyle.Information, _MBError)
                ' Returning inside Try still runs the Finally block, so UnLockObject is also
                ' called on this path and on the earlier validation returns.
                Return
            End If

            ' The storage-out header's storage comes from the chosen move type's storage, and that
            ' storage is the one used for the allocation and reservation queries below.
            Dim _StorageOutHeader As StorageOutHeader = New StorageOutHeader(os.Session)
            With _StorageOutHeader
                .Active = True
                .CustomersFrom = os.GetObjectByKey(Of CustomersFrom)(_OrderInHeader.CustomersFrom.Oid)
                .Customers = os.GetObjectByKey(Of Customers)(_OrderInHeader.Customers.Oid)
                .StorageMoveType = os.GetObjectByKey(Of StorageMoveType)(_POPUP.StorageMoveType.Oid)
                .Storage = os.GetObjectByKey(Of Storage)(_POPUP.StorageMoveType.Storage.Oid)
            End With
            ' These accumulators are reused for every order row and reset at the top of each
            ' iteration; PriceHUF is used below as the free quantity of an intake row.
            Dim QTT As Double = 0, PriceHUF As Double = 0, QTT_ReservedOut As Double = 0, QTT_ReservedOut_Total As Double = 0
            Dim _StorageInRows As XPCollection(Of StorageInRows)
            Dim _StorageComputed As StorageComputed
            Dim _StorageOutReservedRows As XPCollection(Of StorageOutRows)

            For Each v As OrderInRows In SelectedObjects
                QTT = 0
                PriceHUF = 0
                QTT_ReservedOut = 0
                QTT_ReservedOut_Total = 0
                ' One storage-out row per validated order row, linked back to the order row so
                ' later steps can reach its prices and counters.
                Dim _StorageOutRows As New StorageOutRows(os.Session)
                With _StorageOutRows
                    .StorageOutHeader = _StorageOutHeader
                    .Products = os.GetObjectByKey(Of Products)(v.Products.Oid)
                    .OrderInRows = os.GetObjectByKey(Of OrderInRows)(v.Oid)
                End With

                ' InTransaction evaluation makes the query see uncommitted changes in this
                ' session, so QTT_Out_Will raised for an earlier order row of the same product is
                ' already counted here.
                _StorageInRows = New XPCollection(Of StorageInRows)(PersistentCriteriaEvaluationBehavior.InTransaction, os.Session, CriteriaOperator.Parse("StorageInHeader.Storage=? and StorageInHeader.IsEditable=False and StorageInHeader.IsStorno=False and Products=?", _StorageOutHeader.Storage, os.GetObjectByKey(Of Products)(v.Products.Oid)))
                ' Sorting by intake header creation date makes the allocation first-in-first-out.
                _StorageInRows.Sorting.Add(New SortProperty("StorageInHeader.CreateDate", DevExpress.Xpo.DB.SortingDirection.Ascending))

                QTT = v.QTT_Process

                For Each _StorageInRow As StorageInRows In _StorageInRows
                    ' Free quantity of an intake row is its quantity minus what is already out and
                    ' what is reserved to go out.
                    PriceHUF = _StorageInRow.QTT - _StorageInRow.QTT_Out - _StorageInRow.QTT_Out_Will
                    If PriceHUF > 0 Then
                        ' Partial take: the whole free amount is reserved and the loop moves on.
                        ' With QTT_Process 10 and free amounts 4 then 8, the first row gives 4 (6
                        ' left) and the second gives 6 through the Else branch, which ends the
                        ' loop.
                        If PriceHUF < QTT Then
                            _StorageInRow.QTT_Out_Will += PriceHUF
                            _StorageOutRows.QTT_Will += PriceHUF
                            _StorageInRow.Save()
                            QTT -= PriceHUF
                            ' Searching in transaction finds a link created earlier in this run,
                            ' so a repeated pair adds to the existing link instead of creating a
                            ' second one.
                            Dim _StorageOutRowsInRows_Old As StorageOutRowsInRows = os.FindObject(Of StorageOutRowsInRows)(CriteriaOperator.Parse("StorageInRows=? and StorageOutRows=?", _StorageInRow, _StorageOutRows), True)
                            If _StorageOutRowsInRows_Old IsNot Nothing Then
                                _StorageOutRowsInRows_Old.QTT += PriceHUF
                            Else
                                Dim _StorageOutRowsInRows_New As New StorageOutRowsInRows(os.Session)
                                _StorageOutRowsInRows_New.StorageInRows = _StorageInRow
                                _StorageOutRowsInRows_New.StorageOutRows = _StorageOutRows
                                _StorageOutRowsInRows_New.QTT = PriceHUF
                            End If
                        Else
                            ' The remaining quantity fits in this intake row, so it is reserved in
                            ' full and the loop exits; if the intake rows run out first, the loop
                            ' ends with only part of the quantity reserved.
                            _StorageInRow.QTT_Out_Will += QTT
                            _StorageOutRows.QTT_Will += QTT
                            Dim _StorageOutRowsInRows_Old As StorageOutRowsInRows = os.FindObject(Of StorageOutRowsInRows)(CriteriaOperator.Parse("StorageInRows=? and StorageOutRows=?", _StorageInRow, _StorageOutRows), True)
                            If _StorageOutRowsInRows_Old IsNot Nothing Then
                                _StorageOutRowsInRows_Old.QTT += QTT
                            Else
                                Dim _StorageOutRowsInRows_New As New StorageOutRowsInRows(os.Session)
                                _StorageOutRowsInRows_New.StorageInRows = _StorageInRow
                                _StorageOutRowsInRows_New.StorageOutRows = _StorageOutRows
                                _StorageOutRowsInRows_New.QTT = QTT
                            End If
                            Exit For
                        End If
                    End If
                Next
                ' Numbers the row by the header's current row count.
                _StorageOutRows.RowIndex = _StorageOutHeader.StorageOutRows.Count
                ' Finds the stock record in transaction so edits made for an earlier row of the
                ' same product are visible.
                _StorageComputed = os.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? and Products=?", _StorageOutHeader.Storage, os.GetObjectByKey(Of Products)(v.Products.Oid)), True)
                QTT_ReservedOut = _StorageComputed.QTTReservedOut

                ' Totals QTT_Will of all storage-out rows for this product and storage, the new
                ' in-memory rows included, to rebuild the reserved figure.
                _StorageOutReservedRows = New XPCollection(Of StorageOutRows)(PersistentCriteriaEvaluationBehavior.InTransaction, os.Session, CriteriaOperator.Parse("QTT_Will>0 and StorageOutHeader.Storage=? and Products=?", _StorageOutHeader.Storage, os.GetObjectByKey(Of Products)(v.Products.Oid)))
                For Each _StorageOutReservedRow As StorageOutRows In _StorageOutReservedRows
                    QTT_ReservedOut_Total += _StorageOutReservedRow.QTT_Will
                Next
                ' Free stock drops only by the growth in reservations: with QTTReservedOut 5 and a
                ' new total of 12, QTTFree falls by 7 and QTTReservedOut becomes 12.
                _StorageComputed.QTTFree -= (QTT_ReservedOut_Total - QTT_ReservedOut)
                _StorageComputed.QTTReservedOut = QTT_ReservedOut_Total

            Next
            Dim _StorageMoveEvents As XPCollection(Of StorageMoveEvents)
            Dim _OrderInRows_Old As OrderInRows, _NewQTT As Double
            ' Second pass finalizes each storage-out row: each allocation link moves its quantity
            ' from reserved to out on the intake row and gets a movement event.
            For Each v As StorageOutRows In _StorageOutHeader.StorageOutRows
                Dim _StorageOutRowsInRows As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(PersistentCriteriaEvaluationBehavior.InTransaction, os.Session, CriteriaOperator.Parse("StorageOutRows=?", v))
                For Each _StorageOutRowsInRow As StorageOutRowsInRows In _StorageOutRowsInRows
                    If _StorageOutRowsInRow.QTT > 0 Then
                        '
                        ' FUTÁSI ESEMÉNYEK LÉTREHOZÁSA MÉG AZELŐTT, HOGY A TÉNYLEGES TÉTELEK MÓDOSULTAK VOLNA
                        '
                        _StorageMoveEvents = New XPCollection(Of StorageMoveEvents)(PersistentCriteriaEvaluationBehavior.InTransaction, os.Session, CriteriaOperator.Parse("StorageInRows=?", _StorageOutRowsInRow.StorageInRows))
                        ' Newest event first, so item 0 carries the latest running free balance of
                        ' that intake row.
                        _StorageMoveEvents.Sorting.Add(New SortProperty("ObjectCreated", DevExpress.Xpo.DB.SortingDirection.Descending))

                        _StorageOutRowsInRow.StorageInRows.QTT_Out += _StorageOutRowsInRow.QTT
                        _StorageOutRowsInRow.StorageInRows.QTT_Out_Will -= _StorageOutRowsInRow.QTT
                        Dim _StorageMoveEvent As New StorageMoveEvents(os.Session)
                        _StorageMoveEvent.StorageInRows = _StorageOutRowsInRow.StorageInRows
                        _StorageMoveEvent.StorageOutRows = _StorageOutRowsInRow.StorageOutRows
                        ' The event continues the intake row's running balance: a previous
                        ' QTT_Free_After of 8 and an outgoing 3 give before 8, QTT -3 and after 5;
                        ' without earlier events it starts from 0.
                        If _StorageMoveEvents.Count > 0 Then
                            _StorageMoveEvent.QTT_Free_Before = _StorageMoveEvents(0).QTT_Free_After
                        Else
                            _StorageMoveEvent.QTT_Free_Before = 0
                        End If
                        _StorageMoveEvent.QTT = (-1 * _StorageOutRowsInRow.QTT)
                        _StorageMoveEvent.QTT_Free_After = _StorageMoveEvent.QTT_Free_Before + _StorageMoveEvent.QTT
                        _StorageMoveEvent.MoveEventsType = eMoveEventsType.StorageOutFinal
                        _StorageMoveEvent.ExecutionDate = _StorageOutRowsInRow.StorageOutRows.StorageOutHeader.CreateDate
                    End If
                Next
                ' The reserved quantity becomes the row's actual out quantity, and the order row
                ' records it as stored and clears its process quantity.
                v.QTT += v.QTT_Will
                If v.OrderInRows IsNot Nothing Then
                    _NewQTT = v.QTT_Will
                    _OrderInRows_Old = os.GetObjectByKey(Of OrderInRows)(v.OrderInRows.Oid)
                    _OrderInRows_Old.QTT_Storaged += v.QTT_Will
                    _OrderInRows_Old.QTT_Process = 0
                End If
                _StorageComputed = os.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?", v.Products, v.StorageOutHeader.Storage), True)
                ' Releases this row's reservation from stock; QTTFree was already lowered in the
                ' first pass, so it is not touched here.
                _StorageComputed.QTTReservedOut -= v.QTT_Will
                v.QTT_Will = 0
            Next
            ' The storage-out is locked from editing and marked finalized before the delivery note
            ' is built on it.
            _StorageOutHeader.IsEditable = False
            _StorageOutHeader.IsFinalized = True

            Dim _DeliveryNoteOutHeader As New DeliveryNoteOutHeader(os.Session)
            With _DeliveryNoteOutHeader
                .CurrencyName = os.GetObject(Of CurrencyName)(_POPUP.CurrencyName)
                .Customers = os.GetObject(Of Customers)(_POPUP.Customers)
                .CustomersFrom = os.GetObject(Of CustomersFrom)(_POPUP.CustomersFrom)
                ' The creation date comes from the database server time rather than the local
                ' clock.
                .DateCreated = GeneralFunction.GetSQLTime(os.Session)
                .DateExecution = os.GetObject(Of Date)(_POPUP.DateExecution)
                .Note = os.GetObject(Of String)(_POPUP.Description)
                .QualityOption = os.GetObject(Of QualityOption)(_POPUP.QualityOption)
                .ShipmentOption = os.GetObject(Of ShipmentOption)(_POPUP.ShipmentOption)
                .TransportAddress = os.GetObject(Of Address)(_POPUP.TransportAddress)
                .DeliveryNoteOutType = os.GetObject(Of DeliveryNoteOutType)(_POPUP.DeliveryNoteOutType)
            End With

            ' One delivery note row per allocation link, so an order row filled from two intake
            ' rows yields two delivery note rows and later two invoice rows.
            For Each v As StorageOutRows In _StorageOutHeader.StorageOutRows
                Dim _StorageOutRowsInRows As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(PersistentCriteriaEvaluationBehavior.InTransaction, os.Session, CriteriaOperator.Parse("StorageOutRows=?", v))
                For Each _StorageOutRowsInRow As StorageOutRowsInRows In _StorageOutRowsInRows
                    Dim _DeliveryNoteOutRows As New DeliveryNoteOutRows(os.Session)
                    With _DeliveryNoteOutRows
                        .DeliveryNoteOutHeader = _DeliveryNoteOutHeader
                        .RowIndex = _DeliveryNoteOutHeader.DeliveryNoteOutRows.Count
                        .QTT = _StorageOutRowsInRow.QTT
                        .StorageOutRowsInRows = _StorageOutRowsInRow
                    End With

                    QTT = _StorageOutRowsInRow.QTT
                    ' The link records what went onto the delivery note, and the order row's
                    ' delivered counter grows by the same amount.
                    _StorageOutRowsInRow.QTT_To_DeliveryOut += QTT
                    _StorageOutRowsInRow.QTT_Will = 0

                    ' Every storage-out row here came from an order row, so OrderInRows is set on
                    ' each one.
                    _OrderInRows_Old = os.GetObjectByKey(Of OrderInRows)(_StorageOutRowsInRow.StorageOutRows.OrderInRows.Oid)
                    _OrderInRows_Old.QTT_DeliveryNoted += QTT
                Next
            Next

            _DeliveryNoteOutHeader.IsEditable = False

            Dim _InvoiceHeader As New InvoiceHeader(os.Session)
            With _InvoiceHeader
                .InvoiceType = os.GetObjectByKey(Of InvoiceType)(_POPUP.InvoiceType.Oid)
                .CustomersFrom = os.GetObjectByKey(Of CustomersFrom)(_POPUP.CustomersFrom.Oid)
                .Customers = os.GetObjectByKey(Of Customers)(_POPUP.Customers.Oid)
                .DateCreated = _POPUP.DateCreated
                .DateExecution = _POPUP.DateExecution
                .PaymentOption = os.GetObjectByKey(Of PaymentOption)(_POPUP.PaymentOption.Oid)
                .DatePaymentMode = .PaymentOption.DatePaymentMode
                .ShipmentOption = os.GetObjectByKey(Of ShipmentOption)(_POPUP.ShipmentOption.Oid)
                .CurrencyName = os.GetObjectByKey(Of CurrencyName)(_POPUP.CurrencyName.Oid)
                ' Bank details are copied only for payment options that are not cash.
                If .PaymentOption.PayMode = ePayMode.InCash Then
                Else
                    .BankInformation = os.GetObjectByKey(Of BankInformation)(_POPUP.BankInformation.Oid)
                End If
                .Description = _POPUP.Description
            End With
            InvoiceHeaderSavedSettings(_InvoiceHeader)
            ' Payment date: continuous payment uses the execution date; otherwise the popup's date
            ' when IsAPCSheet is set; otherwise PayDay days after the creation or execution date
            ' as the option chooses, so a creation date plus PayDay 8 gives a date eight days
            ' later.
            If _InvoiceHeader.PaymentOption.PayMode = ePayMode.InContinuous Then
                _InvoiceHeader.DatePayment = _InvoiceHeader.DateExecution
            Else
                If _POPUP.IsAPCSheet = True Then
                    _InvoiceHeader.DatePayment = _POPUP.DatePayment
                Else
                    If _InvoiceHeader.PaymentOption.DatePaymentMode = eDatePaymentMode.eDateCreated Then
                        _InvoiceHeader.DatePayment = _InvoiceHeader.DateCreated.AddDays(_InvoiceHeader.PaymentOption.PayDay)
                    Else
                        _InvoiceHeader.DatePayment = _InvoiceHeader.DateExecution.AddDays(_InvoiceHeader.PaymentOption.PayDay)
                    End If
                End If
            End If
            ' When the invoice type has a proforma generator, a proforma document number is drawn
            ' here for both final and proforma invoices.
            If _InvoiceHeader.InvoiceType.NumberGeneratorProforma IsNot Nothing Then
                _InvoiceHeader.DocumentNumberProforma = CStr(_InvoiceHeader.InvoiceType.NumberGeneratorProforma.GetNewNumber(_InvoiceHeader.InvoiceType.NumberGeneratorProforma, "", ""))
            End If
            ' Only a currency other than HUF takes the exchange rate from the popup.
            If _InvoiceHeader.CurrencyName.ShortName <> "HUF" Then
                _InvoiceHeader.CurrencyRate = _POPUP.CurrencyRate
            End If
            ' A final invoice takes a new number from the main generator as both ConnectInfo and
            ' DocumentNumber; a proforma draws a further proforma number into ConnectInfo only and
            ' keeps IsProforma set.
            If _POPUP.IsFinalInvoice = True Then
                _InvoiceHeader.IsEditable = False
                _InvoiceHeader.IsProforma = False
                _InvoiceHeader.IsStorno = False
                _InvoiceHeader.ConnectInfo = CStr(_InvoiceHeader.InvoiceType.NumberGenerator.GetNewNumber(_InvoiceHeader.InvoiceType.NumberGenerator, "", ""))
                _InvoiceHeader.DocumentNumber = _InvoiceHeader.ConnectInfo
                If _POPUP.PaymentOption.PayMode = ePayMode.InCash Then
                    If _POPUP.IsLiquidAssets = True Then

                    End If
                End If
            Else
                _InvoiceHeader.IsEditable = False
                _InvoiceHeader.IsProforma = True
                _InvoiceHeader.IsStorno = False
                _InvoiceHeader.ConnectInfo = CStr(_InvoiceHeader.InvoiceType.NumberGeneratorProforma.GetNewNumber(_InvoiceHeader.InvoiceType.NumberGeneratorProforma, "", ""))
            End If

            ' Each delivery note row becomes an invoice row; prices in both HUF and DEV are copied
            ' from the originating order row, and the quantity is the delivery note row's
            ' quantity.
            For Each v As DeliveryNoteOutRows In _DeliveryNoteOutHeader.DeliveryNoteOutRows
                Dim _InvoiceRow As New InvoiceRows(os.Session)
                With _InvoiceRow
                    .InvoiceHeader = _InvoiceHeader
                    .RowIndex = _InvoiceHeader.InvoiceRows.Count
                    .OrderInRows = os.GetObject(Of OrderInRows)(v.StorageOutRowsInRows.StorageOutRows.OrderInRows)
                    .InvoiceRowtype = eInvoiceRowType.FromOrder

                    .DiscountPriceDEV = v.StorageOutRowsInRows.StorageOutRows.OrderInRows.DiscountPriceDEV
                    .DiscountPriceHUF = v.StorageOutRowsInRows.StorageOutRows.OrderInRows.DiscountPriceHUF
                    .ListPriceDEV = v.StorageOutRowsInRows.StorageOutRows.OrderInRows.ListPriceDEV
                    .ListPriceHUF = v.StorageOutRowsInRows.StorageOutRows.OrderInRows.ListPriceHUF

                    .QTT = v.QTT
                    .QualityOption = os.GetObject(Of QualityOption)(v.StorageOutRowsInRows.StorageOutRows.OrderInRows.QualityOption)
                    .ShortName = v.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.ShortName
                    .Units = os.GetObject(Of Units)(v.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.Units)
                    .VAT = os.GetObject(Of VAT)(v.StorageOutRowsInRows.StorageOutRows.OrderInRows.VAT)
                    .Description = v.StorageOutRowsInRows.StorageOutRows.OrderInRows.Description
                    .CustomsTariffs = os.GetObject(Of CustomsTariffs)(v.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.CustomsTariff)
                    .DeliveryNoteOutRows = os.GetObject(Of DeliveryNoteOutRows)(v)
                End With
                QTT = v.QTT
                ' The delivery note row and its order row both record the invoiced quantity, which
                ' feeds the QTT_Invoiced check at the top on later runs.
                v.QTT_Invoiced += QTT
                v.QTT_Will = 0
                _OrderInRows_Old = os.GetObject(Of OrderInRows)(v.StorageOutRowsInRows.StorageOutRows.OrderInRows)
                _OrderInRows_Old.QTT_Invoiced += QTT
            Next

            ' Additional order rows bypass storage and the delivery note and go straight to the
            ' invoice with their QTT_Process.
            If _OrderInHeader.OrderInRowsOther.Count > 0 Then
                For Each v As OrderInRowsOther In _OrderInHeader.OrderInRowsOther
                    Dim InvRov As New InvoiceRows(os.Session)
                    With InvRov
                        .InvoiceHeader = _InvoiceHeader
                        .OrderInRowsOther = v
                        .QTT = v.QTT_Process
                        v.QTT_Invoiced += v.QTT_Process

                        ' In HUF the stored HUF prices are used; otherwise HUF prices are derived
                        ' from DEV prices and the popup rate, so a DEV price of 10 at rate 400
                        ' gives 4000 HUF.
                        If _InvoiceHeader.CurrencyName.ShortName = "HUF" Then
                            .DiscountPriceHUF = v.DiscountPriceHUF
                            .ListPriceHUF = v.ListPriceHUF
                        Else
                            .DiscountPriceDEV = v.DiscountPriceDEV
                            .DiscountPriceHUF = v.DiscountPriceDEV * _POPUP.CurrencyRate
                            .ListPriceDEV = v.ListPriceDEV
                            .ListPriceHUF = v.ListPriceDEV * _POPUP.CurrencyRate
                        End If
                        .InvoiceRowtype = eInvoiceRowType.FromOrder
                        .VAT = v.VAT
                        .Units = v.Units
                        .UniqueObjects = v.UniqueObjects
                        .CostHolder = v.CostHolder
                        .CostPlace = v.CostPlace
                        .QualityOption = v.QualityOption
                        .Description = v.Description
                        .ShortName = v.ShortName
                        .CustomsTariffs = v.CustomsTariffs
                        .RowIndex = _InvoiceHeader.InvoiceRows.Count
                    End With
                Next
            End If

            ' The first commit saves every document and counter; RecalculateInvoice then works on
            ' the saved invoice, and the second commit stores what it changes.
            os.CommitChanges()

            _InvoiceHeader.RecalculateInvoice(_InvoiceHeader, os)

            os.CommitChanges()

            ' Refreshes the current view so the order's updated quantities show.
            Frame.GetController(Of RefreshController)().RefreshAction.DoExecute()

            Dim _ReportData As ReportData

            ' The delivery note preview opens only when its type has a report, filtered by the
            ' delivery note's document number.
            If _DeliveryNoteOutHeader.DeliveryNoteOutType.ReportData IsNot Nothing Then
                _ReportData = os.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", _DeliveryNoteOutHeader.DeliveryNoteOutType.ReportData.Oid), True)
                If _ReportData IsNot Nothing Then
                    Frame.GetController(Of ReportServiceController).ShowPreview(_ReportData, CriteriaOperator.Parse("DeliveryNoteOutHeader.DocumentNumber =?", _DeliveryNoteOutHeader.DocumentNumber), True)
                End If
            End If

            _ReportData = Nothing
            ' A HUF invoice uses the type's ReportData; other currencies use ReportData_DEV when
            ' set, and otherwise no invoice preview opens.
            If _InvoiceHeader.CurrencyName.ShortName = "HUF" Then
                _ReportData = os.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", _InvoiceHeader.InvoiceType.ReportData.Oid), True)
            ElseIf _InvoiceHeader.InvoiceType.ReportData_DEV IsNot Nothing Then
                _ReportData = os.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", _InvoiceHeader.InvoiceType.ReportData_DEV.Oid), True)
            End If
            If _ReportData IsNot Nothing Then
                Frame.GetController(Of ReportServiceController).ShowPreview(_ReportData, CriteriaOperator.Parse("InvoiceHeader.Oid = ?", _InvoiceHeader.Oid), True)
            End If

        Catch ex As Exception
            ' Every exception, including the empty-order one, is shown as a message; changes not
            ' yet committed are dropped when the object space is disposed.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            ' Releases the lock for every exit path and disposes both the unit of work and the
            ' object space.
            LockingModule.UnLockObject(uow, GetType(StorageComputed), "-", curUser)
            uow.Dispose()
            os.Dispose()
        End Try
    End Sub

End Class

' Handles a popup action that turns the selected incoming order into a finalized storage-out
' document and a matching non-editable outgoing delivery note, all inside one new object space.
' Rows marked for processing are first checked against ordered, stored and delivery-noted
' quantities, stock availability and an optional minimum price, and only then is a lock on stock
' summaries taken. Three passes follow: stock is reserved from the oldest storage-in rows into
' pending "will" fields, the reservations are turned into final out quantities with movement
' events, and each per-lot allocation becomes a delivery note row. Everything commits together,
' the view refreshes, and the Finally block unlocks and disposes.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.XtraReports

Partial Public Class OrderInVC
    Inherits ViewController

#Region "Event"

#Region "Storage Out"

    ''' <summary>
    ''' Runs when the popup is confirmed. The popup's selected DeliveryNoteView supplies the
    ''' storage, the move type and the delivery-note header values. The first selected object of the
    ''' current view is the order that gets processed.
    ''' </summary>
    Private Sub aOrderInStorageOutDeliveryNoteOut_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aOrderInStorageOutDeliveryNoteOut.Execute
        ' New documents are created in this object space's session, so the single CommitChanges at
        ' the end saves them all together. The separate unit of work shares the data layer but is
        ' only passed to the lock and unlock calls.
        Dim objectSpace As XPObjectSpace = Application.CreateObjectSpace()
        Dim uow As New UnitOfWork(objectSpace.Session.DataLayer)
        ' The current user is brought into this object space and is passed as the owner to both
        ' LockObject and UnLockObject.
        Dim currentOwner As User = objectSpace.GetObject(Of User)(TryCast(SecuritySystem.CurrentUser, User))
        Try
            Dim pStorageComputed As StorageComputed
            ' Reloading by Oid puts the order into the new object space; any further selected
            ' orders are ignored.
            Dim pOrderInHeader As OrderInHeader = objectSpace.GetObjectByKey(Of OrderInHeader)(TryCast(View.SelectedObjects(0), OrderInHeader).Oid)
            Dim pDeliveryNoteView As DeliveryNoteView

            pDeliveryNoteView = objectSpace.GetObject(Of DeliveryNoteView)(TryCast(e.PopupWindow.View.SelectedObjects(0), DeliveryNoteView))

            ' An order without rows is rejected before any stock work starts.
            If pOrderInHeader.OrderInRows.Count <= 0 Then
                Throw New Exception(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\OrderInRows", "NoRowsInOrder"), String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain"))))
            End If

            Dim pArrayOrderIn As New ArrayList
            For Each row As OrderInRows In pOrderInHeader.OrderInRows
                ' Rows whose QTT_Process is zero or negative are skipped, so they appear neither
                ' on the storage out nor on the delivery note.
                If row.QTT_Process > 0 Then
                    ' Example: QTT 10, QTT_Storaged 4, QTT_Storaged_Will 3 and QTT_Process 4 give
                    ' 11 > 10, so the row is rejected.
                    If row.QTT_Process + row.QTT_Storaged + row.QTT_Storaged_Will > row.QTT Then
                        Throw New Exception(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\OrderInRows", "TooMutchQuantityInOrderIn"), row.RowIndex, row.QTT_Process + row.QTT_Storaged + row.QTT_Storaged_Will, row.QTT) & String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                    End If
                    ' The same limit applies to delivery-noted quantity: QTT 10, QTT_DeliveryNoted
                    ' 7 and QTT_Process 4 give 11 and are rejected.
                    If row.QTT_Process + row.QTT_DeliveryNoted > row.QTT Then
                        Throw New Exception(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\OrderInRows", "TooMutchQuantityInOrderIn"), row.RowIndex, row.QTT_Process + row.QTT_DeliveryNoted, row.QTT) & String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                    End If

                    ' Looks up the stock summary for the popup's storage and this product. A
                    ' missing summary and a QTTFree below the requested quantity raise the same
                    ' message.
                    pStorageComputed = objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage.Oid=? AND Products.Oid=?", pDeliveryNoteView.Storage.Oid, row.Products.Oid))
                    If pStorageComputed Is Nothing Then
                        Throw New Exception(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "NoProductsInStorage"), row.RowIndex, row.Products.ShortName, pDeliveryNoteView.Storage.ShortName) & vbCrLf & String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                    Else
                        If pStorageComputed.QTTFree < row.QTT_Process Then
                            Throw New Exception(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "NoProductsInStorage"), row.RowIndex, row.Products.ShortName, pDeliveryNoteView.Storage.ShortName) & vbCrLf & String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                        End If

                    End If
                    If Not pStorageComputed Is Nothing Then
                        ' The minimum-price check runs only when the model option is enabled. It
                        ' compares the row's final HUF price with the stock's minimum outgoing HUF
                        ' price.
                        Dim pOption1 = TryCast(Application.Model.Options, IModelOptionsExtender)
                        If pOption1.RequreMinimumPriceCheck Then
                            If row.FinalPriceHUF < pStorageComputed.MimumumPriceOutHUF Then
                                Throw New Exception(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "BadMinimumPrice"), row.RowIndex, row.Products.ShortName, pStorageComputed.MimumumPriceOutHUF, row.FinalPriceHUF) & vbCrLf & String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                            End If
                        End If
                    End If

                    ' Only rows that pass every check are collected. A single failing row aborts
                    ' the whole action before any document is created.
                    pArrayOrderIn.Add(objectSpace.GetObjectByKey(Of OrderInRows)(row.Oid))
                End If
            Next

            ' Reached when no row had a positive process quantity.
            If pArrayOrderIn.Count = 0 Then
                Throw New Exception(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\OrderInRows", "NoSelectionforStorageOutandDeliveryNoteOut") & vbCrLf & String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
            End If

            ' The stock-summary lock is taken only after validation. If another user holds it,
            ' that holder's name and lock time are shown and the method returns; the Finally block
            ' still runs.
            If Not LockingModule.LockObject(uow, GetType(StorageComputed), "-", currentOwner) Then
                Dim pLockingObject As LockingObject
                pLockingObject = objectSpace.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name & "--"))
                MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking"), pLockingObject.User.FullName, pLockingObject.ObjectCreated), MsgBoxStyle.Information, CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError"))
                Exit Sub
            End If

            'Create Storage Out
            Dim pStorageOutHeader As StorageOutHeader
            ' The header is created in the object space session. Customers come from the order,
            ' while the storage and move type come from the popup.
            pStorageOutHeader = New StorageOutHeader(objectSpace.Session)
            With pStorageOutHeader
                .Active = True
                .CustomersFrom = objectSpace.GetObjectByKey(Of CustomersFrom)(pOrderInHeader.CustomersFrom.Oid)
                .Customers = objectSpace.GetObjectByKey(Of Customers)(pOrderInHeader.Customers.Oid)
                .StorageMoveType = objectSpace.GetObjectByKey(Of StorageMoveType)(pDeliveryNoteView.StorageMoveType.Oid)
                .Storage = objectSpace.GetObjectByKey(Of Storage)(pDeliveryNoteView.Storage.Oid)
            End With

            ' First pass: for each collected order row, build one storage-out row and reserve
            ' stock lot by lot.
            For Each row As OrderInRows In pArrayOrderIn
                Dim total As Double

                Dim QTT_Process As Double
                Dim QTT_Storage As Double
                Dim QTT_Reserverd As Double

                QTT_Process = 0
                QTT_Storage = 0
                QTT_Reserverd = 0
                total = 0

                ' The row is linked to its header and to the originating order row; later passes
                ' rely on both links.
                Dim pStorageOutRows As New StorageOutRows(pStorageOutHeader.Session)
                With pStorageOutRows
                    .StorageOutHeader = pStorageOutHeader
                    .Products = objectSpace.GetObjectByKey(Of Products)(row.Products.Oid)
                    .OrderInRows = objectSpace.GetObjectByKey(Of OrderInRows)(row.Oid)
                End With

                'Fill Storage Out Rows
                '---------------------

                Dim pSICollection As XPCollection(Of StorageInRows) = New XPCollection(Of StorageInRows)(PersistentCriteriaEvaluationBehavior.InTransaction, objectSpace.Session, CriteriaOperator.Parse("StorageInHeader.Storage=? and StorageInHeader.IsEditable=False and StorageInHeader.IsStorno=False and Products=?", pStorageOutHeader.Storage, objectSpace.GetObjectByKey(Of Products)(row.Products.Oid)))
                ' The collection holds finalized, non-reversed storage-ins of the same storage and
                ' product, evaluated in transaction so uncommitted changes count. Sorting by
                ' creation date consumes the oldest lots first.
                pSICollection.Sorting.Add(New SortProperty("StorageInHeader.CreateDate", DevExpress.Xpo.DB.SortingDirection.Ascending))

                ' Holds the quantity still to be allocated for this order row.
                QTT_Process = row.QTT_Process
                For Each pSI As StorageInRows In pSICollection
                    'FREE Calculation
                    QTT_Storage = pSI.QTT - pSI.QTT_Out - pSI.QTT_Out_Will

                    ' A lot's free quantity is QTT minus QTT_Out minus QTT_Out_Will; lots with
                    ' nothing free are skipped.
                    If QTT_Storage > 0 Then
                        ' Example: 7 needed, with lots of free 5 and then 4. The first lot gives
                        ' all 5, leaving 2. The second lot gives 2 through the Else branch, and
                        ' the loop exits.
                        If QTT_Storage < QTT_Process Then
                            pSI.QTT_Out_Will += QTT_Storage
                            pStorageOutRows.QTT_Will += QTT_Storage
                            QTT_Process = QTT_Process - QTT_Storage

                            'StorageOutRowsInRows
                            Dim x As StorageOutRowsInRows = objectSpace.FindObject(Of StorageOutRowsInRows)(CriteriaOperator.Parse("StorageInRows=? and StorageOutRows=?", pSI, pStorageOutRows), True)
                            ' FindObject with in-transaction search also sees link records created
                            ' earlier in this session, so a repeated lot/row pair accumulates
                            ' instead of duplicating.
                            If Not x Is Nothing Then
                                x.QTT += QTT_Storage
                            Else
                                x = New StorageOutRowsInRows(pStorageOutHeader.Session)
                                x.StorageInRows = pSI
                                x.StorageOutRows = pStorageOutRows
                                x.QTT = QTT_Storage
                            End If
                        Else
                            ' The remaining quantity fits in this lot, so it is reserved in full
                            ' and the search stops.
                            pSI.QTT_Out_Will += QTT_Process
                            pStorageOutRows.QTT_Will += QTT_Process
                            'StorageOutRowsInRows

                            Dim x As StorageOutRowsInRows = objectSpace.FindObject(Of StorageOutRowsInRows)(CriteriaOperator.Parse("StorageInRows=? and StorageOutRows=?", pSI, pStorageOutRows), True)
                            If Not x Is Nothing Then
                                x.QTT += QTT_Process
                            Else
                                x = New StorageOutRowsInRows(pStorageOutHeader.Session)
                                x.StorageInRows = pSI
                                x.StorageOutRows = pStorageOutRows
                                x.QTT = QTT_Process
                            End If
                            Exit For
                        End If
                    End If
                Next

                ' The header's row count already includes this row through the association set
                ' above, so the numbering starts at 1.
                pStorageOutRows.RowIndex = pStorageOutHeader.StorageOutRows.Count

                'Storage Free Calc
                '------------------
                pStorageComputed = objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? and Products=?", pStorageOutHeader.Storage, objectSpace.GetObjectByKey(Of Products)(row.Products.Oid)), True)

                ' Remembers the reserved quantity from before this row so that only the increase
                ' is taken from QTTFree.
                QTT_Reserverd = pStorageComputed.QTTReservedOut

                ' Sums the pending quantity of every storage-out row for this storage and product,
                ' including the new one.
                Dim pRowsSO As XPCollection(Of StorageOutRows) = New XPCollection(Of StorageOutRows)(PersistentCriteriaEvaluationBehavior.InTransaction, objectSpace.Session, CriteriaOperator.Parse("QTT_Will>0 and StorageOutHeader.Storage=? and Products=?", pStorageOutHeader.Storage, objectSpace.GetObjectByKey(Of Products)(row.Products.Oid)))
                For Each pR As StorageOutRows In pRowsSO
                    total = total + pR.QTT_Will
                Next
                ' Example: previously reserved 3, total now 8. QTTFree drops by 5 and
                ' QTTReservedOut becomes 8.
                pStorageComputed.QTTFree = pStorageComputed.QTTFree - (total - QTT_Reserverd)
                pStorageComputed.QTTReservedOut = total
            Next

            ' Second pass: converts each row's reservation into final outgoing quantities.
            For Each pSORow As StorageOutRows In pStorageOutHeader.StorageOutRows
                Dim pSICollection As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(PersistentCriteriaEvaluationBehavior.InTransaction, objectSpace.Session, CriteriaOperator.Parse("StorageOutRows=?", pSORow))
                For Each pSI As StorageOutRowsInRows In pSICollection
                    If pSI.QTT > 0 Then
                        ' Movement events for the lot, newest first, provide the running free
                        ' balance that the new event continues.
                        Dim pSICol As XPCollection(Of StorageMoveEvents) = New XPCollection(Of StorageMoveEvents)(PersistentCriteriaEvaluationBehavior.InTransaction, objectSpace.Session, CriteriaOperator.Parse("StorageInRows=?", pSI.StorageInRows))
                        pSICol.Sorting.Add(New SortProperty("ObjectCreated", DevExpress.Xpo.DB.SortingDirection.Descending))

                        ' The allocated quantity moves from pending to actual out on the
                        ' storage-in row.
                        pSI.StorageInRows.QTT_Out += pSI.QTT
                        pSI.StorageInRows.QTT_Out_Will -= pSI.QTT

                        Dim pSME As New StorageMoveEvents(objectSpace.Session)
                        pSME.StorageInRows = pSI.StorageInRows
                        pSME.StorageOutRows = pSI.StorageOutRows

                        ' Example: the latest event has QTT_Free_After 12 and the allocation is 5.
                        ' The new event gets before 12, QTT -5 and after 7. With no earlier event,
                        ' the chain starts from 0.
                        If pSICol.Count > 0 Then
                            pSME.QTT_Free_Before = pSICol.Object(0).QTT_Free_After
                        Else
                            pSME.QTT_Free_Before = 0
                        End If

                        pSME.QTT = -1 * pSI.QTT
                        pSME.QTT_Free_After = pSME.QTT_Free_Before + pSME.QTT
                        pSME.MoveEventsType = eMoveEventsType.StorageOutFinal
                        ' The execution date is the storage-out header's creation date.
                        pSME.ExecutionDate = pSI.StorageOutRows.StorageOutHeader.CreateDate
                    End If
                Next
                ' The pending quantity becomes final on the storage-out row before QTT_Will is
                ' cleared below.
                pSORow.QTT += pSORow.QTT_Will
                ' Rows with no order row link skip the order bookkeeping.
                If pSORow.OrderInRows Is Nothing = False Then
                    Dim pQTTWill As Double = pSORow.QTT_Will
                    Dim pRow As OrderInRows = objectSpace.GetObjectByKey(Of OrderInRows)(pSORow.OrderInRows.Oid)
                    ' The order row counts the quantity as stored, and QTT_Process resets to zero
                    ' so the row is not picked again.
                    pRow.QTT_Storaged += pSORow.QTT_Will
                    pRow.QTT_Process = 0
                End If

                ' The reservation added in the first pass is released. QTTFree stays reduced,
                ' because the stock has now actually left. Example: reserved 8, row 5, leaving 3.
                pStorageComputed = objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?", pSORow.Products, pSORow.StorageOutHeader.Storage), True)
                pStorageComputed.QTTReservedOut -= pSORow.QTT_Will
                pSORow.QTT_Will = 0
            Next

            ' The storage out is closed for editing and marked final.
            pStorageOutHeader.IsEditable = False
            pStorageOutHeader.IsFinalized = True


            'Delivery Note out create
            '------------------------
            Dim pDeliveryNoteOutHeader As DeliveryNoteOutHeader
            ' The delivery note header takes its values from the popup; its creation date comes
            ' from database server time.
            pDeliveryNoteOutHeader = New DeliveryNoteOutHeader(objectSpace.Session)

            With pDeliveryNoteOutHeader
                .CurrencyName = objectSpace.GetObject(Of CurrencyName)(pDeliveryNoteView.CurrencyName)
                .Customers = objectSpace.GetObject(Of Customers)(pDeliveryNoteView.Customers)
                .CustomersFrom = objectSpace.GetObject(Of CustomersFrom)(pDeliveryNoteView.CustomersFrom)
                .DateCreated = GeneralFunction.GetSQLTime(objectSpace.Session)
                .DateExecution = objectSpace.GetObject(Of Date)(pDeliveryNoteView.DateExecution)
                .Note = objectSpace.GetObject(Of String)(pDeliveryNoteView.Note)
                .QualityOption = objectSpace.GetObject(Of QualityOption)(pDeliveryNoteView.QualityOption)
                .ShipmentOption = objectSpace.GetObject(Of ShipmentOption)(pDeliveryNoteView.ShipmentOption)
                .TransportAddress = objectSpace.GetObject(Of Address)(pDeliveryNoteView.TransportAddress)
                .DeliveryNoteOutType = objectSpace.GetObject(Of DeliveryNoteOutType)(pDeliveryNoteView.DeliveryNoteOutType)
                .IsEditable = False
            End With

            'StorageOutfill
            '--------------
            For Each row As StorageOutRows In pStorageOutHeader.StorageOutRows
                Dim pOrderInRows As OrderInRows
                ' Third pass: every allocation link of each storage-out row becomes one delivery
                ' row, so a row drawn from two lots yields two delivery rows.
                Dim pSIRCollection As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(PersistentCriteriaEvaluationBehavior.InTransaction, objectSpace.Session, CriteriaOperator.Parse("StorageOutRows=?", row))
                For Each x As StorageOutRowsInRows In pSIRCollection
                    Dim xParam As Double = 0
                    Dim pDeliveryNoteOutRows As New DeliveryNoteOutRows(objectSpace.Session)

                    With pDeliveryNoteOutRows
                        .DeliveryNoteOutHeader = pDeliveryNoteOutHeader
                        ' The row index follows the same count-based numbering as the storage-out
                        ' rows.
                        .RowIndex = pDeliveryNoteOutHeader.DeliveryNoteOutRows.Count()

                        .QTT = x.QTT

                        .StorageOutRowsInRows = x
                    End With

                    ' The link's quantity is recorded as passed to delivery. The originating order
                    ' row's QTT_DeliveryNoted rises by the same amount, which the next run's check
                    ' at the top relies on.
                    xParam = x.QTT
                    x.QTT_To_DeliveryOut += xParam
                    x.QTT_Will = 0

                    pOrderInRows = objectSpace.GetObjectByKey(Of OrderInRows)(x.StorageOutRows.OrderInRows.Oid)
                    pOrderInRows.QTT_DeliveryNoted += xParam

                Next
            Next

            ' A single commit saves the storage out, its links, the movement events, the stock
            ' summaries, the order rows and the delivery note together.
            objectSpace.CommitChanges()

            ' Refreshes the current view so the updated order quantities appear.
            Dim refreshController As RefreshController = Frame.GetController(Of RefreshController)()
            refreshController.RefreshAction.DoExecute()

        Catch ex As Exception
            ' Validation and data errors end here; because CommitChanges was not reached, no
            ' change is saved.
            MsgBox(ex.Message, MsgBoxStyle.Critical, CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError"))
        Finally
            'unLock 
            LockingModule.UnLockObject(uow, GetType(StorageComputed), "-", currentOwner)
            ' Unlocking happens before disposal because it needs the unit of work.
            uow.Dispose()
            objectSpace.Dispose()
        End Try
    End Sub

    '------------------------------

#End Region

#End Region


End Class

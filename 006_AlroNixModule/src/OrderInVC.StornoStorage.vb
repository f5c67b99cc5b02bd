' Reverses (storno) stock-out documents reached from invoice rows, and handles popup actions on
' order-in headers. StornoDelivery and StornoStorage each reduce a list of invoice rows to the
' distinct parent headers they reference. StornoDelivery passes its headers on to
' StornoDeliveryNoteOut. StornoStorage builds mirror documents with negated quantities, returns
' allocated quantities to free stock and logs move events inside the caller's object space without
' committing it. The back-out action and StornoStorage both take a StorageComputed lock through
' LockingModule before touching stock counters. The remaining handlers prepare and run a popup
' list of reversible allocation links and a recalculation popup prefilled from the order.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

Partial Public Class OrderInVC
    Inherits ViewController

    ''' <summary>
    ''' Resolves each invoice row's delivery-note header into _onew and keeps one entry per header.
    ''' It then passes the distinct headers and the caller's output collection on to
    ''' StornoDeliveryNoteOut. Every invoice row is expected to have a DeliveryNoteOutRows with a
    ''' header.
    ''' </summary>
    Private Sub StornoDelivery(ByVal _onew As XPObjectSpace, ByVal _DeliveryHeaderNew_Collection As ArrayList, ByVal _InvoiceRows_Collection As ArrayList)

        Dim _DeliveryNoteOutHeader_Collection As New ArrayList

        Dim _testDelivery As Boolean

        For Each _InvoiceRows As InvoiceRows In _InvoiceRows_Collection

            ' The first header is added unconditionally; later ones are added only if their Oid
            ' matches none already collected, so rows on headers A, A, B yield [A, B].
            If _DeliveryNoteOutHeader_Collection.Count = 0 Then
                _DeliveryNoteOutHeader_Collection.Add(_onew.GetObject(Of DeliveryNoteOutHeader)(_InvoiceRows.DeliveryNoteOutRows.DeliveryNoteOutHeader))
            Else
                _testDelivery = True
                For Each _DeliveryNoteOutHeader As DeliveryNoteOutHeader In _DeliveryNoteOutHeader_Collection
                    If _DeliveryNoteOutHeader.Oid = _InvoiceRows.DeliveryNoteOutRows.DeliveryNoteOutHeader.Oid Then _testDelivery = False
                Next

                If _testDelivery Then _DeliveryNoteOutHeader_Collection.Add(_onew.GetObject(Of DeliveryNoteOutHeader)(_InvoiceRows.DeliveryNoteOutRows.DeliveryNoteOutHeader))

            End If
        Next

        ' An empty invoice row list leaves the collection empty and nothing is reversed.
        If _DeliveryNoteOutHeader_Collection.Count = 0 Then Exit Sub

        StornoDeliveryNoteOut(_onew, _DeliveryNoteOutHeader_Collection, _DeliveryHeaderNew_Collection)
    End Sub

    ''' <summary>
    ''' Collects the distinct StorageOutHeaders behind the invoice rows and takes the
    ''' StorageComputed lock. For each header it creates a storno header and negated rows, and flags
    ''' the original. For every allocation link it restores free stock, adds a negated link, lowers
    ''' issued and stored counters, and writes a move event. New headers are appended to
    ''' _StorageOutHeaderNew_Collection for the caller to commit.
    ''' </summary>
    Private Sub StornoStorage(ByVal _onew As XPObjectSpace, ByVal _StorageOutHeaderNew_Collection As ArrayList, ByVal _InvoiceRows_Collection As ArrayList)

        ' A separate unit of work on the same data layer carries the lock, so the lock is handled
        ' apart from _onew's pending changes.
        Dim unitOfWork1 As New UnitOfWork(_onew.Session.DataLayer)

        Dim mySecuritySystemUser As User = _onew.GetObject(DevExpress.ExpressApp.SecuritySystem.CurrentUser)

        Dim _StorageOutHeader_Collection As New ArrayList

        Dim _testStorage As Boolean

        For Each _InvoiceRows As InvoiceRows In _InvoiceRows_Collection

            If _StorageOutHeader_Collection.Count = 0 Then
                ' Path from invoice row to header is delivery-note row, then its
                ' StorageOutRowsInRows, then StorageOutRows, then StorageOutHeader; duplicates are
                ' filtered by Oid as in StornoDelivery.
                _StorageOutHeader_Collection.Add(_onew.GetObject(Of StorageOutHeader)(_InvoiceRows.DeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.StorageOutHeader))
            Else
                _testStorage = True
                For Each _StorageOutHeader As StorageOutHeader In _StorageOutHeader_Collection
                    If _StorageOutHeader.Oid = _InvoiceRows.DeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.StorageOutHeader.Oid Then _testStorage = False
                Next

                If _testStorage Then _StorageOutHeader_Collection.Add(_onew.GetObject(Of StorageOutHeader)(_InvoiceRows.DeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.StorageOutHeader))

            End If
        Next

        If _StorageOutHeader_Collection.Count = 0 Then Exit Sub

        ' The lock key is the StorageComputed type with "-". On failure, the lock record is looked
        ' up under the type name followed by "--" to show who holds it and since when, and nothing
        ' is changed.
        If LockingModule.LockObject(unitOfWork1, GetType(StorageComputed), "-", mySecuritySystemUser) = False Then

            Dim _LockingObject As LockingObject = _onew.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name & "--"))

            MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking"), _LockingObject.User.FullName, _LockingObject.ObjectCreated), vbInformation, CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError"))
            Exit Sub
        End If


        For Each _StorageOutHeader As StorageOutHeader In _StorageOutHeader_Collection

            Dim _StorageOutHeaderInStorno As StorageOutHeader

            _StorageOutHeaderInStorno = New StorageOutHeader(_onew.Session)

            With _StorageOutHeaderInStorno
                ' The storno header records the original document number as its link back to the
                ' document it reverses.
                .ConnectInfo = _StorageOutHeader.DocumentNumber
                .Storage = _onew.GetObject(_StorageOutHeader.Storage)
                .StorageMoveType = _onew.GetObject(_StorageOutHeader.StorageMoveType)
                .CustomersFrom = _onew.GetObject(_StorageOutHeader.CustomersFrom)
                .Customers = _onew.GetObject(_StorageOutHeader.Customers)
                .Active = False
                .IsStorno = True
                .IsEditable = False
            End With

            ' The original is also made inactive, non-editable and marked as storno, so both sides
            ' of the pair are frozen.
            _StorageOutHeader.IsEditable = False
            _StorageOutHeader.IsStorno = True
            _StorageOutHeader.Active = False


            For Each _StorageOutRows As StorageOutRows In _StorageOutHeader.StorageOutRows

                Dim _StorageOutRowsINStorno As StorageOutRows

                _StorageOutRowsINStorno = New StorageOutRows(_onew.Session)

                With _StorageOutRowsINStorno

                    .RowIndex = _StorageOutRows.RowIndex
                    .StorageOutHeader = _StorageOutHeaderInStorno
                    .StorageComputed = _onew.GetObject(_StorageOutRows.StorageComputed)
                    .OrderInRows = _onew.GetObject(_StorageOutRows.OrderInRows)
                    ' Quantity is the negative of the original, e.g. 5 becomes -5; planned and
                    ' to-delivery quantities start at zero.
                    .QTT = _StorageOutRows.QTT * -1
                    .QTT_Will = 0
                    .QTT_To_DeliveryOut = 0
                    .Products = _onew.GetObject(_StorageOutRows.Products)
                    .OnStorno = True
                End With

                Dim collStorageOutRowsInRows As XPCollection(Of StorageOutRowsInRows)

                ' Loads the allocation links of the original row, which tie it to the stock-in
                ' rows it consumed.
                collStorageOutRowsInRows = New XPCollection(Of StorageOutRowsInRows)(_onew.Session, CriteriaOperator.Parse("StorageOutRows=?", _onew.GetObject(_StorageOutRows)))

                For Each _StorageOutRowsInRows As StorageOutRowsInRows In collStorageOutRowsInRows

                    ' Running stock totals are found by the original header's storage and the
                    ' row's product; one such record is expected to exist.
                    Dim _StorageComputed As StorageComputed = _onew.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? AND Products=?", _onew.GetObject(_StorageOutHeader.Storage), _onew.GetObject(_StorageOutRows.Products)))

                    Dim _collStorageMoveEvents As New XPCollection(Of StorageMoveEvents)(_onew.Session, CriteriaOperator.Parse("StorageInRows=? AND StorageOutRows=?", _onew.GetObject(_StorageOutRowsInRows.StorageInRows), _onew.GetObject(_StorageOutRows)))

                    ' Descending creation order puts the latest event for this in/out pair at
                    ' index 0; its QTT_Free_After seeds the new event.
                    _collStorageMoveEvents.Sorting.Add(New SortProperty("ObjectCreated", DevExpress.Xpo.DB.SortingDirection.Descending))

                    ' The allocated quantity goes back to free stock, e.g. QTTFree 10 with a link
                    ' of 3 becomes 13.
                    _StorageComputed.QTTFree += _StorageOutRowsInRows.QTT

                    With New StorageOutRowsInRows(_onew.Session)

                        .StorageInRows = _StorageOutRowsInRows.StorageInRows
                        .StorageOutRows = _StorageOutRowsInRows.StorageOutRows
                        ' The negated link points at the same stock-in row and the original out
                        ' row, not the storno row, so the pair nets to zero on that row.
                        .QTT = _StorageOutRowsInRows.QTT * -1
                        .QTT_Will = 0
                        .QTT_To_DeliveryOut = 0

                        ' The stock-in row's issued quantity drops by the link quantity, freeing
                        ' it for new allocations.
                        .StorageInRows.QTT_Out -= _StorageOutRowsInRows.QTT

                    End With

                    If _StorageOutRowsInRows.StorageOutRows.OrderInRows IsNot Nothing Then

                        ' Only rows tied to an order line lower that line's stored quantity.
                        _StorageOutRowsInRows.StorageOutRows.OrderInRows.QTT_Storaged -= _StorageOutRowsInRows.QTT

                    End If

                    With New StorageMoveEvents(_onew.Session)

                        .QTT = _StorageOutRowsInRows.QTT
                        .StorageOutRows = _onew.GetObject(_StorageOutRows)
                        .StorageInRows = _onew.GetObject(_StorageOutRowsInRows.StorageInRows)
                        ' Chains from the latest event: if its QTT_Free_After was 7 and this
                        ' link's QTT is 3, the new event runs 7 to 10.
                        .QTT_Free_Before = _collStorageMoveEvents(0).QTT_Free_After
                        .QTT_Free_After = .QTT_Free_Before + .QTT
                        .MoveEventsType = eMoveEventsType.StorageOutStorno
                        .ExecutionDate = GeneralFunction.GetSQLTime(_onew.Session)

                    End With

                Next

                ' The original row's quantity is zeroed only after all its links have been
                ' processed, since the links above read their own QTT values.
                _StorageOutRows.QTT = 0

            Next

            ' The storno header is handed back through the caller's collection; the session is not
            ' committed here.
            _StorageOutHeaderNew_Collection.Add(_StorageOutHeaderInStorno)

        Next

    End Sub

    ''' <summary>
    ''' Fills the popup with allocation links of the selected order whose out header is still
    ''' editable, that have nothing routed to delivery yet and whose quantity is positive. The links
    ''' are read in a fresh object space, and any error is shown in a message box instead of opening
    ''' the popup.
    ''' </summary>
    Private Sub aGenerateStorageOutFromOrderInBack_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aGenerateStorageOutFromOrderInBack.CustomizePopupWindowParams
        Try
            Dim _os As XPObjectSpace = Application.CreateObjectSpace()
            Dim _OrderInHeader As OrderInHeader = TryCast(View.SelectedObjects(0), OrderInHeader)

            Dim _collection As New CollectionSource(_os, GetType(StorageOutRowsInRows))

            _collection.BeginUpdateCriteria()
            _collection.Criteria("1") = CriteriaOperator.Parse("StorageOutRows.OrderInRows.OrderInHeader=? AND StorageOutRows.StorageOutHeader.IsEditable=True AND QTT_To_DeliveryOut=0 AND QTT>0", _os.GetObject(_OrderInHeader))
            _collection.EndUpdateCriteria()

            e.View = Application.CreateListView("StorageOutRowsInRows_ListView", _collection, True)

        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try

    End Sub

    ''' <summary>
    ''' Backs out the planned allocation of each selected positive link and commits once. Its own
    ''' quantity moves off the order row's and stock-in row's planned counters and from reserved to
    ''' free stock. For example, a link of 4 with QTTReservedOut 10 and QTTFree 2 leaves 6 and 6 and
    ''' the link at 0.
    ''' </summary>
    Private Sub aGenerateStorageOutFromOrderInBack_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aGenerateStorageOutFromOrderInBack.Execute
        Dim _os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)

        Dim unitOfWork1 As New UnitOfWork(_os.Session.DataLayer)

        Dim mySecuritySystemUser As User = _os.GetObject(TryCast(DevExpress.ExpressApp.SecuritySystem.CurrentUser, User))

        Try
            ' The selected header is reloaded by Oid into the new object space; if it is not
            ' found, the fixed-message exception goes to the message box.
            Dim _OrderInHeader As OrderInHeader = _os.GetObjectByKey(Of OrderInHeader)(TryCast((View.SelectedObjects(0)), OrderInHeader).Oid)
            If _OrderInHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")

            ' The popup selection is cast to ArrayList, and an empty selection aborts through the
            ' same exception path.
            Dim _StorageOutRowsInRowSelected_Collection As ArrayList = CType(e.PopupWindow.View.SelectedObjects, ArrayList)

            If _StorageOutRowsInRowSelected_Collection.Count = 0 Then Throw New Exception("*Nem lett kijelölve egy sor sem!")

            If LockingModule.LockObject(unitOfWork1, GetType(StorageComputed), "-", mySecuritySystemUser) = False Then

                Dim _LockingObject As LockingObject = _os.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name & "--"))

                MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking"), _LockingObject.User.FullName, _LockingObject.ObjectCreated), vbInformation, CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError"))
                Exit Sub
            End If

            For Each elem As StorageOutRowsInRows In _StorageOutRowsInRowSelected_Collection

                If elem.QTT > 0 Then
                    ' Rebinds the link into _os so its changes are included in the single commit
                    ' below.
                    elem = _os.GetObject(elem)

                    Dim _QTT_Will As Double = elem.QTT

                    Dim _collStorageOutRowsInRows As New XPCollection(Of StorageOutRowsInRows)(_os.Session, CriteriaOperator.Parse(""))

                    elem.StorageOutRows.OrderInRows.QTT_Storaged_Will -= _QTT_Will
                    elem.StorageInRows.QTT_Out_Will -= _QTT_Will
                    ' Subtracting its own value leaves the link at zero, which also removes it
                    ' from the popup's QTT>0 filter next time.
                    elem.QTT -= _QTT_Will

                    ' Storage comes from the out header and the product from the stock-in row.
                    Dim _StorageComputed As StorageComputed = _os.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? and Products=?", elem.StorageOutRows.StorageOutHeader.Storage, elem.StorageInRows.Products))
                    _StorageComputed.QTTReservedOut -= _QTT_Will
                    _StorageComputed.QTTFree += _QTT_Will

                End If

            Next

            ' Changes are committed together after all links, then the current view is refreshed
            ' to show the new counters.
            _os.CommitChanges()

            Frame.GetController(Of RefreshController)().RefreshAction.DoExecute()

        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            ' Runs on every exit from the Try, including the early Exit Sub after a failed lock
            ' and after any exception.
            LockingModule.UnLockObject(unitOfWork1, GetType(StorageComputed), "-", mySecuritySystemUser)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a RecalcDEV in a new object space, prefilled with the order's currency and the
    ''' server time, and shows it as the popup's detail view.
    ''' </summary>
    Private Sub aOrderIn_RecalculateDEV_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aOrderIn_RecalculateDEV.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _OrderInHeader As OrderInHeader = TryCast(View.SelectedObjects(0), OrderInHeader)

        Dim _RecalcDEV As RecalcDEV = os.CreateObject(Of RecalcDEV)()
        _RecalcDEV.CurrencyName = os.GetObject(_OrderInHeader.OrderInParameters.CurrencyName)
        _RecalcDEV.DateExecution = GeneralFunction.GetSQLTime(os.Session)

        e.View = Application.CreateDetailView(os, "RecalcDEV_DetailView", True, _RecalcDEV)
    End Sub

    ''' <summary>
    ''' Passes the popup's RecalcDEV and the selected order to RecalculateDEV, then commits the
    ''' current view's object space rather than the popup's.
    ''' </summary>
    Private Sub aOrderIn_RecalculateDEV_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aOrderIn_RecalculateDEV.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim _RecalcDEV As RecalcDEV = TryCast(e.PopupWindow.View.SelectedObjects(0), RecalcDEV)
        Dim _OrderInHeader As OrderInHeader = TryCast(View.SelectedObjects(0), OrderInHeader)

        RecalculateDEV(_RecalcDEV, _OrderInHeader)

        os.CommitChanges()
    End Sub

    ''' <summary>
    ''' Runs every Save-context validation rule over the view's selected objects in the view's
    ''' object space.
    ''' </summary>
    Private Sub ORI_Invoice_Popup_DetailView_AcceptActionExecuting(sender As Object, e As CancelEventArgs)
        Validator.RuleSet.ValidateAll(View.ObjectSpace, View.SelectedObjects, DevExpress.Persistent.Validation.DefaultContexts.Save)
    End Sub


End Class

' Drives the goods-receipt (storage-in) screens. OnActivated hides or shows standard and own
' actions by View.Id, and on the header detail view by the document's IsEditable and IsStorno
' flags; OnDeactivated turns many of the standard ones back on. Row entry copies the header's row_
' staging fields into a new row and raises QTTReservedIn on the StorageComputed record for product
' and storage. Finalizing moves that reserved quantity into QTTFree and writes a StorageMoveEvents
' entry; back-to-edit and storno reverse it. Most stock-changing handlers take a LockingModule
' lock on StorageComputed first and release it in Finally. CheckInventoryTransfer rebuilds the
' transfer counters on StorageInRows and reports progress through the three events.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Editors

Partial Public Class StorageTransactionsInVC
    Inherits ViewController
    ''' <summary>
    ''' Raised by CheckInventoryTransfer before each of its four passes. Minimum and step are 1 and
    ''' maximum is the number of grouped rows in that pass, so a subscriber can size a progress bar;
    ''' DoWork follows once per group and FinalWork once per pass.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    ''' <summary>
    ''' Raised once per grouped row inside each CheckInventoryTransfer pass, after the matching
    ''' InitWork.
    ''' </summary>
    Public Event DoWork()
    ''' <summary>
    ''' Raised after each CheckInventoryTransfer pass, so it fires four times per run.
    ''' </summary>
    Public Event FinalWork()
    Public Sub New()
        InitializeComponent()
        ' Registers the designer-built actions with this controller, which is how
        ' Frame.GetController(Of StorageTransactionsInVC) reaches them below.
        RegisterActions(components)
    End Sub
    ''' <summary>
    ''' Starts by hiding a fixed set of own actions, then lets each View.Id branch switch on what
    ''' belongs to that view. The blanket False must come first, or a branch's True would be
    ''' overwritten.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Every call here uses the same key "", so a later SetItemValue on the same action
        ' replaces this value rather than adding a second reason to the Active list.
        Frame.GetController(Of StorageTransactionsInVC).aToTable_StorageIn.Active.SetItemValue("", False)
        Frame.GetController(Of StorageTransactionsInVC).aFinalizeAndNew_StorageIn.Active.SetItemValue("", False)
        Frame.GetController(Of StorageTransactionsInVC).aToTableD_SIH.Active.SetItemValue("", False)
        Frame.GetController(Of StorageTransactionsInVC).aDown_StorageIn.Active.SetItemValue("", False)
        Frame.GetController(Of StorageTransactionsInVC).aUp_StorageIn.Active.SetItemValue("", False)
        Frame.GetController(Of StorageTransactionsInVC).aBackToEdit_StorageInHeader.Active.SetItemValue("", False)
        Frame.GetController(Of StorageTransactionsInVC).aStorageInStorno.Active.SetItemValue("", False)
        Frame.GetController(Of StorageTransactionsInVC).aStorageInFromPdaCollection.Active.SetItemValue("", False)
        'tomb torlese-----------------------------------------
        If View.Id = "StorageOutRows_ListView_Overstored" Then
            ' This list serves as the popup of the InsertInventoryTransfer action, so New and
            ' Clone are hidden and rows can only be picked.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
        '----------------------------------------------------------
        'package torlese a listviewboL
        If View.Id Like "Storage*Header_*View" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
        End If
        ' Any view whose id starts with Products loses the Delete action.
        If View.Id Like "Products*" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
        End If
        'Storage In Header------------------------------
        If View.Id = "StorageInHeader_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of StorageTransactionsInVC).aBackToEdit_StorageInHeader.Active.SetItemValue("", True)
            ' StorageTransactionsInPrint is another controller in the same frame; its print action
            ' is hidden on this list.
            Frame.GetController(Of StorageTransactionsInPrint).aStorageTransactionsInPrint.Active.SetItemValue("", False)
            Frame.GetController(Of StorageTransactionsInVC).aStorageInStorno.Active.SetItemValue("", True)
            AddHandler View.SelectionChanged, AddressOf StorageInHeader_ListView_View_SelectionChanged
        End If
        ' Editable list variant of the header: print, storno, Delete and Clone are hidden, while
        ' New stays as the framework left it.
        If View.Id = "StorageInHeader_ListView_Editable" Then
            Frame.GetController(Of StorageTransactionsInPrint).aStorageTransactionsInPrint.Active.SetItemValue("", False)
            Frame.GetController(Of StorageTransactionsInVC).aStorageInStorno.Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
        'Storage In Rows (child)------------------------------
        If View.Id = "StorageInHeader_StorageInRows_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of StorageTransactionsInVC).aUp_StorageIn.Active.SetItemValue("", True)
            Frame.GetController(Of StorageTransactionsInVC).aDown_StorageIn.Active.SetItemValue("", True)
        End If
        'Storage In Rows Order (parent)------------------------------
        If View.Id = "StorageInRows_ListView_Order" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If
        'Storage In Rows  ---------------------------------------------------------------
        If View.Id = "StorageInRows_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
        'Inrows from PDACollectionPopup-------------------------
        If View.Id = "StorageInRowsFromPDACollectionPopup_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If
        'Inrows from PDACollectionPopup-------------------------
        If View.Id = "StorageInRowsFromPDACollectionPopup_StoragePDACollectionRows_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If
        ' On a detail view SelectedObjects(0) is the current object, so this reads the header
        ' being shown.
        If View.Id = "StorageInHeader_DetailView" Then
            Dim _StorageInHeader As StorageInHeader = CType(View.SelectedObjects(0), StorageInHeader)
            ' With no current header the method returns here and the actions stay as set above.
            If _StorageInHeader Is Nothing Then Exit Sub
            ' Storno is only offered for a finalized (not editable), not yet reversed document.
            ' For example IsEditable False and IsStorno False gives True, while IsStorno True
            ' gives False; the branch below sets the same value again through Not IsStorno.
            If _StorageInHeader.IsStorno = True Or _StorageInHeader.IsEditable = True Then
                Frame.GetController(Of StorageTransactionsInVC).aStorageInStorno.Active.SetItemValue("", False)
            End If
            If _StorageInHeader.IsStorno = False And _StorageInHeader.IsEditable = False Then
                Frame.GetController(Of StorageTransactionsInVC).aStorageInStorno.Active.SetItemValue("", True)
            End If
            If _StorageInHeader.IsEditable = False Then 'nem szerkreszts
                ' Finalized document: finalize, finalize-and-new, ModificationsController (save
                ' and cancel), New, Clone and print are all hidden, so the document can only be
                ' viewed, reversed or reopened.
                Frame.GetController(Of StorageTransactionsInVC).aFinalize_StorageIn.Active.SetItemValue("", False)
                Frame.GetController(Of StorageTransactionsInVC).aFinalizeAndNew_StorageIn.Active.SetItemValue("", False)
                Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
                Frame.GetController(Of StorageTransactionsInVC).aStorageInStorno.Active.SetItemValue("", Not _StorageInHeader.IsStorno)
                Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
                Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
                Frame.GetController(Of StorageTransactionsInPrint).aStorageTransactionsInPrint.Active.SetItemValue("", False)
            Else ' Szerkeszts , ha stornn, akkor is itt jelenik meg, mzst a jogosultsg kezeli
                ' Editable document: finalizing, adding and removing rows and importing from a PDA
                ' collection are shown. Print, New and Clone stay hidden in this branch as well.
                Frame.GetController(Of StorageTransactionsInVC).aFinalizeAndNew_StorageIn.Active.SetItemValue("", True)
                Frame.GetController(Of StorageTransactionsInVC).aFinalize_StorageIn.Active.SetItemValue("", True)
                Frame.GetController(Of StorageTransactionsInVC).aToTable_StorageIn.Active.SetItemValue("", True)
                Frame.GetController(Of StorageTransactionsInVC).aToTableD_SIH.Active.SetItemValue("", True)
                Frame.GetController(Of StorageTransactionsInVC).aStorageInFromPdaCollection.Active.SetItemValue("", True)
                Frame.GetController(Of StorageTransactionsInPrint).aStorageTransactionsInPrint.Active.SetItemValue("", False)
                Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
                Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            End If
        End If
        If View.Id = "StorageInRows_Split_PopUp_DetailView" Then
            ' Hooks the popup's Accept so the split quantity is checked before
            ' aStorageInRows_Split_Execute runs; the handler is removed in OnDeactivated.
            AddHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf StorageInRows_Split_PopUp_DetailView_AcceptAction_Executing
        End If
        If View.Id = "StorageOutRowsInRows_ListView_Overstored" Then
            ' Hooks the popup's Accept so
            ' StorageOutRowsInRows_ListView_Overstored_AcceptAction_Executing can check each
            ' entered QTT_Will before the FIFO action executes.
            AddHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf StorageOutRowsInRows_ListView_Overstored_AcceptAction_Executing
        End If
    End Sub
    ''' <summary>
    ''' Restores the standard controllers for the views that switched them off. The own actions need
    ''' no restoring, because OnActivated resets them on every activation.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        'Kimentjk a -controllerek alapertelmezett aktivitasi allapotat.
        MyBase.OnDeactivated()
        ' Clone is switched back on whatever the view was.
        Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        ' Mirrors the two Like checks in OnActivated, so Delete returns for every header view and
        ' every Products view.
        If View.Id Like "Storage*Header_*View" Or View.Id Like "Products*" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If
        'Storage In Header-------------------------------
        If View.Id = "StorageInHeader_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            ' Removes the exact handler that OnActivated added for this view id, so activating the
            ' view again does not attach a second one.
            RemoveHandler View.SelectionChanged, AddressOf StorageInHeader_ListView_View_SelectionChanged
        End If
        If View.Id = "StorageInHeader_StorageInRows_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If

        If View.Id = "StorageInHeader_ListView_Editable" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "StorageInRows_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
        'Inrows from PDACollectionPopup-------------------------
        If View.Id = "StorageInRowsFromPDACollectionPopup_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If
        'Inrows from PDACollectionPopup-------------------------
        If View.Id = "StorageInRowsFromPDACollectionPopup_StoragePDACollectionRows_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If
        If View.Id = "StorageInRows_Split_PopUp_DetailView" Then
            ' Pairs with the AddHandler in OnActivated for the split popup.
            RemoveHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf StorageInRows_Split_PopUp_DetailView_AcceptAction_Executing
        End If
    End Sub

#Region "Storage In"
    ''' <summary>
    ''' Finalizes a receipt in a new object space. It checks the rows, takes the global "-" lock on
    ''' StorageComputed, and moves each row's pending QTT_Will into QTT, QTTFree and a move event.
    ''' It then commits, previews the storage's receipt report and closes the view; the lock is
    ''' released in Finally.
    ''' </summary>
    Private Sub aFinalize_StorageIn_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFinalize_StorageIn.Execute
        ' Changes go through this separate object space, and the header is reloaded into it below;
        ' the view's own object space learns of them only through the refresh at the end.
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        ' Used only after the first finalization, for CheckInventoryTransferStorageInRows on
        ' inventory-transfer documents.
        Dim uow As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim ObjectSpace As IObjectSpace = View.ObjectSpace
        ' Lock records are written through their own unit of work, so LockObject and UnLockObject
        ' do not mix with the document's pending changes.
        Dim uow_lock As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _CurrentUser As User = _objectSpace.GetObject(TryCast(SecuritySystem.CurrentUser, User))
        ' The selected header belongs to the view's object space; fetching it by Oid gives the
        ' instance in _objectSpace whose changes commit with it.
        Dim _storageInHeader As StorageInHeader = _objectSpace.GetObjectByKey(Of StorageInHeader)(CType(e.SelectedObjects(0), StorageInHeader).Oid)
        Try
            ' The check throws only when a storage is set and there are no rows. With Storage
            ' Nothing and no rows it passes, and with Storage set and one row it also passes.
            If (Not (_storageInHeader.Storage Is Nothing) And _storageInHeader.StorageInRows.Count = 0) Then
                Throw New Exception("*Nem lehet véglegesíteni a betárolási bizonylatot!" & vbCrLf & vbCrLf & "Kérem ellenőrizze, hogy be lett-e állítva raktár, illetve" & vbCrLf & "definiált-e betárolási sorokat!")
            End If
            Dim _LockingObject As LockingObject
            ' The key "-" locks StorageComputed as a whole instead of one product. When another
            ' user holds it, LockObject returns False, and the message shows that holder's full
            ' name and lock time, read from the LockingObject whose TableName is the type name
            ' followed by "--".
            If Not LockingModule.LockObject(uow_lock, GetType(StorageComputed), "-", _CurrentUser) Then
                _LockingObject = _objectSpace.FindObject(Of LockingObject)(DevExpress.Data.Filtering.CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name & "--"))
                Dim msg As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking")
                Dim title As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError")
                MsgBox(String.Format(msg, _LockingObject.User.FullName, _LockingObject.ObjectCreated), MsgBoxStyle.Information, title)
                ' Exit Sub inside the Try still runs the Finally block.
                Exit Sub
            End If
            ' IsFinalized is only set in the Else branch of this method, so True here means the
            ' document was finalized before and then reopened by aBackToEdit_StorageInHeader,
            ' which put each reopened row's quantity back into QTT_Will.
            If _storageInHeader.IsFinalized Then
                For Each _StorageInRows As StorageInRows In _storageInHeader.StorageInRows
                    ' Product and storage are mapped into _objectSpace first, so the criteria
                    ' compares objects of the same session.
                    Dim _StorageComputed As StorageComputed = _objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?" _
                                                                                                                               , _objectSpace.GetObject(Of Products)(_StorageInRows.Products) _
                                                                                                                               , _objectSpace.GetObject(Of Storage)(_storageInHeader.Storage)))
                    ' Earlier move events of this row, newest first, so index 0 is the latest and
                    ' its QTT_Free_After carries forward as the next event's QTT_Free_Before.
                    Dim _StorageMoveEvents = New XPCollection(Of StorageMoveEvents)(_objectSpace.Session, CriteriaOperator.Parse("StorageInRows=?", _objectSpace.GetObject(Of StorageInRows)(_StorageInRows)))
                    _StorageMoveEvents.Sorting = New DevExpress.Xpo.SortingCollection(New DevExpress.Xpo.SortProperty("ObjectCreated", DevExpress.Xpo.DB.SortingDirection.Descending))
                    ' Rows with nothing pending are skipped, so rows kept finalized by
                    ' back-to-edit (those with QTT_Out > 0) get no new event.
                    If _StorageInRows.QTT_Will > 0 Then
                        Dim _StorageMoveEvents_temp As StorageMoveEvents = New StorageMoveEvents(_objectSpace.Session)
                        ' Example: QTT_Will 5 with QTTFree 20 and QTTReservedIn 8 gives QTT 5,
                        ' QTTFree 25 and QTTReservedIn 3.
                        _StorageInRows.QTT = _StorageInRows.QTT_Will
                        _StorageComputed.QTTFree = _StorageComputed.QTTFree + _StorageInRows.QTT_Will
                        _StorageComputed.QTTReservedIn = _StorageComputed.QTTReservedIn - _StorageInRows.QTT_Will
                        ' With history the new event continues from the latest one; a row without
                        ' any event starts its running balance at 0.
                        If _StorageMoveEvents.Count > 0 Then
                            _StorageMoveEvents_temp.StorageInRows = _objectSpace.GetObject(Of StorageInRows)(_StorageMoveEvents(0).StorageInRows)
                            _StorageMoveEvents_temp.QTT_Free_Before = _StorageMoveEvents(0).QTT_Free_After
                        Else
                            _StorageMoveEvents_temp.StorageInRows = _objectSpace.GetObject(Of StorageInRows)(_StorageInRows)
                            _StorageMoveEvents_temp.QTT_Free_Before = 0
                        End If
                        _StorageMoveEvents_temp.QTT = _StorageInRows.QTT_Will
                        ' Example: latest QTT_Free_After 12 and QTT 5 give Before 12 and After 17.
                        ' In this branch the balance follows the row's own event chain, not
                        ' StorageComputed.QTTFree.
                        _StorageMoveEvents_temp.QTT_Free_After = _StorageMoveEvents_temp.QTT_Free_Before + _StorageMoveEvents_temp.QTT
                        _StorageMoveEvents_temp.MoveEventsType = eMoveEventsType.StorageInFinal
                        ' Uses the database server time, read through the view's session, instead
                        ' of the header's CreateDate used on first finalization.
                        _StorageMoveEvents_temp.ExecutionDate = GeneralFunction.GetSQLTime(CType(ObjectSpace, XPObjectSpace).Session)
                        ' Cleared so that a later finalization finds nothing pending on this row.
                        _StorageInRows.QTT_Will = 0
                    End If
                Next
                _storageInHeader.IsEditable = False
                _objectSpace.CommitChanges()
                ' The report is the storage's ReportIn. The True argument makes FindObject also
                ' consider objects that are not yet committed in this object space.
                Dim _StorageInsertInventoryTransfer As ReportData = _objectSpace.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", _storageInHeader.Storage.ReportIn.Oid), True)
                If _StorageInsertInventoryTransfer Is Nothing Or _storageInHeader Is Nothing Then Exit Sub
                ' The preview is filtered to this document by its DocumentNumber.
                Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController)().ShowPreview(_StorageInsertInventoryTransfer, CriteriaOperator.Parse("StorageInHeader.DocumentNumber =?", _storageInHeader.DocumentNumber), True)

                ' The refresh only runs when the action is enabled, and it runs before the view
                ' closes.
                If Frame.GetController(Of RefreshController).RefreshAction.Enabled = True Then Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
                View.Close()
            Else
                ' First finalization: the same transfer from QTT_Will to QTT, but the event
                ' balance comes from StorageComputed.
                For Each _StorageInRows As StorageInRows In _storageInHeader.StorageInRows
                    Dim _StorageComputed As StorageComputed = _objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?" _
                                                                                                                                , _objectSpace.GetObject(Of Products)(_StorageInRows.Products) _
                                                                                                                                , _objectSpace.GetObject(Of Storage)(_storageInHeader.Storage)))
                    If _StorageInRows.QTT_Will > 0 Then
                        Dim _StorageMoveEvents As StorageMoveEvents = New StorageMoveEvents(_objectSpace.Session)
                        _StorageInRows.QTT = _StorageInRows.QTT_Will
                        _StorageComputed.QTTFree = _StorageComputed.QTTFree + _StorageInRows.QTT_Will
                        _StorageComputed.QTTReservedIn = _StorageComputed.QTTReservedIn - _StorageInRows.QTT_Will

                        _StorageMoveEvents.StorageInRows = _objectSpace.GetObject(Of StorageInRows)(_StorageInRows)
                        _StorageMoveEvents.QTT = _StorageInRows.QTT_Will
                        ' After is the storage-wide free quantity after the addition and Before is
                        ' derived from it. Example: QTTFree 20 plus 5 gives After 25 and Before
                        ' 20.
                        _StorageMoveEvents.QTT_Free_After = _StorageComputed.QTTFree
                        _StorageMoveEvents.QTT_Free_Before = _StorageMoveEvents.QTT_Free_After - _StorageMoveEvents.QTT
                        _StorageMoveEvents.MoveEventsType = eMoveEventsType.StorageInFinal
                        ' The event is dated with the receipt's CreateDate, not the current time.
                        _StorageMoveEvents.ExecutionDate = _StorageInRows.StorageInHeader.CreateDate
                        _StorageInRows.QTT_Will = 0
                    End If
                Next
                _storageInHeader.IsEditable = False
                ' Setting IsFinalized sends any finalization after a back-to-edit into the branch
                ' above.
                _storageInHeader.IsFinalized = True
                ' Committed before CheckInventoryTransferStorageInRows, which works through its
                ' own unit of work on the data layer and therefore reads committed data.
                _objectSpace.CommitChanges()
                If _storageInHeader.StorageMoveType.MoveType = eMoveType.InventoryTransfer Then
                    GeneralFunction.CheckInventoryTransferStorageInRows(uow, _storageInHeader.StorageInRows)
                End If
                Dim _StorageInsertInventoryTransfer As ReportData = _objectSpace.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", _storageInHeader.Storage.ReportIn.Oid), True)
                If _StorageInsertInventoryTransfer Is Nothing Or _storageInHeader Is Nothing Then Exit Sub
                Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController)().ShowPreview(_StorageInsertInventoryTransfer, CriteriaOperator.Parse("StorageInHeader.DocumentNumber =?", _storageInHeader.DocumentNumber), True)
                If Frame.GetController(Of RefreshController).RefreshAction.Enabled = True Then Frame.GetController(Of RefreshController).RefreshAction.DoExecute()

                View.Close()
            End If

        Catch ex As Exception
            ' An exception before CommitChanges leaves every change uncommitted in _objectSpace;
            ' validation messages arrive here as well.
            MsgBox(ex.Message(), MsgBoxStyle.Critical, "Hiba")
        Finally
            ' Runs on every path, including the Exit Sub after a failed lock.
            LockingModule.UnLockObject(uow_lock, GetType(StorageComputed), "-", _CurrentUser)
        End Try
    End Sub
    ''' <summary>
    ''' Adds one row from the header's staging fields (row_Products, row_QTT_WILL and the others) in
    ''' the view's object space. It reserves the quantity on StorageComputed, commits, and clears
    ''' the staging fields for the next entry. aStorageInFromPdaCollection_Execute calls it once per
    ''' PDA row.
    ''' </summary>
    Private Sub aToTable_StorageIn_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTable_StorageIn.Execute
        Dim _objectSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
        Dim _objectSpace_Popup As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(_objectSpace_Popup.Session.DataLayer)
        ' Unlike the other handlers, the lock unit of work sits on the view's data layer and the
        ' user is fetched into it by key.
        Dim uow_lock As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _CurrentUser As User = uow_lock.GetObjectByKey(Of User)(SecuritySystem.CurrentUserId())

        ' TryCast yields Nothing when the selection is not a StorageInHeader.
        Dim _StorageInHeader As StorageInHeader = TryCast(e.SelectedObjects(0), StorageInHeader)
        Try
            Dim _LockingObject As LockingObject
            ' Locks only the staged product, using its Oid text as the key, instead of the global
            ' "-" key.
            If Not LockingModule.LockObject(uow_lock, GetType(StorageComputed), _StorageInHeader.row_Products.Oid.ToString, _CurrentUser) Then
                _LockingObject = _objectSpace_Popup.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name & "--"))
                Dim msg As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking")
                Dim title As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError")
                MsgBox(String.Format(msg, _LockingObject.User.FullName, _LockingObject.ObjectCreated), 64, title)
                Exit Sub
            End If

            ' Created in the view's object space, so after the commit it appears in the header's
            ' row list.
            Dim _StorageInRows As StorageInRows = _objectSpace.CreateObject(Of StorageInRows)()
            Dim _StorageComputed As StorageComputed = _objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?", _StorageInHeader.row_Products, _StorageInHeader.Storage))
            ' Only the reservation moves here; QTTFree changes at finalization. Example:
            ' row_QTT_WILL 4 creates a record with QTTReservedIn 4, or raises an existing 10 to
            ' 14.
            If _StorageComputed Is Nothing Then
                _StorageComputed = _objectSpace.CreateObject(Of StorageComputed)()
                _StorageComputed.Storage = _StorageInHeader.Storage
                _StorageComputed.Products = _StorageInHeader.row_Products
                _StorageComputed.QTTReservedIn = _StorageInHeader.row_QTT_WILL
            Else
                _StorageComputed.QTTReservedIn += _StorageInHeader.row_QTT_WILL
            End If
            _StorageInRows.AddRows(_StorageInHeader)
            ' The new row filled by AddRows and the reservation are committed together.
            _objectSpace.CommitChanges()
            If _StorageInHeader.StorageMoveType.MoveType = eMoveType.InventoryTransfer Then
                ' For inventory transfers the check runs on a unit of work from a separate object
                ' space, after the commit.
                GeneralFunction.CheckInventoryTransferStorageInRows(uow, _StorageInHeader.StorageInRows)
            End If
            ' The staging fields are cleared after the commit, so the cleared values stay pending
            ' in the view's object space until its next commit.
            _StorageInHeader.row_Products = Nothing
            _StorageInHeader.row_QTT_WILL = 0
            _StorageInHeader.row_Weight = 0
            _StorageInHeader.row_PacketNumber = ""
            _StorageInHeader.row_SerialNumber = ""
            View.Refresh()
        Catch ex As Exception
            MsgBox(ex.Message(), vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            ' ReleaseAllLocking frees every lock of the current user. If it reports failure, the
            ' exception is thrown from Finally and leaves the handler, unlike the errors caught
            ' above, which are only shown.
            If Not LockingModule.ReleaseAllLocking(uow_lock, _CurrentUser) Then
                Throw New Exception("*Váratlan hiba történt a(z) " & _StorageInHeader.row_Products.ShortName & " termék zárolását nem lehet feoldani! Kérem, forduljon a rendszergazdához!")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Finalizes the document through aFinalize_StorageIn and, if that succeeded, starts a new
    ''' receipt and closes this one.
    ''' </summary>
    Private Sub aFinalizeAndNew_StorageIn_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFinalizeAndNew_StorageIn.Execute
        Try
            Dim ObjectSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim _StorageInHeader As StorageInHeader = TryCast(e.SelectedObjects(0), StorageInHeader)
            ' The same rows check as aFinalize_StorageIn_Execute, done here so a new document is
            ' not opened for an empty receipt.
            If (Not (_StorageInHeader.Storage Is Nothing) And _StorageInHeader.StorageInRows.Count = 0) Then
                Throw New Exception("*Nem lehet véglegesíteni a betárolási bizonylatot!" & vbCrLf & vbCrLf & "Kérem ellenőrizze, hogy be lett-e állítva raktár, illetve" & vbCrLf & "definiált-e betárolási sorokat!")
            End If
            ' aFinalize_StorageIn shows its own errors inside its Try, so the outcome is read back
            ' from the database below.
            Frame.GetController(Of StorageTransactionsInVC).aFinalize_StorageIn.DoExecute()
            ' A new object space reads the committed state instead of the view's cached copy of
            ' the header.
            Dim _CheckHeader As StorageInHeader = Application.CreateObjectSpace().GetObjectByKey(Of StorageInHeader)(_StorageInHeader.Oid)
            ' Still editable means finalization did not happen, for example because the lock was
            ' held, so no new document is opened.
            If _CheckHeader Is Nothing OrElse _CheckHeader.IsEditable Then Exit Sub
            ' Runs the first item of NewObjectAction, that is, the first type in its list.
            Frame.GetController(Of NewObjectViewController).NewObjectAction.DoExecute(Frame.GetController(Of NewObjectViewController).NewObjectAction.Items(0))
            View.Close(False)
        Catch ex As Exception
            MsgBox(ex.Message(), vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Reverses a finalized receipt. It creates a new header flagged as storno with one negated row
    ''' per original row, flags the original header the same way, lowers QTTFree and adds a
    ''' StorageInStorno event to each original row. Everything commits once, under the global "-"
    ''' lock.
    ''' </summary>
    Private Sub aStorageInStorno_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aStorageInStorno.Execute
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _CurrentUser As User = _objectSpace.GetObject(TryCast(SecuritySystem.CurrentUser, User))
        Try
            ' GetObject maps the selected header from the view into this new object space.
            Dim _StorageInHeader As StorageInHeader = _objectSpace.GetObject(Of StorageInHeader)(CType(View.SelectedObjects(0), StorageInHeader))
            If _StorageInHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt a folyamat megszakadt!")
            ' Only finalized (not editable) and not yet reversed documents pass.
            If _StorageInHeader.IsEditable Or _StorageInHeader.IsStorno Then Throw New Exception(String.Format("A {0} számú betárolási bizonylatot nem lehet stornírozni, mert", _StorageInHeader.DocumentNumber) & vbCrLf & "még nem lett véglegesítve, vagy már stornózásra kerűlt!" & vbCrLf & "Kérem, ellenőrizze!")
            Dim _ErrorText As String
            Dim _StorageInRowsList As List(Of StorageInRows) = New List(Of StorageInRows)
            ' Any row with QTT_Out > 0 has been issued from and blocks the reversal. Each such row
            ' is listed in the message with its RowIndex, product short name and QTT.
            For Each _SIR As StorageInRows In _StorageInHeader.StorageInRows
                If _SIR.QTT_Out > 0 Then _StorageInRowsList.Add(_SIR)
            Next
            If _StorageInRowsList.Count > 0 Then
                _ErrorText = "Probléma merült fel a következő betárolási sorokkal:" & vbCrLf
                For Each _SIR As StorageInRows In _StorageInRowsList
                    _ErrorText = _ErrorText & _SIR.RowIndex & " " & _SIR.Products.ShortName & " " & _SIR.QTT & vbCrLf
                Next
                _ErrorText = _ErrorText & "Valószínűleg történt már kitárolás a betárolási sorról."
                _ErrorText = _ErrorText & "Kérem, ellenőrizze!"
                Throw New Exception(_ErrorText)
            End If
            Dim _LockingObject As LockingObject
            ' The lock is taken only after the checks, so a refused document does not wait on the
            ' lock.
            If Not LockingModule.LockObject(uow, GetType(StorageComputed), "-", _CurrentUser) Then
                _LockingObject = _objectSpace.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name & "--"))
                Dim msg As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking")
                Dim title As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError")
                MsgBox(String.Format(msg, _LockingObject.User.FullName, _LockingObject.ObjectCreated), MsgBoxStyle.Information, title)
                Exit Sub
            End If
            ' Built with the session constructor, so the new header is saved by the CommitChanges
            ' below. It is inactive, flagged as storno and neither editable nor finalized, and its
            ' CreateDate is the server time.
            Dim _StorageInHeaderNEW As New StorageInHeader(_objectSpace.Session)
            With _StorageInHeaderNEW
                .Storage = _StorageInHeader.Storage
                .StorageMoveType = _StorageInHeader.StorageMoveType
                .Active = False
                .IsStorno = True
                .IsEditable = False
                .IsFinalized = False
                .CreateDate = GeneralFunction.GetSQLTime(_objectSpace.Session)
            End With
            ' Flagging the original as inactive storno also keeps aBackToEdit from reopening it,
            ' since that action requires Active.
            _StorageInHeader.IsStorno = True
            _StorageInHeader.Active = False
            _StorageInHeader.IsEditable = False


            For Each _StorageInRows As StorageInRows In _StorageInHeader.StorageInRows
                Dim _StorageInRowsStorno As StorageInRows = New StorageInRows(_objectSpace.Session)
                With _StorageInRowsStorno
                    .StorageInHeader = _StorageInHeaderNEW
                    ' The index is taken from the new header's current row count.
                    .RowIndex = _StorageInHeaderNEW.StorageInRows.Count
                    .Products = _StorageInRows.Products
                    ' Quantities are negated, so a row of 5 becomes -5; nothing is pending or
                    ' issued on the reversal row.
                    .QTT = _StorageInRows.QTT * -1
                    .QTT_Will = 0
                    .QTT_Out = 0
                    .QTT_Out_Will = 0
                    .Active = False
                    .OnStorno = True
                    .PacketNumber = _StorageInRows.PacketNumber
                    .SerialNumber = _StorageInRows.SerialNumber
                    .Storage = _StorageInHeaderNEW.Storage
                    .Weight = _StorageInRows.Weight
                    ' The delivery-note link is copied only when the original row has one.
                    If Not _StorageInRows.DeliveryNoteInRows Is Nothing Then .DeliveryNoteInRows = _StorageInRows.DeliveryNoteInRows
                End With
                ' Only the free quantity drops. Example: QTTFree 30 with a row QTT of 5 gives 25,
                ' and QTTReservedIn is unchanged.
                Dim _StorageComputed As StorageComputed = _objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? AND Products=?", _StorageInHeader.Storage, _StorageInRows.Products))
                With _StorageComputed
                    .QTTFree = .QTTFree - _StorageInRows.QTT
                End With

                'StorageMoveEvents mdostas

                Dim _StorageMoveEvents = New XPCollection(Of StorageMoveEvents)(_objectSpace.Session, CriteriaOperator.Parse("StorageInRows=?", _StorageInRows))
                ' Newest first, so index 0 is the latest event of this original row.
                _StorageMoveEvents.Sorting = New DevExpress.Xpo.SortingCollection(New DevExpress.Xpo.SortProperty("ObjectCreated", DevExpress.Xpo.DB.SortingDirection.Descending))
                Dim _StorageMoveEvents_temp As StorageMoveEvents = New StorageMoveEvents(_objectSpace.Session)
                With _StorageMoveEvents_temp
                    .StorageInRows = _StorageInRows
                    ' Example: latest QTT_Free_After 17 and a row QTT of 5 give an event with QTT
                    ' -5, Before 17 and After 12.
                    .QTT = _StorageInRows.QTT * -1
                    .QTT_Free_Before = _StorageMoveEvents(0).QTT_Free_After
                    .QTT_Free_After = _StorageMoveEvents_temp.QTT_Free_Before + _StorageMoveEvents_temp.QTT
                    .MoveEventsType = eMoveEventsType.StorageInStorno
                    ' Here ObjectCreated, the sort key of the event lists, is set to the server
                    ' time; ExecutionDate is left as is.
                    .ObjectCreated = GeneralFunction.GetSQLTime(_objectSpace.Session)
                End With
            Next
            ' One commit saves the new header, its rows, the StorageComputed changes, the events
            ' and the original's flags together.
            _objectSpace.CommitChanges()
            View.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        Catch ex As Exception
            MsgBox(ex.Message(), MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            LockingModule.UnLockObject(uow, GetType(StorageComputed), "-", _CurrentUser)
        End Try
    End Sub
#End Region
#Region "StorageIn_Rows"
    ''' <summary>
    ''' Removes the rows selected in the header detail view's nested row list. It undoes each row's
    ''' reservation and, for inventory transfers, its claim on the source row, then deletes the
    ''' rows, commits and rechecks transfers. The global lock is held throughout.
    ''' </summary>
    Private Sub aToTableD_SIH_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTableD_SIH.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _objectSpace_sum As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim uow_sum As UnitOfWork = New UnitOfWork(_objectSpace_sum.Session.DataLayer)
        Dim _StorageInHeader As StorageInHeader = TryCast(View.SelectedObjects(0), StorageInHeader)

        Dim uow_lock As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _CurrentUser As User = uow_lock.GetObjectByKey(Of User)(SecuritySystem.CurrentUserId())
        ' FindItem locates the nested StorageInRows list property editor; the rows to remove are
        ' taken from its ListView's selection, not from the header view.
        Dim _StorageInRowsListView As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("StorageInRows"), ListPropertyEditor)

        Dim _StorageInRows As StorageInRows
        Dim _ArrayList = New ArrayList
        Try
            If Not LockingModule.LockObject(uow_lock, GetType(StorageComputed), "-", _CurrentUser) Then
                Dim _LockingObject As LockingObject
                _LockingObject = _objectSpace_sum.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name & "--"))
                Dim msg As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking")
                Dim title As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError")
                MsgBox(String.Format(msg, _LockingObject.User.FullName, _LockingObject.ObjectCreated), MsgBoxStyle.Information, title)
                Exit Sub
            End If
            ' _StorageInRows is declared As StorageInRows above, so each selected object is
            ' treated as a row.
            For Each _StorageInRows In _StorageInRowsListView.ListView.SelectedObjects
                _StorageInRows.RemoveRows()
                Dim _StorageComputed As StorageComputed = _objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? AND Products=?", _StorageInHeader.Storage, _StorageInRows.Products))
                ' A missing StorageComputed aborts the whole removal before anything is committed.
                If _StorageComputed Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
                ' Only QTT_Will is subtracted, since rows of an editable receipt hold their
                ' quantity there. Example: QTTReservedIn 10 with QTT_Will 3 gives 7.
                _StorageComputed.QTTReservedIn -= _StorageInRows.QTT_Will

                If _StorageInHeader.StorageMoveType.MoveType = eMoveType.InventoryTransfer Then
                    ' The source row's QTT_Overstored is lowered by the same amount, and the link
                    ' is cleared before the row is deleted.
                    _StorageInRows.StorageInRowsFrom.QTT_Overstored -= _StorageInRows.QTT_Will
                    _StorageInRows.StorageInRowsFrom = Nothing
                End If

                ' The rows are deleted after the loop, so the selection being walked is not
                ' changed during the walk.
                _ArrayList.Add(_StorageInRows)
            Next
            _objectSpace.Delete(_ArrayList)
            _objectSpace.CommitChanges()

            If _StorageInHeader.StorageMoveType.MoveType = eMoveType.InventoryTransfer Then
                ' The header's rows are rechecked after the deletion is committed.
                GeneralFunction.CheckInventoryTransferStorageInRows(uow_sum, _StorageInHeader.StorageInRows)
            End If

            View.Refresh()
        Catch ex As Exception
            MsgBox(ex.Message(), MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            LockingModule.UnLockObject(uow_lock, GetType(StorageComputed), "-", _CurrentUser)
        End Try
    End Sub
    ''' <summary>
    ''' Moves the selected row up by swapping RowIndex with the row whose index is one lower.
    ''' Example: indexes 3 and 2 become 2 and 3.
    ''' </summary>
    Private Sub aUp_StorageIn_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aUp_StorageIn.Execute
        Try
            Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim _StorageInHeader As StorageInHeader = TryCast(View.SelectedObjects(0), StorageInRows).StorageInHeader
            Dim _StorageInRowsChild As StorageInRows = Nothing
            Dim _StorageInRows As StorageInRows = TryCast(View.SelectedObjects(0), StorageInRows)
            If _StorageInRows Is Nothing Then Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
            ' The row at index 0 is already first, so nothing changes.
            If _StorageInRows.RowIndex > 0 Then
                ' Linear search for the neighbour. If the indexes have a gap and no row has
                ' RowIndex - 1, nothing is swapped.
                For Each _curr_StorageInRows In _StorageInHeader.StorageInRows
                    If _curr_StorageInRows.RowIndex = _StorageInRows.RowIndex - 1 Then
                        _StorageInRowsChild = _curr_StorageInRows
                        Exit For
                    End If
                Next
                If Not _StorageInRowsChild Is Nothing Then
                    _StorageInRows.RowIndex -= 1
                    _StorageInRowsChild.RowIndex += 1
                End If
            End If
            ' Commits even when nothing changed.
            _objectSpace.CommitChanges()
            View.Refresh()
        Catch ex As Exception
            MsgBox(ex.Message(), MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Mirror of the move up: swaps RowIndex with the row whose index is one higher.
    ''' </summary>
    Private Sub aDown_StorageIn_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aDown_StorageIn.Execute
        Try
            Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim _StorageInHeader As StorageInHeader = TryCast(View.SelectedObjects(0), StorageInRows).StorageInHeader
            Dim _StorageInRowsChild As StorageInRows = Nothing
            Dim _StorageInRows As StorageInRows = TryCast(View.SelectedObjects(0), StorageInRows)
            If _StorageInRows Is Nothing Then Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
            ' The last index is Count - 1. With 4 rows, the row at index 3 cannot move down.
            If _StorageInRows.RowIndex < _StorageInHeader.StorageInRows.Count - 1 Then
                For Each _curr_StorageInRows In _StorageInHeader.StorageInRows
                    If _curr_StorageInRows.RowIndex = _StorageInRows.RowIndex + 1 Then
                        _StorageInRowsChild = _curr_StorageInRows
                        Exit For
                    End If
                Next
                If Not _StorageInRowsChild Is Nothing Then
                    _StorageInRows.RowIndex += 1
                    _StorageInRowsChild.RowIndex -= 1
                End If
            End If
            _objectSpace.CommitChanges()
            View.Refresh()
        Catch ex As Exception
            MsgBox(ex.Message(), MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Reopens a finalized receipt for editing. Every row with nothing issued has its QTT moved
    ''' back into QTT_Will, QTTFree back into QTTReservedIn, and gets a StorageInBackToEdit event;
    ''' rows with issues stay finalized. Work runs in a new object space under the global "-" lock.
    ''' </summary>
    Private Sub aBackToEdit_StorageInHeader_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBackToEdit_StorageInHeader.Execute
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _objectSpace_mod As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow_lock As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _CurrentUser As User = _objectSpace.GetObject(TryCast(SecuritySystem.CurrentUser, User))
        ' The header is reloaded by Oid so its changes commit with _objectSpace.
        Dim _StorageInHeader As StorageInHeader = _objectSpace.FindObject(Of StorageInHeader)(CriteriaOperator.Parse("Oid=?", CType(View.SelectedObjects(0), StorageInHeader).Oid))
        Try
            ' The same check as finalization, with the same message.
            If (Not (_StorageInHeader.Storage Is Nothing) And _StorageInHeader.StorageInRows.Count = 0) Then
                Throw New Exception("*Nem lehet véglegesíteni a betárolási bizonylatot!" & vbCrLf & vbCrLf & "Kérem ellenőrizze, hogy be lett-e állítva raktár, illetve" & vbCrLf & "definiált-e betárolási sorokat!")
            End If
            Dim _LockingObject As LockingObject
            If Not LockingModule.LockObject(uow_lock, GetType(StorageComputed), "-", _CurrentUser) Then
                _LockingObject = _objectSpace.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name & "--"))
                Dim msg As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking")
                Dim title As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError")
                MsgBox(String.Format(msg, _LockingObject.User.FullName, _LockingObject.ObjectCreated), MsgBoxStyle.Information, title)
                Exit Sub
            End If
            ' Only active, finalized headers are reopened. Storno headers are set inactive, so
            ' they are excluded.
            If _StorageInHeader.Active And Not _StorageInHeader.IsEditable Then
                Dim _BackToEdit As Boolean = False
                For Each _SIR As StorageInRows In _StorageInHeader.StorageInRows
                    ' One row with nothing issued (QTT_Out = 0) is enough; once it is found, every
                    ' such row of the receipt is reopened.
                    If _SIR.QTT_Out = 0 Then
                        _BackToEdit = True
                        Exit For
                    End If
                Next
                If _BackToEdit Then
                    ' The header is marked editable; the rows are then reopened one by one below.
                    _StorageInHeader.IsEditable = True
                    For Each _StorageInRows As StorageInRows In _StorageInHeader.StorageInRows
                        ' Rows with outputs keep their QTT, because that quantity has partly left
                        ' the storage.
                        If _StorageInRows.QTT_Out > 0 Then Continue For
                        Dim _StorageComputed As StorageComputed = _objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? AND Products=?", _objectSpace.GetObject(Of Storage)(_StorageInRows.StorageInHeader.Storage), _objectSpace.GetObject(Of Products)(_StorageInRows.Products)))
                        With _StorageComputed
                            ' The reverse of finalization. Example: QTTFree 25 and QTTReservedIn 3
                            ' with a row QTT of 5 give 20 and 8.
                            .QTTFree = .QTTFree - _StorageInRows.QTT
                            .QTTReservedIn = .QTTReservedIn + _StorageInRows.QTT
                        End With
                        Dim _StorageMoveEvents = New XPCollection(Of StorageMoveEvents)(_objectSpace.Session, CriteriaOperator.Parse("StorageInRows=?", _objectSpace.GetObject(Of StorageInRows)(_StorageInRows)))
                        _StorageMoveEvents.Sorting = New DevExpress.Xpo.SortingCollection(New DevExpress.Xpo.SortProperty("ObjectCreated", DevExpress.Xpo.DB.SortingDirection.Descending))
                        ' The quantity goes back to QTT_Will, which is what the IsFinalized branch
                        ' of aFinalize_StorageIn_Execute moves again on the next finalization.
                        _StorageInRows.QTT_Will = _StorageInRows.QTT
                        _StorageInRows.QTT = 0
                        Dim _StorageMoveEvents_temp As StorageMoveEvents = New StorageMoveEvents(_objectSpace.Session)
                        With _StorageMoveEvents_temp
                            ' The row references are copied from the latest event, and the balance
                            ' continues from its QTT_Free_After. Example: After 17 and QTT_Will 5
                            ' give a new event with QTT -5 and After 12.
                            .StorageInRows = _objectSpace.GetObject(Of StorageInRows)(_StorageMoveEvents(0).StorageInRows)
                            .StorageOutRows = _objectSpace.GetObject(Of StorageOutRows)(_StorageMoveEvents(0).StorageOutRows)
                            .QTT_Free_Before = _StorageMoveEvents(0).QTT_Free_After
                            .QTT = -1 * _StorageInRows.QTT_Will
                            .QTT_Free_After = _StorageMoveEvents_temp.QTT_Free_Before + _StorageMoveEvents_temp.QTT
                            .MoveEventsType = eMoveEventsType.StorageInBackToEdit
                            ' Server time, read through the view's session.
                            .ExecutionDate = GeneralFunction.GetSQLTime(_objectSpace_mod.Session)
                        End With
                    Next
                    _objectSpace.CommitChanges()
                End If
            End If
            If Frame.GetController(Of RefreshController).RefreshAction.Enabled = True Then Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        Catch ex As Exception
            MsgBox(ex.Message(), MsgBoxStyle.Critical, "Hiba")
        Finally
            LockingModule.UnLockObject(uow_lock, GetType(StorageComputed), "-", _CurrentUser)
        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables storno and back-to-edit for the single selected header. Enabled is used
    ''' rather than Active, so the buttons stay visible but greyed for reversal documents. With none
    ''' or several selected, the last state stays.
    ''' </summary>
    Private Sub StorageInHeader_ListView_View_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If View.SelectedObjects.Count = 1 Then
            Dim _StorageInHeader As StorageInHeader = TryCast(View.SelectedObjects(0), StorageInHeader)
            If Not _StorageInHeader Is Nothing Then
                If _StorageInHeader.IsStorno = False Then
                    Frame.GetController(Of StorageTransactionsInVC).aStorageInStorno.Enabled.SetItemValue("", True)
                    Frame.GetController(Of StorageTransactionsInVC).aBackToEdit_StorageInHeader.Enabled.SetItemValue("", True)
                Else
                    Frame.GetController(Of StorageTransactionsInVC).aStorageInStorno.Enabled.SetItemValue("", False)
                    Frame.GetController(Of StorageTransactionsInVC).aBackToEdit_StorageInHeader.Enabled.SetItemValue("", False)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the PDA popup with one wrapper object per collection header whose status equals 0 and
    ''' that has rows. The wrappers exist only in the popup's object space and are added to the
    ''' collection source by hand, so the list shows exactly these.
    ''' </summary>
    Private Sub aStorageInFromPdaCollection_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aStorageInFromPdaCollection.CustomizePopupWindowParams
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _StoragePDACollectionHeader As XPCollection(Of StoragePDACollectionHeader) = New XPCollection(Of StoragePDACollectionHeader)(_objectSpace.Session, CriteriaOperator.Parse("StoragePDACollectionHeaderStatus=0 AND StoragePDACollectionRows.Count>0"))
        Dim _cs As CollectionSource = New CollectionSource(objectSpace:=_objectSpace, objectType:=GetType(StorageInRowsFromPDACollectionPopup))
        For Each _StoragePDA_temp As StoragePDACollectionHeader In _StoragePDACollectionHeader
            Dim _StoragePDA As StorageInRowsFromPDACollectionPopup = _objectSpace.CreateObject(Of StorageInRowsFromPDACollectionPopup)
            _StoragePDA.StoragePDACollectionHeader = _StoragePDA_temp
            _cs.Add(_StoragePDA)
        Next
        ' The list view is built over the filled collection source rather than a database query.
        e.View = Application.CreateListView("StorageInRowsFromPDACollectionPopup_ListView", _cs, False)
    End Sub

    ''' <summary>
    ''' For every selected PDA collection with rows, closes the collection. It then feeds each PDA
    ''' row into the header's staging fields and runs aToTable_StorageIn, so each PDA row becomes
    ''' its own receipt row with its own reservation and commit.
    ''' </summary>
    Private Sub aStorageInFromPdaCollection_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aStorageInFromPdaCollection.Execute
        Try
            If e.PopupWindow.View.SelectedObjects.Count = 0 Then
                Throw New Exception("*Nincs kiválasztva egyetlen kollekció sem!" & vbCrLf & "A művelet megszakadt.")
            End If
            Dim _objectSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim _StorageInHeader As StorageInHeader = TryCast(View.SelectedObjects(0), StorageInHeader)
            For Each _StorageInFromPDACollectionPopup As StorageInRowsFromPDACollectionPopup In e.PopupWindow.View.SelectedObjects
                If _StorageInFromPDACollectionPopup.StoragePDACollectionHeader.StoragePDACollectionRows.Count > 0 Then
                    ' The status change is made in the view's object space, so the first aToTable
                    ' commit already saves it; the CommitChanges after the loop saves whatever is
                    ' left.
                    _objectSpace.GetObject(_StorageInFromPDACollectionPopup.StoragePDACollectionHeader).StoragePDACollectionHeaderStatus = eStoragePDACollectionHeaderStatus.eClosed
                    For Each _StoragePDACollection As StoragePDACollectionRows In _StorageInFromPDACollectionPopup.StoragePDACollectionHeader.StoragePDACollectionRows
                        ' The product is fetched again by Oid because the PDA row comes from the
                        ' popup's object space.
                        _StorageInHeader.row_Products = _objectSpace.GetObjectByKey(Of Products)(_StoragePDACollection.Products.Oid)
                        _StorageInHeader.row_QTT_WILL = _StoragePDACollection.QTT
                        ' DoExecute raises aToTable_StorageIn with this view's selection, the same
                        ' header, which reads the staging fields just set.
                        Frame.GetController(Of StorageTransactionsInVC).aToTable_StorageIn.DoExecute()
                    Next
                End If
            Next
            _objectSpace.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message())
        End Try
    End Sub

    ''' <summary>
    ''' Shows a detail view over a new parameter object in its own object space, where the user
    ''' picks the PDA parameters.
    ''' </summary>
    Private Sub aGenerateStorageInPDACollection_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aGenerateStorageInPDACollection.CustomizePopupWindowParams
        Try
            Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim _GenerateStorageInPDALocationCollection As GenerateStorageInPDALocationCollection = _objectSpace.CreateObject(Of GenerateStorageInPDALocationCollection)
            e.View = Application.CreateDetailView(_objectSpace, "GenerateStorageInPDALocationCollection_DetailView", False, _GenerateStorageInPDALocationCollection)
        Catch ex As Exception
            MsgBox(ex.Message())
        End Try
    End Sub

    ''' <summary>
    ''' Creates an open, location-in PDA collection for the selected receipt, with one collection
    ''' row per receipt row copying product, QTT, serial number and packet number. A receipt without
    ''' rows still gets an empty collection header.
    ''' </summary>
    Private Sub aGenerateStorageInPDACollection_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aGenerateStorageInPDACollection.Execute
        Try
            Dim _objectSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim _StorageInHeader As StorageInHeader = TryCast(View.SelectedObjects(0), StorageInHeader)
            Dim _GenerateStorageInPDALocationCollection As GenerateStorageInPDALocationCollection = TryCast(e.PopupWindow.View.SelectedObjects(0), GenerateStorageInPDALocationCollection)
            If _StorageInHeader Is Nothing Then Throw New Exception("*Nincs kijelölve egyetlen véglegesített betárolás sem!")
            Dim _StoragePDACollectionHeader As StoragePDACollectionHeader = _objectSpace.CreateObject(Of StoragePDACollectionHeader)
            _StoragePDACollectionHeader.StoragePDACollectionHeaderStatus = eStoragePDACollectionHeaderStatus.eOpen
            _StoragePDACollectionHeader.StorageCollectionType = eStoragePDACollectionType.eIsLocationIn
            ' The chosen parameters come from the popup's object space and are fetched again by
            ' Oid into the view's.
            _StoragePDACollectionHeader.StoragePDAParameters = _objectSpace.GetObjectByKey(Of StoragePDAParameters)(_GenerateStorageInPDALocationCollection.StoragePDAParameters.Oid)
            _StoragePDACollectionHeader.StorageInHeader = _StorageInHeader
            If _StorageInHeader.StorageInRows.Count > 0 Then
                For Each _SIR As StorageInRows In _StorageInHeader.StorageInRows
                    Dim _SPDA_Rows As StoragePDACollectionRows = _objectSpace.CreateObject(Of StoragePDACollectionRows)
                    _SPDA_Rows.StoragePDACollectionHeader = _StoragePDACollectionHeader
                    _SPDA_Rows.Products = _SIR.Products
                    _SPDA_Rows.QTT = _SIR.QTT
                    ' Each collection row is stamped with the database server time.
                    _SPDA_Rows.DateModified = GeneralFunction.GetSQLTime(_objectSpace.Session)
                    _SPDA_Rows.SerialNumber = _SIR.SerialNumber
                    _SPDA_Rows.PacketNumber = _SIR.PacketNumber
                Next
            End If
            _objectSpace.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message())
        End Try

    End Sub
    ''' <summary>
    ''' Lists the outbound rows that can still be received into this header. They come from
    ''' finalized out documents going from this header's StorageFrom to its Storage, and the result
    ''' is filtered by an Oid in(...) criteria built in code.
    ''' </summary>
    Private Sub aStorageInHeader_InsertInventoryTransfer_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aStorageInHeader_InsertInventoryTransfer.CustomizePopupWindowParams
        Try
            Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim _StorageInHeader As StorageInHeader = TryCast(View.SelectedObjects(0), StorageInHeader)
            Dim _StorageOut As XPCollection(Of StorageInRows) = New XPCollection(Of StorageInRows)(_objectSpace.Session _
                                                              , CriteriaOperator.Parse("1=2"))


            ' IsEditable=False limits the list to finalized out documents whose StorageTo is this
            ' header's storage and whose source Storage is this header's StorageFrom.
            Dim _StorageOutRows_XPCollection As XPCollection(Of StorageOutHeader) = New XPCollection(Of StorageOutHeader)(_objectSpace.Session _
                                                              , CriteriaOperator.Parse("IsEditable=False AND StorageTo=? AND Storage=?", _objectSpace.GetObject(Of Storage)(_StorageInHeader.Storage), _objectSpace.GetObject(Of Storage)(_StorageInHeader.StorageFrom)))

            Dim _cs As CollectionSource = New CollectionSource(objectSpace:=_objectSpace, objectType:=GetType(StorageOutRows))
            Dim _StorageOutRows_Criteria As String = "Oid in("
            For Each _StorageOutHeader As StorageOutHeader In _StorageOutRows_XPCollection
                For Each _StorageOutRows As StorageOutRows In _StorageOutHeader.StorageOutRows
                    ' A row stays listed unless one of its links excludes it. A link whose source
                    ' row is fully received (QTT_Overstored >= QTT_Out) excludes the row, and so
                    ' does a partly received source that this header already references through
                    ' StorageInRowsFrom. Example: QTT_Out 10, QTT_Overstored 4 and no matching row
                    ' here keep it; QTT_Overstored 10 excludes it.
                    Dim _ADD_to_List As Boolean = True
                    For Each _soriri As StorageOutRowsInRows In _StorageOutRows.StorageOutRowsInRows
                        If _soriri.StorageInRows.QTT_Overstored < _soriri.StorageInRows.QTT_Out Then
                            For Each _StorageInRows As StorageInRows In _StorageInHeader.StorageInRows
                                If _soriri.StorageInRows.Oid = _StorageInRows.StorageInRowsFrom.Oid Then
                                    _ADD_to_List = False
                                    Exit For
                                End If
                            Next
                        Else
                            _ADD_to_List = False
                        End If
                    Next
                    If _ADD_to_List = True Then
                        ' Each kept Oid is appended as a quoted value followed by a comma.
                        _StorageOutRows_Criteria = _StorageOutRows_Criteria & "'" & _StorageOutRows.Oid.ToString & "',"
                    End If
                Next
            Next
            ' The trailing comma is removed and the list closed. With no Oids the text is "Oid
            ' in(", 7 characters, which this turns into "Oid in)", still 7.
            _StorageOutRows_Criteria = _StorageOutRows_Criteria.Remove(_StorageOutRows_Criteria.Length - 1, 1)
            _StorageOutRows_Criteria = _StorageOutRows_Criteria & ")"

            _cs.BeginUpdateCriteria()
            _cs.Criteria.Clear()
            ' Only a criteria longer than 8 characters holds at least one Oid; otherwise the
            ' always-false 1=2 shows an empty list.
            If _StorageOutRows_Criteria.Length > 8 Then
                _cs.Criteria("Filter") = CriteriaOperator.Parse(_StorageOutRows_Criteria)
            Else
                _cs.Criteria.Add("1", CriteriaOperator.Parse("1=2"))
            End If
            _cs.EndUpdateCriteria()
            e.View = Application.CreateListView("StorageOutRows_ListView_Overstored", _cs, False)
        Catch ex As Exception
            MsgBox(ex.Message(), MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Turns every link of the selected outbound rows into a new pending receipt row. Each one
    ''' reserves its quantity on the destination's StorageComputed and raises the source row's
    ''' QTT_Overstored by the same amount, all committed in the view's object space under the global
    ''' "-" lock.
    ''' </summary>
    Private Sub aStorageInHeader_InsertInventoryTransfer_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aStorageInHeader_InsertInventoryTransfer.Execute
        Dim _objectSpace_lock As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow_lock As UnitOfWork = New UnitOfWork(_objectSpace_lock.Session.DataLayer)
        Dim _CurrentUser As User = _objectSpace_lock.GetObject(TryCast(SecuritySystem.CurrentUser, User))
        Try
            Dim _LockingObject As LockingObject
            If Not LockingModule.LockObject(uow_lock, GetType(StorageComputed), "-", _CurrentUser) Then
                _LockingObject = _objectSpace_lock.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name & "--"))
                Dim msg As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking")
                Dim title As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError")
                MsgBox(String.Format(msg, _LockingObject.User.FullName, _LockingObject.ObjectCreated), MsgBoxStyle.Information, title)
                Exit Sub
            End If
            Dim _StorageInHeader As StorageInHeader = TryCast(View.SelectedObjects(0), StorageInHeader)


            For Each _StorageOutRows As StorageOutRows In e.PopupWindow.View.SelectedObjects
                For Each _StorageOutRowsInRows As StorageOutRowsInRows In _StorageOutRows.StorageOutRowsInRows
                    ' The link is mapped into the view's object space so its source row's changes
                    ' commit with the new rows.
                    _StorageOutRowsInRows = _objectSpace.GetObject(_StorageOutRowsInRows)
                    Dim _StorageComputed As StorageComputed = _objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?" _
                                                                                                                               , _objectSpace.GetObject(Of Products)(_StorageOutRowsInRows.StorageInRows.Products) _
                                                                                                                               , _objectSpace.GetObject(Of Storage)(_StorageInHeader.Storage)))
                    ' A missing record is created with the link's quantity as its reservation;
                    ' otherwise the quantity is added.
                    If _StorageComputed Is Nothing Then
                        _StorageComputed = _objectSpace.CreateObject(Of StorageComputed)()
                        _StorageComputed.Storage = _StorageInHeader.Storage
                        _StorageComputed.Products = _objectSpace.GetObject(Of Products)(_StorageOutRowsInRows.StorageInRows.Products)
                        _StorageComputed.QTTReservedIn = _StorageOutRowsInRows.QTT
                    Else
                        _StorageComputed.QTTReservedIn += _StorageOutRowsInRows.QTT
                    End If
                    Dim _StorageInRows As StorageInRows = New StorageInRows(_objectSpace.Session)
                    With _StorageInRows
                        .StorageInHeader = _StorageInHeader
                        .Products = _objectSpace.GetObject(Of Products)(_StorageOutRowsInRows.StorageInRows.Products)
                        .QTT_Will = _StorageOutRowsInRows.QTT
                        .PacketNumber = _StorageOutRowsInRows.StorageInRows.PacketNumber
                        .SerialNumber = _StorageOutRowsInRows.StorageInRows.SerialNumber
                        .WeightMode = _StorageOutRowsInRows.StorageInRows.WeightMode
                        ' Weight is prorated from the source row. Example: source weight 50 for
                        ' QTT 10 and a link QTT of 4 give 4 * 5 = 20.
                        .Weight = .QTT_Will * (_StorageOutRowsInRows.StorageInRows.Weight / _StorageOutRowsInRows.StorageInRows.QTT)
                        ' The new row's index is the header's current row count.
                        .RowIndex = _StorageInHeader.StorageInRows.Count
                        .StorageInRowsFrom = _StorageOutRowsInRows.StorageInRows
                        .DeliveryNoteInRows = _objectSpace.GetObject(Of DeliveryNoteInRows)(_StorageOutRowsInRows.StorageInRows.DeliveryNoteInRows)
                    End With
                    ' Records on the source row how much of it has now been taken into a receipt.
                    _StorageOutRowsInRows.StorageInRows.QTT_Overstored += _StorageOutRowsInRows.QTT
                Next
            Next

            _objectSpace.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message(), MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            LockingModule.UnLockObject(uow_lock, GetType(StorageComputed), "-", _CurrentUser)
        End Try
    End Sub

    '-------------------------------------------------------------------
    Private Sub aStorageInRows_Split_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aStorageInRows_Split.CustomizePopupWindowParams
        ' Prepares the split popup in its own object space. QTT_Max starts at the quantity not yet
        ' issued, for example QTT 10 with QTT_Out 3 gives 7, and the user enters the quantity to
        ' split off.
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _StorageInRows As StorageInRows = TryCast(View.SelectedObjects(0), StorageInRows)

        Dim _StorageInRows_Split_PopUp = New StorageInRows_Split_PopUp(_objectSpace.Session)
        _StorageInRows_Split_PopUp.QTT_Max = _StorageInRows.QTT - _StorageInRows.QTT_Out
        _StorageInRows_Split_PopUp.StorageInRows = _objectSpace.GetObject(_StorageInRows)
        e.View = Application.CreateDetailView(_objectSpace, "StorageInRows_Split_PopUp_DetailView", False, _StorageInRows_Split_PopUp)


    End Sub
    ''' <summary>
    ''' Splits a finalized row. A new row takes the entered quantity and the original keeps the
    ''' rest, and the original's final move event is cut by the same amount while a matching event
    ''' is added for the new row. StorageComputed is untouched, since the total stays the same.
    ''' </summary>
    Private Sub aStorageInRows_Split_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aStorageInRows_Split.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _StorageInRows As StorageInRows = TryCast(View.SelectedObjects(0), StorageInRows)
        ' QTT_Max here is the value entered in the popup, already checked by the Accept handler.
        Dim _Qtt_Max As Double = TryCast(e.PopupWindow.View.SelectedObjects(0), StorageInRows_Split_PopUp).QTT_Max
        ' The split happens only when 0 < quantity < QTT; otherwise the handler does nothing.
        If _Qtt_Max > 0 And _Qtt_Max < _StorageInRows.QTT Then
            Dim _StorageInRowsNew As StorageInRows = New StorageInRows(_objectSpace.Session)
            With _StorageInRowsNew
                .StorageInHeader = _StorageInRows.StorageInHeader
                .Products = _StorageInRows.Products
                .QTT = _Qtt_Max
                .QTT_Will = 0
                .QTT_Out = 0
                .QTT_Out_Will = 0
                .QTT_Overstored = 0
                .Active = _StorageInRows.Active
                .DeliveryNoteInRows = _StorageInRows.DeliveryNoteInRows
                .PacketNumber = _StorageInRows.PacketNumber
                .SerialNumber = _StorageInRows.SerialNumber
                .Weight = _StorageInRows.Weight
                .WeightMode = _StorageInRows.WeightMode
                .Storage = _StorageInRows.Storage
                .StorageInRowsFrom = _StorageInRows.StorageInRowsFrom
                .AveragePriceInHUF = _StorageInRows.AveragePriceInHUF
            End With
            ' Example: QTT 10 and a split of 4 leave 6 on the original and put 4 on the new row.
            _StorageInRows.QTT -= _Qtt_Max

            ' Picks the original row's event whose MoveEventsType equals 0.
            Dim _StorageMoveEvents As StorageMoveEvents = _objectSpace.FindObject(Of StorageMoveEvents)(CriteriaOperator.Parse("StorageInRows=? AND MoveEventsType=0", _StorageInRows))
            With _StorageMoveEvents
                ' Example: an event with QTT 10 and After 30 becomes QTT 6 and After 26; the new
                ' event then runs Before 26 and After 30, so the final balance is unchanged.
                .QTT -= _Qtt_Max
                .QTT_Free_After -= _Qtt_Max
            End With
            Dim _StorageMoveEvents_new As StorageMoveEvents = New StorageMoveEvents(_objectSpace.Session)
            With _StorageMoveEvents_new
                .StorageInRows = _StorageInRowsNew
                .QTT = _StorageInRowsNew.QTT
                .QTT_Free_Before = _StorageMoveEvents.QTT_Free_After
                .QTT_Free_After = .QTT_Free_Before + .QTT
                ' The new event keeps the original event's date and is typed as a final
                ' storage-in.
                .ExecutionDate = _StorageMoveEvents.ExecutionDate
                .MoveEventsType = eMoveEventsType.StorageInFinal
            End With
            _objectSpace.CommitChanges()
        End If

    End Sub
    ''' <summary>
    ''' Runs when Accept is pressed in the split popup; View here is that popup's detail view. Any
    ''' failed check sets e.Cancel, so the popup stays open and aStorageInRows_Split_Execute does
    ''' not run.
    ''' </summary>
    Private Sub StorageInRows_Split_PopUp_DetailView_AcceptAction_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            Dim _StorageInRows_Split_PopUp As StorageInRows_Split_PopUp = TryCast(View.SelectedObjects(0), StorageInRows_Split_PopUp)
            If _StorageInRows_Split_PopUp.StorageInRows.QTT < _StorageInRows_Split_PopUp.QTT_Max Then Throw New Exception("*A beírt érték meghaladja a maximális értéket!")
            If _StorageInRows_Split_PopUp.QTT_Max = 0 Then Throw New Exception("*Nulla mennyiséggel nem lehet sort bontani!")
            If _StorageInRows_Split_PopUp.QTT_Max < 0 Then Throw New Exception("*Negatív mennyiséggel nem lehet sort bontani!")
            ' Splitting off the whole quantity would leave an empty original row. Example: QTT 10
            ' and an input of 10 give 10 - 10 = 0 and are refused.
            If _StorageInRows_Split_PopUp.QTT_Max - _StorageInRows_Split_PopUp.StorageInRows.QTT = 0 Then Throw New Exception("*Nem maradhat nulla értékű sor a sorbontás után!")
        Catch ex As Exception
            e.Cancel = True
            MsgBox(ex.Message())
        End Try

    End Sub
    '-------------------------------------------------------------------
    Private Sub aStorageInHeader_InsertInventoryTransfer_FIFO_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aStorageInHeader_InsertInventoryTransfer_FIFO.CustomizePopupWindowParams
        ' Lists transfer links into this header's storage whose source row still has quantity in
        ' transit.
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _cs As CollectionSource = New CollectionSource(objectSpace:=_objectSpace, objectType:=GetType(StorageOutRowsInRows))
        Dim _StorageInHeader As StorageInHeader = TryCast(View.SelectedObjects(0), StorageInHeader)
        Dim _StorageOutRowsInRows As StorageOutRowsInRows = Nothing
        _cs.BeginUpdateCriteria()
        ' Matches links from finalized, non-storno inventory-transfer out documents bound for this
        ' storage, with the enum compared as an XPO enum literal. Both counters are rounded to 4
        ' decimals, so values that differ only beyond that compare as equal and the link is not
        ' listed.
        _cs.Criteria("ByNotOverstored") = CriteriaOperator.Parse("StorageOutRows.StorageOutHeader.StorageTo.Oid=? and [StorageOutRows.StorageOutHeader.IsStorno] = False and [StorageOutRows.StorageOutHeader.IsEditable] = False And[StorageOutRows.StorageOutHeader.StorageMoveType.MoveType] = ##Enum#AlroNix.Module.eMoveType,InventoryTransfer# And Round([StorageInRows.QTT_Overstor], 4) > Round([StorageInRows.QTT_Overstored], 4)", _StorageInHeader.Storage.Oid)
        _cs.EndUpdateCriteria()

        e.View = Application.CreateListView("StorageOutRowsInRows_ListView_Overstored", _cs, False)
    End Sub
    ''' <summary>
    ''' Creates one pending receipt row per selected link with a QTT_Will above 0, reserving that
    ''' quantity on the destination's StorageComputed. After the commit it rechecks the header's
    ''' transfer rows; QTT_Overstored on the source is not changed in this handler.
    ''' </summary>
    Private Sub aStorageInHeader_InsertInventoryTransfer_FIFO_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aStorageInHeader_InsertInventoryTransfer_FIFO.Execute
        Dim _objectSpace_lock As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

        Dim uow_lock As UnitOfWork = New UnitOfWork(_objectSpace_lock.Session.DataLayer)
        Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(_objectSpace_lock.Session.DataLayer)
        Dim _CurrentUser As User = _objectSpace_lock.GetObject(TryCast(SecuritySystem.CurrentUser, User))
        Try
            Dim _LockingObject As LockingObject
            If Not LockingModule.LockObject(uow_lock, GetType(StorageComputed), "-", _CurrentUser) Then
                _LockingObject = _objectSpace_lock.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name & "--"))
                Dim msg As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking")
                Dim title As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError")
                MsgBox(String.Format(msg, _LockingObject.User.FullName, _LockingObject.ObjectCreated), MsgBoxStyle.Information, title)
                Exit Sub
            End If
            Dim _StorageInHeader As StorageInHeader = TryCast(View.SelectedObjects(0), StorageInHeader)
            If _StorageInHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            For Each _StorageOutRowsInRows_temp As StorageOutRowsInRows In e.PopupWindow.View.SelectedObjects
                If _StorageOutRowsInRows_temp.QTT_Will > 0 Then
                    ' The quantity is read from the popup's instance, and every quantity below
                    ' uses this value.
                    Dim Qtt_Will As Double = _StorageOutRowsInRows_temp.QTT_Will
                    ' The link is mapped into the view's object space for the references used
                    ' below.
                    Dim _StorageOutRowsInRows As StorageOutRowsInRows = _objectSpace.GetObject(_StorageOutRowsInRows_temp)

                    Dim _StorageComputed As StorageComputed = _objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?" _
                                                                                                                               , _objectSpace.GetObject(Of Products)(_StorageOutRowsInRows.StorageInRows.Products) _
                                                                                                                               , _objectSpace.GetObject(Of Storage)(_StorageInHeader.Storage)))
                    If _StorageComputed Is Nothing Then
                        _StorageComputed = _objectSpace.CreateObject(Of StorageComputed)()
                        _StorageComputed.Storage = _StorageInHeader.Storage
                        _StorageComputed.Products = _objectSpace.GetObject(Of Products)(_StorageOutRowsInRows.StorageInRows.Products)
                        _StorageComputed.QTTReservedIn = Qtt_Will
                    Else
                        _StorageComputed.QTTReservedIn += Qtt_Will
                    End If
                    Dim _StorageInRows As StorageInRows = New StorageInRows(_objectSpace.Session)
                    With _StorageInRows
                        .StorageInHeader = _StorageInHeader
                        .Products = _objectSpace.GetObject(Of Products)(_StorageOutRowsInRows.StorageInRows.Products)
                        .QTT_Will = Qtt_Will
                        .PacketNumber = _StorageOutRowsInRows.StorageInRows.PacketNumber
                        .SerialNumber = _StorageOutRowsInRows.StorageInRows.SerialNumber
                        .WeightMode = _StorageOutRowsInRows.StorageInRows.WeightMode
                        .Weight = .QTT_Will * (_StorageOutRowsInRows.StorageInRows.Weight / _StorageOutRowsInRows.StorageInRows.QTT)
                        .RowIndex = _StorageInHeader.StorageInRows.Count
                        ' The origin of a chain of transfers is kept. If the source row was itself
                        ' received by transfer, its own StorageInRowsFrom is used, one level back
                        ' only.
                        If _StorageOutRowsInRows.StorageInRows.StorageInRowsFrom Is Nothing Then
                            .StorageInRowsFrom = _StorageOutRowsInRows.StorageInRows
                        Else
                            .StorageInRowsFrom = _StorageOutRowsInRows.StorageInRows.StorageInRowsFrom
                        End If
                        .DeliveryNoteInRows = _objectSpace.GetObject(Of DeliveryNoteInRows)(_StorageOutRowsInRows.StorageInRows.DeliveryNoteInRows)
                    End With
                End If
            Next
            _objectSpace.CommitChanges()
            If _StorageInHeader.StorageMoveType.MoveType = eMoveType.InventoryTransfer Then
                ' Runs on a unit of work from the lock object space's data layer, after the
                ' commit, so it reads the new rows.
                GeneralFunction.CheckInventoryTransferStorageInRows(uow, _StorageInHeader.StorageInRows)
            End If
        Catch ex As Exception
            MsgBox(ex.Message(), MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            LockingModule.UnLockObject(uow_lock, GetType(StorageComputed), "-", _CurrentUser)
        End Try
    End Sub
    '-------------------------------------------------------------------
    'Inventory Transfers ----------------------------------------------

    Private Sub aCheckInventoryTransfer_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCheckInventoryTransfer.Execute
        ' Rebuilds the transfer counters of every StorageInRows.
        CheckInventoryTransfer()
    End Sub
    ''' <summary>
    ''' Accept check for the FIFO popup. For each link with a QTT_Will, the link's QTT must cover
    ''' what is already received plus what is pending plus the new quantity. Example: QTT 10 with
    ''' Overstored 6, Overstored_Will 2 and QTT_Will 3 gives 11, so the popup is cancelled. Each
    ''' offending row shows its own message.
    ''' </summary>
    Private Sub StorageOutRowsInRows_ListView_Overstored_AcceptAction_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        For Each _StorageOutRowsInRows As StorageOutRowsInRows In View.SelectedObjects
            If _StorageOutRowsInRows.QTT_Will > 0 Then
                If _StorageOutRowsInRows.QTT < _StorageOutRowsInRows.StorageInRows.QTT_Overstored_Will + _StorageOutRowsInRows.StorageInRows.QTT_Overstored + _StorageOutRowsInRows.QTT_Will Then
                    e.Cancel = True
                    MsgBox("A fogadni kívánt mennyiség meghaladja a maximálisan fogadható mennyiséget!")
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Recomputes four counters on every StorageInRows from scratch: QTT_Overstor and
    ''' QTT_Overstor_Will (quantity sent out of a row by transfers, finalized and pending) and
    ''' QTT_Overstored and QTT_Overstored_Will (quantity received from it, finalized and pending).
    ''' The FIFO popup compares QTT_Overstor against QTT_Overstored.
    ''' </summary>
    Public Sub CheckInventoryTransfer()
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        '#################################################################
        Select Case GeneralFunction.GLOBAL_SQLType
            ' Resets every row first, so rows with no transfers end at 0. PostgreSQL needs quoted
            ' identifiers; for any other GLOBAL_SQLType value nothing is reset.
            Case eSQLType.MSSQL
                _objectSpace.Session.ExecuteNonQuery("update StorageInRows set QTT_Overstor=0,QTT_Overstor_Will=0,QTT_Overstored=0,QTT_Overstored_Will=0")
            Case eSQLType.MySQL
                _objectSpace.Session.ExecuteNonQuery("update StorageInRows set QTT_Overstor=0,QTT_Overstor_Will=0,QTT_Overstored=0,QTT_Overstored_Will=0")
            Case eSQLType.PostgreSQL
                _objectSpace.Session.ExecuteNonQuery("update ""StorageInRows"" set ""QTT_Overstor""=0,""QTT_Overstor_Will""=0,""QTT_Overstored""=0,""QTT_Overstored_Will""=0")
        End Select
        _objectSpace.CommitChanges()
        Dim _StorageOutRowsInRows_XPQuery = New XPQuery(Of StorageOutRowsInRows)(_objectSpace.Session)
        ' Pass 1: links of finalized, numbered inventory-transfer out documents, grouped by source
        ' row and summed over QTT. Example: two links of 3 and 4 on the same source give
        ' QTT_Overstor 7.
        Dim _OutRows = From _StorageOutRowsInRows In _StorageOutRowsInRows_XPQuery
                       Where _StorageOutRowsInRows.StorageOutRows.StorageOutHeader.StorageMoveType.MoveType = eMoveType.InventoryTransfer And _StorageOutRowsInRows.StorageOutRows.StorageOutHeader.IsEditable = False And Not String.IsNullOrEmpty(_StorageOutRowsInRows.StorageOutRows.StorageOutHeader.DocumentNumber) And Not _StorageOutRowsInRows.StorageOutRows.StorageOutHeader Is Nothing
                       Group By _StorageOutRowsInRows.StorageInRows.Oid Into _G = Group
                       Select New With {.StorageInRows = Oid, .QTT_Sum = _G.Sum(Function(inv) inv.QTT)}
        ' The count of the grouped query sets the progress maximum for this pass.
        RaiseEvent InitWork(1, 1, _OutRows.Count)
        For Each _Q In _OutRows
            RaiseEvent DoWork()
            ' The grouped key is the source Oid, looked up through its text form.
            Dim _StorageInRows As StorageInRows = _objectSpace.FindObject(Of StorageInRows)(CriteriaOperator.Parse("Oid=?", _Q.StorageInRows.ToString))
            If Not _StorageInRows Is Nothing Then
                _StorageInRows.QTT_Overstor = _Q.QTT_Sum
                ' Each row is committed on its own, so an interruption leaves the earlier rows
                ' updated.
                _objectSpace.CommitChanges()
            End If
        Next
        RaiseEvent FinalWork()
        ' Pass 2: the same grouping over editable out documents, summing QTT_Will into
        ' QTT_Overstor_Will; the DocumentNumber condition is not applied here.
        _OutRows = From _StorageOutRowsInRows In _StorageOutRowsInRows_XPQuery
                   Where _StorageOutRowsInRows.StorageOutRows.StorageOutHeader.StorageMoveType.MoveType = eMoveType.InventoryTransfer And _StorageOutRowsInRows.StorageOutRows.StorageOutHeader.IsEditable = True And Not _StorageOutRowsInRows.StorageOutRows.StorageOutHeader Is Nothing
                   Group By _StorageOutRowsInRows.StorageInRows.Oid Into _G = Group
                   Select New With {.StorageInRows = Oid, .QTT_Sum = _G.Sum(Function(inv) inv.QTT_Will)}
        RaiseEvent InitWork(1, 1, _OutRows.Count)
        For Each _Q In _OutRows
            RaiseEvent DoWork()
            Dim _StorageInRows As StorageInRows = _objectSpace.FindObject(Of StorageInRows)(CriteriaOperator.Parse("Oid=?", _Q.StorageInRows.ToString))
            If Not _StorageInRows Is Nothing Then
                _StorageInRows.QTT_Overstor_Will = _Q.QTT_Sum
                _objectSpace.CommitChanges()
            End If
        Next
        RaiseEvent FinalWork()
        '##################################################################
        '1_2. lpes
        Dim _StorageInRows_XPQuery = New XPQuery(Of StorageInRows)(_objectSpace.Session)
        ' Pass 3: rows of finalized, numbered inventory-transfer receipts, grouped by
        ' StorageInRowsFrom. Their QTT is summed into the source row's QTT_Overstored, the
        ' quantity already received from it.
        Dim _InRows = From _StorageInRows In _StorageInRows_XPQuery
                      Where Not _StorageInRows.StorageInHeader Is Nothing And String.IsNullOrEmpty(_StorageInRows.StorageInHeader.DocumentNumber) = False And _StorageInRows.StorageInHeader.StorageMoveType.MoveType = eMoveType.InventoryTransfer And _StorageInRows.StorageInHeader.IsEditable = False
                      Group By _StorageInRows.StorageInRowsFrom.Oid Into _G = Group
                      Select New With {.StorageInRows = Oid, .QTT_Sum = _G.Sum(Function(inv) inv.QTT)}
        RaiseEvent InitWork(1, 1, _InRows.Count)
        For Each _Q In _InRows
            RaiseEvent DoWork()
            Dim _StorageInRows As StorageInRows = _objectSpace.FindObject(Of StorageInRows)(CriteriaOperator.Parse("Oid=?", _Q.StorageInRows.ToString))
            If Not _StorageInRows Is Nothing Then
                _StorageInRows.QTT_Overstored = _Q.QTT_Sum
                _objectSpace.CommitChanges()
            End If
        Next
        RaiseEvent FinalWork()
        ' Pass 4: the same over editable receipts, summing QTT_Will into the source row's
        ' QTT_Overstored_Will.
        _InRows = From _StorageInRows In _StorageInRows_XPQuery
                  Where Not _StorageInRows.StorageInHeader Is Nothing And String.IsNullOrEmpty(_StorageInRows.StorageInHeader.DocumentNumber) = False And _StorageInRows.StorageInHeader.StorageMoveType.MoveType = eMoveType.InventoryTransfer And _StorageInRows.StorageInHeader.IsEditable = True
                  Group By _StorageInRows.StorageInRowsFrom.Oid Into _G = Group
                  Select New With {.StorageInRows = Oid, .QTT_Sum = _G.Sum(Function(inv) inv.QTT_Will)}
        RaiseEvent InitWork(1, 1, _InRows.Count)
        For Each _Q In _InRows
            RaiseEvent DoWork()
            Dim _StorageInRows As StorageInRows = _objectSpace.FindObject(Of StorageInRows)(CriteriaOperator.Parse("Oid=?", _Q.StorageInRows.ToString))
            If Not _StorageInRows Is Nothing Then
                _StorageInRows.QTT_Overstored_Will = _Q.QTT_Sum
                _objectSpace.CommitChanges()
            End If
        Next
        RaiseEvent FinalWork()
    End Sub

End Class

Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils
Imports System.Threading
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.CloneObject
Imports System.Resources
Imports DevExpress.ExpressApp.Reports

Partial Public Class StorageTransactionsOutVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' RegisterActions(components) adds the actions kept in the components container to this
    ''' controller, so it has to follow InitializeComponent, which fills that container; the Execute
    ''' and CustomizePopupWindowParams handlers below are attached to those same action fields.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    ''' <summary>
    ''' Runs for each view this controller is attached to. An action's Active list is True only
    ''' while all its keys are True, and every call here uses the single key "", so the last call
    ''' for an action decides. That is why eleven of this controller's actions are first switched
    ''' off and the blocks below then switch on only those that suit View.Id. aFinalize_StorageOut
    ''' is not part of that reset and is set only by the detail view branch.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.

        Me.Frame.GetController(Of StorageTransactionsOutVC).aFinalizeAndNew_StorageOut.Active.SetItemValue("", False)
        Me.Frame.GetController(Of StorageTransactionsOutVC).aStorageOutStorno.Active.SetItemValue("", False)
        Me.Frame.GetController(Of StorageTransactionsOutVC).aToTable_StorageOut.Active.SetItemValue("", False)
        Me.Frame.GetController(Of StorageTransactionsOutVC).aBackToEdit_StorageOut.Active.SetItemValue("", False)
        Me.Frame.GetController(Of StorageTransactionsOutVC).aToTableD_StorageOut.Active.SetItemValue("", False)
        Me.Frame.GetController(Of StorageTransactionsOutVC).aCreateDeliveryNote.Active.SetItemValue("", False)
        Me.Frame.GetController(Of StorageTransactionsOutVC).aDown_StorageOut.Active.SetItemValue("", False)
        Me.Frame.GetController(Of StorageTransactionsOutVC).aUp_StorageOut.Active.SetItemValue("", False)
        Me.Frame.GetController(Of StorageTransactionsOutVC).aBackToStorageOutFromOrderIn.Active.SetItemValue("", False)
        Me.Frame.GetController(Of StorageTransactionsOutVC).aStorageOutFromPdaCollection.Active.SetItemValue("", False)
        Me.Frame.GetController(Of StorageTransactionsOutVC).aCreatePDACollectionFromStorageOut.Active.SetItemValue("", False)

        ' Plain header list: back-to-edit and storno are offered for any selected header, and
        ' their own handlers check the header's state before changing anything.
        If Me.View.Id = "StorageOutHeader_ListView" Then
            Me.Frame.GetController(Of StorageTransactionsOutVC).aBackToEdit_StorageOut.Active.SetItemValue("", True)
            Me.Frame.GetController(Of StorageTransactionsOutVC).aStorageOutStorno.Active.SetItemValue("", True)
        End If

        ' Rows nested in a header: the standard link, open, new, delete and clone commands are
        ' hidden so rows change only through this controller's actions, and row reordering plus
        ' PDA collection creation are offered instead.
        If Me.View.Id = "StorageOutHeader_StorageOutRows_ListView" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of StorageTransactionsOutVC).aUp_StorageOut.Active.SetItemValue("", True)
            Me.Frame.GetController(Of StorageTransactionsOutVC).aDown_StorageOut.Active.SetItemValue("", True)
            Me.Frame.GetController(Of StorageTransactionsOutVC).aCreatePDACollectionFromStorageOut.Active.SetItemValue("", True)
        End If

        ' Editable header list: printing and cloning are switched off.
        If Me.View.Id = "StorageOutHeader_ListView_Editable" Then
            Me.Frame.GetController(Of StorageTransactionsOutPrint).aStorageTransactionsOutPrint.Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ' Same View.Id as the first block, so both blocks apply to the plain header list; this one
        ' also turns printing on and new, delete and clone off.
        If Me.View.Id = "StorageOutHeader_ListView" Then
            Me.Frame.GetController(Of StorageTransactionsOutPrint).aStorageTransactionsOutPrint.Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ' Rows opened from the order side: only aBackToStorageOutFromOrderIn is offered, and the
        ' standard editing and opening commands are hidden.
        If Me.View.Id = "StorageOutRows_ListView_Order" Then
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of StorageTransactionsOutVC).aBackToStorageOutFromOrderIn.Active.SetItemValue("", True)
        End If

        ' Rows listed for delivery notes: aCreateDeliveryNote is offered, which builds a note from
        ' the selected rows.
        If Me.View.Id = "StorageOutRows_ListView_DeliveryNote" Then
            Me.Frame.GetController(Of StorageTransactionsOutVC).aCreateDeliveryNote.Active.SetItemValue("", True)
        End If

        ' The popup list built by aStorageOutFromPdaCollection_CustomizePopupWindowParams:
        ' standard editing is hidden so the user can only pick collections.
        If Me.View.Id = "StorageOutRowsFromPDACollectionPopup_ListView" Then
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ' Header detail view: clone and new are hidden. SelectedObjects(0) is the view's current
        ' header; back-to-edit is offered only for a header that is finalized (IsEditable False)
        ' and not a storno document.
        If Me.View.Id = "StorageOutHeader_DetailView" Then
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Dim traceObj As StorageOutHeader = TryCast(Me.View.SelectedObjects(0), StorageOutHeader)
            If traceObj.IsEditable = False And traceObj.IsStorno = False Then
                Me.Frame.GetController(Of StorageTransactionsOutVC).aBackToEdit_StorageOut.Active.SetItemValue("", True)
            End If
        End If

        ' Second pass over the detail view. A header with any row tied to OrderInRows cannot be
        ' reversed, and storno is also blocked for an editable or already reversed header. The two
        ' conditions below are exact complements, so one of them always fires: IsEditable False,
        ' IsStorno False and one row with OrderInRows gives storno off, while the same header with
        ' no such row gives storno on.
        If Me.View.Id = "StorageOutHeader_DetailView" Then
            Dim traceObj As StorageOutHeader = TryCast(Me.View.SelectedObjects(0), StorageOutHeader)
            Dim _orderInRowsExist As Boolean = False
            ' ModificationsController is switched on here and off again below for a finalized
            ' header, so the save commands appear only for an editable one.
            Me.Frame.GetController(Of ModificationsController).Active.SetItemValue("", True)
            If traceObj IsNot Nothing Then
                For Each row As StorageOutRows In traceObj.StorageOutRows
                    If row.OrderInRows IsNot Nothing Then
                        _orderInRowsExist = True
                    End If
                Next
                If traceObj.IsStorno Or traceObj.IsEditable Or _orderInRowsExist = True Then
                    Me.Frame.GetController(Of StorageTransactionsOutVC).aStorageOutStorno.Active.SetItemValue("", False)
                End If

                If traceObj.IsStorno = False And traceObj.IsEditable = False And _orderInRowsExist = False Then
                    If _orderInRowsExist = False Then
                        Me.Frame.GetController(Of StorageTransactionsOutVC).aStorageOutStorno.Active.SetItemValue("", True)
                    End If
                End If

                ' A finalized header loses the finalize commands; an editable one gets finalize,
                ' finalize-and-new, adding to and removing from the rows, import from a PDA
                ' collection and building a PDA collection.
                If traceObj.IsEditable = False Then
                    Me.Frame.GetController(Of StorageTransactionsOutVC).aFinalize_StorageOut.Active.SetItemValue("", False)
                    Me.Frame.GetController(Of StorageTransactionsOutVC).aFinalizeAndNew_StorageOut.Active.SetItemValue("", False)
                    Me.Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
                Else
                    Me.Frame.GetController(Of StorageTransactionsOutVC).aFinalizeAndNew_StorageOut.Active.SetItemValue("", True)
                    Me.Frame.GetController(Of StorageTransactionsOutVC).aFinalize_StorageOut.Active.SetItemValue("", True)
                    Me.Frame.GetController(Of StorageTransactionsOutVC).aToTable_StorageOut.Active.SetItemValue("", True)
                    Me.Frame.GetController(Of StorageTransactionsOutVC).aToTableD_StorageOut.Active.SetItemValue("", True)
                    Me.Frame.GetController(Of StorageTransactionsOutVC).aStorageOutFromPdaCollection.Active.SetItemValue("", True)
                    Me.Frame.GetController(Of StorageTransactionsOutVC).aCreatePDACollectionFromStorageOut.Active.SetItemValue("", True)
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Restores the standard controllers that OnActivated turned off for the same View.Id, so a
    ''' view shown next in this frame finds them enabled, and turns this controller's view-specific
    ''' actions back off. Clone is switched back on first, for every view.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)

        If Me.View.Id = "StorageOutHeader_StorageOutRows_ListView" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        If Me.View.Id = "StorageOutHeader_ListView" Then
            Me.Frame.GetController(Of StorageTransactionsOutVC).aBackToEdit_StorageOut.Active.SetItemValue("", False)
            Me.Frame.GetController(Of StorageTransactionsOutVC).aStorageOutStorno.Active.SetItemValue("", False)
        End If

        ' Runs after the block above for the same View.Id; besides repeating the restore, it
        ' switches the two reorder actions off.
        If Me.View.Id = "StorageOutHeader_StorageOutRows_ListView" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of StorageTransactionsOutVC).aUp_StorageOut.Active.SetItemValue("", False)
            Me.Frame.GetController(Of StorageTransactionsOutVC).aDown_StorageOut.Active.SetItemValue("", False)
        End If

        ' Editable header list: printing and cloning come back.
        If Me.View.Id = "StorageOutHeader_ListView_Editable" Then
            Me.Frame.GetController(Of StorageTransactionsOutPrint).aStorageTransactionsOutPrint.Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        ' Plain header list: printing goes off again and new, delete and clone come back.
        If Me.View.Id = "StorageOutHeader_ListView" Then
            Me.Frame.GetController(Of StorageTransactionsOutPrint).aStorageTransactionsOutPrint.Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        If Me.View.Id = "StorageOutRows_ListView_Order" Then
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of StorageTransactionsOutVC).aBackToStorageOutFromOrderIn.Active.SetItemValue("", False)
        End If

        If Me.View.Id = "StorageOutRows_ListView_DeliveryNote" Then
            Me.Frame.GetController(Of StorageTransactionsOutVC).aCreateDeliveryNote.Active.SetItemValue("", False)
        End If

        If Me.View.Id = "StorageOutRowsFromPDACollectionPopup_ListView" Then
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        ' Detail view: clone and new come back, and back-to-edit is switched off under the same
        ' condition that switched it on.
        If Me.View.Id = "StorageOutHeader_DetailView" Then
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Dim traceObj As StorageOutHeader = TryCast(Me.View.SelectedObjects(0), StorageOutHeader)
            If traceObj.IsEditable = False And traceObj.IsStorno = False Then
                Me.Frame.GetController(Of StorageTransactionsOutVC).aBackToEdit_StorageOut.Active.SetItemValue("", False)
            End If
        End If

        If Me.View.Id = "StorageOutHeader_DetailView" Then
            Dim traceObj As StorageOutHeader = TryCast(Me.View.SelectedObjects(0), StorageOutHeader)
            Dim _orderInRowsExist As Boolean = False
            Me.Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
            If traceObj IsNot Nothing Then
                For Each row As StorageOutRows In traceObj.StorageOutRows
                    If row.OrderInRows IsNot Nothing Then
                        _orderInRowsExist = True
                    End If
                Next
                If traceObj.IsStorno Or traceObj.IsEditable Or _orderInRowsExist = True Then
                    Me.Frame.GetController(Of StorageTransactionsOutVC).aStorageOutStorno.Active.SetItemValue("", True)
                End If

                If traceObj.IsStorno = False And traceObj.IsEditable = False And _orderInRowsExist = False Then
                    If _orderInRowsExist = False Then
                        Me.Frame.GetController(Of StorageTransactionsOutVC).aStorageOutStorno.Active.SetItemValue("", False)
                    End If
                End If


                ' Both branches switch the finalize commands off; the editable branch also turns
                ' off adding, removing and PDA-collection creation.
                If traceObj.IsEditable = False Then
                    Me.Frame.GetController(Of StorageTransactionsOutVC).aFinalize_StorageOut.Active.SetItemValue("", False)
                    Me.Frame.GetController(Of StorageTransactionsOutVC).aFinalizeAndNew_StorageOut.Active.SetItemValue("", False)
                    Me.Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
                Else
                    Me.Frame.GetController(Of StorageTransactionsOutVC).aFinalizeAndNew_StorageOut.Active.SetItemValue("", False)
                    Me.Frame.GetController(Of StorageTransactionsOutVC).aFinalize_StorageOut.Active.SetItemValue("", False)
                    Me.Frame.GetController(Of StorageTransactionsOutVC).aToTable_StorageOut.Active.SetItemValue("", False)
                    Me.Frame.GetController(Of StorageTransactionsOutVC).aToTableD_StorageOut.Active.SetItemValue("", False)
                    Me.Frame.GetController(Of StorageTransactionsOutVC).aCreatePDACollectionFromStorageOut.Active.SetItemValue("", False)
                End If
            End If
        End If
    End Sub

#Region "StorageOutHeader Storno"
    ''' <summary>
    ''' Reverses a finalized header. It refuses an already reversed header and any header with a row
    ''' whose QTT_To_DeliveryOut is above zero. Then, under the StorageComputed lock, it writes an
    ''' inactive, non-editable storno header whose rows and links carry negated amounts, flags the
    ''' selected header as storno, gives the amounts back to QTTFree and StorageInRows.QTT_Out, and
    ''' commits once. Example: a row of 10 taken as 6 and 4 from two in-rows yields a storno row of
    ''' -10 with links -6 and -4; the in-rows' QTT_Out fall by 6 and 4, QTTFree rises by 10, and the
    ''' selected row's QTT becomes 0.
    ''' </summary>
    Private Sub aStorageOutStorno_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aStorageOutStorno.Execute
        ' All reads and writes go through this new object space and reach the database only at the
        ' single CommitChanges at the end; the view's own object space keeps its loaded state.
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        ' LockingModule gets its own UnitOfWork on the same data layer, separate from the session
        ' that holds the document changes.
        Dim _SessionLock As New UnitOfWork(_objectSpace.Session.DataLayer)
        ' The current user is loaded into this object space and passed as the lock owner to
        ' LockObject and UnLockObject.
        Dim _curUser As User = _objectSpace.GetObject(CType(SecuritySystem.CurrentUser, User))
        Try
            Dim _traceStorageOutHeader As StorageOutHeader = _objectSpace.GetObject(CType(Me.View.SelectedObjects(0), StorageOutHeader))
            If _traceStorageOutHeader Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            Else
                ' An already reversed header is rejected before any row is looked at.
                If _traceStorageOutHeader.IsStorno = True Then
                    Throw New Exception(String.Format("A {0} bizonylat már stornózva lett!", _traceStorageOutHeader.DocumentNumber) + ControlChars.NewLine + "Kérem, ellenőrizze!")
                Else
                    Dim _traceRow As StorageOutRows = Nothing
                    ' Only the first row with an amount already on delivery is needed for the
                    ' message, so the scan stops there.
                    For Each _itemRow As StorageOutRows In _traceStorageOutHeader.StorageOutRows
                        If _itemRow.QTT_To_DeliveryOut > 0 Then
                            _traceRow = _itemRow
                            Exit For
                        End If
                    Next
                    If _traceRow IsNot Nothing Then
                        Throw New Exception(String.Format("A {0} termékből a {1} sorszámú kitárolási soron {2}{3} kiszállításar került!", _traceRow.Products.ShortName, _traceRow.RowIndex, _traceRow.QTT_To_DeliveryOut, _traceRow.Products.Units.ShortName) + ControlChars.NewLine + "Kérem, ellenőrizze!")
                    Else
                        ' LockObject returns False when the StorageComputed lock cannot be taken;
                        ' the message then names the holder and time from the LockingObject whose
                        ' TableName is the type name followed by "--", and nothing is changed.
                        If LockingModule.LockObject(_SessionLock, GetType(StorageComputed), "-", _curUser) = False Then
                            Dim _o As LockingObject = _objectSpace.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name + "--"))
                            MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking"), _o.User.FullName, _o.ObjectCreated), vbInformation, CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError"))
                        Else
                            ' ConnectInfo keeps the reversed header's DocumentNumber so the storno
                            ' header points back to it; storage, move type and both customer
                            ' references are copied unchanged.
                            Dim _newStornoStorageOutHeader As New StorageOutHeader(_objectSpace.Session)
                            With _newStornoStorageOutHeader
                                .ConnectInfo = _traceStorageOutHeader.DocumentNumber
                                .Storage = _traceStorageOutHeader.Storage
                                .StorageMoveType = _traceStorageOutHeader.StorageMoveType
                                .CustomersFrom = _traceStorageOutHeader.CustomersFrom
                                .Customers = _traceStorageOutHeader.Customers
                                .Active = False
                                .IsStorno = True
                                .IsEditable = False
                            End With
                            ' The selected header becomes storno, non-editable and inactive, so
                            ' OnActivated no longer offers back-to-edit or storno for it.
                            _traceStorageOutHeader = _objectSpace.GetObject(_traceStorageOutHeader)
                            _traceStorageOutHeader.IsEditable = False
                            _traceStorageOutHeader.IsStorno = True
                            _traceStorageOutHeader.Active = False
                            ' Each row of the reversed header gets a twin on the storno header
                            ' with the same RowIndex, product, StorageComputed and OrderInRows.
                            For Each _itemStorageOutRow As StorageOutRows In _traceStorageOutHeader.StorageOutRows
                                Dim _newStorageOutRows As New StorageOutRows(_objectSpace.Session)
                                With _newStorageOutRows
                                    .RowIndex = _itemStorageOutRow.RowIndex
                                    .StorageOutHeader = _newStornoStorageOutHeader
                                    .StorageComputed = _itemStorageOutRow.StorageComputed
                                    .OrderInRows = _itemStorageOutRow.OrderInRows
                                    ' QTT is negated while QTT_Will and QTT_To_DeliveryOut are
                                    ' zero, so nothing on the storno row is reserved or due for
                                    ' delivery.
                                    .QTT = (-1) * _itemStorageOutRow.QTT
                                    .QTT_Will = 0
                                    .QTT_To_DeliveryOut = 0
                                    .Products = _itemStorageOutRow.Products
                                    .OnStorno = True
                                End With
                                ' The links are read by criteria; if a row has none, only the
                                ' negated row is written, the row keeps its own QTT and QTTFree is
                                ' not changed for it.
                                Dim _traceStorageOutRowsInRows As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(_objectSpace.Session, CriteriaOperator.Parse("StorageOutRows=?", _itemStorageOutRow))
                                If _traceStorageOutRowsInRows.Count > 0 Then
                                    For Each _itemStorageOutRowsInRows As StorageOutRowsInRows In _traceStorageOutRowsInRows
                                        Dim _traceStorageComputed As StorageComputed = _objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? AND Products=?", _traceStorageOutHeader.Storage, _itemStorageOutRow.Products))
                                        ' Move events for this exact in-row/out-row pair, oldest
                                        ' first by ObjectCreated, so item 0 is the earliest event
                                        ' and its QTT_Free_After becomes the starting balance of
                                        ' the storno event.
                                        Dim _traceStorageMoveEvents As XPCollection(Of StorageMoveEvents) = New XPCollection(Of StorageMoveEvents)(_objectSpace.Session, CriteriaOperator.Parse("StorageInRows=? AND StorageOutRows=?", _itemStorageOutRowsInRows.StorageInRows, _itemStorageOutRow), New SortProperty(StorageMoveEvents.Fields.ObjectCreated.PropertyName, SortingDirection.Ascending))

                                        ' Each link's amount goes back to the product's free
                                        ' amount in this storage.
                                        _traceStorageComputed.QTTFree += _itemStorageOutRowsInRows.QTT
                                        Dim _newStorageOutRowsInRows As New StorageOutRowsInRows(_objectSpace.Session)
                                        With _newStorageOutRowsInRows
                                            .StorageInRows = _itemStorageOutRowsInRows.StorageInRows
                                            .StorageOutRows = _newStorageOutRows
                                            .QTT = (-1) * _itemStorageOutRowsInRows.QTT
                                            .QTT_Will = 0
                                            .QTT_To_DeliveryOut = 0
                                            ' Sits inside the With block but changes the source
                                            ' in-row: its QTT_Out drops by the link amount, which
                                            ' makes that amount available again to
                                            ' aToTable_StorageOut, where the free part is QTT -
                                            ' QTT_Out - QTT_Out_Will.
                                            .StorageInRows.QTT_Out -= _itemStorageOutRowsInRows.QTT
                                        End With
                                        ' The order row loses the same amount from QTT_Storaged.
                                        If _itemStorageOutRowsInRows.StorageOutRows.OrderInRows IsNot Nothing Then
                                            _itemStorageOutRowsInRows.StorageOutRows.OrderInRows.QTT_Storaged -= _itemStorageOutRowsInRows.QTT
                                        End If
                                        ' The event is recorded against the reversed row with a
                                        ' positive QTT: an earliest event ending at 4 and a link
                                        ' of 6 give QTT_Free_Before 4 and QTT_Free_After 10.
                                        Dim _newStorageMoveEvents As New StorageMoveEvents(_objectSpace.Session)
                                        With _newStorageMoveEvents
                                            .QTT = _itemStorageOutRowsInRows.QTT
                                            .StorageOutRows = _itemStorageOutRow
                                            .StorageInRows = _itemStorageOutRowsInRows.StorageInRows
                                            .QTT_Free_Before = _traceStorageMoveEvents(0).QTT_Free_After
                                            .QTT_Free_After = _newStorageMoveEvents.QTT_Free_Before + _newStorageMoveEvents.QTT
                                            .MoveEventsType = eMoveEventsType.StorageOutStorno
                                            .ExecutionDate = _itemStorageOutRow.StorageOutHeader.CreateDate
                                        End With

                                        ' Set inside the link loop, so a reversed row with at
                                        ' least one link ends at 0 and the storno row alone
                                        ' carries the amount, negated.
                                        _itemStorageOutRow.QTT = 0
                                    Next
                                End If
                            Next
                            ' One commit saves the new header, rows, links, events and all changed
                            ' totals together.
                            _objectSpace.CommitChanges()
                        End If
                    End If
                End If
            End If
        Catch _Ex As Exception
            ' Any exception, including the checks above, ends in a critical message box; the
            ' Finally block then calls UnLockObject on every path.
            MsgBox(_Ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            LockingModule.UnLockObject(_SessionLock, GetType(StorageComputed), "-", _curUser)
        End Try
    End Sub

#End Region

#Region "To Table"
    ''' <summary>
    ''' Adds the amount in the header's helper field row_QTT_Will to the document as a reservation.
    ''' With row_OutMode eProducts it draws from all finalized, non-storno in-rows of the product in
    ''' the header's storage, oldest StorageInHeader.CreateDate first; with any other mode it draws
    ''' only from row_StorageInRows. Either way it tops up or creates the product's StorageOutRows
    ''' line and its StorageOutRowsInRows links, recomputes StorageComputed.QTTReservedOut and
    ''' QTTFree, commits and refreshes the view. aStorageOutFromPdaCollection_Execute calls it once
    ''' per collection row through DoExecute.
    ''' </summary>
    Private Sub aToTable_StorageOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTable_StorageOut.Execute
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _uowFreeQTTsaveSeesion As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _SessionLock As New UnitOfWork(_objectSpace.Session.DataLayer) 'CLone...
        Dim _curUser As User = _objectSpace.GetObject(TryCast(SecuritySystem.CurrentUser, User))
        ' The helper fields are read from the header in the view's object space, which is where
        ' aStorageOutFromPdaCollection_Execute writes them before calling this action; they are
        ' read once, before the lock is taken.
        Dim _traceStorageOutHeader As StorageOutHeader = TryCast(Me.View.SelectedObjects(0), StorageOutHeader)
        Dim _traceOut_will As Double = _traceStorageOutHeader.row_QTT_Will
        Dim _tracOutMode As eOutMode = _traceStorageOutHeader.row_OutMode
        Dim _traceStorageComputedOid As Guid
        ' Only the Oid matching the mode is read; the lookup built from the other Oid is not used
        ' in that mode.
        If _tracOutMode = eOutMode.eProducts Then
            _traceStorageComputedOid = _traceStorageOutHeader.row_StorageComputed.Oid
        End If

        Dim _traceStorageInRowsOid As Guid
        If _traceStorageOutHeader.row_OutMode <> eOutMode.eProducts Then
            _traceStorageInRowsOid = _traceStorageOutHeader.row_StorageInRows.Oid
        End If

        Dim _traceStorageOutHeader_os As StorageOutHeader = _objectSpace.GetObjectByKey(Of StorageOutHeader)(TryCast(Me.View.SelectedObjects(0), StorageOutHeader).Oid)
        Dim _traceStorageOutRowsInRows As StorageOutRowsInRows
        Dim _traceStorageOutRows As StorageOutRows
        Dim _traceStorageComputed_os As StorageComputed = _objectSpace.GetObjectByKey(Of StorageComputed)(_traceStorageComputedOid)
        Dim _traceStorageInRows_os As StorageInRows = _objectSpace.GetObjectByKey(Of StorageInRows)(_traceStorageInRowsOid)
        Dim _qttCanUse As Double = 0
        Dim _out_will As Double = 0
        Dim dblQTTOutWillTotal As Double = 0
        Dim _QTT_Reserved_Out_before As Double = 0
        Try
            ' If the StorageComputed lock is held elsewhere, the holder is shown and the method
            ' leaves without changes; Exit Sub inside Try still runs the Finally block.
            If LockingModule.LockObject(_SessionLock, GetType(StorageComputed), "-", _curUser) = False Then
                Dim _o As LockingObject = _objectSpace.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name + "--"))
                MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking"), _o.User.FullName, _o.ObjectCreated), vbInformation, CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError"))
                Exit Sub
            Else
                If _tracOutMode = eOutMode.eProducts Then
                    ' QTTFree already excludes amounts reserved by other rows, because each
                    ' reservation lowers it below, so this rejects a request larger than what is
                    ' still free.
                    If _traceStorageComputed_os.QTTFree < _traceOut_will Then
                        Throw New Exception("*Ebből a termékből ebben a raktárban ennyi nem áll rendellkezésre!")
                    Else
                        ' With inTransaction True the search also sees objects changed in this
                        ' session, and because it matches header plus product, repeated adds of
                        ' one product accumulate on one row.
                        _traceStorageOutRows = _objectSpace.FindObject(Of StorageOutRows)(CriteriaOperator.Parse("StorageOutHeader=? and Products=?", _traceStorageOutHeader_os, _traceStorageComputed_os.Products), True)
                        If _traceStorageOutRows Is Nothing Then
                            _traceStorageOutRows = New StorageOutRows(_objectSpace.Session)
                            _traceStorageOutRows.StorageOutHeader = _traceStorageOutHeader_os
                            _traceStorageOutRows.Products = _traceStorageComputed_os.Products
                        End If

                        'töltés
                        Dim allRows As XPCollection(Of StorageInRows) = New XPCollection(Of StorageInRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _objectSpace.Session, CriteriaOperator.Parse("StorageInHeader.Storage=? and StorageInHeader.IsEditable=False and StorageInHeader.IsStorno=False and Products=?", _objectSpace.GetObject(Of Storage)(_traceStorageOutHeader_os.Storage), _objectSpace.GetObject(Of Products)(_traceStorageComputed_os.Products)))
                        ' Only in-rows of finalized, non-storno incoming headers in the same
                        ' storage and for the same product are candidates, and InTransaction lets
                        ' the collection see changes already made in this session; sorting by
                        ' StorageInHeader.CreateDate makes the oldest stock go first.
                        allRows.Sorting.Add(New SortProperty("StorageInHeader.CreateDate", SortingDirection.Ascending))
                        'kimentek
                        _out_will = _traceOut_will
                        ' _out_will counts down what is still to be reserved as the in-rows are
                        ' walked.
                        For Each _item_allRows As StorageInRows In allRows
                            ' Free part of an in-row: QTT 10, QTT_Out 3 and QTT_Out_Will 2 leave
                            ' 5; in-rows with nothing free are skipped.
                            _qttCanUse = _item_allRows.QTT - _item_allRows.QTT_Out - _item_allRows.QTT_Out_Will
                            If _qttCanUse > 0 Then
                                ' With a request of 8 and in-rows with 5 and 7 free, the first is
                                ' taken whole (leaving 3), the second gives 3 and the loop stops;
                                ' the row's QTT_Will rises by 8 and links of 5 and 3 exist. If the
                                ' in-rows run out first, the loop simply ends with only the
                                ' covered part added.
                                If _qttCanUse < _out_will Then 'teljesen kell váltani ---------------------------------------------------------------------------------------------------
                                    _item_allRows.QTT_Out_Will += _qttCanUse
                                    _traceStorageOutRows.QTT_Will += _qttCanUse
                                    _item_allRows.Save()
                                    _out_will -= _qttCanUse
                                    ' An existing link for this in-row/out-row pair is increased
                                    ' rather than duplicated, so adding the same product twice
                                    ' still gives one link per in-row.
                                    _traceStorageOutRowsInRows = _objectSpace.FindObject(Of StorageOutRowsInRows)(CriteriaOperator.Parse("StorageInRows=? and StorageOutRows=?", _objectSpace.GetObject(Of StorageInRows)(_item_allRows), _objectSpace.GetObject(Of StorageOutRows)(_traceStorageOutRows)))
                                    If _traceStorageOutRowsInRows IsNot Nothing Then
                                        _traceStorageOutRowsInRows.QTT += _qttCanUse
                                    Else
                                        _traceStorageOutRowsInRows = New StorageOutRowsInRows(_objectSpace.Session)
                                        _traceStorageOutRowsInRows.StorageInRows = _objectSpace.GetObject(Of StorageInRows)(_item_allRows)
                                        _traceStorageOutRowsInRows.StorageOutRows = _objectSpace.GetObject(Of StorageOutRows)(_traceStorageOutRows)
                                        _traceStorageOutRowsInRows.QTT = _qttCanUse
                                    End If
                                Else
                                    _item_allRows.QTT_Out_Will += _out_will
                                    _traceStorageOutRows.QTT_Will += _out_will
                                    _item_allRows.Save()
                                    _traceStorageOutRowsInRows = _objectSpace.FindObject(Of StorageOutRowsInRows)(CriteriaOperator.Parse("StorageInRows=? and StorageOutRows=?", _objectSpace.GetObject(Of StorageInRows)(_item_allRows), _objectSpace.GetObject(Of StorageOutRows)(_traceStorageOutRows)))
                                    If _traceStorageOutRowsInRows IsNot Nothing Then
                                        _traceStorageOutRowsInRows.QTT += _out_will
                                    Else
                                        _traceStorageOutRowsInRows = New StorageOutRowsInRows(_objectSpace.Session)
                                        _traceStorageOutRowsInRows.StorageInRows = _objectSpace.GetObject(Of StorageInRows)(_item_allRows)
                                        _traceStorageOutRowsInRows.StorageOutRows = _objectSpace.GetObject(Of StorageOutRows)(_traceStorageOutRows)
                                        _traceStorageOutRowsInRows.QTT = _out_will
                                    End If
                                    Exit For
                                End If
                            End If
                        Next
                        'addig kell foglalni a _traceStorageOutRows.QTT_Will KI
                        If _traceStorageOutRows.RowIndex = -1 Then
                            ' A row whose RowIndex is still -1 gets an index here: 1 when the
                            ' header's StorageOutRows is empty, otherwise that collection's Count.
                            ' aUp_StorageOut and aDown_StorageOut reorder rows by swapping these
                            ' values.
                            If _traceStorageOutHeader_os.StorageOutRows.Count = 0 Then
                                _traceStorageOutRows.RowIndex = 1
                            Else
                                _traceStorageOutRows.RowIndex = _traceStorageOutHeader_os.StorageOutRows.Count
                            End If
                        End If
                        ' The row is saved before the totals below are computed, so its new
                        ' QTT_Will is part of them.
                        _traceStorageOutRows.Save()

                        ' The StorageComputed record for the header's storage and the product is
                        ' looked up again; its QTTReservedOut before this change is kept for the
                        ' difference below.
                        Dim _traceStorageComputed As StorageComputed = _objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? and Products=?", _objectSpace.GetObject(Of Storage)(_traceStorageOutHeader_os.Storage), _objectSpace.GetObject(Of Products)(_traceStorageComputed_os.Products)))
                        _QTT_Reserved_Out_before = _traceStorageComputed.QTTReservedOut
                        'ha ez az utolsó, akkor ez kell
                        Dim allStorageOutRows As XPCollection(Of StorageOutRows) = New XPCollection(Of StorageOutRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _objectSpace.Session, CriteriaOperator.Parse("QTT_Will>0 and StorageOutHeader.Storage=? and Products=?", _objectSpace.GetObject(Of Storage)(_traceStorageOutHeader_os.Storage), _objectSpace.GetObject(Of Products)(_traceStorageComputed_os.Products)))
                        ' The total counts every out row of this storage and product that still
                        ' has QTT_Will above zero, across all headers and including this session's
                        ' unsaved change, and becomes the new QTTReservedOut.
                        For Each _itemOutRows As StorageOutRows In allStorageOutRows
                            dblQTTOutWillTotal += _itemOutRows.QTT_Will
                        Next
                        ' QTTFree drops by exactly how much the total reservation grew, so QTTFree
                        ' plus QTTReservedOut is unchanged by this step. Example: reserved 5
                        ' before and a total of 13 now: QTTFree falls by 8 and QTTReservedOut
                        ' becomes 13.
                        _traceStorageComputed.QTTFree -= (dblQTTOutWillTotal - _QTT_Reserved_Out_before)
                        _traceStorageComputed.QTTReservedOut = dblQTTOutWillTotal
                        ' One commit saves the in-rows, the out row, the links and the totals.
                        _objectSpace.CommitChanges()
                    End If
                Else
                    ' Single in-row mode: the same steps as the product mode, but the collection
                    ' holds just row_StorageInRows, so the loop runs once and reserves the smaller
                    ' of that in-row's free part and the request; 4 free and a request of 6
                    ' reserve 4.
                    _traceStorageOutRows = _objectSpace.FindObject(Of StorageOutRows)(CriteriaOperator.Parse("StorageOutHeader=? and Products=?", _objectSpace.GetObject(Of StorageOutHeader)(_traceStorageOutHeader_os), _objectSpace.GetObject(Of Products)(_traceStorageInRows_os.Products)), True)
                    If _traceStorageOutRows Is Nothing Then
                        _traceStorageOutRows = New StorageOutRows(_objectSpace.Session)
                        _traceStorageOutRows.StorageOutHeader = _objectSpace.GetObject(Of StorageOutHeader)(_traceStorageOutHeader_os)
                        _traceStorageOutRows.Products = _objectSpace.GetObject(Of Products)(_traceStorageInRows_os.Products)
                    End If

                    'töltés
                    Dim allRows As XPCollection(Of StorageInRows) = New XPCollection(Of StorageInRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _objectSpace.Session, CriteriaOperator.Parse("Oid=?", _traceStorageInRows_os.Oid))
                    ' The sort has no effect on a collection filtered to one Oid but keeps the
                    ' shape of the product branch.
                    allRows.Sorting.Add(New SortProperty("StorageInHeader.CreateDate", SortingDirection.Ascending))
                    'kimentek
                    _out_will = _traceOut_will
                    For Each _item_allRows As StorageInRows In allRows
                        _qttCanUse = _item_allRows.QTT - _item_allRows.QTT_Out - _item_allRows.QTT_Out_Will
                        If _qttCanUse < _out_will Then 'teljesen kell váltani ---------------------------------------------------------------------------------------------------
                            _item_allRows.QTT_Out_Will += _qttCanUse
                            _traceStorageOutRows.QTT_Will += _qttCanUse
                            _out_will -= _qttCanUse
                            _traceStorageOutRowsInRows = _objectSpace.FindObject(Of StorageOutRowsInRows)(CriteriaOperator.Parse("StorageInRows=? and StorageOutRows=?", _objectSpace.GetObject(Of StorageInRows)(_item_allRows), _objectSpace.GetObject(Of StorageOutRows)(_traceStorageOutRows)))
                            If _traceStorageOutRowsInRows IsNot Nothing Then
                                _traceStorageOutRowsInRows.QTT += _qttCanUse
                            Else
                                _traceStorageOutRowsInRows = New StorageOutRowsInRows(_objectSpace.Session)
                                _traceStorageOutRowsInRows.StorageInRows = _objectSpace.GetObject(Of StorageInRows)(_item_allRows)
                                _traceStorageOutRowsInRows.StorageOutRows = _objectSpace.GetObject(Of StorageOutRows)(_traceStorageOutRows)
                                _traceStorageOutRowsInRows.QTT = _qttCanUse
                            End If
                        Else
                            _item_allRows.QTT_Out_Will += _out_will
                            _traceStorageOutRows.QTT_Will += _out_will
                            _traceStorageOutRowsInRows = _objectSpace.FindObject(Of StorageOutRowsInRows)(CriteriaOperator.Parse("StorageInRows=? and StorageOutRows=?", _objectSpace.GetObject(Of StorageInRows)(_item_allRows), _objectSpace.GetObject(Of StorageOutRows)(_traceStorageOutRows)), True)
                            If _traceStorageOutRowsInRows IsNot Nothing Then
                                _traceStorageOutRowsInRows.QTT += _out_will
                            Else
                                _traceStorageOutRowsInRows = New StorageOutRowsInRows(_objectSpace.Session)
                                _traceStorageOutRowsInRows.StorageInRows = _objectSpace.GetObject(Of StorageInRows)(_item_allRows)
                                _traceStorageOutRowsInRows.StorageOutRows = _objectSpace.GetObject(Of StorageOutRows)(_traceStorageOutRows)
                                _traceStorageOutRowsInRows.QTT = _out_will
                            End If
                            Exit For
                        End If
                    Next
                    'addig kell foglalni a _traceStorageOutRows.QTT_Will KI
                    If _traceStorageOutRows.RowIndex = -1 Then
                        If _traceStorageOutHeader_os.StorageOutRows.Count = 0 Then
                            _traceStorageOutRows.RowIndex = 1
                        Else
                            _traceStorageOutRows.RowIndex = _traceStorageOutHeader_os.StorageOutRows.Count
                        End If
                    End If
                    _traceStorageOutRows.Save()

                    Dim _traceStorageComputed As StorageComputed = _objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? and Products=?", _objectSpace.GetObject(Of Storage)(_traceStorageOutHeader_os.Storage), _objectSpace.GetObject(Of Products)(_traceStorageInRows_os.Products)), True)
                    _QTT_Reserved_Out_before = _traceStorageComputed.QTTReservedOut
                    'ha ez az utolsó, akkor ez kell
                    Dim allStorageOutRows As XPCollection(Of StorageOutRows) = New XPCollection(Of StorageOutRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _objectSpace.Session, CriteriaOperator.Parse("QTT_Will>0 and StorageOutHeader.Storage=? and Products=?", _objectSpace.GetObject(Of Storage)(_traceStorageOutHeader_os.Storage), _objectSpace.GetObject(Of Products)(_traceStorageInRows_os.Products)))
                    ' Same recomputation as in the product branch, keyed by the product of
                    ' row_StorageInRows.
                    For Each _itemOutRows As StorageOutRows In allStorageOutRows
                        dblQTTOutWillTotal += _itemOutRows.QTT_Will
                    Next

                    _traceStorageComputed.QTTFree -= (dblQTTOutWillTotal - _QTT_Reserved_Out_before)
                    _traceStorageComputed.QTTReservedOut = dblQTTOutWillTotal
                    _objectSpace.CommitChanges()

                    ' For inventory transfer moves,
                    ' GeneralFunction.CheckInventoryTransferStorageInRows runs after the commit
                    ' with its own UnitOfWork on the header's StorageInRows.
                    If _traceStorageOutHeader_os.StorageMoveType.MoveType = eMoveType.InventoryTransfer Then
                        GeneralFunction.CheckInventoryTransferStorageInRows(_uowFreeQTTsaveSeesion, _traceStorageOutHeader_os.StorageInRows)
                    End If

                End If
            End If

            ' The changes were made in a separate object space, so the view is refreshed to reload
            ' them; the lock-failure path leaves through Exit Sub before this point.
            Me.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        Catch _Ex As Exception
            MsgBox(_Ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            LockingModule.UnLockObject(_SessionLock, GetType(StorageComputed), "-", _curUser)
        End Try
    End Sub
    ''' <summary>
    ''' Handles both finalize actions; the sender's Id decides whether a new document is opened
    ''' afterwards. Under the StorageComputed lock it turns every reservation on the header into
    ''' final amounts: each link with QTT above zero moves from the in-row's QTT_Out_Will into
    ''' QTT_Out and gets a StorageOutFinal event, each row's QTT_Will is added to QTT and taken off
    ''' QTTReservedOut, and the header becomes non-editable and finalized. QTTFree is left alone,
    ''' since aToTable_StorageOut already lowered it when the amount was reserved.
    ''' </summary>
    Private Sub aFinalizeAndNew_StorageOut_Execute(ByVal sender As Object, _
    ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFinalizeAndNew_StorageOut.Execute, aFinalize_StorageOut.Execute
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _SessionLock As New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _currentObjectSpace As XPObjectSpace = Me.View.ObjectSpace
        ' The lock is taken and released with _locationSaveSession, which also serves
        ' CheckInventoryTransferStorageInRows below.
        Dim _locationSaveSession As New UnitOfWork(_objectSpace.Session.DataLayer) 'CLone...
        Dim _curUser As User = _objectSpace.GetObject(CType(SecuritySystem.CurrentUser, User))
        Try
            If LockingModule.LockObject(_locationSaveSession, GetType(StorageComputed), "-", _curUser) = False Then
                Dim _o As LockingObject = _objectSpace.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name + "--"))
                MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking"), _o.User.FullName, _o.ObjectCreated), vbInformation, CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError"))
                Exit Sub
            End If
            ' The header is reloaded by Oid into the new object space so its rows and totals are
            ' changed there, not in the view's object space.
            Dim _traceStorageOutHeader As StorageOutHeader = _objectSpace.GetObjectByKey(Of StorageOutHeader)(CType(Me.View.SelectedObjects(0), StorageOutHeader).Oid)
            Dim _traceStorageComputed As StorageComputed
            ' A header without a storage is rejected before any change.
            If _traceStorageOutHeader.Storage Is Nothing Then
                Throw New Exception("*Nincs beállítva raktár!")
            Else
                ' A header without rows is rejected too, so a finalized document always has at
                ' least one row.
                If _traceStorageOutHeader.StorageOutRows.Count = 0 Then
                    Throw New Exception("*Nincs egyetlen kitárolási sor sem!")
                Else

                    For Each _itemStorageOutRows As StorageOutRows In _traceStorageOutHeader.StorageOutRows
                        Dim _traceStorageOutRowsInRows As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(_objectSpace.Session, CriteriaOperator.Parse("StorageOutRows=?", _objectSpace.GetObject(Of StorageOutRows)(_itemStorageOutRows)))
                        For Each _itemStorageOutRowsInRows As StorageOutRowsInRows In _traceStorageOutRowsInRows

                            ' Links with zero or negative QTT are skipped, so no move event is
                            ' written for them.
                            If _itemStorageOutRowsInRows.QTT > 0 Then
                                ' All move events of the in-row, sorted oldest first by
                                ' ObjectCreated; item 0 is the earliest, and its QTT_Free_After
                                ' becomes the starting balance, or 0 when the in-row has no events
                                ' yet.
                                Dim _traceStorageMoveEvent As XPCollection(Of StorageMoveEvents) = New XPCollection(Of StorageMoveEvents)(_objectSpace.Session, CriteriaOperator.Parse("StorageInRows=?", _objectSpace.GetObject(Of StorageInRows)(_itemStorageOutRowsInRows.StorageInRows)))
                                _traceStorageMoveEvent.Sorting.Add(New SortProperty(StorageMoveEvents.Fields.ObjectCreated.PropertyName, SortingDirection.Ascending))

                                '-save balance
                                _itemStorageOutRowsInRows.StorageInRows.QTT_Out += _itemStorageOutRowsInRows.QTT
                                ' Together with the line above: a link of 5 on an in-row with
                                ' QTT_Out 3 and QTT_Out_Will 5 leaves QTT_Out 8 and QTT_Out_Will
                                ' 0.
                                _itemStorageOutRowsInRows.StorageInRows.QTT_Out_Will -= _itemStorageOutRowsInRows.QTT
                                Dim _newStorageMoveEvent As New StorageMoveEvents(_objectSpace.Session)
                                With _newStorageMoveEvent
                                    .StorageInRows = _itemStorageOutRowsInRows.StorageInRows
                                    .StorageOutRows = _itemStorageOutRowsInRows.StorageOutRows
                                    If _traceStorageMoveEvent.Count > 0 Then
                                        .QTT_Free_Before = _traceStorageMoveEvent(0).QTT_Free_After
                                    Else
                                        .QTT_Free_Before = 0
                                    End If
                                    ' The event carries the link amount as a negative number:
                                    ' Before 12 and a link of 5 give QTT -5 and After 7.
                                    .QTT = (-1) * _itemStorageOutRowsInRows.QTT
                                    .QTT_Free_After = .QTT_Free_Before + .QTT
                                    .MoveEventsType = eMoveEventsType.StorageOutFinal
                                    .ExecutionDate = _itemStorageOutRowsInRows.StorageOutRows.StorageOutHeader.CreateDate
                                    .Save()
                                End With
                            End If
                        Next

                        With _itemStorageOutRows
                            ' QTT 0 and QTT_Will 5 give QTT 5; QTT_Will is cleared below only
                            ' after it has been taken off QTTReservedOut.
                            .QTT += .QTT_Will
                            ' The order row's pending QTT_Storaged_Will moves into QTT_Storaged
                            ' and is cleared.
                            If _itemStorageOutRows.OrderInRows IsNot Nothing Then
                                _itemStorageOutRows.OrderInRows.QTT_Storaged += _itemStorageOutRows.OrderInRows.QTT_Storaged_Will
                                _itemStorageOutRows.OrderInRows.QTT_Storaged_Will = 0
                            End If

                            _traceStorageComputed = _objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?", _objectSpace.GetObject(Of Products)(_itemStorageOutRows.Products), _objectSpace.GetObject(Of Storage)(_itemStorageOutRows.StorageOutHeader.Storage)), True)
                            ' Uses QTT_Will before the next line clears it; with the two lines the
                            ' other way round the reservation would stay in QTTReservedOut.
                            _traceStorageComputed.QTTReservedOut -= _itemStorageOutRows.QTT_Will
                            _itemStorageOutRows.QTT_Will = 0
                        End With
                    Next
                    _traceStorageOutHeader.IsEditable = False
                    _traceStorageOutHeader.IsFinalized = True
                    ' For ReturnBack moves, QTT_Returned of each delivery note row reached through
                    ' this header's links is rebuilt: the first pass sets them all to 0 so the
                    ' second pass can add from a clean start.
                    If _traceStorageOutHeader.StorageMoveType.MoveType = eMoveType.ReturnBack Then
                        For Each _itemrowDN As StorageOutRows In _traceStorageOutHeader.StorageOutRows
                            For Each itemRowsDNIn As StorageOutRowsInRows In _itemrowDN.StorageOutRowsInRows
                                If itemRowsDNIn.StorageInRows.DeliveryNoteInRows IsNot Nothing Then
                                    itemRowsDNIn.StorageInRows.DeliveryNoteInRows.QTT_Returned = 0
                                End If
                            Next
                        Next
                        For Each _itemrowDN As StorageOutRows In _traceStorageOutHeader.StorageOutRows
                            For Each itemRowsDNIn As StorageOutRowsInRows In _itemrowDN.StorageOutRowsInRows
                                If itemRowsDNIn.StorageInRows.DeliveryNoteInRows IsNot Nothing Then
                                    ' The query has no InTransaction option, so it reads stored
                                    ' links of non-editable ReturnBack documents for the same
                                    ' delivery note row; this header's own link QTT is added to
                                    ' that sum on the next lines.
                                    Dim _allStorageInRowsOut As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(_objectSpace.Session, CriteriaOperator.Parse("StorageOutRows.StorageOutHeader.StorageMoveType.MoveType='ReturnBack' and " + _
                                                                                                                                                        " StorageOutRows.StorageOutHeader.IsEditable=False and " + _
                                                                                                                                                        " StorageInRows.DeliveryNoteInRows.Oid=?", itemRowsDNIn.StorageInRows.DeliveryNoteInRows.Oid))
                                    Dim qttALL As Double = 0
                                    For Each _itemStorageOutRowsInRows As StorageOutRowsInRows In _allStorageInRowsOut
                                        qttALL += _itemStorageOutRowsInRows.QTT
                                    Next
                                    itemRowsDNIn.StorageInRows.DeliveryNoteInRows.QTT_Returned += (qttALL + itemRowsDNIn.QTT)
                                End If
                            Next
                        Next
                    End If

                    ' One commit saves the finalized rows, events, order rows, delivery note rows
                    ' and StorageComputed totals.
                    _objectSpace.CommitChanges()

                    ' For inventory transfer moves the shared check runs after the commit, on the
                    ' lock's UnitOfWork.
                    If _traceStorageOutHeader.StorageMoveType.MoveType = eMoveType.InventoryTransfer Then
                        GeneralFunction.CheckInventoryTransferStorageInRows(_locationSaveSession, _traceStorageOutHeader.StorageInRows)
                    End If

                    ' Only aFinalizeAndNew_StorageOut opens a new document, using the first item
                    ' of the standard New action.
                    If CType(sender, DevExpress.ExpressApp.Actions.SimpleAction).Id = "aFinalizeAndNew_StorageOut" Then
                        Me.Frame.GetController(Of NewObjectViewController).NewObjectAction.DoExecute(Me.Frame.GetController(Of NewObjectViewController).NewObjectAction.Items.Item(0))
                    End If

                    ' The print form comes from the storage's ReportOut and is previewed filtered
                    ' to this header's DocumentNumber; without one, a message is shown instead.
                    Dim _traceReportData As ReportData = _objectSpace.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", _traceStorageOutHeader.Storage.ReportOut.Oid), True)
                    If _traceReportData IsNot Nothing Then
                        Me.Frame.GetController(Of ReportServiceController).ShowPreview(_traceReportData, CriteriaOperator.Parse("StorageOutRows.StorageOutHeader.DocumentNumber=?", _traceStorageOutHeader.DocumentNumber), True)
                    Else
                        MsgBox("Nincs beállítva nyomtatvány!")
                    End If

                    ' The view is closed once finalizing has been committed.
                    Me.View.Close()

                End If
            End If

        Catch _Ex As Exception
            MsgBox(_Ex.Message, MsgBoxStyle.Critical, "Hiba")
        Finally
            LockingModule.UnLockObject(_locationSaveSession, GetType(StorageComputed), "-", _curUser)
        End Try
    End Sub
#End Region

#Region "Order In Back, Sout from order in row"
    ''' <summary>
    ''' Finalizes, as one batch, every header that owns one of the selected rows. The selection only
    ''' picks headers: all rows of each header are finalized, not just the selected ones. Per header
    ''' it repeats the per-link and per-row steps of aFinalizeAndNew_StorageOut_Execute, sets
    ''' IsEditable False and IsFinalized True, and stamps CreateDate with
    ''' GeneralFunction.GetSQLTime; one commit covers all headers. Example: three selected rows from
    ''' two headers finalize both headers completely.
    ''' </summary>
    Private Sub aSOFinList_Order_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aSOFinList_Order.Execute
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _SessionLock As New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _curUser As User = _objectSpace.GetObject(CType(SecuritySystem.CurrentUser, User))
        Try
            If LockingModule.LockObject(_SessionLock, GetType(StorageComputed), "-", _curUser) = False Then
                Dim _o As LockingObject = _objectSpace.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name + "--"))
                MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking"), _o.User.FullName, _o.ObjectCreated), vbInformation, CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError"))
            Else
                Dim _traceStorageOutRow As StorageOutRows
                Dim _traceStorageComputed As StorageComputed
                Dim _traceHeader As StorageOutHeader = Nothing
                Dim _IsError As Boolean = False
                Dim _listfacheaders As New ArrayList
                Dim _IsExistsHeader As Boolean = False

                ' Headers are deduplicated by Oid, so a header with several selected rows is
                ' finalized only once.
                _listfacheaders.Clear()
                For Each Itema As StorageOutRows In e.SelectedObjects
                    _traceStorageOutRow = _objectSpace.GetObject(Itema)
                    _IsExistsHeader = False
                    For Each _itemVar As StorageOutHeader In _listfacheaders
                        If _traceStorageOutRow.StorageOutHeader.Oid = _itemVar.Oid Then
                            _IsExistsHeader = True
                            Exit For
                        End If
                    Next
                    If Not _IsExistsHeader Then
                        _listfacheaders.Add(_traceStorageOutRow.StorageOutHeader)
                    End If
                Next

                ' Each collected header goes through the same steps; nothing is committed until
                ' all of them are done.
                For Each _itemStorageOutHeader As StorageOutHeader In _listfacheaders

                    Dim _dblOutByRow As Double = 0
                    Dim _dblREserved_Out_rowTotalAll As Double = 0
                    For Each _itemStorageOutRows As StorageOutRows In _itemStorageOutHeader.StorageOutRows
                        Dim _traceStorageOutRowsInRows As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(_objectSpace.Session, CriteriaOperator.Parse("StorageOutRows=?", _itemStorageOutRows))
                        For Each _itemStorageOutRowsInRows As StorageOutRowsInRows In _traceStorageOutRowsInRows
                            If _itemStorageOutRowsInRows.QTT > 0 Then
                                Dim _traceStorageMoveEvent As XPCollection(Of StorageMoveEvents) = New XPCollection(Of StorageMoveEvents)(_objectSpace.Session, CriteriaOperator.Parse("StorageInRows=?", _itemStorageOutRowsInRows.StorageInRows))
                                _traceStorageMoveEvent.Sorting.Add(New SortProperty(StorageMoveEvents.Fields.ObjectCreated.PropertyName, SortingDirection.Ascending))

                                '-save balance
                                _itemStorageOutRowsInRows.StorageInRows.QTT_Out += _itemStorageOutRowsInRows.QTT
                                _itemStorageOutRowsInRows.StorageInRows.QTT_Out_Will -= _itemStorageOutRowsInRows.QTT
                                ' The event is created through _objectSpace.CreateObject here,
                                ' with the same amounts as in the finalize handler: Before from
                                ' the oldest event (0 if none) and After equal to Before minus the
                                ' link QTT.
                                Dim _newStorageMoveEvent As StorageMoveEvents = _objectSpace.CreateObject(Of StorageMoveEvents)()

                                _newStorageMoveEvent.StorageInRows = _itemStorageOutRowsInRows.StorageInRows
                                _newStorageMoveEvent.StorageOutRows = _itemStorageOutRowsInRows.StorageOutRows
                                If _traceStorageMoveEvent.Count > 0 Then
                                    _newStorageMoveEvent.QTT_Free_Before = _traceStorageMoveEvent(0).QTT_Free_After
                                Else
                                    _newStorageMoveEvent.QTT_Free_Before = 0
                                End If
                                _newStorageMoveEvent.QTT = (-1) * _itemStorageOutRowsInRows.QTT
                                _newStorageMoveEvent.QTT_Free_After = _newStorageMoveEvent.QTT_Free_Before + _newStorageMoveEvent.QTT
                                _newStorageMoveEvent.MoveEventsType = eMoveEventsType.StorageOutFinal
                                _newStorageMoveEvent.ExecutionDate = _itemStorageOutRowsInRows.StorageOutRows.StorageOutHeader.CreateDate
                                _newStorageMoveEvent.Save()
                            End If
                        Next
                        With _itemStorageOutRows
                            ' The row's reservation becomes final and is then taken off
                            ' StorageComputed.QTTReservedOut before QTT_Will is cleared, in the
                            ' same order as the finalize handler.
                            .QTT += .QTT_Will
                            If _itemStorageOutRows.OrderInRows IsNot Nothing Then
                                _itemStorageOutRows.OrderInRows.QTT_Storaged += _itemStorageOutRows.OrderInRows.QTT_Storaged_Will
                                _itemStorageOutRows.OrderInRows.QTT_Storaged_Will = 0
                            End If

                            _traceStorageComputed = _objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?", _objectSpace.GetObject(Of Products)(_itemStorageOutRows.Products), _objectSpace.GetObject(Of Storage)(_itemStorageOutRows.StorageOutHeader.Storage)), True)
                            _traceStorageComputed.QTTReservedOut -= _itemStorageOutRows.QTT_Will
                            _itemStorageOutRows.QTT_Will = 0
                        End With


                    Next
                    _itemStorageOutHeader.IsEditable = False
                    _itemStorageOutHeader.IsFinalized = True
                    ' CreateDate is replaced after the row loop, so the move events written above
                    ' carry the header's earlier CreateDate as ExecutionDate.
                    _itemStorageOutHeader.CreateDate = GeneralFunction.GetSQLTime(_objectSpace.Session)
                Next
                ' A failure on any header leaves all headers uncommitted, because there is only
                ' this one commit.
                _objectSpace.CommitChanges()
            End If
        Catch _Ex As Exception
            MsgBox(_Ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            LockingModule.UnLockObject(_SessionLock, GetType(StorageComputed), "-", _curUser)
        End Try
    End Sub
    ''' <summary>
    ''' Reopens a finalized, non-storno, active header and turns its final amounts back into
    ''' reservations, mirroring finalize: each row's QTT becomes QTT_Will, each link goes back from
    ''' the in-row's QTT_Out to QTT_Out_Will and is added to QTTReservedOut, order rows move it from
    ''' QTT_Storaged back to QTT_Storaged_Will, and a StorageOutBackToEdit event with positive QTT
    ''' is written. QTTFree is untouched. Example: a row of 8 over links 5 and 3 ends with QTT_Will
    ''' 8, QTT 0 and QTTReservedOut 8 higher.
    ''' </summary>
    Private Sub aBackToEdit_StorageOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBackToEdit_StorageOut.Execute
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _currentObjectSpace As XPObjectSpace = Me.View.ObjectSpace
        Dim _SessionLock As New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _curUser As User = _objectSpace.GetObject(CType(SecuritySystem.CurrentUser, User))
        Try
            Dim _traceStorageOutHeader As StorageOutHeader = _objectSpace.GetObjectByKey(Of StorageOutHeader)(CType(Me.View.SelectedObjects(0), StorageOutHeader).Oid)

            ' Headers that are still editable, reversed or inactive fall through to the refresh
            ' without any change.
            If _traceStorageOutHeader.IsEditable = False And _traceStorageOutHeader.IsStorno = False And _traceStorageOutHeader.Active = True Then
                Dim _backStatus As Boolean = False 'db.hányszor lépve vissza...
                ' The document is reopened only if at least one row has neither an amount on
                ' delivery nor a pending reservation; a single such row is enough.
                For Each itemStoraggeOutRowS As StorageOutRows In _traceStorageOutHeader.StorageOutRows
                    If itemStoraggeOutRowS.QTT_To_DeliveryOut = 0 And itemStoraggeOutRowS.QTT_Will = 0 Then
                        _backStatus = True
                        Exit For
                    End If
                Next
                If _backStatus = True Then
                    ' The lock is taken only after these checks; a held lock shows the holder and
                    ' returns, and Finally still calls UnLockObject.
                    If LockingModule.LockObject(_SessionLock, GetType(StorageComputed), "-", _curUser) = False Then
                        Dim _o As LockingObject = _objectSpace.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name + "--"))
                        MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking"), _o.User.FullName, _o.ObjectCreated), vbInformation, CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError"))
                        Exit Sub
                    End If
                    _traceStorageOutHeader.IsEditable = True
                    For Each itemStoraggeOutRowS As StorageOutRows In _traceStorageOutHeader.StorageOutRows
                        ' QTT is copied into QTT_Will before the link loop sets QTT to 0, so the
                        ' amount survives that reset.
                        itemStoraggeOutRowS.QTT_Will = itemStoraggeOutRowS.QTT
                        itemStoraggeOutRowS.Save()
                        Dim _traceStorageOutRowsInRows As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(_objectSpace.Session, CriteriaOperator.Parse("StorageOutRows=?", itemStoraggeOutRowS))
                        For Each _itemStorageOutRowsInRows As StorageOutRowsInRows In _traceStorageOutRowsInRows
                            Dim _traceStorageComputed As StorageComputed = _objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? AND Products=?", _objectSpace.GetObject(Of Storage)(_traceStorageOutHeader.Storage), _objectSpace.GetObject(Of Products)(itemStoraggeOutRowS.Products)))
                            ' An empty sort array is passed here, so item 0 is whichever record
                            ' comes back first, not ordered by ObjectCreated as in the finalize
                            ' handlers.
                            Dim _traceStorageMoveEvents As XPCollection(Of StorageMoveEvents) = New XPCollection(Of StorageMoveEvents)(_objectSpace.Session, CriteriaOperator.Parse("StorageInRows=? AND StorageOutRows=?", _objectSpace.GetObject(Of StorageInRows)(_itemStorageOutRowsInRows.StorageInRows), _objectSpace.GetObject(Of StorageOutRows)(itemStoraggeOutRowS)), New DevExpress.Xpo.SortProperty() {})

                            ' The link amount is reserved again on StorageComputed and on the
                            ' in-row while leaving the in-row's QTT_Out.
                            _traceStorageComputed.QTTReservedOut += _itemStorageOutRowsInRows.QTT
                            _itemStorageOutRowsInRows.StorageInRows.QTT_Out_Will += _itemStorageOutRowsInRows.QTT
                            _itemStorageOutRowsInRows.StorageInRows.QTT_Out -= _itemStorageOutRowsInRows.QTT
                            If _itemStorageOutRowsInRows.StorageOutRows.OrderInRows IsNot Nothing Then
                                _itemStorageOutRowsInRows.StorageOutRows.OrderInRows.QTT_Storaged -= _itemStorageOutRowsInRows.QTT
                                _itemStorageOutRowsInRows.StorageOutRows.OrderInRows.QTT_Storaged_Will += _itemStorageOutRowsInRows.QTT
                            End If
                            Dim _newStorageMoveEvents As New StorageMoveEvents(_objectSpace.Session)
                            With _newStorageMoveEvents
                                .QTT = _itemStorageOutRowsInRows.QTT
                                .StorageOutRows = _objectSpace.GetObject(Of StorageOutRows)(itemStoraggeOutRowS)
                                .StorageInRows = _objectSpace.GetObject(Of StorageInRows)(_itemStorageOutRowsInRows.StorageInRows)
                                ' Before 7 and a link of 5 give After 12, the opposite of the -5
                                ' written when the document was finalized.
                                .QTT_Free_Before = _traceStorageMoveEvents(0).QTT_Free_After
                                .QTT_Free_After = _newStorageMoveEvents.QTT_Free_Before + _newStorageMoveEvents.QTT
                                .MoveEventsType = eMoveEventsType.StorageOutBackToEdit
                                .ExecutionDate = itemStoraggeOutRowS.StorageOutHeader.CreateDate
                            End With

                            ' Set inside the link loop, so QTT is 0 as soon as the row has at
                            ' least one link; a row without links keeps its QTT alongside the
                            ' copied QTT_Will.
                            itemStoraggeOutRowS.QTT = 0
                        Next
                    Next
                    ' One commit saves the reopened header, rows, links, events and totals
                    ' together.
                    _objectSpace.CommitChanges()
                End If
            End If

            ' The refresh runs only when the Refresh action is enabled in this frame.
            If Me.Frame.GetController(Of RefreshController).RefreshAction.Enabled = True Then
                Me.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
            End If
        Catch _Ex As Exception
            MsgBox(_Ex.Message, MsgBoxStyle.Critical, "Hiba")
        Finally
            LockingModule.UnLockObject(_SessionLock, GetType(StorageComputed), "-", _curUser)
        End Try
    End Sub
    ''' <summary>
    ''' Removes the rows selected in the header's StorageOutRows list editor and gives their
    ''' reserved amounts back. Each row's QTT_Will, rounded to 4 decimals, is taken off the row, the
    ''' row is deleted, and the same amount is released from its links with QTT above zero in turn.
    ''' StorageComputed.QTTReservedOut is then recomputed from the remaining QTT_Will totals and
    ''' QTTFree raised by the drop, both rounded to 2 decimals.
    ''' </summary>
    Private Sub aToTableD_StorageOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTableD_StorageOut.Execute
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _uowFreeQTTsaveSeesion As UnitOfWork = New UnitOfWork(_objectSpace.Session.DataLayer)

        Dim _currentObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _SessionLock As New UnitOfWork(_objectSpace.Session.DataLayer) 'CLone...
        Dim _curUser As User = _objectSpace.GetObject(TryCast(SecuritySystem.CurrentUser, User))
        Try
            If LockingModule.LockObject(_SessionLock, GetType(StorageComputed), "-", _curUser) = False Then
                Dim _o As LockingObject = _objectSpace.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name + "--"))
                MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking"), _o.User.FullName, _o.ObjectCreated), vbInformation, CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError"))
            Else

                Dim _traceStorageOutHeader As StorageOutHeader = _objectSpace.GetObjectByKey(Of StorageOutHeader)(TryCast(Me.View.SelectedObjects(0), StorageOutHeader).Oid)
                ' The current view must be a DetailView with a StorageOutRows list property
                ' editor; the selection comes from that nested list, not from the header view.
                Dim _traceListPropertyEditor As ListPropertyEditor = CType(TryCast(Me.View, DetailView).FindItem("StorageOutRows"), ListPropertyEditor)
                Dim _traceOut_will As Double = 0
                Dim _del_TraceQTT_Will As Double = 0
                Dim _traceStorageOutRows As StorageOutRows
                Dim _traceStorageOutRowsInRows As StorageOutRowsInRows
                Dim _forLocationCorrect As Double = 0

                'töltés
                Dim _traceStorageLizing As Storage = Nothing

                Dim _QTT_Reserved_Out_before As Double = 0
                Dim dblQTTOutWillTotal As Double = 0

                ' Each selected row is reloaded by Oid into the new object space before it is
                ' changed or deleted.
                For Each _traceSelectedObjects As StorageOutRows In _traceListPropertyEditor.ListView.SelectedObjects
                    _traceStorageOutRows = _objectSpace.GetObjectByKey(Of StorageOutRows)(_traceSelectedObjects.Oid)
                    'töltés
                    _del_TraceQTT_Will = Math.Round(_traceStorageOutRows.QTT_Will, 4, MidpointRounding.AwayFromZero)
                    _traceStorageLizing = _traceStorageOutRows.StorageOutHeader.Storage
                    ' Only links with QTT above zero take part in the release, and InTransaction
                    ' lets the query see this session's changes.
                    Dim allSStorageOutRowsInRows As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _objectSpace.Session, CriteriaOperator.Parse("StorageOutRows=? and QTT>0", _objectSpace.GetObject(Of StorageOutRows)(_traceStorageOutRows)))
                    ' Rounding is to 4 decimals away from zero: 2.00004 gives 2.0, not above
                    ' QTT_Will, and takes this branch; 2.00006 gives 2.0001, above QTT_Will, and
                    ' takes the else branch, where only the excess above QTT_Will is released.
                    If _del_TraceQTT_Will <= _traceStorageOutRows.QTT_Will Then
                        ' QTT_Will is brought down before Delete, so if the deleted row is still
                        ' seen by the QTT_Will>0 query below it adds at most a rounding residue.
                        _traceStorageOutRows.QTT_Will -= _del_TraceQTT_Will
                        _traceStorageOutRows.Delete()
                        _forLocationCorrect = _del_TraceQTT_Will
                        ' Release walks the links in order, each step sized by the in-row's
                        ' QTT_Out_Will. Removing 7 over in-rows with QTT_Out_Will 4 and 6: the
                        ' first in-row's 4 is released and its link set to 0, leaving 3; the
                        ' second in-row drops to 3, its link loses 3, and the loop stops.
                        For Each _itemOutRowsInRows As StorageOutRowsInRows In allSStorageOutRowsInRows
                            If _forLocationCorrect <= _itemOutRowsInRows.StorageInRows.QTT_Out_Will Then
                                _itemOutRowsInRows.StorageInRows.QTT_Out_Will -= _forLocationCorrect
                                _itemOutRowsInRows.QTT -= _forLocationCorrect
                                Exit For
                            End If
                            _forLocationCorrect -= _itemOutRowsInRows.StorageInRows.QTT_Out_Will
                            _itemOutRowsInRows.QTT = 0
                            _itemOutRowsInRows.StorageInRows.QTT_Out_Will = 0
                        Next

                    Else
                        _del_TraceQTT_Will -= _traceStorageOutRows.QTT_Will
                        _traceStorageOutRows.QTT_Will = 0
                        _traceStorageOutRows.Delete()

                        _forLocationCorrect = _del_TraceQTT_Will
                        For Each _itemOutRowsInRows As StorageOutRowsInRows In allSStorageOutRowsInRows
                            If _forLocationCorrect <= _itemOutRowsInRows.StorageInRows.QTT_Out_Will Then
                                _itemOutRowsInRows.StorageInRows.QTT_Out_Will -= _forLocationCorrect
                                _itemOutRowsInRows.QTT -= _forLocationCorrect
                                Exit For
                            End If
                            _forLocationCorrect -= _itemOutRowsInRows.StorageInRows.QTT_Out_Will
                            _itemOutRowsInRows.QTT = 0
                            _itemOutRowsInRows.StorageInRows.QTT_Out_Will = 0
                        Next

                    End If
                    ' StorageComputed is looked up with inTransaction True for the removed row's
                    ' storage and product.
                    Dim _traceStorageComputed As StorageComputed = _objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? and Products=?", _objectSpace.GetObject(Of Storage)(_traceStorageLizing), _objectSpace.GetObject(Of Products)(_traceStorageOutRows.Products)), True)
                    _QTT_Reserved_Out_before = _traceStorageComputed.QTTReservedOut
                    'ha ez az utolsó, akkor ez kell
                    Dim allStorageOutRows As XPCollection(Of StorageOutRows) = New XPCollection(Of StorageOutRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _objectSpace.Session, CriteriaOperator.Parse("QTT_Will>0 and StorageOutHeader.Storage=? and Products=?", _objectSpace.GetObject(Of Storage)(_traceStorageLizing), _objectSpace.GetObject(Of Products)(_traceStorageOutRows.Products)))
                    ' Each QTT_Will is rounded to 2 decimals before it is added to the total.
                    For Each _itemOutRows As StorageOutRows In allStorageOutRows
                        dblQTTOutWillTotal += Math.Round(_itemOutRows.QTT_Will, 2, MidpointRounding.AwayFromZero)
                    Next

                    ' Example: QTTFree 20, QTTReservedOut 13 before and a total of 5 now: QTTFree
                    ' becomes 28 and QTTReservedOut 5, so their sum stays 33.
                    _traceStorageComputed.QTTFree = Math.Round(_traceStorageComputed.QTTFree - (Math.Round(dblQTTOutWillTotal, 2, MidpointRounding.AwayFromZero) - Math.Round(_QTT_Reserved_Out_before, 2, MidpointRounding.AwayFromZero)), 2, MidpointRounding.AwayFromZero)
                    _traceStorageComputed.QTTReservedOut = Math.Round(dblQTTOutWillTotal, 2, MidpointRounding.AwayFromZero)
                Next

                ' All removals commit together after the loop; the inventory transfer check and
                ' the view refresh follow.
                _objectSpace.CommitChanges()
                If _traceStorageOutHeader.StorageMoveType.MoveType = eMoveType.InventoryTransfer Then
                    GeneralFunction.CheckInventoryTransferStorageInRows(_uowFreeQTTsaveSeesion, _traceStorageOutHeader.StorageInRows)
                End If

                Me.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
            End If
        Catch _Ex As Exception
            MsgBox(_Ex.Message, MsgBoxStyle.Critical, "Hiba")
        Finally
            LockingModule.UnLockObject(_SessionLock, GetType(StorageComputed), "-", _curUser)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the selected row one place up by swapping its RowIndex with the row that holds
    ''' RowIndex - 1, then commits the view's own object space and refreshes. A row at index 0 or
    ''' below is left alone, and nothing is swapped when no row holds the index just above. Example:
    ''' a selected row at 3 and a row at 2 become 2 and 3.
    ''' </summary>
    Private Sub aUp_StorageOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aUp_StorageOut.Execute
        Dim _currentObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        ' The header is taken from the selected row before the Try, so the selection must be a
        ' StorageOutRows.
        Dim _currentStorageOutHeader As StorageOutHeader = TryCast(Me.View.SelectedObjects(0), StorageOutRows).StorageOutHeader
        Dim _currentStorageOutRows As StorageOutRows
        Dim _otherStorageOutRows As StorageOutRows = Nothing
        Try
            _currentStorageOutRows = TryCast(Me.View.SelectedObjects(0), StorageOutRows)
        Catch
            Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
        End Try
        If _currentStorageOutRows.RowIndex > 0 Then
            For Each _itemStorageOutRows As StorageOutRows In _currentStorageOutHeader.StorageOutRows
                If _itemStorageOutRows.RowIndex = _currentStorageOutRows.RowIndex - 1 Then
                    _otherStorageOutRows = _itemStorageOutRows
                    Exit For
                End If
            Next
            ' Both indexes change together, so the two rows never share an index after the swap.
            If _otherStorageOutRows IsNot Nothing Then
                _currentStorageOutRows.RowIndex -= 1
                _otherStorageOutRows.RowIndex += 1
            End If
            ' The commit goes through the view's object space, so any other pending edit in it is
            ' saved along with the new indexes.
            _currentObjectSpace.CommitChanges()
            Me.View.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Mirror of aUp_StorageOut_Execute, swapping with the row at RowIndex + 1.
    ''' </summary>
    Private Sub aDown_StorageOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aDown_StorageOut.Execute
        Dim _currentObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        Dim _currentStorageOutHeader As StorageOutHeader = TryCast(Me.View.SelectedObjects(0), StorageOutRows).StorageOutHeader
        Dim _currentStorageOutRows As StorageOutRows
        Dim _otherStorageOutRows As StorageOutRows = Nothing
        Try
            _currentStorageOutRows = TryCast(Me.View.SelectedObjects(0), StorageOutRows)
        Catch
            Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
        End Try
        ' Runs only while RowIndex is below Count - 1: with four rows, a row at 2 can swap with
        ' the row at 3, but a row at 3 stays where it is.
        If _currentStorageOutRows.RowIndex < _currentStorageOutHeader.StorageOutRows.Count - 1 Then

            For Each _itemStorageOutRows As StorageOutRows In _currentStorageOutHeader.StorageOutRows
                If _itemStorageOutRows.RowIndex = _currentStorageOutRows.RowIndex + 1 Then
                    _otherStorageOutRows = _itemStorageOutRows
                    Exit For
                End If
            Next
            If _otherStorageOutRows IsNot Nothing Then
                _currentStorageOutRows.RowIndex += 1
                _otherStorageOutRows.RowIndex -= 1
            End If
            _currentObjectSpace.CommitChanges()
            Me.View.Refresh()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Builds the popup from a new DeliveryNoteView created in a fresh object space; it is not
    ''' committed here, and aCreateDeliveryNote_Execute only reads its values.
    ''' </summary>
    Private Sub aCreateDeliveryNote_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateDeliveryNote.CustomizePopupWindowParams
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _traceNewDeliveryNote As DeliveryNoteView = _objectSpace.CreateObject(Of DeliveryNoteView)()
        e.View = Application.CreateDetailView(_objectSpace, "DeliveryNoteView_DetailView", False, _traceNewDeliveryNote)
    End Sub
    ''' <summary>
    ''' Creates a DeliveryNoteOutHeader in the view's object space from the popup's values and one
    ''' DeliveryNoteOutRows per selected StorageOutRows, with QTT taken from that row's QTT_Will;
    ''' one commit of the view's object space saves the header, its rows and any other pending
    ''' change of that space.
    ''' </summary>
    Private Sub aCreateDeliveryNote_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aCreateDeliveryNote.Execute
        Dim _currentObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        Dim _traceNewDelivery As DeliveryNoteView = TryCast(e.PopupWindow.View.SelectedObjects(0), DeliveryNoteView)
        Dim _newDeliveryHeader As DeliveryNoteOutHeader = _currentObjectSpace.CreateObject(Of DeliveryNoteOutHeader)()
        Dim _newstorOutitem As StorageOutRows
        Dim _newstorOutIin As StorageOutRowsInRows

        Dim _rowindex As Integer = 0

        ' Each reference is brought from the popup's object space into the view's object space
        ' with GetObject before it is assigned, since objects of the two spaces cannot refer to
        ' each other.
        _newDeliveryHeader.CurrencyName = _currentObjectSpace.GetObject(Of CurrencyName)(_traceNewDelivery.CurrencyName)
        _newDeliveryHeader.Customers = _currentObjectSpace.GetObject(Of Customers)(_traceNewDelivery.Customers)
        _newDeliveryHeader.CustomersFrom = _currentObjectSpace.GetObject(Of CustomersFrom)(_traceNewDelivery.CustomersFrom)
        ' DateCreated comes from GeneralFunction.GetSQLTime on this session, not from the popup.
        _newDeliveryHeader.DateCreated = GeneralFunction.GetSQLTime(_currentObjectSpace.Session)
        _newDeliveryHeader.DateExecution = _currentObjectSpace.GetObject(Of Date)(_traceNewDelivery.DateExecution)
        _newDeliveryHeader.Note = _currentObjectSpace.GetObject(Of String)(_traceNewDelivery.Note)
        _newDeliveryHeader.QualityOption = _currentObjectSpace.GetObject(Of QualityOption)(_traceNewDelivery.QualityOption)
        _newDeliveryHeader.ShipmentOption = _currentObjectSpace.GetObject(Of ShipmentOption)(_traceNewDelivery.ShipmentOption)
        _newDeliveryHeader.TransportAddress = _currentObjectSpace.GetObject(Of Address)(_traceNewDelivery.TransportAddress)


        ' The loop variable is the StorageOutRows declared above, so every selected object must be
        ' of that type.
        For Each _newstorOutitem In Me.View.SelectedObjects
            Dim _newDeliveryItem As DeliveryNoteOutRows = _currentObjectSpace.CreateObject(Of DeliveryNoteOutRows)()
            _newDeliveryItem.DeliveryNoteOutHeader = _newDeliveryHeader
            _newDeliveryItem.QTT = _newstorOutitem.QTT_Will

            ' Each link is assigned in turn to the same property, so the note row ends up pointing
            ' at the last StorageOutRowsInRows of the out row; an out row without links leaves it
            ' unset.
            For Each itemOutIn As StorageOutRowsInRows In _newstorOutitem.StorageOutRowsInRows
                _newstorOutIin = itemOutIn
                _newDeliveryItem.StorageOutRowsInRows = _newstorOutIin
            Next
            ' Rows are numbered from 0 in selection order: three selected rows get 0, 1 and 2.
            _newDeliveryItem.RowIndex = _rowindex
            _rowindex += 1
        Next
        _currentObjectSpace.CommitChanges()
    End Sub

    ''' <summary>
    ''' Releases the whole reservation of the selected out row made for an order row: QTT_Will goes
    ''' to 0 and is saved (the row is kept), the amount is released from links with QTT above zero
    ''' as in aToTableD_StorageOut_Execute, the order row's QTT_Storaged_Will drops by it, and
    ''' StorageComputed is recomputed as elsewhere. Example: QTT_Will 6 over in-rows reserving 4 and
    ''' 5 releases all 4 from the first and 2 from the second, and QTT_Storaged_Will falls by 6.
    ''' </summary>
    Private Sub aBackToStorageOutFromOrderIn_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBackToStorageOutFromOrderIn.Execute
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _currentObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _SessionLock As New UnitOfWork(_objectSpace.Session.DataLayer)
        Dim _curUser As User = _objectSpace.GetObject(TryCast(SecuritySystem.CurrentUser, User))
        Try
            If LockingModule.LockObject(_SessionLock, GetType(StorageComputed), "-", _curUser) = False Then
                Dim _o As LockingObject = _objectSpace.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name + "--"))
                MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking"), _o.User.FullName, _o.ObjectCreated), vbInformation, CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError"))
                Exit Sub
            Else
                Dim _traceStorageOutRows As StorageOutRows = _objectSpace.GetObject(TryCast(Me.View.SelectedObjects(0), StorageOutRows))
                ' The selected row must have OrderInRows set, because its Oid is read to load the
                ' order row into this object space.
                Dim _traceOrderInRows As OrderInRows = _objectSpace.GetObjectByKey(Of OrderInRows)(_traceStorageOutRows.OrderInRows.Oid)
                Dim _traceStorageComputed As StorageComputed
                Dim _OutRows_QTT_Will As Double = 0
                Dim _QTT_Reserved_Out_before As Double = 0
                Dim _traceQTT_Will_Init As Double = 0
                Dim _traceStorage As Storage
                'töltés
                Dim dblQTTOutWillTotal As Double = 0
                Dim qttStorageOutTarget As Double = 0

                _traceQTT_Will_Init = _traceStorageOutRows.QTT_Will
                _OutRows_QTT_Will = _traceStorageOutRows.QTT_Will
                ' The collection is filtered by this row's Oid, so the loop body runs once, for
                ' the selected row.
                Dim allStorageOutRows As XPCollection(Of StorageOutRows) = New XPCollection(Of StorageOutRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _objectSpace.Session, CriteriaOperator.Parse("Oid=?", _traceStorageOutRows.Oid))

                For Each _itemStorageOutRows As StorageOutRows In allStorageOutRows
                    _traceStorage = _objectSpace.GetObject(Of Storage)(_itemStorageOutRows.StorageOutHeader.Storage)
                    Dim _traceStorageOutRowsInRows As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _objectSpace.Session, CriteriaOperator.Parse("StorageOutRows=? and QTT>0", _objectSpace.GetObject(Of StorageOutRows)(_itemStorageOutRows)))
                    ' On that single pass the two values are equal, so this branch is taken and
                    ' QTT_Will becomes 0.
                    If _OutRows_QTT_Will <= _itemStorageOutRows.QTT_Will Then
                        _itemStorageOutRows.QTT_Will -= _OutRows_QTT_Will
                        _itemStorageOutRows.Save()
                        qttStorageOutTarget = _OutRows_QTT_Will
                        For Each _itemOutRowsInRows As StorageOutRowsInRows In _traceStorageOutRowsInRows
                            If qttStorageOutTarget <= _itemOutRowsInRows.StorageInRows.QTT_Out_Will Then
                                _itemOutRowsInRows.StorageInRows.QTT_Out_Will -= qttStorageOutTarget
                                _itemOutRowsInRows.QTT -= qttStorageOutTarget
                                Exit For
                            End If
                            qttStorageOutTarget -= _itemOutRowsInRows.StorageInRows.QTT_Out_Will
                            _itemOutRowsInRows.QTT = 0
                            _itemOutRowsInRows.StorageInRows.QTT_Out_Will = 0
                        Next

                    Else
                        _OutRows_QTT_Will -= _itemStorageOutRows.QTT_Will
                        _itemStorageOutRows.QTT_Will = 0
                        _itemStorageOutRows.Save()
                        qttStorageOutTarget = _OutRows_QTT_Will
                        For Each _itemOutRowsInRows As StorageOutRowsInRows In _traceStorageOutRowsInRows
                            If qttStorageOutTarget <= _itemOutRowsInRows.StorageInRows.QTT_Out_Will Then
                                _itemOutRowsInRows.StorageInRows.QTT_Out_Will -= qttStorageOutTarget
                                _itemOutRowsInRows.QTT -= qttStorageOutTarget
                                Exit For
                            End If
                            qttStorageOutTarget -= _itemOutRowsInRows.StorageInRows.QTT_Out_Will
                            _itemOutRowsInRows.QTT = 0
                            _itemOutRowsInRows.StorageInRows.QTT_Out_Will = 0
                        Next
                    End If

                    ' The order row loses the amount QTT_Will had at the start, which is also the
                    ' amount released from the links.
                    _traceOrderInRows.QTT_Storaged_Will -= _traceQTT_Will_Init
                    _traceStorageComputed = _objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? and Products=?", _objectSpace.GetObject(Of Storage)(_traceStorage), _objectSpace.GetObject(Of Products)(_traceOrderInRows.Products)), True)

                    _QTT_Reserved_Out_before = _traceStorageComputed.QTTReservedOut
                    Dim allStorageOutRows_2nd As XPCollection(Of StorageOutRows) = New XPCollection(Of StorageOutRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _objectSpace.Session, CriteriaOperator.Parse("QTT_Will>0 and StorageOutHeader.Storage=? and Products=?", _objectSpace.GetObject(Of Storage)(_traceStorage), _objectSpace.GetObject(Of Products)(_traceOrderInRows.Products)))

                    For Each _itemOutRows As StorageOutRows In allStorageOutRows_2nd
                        dblQTTOutWillTotal += _itemOutRows.QTT_Will
                    Next
                    ' Same recomputation as in aToTable_StorageOut_Execute: QTTFree rises by as
                    ' much as the total reservation fell.
                    _traceStorageComputed.QTTFree -= (dblQTTOutWillTotal - _QTT_Reserved_Out_before)
                    _traceStorageComputed.QTTReservedOut = dblQTTOutWillTotal

                Next
                _objectSpace.CommitChanges()
            End If
            ' As in back-to-edit, the refresh runs only while the Refresh action is enabled.
            If Me.Frame.GetController(Of RefreshController).RefreshAction.Enabled = True Then
                Me.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
            End If
        Catch _Ex As Exception
            MsgBox(_Ex.Message, MsgBoxStyle.Critical, "Hiba")
        Finally
            LockingModule.UnLockObject(_SessionLock, GetType(StorageComputed), "-", _curUser)
        End Try
    End Sub

#Region "Module Indep. methods"
    ''' <summary>
    ''' Finalizes the rows of the given header inside the given object space and commits it. Unlike
    ''' the finalize handlers it writes no move events and leaves the header's flags as they are.
    ''' Per link, the in-row's whole QTT_Out_Will, not the link's QTT, moves into QTT_Out, and
    ''' QTT_Out_Will and QTT_Will are set to 0; rows, order rows and StorageComputed.QTTReservedOut
    ''' are updated as in the finalize handler.
    ''' </summary>
    Private Sub sis_SOFinal(ByVal _StorageOutHeader As StorageOutHeader, ByVal _ocur As XPObjectSpace)
        Dim _traceStorageComputed As StorageComputed
        For Each _itemStorageOutRows As StorageOutRows In _StorageOutHeader.StorageOutRows
            Dim _traceStorageOutRowsInRows As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _ocur.Session, CriteriaOperator.Parse("StorageOutRows=?", _itemStorageOutRows))
            For Each _itemStorageOutRowsInRows As StorageOutRowsInRows In _traceStorageOutRowsInRows
                ' An in-row shared by several links of this header is handled on the first of
                ' them; later links find its QTT_Out_Will already 0 and add nothing.
                _itemStorageOutRowsInRows.StorageInRows.QTT_Out += _itemStorageOutRowsInRows.StorageInRows.QTT_Out_Will
                _itemStorageOutRowsInRows.StorageInRows.QTT_Out_Will = 0
                _itemStorageOutRowsInRows.StorageInRows.QTT_Will = 0
            Next
            With _itemStorageOutRows
                ' QTT_Will is added to QTT and taken off QTTReservedOut before it is cleared, in
                ' the same order as the finalize handler.
                .QTT += .QTT_Will
                If _itemStorageOutRows.OrderInRows IsNot Nothing Then
                    _itemStorageOutRows.OrderInRows.QTT_Storaged += _itemStorageOutRows.OrderInRows.QTT_Storaged_Will
                    _itemStorageOutRows.OrderInRows.QTT_Storaged_Will = 0
                End If
                _traceStorageComputed = _ocur.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?", _itemStorageOutRows.Products, _itemStorageOutRows.StorageOutHeader.Storage), True)
                _traceStorageComputed.QTTReservedOut -= _itemStorageOutRows.QTT_Will
                _itemStorageOutRows.QTT_Will = 0
            End With
        Next
        _ocur.CommitChanges()
    End Sub
#End Region

#Region "StorageOut From PDA collection"
    ''' <summary>
    ''' The popup lists one new StorageOutRowsFromPDACollectionPopup per StoragePDACollectionHeader
    ''' read from the database, with no filter on status or type; the wrappers live only in this
    ''' fresh object space and reach the list through a CollectionSource.
    ''' </summary>
    Private Sub aStorageOutFromPdaCollection_CustomizePopupWindowParams(ByVal sender As Object, _
    ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) _
    Handles aStorageOutFromPdaCollection.CustomizePopupWindowParams
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _storagePDAColl As XPCollection(Of StoragePDACollectionHeader) = _
        New XPCollection(Of StoragePDACollectionHeader)(_objectSpace.Session)
        Dim _collSource As CollectionSource = _
        New CollectionSource(_objectSpace, GetType(StorageOutRowsFromPDACollectionPopup))
        For Each _itemHead As StoragePDACollectionHeader In _storagePDAColl
            Dim _newProdListStorageOutRows As StorageOutRowsFromPDACollectionPopup = _
            _objectSpace.CreateObject(Of StorageOutRowsFromPDACollectionPopup)()
            _newProdListStorageOutRows.StoragePDACollectionHeader = _itemHead
            _collSource.Add(_newProdListStorageOutRows)
        Next
        ' The list view id is the one OnActivated treats as the PDA popup, where new, delete,
        ' clone and opening are hidden.
        e.View = Application.CreateListView("StorageOutRowsFromPDACollectionPopup_ListView", _
                                          _collSource, False)
    End Sub

    ''' <summary>
    ''' Imports the selected PDA collections into the header shown in the view. For every collection
    ''' row it finds StorageComputed for the header's storage and the row's product, writes it and
    ''' the row's QTT into the header's row_StorageComputed and row_QTT_Will, and runs
    ''' aToTable_StorageOut, which reads those fields from the same header. Each run takes its own
    ''' lock, object space and commit, so a product without StorageComputed stops the import with a
    ''' message while rows added before it stay committed. A collection of three rows reserves three
    ''' times.
    ''' </summary>
    Private Sub aStorageOutFromPdaCollection_Execute(ByVal sender As Object, _
    ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) _
    Handles aStorageOutFromPdaCollection.Execute
        Try
            ' An empty selection stops the import before anything is read.
            If e.PopupWindow.View.SelectedObjects.Count = 0 Then
                Throw New Exception("*Nincs kiválasztva egyetlen kollekció sem!" _
                                        + ControlChars.NewLine + "A művelet megszakadt.")
            End If

            ' Uses the view's own object space, which holds the header that aToTable_StorageOut
            ' reads its helper fields from.
            Dim _objectSpace As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)
            Dim _actualStorageOutHeader As StorageOutHeader = _
            TryCast(Me.View.SelectedObjects(0), StorageOutHeader)
            Dim _actualStorageComputed As StorageComputed
            For Each _itemPopupNewSOPDAFromColl As StorageOutRowsFromPDACollectionPopup _
            In e.PopupWindow.View.SelectedObjects
                If _itemPopupNewSOPDAFromColl.StoragePDACollectionHeader.StoragePDACollectionRows.Count > 0 Then
                    For Each _collRows As StoragePDACollectionRows In _
                    _itemPopupNewSOPDAFromColl.StoragePDACollectionHeader.StoragePDACollectionRows
                        _actualStorageComputed = _
                        _objectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? AND Products=?", _
                        _actualStorageOutHeader.Storage, _objectSpace.GetObjectByKey(Of Products)(_collRows.Products.Oid)))
                        If _actualStorageComputed Is Nothing Then
                            Throw New Exception("*Egy vagy több termékhez nem tartozik betárolás!" _
                                                + ControlChars.NewLine + "A művelet megszakadt.")
                        Else
                            ' row_OutMode is not set here, so aToTable_StorageOut follows whatever
                            ' mode the header already holds.
                            _actualStorageOutHeader.row_StorageComputed = _actualStorageComputed
                            _actualStorageOutHeader.row_QTT_Will = _collRows.QTT
                            Me.Frame.GetController(Of StorageTransactionsOutVC)().aToTable_StorageOut.DoExecute()
                            ' Cleared so the next collection row starts its lookup from nothing.
                            _actualStorageComputed = Nothing
                        End If
                    Next
                End If
            Next
            ' The final commit saves the helper fields written on the header in the view's object
            ' space.
            _objectSpace.CommitChanges()
        Catch _ex As Exception
            MsgBox(_ex.Message, MsgBoxStyle.OkOnly, "Hiba!")
        End Try
        
    End Sub

    ''' <summary>
    ''' Builds an open PDA collection of type eIsLocationOut from the header's rows, one collection
    ''' row per out row with QTT_Will above zero, carrying its product and QTT_Will; rows with
    ''' nothing reserved are skipped. Parameters come from the StoragePDAParameters found by the
    ''' header's CustomersFrom. Committing the view's object space also saves any other pending edit
    ''' of the header.
    ''' </summary>
    Private Sub aCreatePDACollectionFromStorageOut_Execute(ByVal sender As Object, _
    ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) _
    Handles aCreatePDACollectionFromStorageOut.Execute
        Try
            Dim _objectSpace As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)
            Dim _actualStorageOutHeader As StorageOutHeader = _
            TryCast(Me.View.SelectedObjects(0), StorageOutHeader)
            If _actualStorageOutHeader Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a kellemetlenségért elnézést kérünk! A folyamat megszakadt.")
            End If
            ' A header without rows stops here, so no empty collection is created.
            If _actualStorageOutHeader.StorageOutRows.Count = 0 Then
                Throw New Exception("*Nincs egy kitárolási sor sem, így nem készíthető PDA kollekció sem!")
            End If
            Dim _newPDACollectionForSOH As StoragePDACollectionHeader = _objectSpace.CreateObject(Of StoragePDACollectionHeader)()
            _newPDACollectionForSOH.StoragePDACollectionHeaderStatus = eStoragePDACollectionHeaderStatus.eOpen
            _newPDACollectionForSOH.StoragePDAParameters = _objectSpace.FindObject(Of StoragePDAParameters)(CriteriaOperator.Parse("CustomersFrom=?", _actualStorageOutHeader.CustomersFrom))
            _newPDACollectionForSOH.StorageCollectionType = eStoragePDACollectionType.eIsLocationOut
            For Each _itemStorageOutRows As StorageOutRows In _actualStorageOutHeader.StorageOutRows
                ' Only reserved, not yet finalized amounts go into the collection.
                If _itemStorageOutRows.QTT_Will > 0 Then
                    Dim _newStoragePDACollRows As StoragePDACollectionRows = _
                        _objectSpace.CreateObject(Of StoragePDACollectionRows)()
                    _newStoragePDACollRows.StoragePDACollectionHeader = _newPDACollectionForSOH
                    _newStoragePDACollRows.Products = _itemStorageOutRows.Products
                    _newStoragePDACollRows.QTT = _itemStorageOutRows.QTT_Will
                End If
            Next

            _objectSpace.CommitChanges()
        Catch _ex As Exception
            MsgBox(_ex.Message, MsgBoxStyle.OkOnly, "Hiba!")
        End Try
    End Sub
#End Region

#Region "Storage Out Gen. PDA-Collection from locations"
    ''' <summary>
    ''' The popup edits a new GenerateStorageInPDALocationCollection in a fresh object space;
    ''' Execute reads only its StoragePDAParameters.
    ''' </summary>
    Private Sub aGenerateStorageOutPDACollection_CustomizePopupWindowParams(ByVal sender As Object, _
    ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) _
    Handles aGenerateStorageOutPDACollection.CustomizePopupWindowParams
        Try
            Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim _actualGenerateStorIn As GenerateStorageInPDALocationCollection = _
            _objectSpace.CreateObject(Of GenerateStorageInPDALocationCollection)()
            e.View = Application.CreateDetailView(_objectSpace, "GenerateStorageInPDALocationCollection_DetailView", False, _actualGenerateStorIn)
        Catch _Ex As Exception
            MsgBox(_Ex.Message, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Builds an open eIsLocationOut PDA collection for the selected header, naming the storage
    ''' locations each row's QTT is to be picked from. Packet- or serial-numbered products are
    ''' located through the packet or serial number of their in-rows; other products through the
    ''' StorageComputedLocations of their StorageComputed. The row's QTT is spread over the found
    ''' locations in order, each giving up to what it holds and having its own QTT reduced by that;
    ''' one commit saves the collection and the reduced locations. A row without locations throws
    ''' before the commit.
    ''' </summary>
    Private Sub aGenerateStorageOutPDACollection_Execute(ByVal sender As Object, _
    ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) _
    Handles aGenerateStorageOutPDACollection.Execute
        Try
            Dim _objectSpace As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)
            Dim _actualStorageOutHeader As StorageOutHeader = _
            TryCast(Me.View.SelectedObjects(0), StorageOutHeader)
            Dim _actualGenerateStorIn As GenerateStorageInPDALocationCollection = _
            TryCast(e.PopupWindow.View.SelectedObjects(0), GenerateStorageInPDALocationCollection)
            If _actualStorageOutHeader Is Nothing Then
                Throw New Exception("*Nincs kijelölve egyetlen véglegesített betárolás sem!")
            End If
            Dim _newPDACollectionForSOH As StoragePDACollectionHeader = _objectSpace.CreateObject(Of StoragePDACollectionHeader)()
            _newPDACollectionForSOH.StoragePDACollectionHeaderStatus = eStoragePDACollectionHeaderStatus.eOpen
            _newPDACollectionForSOH.StorageCollectionType = eStoragePDACollectionType.eIsLocationOut
            ' StoragePDAParameters is loaded into the view's object space by the Oid taken from
            ' the popup object.
            _newPDACollectionForSOH.StoragePDAParameters = _objectSpace.GetObjectByKey(Of StoragePDAParameters)(_actualGenerateStorIn.StoragePDAParameters.Oid)

            If _actualStorageOutHeader.StorageOutRows.Count > 0 Then
                For Each _itemStorRows As StorageOutRows In _actualStorageOutHeader.StorageOutRows
                    If _itemStorRows.Products.ProductType = eProductType.ePacketNumber Or _
                    _itemStorRows.Products.ProductType = eProductType.eSerialNumber Then
                        Dim _traceStorageOutRowsInRowsCollection As New XPCollection(Of StorageOutRowsInRows)(_objectSpace.Session, _
                                                                                                     CriteriaOperator.Parse("StorageOutRows=?", _itemStorRows), _
                                                                                                     New SortProperty() {})
                        Dim _traceLocationCollection As XPCollection(Of StorageComputedLocations)
                        For Each _iItemSOI As StorageOutRowsInRows In _traceStorageOutRowsInRowsCollection
                            ' The key is chosen per link: packet number when the in-row has no
                            ' serial number, serial number when it has no packet number.
                            If _iItemSOI.StorageInRows.SerialNumber Is Nothing Or _
                               _iItemSOI.StorageInRows.SerialNumber = "" Then
                                _traceLocationCollection = New XPCollection(Of StorageComputedLocations)(_objectSpace.Session, _
                                                                                                          CriteriaOperator.Parse("PacketNumber=?", _iItemSOI.StorageInRows.PacketNumber), _
                                                                                                          New SortProperty() {})
                            End If
                            If _iItemSOI.StorageInRows.PacketNumber Is Nothing Or _
                               _iItemSOI.StorageInRows.PacketNumber = "" Then
                                _traceLocationCollection = New XPCollection(Of StorageComputedLocations)(_objectSpace.Session, _
                                                                                                          CriteriaOperator.Parse("SerialNumber=?", _iItemSOI.StorageInRows.SerialNumber), _
                                                                                                          New SortProperty() {})
                            End If
                            ' The first link that yields any location ends the search, so later
                            ' links of the row are not consulted.
                            If _traceLocationCollection.Count > 0 Then
                                Exit For
                            End If
                        Next
                        If _traceLocationCollection.Count = 0 Then
                            Throw New Exception("*Nincs a raktárban elhelyezve a termék!")
                        Else

                            ' The spread uses the row's final QTT, not QTT_Will.
                            Dim _qtttoStorageOutLocation As Double = _itemStorRows.QTT
                            For Each _iItemLocColl As StorageComputedLocations In _traceLocationCollection
                                Dim _newPDACollectionFromHead As StoragePDACollectionRows = _
                                _objectSpace.CreateObject(Of StoragePDACollectionRows)()
                                _newPDACollectionFromHead.StoragePDACollectionHeader = _
                                _newPDACollectionForSOH
                                _newPDACollectionFromHead.Products = _
                                 _itemStorRows.Products
                                _newPDACollectionFromHead.StorageLocation = _
                                           _iItemLocColl.StorageLocation
                                _newPDACollectionFromHead.DateModified = _
                                       GeneralFunction.GetSQLTime(_objectSpace.Session)
                                _newPDACollectionFromHead.SerialNumber = _iItemLocColl.SerialNumber
                                _newPDACollectionFromHead.PacketNumber = _iItemLocColl.PacketNumber
                                ' The link to the document is set on each pass, always to the same
                                ' header.
                                _newPDACollectionForSOH.StorageOutHeader = _actualStorageOutHeader
                                ' A row of 10 over locations holding 6 and 7: the first gives all
                                ' 6 (leaving 4), the second gives 4 and keeps 3, and the loop
                                ' stops.
                                If _iItemLocColl.QTT >= _qtttoStorageOutLocation Then
                                    _newPDACollectionFromHead.QTT = _qtttoStorageOutLocation
                                    _iItemLocColl.QTT -= _qtttoStorageOutLocation
                                    _qtttoStorageOutLocation = 0
                                Else
                                    ' The location gives its whole amount to the new collection
                                    ' row and is emptied.
                                    _newPDACollectionFromHead.QTT += _iItemLocColl.QTT
                                    _qtttoStorageOutLocation -= _iItemLocColl.QTT
                                    _iItemLocColl.QTT = 0
                                End If
                                If _qtttoStorageOutLocation = 0 Then
                                    Exit For
                                End If
                            Next
                        End If
                    Else
                        ' Other products: locations come from the StorageComputed of this product
                        ' in the header's storage.
                        Dim _traceStorageComputed As StorageComputed = _objectSpace.FindObject(Of StorageComputed) _
                        (CriteriaOperator.Parse("Products=? AND Storage=?", _itemStorRows.Products, _actualStorageOutHeader.Storage))
                        Dim _traceStorageComputedLocations As XPCollection(Of StorageComputedLocations) _
                        = New XPCollection(Of StorageComputedLocations)(_objectSpace.Session, _
                                        CriteriaOperator.Parse("StorageComputed=?", _traceStorageComputed), _
                                        New SortProperty() {})
                        ' A product with no location at all stops the whole generation.
                        If _traceStorageComputedLocations.Count = 0 Then
                            Throw New Exception("*Nincs elhelyezve termék!")
                        Else
                            Dim _qtttoStorageOutLocation As Double = _itemStorRows.QTT
                            For Each _iItemLocColl As StorageComputedLocations In _traceStorageComputedLocations
                                Dim _newPDACollectionFromHead As StoragePDACollectionRows = _
                                _objectSpace.CreateObject(Of StoragePDACollectionRows)()
                                _newPDACollectionFromHead.StoragePDACollectionHeader = _
                                _newPDACollectionForSOH
                                _newPDACollectionFromHead.Products = _
                                 _itemStorRows.Products
                                _newPDACollectionFromHead.StorageLocation = _
                                           _iItemLocColl.StorageLocation
                                _newPDACollectionFromHead.DateModified = _
                                       GeneralFunction.GetSQLTime(_objectSpace.Session)
                                _newPDACollectionForSOH.StorageOutHeader = _actualStorageOutHeader
                                ' Same spreading rule as for numbered products, without copying
                                ' serial or packet numbers.
                                If _iItemLocColl.QTT >= _qtttoStorageOutLocation Then
                                    _newPDACollectionFromHead.QTT = _qtttoStorageOutLocation
                                    _iItemLocColl.QTT -= _qtttoStorageOutLocation
                                    _qtttoStorageOutLocation = 0
                                Else
                                    _newPDACollectionFromHead.QTT += _iItemLocColl.QTT
                                    _qtttoStorageOutLocation -= _iItemLocColl.QTT
                                    _iItemLocColl.QTT = 0
                                End If
                                If _qtttoStorageOutLocation = 0 Then
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Next
            End If
            ' The collection rows and the reduced location amounts are committed together through
            ' the view's object space.
            _objectSpace.CommitChanges()
        Catch _Ex As Exception
            MsgBox(_Ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
#End Region

End Class

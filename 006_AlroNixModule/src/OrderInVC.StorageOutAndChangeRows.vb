' Adds actions to incoming-order views that reserve stock for order rows as pending storage-out
' rows, reopen an order for editing, add products picked in a finder popup, and bulk-edit selected
' order rows. Reservations move quantity out of StorageComputed.QTTFree into QTTReservedOut and
' out of OrderInRows.QTT_Process into QTT_Storaged_Will. Each reservation links a StorageOutRows
' line to the receipt rows it draws on through StorageOutRowsInRows. The bulk-edit actions depend
' on shared state: the selection-changed handlers fill _selection, the popup setup sets _noselect,
' and the Execute handler reads _selection and clears _noselect.
Imports System
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Xpo.DB
Imports DevExpress.Persistent.BaseImpl

Partial Public Class OrderInVC
    Inherits ViewController

    ''' <summary>
    ''' Reserves the quantities typed into the popup's receipt rows (QTT_Will) against the order row
    ''' selected in the nested OrderInRows list. The whole popup list is validated before anything
    ''' is written. Every change is committed in one step through the view's object space.
    ''' </summary>
    Private Sub aGenerateStorageOutFromOrderInFIFO_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aGenerateStorageOutFromOrderInFIFO.Execute
        Try
            ' An empty popup selection throws here. The Catch below shows the message and skips
            ' CommitChanges.
            If e.PopupWindow.View.SelectedObjects.Count = 0 Then
                Throw New Exception("*Nincs kiválsztva egy betárolási bizonylati sor sem!")
            End If
            '=====================================
            Dim os As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim ooin As OrderInHeader = TryCast(View.SelectedObjects(0), OrderInHeader)
            ' The order row is the first selected item of the nested OrderInRows list editor. If
            ' nothing is selected there, the index access throws and the Catch reports it.
            Dim lpe As ListPropertyEditor = CType(CType(View, DetailView).FindItem("OrderInRows"), ListPropertyEditor)
            Dim row_ii As OrderInRows = TryCast(lpe.ListView.SelectedObjects(0), OrderInRows)
            '----------------------------------
            Dim os_inrows As XPObjectSpace = CType(e.PopupWindow.View.ObjectSpace, XPObjectSpace)
            Dim obj_inrows As StorageOutFromOrderInFIFO_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), StorageOutFromOrderInFIFO_PopUp)
            ' Both loops walk the whole StorageInRows collection of the popup, not only its
            ' selected rows.
            Dim lpe_inrows As ListPropertyEditor = CType(CType(e.PopupWindow.View, DetailView).FindItem("StorageInRows"), ListPropertyEditor)
            '----------------------------------
            Dim qtt_will_sum As Double = 0
            For Each row_io_in As StorageInRows In lpe_inrows.ListView.CollectionSource.Collection
                ' The intents of all receipt rows are summed and checked against the ordered
                ' quantity. With QTT 10, two rows of 8 each fail.
                qtt_will_sum += row_io_in.QTT_Will
                ' The check runs on the running total, so it fails at the first receipt row where
                ' the sum exceeds the ordered quantity. Because this loop ends before any object
                ' is changed, a failure leaves nothing modified.
                If qtt_will_sum > row_ii.QTT Then
                    Throw New Exception(String.Format("A {0}  termék esetében a rendelet mennyiség {1} volt, így ennél többet nem lehet kitárolni!", row_ii.Products.ShortName, row_ii.QTT) & vbCrLf &
                                        String.Format("A kitárolásszándék: {0}", qtt_will_sum) & vbCrLf &
                                        String.Format("Maximálisan kitárolható: {0}", row_ii.QTT))
                End If
            Next
            '=====================================
            Dim outHeader As StorageOutHeader = os.FindObject(Of StorageOutHeader)(CriteriaOperator.Parse("Customers=? AND CustomersFrom=? AND StorageMoveType=? AND IsEditable=?", ooin.Customers, ooin.CustomersFrom, ooin.OrderInParameters.StorageMoveType, True))
            ' An editable issue header with the same customer, sender and move type is reused. A
            ' new header is created only when none is found.
            If outHeader Is Nothing Then
                outHeader = os.CreateObject(Of StorageOutHeader)()
                outHeader.Customers = ooin.Customers
                outHeader.CustomersFrom = ooin.CustomersFrom
                outHeader.StorageMoveType = ooin.OrderInParameters.StorageMoveType
            End If
            For Each row_io_in As StorageInRows In lpe_inrows.ListView.CollectionSource.Collection
                ' The header takes its storage from the first receipt row processed. Later rows do
                ' not change it.
                If outHeader.Storage Is Nothing Then
                    ' The receipt rows belong to the popup's object space, so related objects are
                    ' re-read by key into the view's object space before they are assigned.
                    outHeader.Storage = os.GetObjectByKey(Of Storage)(row_io_in.StorageInHeader.Storage.Oid)
                End If
                ' The lookup includes uncommitted objects (the True argument). A second receipt
                ' row for the same order row therefore adds to the out row created on the first
                ' pass: intents 3 and 4 give one out row with QTT 7.
                Dim row_io_out As StorageOutRows = os.FindObject(Of StorageOutRows)(CriteriaOperator.Parse("OrderInRows=? and StorageOutHeader.IsEditable=True and StorageOutHeader.IsStorno=False and Products=?", row_ii, row_ii.Products), True)
                If row_io_in.QTT_Will > 0 Then
                    Dim io_in As StorageOutRowsInRows = os.CreateObject(Of StorageOutRowsInRows)()
                    ' If no StorageComputed exists for this product and storage, c is Nothing. The
                    ' next line then throws and the Catch stops the run before the commit.
                    Dim c As StorageComputed = os.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?", os.GetObjectByKey(Of Products)(row_io_in.Products.Oid), os.GetObjectByKey(Of Storage)(row_io_in.StorageInHeader.Storage.Oid)))
                    ' The intent moves from free to reserved. QTTFree 20 with intent 3 becomes 17,
                    ' and QTTReservedOut grows by 3.
                    c.QTTFree -= row_io_in.QTT_Will
                    c.QTTReservedOut += row_io_in.QTT_Will
                    If row_io_out Is Nothing Then
                        row_io_out = os.CreateObject(Of StorageOutRows)()
                        row_io_out.StorageOutHeader = outHeader
                        row_io_out.RowIndex = outHeader.StorageOutRows.Count
                        row_io_out.StorageComputed = c
                        row_io_out.OrderInRows = row_ii
                        row_io_out.QTT = row_io_in.QTT_Will
                        row_io_out.Products = os.GetObject(Of Products)(row_io_in.Products)
                    Else
                        row_io_out.QTT += row_io_in.QTT_Will
                    End If
                    ' Each receipt row gets its own link record holding the quantity it
                    ' contributed to the out row.
                    io_in.QTT = row_io_in.QTT_Will
                    io_in.StorageInRows = os.GetObjectByKey(Of StorageInRows)(row_io_in.Oid)
                    io_in.StorageOutRows = row_io_out
                    io_in.RowIndex = 0

                    ' The order row's pending quantity moves from QTT_Process to
                    ' QTT_Storaged_Will.
                    row_ii.QTT_Storaged_Will += row_io_in.QTT_Will
                    row_ii.QTT_Process -= row_io_in.QTT_Will
                    row_io_in.QTT_Out_Will += row_io_in.QTT_Will
                    ' Resetting the intent to zero keeps the same quantity from being reserved
                    ' twice if the action runs again on the same popup.
                    row_io_in.QTT_Will = 0
                Else
                    ' A row whose intent is zero or negative gets only a warning. The loop
                    ' continues with the next row.
                    MsgBox(String.Format("A {0} termék sorában a szándék mező nulla volt!", row_io_in.Products.ShortName), vbOKOnly, "Figyelem!")
                End If
            Next
            '=====================================
            os.CommitChanges()
        Catch ex As Exception
            ' Validation errors and runtime failures alike end up here as a message box, and
            ' nothing is committed.
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Fills pending issue rows from the storage chosen in the popup, drawing on receipt rows
    ''' oldest first. All work happens in a separate object space, os_sd, under a type-wide lock on
    ''' StorageComputed. At the end it commits once and refreshes the view.
    ''' </summary>
    Private Sub aGenerateStorageOutFromOrderIn_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aGenerateStorageOutFromOrderIn.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        'VÁLTOZÓK
        '----------------------
        Dim os_sd As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        ' This unit of work is used only to take and release the lock. It shares the data layer of
        ' os_sd.
        Dim uow As New UnitOfWork(os_sd.Session.DataLayer)
        Dim user As User = os_sd.GetObject(TryCast(DevExpress.ExpressApp.SecuritySystem.CurrentUser, User))
        ' The order header is re-read by key into os_sd, so its rows change there and reach the
        ' view only through the refresh at the end.
        Dim myobj As OrderInHeader = os_sd.GetObjectByKey(Of OrderInHeader)(TryCast(View.SelectedObjects(0), OrderInHeader).Oid)
        '-----------------------
        Dim row_ii As OrderInRows
        Dim row_ii_prev As OrderInRows
        Dim row_ios As XPCollection(Of OrderInRows)
        Dim row_oi_in As StorageInRows
        Dim row_oi_ins As XPCollection(Of StorageInRows)
        Dim row_io_out As StorageOutRows
        Dim row_io_outs As XPCollection(Of StorageOutRows) = Nothing
        Dim row_io_out_search As StorageOutRows
        Dim row_io_out_searchxpcol As XPCollection(Of StorageOutRows)
        Dim row_io_out_searchx As StorageOutRows
        Dim outHeader As StorageOutHeader = Nothing
        Dim row_st As Storage = os_sd.GetObjectByKey(Of Storage)(TryCast(e.PopupWindow.View.SelectedObjects(0), Storage).Oid)
        Dim i_ii_process As Double = 0 'mennyit tárolok ki egy sorra
        Dim i_inrows_szabad As Double = 0 'mennyi volt szabad egy sorra
        Dim row_io_in As StorageOutRowsInRows 'segéd
        Dim is_exists_outrows As Boolean = False 'megvizsgáljuk hogy a rendelésben szereplő készletelemre létezik-e már kimenő sor
        Dim row_computed As StorageComputed
        Dim reservedold As Double = 0 'a régi foglalás, hogy beállítjuk az újat a helyére
        Dim reservedcalc As Double = 0 'új foglalás
        ' This exit sits outside the Try block, so both disposable objects are released by hand
        ' here.
        If row_st Is Nothing Then
            uow.Dispose()
            os_sd.Dispose()
            Exit Sub
        End If
        '-----------------------
        Dim lck As LockingObject
        Dim em, et As String
        Try
            ' The lock is taken on the StorageComputed type with key "-". When it is held
            ' elsewhere, the lock record is found by the type name followed by two dashes, and its
            ' holder's name and creation time are shown.
            If LockingModule.LockObject(uow, GetType(StorageComputed), "-", user) = False Then
                lck = os_sd.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name & "--"))
                em = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking")
                et = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError")
                MsgBox(String.Format(em, CType(lck.User, Person).FullName, lck.ObjectCreated), vbInformation, et)
                ' Exiting inside the Try block still runs Finally, so UnLockObject is called on
                ' this path as well.
                Exit Sub
            End If
            '-----------------------
            For Each row_ii In myobj.OrderInRows
                ' Only order rows with quantity still waiting to be processed are handled.
                If row_ii.QTT_Process > 0 Then
                    '-----------------------
                    row_computed = os_sd.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? and Products=?", row_st, row_ii.Products), True)
                    '-----------------------
                    If Not row_computed Is Nothing Then
                        ' A row is handled only when the storage has enough free stock for the
                        ' whole waiting quantity. Free 5 against a need of 8 leaves the row
                        ' untouched, with no message.
                        If (row_computed.QTTFree >= row_ii.QTT_Process) Then
                            '-----------------------
                            row_oi_ins = New XPCollection(Of StorageInRows)(DevExpress.Xpo.PersistentCriteriaEvaluationBehavior.InTransaction, os_sd.Session, CriteriaOperator.Parse("StorageInHeader.Storage=? and StorageInHeader.IsEditable=False and StorageInHeader.IsStorno=False and Products=?", row_st, row_ii.Products))
                            ' Closed, non-cancelled receipts of this storage and product are
                            ' sorted by header creation date, oldest first. The in-transaction
                            ' evaluation also sees changes not yet committed in os_sd.
                            row_oi_ins.Sorting.Add(New SortProperty("StorageInHeader.CreateDate", SortingDirection.Ascending))
                            '-----------------------
                            row_io_out = os_sd.FindObject(Of StorageOutRows)(CriteriaOperator.Parse("OrderInRows=? and StorageOutHeader.IsEditable=True and StorageOutHeader.IsStorno=False and Products=?", row_ii, row_ii.Products), True)
                            '-----------------------
                            If Not row_io_out Is Nothing Then
                            Else
                                ' A new out row is made only when the order row has no editable,
                                ' non-cancelled out row yet.
                                row_io_out = os_sd.CreateObject(Of StorageOutRows)()
                                row_io_out.OrderInRows = row_ii
                                row_io_out.Products = row_ii.Products
                                ' The sibling rows of the same order are searched so that a new
                                ' out row joins an issue header already used by the order. A fresh
                                ' header is created only when none exists.
                                row_ios = New XPCollection(Of OrderInRows)(DevExpress.Xpo.PersistentCriteriaEvaluationBehavior.InTransaction, os_sd.Session, CriteriaOperator.Parse("OrderInHeader.Oid=?", row_ii.OrderInHeader.Oid))
                                '-----------------------
                                For Each row_ii_prev In row_ios
                                    row_io_out_searchx = os_sd.FindObject(Of StorageOutRows)(CriteriaOperator.Parse("OrderInRows=? and StorageOutHeader.IsEditable=True and StorageOutHeader.IsStorno=False", row_ii_prev), True)
                                    If Not row_io_out_searchx Is Nothing Then
                                        outHeader = row_io_out_searchx.StorageOutHeader
                                        is_exists_outrows = True
                                        Exit For
                                    End If
                                Next
                                If is_exists_outrows = False Then
                                    outHeader = os_sd.CreateObject(Of StorageOutHeader)()
                                    outHeader.StorageMoveType = row_ii.OrderInHeader.OrderInParameters.StorageMoveType
                                    outHeader.Storage = row_st
                                    outHeader.CustomersFrom = row_st.CustomersFrom
                                    outHeader.Customers = row_ii.OrderInHeader.Customers
                                End If
                                row_io_out.StorageOutHeader = outHeader
                            End If
                            '-----------------------
                            i_ii_process = row_ii.QTT_Process
                            For Each row_oi_in In row_oi_ins
                                ' The free amount of a receipt row is its quantity minus what has
                                ' already been issued and what is already reserved for issue.
                                i_inrows_szabad = row_oi_in.QTT - row_oi_in.QTT_Out - row_oi_in.QTT_Out_Will
                                ' If a receipt row cannot cover the rest, all of its free amount
                                ' is taken and the loop goes on. Otherwise only the rest is taken
                                ' and the loop stops. Needing 8 from rows with 5 and 10 free takes
                                ' 5, then 3, then exits.
                                If i_inrows_szabad <= i_ii_process Then
                                    row_oi_in.QTT_Out_Will += i_inrows_szabad
                                    row_io_out.QTT_Will += i_inrows_szabad
                                    i_ii_process -= i_inrows_szabad
                                    ' The link for this receipt row and out row pair is found even
                                    ' if it is uncommitted, so repeated allocations add to one
                                    ' link.
                                    row_io_in = os_sd.FindObject(Of StorageOutRowsInRows)(CriteriaOperator.Parse("StorageInRows=? and StorageOutRows=?", row_oi_in, row_io_out), True)
                                    If Not row_io_in Is Nothing Then
                                        row_io_in.QTT += i_inrows_szabad
                                    Else
                                        row_io_in = os_sd.CreateObject(Of StorageOutRowsInRows)()
                                        row_io_in.StorageInRows = row_oi_in
                                        row_io_in.StorageOutRows = row_io_out
                                        row_io_in.QTT = i_inrows_szabad
                                    End If
                                Else
                                    row_oi_in.QTT_Out_Will += i_ii_process
                                    row_io_out.QTT_Will += i_ii_process
                                    row_io_in = os_sd.FindObject(Of StorageOutRowsInRows)(CriteriaOperator.Parse("StorageInRows=? and StorageOutRows=?", row_oi_in, row_io_out), True)
                                    If Not row_io_in Is Nothing Then
                                        row_io_in.QTT += i_ii_process
                                    Else
                                        row_io_in = os_sd.CreateObject(Of StorageOutRowsInRows)()
                                        row_io_in.StorageInRows = row_oi_in
                                        row_io_in.StorageOutRows = row_io_out
                                        row_io_in.QTT = i_ii_process
                                    End If
                                    Exit For
                                End If
                            Next
                            ' The order row's entire waiting quantity is moved to
                            ' QTT_Storaged_Will, whatever the loop above allocated.
                            row_ii.QTT_Storaged_Will += row_ii.QTT_Process
                            row_ii.QTT_Process = 0
                            '=================================================== A kitárolható bizonylati sor értékeinek az újbóli kiszámítása
                            '- Bekérjük, hogy milyen foglalás volt eddig a StorageComputed-nál arra az indexre
                            row_computed = os_sd.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? and Products=?", row_st, row_ii.Products), True)
                            ' The old reservation is kept so that only the difference is taken
                            ' from the free quantity below.
                            reservedold = row_computed.QTTReservedOut
                            '- Bekérjük az éppen aktuális foglalást amennyit az újabb kitárolási sor beállított.
                            row_io_out_searchxpcol = New XPCollection(Of StorageOutRows)(DevExpress.Xpo.PersistentCriteriaEvaluationBehavior.InTransaction, os_sd.Session, CriteriaOperator.Parse("QTT_Will>0 and StorageOutHeader.Storage=? and Products=?", row_st, row_ii.Products))
                            reservedcalc = 0
                            ' The new reservation is the sum of pending QTT_Will over out rows of
                            ' this storage and product, including the row just changed. With an
                            ' old reservation of 4 and a new sum of 10, QTTFree falls by 6 and
                            ' QTTReservedOut becomes 10.
                            For Each row_io_out_search In row_io_out_searchxpcol
                                reservedcalc += row_io_out_search.QTT_Will
                            Next
                            '---   hogy foglalatlanul 1200-ból mennyi marad
                            row_computed.QTTFree -= (reservedcalc - reservedold)
                            '--------------------------------------------------- foglalás átállítása
                            row_computed.QTTReservedOut = reservedcalc
                            '==================================================================
                        End If
                    End If
                End If
            Next
            ' All order rows of the header are committed together. An exception in any row leaves
            ' os_sd uncommitted.
            os_sd.CommitChanges()
            Dim viewRefreshController As RefreshController = Frame.GetController(Of RefreshController)()
            ' Refreshing makes the view's own object space reload the data changed through os_sd.
            viewRefreshController.RefreshAction.DoExecute()
        Catch ex As Exception
            ' The message is rethrown after Finally has released the lock and disposed both
            ' objects.
            Throw New Exception(ex.Message)
        Finally
            LockingModule.UnLockObject(uow, GetType(StorageComputed), "-", user)
            uow.Dispose()
            os_sd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Marks the selected order header as editable again and commits immediately. Nothing happens
    ''' if the selection is not an OrderInHeader.
    ''' </summary>
    Private Sub aBackToEdit_OrderInHeader_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBackToEdit_OrderInHeader.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim myobj As OrderInHeader = TryCast(View.SelectedObjects(0), OrderInHeader)
        If Not myobj Is Nothing Then
            myobj.IsEditable = True
            os.CommitChanges()
            View.Refresh()
        End If
    End Sub

    Private Sub OrderInHeader_ListView_Editable_DeleteAction_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

    End Sub

    Private Sub aProductFinder_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aProductFinder.CustomizePopupWindowParams
        ' The finder object lives in its own object space. Its MasterKey ties it to the selected
        ' header's Oid.
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim obj As ProductFinder = os.CreateObject(Of ProductFinder)()
        obj.MasterKey = View.SelectedObjects(0).Oid
        e.View = Application.CreateDetailView(os, "ProductFinder_DetailView", False, obj)
    End Sub

    ''' <summary>
    ''' For each ProductSelected row keyed to this header, the header's row_Products and row_QTT are
    ''' set and then the aToTable_OrderIn action is run once. The used selections are then deleted
    ''' and committed.
    ''' </summary>
    Private Sub aProductFinder_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aProductFinder.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim myobj As OrderInHeader = TryCast(View.SelectedObjects(0), OrderInHeader)
        Dim xpcol As XPCollection(Of ProductSelected) = New XPCollection(Of ProductSelected)(os.Session, CriteriaOperator.Parse("MasterKey=?", myobj.Oid))
        If xpcol.Count > 0 Then
            For Each h As ProductSelected In xpcol
                myobj = TryCast(View.SelectedObjects(0), OrderInHeader)
                ' The ProductSelect entry is matched by the product's Oid, because the
                ' ProductSelected row comes from a query on the session rather than from the same
                ' object.
                myobj.row_Products = os.FindObject(Of ProductSelect)(CriteriaOperator.Parse("Products.Oid=?", h.Products.Oid))
                myobj.row_QTT = h.QTT
                Frame.GetController(Of OrderInVC)().aToTable_OrderIn.DoExecute()
            Next
            ' The selections are queried again before they are deleted, then removed in one
            ' commit.
            xpcol = New XPCollection(Of ProductSelected)(os.Session, CriteriaOperator.Parse("MasterKey=?", myobj.Oid))
            os.Delete(xpcol)
            os.CommitChanges()
        End If
    End Sub

    ''' <summary>
    ''' Seeds the bulk-change popup with the first selected row's groups, quality option and
    ''' description, and sets the final price percent to zero. With nothing selected it raises a
    ''' user-facing error and shows no popup.
    ''' </summary>
    Private Sub aOrderIn_ChangeRows_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aOrderIn_ChangeRows.CustomizePopupWindowParams
        _noselect = True
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim num As OrderInRows_ChangeGroup = os.CreateObject(Of OrderInRows_ChangeGroup)()
        If View.SelectedObjects.Count > 0 Then
            Dim obj As OrderInRows = TryCast(View.SelectedObjects(0), OrderInRows)
            num.RowGroup1 = os.GetObject(Of String)(obj.RowGroup1)
            num.RowGroup2 = os.GetObject(Of String)(obj.RowGroup2)
            num.QualityOption = os.GetObject(Of QualityOption)(obj.QualityOption)
            num.FinalPricePercent = 0
            num.Description = os.GetObject(Of String)(obj.Description)
            e.View = Application.CreateDetailView(os, "OrderInRows_ChangeGroup_DetailView", False, num)
        Else
            Throw New UserFriendlyException("Nincs kijelölt elem!")
        End If
    End Sub

    ''' <summary>
    ''' Applies each field whose Change_ flag is ticked to every row in _selection, which the
    ''' selection-changed handlers keep filled. Everything is committed once at the end, after which
    ''' _noselect is cleared.
    ''' </summary>
    Private Sub aOrderIn_ChangeRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aOrderIn_ChangeRows.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim obj As OrderInRows_ChangeGroup = TryCast(e.PopupWindow.View.SelectedObjects(0), OrderInRows_ChangeGroup)
        If obj.Change_Description Then
            Dim rows As OrderInRows
            For Each objs In _selection
                rows = objs
                rows.Description = obj.Description
                rows.Save()
            Next
        End If
        If obj.Change_FinalPricePercent Then
            Dim rows As OrderInRows
            For Each objs In _selection
                rows = objs
            Next
        End If
        If obj.Change_QualityOption Then
            Dim rows As OrderInRows
            For Each objs In _selection
                rows = objs
                ' The popup object lives in another object space, so the quality option is re-read
                ' by key. A cleared popup value clears the field on every row.
                rows.QualityOption = If(obj.QualityOption Is Nothing, Nothing, os.GetObjectByKey(Of QualityOption)(obj.QualityOption.Oid))
                rows.Save()
            Next
        End If
        If obj.Change_RowGroup1 Then
            Dim rows As OrderInRows
            For Each objs In _selection
                rows = objs
                rows.RowGroup1 = obj.RowGroup1
                rows.Save()
            Next
        End If
        If obj.Change_RowGroup2 Then
            Dim rows As OrderInRows
            For Each objs In _selection
                rows = objs
                rows.RowGroup2 = obj.RowGroup2
                rows.Save()
            Next
        End If
        If obj.Change_DiscountPercent Then
            Dim rows As OrderInRows
            For Each objs In _selection
                rows = objs
                ' The discount is taken from each row's own list price. A list price of 2000 with
                ' 15 percent gives a discount price of 300, in HUF and DEV alike.
                rows.DiscountPriceHUF = rows.ListPriceHUF * (obj.DiscountPercent / 100)
                rows.DiscountPriceDEV = rows.ListPriceDEV * (obj.DiscountPercent / 100)
            Next
        End If
        os.CommitChanges()
        _noselect = False
    End Sub

    ''' <summary>
    ''' Rebuilds _selection from the current view selection. An empty selection leaves the previous
    ''' list unchanged.
    ''' </summary>
    Private Sub OrderInHeader_OrderInRows_ListView_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If View Is Nothing Then
            Exit Sub
        End If
        If View.SelectedObjects.Count > 0 Then
            _selection.Clear()
            Dim res As OrderInRows
            For Each objs In View.SelectedObjects
                res = CType(objs, OrderInRows)
                _selection.Add(res)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Uses the same shared _selection list as the OrderInRows handler, so the list holds whatever
    ''' this view selected last.
    ''' </summary>
    Private Sub OrderInHeader_OrderInRowsOther_ListView_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If View Is Nothing Then
            Exit Sub
        End If
        If View.SelectedObjects.Count > 0 Then
            _selection.Clear()
            Dim res As OrderInRowsOther
            For Each objs In View.SelectedObjects
                res = CType(objs, OrderInRowsOther)
                _selection.Add(res)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Works like the OrderInRows variant, and also copies VAT, units and short name from the first
    ''' selected row into the popup object.
    ''' </summary>
    Private Sub aOrderInOther_ChangeRows_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aOrderInOther_ChangeRows.CustomizePopupWindowParams
        _noselect = True
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim num As OrderInRowsOther_ChangeGroup = os.CreateObject(Of OrderInRowsOther_ChangeGroup)()
        If View.SelectedObjects.Count > 0 Then
            Dim obj As OrderInRowsOther = TryCast(View.SelectedObjects(0), OrderInRowsOther)
            num.VAT = os.GetObject(Of VAT)(obj.VAT)
            num.Units = os.GetObject(Of Units)(obj.Units)
            num.RowGroup1 = os.GetObject(Of String)(obj.RowGroup1)
            num.RowGroup2 = os.GetObject(Of String)(obj.RowGroup2)
            num.QualityOption = os.GetObject(Of QualityOption)(obj.QualityOption)
            num.FinalPricePercent = 0
            num.ShortName = os.GetObject(Of String)(obj.ShortName)
            num.Description = os.GetObject(Of String)(obj.Description)
            e.View = Application.CreateDetailView(os, "OrderInRowsOther_ChangeGroup_DetailView", False, num)
        Else
            Throw New UserFriendlyException("Nincs kijelölt elem!")
        End If
    End Sub
End Class

' Runs a recipe as one stock transaction, in one of two directions: aRecipeExecutionFrom issues
' the recipe's RecipeFrom lines from stock and receives its RecipeTo lines, and aRecipeExecutionTo
' issues the RecipeTo lines and receives the RecipeFrom lines. Each action first shows a popup,
' built by its CustomizePopupWindowParams handler, that sets needed quantity against free stock
' and sets the shared _VaildData flag. The Execute handler refuses to run while that flag is
' False. Otherwise it locks StorageComputed, builds issue documents that draw on the oldest
' finalized receipts, builds receipt documents, commits the view's object space once, previews a
' report per document and then releases the lock. While active, the controller also turns off
' link/unlink and cloning on the two recipe line list views.
Imports System.Windows.Forms
Imports DevExpress.XtraReports.UI
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Data
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Localization
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.ExpressApp.CloneObject
''' <summary>
''' A ViewController for RecipeExecutionSimple views. Every handler reads the record to act on from
''' View.SelectedObjects(0), so the first selected object is the one executed.
''' </summary>
Public Class RecipeExecutionSimpleVC
    Inherits ViewController
    ''' <summary>
    ''' Holds the popup rows built the last time the From popup was prepared. It is cleared at the
    ''' start of each preparation, so rows never pile up across popups.
    ''' </summary>
    Private _RecipeExecutionFrom_Collection As ArrayList = New ArrayList
    ''' <summary>
    ''' The same as the From list, but filled by the To popup preparation.
    ''' </summary>
    Private _RecipeExecutionTo_Collection As ArrayList = New ArrayList
    ''' <summary>
    ''' Set by each popup as it is prepared, cleared on any missing or short line, and checked by both execute handlers.
    ''' </summary>
    Private _VaildData As Boolean = True


    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' RegisterActions runs after InitializeComponent so that the actions created there are
        ' handed to the framework.
        RegisterActions(components)
    End Sub

    ' Override this method to perform a custom action when the View is activated.
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' On the two recipe line list views, link/unlink and clone are switched off by setting an
        ' Active item to False. OnDeactivated sets the same item back to True.
        If View.Id = "RecipeTo_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
        If View.Id = "RecipeFrom_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
    End Sub

    ' Override this method to perform a custom action when the Views changes.
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
        ' This reverses what OnActivated did for the same two view ids, so the
        ' LinkUnlinkController and CloneObjectViewController become active again for other views
        ' in the frame.
        If View.Id = "RecipeTo_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "RecipeFrom_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
    End Sub

    ''' <summary>
    ''' Builds the From popup, with one row per RecipeFrom line of the selected execution's recipe.
    ''' Each row gets its matching StorageComputed record, the needed quantity and the shortfall.
    ''' The rows live in a fresh object space, so the popup never touches the view's own object
    ''' space.
    ''' </summary>
    Private Sub aRecipeExecutionFrom_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aRecipeExecutionFrom.CustomizePopupWindowParams
        'ObjectSpace
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        'CurrentObject
        Dim _CurrentObject As RecipeExecutionSimple = TryCast(View.SelectedObjects(0), RecipeExecutionSimple)
        'CollectionSource
        Dim _CollectionSource As CollectionSource = New CollectionSource(_ObjectSpace, GetType(RecipeExecutionSimplePopupFrom))
        ' Resetting the flag here means only this latest preparation decides whether Execute may
        ' run. If the To popup was prepared after this one, it overwrites the result.
        _RecipeExecutionFrom_Collection.Clear()
        _VaildData = True
        ' Each RecipeFrom line is an ingredient that aRecipeExecutionFrom_Execute will issue from
        ' its Storage, so its free stock is checked here.
        For Each _RecipeFrom As RecipeFrom In _CurrentObject.Recipe.RecipeFrom
            Dim _RecipeExecutionSimplePopupFrom As RecipeExecutionSimplePopupFrom = _ObjectSpace.CreateObject(Of RecipeExecutionSimplePopupFrom)()
            _RecipeExecutionSimplePopupFrom.RecipeFrom = _ObjectSpace.GetObject(Of RecipeFrom)(_RecipeFrom)
            ' The product and the storage are brought into the popup's object space with GetObject
            ' before the criteria are evaluated, so the lookup compares objects from the same
            ' session.
            _RecipeExecutionSimplePopupFrom.StorageComputed = _ObjectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? And Storage=?", _ObjectSpace.GetObject(Of Products)(_RecipeFrom.Products), _ObjectSpace.GetObject(Of Storage)(_RecipeFrom.Storage)))
            ' A line with no stock record for its product and storage pair blocks execution. Such
            ' a line is not added to the popup list, so the user sees only the lines that have a
            ' stock record.
            If _RecipeExecutionSimplePopupFrom.StorageComputed Is Nothing Then
                _VaildData = False
            Else
                ' QTTNeed is the execution quantity times the line quantity. For example,
                ' execution QTT 3 and line QTT 2.5 give a need of 7.5. With QTTFree 6,
                ' QTTDifferent is -1.5, which is below zero, so _VaildData becomes False.
                _RecipeExecutionSimplePopupFrom.QTTNeed = _CurrentObject.QTT * _RecipeFrom.QTT
                _RecipeExecutionSimplePopupFrom.QTTDifferent = _RecipeExecutionSimplePopupFrom.StorageComputed.QTTFree - _RecipeExecutionSimplePopupFrom.QTTNeed
                If _RecipeExecutionSimplePopupFrom.QTTDifferent < 0 Then
                    _VaildData = False
                End If
                _RecipeExecutionFrom_Collection.Add(_RecipeExecutionSimplePopupFrom)
                _CollectionSource.Add(_RecipeExecutionSimplePopupFrom)
            End If
        Next

        ' The popup list view is built over the in-memory CollectionSource, so it shows exactly
        ' the rows added above. The last argument passes False as the root flag.
        e.View = Application.CreateListView("RecipeExecutionSimplePopupFrom_ListView", _CollectionSource, False)
    End Sub

    ''' <summary>
    ''' Executes the recipe forward. It issues every RecipeFrom line from its storage, drawing on
    ''' receipts oldest first, and then receives every RecipeTo line into its storage. All document
    ''' changes go into the view's object space and are committed together once the issue and
    ''' receipt stages are finished.
    ''' </summary>
    Private Sub aRecipeExecutionFrom_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aRecipeExecutionFrom.Execute
        'ObjectSpace
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        ' Documents are created in the view's own object space, _CurrentObjectSpace, so they share
        ' a session with the selected execution. _ObjectSpace is a separate space used only for
        ' the user, the lock lookup and the report lookups.
        Dim _CurrentObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _UnitOfWork As UnitOfWork = New UnitOfWork(_ObjectSpace.Session.DataLayer)
        ' The user is loaded into _ObjectSpace for the lock calls. The same user object is passed
        ' to LockObject and to UnLockObject.
        Dim _User As User = _ObjectSpace.GetObject(Of User)(TryCast(SecuritySystem.CurrentUser, User))
        Try
            '---CheckData
            If Not _VaildData Then
                ' This throw is caught by this method's own Catch block, which shows the text in a
                ' message box. The Finally block still calls UnLockObject even though no lock was
                ' taken yet.
                Throw New UserFriendlyException("Nem kivitelezhető a gyártás, mert egy vagy több alapanyag nem áll rendelkezésre!")
            End If
            '---CheckData

            '---Locking
            If Not LockingModule.LockObject(_UnitOfWork, GetType(StorageComputed), "-", _User) Then
                ' When the lock is refused, the LockingObject whose TableName is the
                ' StorageComputed type name followed by "--" is looked up. The user who holds it
                ' and its creation time are then shown in the localized message.
                Dim _LockingObject As LockingObject = _ObjectSpace.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name & "--"))
                Dim _Msg As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking")
                Dim _MsgBoxError As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError")
                MsgBox(String.Format(_Msg, _LockingObject.User.FullName, _LockingObject.ObjectCreated), MsgBoxStyle.Information, _MsgBoxError)
                ' Exit Sub inside the Try still runs the Finally block, so UnLockObject is called
                ' on this path too.
                Exit Sub
            End If
            '---Locking
            'CurrentObject
            Dim _CurrentObject As RecipeExecutionSimple = TryCast(View.SelectedObjects(0), RecipeExecutionSimple)
            '----Storage Out
            Dim _StorageOutHeader_Collection As ArrayList = New ArrayList
            '----Create StorageOutHeader
            For Each _RecipeFrom As RecipeFrom In _CurrentObject.Recipe.RecipeFrom
                ' Headers are grouped by storage. The first RecipeFrom line always opens a header,
                ' and each later line opens a new one only when no header yet has its Storage.Oid.
                If _StorageOutHeader_Collection.Count = 0 Then
                    Dim _StorageOutHeader As New StorageOutHeader(_CurrentObjectSpace.Session)
                    With _StorageOutHeader
                        .Storage = _CurrentObjectSpace.GetObjectByKey(Of Storage)(_RecipeFrom.Storage.Oid)
                        .CustomersFrom = _CurrentObjectSpace.GetObjectByKey(Of CustomersFrom)(_CurrentObject.CustomersFrom.Oid)
                        .RecipeExecutionSimple = _CurrentObject
                        .Customers = _CurrentObjectSpace.GetObjectByKey(Of Customers)(.Storage.CustomersFrom.Oid)
                        .StorageMoveType = _CurrentObjectSpace.GetObject(Of StorageMoveType)(_CurrentObject.RecipeExecutionSimpleType.StorageMoveType)
                    End With
                    _StorageOutHeader_Collection.Add(_StorageOutHeader)
                Else
                    For Each _item As StorageOutHeader In _StorageOutHeader_Collection
                        Dim _Exist As Boolean = False
                        ' _Exist becomes True when none of the headers built so far has this
                        ' line's storage. For example, lines in storages A, B, A give two headers,
                        ' one for A and one for B.
                        If Not _StorageOutHeader_Collection.Cast(Of StorageOutHeader)().Any(Function(h) h.Storage.Oid = _RecipeFrom.Storage.Oid) Then
                            _Exist = True
                        End If
                        If _Exist Then
                            Dim _StorageOutHeader As New StorageOutHeader(_CurrentObjectSpace.Session)
                            With _StorageOutHeader
                                .Storage = _CurrentObjectSpace.GetObjectByKey(Of Storage)(_RecipeFrom.Storage.Oid)
                                .CustomersFrom = _CurrentObjectSpace.GetObjectByKey(Of CustomersFrom)(_CurrentObject.CustomersFrom.Oid)
                                .RecipeExecutionSimple = _CurrentObject
                                .Customers = _CurrentObjectSpace.GetObjectByKey(Of Customers)(.Storage.CustomersFrom.Oid)
                                .StorageMoveType = _CurrentObjectSpace.GetObject(Of StorageMoveType)(_CurrentObject.RecipeExecutionSimpleType.StorageMoveType)
                            End With
                            _StorageOutHeader_Collection.Add(_StorageOutHeader)
                        End If
                        ' The inner loop always stops after its first pass. The Any check above
                        ' already scans the whole collection, so one pass is enough to decide.
                        Exit For
                    Next
                End If
            Next
            '----Create StorageOutRows
            For Each _StorageOutHeader As StorageOutHeader In _StorageOutHeader_Collection
                ' For each header, every RecipeFrom line in the same storage becomes a
                ' StorageOutRows. Two lines for the same product therefore give two separate rows.
                For Each _RecipeFrom As RecipeFrom In _CurrentObject.Recipe.RecipeFrom
                    If _RecipeFrom.Storage.Oid = _StorageOutHeader.Storage.Oid Then
                        '----StorageOutRows
                        Dim _StorageOutRows As StorageOutRows = New StorageOutRows(_CurrentObjectSpace.Session)
                        With _StorageOutRows
                            .StorageOutHeader = _StorageOutHeader
                            ' RowIndex is taken from the header's StorageOutRows count, read after
                            ' the header has been assigned to the row.
                            .RowIndex = _StorageOutHeader.StorageOutRows.Count
                            .Products = _CurrentObjectSpace.GetObjectByKey(Of Products)(_RecipeFrom.Products.Oid)
                        End With
                        '---- QTT_Free 
                        Dim _StorageInRows_Collection As XPCollection(Of StorageInRows) = New XPCollection(Of StorageInRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _CurrentObjectSpace.Session, CriteriaOperator.Parse("StorageInHeader.Storage=? and StorageInHeader.IsEditable=False and StorageInHeader.IsStorno=False and Products=?", _StorageOutHeader.Storage, _CurrentObjectSpace.GetObjectByKey(Of Products)(_RecipeFrom.Products.Oid)))
                        ' Only receipts that are closed (IsEditable False) and not reversed
                        ' (IsStorno False) are candidates. They come in this storage and product,
                        ' sorted by header CreateDate ascending, so the oldest stock is consumed
                        ' first.
                        _StorageInRows_Collection.Sorting.Add(New SortProperty("StorageInHeader.CreateDate", DevExpress.Xpo.DB.SortingDirection.Ascending))
                        ' The quantity still to be covered is the line quantity times the
                        ' execution quantity. Each receipt it draws on reduces it.
                        Dim _QTT_Remain As Double = _RecipeFrom.QTT * _CurrentObject.QTT
                        For Each _StorageInRows As StorageInRows In _StorageInRows_Collection
                            ' A receipt's free amount is its quantity minus what it has already
                            ' issued (QTT_Out) and minus what is reserved against it
                            ' (QTT_Out_Will). Receipts with nothing free are skipped.
                            Dim _QTT_Free As Double = _StorageInRows.QTT - _StorageInRows.QTT_Out - _StorageInRows.QTT_Out_Will
                            If _QTT_Free > 0 Then
                                ' This takes the whole free amount when it is less than what
                                ' remains, and otherwise takes just the remainder and stops. For
                                ' example, a need of 10 against receipts with 4, 3 and 8 free
                                ' takes 4, then 3, then 3 of the 8. If the receipts hold less than
                                ' the need, the loop ends with the row's QTT_Will below the need.
                                If _QTT_Free < _QTT_Remain Then
                                    _StorageInRows.QTT_Out_Will = _StorageInRows.QTT_Out_Will + _QTT_Free
                                    _StorageOutRows.QTT_Will = _StorageOutRows.QTT_Will + _QTT_Free
                                    _QTT_Remain = _QTT_Remain - _QTT_Free
                                    '----StorageOutRowsInRows
                                    Dim _StorageOutRowsInRows As StorageOutRowsInRows = _CurrentObjectSpace.FindObject(Of StorageOutRowsInRows)(CriteriaOperator.Parse("StorageInRows=? and StorageOutRows=?", _StorageInRows, _StorageOutRows), True)
                                    ' The search includes objects not yet committed, because of
                                    ' the True argument, so a link already created in this run for
                                    ' the same receipt and row is increased instead of duplicated.
                                    If _StorageOutRowsInRows IsNot Nothing Then
                                        _StorageOutRowsInRows.QTT = _StorageOutRowsInRows.QTT + _QTT_Free
                                    Else ' New
                                        _StorageOutRowsInRows = New StorageOutRowsInRows(_CurrentObjectSpace.Session)
                                        _StorageOutRowsInRows.StorageInRows = _StorageInRows
                                        _StorageOutRowsInRows.StorageOutRows = _StorageOutRows
                                        _StorageOutRowsInRows.QTT = _QTT_Free
                                    End If
                                    '----StorageOutRowsInRows
                                Else
                                    ' The remainder fits in this receipt, so all of it is reserved
                                    ' here and the loop stops. Equal amounts also land in this
                                    ' branch, which leaves the receipt with nothing free.
                                    _StorageInRows.QTT_Out_Will = _StorageInRows.QTT_Out_Will + _QTT_Remain
                                    _StorageOutRows.QTT_Will = _StorageOutRows.QTT_Will + _QTT_Remain
                                    '----StorageOutRowsInRows
                                    Dim _StorageOutRowsInRows As StorageOutRowsInRows = _CurrentObjectSpace.FindObject(Of StorageOutRowsInRows)(CriteriaOperator.Parse("StorageInRows=? and StorageOutRows=?", _StorageInRows, _StorageOutRows), True)
                                    If _StorageOutRowsInRows IsNot Nothing Then
                                        _StorageOutRowsInRows.QTT = _StorageOutRowsInRows.QTT + _QTT_Remain
                                    Else ' New
                                        _StorageOutRowsInRows = New StorageOutRowsInRows(_CurrentObjectSpace.Session)
                                        _StorageOutRowsInRows.StorageInRows = _StorageInRows
                                        _StorageOutRowsInRows.StorageOutRows = _StorageOutRows
                                        _StorageOutRowsInRows.QTT = _QTT_Remain
                                    End If
                                    '----StorageOutRowsInRows
                                    Exit For
                                End If
                            End If
                        Next
                        '----StorageComputed
                        Dim _StorageComputed As StorageComputed = _CurrentObjectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? and Products=?", _StorageOutHeader.Storage, _CurrentObjectSpace.GetObjectByKey(Of Products)(_RecipeFrom.Products.Oid)), True)
                        ' The previous reserved total is remembered so that the free quantity can
                        ' be moved by only the change in reservations.
                        Dim _QTTReservedOut As Double = _StorageComputed.QTTReservedOut
                        Dim _QTTRealReservedOut As Double = 0
                        ' With InTransaction, the sum includes the uncommitted row just filled. It
                        ' covers every open issue row with QTT_Will above zero for this storage
                        ' and product.
                        Dim _StorageOutRows_Collection As XPCollection(Of StorageOutRows) = New XPCollection(Of StorageOutRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _CurrentObjectSpace.Session, CriteriaOperator.Parse("QTT_Will>0 and StorageOutHeader.Storage=? and Products=?", _StorageOutHeader.Storage, _CurrentObjectSpace.GetObjectByKey(Of Products)(_RecipeFrom.Products.Oid)))
                        For Each _StorageOutRows_Avaliable As StorageOutRows In _StorageOutRows_Collection
                            _QTTRealReservedOut = _QTTRealReservedOut + _StorageOutRows_Avaliable.QTT_Will
                        Next
                        ' QTTFree drops by the growth in reservations. For example, a reserved
                        ' total of 5 that is recomputed as 12 lowers QTTFree from 20 to 13 and
                        ' stores 12.
                        _StorageComputed.QTTFree = _StorageComputed.QTTFree - (_QTTRealReservedOut - _QTTReservedOut)
                        _StorageComputed.QTTReservedOut = _QTTRealReservedOut
                    End If
                Next
            Next
            '----Clossing 
            For Each _StorageOutHeader As StorageOutHeader In _StorageOutHeader_Collection
                ' The new issue documents are closed at once, turning reservations into actual
                ' issues in the same run.
                _StorageOutHeader.IsEditable = False
                _StorageOutHeader.IsFinalized = True
                For Each _StorageOutRows As StorageOutRows In _StorageOutHeader.StorageOutRows
                    ' This loads the receipt links of this issue row from the session, including
                    ' the uncommitted links created above.
                    Dim _OutRows As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _CurrentObjectSpace.Session, CriteriaOperator.Parse("StorageOutRows=?", _StorageOutRows))
                    For Each _OutRow As StorageOutRowsInRows In _OutRows
                        If _OutRow.QTT > 0 Then
                            Dim _MoveEvents As XPCollection(Of StorageMoveEvents) = New XPCollection(Of StorageMoveEvents)(PersistentCriteriaEvaluationBehavior.InTransaction, _CurrentObjectSpace.Session, CriteriaOperator.Parse("StorageInRows=?", _OutRow.StorageInRows))
                            ' Sorting by ObjectCreated descending makes item 0 the newest move
                            ' event of this receipt row, and its QTT_Free_After becomes the next
                            ' event's starting balance.
                            _MoveEvents.Sorting.Add(New SortProperty("ObjectCreated", DevExpress.Xpo.DB.SortingDirection.Descending))
                            ' The linked quantity moves from reserved to issued on the receipt
                            ' row. The receipt's free amount (QTT minus QTT_Out minus
                            ' QTT_Out_Will) is unchanged by this step.
                            _OutRow.StorageInRows.QTT_Out = _OutRow.StorageInRows.QTT_Out + _OutRow.QTT
                            _OutRow.StorageInRows.QTT_Out_Will = _OutRow.StorageInRows.QTT_Out_Will - _OutRow.QTT
                            Dim _StorageMoveEvents As StorageMoveEvents = New StorageMoveEvents(_CurrentObjectSpace.Session)
                            With _StorageMoveEvents
                                .StorageInRows = _OutRow.StorageInRows
                                .StorageOutRows = _OutRow.StorageOutRows
                                ' If the receipt row has no earlier move events, the starting
                                ' balance is 0.
                                If _MoveEvents.Count > 0 Then
                                    .QTT_Free_Before = _MoveEvents(0).QTT_Free_After
                                Else
                                    .QTT_Free_Before = 0
                                End If
                                .QTT = -1 * _OutRow.QTT
                                ' Issues are recorded as a negative QTT. For example, a starting
                                ' balance of 20 and a link of 6 give QTT -6 and QTT_Free_After 14.
                                .QTT_Free_After = .QTT_Free_Before + .QTT
                                .MoveEventsType = eMoveEventsType.StorageOutFinal
                                .ExecutionDate = _OutRow.StorageOutRows.StorageOutHeader.CreateDate
                            End With
                        End If
                    Next
                    ' The row's reserved quantity becomes its real quantity. The stock record's
                    ' QTTReservedOut drops by the same amount, so with the numbers above, 12 falls
                    ' back to 5. QTTFree is not touched again because it was already lowered when
                    ' the reservation was made.
                    _StorageOutRows.QTT = _StorageOutRows.QTT + _StorageOutRows.QTT_Will
                    Dim _StorageComputed As StorageComputed = _CurrentObjectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?", _StorageOutRows.Products, _StorageOutRows.StorageOutHeader.Storage), True)
                    _StorageComputed.QTTReservedOut = _StorageComputed.QTTReservedOut - _StorageOutRows.QTT_Will
                    _StorageOutRows.QTT_Will = 0
                Next
            Next
            '----Storage In
            Dim _StorageInHeader_Collection As ArrayList = New ArrayList
            '----Create StorageInHeader
            For Each _RecipeTo As RecipeTo In _CurrentObject.Recipe.RecipeTo
                ' Receipt headers are grouped by storage in the same way as the issue headers, but
                ' for the RecipeTo lines, the products this direction produces.
                If _StorageInHeader_Collection.Count = 0 Then
                    Dim _StorageInHeader As New StorageInHeader(_CurrentObjectSpace.Session)
                    With _StorageInHeader
                        .Storage = _CurrentObjectSpace.GetObjectByKey(Of Storage)(_RecipeTo.Storage.Oid)
                        .RecipeExecutionSimple = _CurrentObject
                        ' The receipt header is created already non-editable. It is marked
                        ' non-editable again and finalized in the closing step below.
                        .IsEditable = False
                        .StorageMoveType = _CurrentObjectSpace.GetObject(Of StorageMoveType)(_CurrentObject.RecipeExecutionSimpleType.StorageMoveType)
                    End With
                    _StorageInHeader_Collection.Add(_StorageInHeader)
                Else
                    For Each _item As StorageInHeader In _StorageInHeader_Collection
                        Dim _Exist As Boolean = False
                        ' _Exist is True when no receipt header yet has this line's storage.
                        If Not _StorageInHeader_Collection.Cast(Of StorageInHeader)().Any(Function(h) h.Storage.Oid = _RecipeTo.Storage.Oid) Then
                            _Exist = True
                        End If
                        If _Exist Then
                            Dim _StorageInHeader As New StorageInHeader(_CurrentObjectSpace.Session)
                            With _StorageInHeader
                                .Storage = _CurrentObjectSpace.GetObjectByKey(Of Storage)(_RecipeTo.Storage.Oid)
                                .RecipeExecutionSimple = _CurrentObject
                                .IsEditable = False
                                .StorageMoveType = _CurrentObjectSpace.GetObject(Of StorageMoveType)(_CurrentObject.RecipeExecutionSimpleType.StorageMoveType)
                            End With
                            _StorageInHeader_Collection.Add(_StorageInHeader)
                            ' Unlike the issue side, the loop exits only after adding a header.
                            ' When the storage is already present, it runs over all headers with
                            ' the same result each time.
                            Exit For
                        End If
                    Next
                End If
            Next
            '----Create StorageInRows
            For Each _RecipeTo As RecipeTo In _CurrentObject.Recipe.RecipeTo
                ' Each RecipeTo line becomes one StorageInRows under the header for its storage.
                For Each _StorageInHeader As StorageInHeader In _StorageInHeader_Collection
                    If _RecipeTo.Storage.Oid = _StorageInHeader.Storage.Oid Then
                        Dim _StorageInRows As StorageInRows = New StorageInRows(_CurrentObjectSpace.Session)
                        '----StorageInRows
                        With _StorageInRows
                            .StorageInHeader = _StorageInHeader
                            .Products = _RecipeTo.Products
                            ' The expected receipt is the line quantity times the execution
                            ' quantity, and the line's ListPriceHUF is recorded as the row's
                            ' average price.
                            .QTT_Will = _RecipeTo.QTT * _CurrentObject.QTT
                            .RowIndex = _StorageInHeader.StorageInRows.Count
                            .AveragePriceInHUF = _RecipeTo.ListPriceHUF
                        End With
                        '----StorageInRows
                        '----StorageComputed
                        Dim _StorageComputed As StorageComputed = _CurrentObjectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?", _RecipeTo.Products, _StorageInHeader.Storage))
                        ' When the storage has no stock record for the product yet, one is created
                        ' that holds only the incoming reservation. Otherwise the reservation is
                        ' added to the existing record.
                        If _StorageComputed Is Nothing Then
                            _StorageComputed = New StorageComputed(_CurrentObjectSpace.Session)
                            With _StorageComputed
                                .Storage = _StorageInHeader.Storage
                                .Products = _RecipeTo.Products
                                .QTTReservedIn = _RecipeTo.QTT * _CurrentObject.QTT
                            End With
                        Else
                            _StorageComputed.QTTReservedIn = _StorageComputed.QTTReservedIn + (_RecipeTo.QTT * _CurrentObject.QTT)
                        End If
                        '----StorageComputed
                    End If
                Next
            Next
            '----Closing
            For Each _StorageInHeader As StorageInHeader In _StorageInHeader_Collection
                ' Closing the receipts turns each row's QTT_Will into its real QTT and moves the
                ' amount from QTTReservedIn to QTTFree on the stock record.
                _StorageInHeader.IsEditable = False
                _StorageInHeader.IsFinalized = True
                For Each _StorageInRows As StorageInRows In _StorageInHeader.StorageInRows
                    '----StorageComputed
                    Dim _StorageComputed As StorageComputed = _CurrentObjectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?", _CurrentObjectSpace.GetObject(Of Products)(_StorageInRows.Products), _CurrentObjectSpace.GetObject(Of Storage)(_StorageInHeader.Storage)))
                    '----StorageMoveEvents
                    Dim _StorageMoveEvents As StorageMoveEvents = New StorageMoveEvents(_CurrentObjectSpace.Session)
                    ' A StorageMoveEvents object is created for every row, and its fields are set
                    ' only when QTT_Will is above zero.
                    If _StorageInRows.QTT_Will > 0 Then
                        _StorageInRows.QTT = _StorageInRows.QTT_Will
                        ' Free stock rises by the received amount, and the incoming reservation
                        ' falls by the same amount.
                        _StorageComputed.QTTFree = _StorageComputed.QTTFree + _StorageInRows.QTT_Will
                        _StorageComputed.QTTReservedIn = _StorageComputed.QTTReservedIn - _StorageInRows.QTT_Will
                        With _StorageMoveEvents
                            .StorageInRows = _CurrentObjectSpace.GetObject(Of StorageInRows)(_StorageInRows)
                            .QTT = _StorageInRows.QTT_Will
                            ' The balances come from the stock record after the increase. For
                            ' example, QTTFree 30 plus a receipt of 5 gives QTT_Free_After 35 and
                            ' QTT_Free_Before 30.
                            .QTT_Free_After = _StorageComputed.QTTFree
                            .QTT_Free_Before = .QTT_Free_After - .QTT
                            .MoveEventsType = eMoveEventsType.StorageInFinal
                            .ExecutionDate = _StorageInRows.StorageInHeader.CreateDate
                        End With
                        ' Zeroing QTT_Will after copying it to QTT marks the row as received.
                        _StorageInRows.QTT_Will = 0
                    End If
                Next
            Next
            ' All documents, links, move events and stock changes of this run are saved in this
            ' single commit. An exception raised anywhere above it skips the commit.
            _CurrentObjectSpace.CommitChanges()
            '---Report
            For Each _StorageOutHeader As StorageOutHeader In _StorageOutHeader_Collection
                '----Report Out
                Dim _ReportDataOut As ReportData
                Dim _ReportOut As IReportData
                ' Reports are shown only after the commit. Each storage's ReportOut is looked up
                ' in _ObjectSpace, and when no report is found the storage's issue document is
                ' simply not previewed.
                _ReportDataOut = _ObjectSpace.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", _StorageOutHeader.Storage.ReportOut.Oid), True)
                If Not (_ReportDataOut Is Nothing) Then
                    _ReportOut = _ReportDataOut
                    ' The preview is filtered by the issue header's DocumentNumber through its
                    ' rows, so one preview covers one document.
                    Frame.GetController(Of ReportServiceController)().ShowPreview(_ReportOut, CriteriaOperator.Parse("StorageOutRows.StorageOutHeader.DocumentNumber=?", _StorageOutHeader.DocumentNumber), True)
                End If
            Next

            For Each _StorageInHeader As StorageInHeader In _StorageInHeader_Collection
                '----Report In
                Dim _ReportDataIn As ReportData
                Dim _ReportIn As IReportData
                ' The receipt documents are previewed in the same way, through each storage's
                ' ReportIn report.
                _ReportDataIn = _ObjectSpace.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", _StorageInHeader.Storage.ReportIn.Oid), True)
                If Not (_ReportDataIn Is Nothing) Then
                    _ReportIn = _ReportDataIn
                    Frame.GetController(Of ReportServiceController)().ShowPreview(_ReportIn, CriteriaOperator.Parse("StorageInHeader.DocumentNumber =?", _StorageInHeader.DocumentNumber), True)
                End If
            Next
            '---Report
        Catch ex As Exception
            ' Any exception, including the fixed message thrown for invalid data, ends up in a
            ' critical message box with a localized caption.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            ' The lock is released on every exit path: after success, after an exception, after
            ' the early Exit Sub and after the data check fails.
            LockingModule.UnLockObject(_UnitOfWork, GetType(StorageComputed), "-", _User)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the To popup, with one row per RecipeTo line. Each row holds the free stock of that
    ''' line's product in its storage, because aRecipeExecutionTo_Execute issues these products.
    ''' </summary>
    Private Sub aRecipeExecutionTo_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aRecipeExecutionTo.CustomizePopupWindowParams
        'ObjectSpace
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        'CurrentObject
        Dim _CurrentObject As RecipeExecutionSimple = TryCast(View.SelectedObjects(0), RecipeExecutionSimple)
        'CollectionSource
        Dim _CollectionSource As CollectionSource = New CollectionSource(_ObjectSpace, GetType(RecipeExecutionSimplePopupTo))
        _RecipeExecutionTo_Collection.Clear()
        _VaildData = True
        ' Every RecipeTo line is added to the popup. Only a shortfall clears _VaildData here.
        For Each _RecipeTo As RecipeTo In _CurrentObject.Recipe.RecipeTo
            Dim _RecipeExecutionSimplePopupTo As RecipeExecutionSimplePopupTo = _ObjectSpace.CreateObject(Of RecipeExecutionSimplePopupTo)()
            _RecipeExecutionSimplePopupTo.RecipeTo = _ObjectSpace.GetObject(Of RecipeTo)(_RecipeTo)
            _RecipeExecutionSimplePopupTo.StorageComputed = _ObjectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? And Storage=?", _ObjectSpace.GetObject(Of Products)(_RecipeTo.Products), _ObjectSpace.GetObject(Of Storage)(_RecipeTo.Storage)))
            _RecipeExecutionSimplePopupTo.QTTNeed = _CurrentObject.QTT * _RecipeTo.QTT
            ' A negative difference, meaning free stock below execution QTT times line QTT, blocks
            ' execution. For example, a need of 4 against QTTFree 10 gives 6, which is allowed.
            _RecipeExecutionSimplePopupTo.QTTDifferent = _RecipeExecutionSimplePopupTo.StorageComputed.QTTFree - _RecipeExecutionSimplePopupTo.QTTNeed
            If _RecipeExecutionSimplePopupTo.QTTDifferent < 0 Then
                _VaildData = False
            End If
            _RecipeExecutionTo_Collection.Add(_RecipeExecutionSimplePopupTo)
            _CollectionSource.Add(_RecipeExecutionSimplePopupTo)
        Next

        ' The To popup list view is built over its own in-memory CollectionSource, just as the
        ' From popup is.
        e.View = Application.CreateListView("RecipeExecutionSimplePopupTo_ListView", _CollectionSource, False)
    End Sub

    ''' <summary>
    ''' Executes the recipe backward. The steps are the same as in aRecipeExecutionFrom_Execute,
    ''' with the roles swapped: RecipeTo lines are issued from their storages and RecipeFrom lines
    ''' are received back.
    ''' </summary>
    Private Sub aRecipeExecutionTo_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aRecipeExecutionTo.Execute
        'ObjectSpace
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _CurrentObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _UnitOfWork As UnitOfWork = New UnitOfWork(_ObjectSpace.Session.DataLayer)
        Dim _User As User = _ObjectSpace.GetObject(Of User)(TryCast(SecuritySystem.CurrentUser, User))
        Try
            '---CheckData
            If Not _VaildData Then
                Throw New UserFriendlyException("Nem kivitelezhető a gyártás, mert egy vagy több alapanyag nem áll rendelkezésre!")
            End If
            '---CheckData

            '---Locking
            If Not LockingModule.LockObject(_UnitOfWork, GetType(StorageComputed), "-", _User) Then
                ' This builds the same lock-holder message as the forward execution, from the
                ' LockingObject for StorageComputed.
                Dim _LockingObject As LockingObject = _ObjectSpace.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name & "--"))
                Dim _Msg As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking")
                Dim _MsgBoxError As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError")
                MsgBox(String.Format(_Msg, _LockingObject.User.FullName, _LockingObject.ObjectCreated), MsgBoxStyle.Information, _MsgBoxError)
                ' Exit Sub still runs the Finally block, which calls UnLockObject.
                Exit Sub
            End If
            '---Locking
            'CurrentObject
            Dim _CurrentObject As RecipeExecutionSimple = TryCast(View.SelectedObjects(0), RecipeExecutionSimple)
            '----Storage Out
            Dim _StorageOutHeader_Collection As ArrayList = New ArrayList
            '----Create StorageOutHeader
            For Each _RecipeTo As RecipeTo In _CurrentObject.Recipe.RecipeTo
                ' Issue headers are grouped by the storages of the RecipeTo lines, with one header
                ' per distinct Storage.Oid.
                If _StorageOutHeader_Collection.Count = 0 Then
                    Dim _StorageOutHeader As New StorageOutHeader(_CurrentObjectSpace.Session)
                    With _StorageOutHeader
                        .Storage = _CurrentObjectSpace.GetObjectByKey(Of Storage)(_RecipeTo.Storage.Oid)
                        .CustomersFrom = _CurrentObjectSpace.GetObjectByKey(Of CustomersFrom)(_CurrentObject.CustomersFrom.Oid)
                        .RecipeExecutionSimple = _CurrentObject
                        .Customers = _CurrentObjectSpace.GetObjectByKey(Of Customers)(.Storage.CustomersFrom.Oid)
                        .StorageMoveType = _CurrentObjectSpace.GetObject(Of StorageMoveType)(_CurrentObject.RecipeExecutionSimpleType.StorageMoveType)
                    End With
                    _StorageOutHeader_Collection.Add(_StorageOutHeader)
                Else
                    For Each _item As StorageOutHeader In _StorageOutHeader_Collection
                        Dim _Exist As Boolean = False
                        ' _Exist is True only when no existing header uses this line's storage.
                        If Not _StorageOutHeader_Collection.Cast(Of StorageOutHeader)().Any(Function(h) h.Storage.Oid = _RecipeTo.Storage.Oid) Then
                            _Exist = True
                        End If
                        If _Exist Then
                            Dim _StorageOutHeader As New StorageOutHeader(_CurrentObjectSpace.Session)
                            With _StorageOutHeader
                                .Storage = _CurrentObjectSpace.GetObjectByKey(Of Storage)(_RecipeTo.Storage.Oid)
                                .CustomersFrom = _CurrentObjectSpace.GetObjectByKey(Of CustomersFrom)(_CurrentObject.CustomersFrom.Oid)
                                .RecipeExecutionSimple = _CurrentObject
                                .Customers = _CurrentObjectSpace.GetObjectByKey(Of Customers)(.Storage.CustomersFrom.Oid)
                                .StorageMoveType = _CurrentObjectSpace.GetObject(Of StorageMoveType)(_CurrentObject.RecipeExecutionSimpleType.StorageMoveType)
                            End With
                            _StorageOutHeader_Collection.Add(_StorageOutHeader)
                        End If
                        Exit For
                    Next
                End If
            Next
            '----Create StorageOutRows
            For Each _StorageOutHeader As StorageOutHeader In _StorageOutHeader_Collection
                For Each _RecipeTo As RecipeTo In _CurrentObject.Recipe.RecipeTo
                    ' Each RecipeTo line in the header's storage gets its own issue row.
                    If _RecipeTo.Storage.Oid = _StorageOutHeader.Storage.Oid Then
                        '----StorageOutRows
                        Dim _StorageOutRows As StorageOutRows = New StorageOutRows(_CurrentObjectSpace.Session)
                        With _StorageOutRows
                            .StorageOutHeader = _StorageOutHeader
                            .RowIndex = _StorageOutHeader.StorageOutRows.Count
                            .Products = _CurrentObjectSpace.GetObjectByKey(Of Products)(_RecipeTo.Products.Oid)
                        End With
                        '---- QTT_Free 
                        Dim _StorageInRows_Collection As XPCollection(Of StorageInRows) = New XPCollection(Of StorageInRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _CurrentObjectSpace.Session, CriteriaOperator.Parse("StorageInHeader.Storage=? and StorageInHeader.IsEditable=False and StorageInHeader.IsStorno=False and Products=?", _StorageOutHeader.Storage, _CurrentObjectSpace.GetObjectByKey(Of Products)(_RecipeTo.Products.Oid)))
                        ' Receipts are consumed oldest first by header CreateDate, limited to
                        ' closed, non-reversed receipts of this product in this storage.
                        _StorageInRows_Collection.Sorting.Add(New SortProperty("StorageInHeader.CreateDate", DevExpress.Xpo.DB.SortingDirection.Ascending))
                        ' The amount to issue is the RecipeTo quantity times the execution
                        ' quantity.
                        Dim _QTT_Remain As Double = _RecipeTo.QTT * _CurrentObject.QTT
                        For Each _StorageInRows As StorageInRows In _StorageInRows_Collection
                            Dim _QTT_Free As Double = _StorageInRows.QTT - _StorageInRows.QTT_Out - _StorageInRows.QTT_Out_Will
                            If _QTT_Free > 0 Then
                                ' The same greedy allocation as the forward direction: take all of
                                ' a receipt's free amount while it is less than what remains, and
                                ' otherwise take the remainder and stop.
                                If _QTT_Free < _QTT_Remain Then
                                    _StorageInRows.QTT_Out_Will = _StorageInRows.QTT_Out_Will + _QTT_Free
                                    _StorageOutRows.QTT_Will = _StorageOutRows.QTT_Will + _QTT_Free
                                    _QTT_Remain = _QTT_Remain - _QTT_Free
                                    '----StorageOutRowsInRows
                                    Dim _StorageOutRowsInRows As StorageOutRowsInRows = _CurrentObjectSpace.FindObject(Of StorageOutRowsInRows)(CriteriaOperator.Parse("StorageInRows=? and StorageOutRows=?", _StorageInRows, _StorageOutRows), True)
                                    If _StorageOutRowsInRows IsNot Nothing Then
                                        _StorageOutRowsInRows.QTT = _StorageOutRowsInRows.QTT + _QTT_Free
                                    Else ' New
                                        _StorageOutRowsInRows = New StorageOutRowsInRows(_CurrentObjectSpace.Session)
                                        _StorageOutRowsInRows.StorageInRows = _StorageInRows
                                        _StorageOutRowsInRows.StorageOutRows = _StorageOutRows
                                        _StorageOutRowsInRows.QTT = _QTT_Free
                                    End If
                                    '----StorageOutRowsInRows
                                Else
                                    _StorageInRows.QTT_Out_Will = _StorageInRows.QTT_Out_Will + _QTT_Remain
                                    _StorageOutRows.QTT_Will = _StorageOutRows.QTT_Will + _QTT_Remain
                                    '----StorageOutRowsInRows
                                    Dim _StorageOutRowsInRows As StorageOutRowsInRows = _CurrentObjectSpace.FindObject(Of StorageOutRowsInRows)(CriteriaOperator.Parse("StorageInRows=? and StorageOutRows=?", _StorageInRows, _StorageOutRows), True)
                                    If _StorageOutRowsInRows IsNot Nothing Then
                                        _StorageOutRowsInRows.QTT = _StorageOutRowsInRows.QTT + _QTT_Remain
                                    Else ' New
                                        _StorageOutRowsInRows = New StorageOutRowsInRows(_CurrentObjectSpace.Session)
                                        _StorageOutRowsInRows.StorageInRows = _StorageInRows
                                        _StorageOutRowsInRows.StorageOutRows = _StorageOutRows
                                        _StorageOutRowsInRows.QTT = _QTT_Remain
                                    End If
                                    '----StorageOutRowsInRows
                                    Exit For
                                End If
                            End If
                        Next
                        '----StorageComputed
                        Dim _StorageComputed As StorageComputed = _CurrentObjectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? and Products=?", _StorageOutHeader.Storage, _CurrentObjectSpace.GetObjectByKey(Of Products)(_RecipeTo.Products.Oid)), True)
                        ' The stock record is found including uncommitted changes, so it reflects
                        ' reservations made earlier in this run.
                        Dim _QTTReservedOut As Double = _StorageComputed.QTTReservedOut
                        Dim _QTTRealReservedOut As Double = 0
                        Dim _StorageOutRows_Collection As XPCollection(Of StorageOutRows) = New XPCollection(Of StorageOutRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _CurrentObjectSpace.Session, CriteriaOperator.Parse("QTT_Will>0 and StorageOutHeader.Storage=? and Products=?", _StorageOutHeader.Storage, _CurrentObjectSpace.GetObjectByKey(Of Products)(_RecipeTo.Products.Oid)))
                        For Each _StorageOutRows_Avaliable As StorageOutRows In _StorageOutRows_Collection
                            _QTTRealReservedOut = _QTTRealReservedOut + _StorageOutRows_Avaliable.QTT_Will
                        Next
                        ' QTTFree falls only by the increase in total reservations, and
                        ' QTTReservedOut is then set to the recomputed total.
                        _StorageComputed.QTTFree = _StorageComputed.QTTFree - (_QTTRealReservedOut - _QTTReservedOut)
                        _StorageComputed.QTTReservedOut = _QTTRealReservedOut
                    End If
                Next
            Next
            '----Clossing 
            For Each _StorageOutHeader As StorageOutHeader In _StorageOutHeader_Collection
                ' Issues are closed right away: each link's quantity moves from QTT_Out_Will to
                ' QTT_Out, and a negative move event is written.
                _StorageOutHeader.IsEditable = False
                _StorageOutHeader.IsFinalized = True
                For Each _StorageOutRows As StorageOutRows In _StorageOutHeader.StorageOutRows
                    Dim _OutRows As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _CurrentObjectSpace.Session, CriteriaOperator.Parse("StorageOutRows=?", _StorageOutRows))
                    For Each _OutRow As StorageOutRowsInRows In _OutRows
                        If _OutRow.QTT > 0 Then
                            Dim _MoveEvents As XPCollection(Of StorageMoveEvents) = New XPCollection(Of StorageMoveEvents)(PersistentCriteriaEvaluationBehavior.InTransaction, _CurrentObjectSpace.Session, CriteriaOperator.Parse("StorageInRows=?", _OutRow.StorageInRows))
                            _MoveEvents.Sorting.Add(New SortProperty("ObjectCreated", DevExpress.Xpo.DB.SortingDirection.Descending))
                            _OutRow.StorageInRows.QTT_Out = _OutRow.StorageInRows.QTT_Out + _OutRow.QTT
                            _OutRow.StorageInRows.QTT_Out_Will = _OutRow.StorageInRows.QTT_Out_Will - _OutRow.QTT
                            Dim _StorageMoveEvents As StorageMoveEvents = New StorageMoveEvents(_CurrentObjectSpace.Session)
                            With _StorageMoveEvents
                                .StorageInRows = _OutRow.StorageInRows
                                .StorageOutRows = _OutRow.StorageOutRows
                                If _MoveEvents.Count > 0 Then
                                    ' The newest earlier move event of the receipt row supplies
                                    ' the starting balance, and 0 is used when there is none.
                                    .QTT_Free_Before = _MoveEvents(0).QTT_Free_After
                                Else
                                    .QTT_Free_Before = 0
                                End If
                                .QTT = -1 * _OutRow.QTT
                                .QTT_Free_After = .QTT_Free_Before + .QTT
                                .MoveEventsType = eMoveEventsType.StorageOutFinal
                                .ExecutionDate = _OutRow.StorageOutRows.StorageOutHeader.CreateDate
                            End With
                        End If
                    Next
                    ' The reserved quantity becomes the row's real QTT, and the stock record's
                    ' outgoing reservation drops by it.
                    _StorageOutRows.QTT = _StorageOutRows.QTT + _StorageOutRows.QTT_Will
                    Dim _StorageComputed As StorageComputed = _CurrentObjectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?", _StorageOutRows.Products, _StorageOutRows.StorageOutHeader.Storage), True)
                    _StorageComputed.QTTReservedOut = _StorageComputed.QTTReservedOut - _StorageOutRows.QTT_Will
                    _StorageOutRows.QTT_Will = 0
                Next
            Next
            '----Storage In
            Dim _StorageInHeader_Collection As ArrayList = New ArrayList
            '----Create StorageInHeader
            For Each _RecipeFrom As RecipeFrom In _CurrentObject.Recipe.RecipeFrom
                ' Receipt headers are grouped by the storages of the RecipeFrom lines, since this
                ' direction returns the ingredients to stock.
                If _StorageInHeader_Collection.Count = 0 Then
                    Dim _StorageInHeader As New StorageInHeader(_CurrentObjectSpace.Session)
                    With _StorageInHeader
                        .Storage = _CurrentObjectSpace.GetObjectByKey(Of Storage)(_RecipeFrom.Storage.Oid)
                        .RecipeExecutionSimple = _CurrentObject
                        .IsEditable = False
                        .StorageMoveType = _CurrentObjectSpace.GetObject(Of StorageMoveType)(_CurrentObject.RecipeExecutionSimpleType.StorageMoveType)
                    End With
                    _StorageInHeader_Collection.Add(_StorageInHeader)
                Else
                    For Each _item As StorageInHeader In _StorageInHeader_Collection
                        Dim _Exist As Boolean = False
                        ' _Exist is True when this storage has no receipt header yet, and the loop
                        ' exits once one has been added.
                        If Not _StorageInHeader_Collection.Cast(Of StorageInHeader)().Any(Function(h) h.Storage.Oid = _RecipeFrom.Storage.Oid) Then
                            _Exist = True
                        End If
                        If _Exist Then
                            Dim _StorageInHeader As New StorageInHeader(_CurrentObjectSpace.Session)
                            With _StorageInHeader
                                .Storage = _CurrentObjectSpace.GetObjectByKey(Of Storage)(_RecipeFrom.Storage.Oid)
                                .RecipeExecutionSimple = _CurrentObject
                                .IsEditable = False
                                .StorageMoveType = _CurrentObjectSpace.GetObject(Of StorageMoveType)(_CurrentObject.RecipeExecutionSimpleType.StorageMoveType)
                            End With
                            _StorageInHeader_Collection.Add(_StorageInHeader)
                            Exit For
                        End If
                    Next
                End If
            Next
            '----Create StorageInRows
            For Each _RecipeFrom As RecipeFrom In _CurrentObject.Recipe.RecipeFrom
                For Each _StorageInHeader As StorageInHeader In _StorageInHeader_Collection
                    ' Each RecipeFrom line becomes a receipt row in its storage's header.
                    If _RecipeFrom.Storage.Oid = _StorageInHeader.Storage.Oid Then
                        Dim _StorageInRows As StorageInRows = New StorageInRows(_CurrentObjectSpace.Session)
                        '----StorageInRows
                        With _StorageInRows
                            .StorageInHeader = _StorageInHeader
                            .Products = _RecipeFrom.Products
                            ' The expected quantity is the RecipeFrom quantity times the execution
                            ' quantity, priced at the line's ListPriceHUF.
                            .QTT_Will = _RecipeFrom.QTT * _CurrentObject.QTT
                            .RowIndex = _StorageInHeader.StorageInRows.Count
                            .AveragePriceInHUF = _RecipeFrom.ListPriceHUF
                        End With
                        '----StorageInRows
                        '----StorageComputed
                        Dim _StorageComputed As StorageComputed = _CurrentObjectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?", _RecipeFrom.Products, _StorageInHeader.Storage))
                        ' A missing stock record is created with only the incoming reservation. An
                        ' existing record has the reservation added to it.
                        If _StorageComputed Is Nothing Then
                            _StorageComputed = New StorageComputed(_CurrentObjectSpace.Session)
                            With _StorageComputed
                                .Storage = _StorageInHeader.Storage
                                .Products = _RecipeFrom.Products
                                .QTTReservedIn = _RecipeFrom.QTT * _CurrentObject.QTT
                            End With
                        Else
                            _StorageComputed.QTTReservedIn = _StorageComputed.QTTReservedIn + (_RecipeFrom.QTT * _CurrentObject.QTT)
                        End If
                        '----StorageComputed
                    End If
                Next
            Next
            '----Closing
            For Each _StorageInHeader As StorageInHeader In _StorageInHeader_Collection
                ' Closing the receipts moves each row's QTT_Will into QTT and QTTFree and writes a
                ' positive move event whose starting balance is derived from the new QTTFree.
                _StorageInHeader.IsEditable = False
                _StorageInHeader.IsFinalized = True
                For Each _StorageInRows As StorageInRows In _StorageInHeader.StorageInRows
                    '----StorageComputed
                    Dim _StorageComputed As StorageComputed = _CurrentObjectSpace.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?", _CurrentObjectSpace.GetObject(Of Products)(_StorageInRows.Products), _CurrentObjectSpace.GetObject(Of Storage)(_StorageInHeader.Storage)))
                    '----StorageMoveEvents
                    Dim _StorageMoveEvents As StorageMoveEvents = New StorageMoveEvents(_CurrentObjectSpace.Session)
                    ' Only rows with a positive QTT_Will change stock, and the move event object
                    ' is filled only in that case.
                    If _StorageInRows.QTT_Will > 0 Then
                        _StorageInRows.QTT = _StorageInRows.QTT_Will
                        _StorageComputed.QTTFree = _StorageComputed.QTTFree + _StorageInRows.QTT_Will
                        _StorageComputed.QTTReservedIn = _StorageComputed.QTTReservedIn - _StorageInRows.QTT_Will
                        With _StorageMoveEvents
                            .StorageInRows = _CurrentObjectSpace.GetObject(Of StorageInRows)(_StorageInRows)
                            .QTT = _StorageInRows.QTT_Will
                            .QTT_Free_After = _StorageComputed.QTTFree
                            .QTT_Free_Before = .QTT_Free_After - .QTT
                            .MoveEventsType = eMoveEventsType.StorageInFinal
                            .ExecutionDate = _StorageInRows.StorageInHeader.CreateDate
                        End With
                        _StorageInRows.QTT_Will = 0
                    End If
                Next
            Next
            ' One commit saves the whole backward execution. Reports are shown after it.
            _CurrentObjectSpace.CommitChanges()
            '---Report
            For Each _StorageOutHeader As StorageOutHeader In _StorageOutHeader_Collection
                '----Report Out
                Dim _ReportDataOut As ReportData
                Dim _ReportOut As IReportData
                ' An issue document is previewed only when its storage's ReportOut report is
                ' found.
                _ReportDataOut = _ObjectSpace.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", _StorageOutHeader.Storage.ReportOut.Oid), True)
                If Not (_ReportDataOut Is Nothing) Then
                    _ReportOut = _ReportDataOut
                    Frame.GetController(Of ReportServiceController)().ShowPreview(_ReportOut, CriteriaOperator.Parse("StorageOutRows.StorageOutHeader.DocumentNumber=?", _StorageOutHeader.DocumentNumber), True)
                End If
            Next

            For Each _StorageInHeader As StorageInHeader In _StorageInHeader_Collection
                '----Report In
                Dim _ReportDataIn As ReportData
                Dim _ReportIn As IReportData
                ' A receipt document is previewed only when its storage's ReportIn report is
                ' found.
                _ReportDataIn = _ObjectSpace.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", _StorageInHeader.Storage.ReportIn.Oid), True)
                If Not (_ReportDataIn Is Nothing) Then
                    _ReportIn = _ReportDataIn
                    Frame.GetController(Of ReportServiceController)().ShowPreview(_ReportIn, CriteriaOperator.Parse("StorageInHeader.DocumentNumber =?", _StorageInHeader.DocumentNumber), True)
                End If
            Next
            '---Report
        Catch ex As Exception
            ' Any failure, including the fixed data check message, is shown in a critical message
            ' box instead of propagating.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            ' The StorageComputed lock is released on every path out of the Try block.
            LockingModule.UnLockObject(_UnitOfWork, GetType(StorageComputed), "-", _User)
        End Try
    End Sub
End Class

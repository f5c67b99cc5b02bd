' Rebuilds and recalculates a stock ledger of StorageDateClearingPrice rows, kept per product and
' CustomersFrom, and derives daily StorageDate snapshots from it. The generate actions delete a
' product's ledger rows and recreate them from four sources. Delivery-note controlling rows and
' storage-in rows become inbound rows (RowIndex 0), and posted invoice rows and storage-out rows
' become outbound rows (RowIndex 1). After a commit, UpdateStorageDateClearingPrice runs for every
' CustomersFrom. That method walks the rows by date and RowIndex, carries quantity and moving
' average price from row to row, and writes the results and the invoice costs back through direct
' UPDATE statements. aGenerateStorageDate then reads QTT_After, AveragePriceHUF_After and
' MainIndex, so it gives correct snapshots only after that recalculation; batch handlers report
' progress through the three events.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB

Partial Public Class StorageDateVC
    Inherits ViewController

#Region "Properties"
    ''' <summary>
    ''' Raised once before a batch; every handler passes 1 as the minimum, 1 as the step and the
    ''' number of products or selected rows as the maximum.
    ''' </summary>
    Public Event InitWork(_Minimum As Int64, _Step As Int64, _Maximum As Int64)
    ''' <summary>
    ''' Raised once per product or selected row, before that item is processed, so the count of
    ''' DoWork calls matches the maximum given to InitWork.
    ''' </summary>
    Public Event DoWork()
    ''' <summary>
    ''' Raised when a batch ends; the generate handlers raise it from Finally, so listeners also get
    ''' it after an error has been shown.
    ''' </summary>
    Public Event FinalWork()


#End Region
    Sub New()
        InitializeComponent()
        ' Registers the actions that InitializeComponent placed in the components container, so
        ' the Handles clauses of this class receive their events.
        RegisterActions(components)
    End Sub
    ''' <summary>
    ''' Rebuilds the ledger for every product from scratch: delete the product's rows, recreate them
    ''' from the four sources, then recalculate every CustomersFrom; unlike the sibling handlers,
    ''' each new row is committed on its own.
    ''' </summary>
    Private Sub aGenerateStorageDateClearingPrice_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aGenerateStorageDateClearingPrice.Execute
        Try
            ' The global audit flag stays off for the whole bulk run and is set back in Finally,
            ' so an exception cannot leave it switched off.
            GeneralFunction.GLOBAL_HAS_Audit = False
            Dim os As XPObjectSpace = Me.Application.CreateObjectSpace()
            ' The UnitOfWork shares the object space's data layer but has its own session, so rows
            ' created here reach UpdateStorageDateClearingPrice, which opens further sessions,
            ' only after CommitChanges.
            Dim uow As New UnitOfWork(os.Session.DataLayer)
            Dim _StorageDateClearingPrice As StorageDateClearingPrice
            Dim _Products As Products
            ' All CustomersFrom are loaded through the same session and used for every product,
            ' whether or not they have rows for it; a pair without rows simply yields an empty
            ' walk.
            Dim _xpcCustomersFrom As XPCollection(Of CustomersFrom) = New XPCollection(Of CustomersFrom)(uow)
            Dim _xpcProducts As XPCollection(Of Products) = New XPCollection(Of Products)(uow)
            RaiseEvent InitWork(1, 1, _xpcProducts.Count)
            For Each _Products In _xpcProducts
                RaiseEvent DoWork()
                Dim xpc As XPCollection(Of StorageDateClearingPrice) = New XPCollection(Of StorageDateClearingPrice)(uow, CriteriaOperator.Parse("Products=?", _Products))
                ' Removing the product's old rows and committing first means the rows created
                ' below are the only ones the recalculation sees, so running the action again
                ' gives the same set rather than duplicates.
                uow.Delete(xpc)
                uow.CommitChanges()

                ' Inbound source: delivery-note controlling rows for the product, sorted and dated
                ' by the registry header's F_DateExecution.
                Dim xpc_BonusKosztInRC As XPCollection(Of DeliveryNoteInRRFC) = New XPCollection(Of DeliveryNoteInRRFC)(uow, CriteriaOperator.Parse("DeliveryNoteInRows.Products=?", _Products))
                xpc_BonusKosztInRC.Sorting.Add(New SortProperty("GetDate(RegistryRowsFinancialControlling.RegistryHeader.F_DateExecution)", DevExpress.Xpo.DB.SortingDirection.Ascending))
                For Each _BonusKosztInRC As DeliveryNoteInRRFC In xpc_BonusKosztInRC
                    _StorageDateClearingPrice = New StorageDateClearingPrice(uow)
                    ' RowIndex 0 marks an inbound row; the recalculation sorts by date and then
                    ' RowIndex, so on one day inbound rows are applied before outbound ones.
                    _StorageDateClearingPrice.RowIndex = 0
                    _StorageDateClearingPrice.CustomersFrom = _BonusKosztInRC.RegistryRowsFinancialControlling.RegistryHeader.CustomersFrom
                    ' .Date drops the time part, so all rows of one day share a single
                    ' DateExecution and are ordered among themselves only by RowIndex.
                    _StorageDateClearingPrice.DateExecution = _BonusKosztInRC.RegistryRowsFinancialControlling.RegistryHeader.F_DateExecution.Date
                    _StorageDateClearingPrice.DeliveryNoteInRRFC = _BonusKosztInRC
                    _StorageDateClearingPrice.Products = _BonusKosztInRC.DeliveryNoteInRows.Products
                    ' The controlled quantity enters stock; the recalculation values it at the
                    ' controlling Amount less BonusHUF.
                    _StorageDateClearingPrice.QTT_In = _BonusKosztInRC.QTT_Controlled
                    uow.CommitChanges()
                Next

                ' Outbound source: invoice rows whose header is not deleted (GCRecord null), is no
                ' longer editable, is not a storno and has a document number; the product is
                ' reached through OrderInRows.
                Dim xpc2 As XPCollection(Of InvoiceRows) = New XPCollection(Of InvoiceRows)(uow, CriteriaOperator.Parse("isnull(InvoiceHeader.GCRecord)=True and InvoiceHeader.IsEditable=False and InvoiceHeader.IsStorno=False and InvoiceHeader.DocumentNumber !='' and OrderInRows.Products.Oid=?", _Products.Oid))
                xpc2.Sorting.Add(New SortProperty("GetDate(InvoiceHeader.DateExecution)", DevExpress.Xpo.DB.SortingDirection.Ascending))
                For Each _InvoiceRows As InvoiceRows In xpc2
                    _StorageDateClearingPrice = New StorageDateClearingPrice(uow)
                    ' RowIndex 1 marks an outbound row, placed after that day's inbound rows in
                    ' the recalculation.
                    _StorageDateClearingPrice.RowIndex = 1
                    _StorageDateClearingPrice.CustomersFrom = _InvoiceRows.InvoiceHeader.CustomersFrom
                    _StorageDateClearingPrice.DateExecution = _InvoiceRows.InvoiceHeader.DateExecution.Date
                    _StorageDateClearingPrice.InvoiceRows = _InvoiceRows
                    _StorageDateClearingPrice.Products = _InvoiceRows.OrderInRows.Products
                    ' The invoiced quantity leaves stock; the recalculation later writes this
                    ' row's average price back into the invoice row's cost and margin.
                    _StorageDateClearingPrice.QTT_Out = _InvoiceRows.QTT
                    uow.CommitChanges()
                Next

                ' Further outbound source: storage-out rows of movement types 5, 3 and 4 on
                ' closed, numbered headers. The query has no sort because the recalculation orders
                ' the rows itself.
                Dim xpc2_Storno As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(uow, CriteriaOperator.Parse("StorageOutRows.StorageOutHeader.StorageMoveType.MoveType in (5,3,4) AND StorageOutRows.StorageOutHeader.IsEditable = False AND StorageOutRows.StorageOutHeader.DocumentNumber !='' and StorageOutRows.Products.Oid=?", _Products.Oid))
                For Each _StorageOutRowsInRows As StorageOutRowsInRows In xpc2_Storno
                    _StorageDateClearingPrice = New StorageDateClearingPrice(uow)
                    _StorageDateClearingPrice.RowIndex = 1
                    _StorageDateClearingPrice.CustomersFrom = _StorageOutRowsInRows.StorageOutRows.StorageOutHeader.CustomersFrom
                    ' Dated by the storage-out header's CreateDate, whereas invoice rows take the
                    ' header's DateExecution.
                    _StorageDateClearingPrice.DateExecution = _StorageOutRowsInRows.StorageOutRows.StorageOutHeader.CreateDate.Date
                    _StorageDateClearingPrice.Products = _StorageOutRowsInRows.StorageOutRows.Products
                    _StorageDateClearingPrice.QTT_Out = _StorageOutRowsInRows.QTT
                    _StorageDateClearingPrice.StorageOutRowsInRows = _StorageOutRowsInRows
                    uow.CommitChanges()
                Next

                ' Inbound source: storage-in rows of movement types 5 and 3 on closed, numbered
                ' headers; type 4 is only picked up on the outbound side.
                Dim xpc3_SIR As XPCollection(Of StorageInRows) = New XPCollection(Of StorageInRows)(uow, CriteriaOperator.Parse("StorageInHeader.StorageMoveType.MoveType in (5,3) AND StorageInHeader.IsEditable = False AND StorageInHeader.DocumentNumber !='' and Products.Oid=?", _Products.Oid))
                For Each _StorageInRows As StorageInRows In xpc3_SIR
                    _StorageDateClearingPrice = New StorageDateClearingPrice(uow)
                    _StorageDateClearingPrice.RowIndex = 0
                    ' CustomersFrom comes from the header's Storage here, not from the header
                    ' itself as with the other sources.
                    _StorageDateClearingPrice.CustomersFrom = _StorageInRows.StorageInHeader.Storage.CustomersFrom
                    _StorageDateClearingPrice.DateExecution = _StorageInRows.StorageInHeader.CreateDate.Date
                    _StorageDateClearingPrice.StorageInRows = _StorageInRows
                    _StorageDateClearingPrice.Products = _StorageInRows.Products
                    ' The recalculation values this quantity at the storage-in row's
                    ' AveragePriceInHUF times its QTT.
                    _StorageDateClearingPrice.QTT_In = _StorageInRows.QTT
                    uow.CommitChanges()
                Next
                uow.CommitChanges()

                ' Recalculation runs separately per CustomersFrom, since each product and
                ' CustomersFrom pair has its own running quantity and average. It reads through
                ' its own sessions, which is why every row above was committed first.
                For Each _CustomersFrom As CustomersFrom In _xpcCustomersFrom
                    UpdateStorageDateClearingPrice(_Products, _CustomersFrom, False)
                Next
                uow.CommitChanges()
            Next

        Catch ex As Exception
            ' An error stops the loop; products already finished keep their rebuilt and
            ' recalculated rows, because their changes were already committed.
            MsgBox(ex.Message)
        Finally
            GeneralFunction.GLOBAL_HAS_Audit = True
            RaiseEvent FinalWork()
        End Try

    End Sub

    ''' <summary>
    ''' Opens a product picker for the per-product rebuild, narrowed to the products of the ledger
    ''' rows selected in the current view.
    ''' </summary>
    Private Sub aGenerateStorageDateClearingPrice_Products_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aGenerateStorageDateClearingPrice_Products.CustomizePopupWindowParams
        Dim os As XPObjectSpace = Me.Application.CreateObjectSpace()
        Dim cs As CollectionSource = New CollectionSource(os, GetType(Products))
        Dim _Filter As String
        _Filter = ""
        ' Builds an IN list of Oids: two selected rows for products A and B give " Oid in
        ' ('A','B'" and the closing bracket is added below; a product on several selected rows is
        ' simply listed again.
        For Each _MI As StorageDateClearingPrice In Me.View.SelectedObjects
            If _Filter = "" Then
                _Filter = " Oid in ('" & _MI.Products.Oid.ToString & "'"
            Else
                _Filter += ",'" & _MI.Products.Oid.ToString & "'"
            End If

        Next
        ' With no selection the criteria stay untouched and the picker lists every product.
        If _Filter <> "" Then
            _Filter = _Filter & ")"
            cs.BeginUpdateCriteria()
            cs.Criteria.Clear()
            cs.Criteria("ByProducts") = CriteriaOperator.Parse(_Filter)
            cs.EndUpdateCriteria()
        End If
        ' The list view is built on the new object space, so the picked products belong to that
        ' session and not to the current view's.
        e.View = Application.CreateListView("Products_ListView_Find", cs, True)
    End Sub

    ''' <summary>
    ''' Same rebuild as the all-products action, but only for the products picked in the popup. Rows
    ''' are created without per-row commits and written by one CommitChanges per product before the
    ''' recalculation.
    ''' </summary>
    Private Sub aGenerateStorageDateClearingPrice_Products_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aGenerateStorageDateClearingPrice_Products.Execute
        Dim _StorageDateClearingPrice As StorageDateClearingPrice
        Try
            GeneralFunction.GLOBAL_HAS_Audit = False
            Dim os As XPObjectSpace = Me.Application.CreateObjectSpace()
            Dim uow As New UnitOfWork(os.Session.DataLayer)
            Dim _Products As Products
            Dim _Filter As String = ""
            Dim _xpcCustomersFrom As XPCollection(Of CustomersFrom) = New XPCollection(Of CustomersFrom)(uow)
            ' Progress counts the picked products, not all products.
            RaiseEvent InitWork(1, 1, e.PopupWindow.View.SelectedObjects.Count)
            For Each _Products In e.PopupWindow.View.SelectedObjects
                RaiseEvent DoWork()
                ' Matched by Oid, so the product objects from the popup's session are used only
                ' for their key in these criteria.
                Dim xpc As XPCollection(Of StorageDateClearingPrice) = New XPCollection(Of StorageDateClearingPrice)(uow, CriteriaOperator.Parse("Products.Oid=?", _Products.Oid))
                uow.Delete(xpc)
                uow.CommitChanges()

                ' Inbound delivery-note rows for the picked product, built as in the all-products
                ' rebuild: RowIndex 0, QTT_Controlled as the quantity.
                Dim xpc_BonusKoszt As XPCollection(Of DeliveryNoteInRRFC) = New XPCollection(Of DeliveryNoteInRRFC)(uow, CriteriaOperator.Parse("DeliveryNoteInRows.Products.Oid=?", _Products.Oid))
                xpc_BonusKoszt.Sorting.Add(New SortProperty("GetDate(RegistryRowsFinancialControlling.RegistryHeader.F_DateExecution)", DevExpress.Xpo.DB.SortingDirection.Ascending))
                For Each _BonusKosztInRC As DeliveryNoteInRRFC In xpc_BonusKoszt
                    _StorageDateClearingPrice = New StorageDateClearingPrice(uow)
                    _StorageDateClearingPrice.RowIndex = 0
                    _StorageDateClearingPrice.CustomersFrom = _BonusKosztInRC.RegistryRowsFinancialControlling.RegistryHeader.CustomersFrom
                    _StorageDateClearingPrice.DateExecution = _BonusKosztInRC.RegistryRowsFinancialControlling.RegistryHeader.F_DateExecution.Date
                    _StorageDateClearingPrice.DeliveryNoteInRRFC = _BonusKosztInRC
                    _StorageDateClearingPrice.Products = _BonusKosztInRC.DeliveryNoteInRows.Products
                    _StorageDateClearingPrice.QTT_In = _BonusKosztInRC.QTT_Controlled
                Next

                ' Outbound invoice rows with the same header conditions as in the all-products
                ' rebuild.
                Dim xpc2 As XPCollection(Of InvoiceRows) = New XPCollection(Of InvoiceRows)(uow, CriteriaOperator.Parse("isnull(InvoiceHeader.GCRecord)=True and InvoiceHeader.IsEditable=False and InvoiceHeader.IsStorno=False and InvoiceHeader.DocumentNumber !='' and OrderInRows.Products.Oid=?", _Products.Oid))
                xpc2.Sorting.Add(New SortProperty("GetDate(InvoiceHeader.DateExecution)", DevExpress.Xpo.DB.SortingDirection.Ascending))
                For Each _InvoiceRows As InvoiceRows In xpc2
                    _StorageDateClearingPrice = New StorageDateClearingPrice(uow)
                    _StorageDateClearingPrice.RowIndex = 1
                    _StorageDateClearingPrice.CustomersFrom = _InvoiceRows.InvoiceHeader.CustomersFrom
                    _StorageDateClearingPrice.DateExecution = _InvoiceRows.InvoiceHeader.DateExecution.Date
                    _StorageDateClearingPrice.InvoiceRows = _InvoiceRows
                    _StorageDateClearingPrice.Products = _InvoiceRows.OrderInRows.Products
                    _StorageDateClearingPrice.QTT_Out = _InvoiceRows.QTT
                Next

                ' Outbound storage-out rows of types 5, 3 and 4, dated by the header's CreateDate.
                Dim xpc2_Storno As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(uow, CriteriaOperator.Parse("StorageOutRows.StorageOutHeader.StorageMoveType.MoveType in (5,3,4) AND StorageOutRows.StorageOutHeader.IsEditable = False AND StorageOutRows.StorageOutHeader.DocumentNumber !='' and StorageOutRows.Products.Oid=?", _Products.Oid))
                For Each _StorageOutRowsInRows As StorageOutRowsInRows In xpc2_Storno
                    _StorageDateClearingPrice = New StorageDateClearingPrice(uow)
                    _StorageDateClearingPrice.RowIndex = 1
                    _StorageDateClearingPrice.CustomersFrom = _StorageOutRowsInRows.StorageOutRows.StorageOutHeader.CustomersFrom
                    _StorageDateClearingPrice.DateExecution = _StorageOutRowsInRows.StorageOutRows.StorageOutHeader.CreateDate.Date
                    _StorageDateClearingPrice.Products = _StorageOutRowsInRows.StorageOutRows.Products
                    _StorageDateClearingPrice.QTT_Out = _StorageOutRowsInRows.QTT
                    _StorageDateClearingPrice.StorageOutRowsInRows = _StorageOutRowsInRows
                Next

                ' Inbound storage-in rows of types 5 and 3, with CustomersFrom taken from the
                ' header's Storage.
                Dim xpc3_SIR As XPCollection(Of StorageInRows) = New XPCollection(Of StorageInRows)(uow, CriteriaOperator.Parse("StorageInHeader.StorageMoveType.MoveType in (5,3) AND StorageInHeader.IsEditable = False AND StorageInHeader.DocumentNumber !='' and Products.Oid=?", _Products.Oid))
                For Each _StorageInRows As StorageInRows In xpc3_SIR
                    _StorageDateClearingPrice = New StorageDateClearingPrice(uow)
                    _StorageDateClearingPrice.RowIndex = 0
                    _StorageDateClearingPrice.CustomersFrom = _StorageInRows.StorageInHeader.Storage.CustomersFrom
                    _StorageDateClearingPrice.DateExecution = _StorageInRows.StorageInHeader.CreateDate.Date
                    _StorageDateClearingPrice.StorageInRows = _StorageInRows
                    _StorageDateClearingPrice.Products = _StorageInRows.Products
                    _StorageDateClearingPrice.QTT_In = _StorageInRows.QTT
                Next

                ' One commit writes the deletions and every row created for this product; it must
                ' come before the recalculation, which only sees committed data.
                uow.CommitChanges()

                For Each _CustomersFrom As CustomersFrom In _xpcCustomersFrom
                    UpdateStorageDateClearingPrice(_Products, _CustomersFrom, False)
                Next
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            GeneralFunction.GLOBAL_HAS_Audit = True
            RaiseEvent FinalWork()
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the StorageDate snapshots: all snapshots are deleted, then, for each product and
    ''' each date GenerateDateCollection returns, the latest ledger row up to that date is copied in
    ''' as closing stock and value.
    ''' </summary>
    Private Sub aGenerateStorageDate_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aGenerateStorageDate.Execute
        Dim uow As UnitOfWork
        Dim xpc As XPCollection(Of StorageDate)
        Dim _StorageDate As StorageDate
        Dim xpc_StorageDateClearingPrice As XPCollection(Of StorageDateClearingPrice)
        Dim _StorageDateClearingPrice As StorageDateClearingPrice
        Dim xpc_Products As XPCollection(Of Products)
        Dim _Products As Products
        Dim _aDate As Date
        Dim _ArrayListDate As ArrayList
        Try
            GeneralFunction.GLOBAL_HAS_Audit = False

            ' Uses the data layer of the current view's object space instead of creating a new
            ' object space; TryCast expects an XPO object space here.
            uow = New UnitOfWork(TryCast(Me.View.ObjectSpace, XPObjectSpace).Session.DataLayer)
            xpc = New XPCollection(Of StorageDate)(uow)
            ' Snapshots of every product are removed up front and committed, so an error midway
            ' leaves snapshots only for the products processed before it.
            uow.Delete(xpc)
            uow.CommitChanges()

            xpc_Products = New XPCollection(Of Products)(uow)
            RaiseEvent InitWork(1, 1, xpc_Products.Count)
            For Each _Products In xpc_Products
                RaiseEvent DoWork()

                ' The date list runs from the fixed start in the code up to the database server's
                ' current time, read through GeneralFunction.GetSQLTime.
                _ArrayListDate = GeneralFunction.GenerateDateCollection(New Date(2013, 1, 1), GeneralFunction.GetSQLTime(uow), False)
                For Each _aDate In _ArrayListDate
                    ' All rows are tried, latest day first and then the last one in walk order.
                    ' The snapshot therefore takes the stock left after the most recent movement
                    ' up to that day.
                    xpc_StorageDateClearingPrice = New XPCollection(Of StorageDateClearingPrice)(uow, CriteriaOperator.Parse("Products.Oid=? and GetDate(DateExecution)<=?", _Products.Oid, _aDate))
                    xpc_StorageDateClearingPrice.Sorting.Add(New SortProperty("GetDate(DateExecution)", DevExpress.Xpo.DB.SortingDirection.Descending))
                    ' MainIndex is the 0-based walk position written by
                    ' UpdateStorageDateClearingPrice, so this ordering is only meaningful once
                    ' that recalculation has run for the product's pairs.
                    xpc_StorageDateClearingPrice.Sorting.Add(New SortProperty("MainIndex", DevExpress.Xpo.DB.SortingDirection.Descending))
                    ' When there is no row up to that day, inbound rows are queried as well,
                    ' taking the largest QTT_After of the latest day.
                    If xpc_StorageDateClearingPrice.Count <= 0 Then
                        xpc_StorageDateClearingPrice = New XPCollection(Of StorageDateClearingPrice)(uow, CriteriaOperator.Parse("Products.Oid=? and GetDate(DateExecution)<=?  and RowIndex=0", _Products.Oid, _aDate))
                        xpc_StorageDateClearingPrice.Sorting.Add(New SortProperty("GetDate(DateExecution)", DevExpress.Xpo.DB.SortingDirection.Descending))
                        xpc_StorageDateClearingPrice.Sorting.Add(New SortProperty("QTT_After", DevExpress.Xpo.DB.SortingDirection.Descending))
                    End If
                    ' Only the first row in that order is used, because the loop exits after one
                    ' snapshot. The first pass therefore writes at most one snapshot per product
                    ' and date, for the CustomersFrom that owns that row.
                    For Each _StorageDateClearingPrice In xpc_StorageDateClearingPrice
                        _StorageDate = New StorageDate(uow)
                        _StorageDate.CustomersFrom = _StorageDateClearingPrice.CustomersFrom
                        _StorageDate.DateExecution = _aDate
                        _StorageDate.Products = _StorageDateClearingPrice.Products
                        _StorageDate.QTT_Close = _StorageDateClearingPrice.QTT_After
                        _StorageDate.SumAveragePriceHUF = _StorageDateClearingPrice.AveragePriceHUF_After
                        ' Example: QTT_After 6 and AveragePriceHUF_After 100 give QTT_Close 6,
                        ' SumAveragePriceHUF 100 and SumPriceHUF 600; SumAveragePriceHUF holds the
                        ' unit average, not a total.
                        _StorageDate.SumPriceHUF = _StorageDate.QTT_Close * _StorageDateClearingPrice.AveragePriceHUF_After
                        uow.CommitChanges()
                        Exit For
                    Next
                Next
                ' Second pass over a second date list from GenerateDateCollection: a row is used
                ' only if no snapshot exists yet for its CustomersFrom, product and date, so
                ' covered dates can gain a snapshot for another CustomersFrom.
                _ArrayListDate = GeneralFunction.GenerateDateCollection(New Date(2013, 1, 1), GeneralFunction.GetSQLTime(uow), True)
                For Each _aDate In _ArrayListDate
                    xpc_StorageDateClearingPrice = New XPCollection(Of StorageDateClearingPrice)(uow, CriteriaOperator.Parse("Products.Oid=? and GetDate(DateExecution)<=?", _Products.Oid, _aDate))
                    xpc_StorageDateClearingPrice.Sorting.Add(New SortProperty("GetDate(DateExecution)", DevExpress.Xpo.DB.SortingDirection.Descending))
                    xpc_StorageDateClearingPrice.Sorting.Add(New SortProperty("MainIndex", DevExpress.Xpo.DB.SortingDirection.Descending))
                    If xpc_StorageDateClearingPrice.Count <= 0 Then
                        xpc_StorageDateClearingPrice = New XPCollection(Of StorageDateClearingPrice)(uow, CriteriaOperator.Parse("Products.Oid=? and GetDate(DateExecution)<=?  and RowIndex=0", _Products.Oid, _aDate))
                        xpc_StorageDateClearingPrice.Sorting.Add(New SortProperty("GetDate(DateExecution)", DevExpress.Xpo.DB.SortingDirection.Descending))
                        xpc_StorageDateClearingPrice.Sorting.Add(New SortProperty("QTT_After", DevExpress.Xpo.DB.SortingDirection.Descending))
                    End If
                    For Each _StorageDateClearingPrice In xpc_StorageDateClearingPrice
                        ' Example: if the latest row of a date belongs to X, which already has a
                        ' snapshot, and the next row belongs to Y, a snapshot for Y is created and
                        ' the loop exits, so each date gains at most one snapshot in this pass.
                        If uow.FindObject(Of StorageDate)(CriteriaOperator.Parse("CustomersFrom=? AND Products=? AND DateExecution=?", _StorageDateClearingPrice.CustomersFrom, _StorageDateClearingPrice.Products, _aDate)) Is Nothing Then
                            _StorageDate = New StorageDate(uow)
                            _StorageDate.CustomersFrom = _StorageDateClearingPrice.CustomersFrom
                            _StorageDate.DateExecution = _aDate
                            _StorageDate.Products = _StorageDateClearingPrice.Products
                            _StorageDate.QTT_Close = _StorageDateClearingPrice.QTT_After
                            _StorageDate.SumAveragePriceHUF = _StorageDateClearingPrice.AveragePriceHUF_After
                            _StorageDate.SumPriceHUF = _StorageDate.QTT_Close * _StorageDateClearingPrice.AveragePriceHUF_After
                            uow.CommitChanges()
                            Exit For
                        End If
                    Next
                Next
            Next


        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            GeneralFunction.GLOBAL_HAS_Audit = True
            RaiseEvent FinalWork()
        End Try
    End Sub
    ''' <summary>
    ''' Opens attachments of the document behind the first selected ledger row: the registry header
    ''' for a delivery-note row, the invoice header for an invoice row. Storage-in and storage-out
    ''' rows open nothing, and a selected row is required.
    ''' </summary>
    Private Sub aStorageDateClearingPrice_ViewAttachments_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aStorageDateClearingPrice_ViewAttachments.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _StorageDateClearingPrice As StorageDateClearingPrice = TryCast(Me.View.SelectedObjects(0), StorageDateClearingPrice)
        If _StorageDateClearingPrice.DeliveryNoteInRRFC IsNot Nothing Then
            ViewAttachments.ViewAttachments(os, Frame, _StorageDateClearingPrice.DeliveryNoteInRRFC.RegistryRowsFinancialControlling.RegistryHeader.CustomersFrom, _StorageDateClearingPrice.DeliveryNoteInRRFC.RegistryRowsFinancialControlling.RegistryHeader.Customers, _StorageDateClearingPrice.DeliveryNoteInRRFC.RegistryRowsFinancialControlling.RegistryHeader.DocumentNumber, "", Nothing)
        End If
        If _StorageDateClearingPrice.InvoiceRows IsNot Nothing Then
            ViewAttachments.ViewAttachments(os, Frame, _StorageDateClearingPrice.InvoiceRows.InvoiceHeader.CustomersFrom, _StorageDateClearingPrice.InvoiceRows.InvoiceHeader.Customers, _StorageDateClearingPrice.InvoiceRows.InvoiceHeader.DocumentNumber, "", Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Recalculates the product and CustomersFrom pair of the first selected row, then refreshes
    ''' the view. The recalculation writes through direct SQL, which the view's session does not see
    ''' until it reloads.
    ''' </summary>
    Private Sub aStorageDateClearingPrice_DateAndValueReCalculate_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aStorageDateClearingPrice_DateAndValueReCalculate.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _StorageDateClearingPrice As StorageDateClearingPrice = TryCast(Me.View.SelectedObjects(0), StorageDateClearingPrice)
        UpdateStorageDateClearingPrice(_StorageDateClearingPrice.Products, _StorageDateClearingPrice.CustomersFrom, True)
        Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
    End Sub
    Public Sub UpdateStorageDateClearingPrice_SQL(_Products As Products, _CustomersFrom As CustomersFrom, Optional _NeedLine As Boolean = True)
        Dim _SelectedData As SelectedData = Nothing
        Dim osObject As XPObjectSpace = Application.CreateObjectSpace()
        Dim uow As UnitOfWork = New UnitOfWork(osObject.Session.DataLayer)
        Dim _SQL As String = ""
        _SQL = "select [] from [StorageDateClearingPrice] Where [CustomersFrom]='" & _CustomersFrom.Oid.ToString & "' and [Products]='" & _Products.Oid.ToString & "'"
        _SelectedData = uow.ExecuteQuery(_SQL)
        For Each rows As SelectStatementResultRow In _SelectedData.ResultSet(0).Rows
            Dim _TRow As SelectStatementResultRow = rows
        Next
    End Sub
    ''' <summary>
    ''' Recalculates running quantity and moving average price for one product and CustomersFrom
    ''' pair. Rows are walked by date and RowIndex, values are carried in the x variables, and each
    ''' row's results and MainIndex are written back by a direct UPDATE; invoice rows also get their
    ''' cost and margin.
    ''' </summary>
    Public Sub UpdateStorageDateClearingPrice(_Products As Products, _CustomersFrom As CustomersFrom, Optional _NeedLine As Boolean = True)
        Dim osObject As XPObjectSpace = Application.CreateObjectSpace()
        Dim uow As UnitOfWork = New UnitOfWork(osObject.Session.DataLayer)
        Dim uow_Update As UnitOfWork = New UnitOfWork(osObject.Session.DataLayer)
        ' Three sessions on one data layer: uow_Update yields the ordered list, uow_Reload fetches
        ' each row fresh by key for the arithmetic, and uow only runs the SQL. Nothing here is
        ' committed through XPO; the reloaded objects just hold working values for the UPDATE.
        Dim uow_Reload As UnitOfWork = New UnitOfWork(osObject.Session.DataLayer)
        Dim _StorageDateClearingPrice As StorageDateClearingPrice = Nothing
        Dim _SQL As String = ""
        Dim xIndex As Int64 = 0
        Dim xQTT_Before As Double = 0
        Dim xQTT_After As Double = 0
        Dim xAveragePriceHUF_After As Double = 0
        Dim xSumAveragePriceHUF_After As Double = 0

        Dim xpc As XPCollection(Of StorageDateClearingPrice) = New XPCollection(Of StorageDateClearingPrice)(uow_Update, CriteriaOperator.Parse("Products.Oid=? AND CustomersFrom.Oid=?", _Products.Oid, _CustomersFrom.Oid))
        xpc.Sorting.Add(New SortProperty("DateExecution", DevExpress.Xpo.DB.SortingDirection.Ascending))
        ' Date first, then RowIndex, both ascending: a sale on a given day sees the stock received
        ' on that same day.
        xpc.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
        For Each _StorageDateClearingPrice In xpc
            _StorageDateClearingPrice = uow_Reload.GetObjectByKey(Of StorageDateClearingPrice)(_StorageDateClearingPrice.Oid)
            ' Each row after the first starts from the quantity and average carried over from the
            ' previous row.
            If xIndex > 0 Then
                _StorageDateClearingPrice.AveragePriceHUF_Before = xAveragePriceHUF_After
                _StorageDateClearingPrice.QTT_Before = xQTT_After

                ' The value before the movement is recomputed as quantity times the carried
                ' average, using Math.Round's default rounding to even, instead of taking the
                ' previous row's sum, so rounding of the average feeds into it.
                _StorageDateClearingPrice.SumAveragePriceHUF_Before = Math.Round(_StorageDateClearingPrice.QTT_Before * _StorageDateClearingPrice.AveragePriceHUF_Before)
                ' Inbound: quantity and value are added, then the average is derived again from
                ' their ratio.
                If _StorageDateClearingPrice.QTT_In <> 0 Then
                    xQTT_After = _StorageDateClearingPrice.QTT_Before + _StorageDateClearingPrice.QTT_In
                    If _StorageDateClearingPrice.DeliveryNoteInRRFC IsNot Nothing Then
                        ' A delivery-note row adds the controlling Amount less BonusHUF, so a
                        ' bonus lowers the average cost of the whole stock.
                        _StorageDateClearingPrice.SumAveragePriceHUF_After = _StorageDateClearingPrice.SumAveragePriceHUF_Before + (_StorageDateClearingPrice.DeliveryNoteInRRFC.RegistryRowsFinancialControlling.Amount - _StorageDateClearingPrice.DeliveryNoteInRRFC.BonusHUF)
                    ElseIf _StorageDateClearingPrice.StorageInRows IsNot Nothing Then
                        ' A storage-in row adds its AveragePriceInHUF times its own QTT.
                        _StorageDateClearingPrice.SumAveragePriceHUF_After = _StorageDateClearingPrice.SumAveragePriceHUF_Before + (_StorageDateClearingPrice.StorageInRows.AveragePriceInHUF * _StorageDateClearingPrice.StorageInRows.QTT)
                    End If

                    ' If the stock is at zero after the inbound row, the average is set to 0
                    ' rather than dividing by zero.
                    If xQTT_After = 0 Then
                        _StorageDateClearingPrice.AveragePriceHUF_After = 0
                    Else
                        ' Example: 6 pieces worth 600 plus a storage-in of 5 at 130 give 11 pieces
                        ' worth 1250, and 1250 / 11 = 113.64 rounds away from zero to 114.
                        _StorageDateClearingPrice.AveragePriceHUF_After = Math.Round(_StorageDateClearingPrice.SumAveragePriceHUF_After / xQTT_After, 0, MidpointRounding.AwayFromZero)
                    End If
                    xAveragePriceHUF_After = _StorageDateClearingPrice.AveragePriceHUF_After
                    xSumAveragePriceHUF_After = _StorageDateClearingPrice.SumAveragePriceHUF_After
                End If

                ' Outbound: quantity drops and the row is costed at the carried average, which
                ' outbound rows never change; a row with both quantities runs this branch second,
                ' so its outbound quantity decides QTT_After.
                If _StorageDateClearingPrice.QTT_Out <> 0 Then
                    xQTT_After = _StorageDateClearingPrice.QTT_Before - _StorageDateClearingPrice.QTT_Out
                    ' At exactly zero stock the row still shows the average it was sold at, but
                    ' the carried average and sum are cleared, so the next inbound row starts from
                    ' an empty stock worth 0.
                    If xQTT_After = 0 Then
                        _StorageDateClearingPrice.AveragePriceHUF_After = xAveragePriceHUF_After
                        xAveragePriceHUF_After = 0
                        xSumAveragePriceHUF_After = 0
                    Else
                        _StorageDateClearingPrice.AveragePriceHUF_After = xAveragePriceHUF_After
                    End If

                    ' Example: 10 pieces at 100 and a sale of 4 leave 6 pieces,
                    ' AveragePriceHUF_After 100 and SumAveragePriceHUF_After 600.
                    _StorageDateClearingPrice.SumAveragePriceHUF_After = _StorageDateClearingPrice.AveragePriceHUF_After * xQTT_After
                End If
                ' A row with neither quantity set keeps the previous row's quantity, because
                ' xQTT_After is left unchanged.
                _StorageDateClearingPrice.QTT_After = xQTT_After
            Else
                ' First row of the pair: the stock before it counts as empty, so all Before values
                ' are zero.
                _StorageDateClearingPrice.QTT_Before = 0
                If _StorageDateClearingPrice.QTT_In <> 0 Then xQTT_After = _StorageDateClearingPrice.QTT_Before + _StorageDateClearingPrice.QTT_In
                ' An outbound first row gives a negative quantity, for example QTT_Out 4 gives
                ' QTT_After -4, and falls through to the zero value and average below.
                If _StorageDateClearingPrice.QTT_Out <> 0 Then xQTT_After = _StorageDateClearingPrice.QTT_Before - _StorageDateClearingPrice.QTT_Out

                _StorageDateClearingPrice.QTT_After = xQTT_After

                _StorageDateClearingPrice.AveragePriceHUF_Before = 0
                _StorageDateClearingPrice.SumAveragePriceHUF_Before = 0
                If _StorageDateClearingPrice.DeliveryNoteInRRFC IsNot Nothing Then
                    xSumAveragePriceHUF_After = _StorageDateClearingPrice.DeliveryNoteInRRFC.RegistryRowsFinancialControlling.Amount - _StorageDateClearingPrice.DeliveryNoteInRRFC.BonusHUF
                    If _StorageDateClearingPrice.QTT_After <> 0 Then
                        ' The first average is not rounded, unlike those of later inbound rows:
                        ' Amount 1000 less BonusHUF 0 over 10 pieces gives 100, but over 3 pieces
                        ' gives 333.33.
                        xAveragePriceHUF_After = xSumAveragePriceHUF_After / _StorageDateClearingPrice.QTT_After
                    Else
                        xAveragePriceHUF_After = 0
                    End If
                    _StorageDateClearingPrice.SumAveragePriceHUF_After = xSumAveragePriceHUF_After
                    _StorageDateClearingPrice.AveragePriceHUF_After = xAveragePriceHUF_After
                ElseIf _StorageDateClearingPrice.StorageInRows IsNot Nothing Then
                    xSumAveragePriceHUF_After = _StorageDateClearingPrice.StorageInRows.AveragePriceInHUF * _StorageDateClearingPrice.StorageInRows.QTT
                    If _StorageDateClearingPrice.QTT_After <> 0 Then
                        xAveragePriceHUF_After = xSumAveragePriceHUF_After / _StorageDateClearingPrice.QTT_After
                    Else
                        xAveragePriceHUF_After = 0
                    End If
                    _StorageDateClearingPrice.SumAveragePriceHUF_After = xSumAveragePriceHUF_After
                    _StorageDateClearingPrice.AveragePriceHUF_After = xAveragePriceHUF_After
                Else
                    _StorageDateClearingPrice.SumAveragePriceHUF_After = 0
                    _StorageDateClearingPrice.AveragePriceHUF_After = 0
                    xSumAveragePriceHUF_After = 0
                    xAveragePriceHUF_After = 0
                End If
            End If
            ' MainIndex is this row's 0-based position in the walk; aGenerateStorageDate sorts by
            ' it to pick the last row of a day.
            _StorageDateClearingPrice.MainIndex = xIndex
            xIndex += 1
            ' The same UPDATE is built for each database type. MSSQL and MySQL use bare names,
            ' while PostgreSQL double-quotes them so their mixed case is kept; every number goes
            ' through GeneralFunction.SQLNum.
            Select Case GeneralFunction.GLOBAL_SQLType
                Case eSQLType.MSSQL
                    _SQL = "update StorageDateClearingPrice set "
                    _SQL = _SQL & String.Format(" QTT_Before={0},", GeneralFunction.SQLNum(_StorageDateClearingPrice.QTT_Before.ToString()))
                    _SQL = _SQL & String.Format(" QTT_After={0},", GeneralFunction.SQLNum(_StorageDateClearingPrice.QTT_After.ToString()))
                    _SQL = _SQL & String.Format(" AveragePriceHUF_Before={0},", GeneralFunction.SQLNum(_StorageDateClearingPrice.AveragePriceHUF_Before.ToString()))
                    _SQL = _SQL & String.Format(" SumAveragePriceHUF_Before={0},", GeneralFunction.SQLNum(_StorageDateClearingPrice.SumAveragePriceHUF_Before.ToString()))
                    _SQL = _SQL & String.Format(" AveragePriceHUF_After={0},", GeneralFunction.SQLNum(_StorageDateClearingPrice.AveragePriceHUF_After.ToString()))
                    _SQL = _SQL & String.Format(" SumAveragePriceHUF_After={0},", GeneralFunction.SQLNum(_StorageDateClearingPrice.SumAveragePriceHUF_After.ToString()))
                    _SQL = _SQL & String.Format(" MainIndex={0}", GeneralFunction.SQLNum(_StorageDateClearingPrice.MainIndex.ToString()))
                    _SQL = _SQL & String.Format(" Where Oid='{0}'", _StorageDateClearingPrice.Oid)
                Case eSQLType.MySQL
                    _SQL = "update StorageDateClearingPrice set "
                    _SQL = _SQL & String.Format(" QTT_Before={0},", GeneralFunction.SQLNum(_StorageDateClearingPrice.QTT_Before.ToString()))
                    _SQL = _SQL & String.Format(" QTT_After={0},", GeneralFunction.SQLNum(_StorageDateClearingPrice.QTT_After.ToString()))
                    _SQL = _SQL & String.Format(" AveragePriceHUF_Before={0},", GeneralFunction.SQLNum(_StorageDateClearingPrice.AveragePriceHUF_Before.ToString()))
                    _SQL = _SQL & String.Format(" SumAveragePriceHUF_Before={0},", GeneralFunction.SQLNum(_StorageDateClearingPrice.SumAveragePriceHUF_Before.ToString()))
                    _SQL = _SQL & String.Format(" AveragePriceHUF_After={0},", GeneralFunction.SQLNum(_StorageDateClearingPrice.AveragePriceHUF_After.ToString()))
                    _SQL = _SQL & String.Format(" SumAveragePriceHUF_After={0},", GeneralFunction.SQLNum(_StorageDateClearingPrice.SumAveragePriceHUF_After.ToString()))
                    _SQL = _SQL & String.Format(" MainIndex={0}", GeneralFunction.SQLNum(_StorageDateClearingPrice.MainIndex.ToString()))
                    _SQL = _SQL & String.Format(" Where Oid='{0}'", _StorageDateClearingPrice.Oid)

                Case eSQLType.PostgreSQL
                    _SQL = "update ""StorageDateClearingPrice"" set "
                    _SQL = _SQL & String.Format(" ""QTT_Before""={0},", GeneralFunction.SQLNum(_StorageDateClearingPrice.QTT_Before.ToString()))
                    _SQL = _SQL & String.Format(" ""QTT_After""={0},", GeneralFunction.SQLNum(_StorageDateClearingPrice.QTT_After.ToString()))
                    _SQL = _SQL & String.Format(" ""AveragePriceHUF_Before""={0},", GeneralFunction.SQLNum(_StorageDateClearingPrice.AveragePriceHUF_Before.ToString()))
                    _SQL = _SQL & String.Format(" ""SumAveragePriceHUF_Before""={0},", GeneralFunction.SQLNum(_StorageDateClearingPrice.SumAveragePriceHUF_Before.ToString()))
                    _SQL = _SQL & String.Format(" ""AveragePriceHUF_After""={0},", GeneralFunction.SQLNum(_StorageDateClearingPrice.AveragePriceHUF_After.ToString()))
                    _SQL = _SQL & String.Format(" ""SumAveragePriceHUF_After""={0},", GeneralFunction.SQLNum(_StorageDateClearingPrice.SumAveragePriceHUF_After.ToString()))
                    _SQL = _SQL & String.Format(" ""MainIndex""={0}", GeneralFunction.SQLNum(_StorageDateClearingPrice.MainIndex.ToString()))
                    _SQL = _SQL & String.Format(" Where ""Oid""='{0}'", _StorageDateClearingPrice.Oid)
            End Select

            ' Writes straight to the table through uow, bypassing the reloaded object, so any view
            ' holding these rows needs a refresh to show the new values.
            uow.ExecuteNonQuery(_SQL)

            ' Only rows linked to an invoice row push their cost back; storage-out rows update the
            ' ledger only.
            If _StorageDateClearingPrice.InvoiceRows IsNot Nothing Then
                _SQL = ""
                Select Case GeneralFunction.GLOBAL_SQLType
                    Case eSQLType.MSSQL
                        ' Cost is QTT times this row's average rounded away from zero, and margin
                        ' is SumPriceHUF minus that cost. Example: QTT 4, average 100 and
                        ' SumPriceHUF 600 give SumAveragePriceHUF 400 and SumGrossMarginHUF 200.
                        _SQL = String.Format("update InvoiceRows set SumAveragePriceHUF=QTT*{0},", GeneralFunction.SQLNum(Math.Round(_StorageDateClearingPrice.AveragePriceHUF_After, 0, MidpointRounding.AwayFromZero).ToString()))
                        _SQL = _SQL & String.Format(" SumGrossMarginHUF=SumPriceHUF-QTT*{0} ", GeneralFunction.SQLNum(Math.Round(_StorageDateClearingPrice.AveragePriceHUF_After, 0, MidpointRounding.AwayFromZero).ToString()))
                        _SQL = _SQL & String.Format(" Where Oid='{0}'", _StorageDateClearingPrice.InvoiceRows.Oid)
                    Case eSQLType.MySQL
                        _SQL = String.Format("update InvoiceRows set SumAveragePriceHUF=QTT*{0},", GeneralFunction.SQLNum(Math.Round(_StorageDateClearingPrice.AveragePriceHUF_After, 0, MidpointRounding.AwayFromZero).ToString()))
                        ' MySQL evaluates single-table UPDATE assignments left to right using
                        ' values already set, so SumAveragePriceHUF here is the new cost, and the
                        ' margin matches the other two databases.
                        _SQL = _SQL & " SumGrossMarginHUF=SumPriceHUF-SumAveragePriceHUF "
                        _SQL = _SQL & String.Format(" Where Oid='{0}'", _StorageDateClearingPrice.InvoiceRows.Oid)
                    Case eSQLType.PostgreSQL
                        _SQL = String.Format("update ""InvoiceRows"" set ""SumAveragePriceHUF""=""QTT""*{0},", GeneralFunction.SQLNum(Math.Round(_StorageDateClearingPrice.AveragePriceHUF_After, 0, MidpointRounding.AwayFromZero).ToString()))
                        _SQL = _SQL & String.Format(" ""SumGrossMarginHUF""=""SumPriceHUF""-""QTT""*{0} ", GeneralFunction.SQLNum(Math.Round(_StorageDateClearingPrice.AveragePriceHUF_After, 0, MidpointRounding.AwayFromZero).ToString()))
                        _SQL = _SQL & String.Format(" Where ""Oid""='{0}'", _StorageDateClearingPrice.InvoiceRows.Oid)
                End Select
                uow.ExecuteNonQuery(_SQL)
            End If

        Next
    End Sub
    ''' <summary>
    ''' Prepares a popup for the order row behind the invoice row of the first selected ledger row.
    ''' The ledger row is fetched into a new object space so the popup object and the order row
    ''' share one session.
    ''' </summary>
    Private Sub aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows.CustomizePopupWindowParams
        Dim os As XPObjectSpace = Me.Application.CreateObjectSpace()
        Dim _StorageDateClearingPrice As StorageDateClearingPrice = os.GetObject(Of StorageDateClearingPrice)(TryCast(Me.View.SelectedObjects(0), StorageDateClearingPrice))
        Dim _ShowStorageOutDeliveryOutRows_PopUp As ShowStorageOutDeliveryOutRows_PopUp
        If _StorageDateClearingPrice IsNot Nothing Then
            If _StorageDateClearingPrice.InvoiceRows.OrderInRows IsNot Nothing Then
                _ShowStorageOutDeliveryOutRows_PopUp = New ShowStorageOutDeliveryOutRows_PopUp(os.Session)
                _ShowStorageOutDeliveryOutRows_PopUp.OrderInRows = _StorageDateClearingPrice.InvoiceRows.OrderInRows
                e.View = Application.CreateDetailView(os, "ShowStorageOutDeliveryOutRows_PopUp_DetailView", False, _ShowStorageOutDeliveryOutRows_PopUp)
            End If
        End If
    End Sub

    Private Sub aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aStorageDateClearingPrice_ShowStorageOutDeliveryOutRows.Execute

    End Sub
    ''' <summary>
    ''' Creates the date-range popup object in its own object space for the ranged rebuild below.
    ''' </summary>
    Private Sub aStorageDateClearingPrice_GeneterateDate2Date_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aStorageDateClearingPrice_GeneterateDate2Date.CustomizePopupWindowParams
        Dim os As XPObjectSpace = Me.Application.CreateObjectSpace()
        Dim _PopupObject As StorageDateClearingPrice_GeneterateDate2Date_PopUp = New StorageDateClearingPrice_GeneterateDate2Date_PopUp(os.Session)
        e.View = Application.CreateDetailView(os, "StorageDateClearingPrice_GeneterateDate2Date_PopUp_DetailView", False, _PopupObject)
    End Sub

    ''' <summary>
    ''' Rebuilds only the ledger rows dated inside the popup's range, for every product, then
    ''' recalculates every CustomersFrom. Rows outside the range stay, and the recalculation walks
    ''' the whole history, so later balances pick up the regenerated rows.
    ''' </summary>
    Private Sub aStorageDateClearingPrice_GeneterateDate2Date_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aStorageDateClearingPrice_GeneterateDate2Date.Execute
        Dim _StorageDateClearingPrice As StorageDateClearingPrice
        Try
            GeneralFunction.GLOBAL_HAS_Audit = False
            Dim os As XPObjectSpace = Me.Application.CreateObjectSpace()
            Dim uow As New UnitOfWork(os.Session.DataLayer)
            Dim _Products As Products
            Dim _xpcCustomersFrom As XPCollection(Of CustomersFrom) = New XPCollection(Of CustomersFrom)(uow)
            ' _EndDate receives the popup's StartDate and _StartDate its EndDate; every criterion
            ' below uses _EndDate as the lower bound and _StartDate as the upper bound, both
            ' inclusive.
            Dim _EndDate As Date = TryCast(e.PopupWindow.View.SelectedObjects(0), StorageDateClearingPrice_GeneterateDate2Date_PopUp).StartDate
            Dim _StartDate As Date = TryCast(e.PopupWindow.View.SelectedObjects(0), StorageDateClearingPrice_GeneterateDate2Date_PopUp).EndDate
            Dim xpc_Products = New XPCollection(Of Products)(uow)
            RaiseEvent InitWork(1, 1, xpc_Products.Count)
            For Each _Products In xpc_Products
                RaiseEvent DoWork()
                ' Deletion compares the stored DateExecution, which holds dates without time,
                ' while the source queries use GetDate of their own dates, so both sides work in
                ' whole days.
                Dim xpc As XPCollection(Of StorageDateClearingPrice) = New XPCollection(Of StorageDateClearingPrice)(uow, CriteriaOperator.Parse("Products=? AND DateExecution>=? AND DateExecution<=?", _Products, _EndDate, _StartDate))
                uow.Delete(xpc)
                uow.CommitChanges()

                ' Each source is filtered on the same date it is stamped with in the ledger, so
                ' the recreated rows fall exactly into the range just deleted.
                Dim xpc_BonusKoszt As XPCollection(Of DeliveryNoteInRRFC) = New XPCollection(Of DeliveryNoteInRRFC)(uow, CriteriaOperator.Parse("DeliveryNoteInRows.Products=? AND GetDate(RegistryRowsFinancialControlling.RegistryHeader.F_DateExecution)>=? AND GetDate(RegistryRowsFinancialControlling.RegistryHeader.F_DateExecution)<=?", _Products, _EndDate, _StartDate))
                xpc_BonusKoszt.Sorting.Add(New SortProperty("GetDate(RegistryRowsFinancialControlling.RegistryHeader.F_DateExecution)", DevExpress.Xpo.DB.SortingDirection.Ascending))
                For Each _BonusKosztInRC As DeliveryNoteInRRFC In xpc_BonusKoszt
                    _StorageDateClearingPrice = New StorageDateClearingPrice(uow)
                    _StorageDateClearingPrice.RowIndex = 0
                    _StorageDateClearingPrice.CustomersFrom = _BonusKosztInRC.RegistryRowsFinancialControlling.RegistryHeader.CustomersFrom
                    _StorageDateClearingPrice.DateExecution = _BonusKosztInRC.RegistryRowsFinancialControlling.RegistryHeader.F_DateExecution.Date
                    _StorageDateClearingPrice.DeliveryNoteInRRFC = _BonusKosztInRC
                    _StorageDateClearingPrice.Products = _BonusKosztInRC.DeliveryNoteInRows.Products
                    _StorageDateClearingPrice.QTT_In = _BonusKosztInRC.QTT_Controlled
                Next

                Dim xpc2 As XPCollection(Of InvoiceRows) = New XPCollection(Of InvoiceRows)(uow, CriteriaOperator.Parse("isnull(InvoiceHeader.GCRecord)=True and InvoiceHeader.IsEditable=False and InvoiceHeader.IsStorno=False and InvoiceHeader.DocumentNumber !='' and OrderInRows.Products.Oid=? AND GetDate(InvoiceHeader.DateExecution)>=? AND GetDate(InvoiceHeader.DateExecution)<=?", _Products.Oid, _EndDate, _StartDate))
                xpc2.Sorting.Add(New SortProperty("GetDate(InvoiceHeader.DateExecution)", DevExpress.Xpo.DB.SortingDirection.Ascending))
                For Each _InvoiceRows As InvoiceRows In xpc2
                    _StorageDateClearingPrice = New StorageDateClearingPrice(uow)
                    _StorageDateClearingPrice.RowIndex = 1
                    _StorageDateClearingPrice.CustomersFrom = _InvoiceRows.InvoiceHeader.CustomersFrom
                    _StorageDateClearingPrice.DateExecution = _InvoiceRows.InvoiceHeader.DateExecution.Date
                    _StorageDateClearingPrice.InvoiceRows = _InvoiceRows
                    _StorageDateClearingPrice.Products = _InvoiceRows.OrderInRows.Products
                    _StorageDateClearingPrice.QTT_Out = _InvoiceRows.QTT
                Next

                Dim xpc2_Storno As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(uow, CriteriaOperator.Parse("StorageOutRows.StorageOutHeader.StorageMoveType.MoveType in (5,3,4) AND StorageOutRows.StorageOutHeader.IsEditable = False AND StorageOutRows.StorageOutHeader.DocumentNumber !='' and StorageOutRows.Products.Oid=? AND GetDate(StorageOutRows.StorageOutHeader.CreateDate)>=? AND GetDate(StorageOutRows.StorageOutHeader.CreateDate)<=?", _Products.Oid, _EndDate, _StartDate))
                For Each _StorageOutRowsInRows As StorageOutRowsInRows In xpc2_Storno
                    _StorageDateClearingPrice = New StorageDateClearingPrice(uow)
                    _StorageDateClearingPrice.RowIndex = 1
                    _StorageDateClearingPrice.CustomersFrom = _StorageOutRowsInRows.StorageOutRows.StorageOutHeader.CustomersFrom
                    _StorageDateClearingPrice.DateExecution = _StorageOutRowsInRows.StorageOutRows.StorageOutHeader.CreateDate.Date
                    _StorageDateClearingPrice.Products = _StorageOutRowsInRows.StorageOutRows.Products
                    _StorageDateClearingPrice.QTT_Out = _StorageOutRowsInRows.QTT
                    _StorageDateClearingPrice.StorageOutRowsInRows = _StorageOutRowsInRows
                Next

                Dim xpc3_SIR As XPCollection(Of StorageInRows) = New XPCollection(Of StorageInRows)(uow, CriteriaOperator.Parse("StorageInHeader.StorageMoveType.MoveType in (5,3) AND StorageInHeader.IsEditable = False AND StorageInHeader.DocumentNumber !='' and Products.Oid=? and GetDate(StorageInHeader.CreateDate)>=? AND GetDate(StorageInHeader.CreateDate)<=?", _Products.Oid, _EndDate, _StartDate))
                For Each _StorageInRows As StorageInRows In xpc3_SIR
                    _StorageDateClearingPrice = New StorageDateClearingPrice(uow)
                    _StorageDateClearingPrice.RowIndex = 0
                    _StorageDateClearingPrice.CustomersFrom = _StorageInRows.StorageInHeader.Storage.CustomersFrom
                    _StorageDateClearingPrice.DateExecution = _StorageInRows.StorageInHeader.CreateDate.Date
                    _StorageDateClearingPrice.StorageInRows = _StorageInRows
                    _StorageDateClearingPrice.Products = _StorageInRows.Products
                    _StorageDateClearingPrice.QTT_In = _StorageInRows.QTT
                Next

                ' The deletions and every new row are written in one commit before the
                ' recalculation reads them through its own sessions.
                uow.CommitChanges()

                ' The recalculation is not limited to the range; it walks every row of each
                ' product and CustomersFrom pair again.
                For Each _CustomersFrom As CustomersFrom In _xpcCustomersFrom
                    UpdateStorageDateClearingPrice(_Products, _CustomersFrom, False)
                Next
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            GeneralFunction.GLOBAL_HAS_Audit = True
            RaiseEvent FinalWork()
        End Try
    End Sub

    ''' <summary>
    ''' Creates the price popup object in its own object space.
    ''' </summary>
    Private Sub aStorageDateClearingPrice_SetSIRPrice_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aStorageDateClearingPrice_SetSIRPrice.CustomizePopupWindowParams
        Dim os As XPObjectSpace = Me.Application.CreateObjectSpace()
        Dim _PopupObject As SetSIRPrice_PopUp = New SetSIRPrice_PopUp(os.Session)
        e.View = Application.CreateDetailView(os, "SetSIRPrice_PopUp_DetailView", False, _PopupObject)
    End Sub

    ''' <summary>
    ''' Sets the popup's AveragePriceInHUF on the storage-in row behind the first selected ledger
    ''' row, commits, then runs the recalculate action. The recalculation still runs when the row
    ''' has no storage-in link.
    ''' </summary>
    Private Sub aStorageDateClearingPrice_SetSIRPrice_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aStorageDateClearingPrice_SetSIRPrice.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _StorageDateClearingPrice As StorageDateClearingPrice = TryCast(Me.View.SelectedObjects(0), StorageDateClearingPrice)
        Dim _SetSIRPrice_PopUp As SetSIRPrice_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), SetSIRPrice_PopUp)

        If _StorageDateClearingPrice.StorageInRows IsNot Nothing Then
            _StorageDateClearingPrice.StorageInRows.AveragePriceInHUF = _SetSIRPrice_PopUp.AveragePriceInHUF
        End If
        ' The commit must come first, because the recalculation reads the storage-in price from
        ' the database through fresh sessions.
        os.CommitChanges()
        ' Runs the recalculate action's Execute handler, which recalculates the same selected
        ' row's pair and refreshes the view.
        Frame.GetController(Of StorageDateVC).aStorageDateClearingPrice_DateAndValueReCalculate.DoExecute()
    End Sub
    ''' <summary>
    ''' Creates the bonus popup object through the new object space so the detail view can edit it.
    ''' </summary>
    Private Sub aSetBonusHUF_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aSetBonusHUF.CustomizePopupWindowParams
        Dim os As XPObjectSpace = Me.Application.CreateObjectSpace()
        Dim _PopupObject As DeliveryNoteInRRFC_Popup = os.CreateObject(Of DeliveryNoteInRRFC_Popup)()
        e.View = Application.CreateDetailView(os, "DeliveryNoteInRRFC_Popup_DetailView", False, _PopupObject)
    End Sub

    ''' <summary>
    ''' Splits an entered bonus over the selected delivery-note controlling rows in proportion to
    ''' their Amount. It then recalculates each row's product and CustomersFrom so the lower inbound
    ''' value flows into the averages and invoice costs.
    ''' </summary>
    Private Sub aSetBonusHUF_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aSetBonusHUF.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _DeliveryNoteInRRFC_Popup As DeliveryNoteInRRFC_Popup = CType(e.PopupWindow.View.SelectedObjects(0), DeliveryNoteInRRFC_Popup)
        Dim _DeliveryNoteInRRFC As DeliveryNoteInRRFC
        Dim xTotalAmount As Double = 0
        ' The first pass sums the Amounts that form the denominator of every share.
        For Each _DeliveryNoteInRRFC In Me.View.SelectedObjects
            xTotalAmount += _DeliveryNoteInRRFC.RegistryRowsFinancialControlling.Amount
        Next
        RaiseEvent InitWork(1, 1, Me.View.SelectedObjects.Count)
        For Each _DeliveryNoteInRRFC In Me.View.SelectedObjects
            RaiseEvent DoWork()
            ' Example: a bonus of 1000 over Amounts 300 and 700 gives 300 and 700, but 100 over
            ' three equal Amounts gives 33 each, so the rounded shares can miss the entered total.
            _DeliveryNoteInRRFC.BonusHUF = Math.Round(_DeliveryNoteInRRFC.RegistryRowsFinancialControlling.Amount * (_DeliveryNoteInRRFC_Popup.BonusHUF / xTotalAmount), 0, MidpointRounding.AwayFromZero)
            ' Committed before each recalculation, which reads BonusHUF from the database through
            ' its own sessions.
            os.CommitChanges()
            ' Every selected row triggers a full recalculation of its pair, even when several rows
            ' share the same product and CustomersFrom.
            UpdateStorageDateClearingPrice(_DeliveryNoteInRRFC.DeliveryNoteInRows.Products, _DeliveryNoteInRRFC.RegistryRowsFinancialControlling.RegistryHeader.CustomersFrom, False)
        Next
        RaiseEvent FinalWork()
    End Sub


End Class

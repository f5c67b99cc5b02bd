' Wipes all storage, order and delivery-note records, then seeds test data. The seeding adds one
' inventory-in document with 100 random rows for the default storage, four single-row inventory-in
' documents, one incoming order and one storage-out header. The reset action is enabled only while
' ResetObjects_DetailView is shown. All reads and writes go through one UnitOfWork on the view's
' data layer. It is committed after the delete phase, after each seeding phase and at the end, so
' an exception in a later phase leaves earlier phases already saved. Each seeded in-row also
' raises QTTReservedIn on the matching StorageComputed record.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Win
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports AlroNix.[Module]

Partial Public Class StorageOperation_VC
    Inherits ViewController

    ''' <summary>
    ''' Progress helper shared by every phase of the reset; each phase calls Initwork, then DoWork
    ''' per step, then FinalWork.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass

    ''' <summary>
    ''' Designer-generated setup creates aResetStorageForTest, and RegisterActions makes it known to
    ''' the framework.
    ''' </summary>
    Public Sub New()

        InitializeComponent()
        'Target required Views (via the TargetXXX properties) and create their Actions.
        RegisterActions(components)

    End Sub

    ''' <summary>
    ''' Hides the reset action by default, then enables it only for ResetObjects_DetailView, so it
    ''' cannot run from any other view.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.

        Frame.GetController(Of StorageOperation_VC).aResetStorageForTest.Active.SetItemValue("", False)

        If View.Id = "ResetObjects_DetailView" Then
            Frame.GetController(Of StorageOperation_VC).aResetStorageForTest.Active.SetItemValue("", True)
        End If


    End Sub
    ''' <summary>
    ''' Disables the action again when leaving ResetObjects_DetailView, undoing the enable done in
    ''' OnActivated.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()

        If View.Id = "ResetObjects_DetailView" Then
            Frame.GetController(Of StorageOperation_VC).aResetStorageForTest.Active.SetItemValue("", False)
        End If

    End Sub

    ''' <summary>
    ''' Runs the whole reset-and-seed sequence in one separate UnitOfWork; the view's own
    ''' ObjectSpace does not hold these changes.
    ''' </summary>
    Private Sub aResetStorageForTest_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aResetStorageForTest.Execute

        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' A UnitOfWork on the same data layer reads and writes the same database as the view but
        ' keeps its own object cache.
        Using uow As New UnitOfWork(os.Session.DataLayer)

        ' Each collection covers every persisted object of its class in this UnitOfWork; none of
        ' them is filtered.
        Dim __colStorageOutHeader As XPCollection(Of StorageOutHeader) = New XPCollection(Of StorageOutHeader)(uow)
        Dim __colStorageOutRows As XPCollection(Of StorageOutRows) = New XPCollection(Of StorageOutRows)(uow)
        Dim __colStorageInHeader As XPCollection(Of StorageInHeader) = New XPCollection(Of StorageInHeader)(uow)
        Dim __colStorageInRows As XPCollection(Of StorageInRows) = New XPCollection(Of StorageInRows)(uow)
        Dim __colStorageComputed As XPCollection(Of StorageComputed) = New XPCollection(Of StorageComputed)(uow)
        Dim __colStorageMoveEvents As XPCollection(Of StorageMoveEvents) = New XPCollection(Of StorageMoveEvents)(uow)
        Dim __colStorageOutRowsInRows As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(uow)
        Dim __colOrderInHeader As XPCollection(Of OrderInHeader) = New XPCollection(Of OrderInHeader)(uow)
        Dim __colOrderInRows As XPCollection(Of OrderInRows) = New XPCollection(Of OrderInRows)(uow)
        Dim __colDeliveryNoteOutHeader As XPCollection(Of DeliveryNoteOutHeader) = New XPCollection(Of DeliveryNoteOutHeader)(uow)
        Dim __colDeliveryNoteOutRows As XPCollection(Of DeliveryNoteOutRows) = New XPCollection(Of DeliveryNoteOutRows)(uow)
        Dim __colDeliveryNoteInHeader As XPCollection(Of DeliveryNoteInHeader) = New XPCollection(Of DeliveryNoteInHeader)(uow)
        Dim __colDeliveryNoteInRows As XPCollection(Of DeliveryNoteInRows) = New XPCollection(Of DeliveryNoteInRows)(uow)
        Dim __colStorageComputedLocations As XPCollection(Of StorageComputedLocations) = New XPCollection(Of StorageComputedLocations)(uow)
        Dim __colStoragePDACollectionHeader As XPCollection(Of StoragePDACollectionHeader) = New XPCollection(Of StoragePDACollectionHeader)(uow)
        Dim __colStoragePDACollectionRows As XPCollection(Of StoragePDACollectionRows) = New XPCollection(Of StoragePDACollectionRows)(uow)

        ' The third argument equals the number of delete steps below (16).
        _WaitFormClass.Initwork(1, 1, 16)

        _WaitFormClass.DoWork()
        ' Deletions are made in the UnitOfWork and reach the database only at CommitChanges
        ' further down.
        uow.Delete(__colStorageComputed)
        _WaitFormClass.DoWork()
        uow.Delete(__colStorageInHeader)
        _WaitFormClass.DoWork()
        uow.Delete(__colStorageInRows)
        _WaitFormClass.DoWork()
        uow.Delete(__colStorageMoveEvents)
        _WaitFormClass.DoWork()
        uow.Delete(__colStorageOutHeader)
        _WaitFormClass.DoWork()
        uow.Delete(__colStorageOutRows)
        _WaitFormClass.DoWork()
        uow.Delete(__colStorageOutRowsInRows)
        _WaitFormClass.DoWork()
        uow.Delete(__colOrderInHeader)
        _WaitFormClass.DoWork()
        uow.Delete(__colOrderInRows)
        _WaitFormClass.DoWork()
        uow.Delete(__colDeliveryNoteInHeader)
        _WaitFormClass.DoWork()
        uow.Delete(__colDeliveryNoteInRows)
        _WaitFormClass.DoWork()
        uow.Delete(__colDeliveryNoteOutHeader)
        _WaitFormClass.DoWork()
        uow.Delete(__colDeliveryNoteOutRows)
        _WaitFormClass.DoWork()
        uow.Delete(__colStorageComputedLocations)
        _WaitFormClass.DoWork()
        uow.Delete(__colStoragePDACollectionHeader)
        _WaitFormClass.DoWork()
        uow.Delete(__colStoragePDACollectionRows)
        _WaitFormClass.FinalWork()
        ' Committing the deletes first means the lookups below cannot find old StorageComputed or
        ' document records.
        uow.CommitChanges()

        ' Needs at least one product; rows pick a random index into this collection.
        Dim __colProducts As XPCollection(Of Products) = New XPCollection(Of Products)(uow)


        ' Precondition: a Storage whose CustomersFrom is flagged IsDefault must exist, since the
        ' next lines dereference it.
        Dim __StorageOutBase As Storage = uow.FindObject(Of Storage)(CriteriaOperator.Parse("CustomersFrom.IsDefault=True"))
        Dim __StorageINHeader As StorageInHeader = New StorageInHeader(uow)
        Dim rnd As New Random


        __StorageINHeader.Storage = __StorageOutBase

        ' The document number comes from this storage's in-number generator, converted to a
        ' string.
        __StorageINHeader.DocumentNumber = CStr(__StorageOutBase.NumberGeneratorIn.GetNewNumber(__StorageOutBase.NumberGeneratorIn, "", ""))
        __StorageINHeader.StorageMoveType = uow.FindObject(Of StorageMoveType)(CriteriaOperator.Parse("MoveType=?", eMoveType.InventoryIN))


        _WaitFormClass.Initwork(1, 1, 10)

        For i As Integer = 1 To 100
            _WaitFormClass.DoWork()
            Dim __StorageINRow As StorageInRows = New StorageInRows(uow)
            __StorageINRow.StorageInHeader = __StorageINHeader
            ' Random.Next excludes the upper bound, so the index is always between 0 and Count -
            ' 1.
            __StorageINRow.Products = __colProducts(rnd.Next(0, __colProducts.Count))
            ' Quantities range from 1 to 999.
            __StorageINRow.QTT_Will = rnd.Next(1, 1000)
            __StorageINRow.RowIndex = __StorageINHeader.StorageInRows.Count
            ' InTransaction evaluation also finds StorageComputed objects created earlier in this
            ' loop but not yet committed. For example, if one product is drawn twice with 5 and 7,
            ' a single record ends with 12 reserved instead of two records.
            Dim _StorageComputed As StorageComputed = uow.FindObject(Of StorageComputed)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("Products=? and Storage=?", __StorageINRow.Products, __StorageOutBase))

            If _StorageComputed Is Nothing Then
                _StorageComputed = New StorageComputed(uow)
                _StorageComputed.Storage = __StorageOutBase
                _StorageComputed.Products = __StorageINRow.Products
            End If

            ' Keeps the reserved-in total equal to the sum of the seeded row quantities for that
            ' product and storage.
            _StorageComputed.QTTReservedIn += __StorageINRow.QTT_Will
        Next

        _WaitFormClass.FinalWork()
        uow.CommitChanges()

        _WaitFormClass.Initwork(1, 1, 3)


        ' Each of the four iterations builds a separate in-document with one row. Each row reuses
        ' the product of row j of the 100-row document, so that document must already hold at
        ' least four rows.
        For j As Integer = 0 To 3
            _WaitFormClass.DoWork()
            Dim __StorageINRow As StorageInRows = New StorageInRows(uow)
            Dim __StorageINHeaderSim As StorageInHeader = New StorageInHeader(uow)
            __StorageINRow.StorageInHeader = __StorageINHeaderSim

            __StorageINRow.Products = __StorageINHeader.StorageInRows(j).Products
            __StorageINRow.QTT_Will = rnd.Next(1, 1000)
            __StorageINRow.RowIndex = __StorageINHeaderSim.StorageInRows.Count
            __StorageINHeaderSim.Storage = __StorageINHeader.Storage

            ' Draws the next number from the same in-number generator as the main document.
            __StorageINHeaderSim.DocumentNumber = CStr(__StorageINHeader.Storage.NumberGeneratorIn.GetNewNumber(__StorageOutBase.NumberGeneratorIn, "", ""))
            __StorageINHeaderSim.StorageMoveType = __StorageINHeader.StorageMoveType

            ' The 100-row phase is already committed, so this lookup finds the StorageComputed
            ' records created there.
            Dim _StorageComputed As StorageComputed = uow.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?", __StorageINRow.Products, __StorageINHeaderSim.Storage))

            If _StorageComputed Is Nothing Then
                _StorageComputed = New StorageComputed(uow)
                _StorageComputed.Storage = __StorageOutBase
                _StorageComputed.Products = __StorageINRow.Products
            End If

            _StorageComputed.QTTReservedIn += __StorageINRow.QTT_Will

        Next

        _WaitFormClass.FinalWork()
        uow.CommitChanges()


        Dim _OrderInHeader As OrderInHeader = New OrderInHeader(uow)
        Dim __colCustomers As XPCollection(Of Customers) = New XPCollection(Of Customers)(uow)
        ' The contact starts as Nothing, so the block below always creates a new contact.
        Dim __Contact As Contacts = Nothing

        ' GetObjectByKey loads the default storage's CustomersFrom by Oid into this UnitOfWork.
        _OrderInHeader.CustomersFrom = uow.GetObjectByKey(Of CustomersFrom)(__StorageINHeader.Storage.CustomersFrom.Oid)
        _OrderInHeader.Customers = __colCustomers(rnd.Next(0, __colCustomers.Count))

        If __Contact Is Nothing Then
            __Contact = New Contacts(uow)
            __Contact.FirstName = "Minta"
            __Contact.LastName = "Elek"
        End If

        _OrderInHeader.Contacts = __Contact
        ' The order's number generator comes from the OrderInParameters record tied to the same
        ' CustomersFrom, so such a record must exist.
        _OrderInHeader.OrderInParameters = uow.FindObject(Of OrderInParameters)(CriteriaOperator.Parse("CustomersFrom=?", _OrderInHeader.CustomersFrom))
        _OrderInHeader.DocumentNumber = CStr(_OrderInHeader.OrderInParameters.NumberGenerator.GetNewNumber(_OrderInHeader.OrderInParameters.NumberGenerator, "", ""))
        _OrderInHeader.PaymentOption = uow.FindObject(Of PaymentOption)(CriteriaOperator.Parse("DefaultForBusinnes=True"))
        ' The criterion 1=1 matches every object, so this returns whichever ShipmentOption is
        ' found first.
        _OrderInHeader.ShipmentOption = uow.FindObject(Of ShipmentOption)(CriteriaOperator.Parse("1=1"))

        ' Builds a storage-out header for the same storage and customer source, with the
        ' InventoryOUT move type defined for that storage.
        Dim _StorageOutHeader As StorageOutHeader = New StorageOutHeader(uow)
        _StorageOutHeader.CustomersFrom = uow.GetObjectByKey(Of CustomersFrom)(__StorageINHeader.Storage.CustomersFrom.Oid)
        _StorageOutHeader.Customers = __colCustomers(rnd.Next(0, __colCustomers.Count))
        _StorageOutHeader.Storage = __StorageINHeader.Storage
        _StorageOutHeader.DocumentNumber = CStr(__StorageOutBase.NumberGeneratorOut.GetNewNumber(__StorageOutBase.NumberGeneratorOut, "", ""))
        _StorageOutHeader.StorageMoveType = uow.FindObject(Of StorageMoveType)(CriteriaOperator.Parse("Storage=? AND MoveType=?", _StorageOutHeader.Storage, eMoveType.InventoryOUT))

        ' Final commit saves the order, contact and storage-out header; leaving the Using block
        ' disposes the UnitOfWork.
        uow.CommitChanges()

        End Using

    End Sub

End Class

' Drives purchase documents through the program's own controllers and views, as pressing their
' buttons would, and reads the results back through fresh object spaces. Each test logs on, builds
' its documents and master data under a unique name from the sales tests' NewName, commits, and
' opens a detail view in a new window. Finalizing into a storage and pressing actions go through
' helpers of SalesChainTests. The shared DialogCloser collects the messages the program shows, and
' the tests expect it empty after a successful run.
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module
Imports Sales = AlroNix.Tests.SalesChainTests

''' <summary>
''' Purchase job chains: a supplier's delivery note in finalized into a storage that never held its
''' products, run through the program's own controller as its button runs it; the stock read back.
''' </summary>
Public Class PurchaseChainTests
    ''' <summary>
    ''' The DialogCloser is shared through TestDatabase, so its messages outlive a single test.
    ''' </summary>
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    Public Sub New()
        ' xUnit builds a new instance for each test, so clearing here keeps messages of earlier
        ' tests from failing this one.
        dialogs.Messages.Clear()
    End Sub

    <Fact>
    Public Sub DeliveryNoteIn_TwoRowsOfProductsNewToTheStorageAreFinalizedIntoIt()
        Using app = LoggedOnApplication()
            Dim name As String = Sales.NewName()
            Dim os = TestDatabase.NewObjectSpace(app)
            ' The storage gets its own intake number generator and intake report; the NormalInput
            ' move type below ties it to ordinary intake.
            Dim storage = os.CreateObject(Of Storage)()
            storage.ShortName = name
            storage.NumberGeneratorIn = Generator(os, "SI" & name)
            storage.ReportIn = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = "In " & name}
            Dim input = os.CreateObject(Of StorageMoveType)()
            input.Storage = storage
            input.MoveType = eMoveType.NormalInput
            Dim note = os.CreateObject(Of DeliveryNoteInHeader)()
            note.DeliveryNoteInType = os.CreateObject(Of DeliveryNoteInType)()
            note.DeliveryNoteInType.ShortName = name
            note.DeliveryNoteInType.NumberGenerator = Generator(os, "DI" & name)
            note.DocumentNumberIn = "SUP-" & name
            note.Customers = os.CreateObject(Of Customers)()
            note.Customers.FullName = name
            note.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            note.CustomersFrom.FullName = name
            Dim piece = os.CreateObject(Of Units)()
            piece.ShortName = "db"
            Dim group = os.CreateObject(Of ProductsGroups)()
            group.Name = name
            ' This group has a parent group, unlike the top-level group of the sack note.
            group.Parent = os.CreateObject(Of ProductsGroups)()
            group.Parent.Name = "P" & name
            ' Each quantity gets a new product named name & qtt, so neither product has been in
            ' the storage before.
            For Each qtt In {3.0, 8.0}
                Dim row = os.CreateObject(Of DeliveryNoteInRows)()
                row.DeliveryNoteInHeader = note
                row.Products = os.CreateObject(Of Products)()
                row.Products.ShortName = name & qtt
                row.Products.Units = piece
                row.Products.ProductGroups = group
                row.QTT = qtt
            Next
            ' Everything is committed before the window opens, so the controller works on stored
            ' objects.
            os.CommitChanges()
            Dim window = app.CreateWindow(TemplateContext.View, Nothing, False)
            window.SetView(app.CreateDetailView(os, "DeliveryNoteInHeader_DetailView", True, note))
            ' The quantities read back from the storage must equal the two row quantities, 3 and
            ' 8.
            Assert.Equal({3.0, 8.0}, Sales.FinalizedIntoStorage(app, window, storage, input))
            Assert.Empty(dialogs.Messages)
            Using check = TestDatabase.NewObjectSpace(app)
                ' After finalizing, no stock row of this storage may keep a quantity reserved for
                ' intake, and the note must be locked.
                Assert.All(New XPCollection(Of StorageComputed)(check.Session, CriteriaOperator.Parse("Storage.Oid=?", storage.Oid)), Sub(c) Assert.Equal(0.0, c.QTTReservedIn))
                Assert.False(check.GetObjectByKey(Of DeliveryNoteInHeader)(note.Oid).IsEditable)
            End Using
        End Using
    End Sub

    ''' <summary>A note of one row of 5 sacks (unit "zsák") of a product of a top-level group, of no order; its window.</summary>
    Private Shared Function SackNoteWindow(ByVal app As XafApplication, ByVal os As XPObjectSpace, ByVal name As String) As Window
        Dim note = os.CreateObject(Of DeliveryNoteInHeader)()
        note.DeliveryNoteInType = os.CreateObject(Of DeliveryNoteInType)()
        note.DeliveryNoteInType.NumberGenerator = Generator(os, "DS" & name)
        note.DocumentNumberIn = "SUP-" & name
        note.Customers = New Customers(os.Session) With {.FullName = name}
        note.CustomersFrom = New CustomersFrom(os.Session) With {.FullName = name}
        Dim sack = os.CreateObject(Of DeliveryNoteInRows)()
        sack.DeliveryNoteInHeader = note
        sack.Products = os.CreateObject(Of Products)()
        sack.Products.ShortName = "S" & name
        sack.Products.Units = New Units(os.Session) With {.ShortName = "zsák"}
        ' The group is given no parent, which makes it top-level.
        sack.Products.ProductGroups = New ProductsGroups(os.Session) With {.Name = "G" & name}
        sack.QTT = 5
        ' The note is committed before its window is built, so the caller gets a view of a stored
        ' document.
        os.CommitChanges()
        Dim window = app.CreateWindow(TemplateContext.View, Nothing, False)
        window.SetView(app.CreateDetailView(os, "DeliveryNoteInHeader_DetailView", True, note))
        Return window
    End Function

    <Fact>
    Public Sub DeliveryNoteIn_SacksOfATopLevelGroupGoIntoAStorageWithoutIntakeReportAndANoteOfNoOrderIsCancelled()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app), name As String = Sales.NewName()
            ' Unlike the first test, this storage has no ReportIn.
            Dim storage As New Storage(os.Session) With {.ShortName = name, .NumberGeneratorIn = Generator(os, "SS" & name)}
            Dim input As New StorageMoveType(os.Session) With {.Storage = storage, .MoveType = eMoveType.NormalInput}
            Assert.Equal({5.0}, Sales.FinalizedIntoStorage(app, SackNoteWindow(app, os, name), storage, input))
            Assert.Empty(dialogs.Messages)
            ' The second note lives in its own object space and uses the suffix C, so its
            ' generator, products and group get names distinct from the first note's.
            Dim cancelled = SackNoteWindow(app, TestDatabase.NewObjectSpace(app), name & "C")
            Dim note = CType(cancelled.View.CurrentObject, DeliveryNoteInHeader)
            ' Storno is pressed on a note that was never finalized.
            Sales.Press(Of DeliveryNoteInVC)(cancelled, "aStorno_DeliveryNoteIn")
            Using check = TestDatabase.NewObjectSpace(app)
                ' A new object space reads the committed flag rather than the one in memory.
                Assert.True(check.GetObjectByKey(Of DeliveryNoteInHeader)(note.Oid).IsStorno)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub InvoiceRowsPivot_ShowsTheClosedInvoiceRowsOfItsCompanyInAPivotGrid()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            ' The expected quantities 2 and 3 are those of the rows of the invoice FinalInvoice
            ' builds.
            Dim invoice = Sales.FinalInvoice(os, Nothing)
            Dim pivot = os.CreateObject(Of InvoiceRowsPivot)()
            ' The pivot is narrowed to the invoice's number and company.
            pivot.ShortName = invoice.DocumentNumber
            pivot.CustomersFrom = invoice.CustomersFrom
            pivot.ViewMode = eViewMode.ePivotView
            os.CommitChanges()
            Dim window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim view = app.CreateDetailView(os, "InvoiceRowsPivot_DetailView", True, pivot)
            window.SetView(view)
            ' The view control must be created so the pivot list editor has a grid with a
            ' DataSource to read.
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            Dim rows = CType(view.FindItem("InvoiceRows_Pivot"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            Dim grid = CType(rows.Editor, DevExpress.ExpressApp.PivotGrid.Win.PivotGridListEditor).PivotGridControl
            ' Sorting makes the check independent of the grid's row order.
            Assert.Equal({2.0, 3.0}, CType(grid.DataSource, IEnumerable).Cast(Of InvoiceRows)().Select(Function(r) r.QTT).OrderBy(Function(q) q).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub OfferIn_ANewOfferIsSavedAsNoStorno()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim offer = os.CreateObject(Of OfferInHeader)()
            offer.DocumentNumber = Sales.NewName()
            os.CommitChanges()
            Using check = TestDatabase.NewObjectSpace(app)
                ' The saved offer is read back through a new object space, so the stored IsStorno
                ' value is checked.
                Assert.False(check.GetObjectByKey(Of OfferInHeader)(offer.Oid).IsStorno)
            End Using
        End Using
    End Sub
End Class

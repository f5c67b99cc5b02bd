' Checks offer-out and pricing-action logic through the program's views and objects. The document
' body editor of an offer must be created only after the last header field is set through its
' editor, and must then carry the header's mail-merge record. A row's list price must take the
' discount of the product's current group. Generating a pricing action on an unsaved header must
' pick products by its criterion and store the rows. Objects are built in one object space, and
' committed results are read back from a fresh one.
Imports DevExpress.ExpressApp.Editors
Imports AlroNix.Module

''' <summary>
''' A new offer out in the program's window: its document body (on the layout group Item3, hidden
''' while the header is incomplete) gets its editor, filled with the header's mail-merge data,
''' only once the header is filled.
''' </summary>
Public Class OfferFormChainTests
    <Fact>
    Public Sub NewOfferOut_DocumentBodyIsMadeOnceTheHeaderIsFilled()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim offer = os.CreateObject(Of OfferOutHeader)()
            Dim window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim view = app.CreateDetailView(os, "OfferOutHeader_DetailView", True, offer)
            window.SetView(view)
            ' Creating the view's controls runs the layout, which decides whether the DocumentBody
            ' item gets a control at all.
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            Dim body = view.FindItem("DocumentBody")
            ' Still Nothing here, because the header's fields are still empty.
            Assert.Null(body.Control)
            offer.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            Dim contact = os.CreateObject(Of Contacts)()
            contact.Customers = os.CreateObject(Of Customers)()
            contact.Customers.FullName = "Partner " & SalesChainTests.NewName()
            offer.Contact = contact ' sets the customer too
            offer.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            offer.PaymentOption = os.CreateObject(Of PaymentOption)()
            ' the last header field, chosen in its editor, shows the tab page
            Dim parameters = os.CreateObject(Of OfferOutParameters)()
            parameters.CustomersFrom = offer.CustomersFrom
            ' The value is set through the property editor rather than the property, following the
            ' editor path by which the last header field completes the header.
            CType(view.FindItem("OfferOutParameters"), PropertyEditor).PropertyValue = parameters
            ' The body control must hold exactly one rich edit control; Single throws otherwise.
            Dim editor = CType(body.Control, AlroNix.Module.Win.RichEditUserControl).Controls.OfType(Of DevExpress.XtraRichEdit.RichEditControl)().Single()
            ' The mail-merge source must be a list with exactly one OfferOutRTF record, built from
            ' the filled header.
            Dim merged = CType(editor.Options.MailMerge.DataSource, IList(Of OfferOutRTF)).Single()
            Assert.Equal(offer.Customers.FullName, merged.Partner_Teljesnév)
        End Using
    End Sub

    <Fact>
    Public Sub OfferOutRowTakesTheDiscountOfItsProductsGroupListedSecondInThePricing()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim offer = os.CreateObject(Of OfferOutHeader)()
            offer.Customers = os.CreateObject(Of Customers)()
            offer.Customers.Pricing = os.CreateObject(Of Pricing)()
            offer.OfferOutParameters = os.CreateObject(Of OfferOutParameters)()
            offer.OfferOutParameters.OfferOutMainType = eOfferOutMainType.eFromProducts
            offer.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            Dim product = os.CreateObject(Of Products)()
            product.ListPriceOutHUF = 1000
            ' Two discounts of 10 and 20 percent, each on a new group of its own. The loop leaves
            ' the product in the second group.
            For Each percent In {10.0, 20.0}
                Dim discount = os.CreateObject(Of PricingProductsGroups)()
                discount.Pricing = offer.Customers.Pricing
                discount.ProductsGroups = os.CreateObject(Of ProductsGroups)()
                discount.DiscountPercent = percent
                product.ProductGroups = discount.ProductsGroups
            Next
            offer.row_QTT = 1
            offer.row_Products = product
            ' A list price of 1000 less the second group's 20 percent gives 800; the first group's
            ' 10 percent would give 900.
            Assert.Equal(800.0, offer.row_ListPriceHUF)
        End Using
    End Sub

    <Fact>
    Public Sub PricingActionGeneratedOnANewHeaderTakesTheProductsOfItsCriterion()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim product = os.CreateObject(Of Products)()
            product.ShortName = SalesChainTests.NewName()
            product.ListPriceOutHUF = 1000
            os.CommitChanges()
            ' a new header, its criterion typed in and not saved yet
            Dim header = os.CreateObject(Of PricingActionHeader)()
            ' The criterion uses the product's fresh ShortName so that it matches this product
            ' alone.
            header.Criterion = "ShortName='" & product.ShortName & "'"
            ' The action runs on a detail view of the header while the header is still unsaved.
            Run(Of PricingActionVC)(window, app.CreateDetailView(os, "PricingActionHeader_DetailView", True, header), "aGeneratePricingAction")
            Using check = TestDatabase.NewObjectSpace(app)
                ' Read through a new object space, so the action must have committed both the
                ' header and its row. Single fails on zero rows or on several.
                Dim row = check.GetObjectByKey(Of PricingActionHeader)(header.Oid).PricingActionRows.Cast(Of PricingActionRows)().Single()
                Assert.Equal(product.Oid, row.Products.Oid)
            End Using
        End Using
    End Sub
End Class

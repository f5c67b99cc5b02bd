' Checks single property editors of detail views built with the Windows editors: a typed number is
' written to its member only when it parses, and lookup editors list only the objects their data
' source rules allow for the object being edited. Each test builds objects in a fresh object space
' and asks an editor, found by member name through Editor, for its written value or its lookup
' objects.
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win
Imports DevExpress.ExpressApp.Win.Editors

''' <summary>
''' The editors of the program's detail views: a typed number reaches its member as the member's
''' type (text that does not parse is not written); a lookup lists what its member's
''' DataSourceProperty and DataSourceCriteria allow for the edited object.
''' </summary>
Public Class FormsTests
    Private Shared Function Editor(ByVal app As DevExpress.ExpressApp.XafApplication, ByVal os As IObjectSpace, ByVal obj As Object, ByVal member As String) As PropertyEditor
        Dim view = app.CreateDetailView(os, obj)
        ' The view switches to the WinForms editors before its items are read; First throws if the
        ' view has no editor for the member.
        WinViews.UseWindowsEditors(view)
        Return view.GetItems(Of PropertyEditor)().First(Function(pe) pe.PropertyName = member)
    End Function

    <Fact>
    Public Sub TypedNumberIsWrittenAsTheMembersType()
        Using app = TestDatabase.UpdatedApplication(), os = app.CreateObjectSpace()
            Dim product = os.CreateObject(Of Products)()
            Dim price = Editor(app, os, product, "ListPriceInHUF")
            price.ControlValue = "1500.5"
            price.WriteValue()
            Assert.Equal(1500.5, product.ListPriceInHUF)
            ' Text that does not parse leaves the member at the last written 1500.5.
            price.ControlValue = "15x"
            price.WriteValue()
            Assert.Equal(1500.5, product.ListPriceInHUF)
        End Using
    End Sub

    <Fact>
    Public Sub LookupListsWhatTheMembersDataSourceAllows()
        Using app = TestDatabase.UpdatedApplication(), os = app.CreateObjectSpace()
            Dim from1 = os.CreateObject(Of CustomersFrom)(), from2 = os.CreateObject(Of CustomersFrom)()
            Dim parameters1 = os.CreateObject(Of OfferOutParameters)(), parameters2 = os.CreateObject(Of OfferOutParameters)()
            parameters1.CustomersFrom = from1
            parameters2.CustomersFrom = from2
            Dim customer = os.CreateObject(Of Customers)(), other = os.CreateObject(Of Customers)()
            Dim contact = os.CreateObject(Of Contacts)(), otherContact = os.CreateObject(Of Contacts)()
            contact.Customers = customer
            otherContact.Customers = other
            os.CommitChanges()
            Dim offer = os.CreateObject(Of OfferOutHeader)()
            offer.CustomersFrom = from1
            Dim contacts = CType(Editor(app, os, offer, "Contact"), LookupPropertyEditor)
            ' With no customer chosen, contacts of any customer are listed; once the offer's
            ' customer is set, only that customer's contact remains.
            Assert.Contains(otherContact, contacts.LookupObjects().Cast(Of Object)())
            offer.Customers = customer
            Assert.Equal(New Object() {contact}, contacts.LookupObjects().Cast(Of Object)().ToArray())
            ' The parameters lookup keeps only the parameters of the offer's company, from1.
            Dim offerParameters = CType(Editor(app, os, offer, "OfferOutParameters"), LookupPropertyEditor).LookupObjects().Cast(Of Object)()
            Assert.Contains(parameters1, offerParameters)
            Assert.DoesNotContain(parameters2, offerParameters)
        End Using
    End Sub

    <Fact>
    Public Sub ParentLookupOfAJobNumberOffersNeitherItselfNorItsDescendants()
        Using app = TestDatabase.UpdatedApplication(), os = app.CreateObjectSpace()
            Dim top = os.CreateObject(Of JobNumberObjects)(), child = os.CreateObject(Of JobNumberObjects)()
            Dim grandchild = os.CreateObject(Of JobNumberObjects)(), other = os.CreateObject(Of JobNumberObjects)()
            child.ParentObject = top
            grandchild.ParentObject = child
            os.CommitChanges()
            ' The child and grandchild of top are left out as well as top itself, while the
            ' unrelated other is listed.
            Dim parents = CType(Editor(app, os, top, "ParentObject"), LookupPropertyEditor).LookupObjects().Cast(Of Object)().ToList()
            Assert.Contains(other, parents)
            Assert.DoesNotContain(top, parents)
            Assert.DoesNotContain(child, parents)
            Assert.DoesNotContain(grandchild, parents)
        End Using
    End Sub
End Class

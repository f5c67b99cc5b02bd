Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports View = DevExpress.ExpressApp.View
Imports AlroNix.Module

''' <summary>
''' The real estate chain through the program's own controllers: a building group with its
''' apartments, the price list generated from them, a lead selecting them from the price list and
''' reserving one; the rules the chain rests on.
''' </summary>
Public Class EstateChainTests
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    Public Sub New()
        dialogs.Messages.Clear()
    End Sub

    Private Shared Function NewName() As String
        Return "E" & Guid.NewGuid().ToString("N").Substring(0, 9)
    End Function

    Private Shared Function LoggedOnApplication() As AlroNixWindowsFormsApplication
        TestDatabase.UpdatedApplication().Dispose()
        TestDatabase.UseSignInService()
        Dim app = AlroNixWindowsFormsApplication.CreateApplication()
        app.Setup()
        app.Logon(New ChangeLogon With {.UserName = "SysAdmin", .Password = "SysAdmin", .Company = "ALRONIX_TEST"})
        Return app
    End Function

    ''' <summary>A group with one stairway and floor, its parameters for the owner company (VAT 27%), and an apartment per (net area, net HUF price per m², for sale).</summary>
    Private Shared Function NewGroup(ByVal os As XPObjectSpace, ParamArray apartments As Tuple(Of Double, Double, Boolean)()) As ImmovablesGroups
        Dim name As String = NewName()
        Dim group = os.CreateObject(Of ImmovablesGroups)()
        group.ShortName = name
        group.UniqueTag = name
        Dim stair = os.CreateObject(Of Stairways)()
        stair.UniqueTag = "1"
        stair.ImmovablesGroups = group
        Dim floor = os.CreateObject(Of Floors)()
        floor.UniqueTag = "2"
        floor.ImmovablesGroups = group
        Dim owner = os.CreateObject(Of CustomersFrom)()
        owner.Name = name
        Dim parameters = os.CreateObject(Of ImmovablesGroupsParameters)()
        parameters.ImmovablesGroups = group
        parameters.CustomersFrom = owner
        parameters.VAT = os.CreateObject(Of VAT)()
        parameters.VAT.ShortName = name
        parameters.VAT.KeyValue = 0.27
        Dim tag As Integer = 0
        For Each a In apartments
            Dim flat = os.CreateObject(Of Apartments)()
            flat.ImmovableGroups = group
            flat.Stairway = stair
            flat.Floor = floor
            tag += 1
            flat.UniqueTag = tag.ToString("00")
            flat.CustomersOwner = owner
            flat.AreaPriceNettoHUF = a.Item2
            flat.AreaNetto = a.Item1
            flat.CanForSale = a.Item3
        Next
        os.CommitChanges()
        Return group
    End Function

    ''' <summary>Saves a price list of the group and runs Run query on its detail view, as its button does.</summary>
    Private Shared Function GeneratedPriceList(ByVal app As XafApplication, ByVal window As Window, ByVal group As ImmovablesGroups) As ImmovablesPriceListHeader
        Dim os = TestDatabase.NewObjectSpace(app)
        Dim header = os.CreateObject(Of ImmovablesPriceListHeader)()
        header.ShortName = group.ShortName
        header.ImmovablesGroups = os.GetObject(group)
        os.CommitChanges()
        window.SetView(app.CreateDetailView(os, "ImmovablesPriceListHeader_DetailView", True, header))
        CType(window.GetController(Of ImmovablesPriceListVC)().Actions("aGenerateIPriceList"), SimpleAction).DoExecute()
        Return header
    End Function

    ''' <summary>The nested list view of a collection member of the detail view shown in the window.</summary>
    Private Shared Function Nested(ByVal window As Window, ByVal member As String) As DevExpress.ExpressApp.Editors.ListPropertyEditor
        Return CType(CType(window.View, DetailView).FindItem(member), DevExpress.ExpressApp.Editors.ListPropertyEditor)
    End Function

    ''' <summary>A saved lead on the price list, its detail view shown, both price list apartments taken by Select immovables.</summary>
    Private Shared Function LeadWithApartments(ByVal app As XafApplication, ByVal window As Window, ByVal header As ImmovablesPriceListHeader) As CRMEstate_Leads
        Dim os = TestDatabase.NewObjectSpace(app)
        ' the reservation's task goes to the salesperson of the user
        Dim user = os.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(os.GetKeyValue(SecuritySystem.CurrentUser))
        Dim person = If(os.FindObject(Of HRPerson)(CriteriaOperator.Parse("User=?", user)), os.CreateObject(Of HRPerson)())
        person.User = user
        Dim lead = os.CreateObject(Of CRMEstate_Leads)()
        lead.HRPerson = person
        lead.LastName = NewName()
        lead.ImmovablesPriceListHeader = os.GetObject(header)
        os.CommitChanges()
        window.SetView(app.CreateDetailView(os, "CRMEstate_Leads_DetailView", True, lead))
        Dim rows = Nested(window, "Apartments")
        rows.ListView.SetSelection(rows.ListView.CollectionSource.List.Cast(Of Object)().ToArray())
        CType(rows.Frame.GetController(Of CRMEstateVC)().Actions("aSelectImmovables_Apartments"), SimpleAction).DoExecute()
        Return lead
    End Function

    ''' <summary>Selects the lead's first immovable and accepts Create reservation's popup after fill.</summary>
    Private Shared Function Reserve(ByVal app As XafApplication, ByVal window As Window, ByVal fill As Action(Of CRMEstate_Leads_Immovables_Reservation_Popup)) As Boolean
        Dim chosen = Nested(window, "CRMEstate_Leads_Immovables").ListView
        chosen.SetSelection({chosen.CollectionSource.List(0)})
        Dim action = CType(window.GetController(Of CRMEstateVC)().Actions("aCreateImmovablesReservation"), PopupWindowShowAction)
        Dim dialog As New DevExpress.ExpressApp.SystemModule.DialogController()
        Dim popup = app.CreateWindow(TemplateContext.PopupWindow, {dialog}, False)
        popup.SetView(action.GetPopupWindowParams().View)
        fill(CType(popup.View.CurrentObject, CRMEstate_Leads_Immovables_Reservation_Popup))
        Return action.Accept(popup, dialog)
    End Function

    <Fact>
    Public Sub EstateChain_ApartmentsArePriceListedSelectedByALeadAndReserved()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim group = NewGroup(TestDatabase.NewObjectSpace(app), Tuple.Create(50.0, 1000000.0, True), Tuple.Create(60.0, 800000.0, True))
            Dim header = GeneratedPriceList(app, window, group)
            Dim lead = LeadWithApartments(app, window, header)
            Assert.True(Reserve(app, window, Sub(p) p.DateFrom = New DateTime(2027, 3, 1, 9, 30, 0)))

            Dim os = TestDatabase.NewObjectSpace(app)
            Dim taken = os.GetObjects(Of CRMEstate_Leads_Immovables)(CriteriaOperator.Parse("CRMEstate_Leads.Oid=?", lead.Oid)).OrderBy(Function(i) CType(i.Immovables, Apartments).UniqueTag).ToList()
            Assert.Equal({50000000.0, 48000000.0}, taken.Select(Function(i) i.ListPriceNettoHUF))
            Assert.Equal({63500000.0, 60960000.0}, taken.Select(Function(i) i.ListPriceBruttoHUF)) ' with the VAT of the group's parameters
            Assert.Equal(15000000.0, taken(0).ParcelPriceNettoHUF) ' the default 30% of the price is the parcel's
            Assert.Equal(35000000.0, taken(0).SuperstructurePriceNettoHUF)
            Dim reservation = os.FindObject(Of CRMEstate_Leads_Immovables_Reservation)(CriteriaOperator.Parse("CRMEstate_Leads_Immovables.CRMEstate_Leads.Oid=?", lead.Oid))
            Assert.Equal(New DateTime(2027, 3, 1, 12, 0, 0), reservation.DateFrom) ' both ends move to noon
            Assert.Equal(New DateTime(2027, 3, 4, 12, 0, 0), reservation.DateTo)
            Assert.Empty(dialogs.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub PriceListTakesOnlyTheGroupsApartmentsForSaleOrRentAndRunAgainReplacesItsRows()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim group = NewGroup(TestDatabase.NewObjectSpace(app), Tuple.Create(40.0, 500000.0, True), Tuple.Create(70.0, 500000.0, False))
            Dim header = GeneratedPriceList(app, window, group)
            CType(window.GetController(Of ImmovablesPriceListVC)().Actions("aGenerateIPriceList"), SimpleAction).DoExecute()

            Dim rows = TestDatabase.NewObjectSpace(app).GetObjects(Of ImmovablesPriceListRowsA)(CriteriaOperator.Parse("ImmovablesPriceListHeader.Oid=?", header.Oid))
            Assert.Equal(1, rows.Count)
            Assert.Equal(20000000.0, rows(0).ListPriceNettoHUF)
            Assert.Equal(25000000.0, rows(0).ListPriceBruttoHUF)
            Assert.Equal(625000.0, rows(0).AreaListPriceBruttoHUF) ' brutto price per m² of the 40 m²
        End Using
    End Sub

    <Fact>
    Public Sub AReservedImmovableIsNotReservedAgainForAnOverlappingTime()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim group = NewGroup(TestDatabase.NewObjectSpace(app), Tuple.Create(30.0, 100000.0, True))
            Dim lead = LeadWithApartments(app, window, GeneratedPriceList(app, window, group))
            Assert.True(Reserve(app, window, Sub(p) p.DateFrom = New DateTime(2027, 5, 10)))
            ' the popup proposes the three days after the reservation; the user moves it back by a day
            Dim overlapping As Exception = Record.Exception(Sub() Reserve(app, window, Sub(p) p.DateFrom = p.DateFrom.AddDays(-1)))
            ' touching ends pass: the next reservation may start the day the first one ends
            Assert.True(Reserve(app, window, Sub(p) p.DateFrom = New DateTime(2027, 5, 13)))

            Assert.Contains("valószínű van már foglalás erre az intervallumra", overlapping.Message)
            Dim stored = TestDatabase.NewObjectSpace(app).GetObjects(Of CRMEstate_Leads_Immovables_Reservation)(CriteriaOperator.Parse("CRMEstate_Leads_Immovables.CRMEstate_Leads.Oid=?", lead.Oid))
            Assert.Equal({10, 13}, stored.Select(Function(r) r.DateFrom.Day).OrderBy(Function(d) d))
        End Using
    End Sub
End Class

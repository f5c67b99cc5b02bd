' Drives the real estate features the way a user would: objects are created and committed in fresh
' object spaces, one window is given detail views with SetView, and controller actions are fetched
' by id from that window or from a nested list's frame and executed. Helpers build the chain in
' order: NewGroup commits a group with apartments, GeneratedPriceList saves a header and generates
' its rows, LeadWithApartments attaches a lead and takes every price list apartment, and Reserve
' accepts the reservation popup through Accept. Each helper leaves its own view in the window, so
' the next helper's controller lookups find the controllers of that view. Most results are read
' back through a new object space, so the asserted values are those that were committed.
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
        ' xUnit creates a new instance of the class for each test, so the messages are cleared
        ' before every test and each Assert.Empty(dialogs.Messages) sees only what that test
        ' produced.
        dialogs.Messages.Clear()
    End Sub

    Private Shared Function NewName() As String
        ' The result is a letter plus the first nine hex digits of a new GUID (the "N" format has
        ' no dashes), ten characters in all; each call differs, so names and unique tags set from
        ' it differ from those of earlier objects.
        Return "E" & Guid.NewGuid().ToString("N").Substring(0, 9)
    End Function

    ''' <summary>A group with one stairway and floor, its parameters for the owner company (VAT 27%), and an apartment per (net area, net HUF price per m², for sale).</summary>
    Private Shared Function NewGroup(ByVal os As XPObjectSpace, ParamArray apartments As Tuple(Of Double, Double, Boolean)()) As ImmovablesGroups
        ' The same name goes to the group's short name and unique tag, to the owner company and to
        ' the VAT record.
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
        ' Apartments get the tags 01, 02, ... in argument order; the tests that sort by UniqueTag
        ' rely on this to line results up with the tuples passed in.
        Dim tag As Integer = 0
        For Each a In apartments
            Dim flat = os.CreateObject(Of Apartments)()
            flat.ImmovableGroups = group
            flat.Stairway = stair
            flat.Floor = floor
            tag += 1
            flat.UniqueTag = tag.ToString("00")
            flat.CustomersOwner = owner
            ' Item2 is the net HUF price per m² and Item1 the net area, so a 50 m² flat at
            ' 1,000,000 is listed at 50,000,000 net.
            flat.AreaPriceNettoHUF = a.Item2
            flat.AreaNetto = a.Item1
            flat.CanForSale = a.Item3
        Next
        ' One commit saves the whole graph; the callers then read the group into their own object
        ' spaces with GetObject.
        os.CommitChanges()
        Return group
    End Function

    ''' <summary>Saves a price list of the group and runs Run query on its detail view, as its button does.</summary>
    Private Shared Function GeneratedPriceList(ByVal app As XafApplication, ByVal window As Window, ByVal group As ImmovablesGroups) As ImmovablesPriceListHeader
        ' The header lives in a new object space that also becomes the detail view's space, so the
        ' generated rows are committed apart from the caller's objects.
        Dim os = TestDatabase.NewObjectSpace(app)
        Dim header = os.CreateObject(Of ImmovablesPriceListHeader)()
        header.ShortName = group.ShortName
        header.ImmovablesGroups = os.GetObject(group)
        os.CommitChanges()
        ' The header's view is set before GetController, so the price list controller returned is
        ' the one bound to this view, and its action works on this header.
        window.SetView(app.CreateDetailView(os, "ImmovablesPriceListHeader_DetailView", True, header))
        CType(window.GetController(Of ImmovablesPriceListVC)().Actions("aGenerateIPriceList"), SimpleAction).DoExecute()
        Return header
    End Function

    ''' <summary>The nested list view of a collection member of the detail view shown in the window.</summary>
    Private Shared Function Nested(ByVal window As Window, ByVal member As String) As DevExpress.ExpressApp.Editors.ListPropertyEditor
        ' The cast throws an InvalidCastException if the member is not shown as a nested list
        ' editor.
        Return CType(CType(window.View, DetailView).FindItem(member), DevExpress.ExpressApp.Editors.ListPropertyEditor)
    End Function

    ''' <summary>A saved lead on the price list, its detail view shown, both price list apartments taken by Select immovables.</summary>
    Private Shared Function LeadWithApartments(ByVal app As XafApplication, ByVal window As Window, ByVal header As ImmovablesPriceListHeader) As CRMEstate_Leads
        Dim os = TestDatabase.NewObjectSpace(app)
        ' the reservation's task goes to the salesperson of the user
        Dim user = os.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(os.GetKeyValue(SecuritySystem.CurrentUser))
        ' If returns its first argument when that is not Nothing, so an existing person of the
        ' current user is reused and a new one is created only when none is found.
        Dim person = If(os.FindObject(Of HRPerson)(CriteriaOperator.Parse("User=?", user)), os.CreateObject(Of HRPerson)())
        person.User = user
        Dim lead = os.CreateObject(Of CRMEstate_Leads)()
        lead.HRPerson = person
        lead.LastName = NewName()
        lead.ImmovablesPriceListHeader = os.GetObject(header)
        os.CommitChanges()
        window.SetView(app.CreateDetailView(os, "CRMEstate_Leads_DetailView", True, lead))
        Dim rows = Nested(window, "Apartments")
        ' Every row of the nested Apartments list is selected, so the select action takes all
        ' apartments of the price list.
        rows.ListView.SetSelection(rows.ListView.CollectionSource.List.Cast(Of Object)().ToArray())
        ' The action comes from the nested list's frame, whose controllers serve that list rather
        ' than the lead's detail view.
        CType(rows.Frame.GetController(Of CRMEstateVC)().Actions("aSelectImmovables_Apartments"), SimpleAction).DoExecute()
        Return lead
    End Function

    ''' <summary>Selects the lead's first immovable and accepts Create reservation's popup after fill.</summary>
    Private Shared Function Reserve(ByVal app As XafApplication, ByVal window As Window, ByVal fill As Action(Of CRMEstate_Leads_Immovables_Reservation_Popup)) As Boolean
        Dim chosen = Nested(window, "CRMEstate_Leads_Immovables").ListView
        ' Only the first row of the lead's immovables list is selected; with several immovables
        ' the reservation goes to whichever the list shows first.
        chosen.SetSelection({chosen.CollectionSource.List(0)})
        Return Accept(app, CType(window.GetController(Of CRMEstateVC)().Actions("aCreateImmovablesReservation"), PopupWindowShowAction), fill)
    End Function

    ''' <summary>Opens the action's popup in a popup window with OK and Cancel, as the program does, lets the user fill its object, and presses OK.</summary>
    Private Shared Function Accept(Of T)(ByVal app As XafApplication, ByVal action As PopupWindowShowAction, ByVal fill As Action(Of T)) As Boolean
        ' The popup window gets a DialogController, as an OK and Cancel popup does; T is the popup
        ' object's type, so callers fill a typed object, and the Boolean returned is what the
        ' action's Accept reports.
        Dim dialog As New DevExpress.ExpressApp.SystemModule.DialogController()
        Dim popup = app.CreateWindow(TemplateContext.PopupWindow, {dialog}, False)
        ' The view from GetPopupWindowParams is set on the window before fill, so the object
        ' filled is the one the action then accepts.
        popup.SetView(action.GetPopupWindowParams().View)
        fill(CType(popup.View.CurrentObject, T))
        Return action.Accept(popup, dialog)
    End Function

    ''' <summary>
    ''' The apartment's node is captured before the delete; a new apartment with the same group,
    ''' stairway, floor and tag, committed after the delete, must point at that same node.
    ''' </summary>
    <Fact>
    Public Sub AnApartmentSavedUnderTheTagOfADeletedOneIsLinkedToItsNode()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim group = NewGroup(os, Tuple.Create(50.0, 1000.0, True))
            Dim old = os.GetObjects(Of Apartments)(CriteriaOperator.Parse("ImmovableGroups=?", group)).Single()
            Dim node = old.UniqueObjects
            os.Delete(old)
            os.CommitChanges()
            Dim flat = os.CreateObject(Of Apartments)()
            flat.ImmovableGroups = group
            flat.Stairway = old.Stairway
            flat.Floor = old.Floor
            flat.UniqueTag = old.UniqueTag
            os.CommitChanges()
            ' A fresh object space reads the link from the database rather than from the cached
            ' object.
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.Equal(node.Oid, check.GetObjectByKey(Of Apartments)(flat.Oid).UniqueObjects?.Oid)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The first save has no apartment and the second an apartment tagged "*"; both must be stopped
    ''' by validation, and only the save with the group's real flat goes through.
    ''' </summary>
    <Fact>
    Public Sub AHostelIsSavedUnderItsApartmentsNodeAndWithoutAnApartmentOrItsNodeTheSaveIsStoppedByTheCheck()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim group = NewGroup(os, Tuple.Create(50.0, 1000.0, True))
            Dim flat = os.GetObjects(Of Apartments)(CriteriaOperator.Parse("ImmovableGroups=?", group)).Single()
            Dim hostel = os.CreateObject(Of StudentHostel)()
            hostel.ImmovableGroups = group
            hostel.UniqueTag = "07"
            window.SetView(app.CreateDetailView(os, "StudentHostel_DetailView", True, hostel))
            Dim save = window.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction
            Assert.Throws(Of DevExpress.Persistent.Validation.ValidationException)(Sub() save.DoExecute())
            ' an apartment saved with the tag "*" has no node
            hostel.Apartments = os.CreateObject(Of Apartments)()
            hostel.Apartments.ImmovableGroups = group
            hostel.Apartments.Stairway = flat.Stairway
            hostel.Apartments.Floor = flat.Floor
            hostel.Apartments.UniqueTag = "*"
            Assert.Throws(Of DevExpress.Persistent.Validation.ValidationException)(Sub() save.DoExecute())
            hostel.Apartments = flat
            save.DoExecute()
            ' The hostel's node text is its apartment's node text with "-07", the hostel's own
            ' tag, appended: a node shown as X gives X-07.
            Assert.Equal(hostel.Apartments.UniqueObjects.ToString() & "-07", hostel.UniqueObjects.ToString())
        End Using
    End Sub

    ''' <summary>
    ''' Rooms of 10 and 20 m² make 30 m², and at 100 per m² that is 3,000, the value asserted as the
    ''' gross price; no VAT is set on this office.
    ''' </summary>
    <Fact>
    Public Sub AnOfficeSavesTheGrossPriceOfItsLocalitiesAreas()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim office = os.CreateObject(Of Offices)()
            office.UniqueTag = "*"
            office.AreaPriceNettoHUF = 100
            For Each area In {10.0, 20.0}
                Dim room = os.CreateObject(Of LocalityLists)()
                room.AreaNetto = area
                room.Offices = office
            Next
            os.CommitChanges()
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.Equal(3000.0, check.GetObjectByKey(Of Offices)(office.Oid).PriceBruttoHUF)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub EstateChain_ApartmentsArePriceListedSelectedByALeadAndReserved()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            ' Apartment 01 is 50 m² at 1,000,000 per m², apartment 02 is 60 m² at 800,000.
            Dim group = NewGroup(TestDatabase.NewObjectSpace(app), Tuple.Create(50.0, 1000000.0, True), Tuple.Create(60.0, 800000.0, True))
            Dim header = GeneratedPriceList(app, window, group)
            Dim lead = LeadWithApartments(app, window, header)
            Assert.True(Reserve(app, window, Sub(p) p.DateFrom = New DateTime(2027, 3, 1, 9, 30, 0)))

            Dim os = TestDatabase.NewObjectSpace(app)
            ' Sorting by the apartment's tag puts 01 (50 m²) first, matching the order of the
            ' expected arrays.
            Dim taken = os.GetObjects(Of CRMEstate_Leads_Immovables)(CriteriaOperator.Parse("CRMEstate_Leads.Oid=?", lead.Oid)).OrderBy(Function(i) CType(i.Immovables, Apartments).UniqueTag).ToList()
            ' 50 × 1,000,000 = 50,000,000 and 60 × 800,000 = 48,000,000 net; at the 27% of
            ' NewGroup these become 63,500,000 and 60,960,000, and 30% of 50,000,000 is
            ' 15,000,000, leaving 35,000,000.
            Assert.Equal({50000000.0, 48000000.0}, taken.Select(Function(i) i.ListPriceNettoHUF))
            Assert.Equal({63500000.0, 60960000.0}, taken.Select(Function(i) i.ListPriceBruttoHUF)) ' with the VAT of the group's parameters
            Assert.Equal(15000000.0, taken(0).ParcelPriceNettoHUF) ' the default 30% of the price is the parcel's
            Assert.Equal(35000000.0, taken(0).SuperstructurePriceNettoHUF)
            Dim reservation = os.FindObject(Of CRMEstate_Leads_Immovables_Reservation)(CriteriaOperator.Parse("CRMEstate_Leads_Immovables.CRMEstate_Leads.Oid=?", lead.Oid))
            ' The start typed as 9:30 on the 1st is stored at noon, and the end is three days
            ' later at noon, on the 4th.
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
            ' 40 m² × 500,000 = 20,000,000 net; the area price below is the gross over the area,
            ' 25,000,000 / 40 = 625,000.
            Assert.Equal(20000000.0, rows(0).ListPriceNettoHUF)
            Assert.Equal(25000000.0, rows(0).ListPriceBruttoHUF)
            Assert.Equal(625000.0, rows(0).AreaListPriceBruttoHUF) ' brutto price per m² of the 40 m²
        End Using
    End Sub

    <Fact>
    Public Sub PriceListTakesAnApartmentAndAnOfficeWhoseAreaIsNotFilledIn()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' an apartment without area (its price 0) and an office with a price but no area
            Dim group = NewGroup(os, Tuple.Create(0.0, 500000.0, True))
            Dim office = os.CreateObject(Of Offices)()
            office.ImmovableGroups = os.GetObject(group)
            office.UniqueTag = "O1"
            ' The office takes the apartment's stairway and floor so it sits in the same group
            ' structure.
            Dim flat = os.FindObject(Of Apartments)(CriteriaOperator.Parse("ImmovableGroups=?", group))
            office.Stairway = flat.Stairway
            office.Floor = flat.Floor
            office.CanForSale = True
            office.PriceBruttoDEV = 4000.0
            os.CommitChanges()
            Dim header = GeneratedPriceList(app, window, group)
            Dim check = TestDatabase.NewObjectSpace(app)
            Assert.Equal(1, check.GetObjects(Of ImmovablesPriceListRowsA)(CriteriaOperator.Parse("ImmovablesPriceListHeader.Oid=?", header.Oid)).Count)
            Assert.Equal(4000.0, check.GetObjects(Of ImmovablesPriceListRowsO)(CriteriaOperator.Parse("ImmovablesPriceListHeader.Oid=?", header.Oid)).Single().ListPriceBruttoDEV)
        End Using
    End Sub

    <Fact>
    Public Sub AReservationMakesOneOutlookReminderAlsoWhenTheWindowShowedAnotherViewBefore()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim group = NewGroup(TestDatabase.NewObjectSpace(app), Tuple.Create(45.0, 100000.0, True))
            ' the window shows the price list, then the lead
            LeadWithApartments(app, window, GeneratedPriceList(app, window, group))
            Dim tasks = New Microsoft.Office.Interop.Outlook.Application().GetNamespace("MAPI").GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderTasks)
            Dim before As Integer = tasks.Items.Count
            Assert.True(Reserve(app, window, Sub(p) p.DateFrom = New DateTime(2027, 6, 1)))
            Assert.Equal(before + 1, tasks.Items.Count)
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
            ' Only the 10th and the 13th are stored; the rejected reservation left nothing behind.
            Assert.Equal({10, 13}, stored.Select(Function(r) r.DateFrom.Day).OrderBy(Function(d) d))
        End Using
    End Sub
    ''' <summary>Writes the meter readings workbook as the meter reader delivers it: sheet Munka1, a header row, then per meter its label, serial number and four readings.</summary>
    Private Shared Function ReadingsWorkbook(ParamArray readings As Tuple(Of String, Double)()) As String
        ' The file name is unique in the temp folder, and this helper does not delete the file.
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), NewName() & ".xlsx")
        Using book As New ClosedXML.Excel.XLWorkbook()
            Dim sheet = book.AddWorksheet("Munka1")
            ' Row 1 holds the header; data starts on row 2, one row per tuple.
            sheet.Cell(1, 1).Value = "Label" : sheet.Cell(1, 2).Value = "SID" : sheet.Cell(1, 3).Value = "V1"
            For i As Integer = 0 To readings.Length - 1
                ' Column A gets M0, M1, ...; column B gets the serial number and column C the
                ' first reading, the value the cost record test expects to be imported.
                sheet.Cell(i + 2, 1).Value = "M" & i
                sheet.Cell(i + 2, 2).Value = readings(i).Item1
                sheet.Cell(i + 2, 3).Value = readings(i).Item2
                ' Columns D to F hold the other three readings, all 0.
                For c As Integer = 4 To 6
                    sheet.Cell(i + 2, c).Value = 0
                Next
            Next
            book.SaveAs(file)
        End Using
        Return file
    End Function

    <Fact>
    Public Sub ALeadsImmovableIsDeletedFromTheLead()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim group = NewGroup(TestDatabase.NewObjectSpace(app), Tuple.Create(30.0, 100000.0, True), Tuple.Create(35.0, 100000.0, True))
            Dim lead = LeadWithApartments(app, window, GeneratedPriceList(app, window, group))
            Dim taken = Nested(window, "CRMEstate_Leads_Immovables")
            taken.ListView.SetSelection({taken.ListView.CollectionSource.List(0)})
            ' The delete runs on the nested list's frame, so it removes the row from the lead's
            ' collection; the database sees it only after the lead's save below.
            taken.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController)().DeleteAction.DoExecute()
            window.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.DoExecute()

            Assert.Empty(dialogs.Messages) ' the check of the lead's opportunities lets it through
            Assert.Equal(1, TestDatabase.NewObjectSpace(app).GetObjects(Of CRMEstate_Leads_Immovables)(CriteriaOperator.Parse("CRMEstate_Leads.Oid=?", lead.Oid)).Count)
        End Using
    End Sub

    <Fact>
    Public Sub ALeadsImmovablePricedBeforeItsVATGetsItsSplitAndAreaPricesFromTheVATChosen()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim group = NewGroup(os, Tuple.Create(50.0, 200000.0, True))
            Dim taken = os.CreateObject(Of CRMEstate_Leads_Immovables)()
            taken.Immovables = os.FindObject(Of Apartments)(CriteriaOperator.Parse("ImmovableGroups=?", group))
            taken.ListPriceNettoHUF = 10000000.0
            taken.VAT = os.FindObject(Of ImmovablesGroupsParameters)(CriteriaOperator.Parse("ImmovablesGroups=?", group)).VAT
            Assert.Equal({3000000.0, 7000000.0}, {taken.ParcelPriceNettoHUF, taken.SuperstructurePriceNettoHUF})
            Assert.Equal({200000.0, 254000.0}, {taken.AreaListPriceNettoHUF, taken.AreaListPriceBruttoHUF})
            Dim lower = os.CreateObject(Of VAT)()
            lower.ShortName = NewName()
            lower.KeyValue = 0.05
            ' Switching to 5% recomputes the gross to 10,500,000, and per m² to 10,500,000 / 50 =
            ' 210,000.
            taken.VAT = lower
            Assert.Equal({10500000.0, 210000.0}, {taken.ListPriceBruttoHUF, taken.AreaListPriceBruttoHUF})
        End Using
    End Sub

    <Fact>
    Public Sub StatisticsTakeASoldUnitsPriceFromItsContractRowsAndMarkItSold()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim group = os.GetObject(NewGroup(os, Tuple.Create(60.0, 500000.0, True), Tuple.Create(40.0, 500000.0, True)))
            Dim flats = os.GetObjects(Of Apartments)(CriteriaOperator.Parse("ImmovableGroups=?", group)).OrderBy(Function(a) a.UniqueTag).ToList()
            Dim estate = os.CreateObject(Of Controlling)()
            estate.IsEstateStatistics = True
            Dim sold = os.CreateObject(Of ContractRows)()
            sold.ShortName = group.ShortName
            ' Units is kept if already set; otherwise a new Units object is attached.
            sold.Units = If(sold.Units, os.CreateObject(Of Units)())
            sold.UniqueObjects = flats(0).UniqueObjects
            sold.Controlling = estate
            sold.NettoPriceHUF = 28500000
            os.CommitChanges()
            Dim list = app.CreateListView(TestDatabase.NewObjectSpace(app), GetType(CRMEstateStatistics), True)
            window.SetView(list)
            CType(window.GetController(Of AlroNix.Module.CRMEstateStatisticsVC)().Actions("aCRMEstateStatisticsCreate"), SimpleAction).DoExecute()

            Dim check = TestDatabase.NewObjectSpace(app)
            Dim stats = flats.Select(Function(f) check.FindObject(Of CRMEstateStatistics)(CriteriaOperator.Parse("Immovables.Oid=?", f.Oid))).ToList()
            Assert.Equal({28500000.0, 20000000.0}, stats.Select(Function(x) x.NettoPriceHUF)) ' the contract's price, else the list price
            Assert.Equal({60.0, 40.0}, stats.Select(Function(x) x.AreaNettoForSale_Sold))
            Assert.Equal({"eSold", "eFree"}, stats.Select(Function(x) x.Immovables.ImmovableSoldState.ToString()))
        End Using
    End Sub

    <Fact>
    Public Sub CostRecordChain_MeterReadingsAreImportedFromTheWorkbookPricedAndFinalized()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim group = os.GetObject(NewGroup(os, Tuple.Create(50.0, 1000.0, True), Tuple.Create(65.0, 1000.0, True)))
            Dim water = os.CreateObject(Of ImmovablesCostRecordMainGroup)()
            water.GroupName = NewName()
            Dim cold = os.CreateObject(Of ImmovablesCostRecordGroup)()
            cold.ShortName = water.GroupName
            cold.ImmovablesCostRecordMainGroup = water
            cold.eCostRecordMode = eCostRecordMode.Egy_Soros
            cold.CostRecordBaseMode = eCostRecordBaseMode.Beállításokban
            os.CommitChanges() ' a new sheet takes the main groups there are
            Dim flats = os.GetObjects(Of Apartments)(CriteriaOperator.Parse("ImmovableGroups=?", group)).OrderBy(Function(a) a.UniqueTag).ToList()
            Dim sheet = os.CreateObject(Of ImmovablesCostRecordExcel)()
            sheet.ShortName = water.GroupName
            Dim earlier As ImmovablesCostRecordEvents = Nothing
            For Each flat In flats
                Dim meter = os.CreateObject(Of ImmovablesCostRecord)()
                meter.Immovables = flat
                meter.ImmovablesCostRecordGroup = cold
                ' The serials are the group name plus the flat tag, such as name01 and name02; the
                ' workbook below uses the same strings, so its readings match these meters.
                meter.SID = water.GroupName & flat.UniqueTag
                meter.SIDChild = eSIDChild.Két
                Dim row = os.CreateObject(Of ImmovablesCostRecordExcelImmovables)()
                row.ImmovablesCostRecordExcel = sheet
                row.Immovables = flat
                ' In a single-line If, every colon-separated statement after Then belongs to the
                ' If, so only the first meter gets the earlier reading of 1000.
                If earlier Is Nothing Then earlier = os.CreateObject(Of ImmovablesCostRecordEvents)() : earlier.ImmovablesCostRecord = meter : earlier.ReadedValue = 1000 : earlier.IsReader = True
            Next
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "ImmovablesCostRecordExcel_DetailView", True, os.GetObject(sheet))
            For Each link In sheet.ImmovablesCostRecordExcelMainGroup
                ' Only the link to this test's main group is used in the sheet; main groups made
                ' by other tests are switched off.
                link.IsUseInExcel = (link.ImmovablesCostRecordMainGroup Is water)
            Next
            window.SetView(view)
            ' The view's WinForms controls are created directly, as showing the view would do,
            ' before the controller's actions run.
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            CType(window.GetController(Of AlroNix.Module.Win.ImmovablesCostRecordExcelVC)().Actions("aInsertCostRecords"), SimpleAction).DoExecute()
            ' the sheet is saved, closed and opened again: its file brings back the headers' group and immovable keys and the cells' tags
            window.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.DoExecute()
            Dim reopened = TestDatabase.NewObjectSpace(app)
            ' The reopened view works on a new object space, so the import below starts from what
            ' was saved.
            view = app.CreateDetailView(reopened, "ImmovablesCostRecordExcel_DetailView", True, reopened.GetObject(sheet))
            window.SetView(view)
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            Dim controller = window.GetController(Of AlroNix.Module.Win.ImmovablesCostRecordExcelVC)()
            ' a reading whose serial number belongs to no meter is left out
            Dim file = ReadingsWorkbook(Tuple.Create(water.GroupName & "01", 1250.5), Tuple.Create("unknown", 99.0), Tuple.Create(water.GroupName & "02", 2310.0))
            dialogs.PickingFile(file, Sub() CType(controller.Actions("aImportCostRecords"), SimpleAction).DoExecute())
            Assert.True(Accept(Of AlroNix.Module.Win.SetUnitPrice_PopUp)(app, CType(controller.Actions("aSetUnitPrice"), PopupWindowShowAction),
                               Sub(unit)
                                   ' The group is fetched in the popup object's own session, so
                                   ' both sides of the assignment belong to one session.
                                   unit.ImmovablesCostRecordGroup = unit.Session.GetObjectByKey(Of ImmovablesCostRecordGroup)(cold.Oid)
                                   unit.UnitPrice = 350
                               End Sub))
            CType(controller.Actions("aFinalizeCostRecords"), SimpleAction).DoExecute()

            Dim events = TestDatabase.NewObjectSpace(app).GetObjects(Of ImmovablesCostRecordEvents)(CriteriaOperator.Parse("ImmovablesCostRecordExcel.Oid=?", sheet.Oid)).OrderBy(Function(e) e.ReadedValue).ToList()
            Assert.Equal({1250.5, 2310.0}, events.Select(Function(e) e.ReadedValue))
            Assert.Equal({1250.5, 2310.0}, events.Select(Function(e) e.ReadedValueDiff)) ' no reading before: the whole reading is used
            ' The difference equals the reading because the earlier 1000 reading is gone, as
            ' asserted below; the price is the difference times 350: 1250.5 × 350 = 437,675 and
            ' 2310 × 350 = 808,500.
            Assert.Equal({437675.0, 808500.0}, events.Select(Function(e) e.ReadedValueSumPrice))
            ' Sorted by reading, the events line up with flats 01 and 02, whose serials carry the
            ' readings 1250.5 and 2310.
            Assert.Equal({flats(0).Oid, flats(1).Oid}, events.Select(Function(e) e.ImmovablesCostRecord.Immovables.Oid))
            Assert.Null(TestDatabase.NewObjectSpace(app).FindObject(Of ImmovablesCostRecordEvents)(CriteriaOperator.Parse("Oid=?", earlier.Oid))) ' the reading the sheet was opened with is replaced
            Assert.Empty(dialogs.Messages)
        End Using
    End Sub
End Class

' Configures the XAF views of a real-estate CRM by view id and implements its actions. OnActivated
' switches off standard controllers (new, delete, clone, link/unlink, modifications) for chosen
' views, and attaches delete guards and a popup validation hook; OnDeactivated switches several of
' them back on under the same empty reason key and detaches the handlers. The actions move data
' along a chain: price-list rows become lead immovables, lead immovables become sale or rent
' opportunities and reservations, and opportunity immovables receive advance declarations, payment
' forecasts and finally contracts with rows. Popup actions build the popup in their own object
' space and write the result into the view's object space.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Validation
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Utils

Partial Public Class CRMEstateVC
    Inherits ViewController

    ''' <summary>
    ''' Raised by the reservation popup's Execute right after the new reservation has been
    ''' committed, with that stored reservation as the argument, so handlers attached to this
    ''' controller see a persisted object.
    ''' </summary>
    Public Event CreateReservationReminder(ByVal _CRMEstate_Leads_Immovables_Reservation As CRMEstate_Leads_Immovables_Reservation)

    ' Instantiate a new Controller, define its properties and Actions.
    Public Sub New()
        ' InitializeComponent creates the designer-declared actions that the Handles clauses below
        ' bind to, so it has to run before they are registered.
        MyBase.New()
        InitializeComponent()
        ' Register actions at the Controller end if they are added to the Controller's Actions collection via the Visual Studio's Components library.
        RegisterActions(components)
    End Sub
    ''' <summary>
    ''' Every block tests View.Id on its own, so one view can match several blocks. For example, the
    ''' advance-money nested list matches the Customers/Rent group and its own block, and both
    ''' switch off link/unlink. Each SetItemValue("", False) stores a reason under the empty key in
    ''' the target controller's Active list, and that controller and its actions stay inactive while
    ''' any reason is False.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Read-only lists of leads, selected immovables and opportunities: delete, editing,
        ' link/unlink, new and clone are all switched off. The comparisons use Or rather than
        ' OrElse, so every id is compared even after one matches.
        If View.Id = "CRMEstate_Leads_Offices_ListView" Or View.Id = "CRMEstate_Leads_Garages_ListView" Or _
           View.Id = "CRMEstate_Leads_Container_ListView" Or View.Id = "CRMEstate_Leads_StudentHostel_ListView" Or _
           View.Id = "CRMEstate_Opportunity_ListView" Or View.Id = "CRMEstate_Leads_Apartments_ListView" Or _
           View.Id = "CRMEstate_Opportunity_InvoiceHeader_ListView" Or View.Id = "CRMEstate_Opportunity_Contracts_ListView" Or _
           View.Id = "CRMEstate_Opportunity_PCIGroup_ListView" Or View.Id = "CRMEstate_Leads_Selected_Apartments_ListView" Or _
           View.Id = "CRMEstate_Leads_Selected_Container_ListView" Or View.Id = "CRMEstate_Leads_Selected_Garages_ListView" Or _
           View.Id = "CRMEstate_Leads_Selected_Offices_ListView" Or View.Id = "CRMEstate_Leads_Selected_StudentHostel_ListView" Or _
           View.Id = "CRMEstate_Opportunity_Immovables_ListView_Navigation" Then
            ' GetController returns the frame's own instance of each standard controller, so the
            ' change applies only to the frame showing this view.
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController)().Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
        End If
        ' On the opportunity detail view, editing and saving stay available through
        ' ModificationsController; only creating, cloning, deleting and link/unlink are removed.
        If View.Id = "CRMEstate_Opportunity_DetailView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
        End If
        ' The trailing * lets nested list views whose ids start with these prefixes match as well.
        ' Deletion stays available here but goes through the Executing guard below, which cancels
        ' when a selected opportunity already has contracts.
        If View.Id Like "CRMEstate_Leads_CRMEstate_Leads_Immovables_ListView*" Or _
            View.Id Like "CRMEstate_Leads_CRMEstate_Opportunity_ListView*" Then
            ' The guard checks only the selected objects that are CRMEstate_Opportunity, because
            ' it filters the selection with OfType; any other selected type is passed over.
            AddHandler Me.Frame.GetController(Of DeleteObjectsViewController)().DeleteAction.Executing, AddressOf CRMEstate_Leads_CRMEstate_Opportunity_ListView_DeleteAction_Executing
            Frame.GetController(Of ModificationsController)().Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
        End If
        ' Nested lists under an opportunity immovable: in this block only link/unlink is removed,
        ' so customers and rent rows can still be created and deleted. The advance-money and
        ' payment-forecast lists get further limits in later blocks.
        If View.Id = "CRMEstate_Opportunity_Immovables_CRMEstate_Opportunity_AdvanceMoney_ListView" Or _
            View.Id = "CRMEstate_Opportunity_Immovables_CRMEstate_Opportunity_Customers_ListView" Or _
            View.Id = "CRMEstate_Opportunity_Immovables_CRMEstate_Opportunity_Payment_Forecast_ListView" Or _
            View.Id = "CRMEstate_Opportunity_Immovables_CRMEstate_Opportunity_Rent_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
        End If
        ' Hooking Accept of the dialog makes the popup object go through Save-context validation
        ' before the popup action's Execute runs. OnDeactivated removes the handler again, so
        ' repeated openings do not stack handlers.
        If View.Id = "CRMEstate_Leads_Immovables_Reservation_Popup_DetailView" Then
            AddHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf AcceptAction_Executing
        End If
        ' The popup's embedded list of earlier reservations is only there for reference, so every
        ' way of changing it is switched off.
        If View.Id = "CRMEstate_Leads_Immovables_Reservation_Popup_CollectionOfReservation_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
        End If
        ' Standard new/delete are replaced by this controller's own create and delete actions for
        ' advance declarations. The selection handler hides the create action while any row is
        ' selected.
        If View.Id = "CRMEstate_Opportunity_Immovables_CRMEstate_Opportunity_AdvanceMoney_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            AddHandler View.SelectionChanged, AddressOf Selectionchanged_CRMEstate_Opportunity_Immovables_CRMEstate_Opportunity_AdvanceMoney_ListView
        End If
        ' The advance-declaration detail view cannot be saved through ModificationsController. Its
        ' state changes go through the finalize and delete actions of this controller.
        If View.Id = "CRMEstate_Opportunity_AdvanceMoney_DetailView" Then
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController)().Active.SetItemValue("", False)
        End If
        ' The same delete guard serves the lead list and the lead detail view. It cancels the
        ' deletion while the lead still has opportunities.
        If View.Id = "CRMEstate_Leads_DetailView" Or View.Id = "CRMEstate_Leads_ListView" Then
            AddHandler Me.Frame.GetController(Of DeleteObjectsViewController)().DeleteAction.Executing, AddressOf CRMEstate_Leads_DetailView_DeleteAction_Executing
        End If
        ' New forecast rows come from this controller's action, which pre-fills the remaining
        ' percentage. Deletion is guarded against rows that already produced contract rows.
        If View.Id = "CRMEstate_Opportunity_Immovables_CRMEstate_Opportunity_Payment_Forecast_ListView" Then
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            AddHandler Me.Frame.GetController(Of DeleteObjectsViewController)().DeleteAction.Executing, AddressOf CRMEstate_Opportunity_Immovables_CRMEstate_Opportunity_Payment_Forecast_ListView_DeleteAction_Executing
        End If
    End Sub
    ''' <summary>
    ''' Undoes OnActivated by writing True under the same empty key. Because the key is shared, this
    ''' re-enables a controller only for the reason this controller set. Handlers are removed with
    ''' the same AddressOf targets they were added with.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "CRMEstate_Leads_Immovables_Reservation_Popup_DetailView" Then
            RemoveHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf AcceptAction_Executing
        End If
        If View.Id = "CRMEstate_Leads_Immovables_Reservation_Popup_CollectionOfReservation_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
        End If
        If View.Id = "CRMEstate_Opportunity_Immovables_CRMEstate_Opportunity_AdvanceMoney_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
        End If
        If View.Id = "CRMEstate_Opportunity_DetailView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
        End If
        ' DeleteObjectsViewController was not switched off for these patterns in OnActivated, so
        ' it is not switched back on here.
        If View.Id Like "CRMEstate_Leads_CRMEstate_Leads_Immovables_ListView*" Or _
            View.Id Like "CRMEstate_Leads_CRMEstate_Opportunity_ListView*" Then
            Frame.GetController(Of ModificationsController)().Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
        End If
        If View.Id = "CRMEstate_Opportunity_AdvanceMoney_DetailView" Then
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of ModificationsController)().Active.SetItemValue("", True)
        End If
        If View.Id = "CRMEstate_Leads_DetailView" Or View.Id = "CRMEstate_Leads_ListView" Then
            RemoveHandler Me.Frame.GetController(Of DeleteObjectsViewController)().DeleteAction.Executing, AddressOf CRMEstate_Leads_DetailView_DeleteAction_Executing
        End If
        If View.Id = "CRMEstate_Opportunity_Immovables_CRMEstate_Opportunity_Payment_Forecast_ListView" Then
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
            RemoveHandler Me.Frame.GetController(Of DeleteObjectsViewController)().DeleteAction.Executing, AddressOf CRMEstate_Opportunity_Immovables_CRMEstate_Opportunity_Payment_Forecast_ListView_DeleteAction_Executing
        End If
    End Sub
    ''' <summary>
    ''' Bound to View.SelectionChanged without parameters through VB's relaxed delegate conversion.
    ''' Selecting one or more rows deactivates the create-advance-money action and clearing the
    ''' selection reactivates it, so a new declaration is only offered when nothing is selected.
    ''' GetController(Of CRMEstateVC) returns this controller's instance in the frame.
    ''' </summary>
    Private Sub Selectionchanged_CRMEstate_Opportunity_Immovables_CRMEstate_Opportunity_AdvanceMoney_ListView()
        If View.SelectedObjects.Count > 0 Then
            Frame.GetController(Of CRMEstateVC).aCreateNewCRMEstate_Opportunity_AdvanceMoney.Active.SetItemValue("", False)
        Else
            Frame.GetController(Of CRMEstateVC).aCreateNewCRMEstate_Opportunity_AdvanceMoney.Active.SetItemValue("", True)
        End If
    End Sub
    ''' <summary>
    ''' ValidateAll raises a validation exception when a Save-context rule fails for the popup
    ''' object. That stops the accept step, so the popup stays open and Execute does not run;
    ''' e.Cancel is not touched.
    ''' </summary>
    Private Sub AcceptAction_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Validator.RuleSet.ValidateAll(View.ObjectSpace, View.SelectedObjects, DefaultContexts.Save)
    End Sub
 
    ''' <summary>
    ''' Runs on a lead detail view and reads the selection of its nested
    ''' "CRMEstate_Leads_Immovables" list. A new eSold opportunity starts whenever the current row's
    ''' Oid differs from the previous row's. With distinct rows A and B selected, this gives two
    ''' opportunities, each with one CRMEstate_Opportunity_Immovables link row.
    ''' </summary>
    Private Sub aCreateOpportunitySold_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCreateOpportunitySold.Execute
        Try
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            ' The lead is taken from the detail view's current object; only the first selected
            ' object is used.
            Dim lead As CRMEstate_Leads = TryCast(View.SelectedObjects(0), CRMEstate_Leads)
            Dim opportunity As CRMEstate_Opportunity = Nothing
            Dim nincs_ilyen As Boolean = False
            Dim strStorno As String = ""
            Dim lpe = DirectCast(TryCast(View, DevExpress.ExpressApp.DetailView).FindItem("CRMEstate_Leads_Immovables"), Editors.ListPropertyEditor)
            ' An empty selection in the nested list ends the action here, before any object is
            ' created. The message is shown by the Catch below.
            If lpe.ListView.SelectedObjects.Count = 0 Then Throw New Exception("*Nincs kiválasztva ingatlan !")
            ' Each run adds one more descending sort on the owner's full name to the nested list's
            ' collection source, which changes the order the list displays.
            lpe.ListView.CollectionSource.Sorting.Add(New SortProperty("Immovables.CustomersOwner.FullName", DevExpress.Xpo.DB.SortingDirection.Descending))
            Dim old_cri As CRMEstate_Leads_Immovables = Nothing
            For Each obj As CRMEstate_Leads_Immovables In lpe.ListView.SelectedObjects
                If old_cri Is Nothing Then
                    ' The opportunity copies the lead and the lead's HRPerson, and takes its
                    ' creation time from GeneralFunction.GetSQLTime for the view's session.
                    opportunity = os.CreateObject(Of CRMEstate_Opportunity)
                    opportunity.OpportunityType = eOpportunityType.eSold
                    opportunity.CRMEstate_Leads = lead
                    opportunity.HRPerson = lead.HRPerson
                    opportunity.ObjectCreated = GeneralFunction.GetSQLTime(os.Session)
                    old_cri = obj
                Else
                    ' Only a change of Oid starts a new opportunity, so a row that repeats the
                    ' previous row's Oid is linked to the same opportunity.
                    If old_cri.Oid <> obj.Oid Then
                        opportunity = os.CreateObject(Of CRMEstate_Opportunity)
                        opportunity.OpportunityType = eOpportunityType.eSold
                        opportunity.CRMEstate_Leads = lead
                        opportunity.HRPerson = lead.HRPerson
                        opportunity.ObjectCreated = GeneralFunction.GetSQLTime(os.Session)
                        old_cri = obj
                    End If
                End If
                Dim opportunity_immovable As CRMEstate_Opportunity_Immovables = os.CreateObject(Of CRMEstate_Opportunity_Immovables)
                opportunity_immovable.CRMEstate_Opportunity = opportunity
                opportunity_immovable.CRMEstate_Leads_Immovables = obj
            Next
            ' A single commit stores all opportunities and link rows together. If an exception
            ' occurs earlier, nothing is committed, but the objects created so far remain
            ' uncommitted in the view's object space.
            os.CommitChanges()
            View.Refresh()
        Catch ex As Exception
            ' The exception text is the message body, and the caption is a localized text looked
            ' up by the "MsgBoxCheckItAgain" key.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    Private Sub aCreateContacts_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCreateContacts.Execute
    End Sub
    ''' <summary>
    ''' Builds the reservation popup in a fresh object space, so cancelling the dialog throws the
    ''' popup object away. Earlier reservations of the same immovable, across all leads, are listed
    ''' and sorted by DateFrom. The proposed period starts where the latest-starting reservation
    ''' ends and lasts 72 hours. For example, a last reservation ending on day 5 at 10:00 proposes
    ''' day 5 10:00 to day 8 10:00.
    ''' </summary>
    Private Sub aCreateImmovablesReservation_CustomizePopupWindowParams(sender As System.Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateImmovablesReservation.CustomizePopupWindowParams
        Try
            Dim os_Popup As XPObjectSpace = Application.CreateObjectSpace()
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim lpe = DirectCast(CType(View, DevExpress.ExpressApp.DetailView).FindItem("CRMEstate_Leads_Immovables"), Editors.ListPropertyEditor)
            ' Only the first selected lead immovable is reserved, and an empty selection is
            ' reported through the Catch below.
            If lpe.ListView.SelectedObjects.Count = 0 Then Throw New Exception("*A foglaláshoz ki kell választani ingatlant!")
            Dim lead_immovable As CRMEstate_Leads_Immovables = CType(lpe.ListView.SelectedObjects(0), CRMEstate_Leads_Immovables)

            Dim reservation_popup As CRMEstate_Leads_Immovables_Reservation_Popup = os_Popup.CreateObject(Of CRMEstate_Leads_Immovables_Reservation_Popup)

            ' The criteria parameter is brought into the popup object space with GetObject, so the
            ' query compares objects from the same session. The criteria filter on the immovable,
            ' not on the lead immovable.
            Dim xpc As DevExpress.Xpo.XPCollection = os_Popup.CreateCollection(GetType(CRMEstate_Leads_Immovables_Reservation), CriteriaOperator.Parse("CRMEstate_Leads_Immovables.Immovables=?", os_Popup.GetObject(lead_immovable.Immovables)))
            reservation_popup.CRMEstate_Leads_Immovables = os_Popup.GetObject(lead_immovable)
            If xpc.Count > 0 Then
                Dim sorting As SortingCollection = New SortingCollection()
                sorting.Add(New SortProperty("DateFrom", DevExpress.Xpo.DB.SortingDirection.Ascending))
                xpc.Sorting = sorting
                For Each xpo As CRMEstate_Leads_Immovables_Reservation In xpc
                    reservation_popup.CollectionOfReservation.Add(xpo)
                Next
                ' After the ascending sort, the last element is the reservation with the latest
                ' DateFrom. Its DateTo becomes the proposed start even when an earlier-starting
                ' reservation ends later.
                Dim project As CRMEstate_Leads_Immovables_Reservation = CType(xpc(xpc.Count - 1), CRMEstate_Leads_Immovables_Reservation)
                reservation_popup.DateFrom = project.DateTo
                reservation_popup.DateTo = reservation_popup.DateFrom.AddHours(72)
            Else
                ' Without earlier reservations the proposal starts at the time GetSQLTime returns,
                ' and again spans 72 hours.
                reservation_popup.DateFrom = GeneralFunction.GetSQLTime(os_Popup.Session)
                reservation_popup.DateTo = reservation_popup.DateFrom.AddHours(72)
            End If

            ' The detail view is given the popup object space, and it is this view that the
            ' DialogController accept hook validates.
            e.View = Application.CreateDetailView(os_Popup, "CRMEstate_Leads_Immovables_Reservation_Popup_DetailView", False, reservation_popup)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Stores the reservation in the view's object space. Both dates are moved to 12:00 of their
    ''' day, so a popup period from day 3 08:30 to day 6 08:30 is stored as day 3 12:00 to day 6
    ''' 12:00. There is no Try here, so the overlap exception propagates out of the action. The HR
    ''' task further down is then not created.
    ''' </summary>
    Private Sub aCreateImmovablesReservation_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateImmovablesReservation.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The popup object and its lead immovable belong to the popup object space. That is why
        ' every reference copied into the new reservation goes through os.GetObject.
        Dim reservation_popup As CRMEstate_Leads_Immovables_Reservation_Popup = TryCast(e.PopupWindow.View.SelectedObjects(0), CRMEstate_Leads_Immovables_Reservation_Popup)
        Dim immo_res As CRMEstate_Leads_Immovables_Reservation = DirectCast(os.CreateObject(GetType(CRMEstate_Leads_Immovables_Reservation)), CRMEstate_Leads_Immovables_Reservation)

        Dim last_reservation As CRMEstate_Leads_Immovables_Reservation
        Dim dt2 As DateTime = reservation_popup.DateTo
        Dim dt1 As DateTime = reservation_popup.DateFrom
        Dim lead_immovable As CRMEstate_Leads_Immovables = reservation_popup.CRMEstate_Leads_Immovables

        Dim dt2_new As DateTime = New DateTime(dt2.Year, dt2.Month, dt2.Day, 12, 0, 0)
        Dim dt1_new As DateTime = New DateTime(dt1.Year, dt1.Month, dt1.Day, 12, 0, 0)
        Dim mehet As Boolean = True
        ' When the lead immovable has no reservations yet, the Else branch stores the new one
        ' without any overlap test.
        If lead_immovable.CRMEstate_Leads_Immovables_Reservation.Count > 0 Then
            last_reservation = lead_immovable.CRMEstate_Leads_Immovables_Reservation(lead_immovable.CRMEstate_Leads_Immovables_Reservation.Count - 1)
            immo_res.DateFrom = dt1_new
            immo_res.DateTo = dt2_new
            immo_res.CRMEstate_Leads_Immovables = os.GetObject(lead_immovable)
            immo_res.ObjectCreated = GeneralFunction.GetSQLTime(os.Session)
            immo_res.UserCreated = CType(os.GetObject(SecuritySystem.CurrentUser), DevExpress.Persistent.BaseImpl.User)
            ' The loop walks the popup object space's copy of the lead immovable. The new
            ' reservation is attached to the view object space's copy, so it is not among the
            ' entries compared.
            For Each foglalas_eleje As CRMEstate_Leads_Immovables_Reservation In lead_immovable.CRMEstate_Leads_Immovables_Reservation
                ' The intervals are treated as half-open, so touching periods are accepted. An
                ' existing day 1 12:00–day 3 12:00 and a new day 3 12:00–day 6 12:00 do not
                ' overlap, because day 3 12:00 < day 3 12:00 is false. Only this lead immovable's
                ' reservations are compared, not those of other leads for the same immovable.
                If immo_res.DateFrom < foglalas_eleje.DateTo And immo_res.DateTo > foglalas_eleje.DateFrom Then
                    mehet = False
                End If
            Next
            ' This is thrown before Save and CommitChanges, and the refused reservation is taken out
            ' of the view's object space, so a later save of the lead does not store it.
            If Not mehet Then
                os.Delete(immo_res)
                Throw New Exception("*Hibás foglalási időtartamot adott meg, valószínű van már foglalás erre az intervallumra!")
            End If
            ' The reservation is committed before the event is raised, so listeners receive a
            ' persisted object.
            immo_res.Save()
            os.CommitChanges()
            RaiseEvent CreateReservationReminder(immo_res)
        Else
            immo_res.DateFrom = dt1_new
            immo_res.DateTo = dt2_new
            immo_res.CRMEstate_Leads_Immovables = os.GetObject(lead_immovable)
            immo_res.ObjectCreated = GeneralFunction.GetSQLTime(os.Session)
            immo_res.UserCreated = CType(os.GetObject(SecuritySystem.CurrentUser), DevExpress.Persistent.BaseImpl.User)
            immo_res.Save()
            os.CommitChanges()
            RaiseEvent CreateReservationReminder(immo_res)
        End If
        ' The task is created in the same session after the reservation commit and needs the
        ' second CommitChanges below. Its Start and Due dates are the popup's original times, not
        ' the noon-adjusted reservation dates. The HRPerson is found through the current user and
        ' may be Nothing when no person is linked to that user.
        Dim hr_task As New HRPersonTasks(os.Session)
        With hr_task
            .AlertPeriod = os.GetObject(reservation_popup.AlertPeriod)
            .HRPerson = os.FindObject(Of HRPerson)(CriteriaOperator.Parse("User=?", os.GetObject(TryCast(SecuritySystem.CurrentUser, DevExpress.Persistent.BaseImpl.User))))
            .Subject = lead_immovable.Immovables.DisplayName
            .StartDate = reservation_popup.DateFrom
            .DueDate = reservation_popup.DateTo
        End With
        os.CommitChanges()
    End Sub
    ''' <summary>
    ''' Unlike the sale action, every selected lead immovable goes under one eRent opportunity;
    ''' selecting A and B gives one opportunity with two link rows. The first loop only checks that
    ''' the selection is not empty.
    ''' </summary>
    Private Sub aCreateOpportunityRent_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCreateOpportunityRent.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim lead As CRMEstate_Leads = TryCast(View.SelectedObjects(0), CRMEstate_Leads)
        Dim opportunity As CRMEstate_Opportunity
        Dim lis As CRMEstate_Leads_Immovables
        Dim nincs_ilyen As Boolean = False
        Dim strStorno As String = ""
        Dim lpe = DirectCast(TryCast(View, DevExpress.ExpressApp.DetailView).FindItem("CRMEstate_Leads_Immovables"), Editors.ListPropertyEditor)
        For Each obj As CRMEstate_Leads_Immovables In lpe.ListView.SelectedObjects
            lis = obj
            nincs_ilyen = True
            Exit For
        Next
        If nincs_ilyen Then
            opportunity = os.CreateObject(Of CRMEstate_Opportunity)
            opportunity.OpportunityType = eOpportunityType.eRent
            opportunity.CRMEstate_Leads = lead
            opportunity.HRPerson = lead.HRPerson
            opportunity.ObjectCreated = GeneralFunction.GetSQLTime(os.Session)
            opportunity.Save()
            For Each obj As CRMEstate_Leads_Immovables In lpe.ListView.SelectedObjects
                Dim opportunity_immovable As CRMEstate_Opportunity_Immovables = os.CreateObject(Of CRMEstate_Opportunity_Immovables)
                opportunity_immovable.CRMEstate_Opportunity = opportunity
                opportunity_immovable.CRMEstate_Leads_Immovables = obj
                opportunity_immovable.Save()
            Next
            os.CommitChanges()
            View.Refresh()
        Else
            ' No Try surrounds this action, so the UserFriendlyException is left to the
            ' application's error handling.
            Throw New UserFriendlyException("Nincs kiválasztva ingatlan !")
        End If
    End Sub

    ''' <summary>
    ''' Runs on the nested advance-money list whose master is an opportunity immovable. The new
    ''' declaration is made in a separate object space and opened as a root detail view, so nothing
    ''' is stored until the user saves there. Two preconditions come first: a group-parameter record
    ''' for the immovable's group, and an immovable still marked for sale.
    ''' </summary>
    Private Sub aCreateNewCRMEstate_Opportunity_AdvanceMoney_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCreateNewCRMEstate_Opportunity_AdvanceMoney.Execute
        Try
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim os_new As XPObjectSpace = Application.CreateObjectSpace
            Dim LV As ListView = TryCast(View, ListView)
            Dim PCS As PropertyCollectionSource = TryCast(LV.CollectionSource, PropertyCollectionSource)
            Dim new_obj As CRMEstate_Opportunity_AdvanceMoney
            ' TryCast leaves opportunity_immovable as Nothing if the master object is another
            ' type; the member access that follows then throws, which the Catch reports.
            Dim opportunity_immovable As CRMEstate_Opportunity_Immovables = TryCast(PCS.MasterObject, CRMEstate_Opportunity_Immovables)
            new_obj = os_new.CreateObject(Of CRMEstate_Opportunity_AdvanceMoney)
            ' The group is reloaded by Oid into the new object space so the criteria parameter and
            ' the result come from one session.
            Dim group_parameters As ImmovablesGroupsParameters = os_new.FindObject(Of ImmovablesGroupsParameters)(CriteriaOperator.Parse("ImmovablesGroups=?", os_new.GetObjectByKey(Of ImmovablesGroups)(opportunity_immovable.CRMEstate_Leads_Immovables.Immovables.ImmovableGroups.Oid)))
            If group_parameters Is Nothing Then Throw New Exception("*Nincs ingatlan csoport paraméter a " & opportunity_immovable.CRMEstate_Leads_Immovables.Immovables.ImmovableGroups.ShortName & " céghez!")
            ' CanForSale is cleared when a declaration is finalized and set again when one is
            ' deleted. This check therefore refuses a second declaration on an immovable that is
            ' already under contract.
            If Not opportunity_immovable.CRMEstate_Leads_Immovables.Immovables.CanForSale Then Throw New Exception("*A kijelölt ingatlan (" & opportunity_immovable.CRMEstate_Leads_Immovables.Immovables.UniqueObjects.Name & ") már nincs eladható státuszban!")
            new_obj.CRMEstate_Opportunity_Immovables = os_new.GetObject(opportunity_immovable)
            new_obj.DateCreated = GeneralFunction.GetSQLTime(os.Session)
            ' The payment option defaults to the group's setting, and the user can change it in
            ' the opened view.
            new_obj.PaymentOption = group_parameters.PaymentOption
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os_new, new_obj, True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try

    End Sub

    ''' <summary>
    ''' Finalizes an advance declaration into a Ready contract header with one eAdvance row. It
    ''' marks the immovable as no longer for sale and links the row back to the declaration. It
    ''' needs group parameters for the immovable's group, otherwise it throws; no Try is present, so
    ''' the exception propagates.
    ''' </summary>
    Private Sub aFinalCRMEstate_Opportunity_AdvanceMoney_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFinalCRMEstate_Opportunity_AdvanceMoney.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim x_Contract_Header As Contracts
        Dim x_Contract_Rows As ContractRows
        Dim xpo As CustomersOwners = Nothing
        Dim immo_adv As CRMEstate_Opportunity_AdvanceMoney = TryCast(View.SelectedObjects(0), CRMEstate_Opportunity_AdvanceMoney)
        Dim x As ImmovablesGroupsParameters = os.FindObject(Of ImmovablesGroupsParameters)(CriteriaOperator.Parse("ImmovablesGroups=?", immo_adv.CRMEstate_Opportunity_Immovables.CRMEstate_Leads_Immovables.Immovables.ImmovableGroups))
        If x IsNot Nothing Then

        Else
            Throw New Exception("*A(z) " & immo_adv.CustomersFrom.Name & " céghez nincs megfelelő sablon az ajánlati sablonban! Kérjük ellenőrizze!")
        End If

        ' Marking the immovable not for sale blocks new declarations for it until the declaration
        ' is deleted.
        immo_adv.CRMEstate_Opportunity_Immovables.CRMEstate_Leads_Immovables.Immovables.CanForSale = False
        immo_adv.CRMEstate_Opportunity_Immovables.CRMEstate_Leads_Immovables.Immovables.Save()
        x_Contract_Header = os.CreateObject(Of Contracts)
        x_Contract_Header.ContractTemplate = Nothing
        x_Contract_Header.State = State.Ready
        x_Contract_Header.CustomersFrom = immo_adv.CustomersFrom
        x_Contract_Header.Customers = immo_adv.Customers
        x_Contract_Header.DateCreated = GeneralFunction.GetSQLTime(os.Session)
        x_Contract_Header.CRMEstate_Opportunity_Immovables = immo_adv.CRMEstate_Opportunity_Immovables
        x_Contract_Header.HRResponsible = immo_adv.CRMEstate_Opportunity_Immovables.CRMEstate_Opportunity.HRPerson
        x_Contract_Header.ShortName = immo_adv.CRMEstate_Opportunity_Immovables.CRMEstate_Opportunity.Description
        x_Contract_Header.JobNumberObjects = immo_adv.CRMEstate_Opportunity_Immovables.CRMEstate_Leads_Immovables.Immovables.ImmovableGroups.JobNumberObjects
        x_Contract_Header.ShortName = "Ingatlan értékesítés"
        x_Contract_Header.Save()
        x_Contract_Rows = os.CreateObject(Of ContractRows)
        x_Contract_Rows.Contracts = x_Contract_Header
        x_Contract_Rows.Controlling = x.Controlling_AdvanceMoney
        x_Contract_Rows.CostHolder = x.CostHolder
        x_Contract_Rows.CostPlace = x.CostPlace
        x_Contract_Rows.JobNumberObjects = x_Contract_Header.JobNumberObjects
        x_Contract_Rows.DateExecution = immo_adv.DateCreated
        x_Contract_Rows.PaymentOption = immo_adv.PaymentOption
        x_Contract_Rows.ContractRowsType = eContractRowsType.eAdvance
        x_Contract_Rows.CurrencyName = immo_adv.CurrencyName
        ' The currency rate is fixed at 1 whatever CurrencyName holds.
        x_Contract_Rows.CurrencyRate = 1
        x_Contract_Rows.ShortName = "Foglaló"
        x_Contract_Rows.UniqueObjects = immo_adv.CRMEstate_Opportunity_Immovables.CRMEstate_Leads_Immovables.Immovables.UniqueObjects
        ' The unit is looked up by the exact short name 'DB' and stays Nothing when none matches.
        x_Contract_Rows.Units = os.FindObject(Of Units)(CriteriaOperator.Parse("ShortName = 'DB'"))
        x_Contract_Rows.VAT = x.VAT
        x_Contract_Rows.QTT = 1
        ' Removes VAT from a gross amount: A − A/(100+p)·p equals A·100/(100+p). With A =
        ' 1,200,000 and p = 20, the VAT part is 1,200,000/120·20 = 200,000 and the net price is
        ' 1,000,000. The DEV line below applies the same formula.
        x_Contract_Rows.NettoPriceHUF = immo_adv.AmountHUF - (immo_adv.AmountHUF / (100 + x.VAT.KeyValuePercent) * x.VAT.KeyValuePercent)
        x_Contract_Rows.NettoPriceDEV = immo_adv.AmountDEV - (immo_adv.AmountDEV / (100 + x.VAT.KeyValuePercent) * x.VAT.KeyValuePercent)
        x_Contract_Rows.Save()
        ' The back link lets the delete action find this row, its contract and any invoice made
        ' from it.
        immo_adv.ContractRows = x_Contract_Rows
        immo_adv.Save()
        os.CommitChanges()
        ' The view is closed only after a successful commit, so an exception leaves it open with
        ' the changes uncommitted.
        View.Close()
    End Sub
    ''' <summary>
    ''' Deletes the declaration selected in the action's own selection. It first refuses when any
    ''' contract row of any contract tied to the same opportunity immovable has an invoice row.
    ''' After deleting, it restores CanForSale and also deletes every contract of that opportunity
    ''' immovable with all of their rows. Everything is committed at once.
    ''' </summary>
    Private Sub aDeleteCRMEstate_Opportunity_AdvanceMoney_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aDeleteCRMEstate_Opportunity_AdvanceMoney.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim immo_adv As CRMEstate_Opportunity_AdvanceMoney = TryCast(e.SelectedObjects(0), CRMEstate_Opportunity_AdvanceMoney)
        Dim _contracts_adv As XPCollection = os.CreateCollection(GetType(Contracts), CriteriaOperator.Parse("CRMEstate_Opportunity_Immovables=?", immo_adv.CRMEstate_Opportunity_Immovables))
        Dim io_adv As New InOperator
        For Each io_adv1 As Contracts In _contracts_adv
            For Each obj As ContractRows In io_adv1.ContractRows
                ' The check covers every contract of the opportunity immovable, not just the one
                ' this declaration created.
                If Not obj.InvoiceRows Is Nothing Then Throw New Exception("*Az értékesítési szerződésről már készült számla (" & obj.InvoiceRows.InvoiceHeader.DocumentNumber & ")! A szándéknyilatkozat törléséhez ezt stornózni kell!")
            Next
        Next

        ' A finalized declaration has its contract header and row deleted explicitly; a
        ' non-finalized one only restores CanForSale and is deleted.
        If Not immo_adv.ContractRows Is Nothing Then
            If Not immo_adv.ContractRows.InvoiceRows Is Nothing Then Throw New Exception("*A nyilatkozat alapján már ki lett állítva egy számla (" & immo_adv.ContractRows.InvoiceRows.InvoiceHeader.DocumentNumber & ") kérjük stornózza a számlát mielőtt törli a nyilatkozatot!")
            immo_adv.ContractRows.Contracts.Delete()
            immo_adv.ContractRows.Delete()
            immo_adv.CRMEstate_Opportunity_Immovables.CRMEstate_Leads_Immovables.Immovables.CanForSale = True
            immo_adv.CRMEstate_Opportunity_Immovables.CRMEstate_Leads_Immovables.Immovables.Save()
            immo_adv.Delete()
        Else
            immo_adv.CRMEstate_Opportunity_Immovables.CRMEstate_Leads_Immovables.Immovables.CanForSale = True
            immo_adv.CRMEstate_Opportunity_Immovables.CRMEstate_Leads_Immovables.Immovables.Save()
            immo_adv.Delete()
        End If
        ' InOperator over the contract collection matches every row whose Contracts is one of
        ' them. Rows from other contracts of the same opportunity immovable are deleted too,
        ' before the contracts themselves.
        Dim _contractrows_adv As XPCollection = os.CreateCollection(GetType(ContractRows), New InOperator("Contracts", _contracts_adv))
        os.Delete(_contractrows_adv)
        os.Delete(_contracts_adv)
        os.CommitChanges()

        ' In a detail view the deleted object can no longer be shown, so the view is closed; in a
        ' list view it is refreshed.
        If TypeOf View Is DevExpress.ExpressApp.DetailView Then
            View.Close(False)
        Else
            View.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Runs on a lead's list of apartment price-list rows. For each selected row without an
    ''' existing lead immovable for the same apartment and lead, it creates one. The VAT comes from
    ''' group parameters matching the group and the owner company, or else from the VAT flagged as
    ''' the business default. All sixteen area and list prices are copied, and the net price is
    ''' split into a 30% parcel part and a superstructure remainder.
    ''' </summary>
    Private Sub aSelectImmovables_Apartments_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aSelectImmovables_Apartments.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim lv As ListView = TryCast(View, ListView)
        Dim pcs As PropertyCollectionSource = TryCast(lv.CollectionSource, PropertyCollectionSource)
        Dim m As CRMEstate_Leads = TryCast(pcs.MasterObject, CRMEstate_Leads)
        Dim immo As CRMEstate_Leads_Immovables
        For Each price_row As ImmovablesPriceListRowsA In View.SelectedObjects
            ' Existing lead immovables for the same apartment and lead are skipped, so repeating
            ' the selection does not add duplicates.
            Dim lead_immovable As CRMEstate_Leads_Immovables = os.FindObject(Of CRMEstate_Leads_Immovables)(CriteriaOperator.Parse("Immovables=? AND CRMEstate_Leads=?", price_row.Apartments, m))
            If lead_immovable Is Nothing Then
                immo = os.CreateObject(Of CRMEstate_Leads_Immovables)
                immo.CRMEstate_Leads = m
                Dim xpo As ImmovablesGroupsParameters = os.FindObject(Of ImmovablesGroupsParameters)(CriteriaOperator.Parse("ImmovablesGroups=? AND CustomersFrom.Oid=?", price_row.Apartments.ImmovableGroups, price_row.Apartments.CustomersOwner.Oid))
                If Not xpo Is Nothing Then
                    immo.VAT = xpo.VAT
                Else
                    immo.VAT = os.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes='True'"))
                End If
                immo.Immovables = price_row.Apartments
                ' AreaPriceDivide is a percentage, and the split below divides it by 100.
                immo.AreaPriceDivide = 30 ' Default 30% 
                immo.AreaListPriceBruttoDEV = price_row.AreaListPriceBruttoDEV
                immo.AreaListPriceBruttoDEVRent = price_row.AreaListPriceBruttoDEVRent
                immo.AreaListPriceBruttoHUF = price_row.AreaListPriceBruttoHUF
                immo.AreaListPriceBruttoHUFRent = price_row.AreaListPriceBruttoHUFRent
                immo.AreaListPriceNettoDEV = price_row.AreaListPriceNettoDEV
                immo.AreaListPriceNettoDEVRent = price_row.AreaListPriceNettoDEVRent
                immo.AreaListPriceNettoHUF = price_row.AreaListPriceNettoHUF
                immo.AreaListPriceNettoHUFRent = price_row.AreaListPriceNettoHUFRent
                immo.ListPriceBruttoDEV = price_row.ListPriceBruttoDEV
                immo.ListPriceBruttoDEVRent = price_row.ListPriceBruttoDEVRent
                immo.ListPriceBruttoHUF = price_row.ListPriceBruttoHUF
                immo.ListPriceBruttoHUFRent = price_row.ListPriceBruttoHUFRent
                immo.ListPriceNettoDEV = price_row.ListPriceNettoDEV
                immo.ListPriceNettoDEVRent = price_row.ListPriceNettoDEVRent
                immo.ListPriceNettoHUF = price_row.ListPriceNettoHUF
                immo.ListPriceNettoHUFRent = price_row.ListPriceNettoHUFRent

                If Not immo.Immovables Is Nothing Then
                    If TypeOf immo.Immovables Is Apartments Then
                        ' The area price times the net sale area is rounded to whole HUF, and then
                        ' 30% of that is rounded again. For example, 500,000 × 60.5 = 30,250,000,
                        ' and 30% gives a parcel price of 9,075,000. The superstructure price is
                        ' the unrounded product minus the parcel price: 30,250,000 − 9,075,000 =
                        ' 21,175,000.
                        immo.ParcelPriceNettoHUF = Math.Round(Math.Round(CType(immo.Immovables, Apartments).AreaPriceNettoHUF * _
                                                              CType(immo.Immovables, Apartments).AreaNettoForSale, 0, MidpointRounding.AwayFromZero) * _
                                                              (immo.AreaPriceDivide / 100), 0, MidpointRounding.AwayFromZero)
                        immo.SuperstructurePriceNettoHUF = CType(immo.Immovables, Apartments).AreaPriceNettoHUF * CType(immo.Immovables, Apartments).AreaNettoForSale - immo.ParcelPriceNettoHUF
                    End If
                    If TypeOf immo.Immovables Is Offices Then
                        immo.ParcelPriceNettoHUF = Math.Round(Math.Round(CType(immo.Immovables, Offices).AreaPriceNettoHUF * _
                                                              CType(immo.Immovables, Offices).AreaNettoForSale, 0, MidpointRounding.AwayFromZero) * _
                                                              (immo.AreaPriceDivide / 100), 0, MidpointRounding.AwayFromZero)
                        immo.SuperstructurePriceNettoHUF = CType(immo.Immovables, Offices).AreaPriceNettoHUF * CType(immo.Immovables, Offices).AreaNettoForSale - immo.ParcelPriceNettoHUF
                    End If
                    If TypeOf immo.Immovables Is Container Then
                        ' Containers and garages use their total net price instead of area times
                        ' unit price. For example, 8,000,000 × 0.30 gives a parcel price of
                        ' 2,400,000 and a superstructure price of 5,600,000.
                        immo.ParcelPriceNettoHUF = Math.Round(CType(immo.Immovables, Container).PriceNettoHUF * (immo.AreaPriceDivide / 100), 0, MidpointRounding.AwayFromZero)
                        immo.SuperstructurePriceNettoHUF = CType(immo.Immovables, Container).PriceNettoHUF - immo.ParcelPriceNettoHUF
                    End If
                    If TypeOf immo.Immovables Is Garages Then
                        immo.ParcelPriceNettoHUF = Math.Round(CType(immo.Immovables, Garages).PriceNettoHUF * (immo.AreaPriceDivide / 100), 0, MidpointRounding.AwayFromZero)
                        immo.SuperstructurePriceNettoHUF = CType(immo.Immovables, Garages).PriceNettoHUF - immo.ParcelPriceNettoHUF
                    End If
                End If
                immo.Save()
            End If
        Next
        os.CommitChanges()
        View.Refresh()
    End Sub
    ''' <summary>
    ''' Follows the apartment action for office price rows and copies all sixteen prices. It does
    ''' not set AreaPriceDivide and does not compute the parcel/superstructure split.
    ''' </summary>
    Private Sub aSelectImmovables_Offices_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aSelectImmovables_Offices.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim lv As ListView = TryCast(View, ListView)
        Dim pcs As PropertyCollectionSource = TryCast(lv.CollectionSource, PropertyCollectionSource)
        Dim m As CRMEstate_Leads = TryCast(pcs.MasterObject, CRMEstate_Leads)
        Dim immo As CRMEstate_Leads_Immovables
        For Each price_row As ImmovablesPriceListRowsO In View.SelectedObjects
            Dim lead_immovable As CRMEstate_Leads_Immovables = os.FindObject(Of CRMEstate_Leads_Immovables)(CriteriaOperator.Parse("Immovables=? AND CRMEstate_Leads=?", price_row.Offices, m))
            If lead_immovable Is Nothing Then
                immo = os.CreateObject(Of CRMEstate_Leads_Immovables)
                immo.CRMEstate_Leads = m
                Dim xpo As ImmovablesGroupsParameters = os.FindObject(Of ImmovablesGroupsParameters)(CriteriaOperator.Parse("ImmovablesGroups=? AND CustomersFrom.Oid=?", price_row.Offices.ImmovableGroups, price_row.Offices.CustomersOwner.Oid))
                If Not xpo Is Nothing Then
                    immo.VAT = xpo.VAT
                Else
                    immo.VAT = os.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes='True'"))
                End If
                immo.Immovables = price_row.Offices
                immo.AreaListPriceBruttoDEV = price_row.AreaListPriceBruttoDEV
                immo.AreaListPriceBruttoDEVRent = price_row.AreaListPriceBruttoDEVRent
                immo.AreaListPriceBruttoHUF = price_row.AreaListPriceBruttoHUF
                immo.AreaListPriceBruttoHUFRent = price_row.AreaListPriceBruttoHUFRent
                immo.AreaListPriceNettoDEV = price_row.AreaListPriceNettoDEV
                immo.AreaListPriceNettoDEVRent = price_row.AreaListPriceNettoDEVRent
                immo.AreaListPriceNettoHUF = price_row.AreaListPriceNettoHUF
                immo.AreaListPriceNettoHUFRent = price_row.AreaListPriceNettoHUFRent
                immo.ListPriceBruttoDEV = price_row.ListPriceBruttoDEV
                immo.ListPriceBruttoDEVRent = price_row.ListPriceBruttoDEVRent
                immo.ListPriceBruttoHUF = price_row.ListPriceBruttoHUF
                immo.ListPriceBruttoHUFRent = price_row.ListPriceBruttoHUFRent
                immo.ListPriceNettoDEV = price_row.ListPriceNettoDEV
                immo.ListPriceNettoDEVRent = price_row.ListPriceNettoDEVRent
                immo.ListPriceNettoHUF = price_row.ListPriceNettoHUF
                immo.ListPriceNettoHUFRent = price_row.ListPriceNettoHUFRent
                immo.Save()
            End If
        Next
        os.CommitChanges()
        View.Refresh()
    End Sub
    ''' <summary>
    ''' For garages only the eight list prices (gross/net, HUF/DEV, sale/rent) are copied, since the
    ''' rows carry no area prices. AreaPriceDivide is set to 30, but no split is computed here.
    ''' </summary>
    Private Sub aSelectImmovables_Garages_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aSelectImmovables_Garages.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim lv As ListView = TryCast(View, ListView)
        Dim pcs As PropertyCollectionSource = TryCast(lv.CollectionSource, PropertyCollectionSource)
        Dim m As CRMEstate_Leads = TryCast(pcs.MasterObject, CRMEstate_Leads)
        Dim immo As CRMEstate_Leads_Immovables
        For Each price_row As ImmovablesPriceListRowsG In View.SelectedObjects
            Dim lead_immovable As CRMEstate_Leads_Immovables = os.FindObject(Of CRMEstate_Leads_Immovables)(CriteriaOperator.Parse("Immovables=? AND CRMEstate_Leads=?", price_row.Garages, m))

            If lead_immovable Is Nothing Then
                immo = os.CreateObject(Of CRMEstate_Leads_Immovables)
                immo.CRMEstate_Leads = m
                Dim xpo As ImmovablesGroupsParameters = os.FindObject(Of ImmovablesGroupsParameters)(CriteriaOperator.Parse("ImmovablesGroups=? AND CustomersFrom.Oid=?", price_row.Garages.ImmovableGroups, price_row.Garages.CustomersOwner.Oid))
                If Not xpo Is Nothing Then
                    immo.VAT = xpo.VAT
                Else
                    immo.VAT = os.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes='True'"))
                End If
                immo.Immovables = price_row.Garages
                immo.AreaPriceDivide = 30 ' Default 30% 
                immo.ListPriceBruttoDEV = price_row.ListPriceBruttoDEV
                immo.ListPriceBruttoDEVRent = price_row.ListPriceBruttoDEVRent
                immo.ListPriceBruttoHUF = price_row.ListPriceBruttoHUF
                immo.ListPriceBruttoHUFRent = price_row.ListPriceBruttoHUFRent
                immo.ListPriceNettoDEV = price_row.ListPriceNettoDEV
                immo.ListPriceNettoDEVRent = price_row.ListPriceNettoDEVRent
                immo.ListPriceNettoHUF = price_row.ListPriceNettoHUF
                immo.ListPriceNettoHUFRent = price_row.ListPriceNettoHUFRent
                immo.Save()
            End If
        Next
        os.CommitChanges()
        View.Refresh()
    End Sub
    ''' <summary>
    ''' Works like the garage action but for container price rows. It copies the same eight list
    ''' prices and sets AreaPriceDivide to 30.
    ''' </summary>
    Private Sub aSelectImmovables_Container_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aSelectImmovables_Container.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim lv As ListView = TryCast(View, ListView)
        Dim pcs As PropertyCollectionSource = TryCast(lv.CollectionSource, PropertyCollectionSource)
        Dim m As CRMEstate_Leads = TryCast(pcs.MasterObject, CRMEstate_Leads)
        Dim immo As CRMEstate_Leads_Immovables
        For Each price_row As ImmovablesPriceListRowsC In View.SelectedObjects
            Dim lead_immovable As CRMEstate_Leads_Immovables = os.FindObject(Of CRMEstate_Leads_Immovables)(CriteriaOperator.Parse("Immovables=? AND CRMEstate_Leads=?", price_row.Container, m))
            If lead_immovable Is Nothing Then
                immo = os.CreateObject(Of CRMEstate_Leads_Immovables)
                immo.CRMEstate_Leads = m
                Dim xpo As ImmovablesGroupsParameters = os.FindObject(Of ImmovablesGroupsParameters)(CriteriaOperator.Parse("ImmovablesGroups=? AND CustomersFrom.Oid=?", price_row.Container.ImmovableGroups, price_row.Container.CustomersOwner.Oid))
                If Not xpo Is Nothing Then
                    immo.VAT = xpo.VAT
                Else
                    immo.VAT = os.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes='True'"))
                End If
                immo.Immovables = price_row.Container
                immo.AreaPriceDivide = 30 ' Default 30% 
                immo.ListPriceBruttoDEV = price_row.ListPriceBruttoDEV
                immo.ListPriceBruttoDEVRent = price_row.ListPriceBruttoDEVRent
                immo.ListPriceBruttoHUF = price_row.ListPriceBruttoHUF
                immo.ListPriceBruttoHUFRent = price_row.ListPriceBruttoHUFRent
                immo.ListPriceNettoDEV = price_row.ListPriceNettoDEV
                immo.ListPriceNettoDEVRent = price_row.ListPriceNettoDEVRent
                immo.ListPriceNettoHUF = price_row.ListPriceNettoHUF
                immo.ListPriceNettoHUFRent = price_row.ListPriceNettoHUFRent
                immo.Save()
            End If
        Next
        os.CommitChanges()
        View.Refresh()
    End Sub
    ''' <summary>
    ''' Only the first selected lead is checked. The Throw jumps to the Catch, which sets e.Cancel
    ''' so the standard delete does not proceed, and then shows the message.
    ''' </summary>
    Private Sub CRMEstate_Leads_DetailView_DeleteAction_Executing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            Dim xpos As XPObjectSpace = DirectCast(View.ObjectSpace, XPObjectSpace)
            Dim sel_lead As CRMEstate_Leads = TryCast(View.SelectedObjects(0), CRMEstate_Leads)
            If sel_lead.CRMEstate_Opportunity.Count > 0 Then Throw New Exception("*Nem lehet törölni a kiválasztott potenciális ügyfelet, mert tartozik hozzá CRM ügy!" & vbCrLf & "Előbb törölnie kell a meglévő CRM ügyet!")
        Catch ex As Exception
            e.Cancel = True
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' The loop variable is an opportunity, despite its name. The first selected opportunity with
    ''' at least one contract cancels the whole deletion.
    ''' </summary>
    Private Sub CRMEstate_Leads_CRMEstate_Opportunity_ListView_DeleteAction_Executing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            Dim xpos As XPObjectSpace = DirectCast(View.ObjectSpace, XPObjectSpace)
            For Each os As CRMEstate_Opportunity In View.SelectedObjects.OfType(Of CRMEstate_Opportunity)()
                If os.Contracts.Count > 0 Then Throw New Exception("*Nem lehet törölni egy vagy több CRM ügyet, készült(ek) szerződés(ek)!" & vbCrLf & "Előbb a szerződéseket kell törölnie!")
            Next
        Catch ex As Exception
            e.Cancel = True
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Adds the next forecast row for the nested list's master opportunity immovable. It sums
    ''' SumPricePercent of the stored rows, read in a fresh session, and refuses at 100 or more. The
    ''' new row gets RowIndex = count + 1 and the remaining percentage. For example, stored rows of
    ''' 30 and 45 give perc = 75, RowIndex = 3 and SumPricePercent = 25.
    ''' </summary>
    Private Sub aCreateNewCRMEstate_Opportunity_Payment_Forecast_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCreateNewCRMEstate_Opportunity_Payment_Forecast.Execute
        Try
            Dim os_new As XPObjectSpace = Application.CreateObjectSpace
            Dim opportunity_immovable As CRMEstate_Opportunity_Immovables = TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject
            If opportunity_immovable Is Nothing Then Throw New Exception("*Nincs kiválasztva ingatlan!")
            ' Because the query runs in the new session, it sees committed rows only; rows still
            ' unsaved in the list's object space are not summed.
            Dim xpc As XPCollection(Of CRMEstate_Opportunity_Payment_Forecast) = New XPCollection(Of CRMEstate_Opportunity_Payment_Forecast)(os_new.Session, CriteriaOperator.Parse("CRMEstate_Opportunity_Immovables=?", os_new.GetObjectByKey(Of CRMEstate_Opportunity_Immovables)(opportunity_immovable.Oid)))
            Dim perc = 0.0
            For Each xpo As CRMEstate_Opportunity_Payment_Forecast In xpc
                perc += xpo.SumPricePercent
            Next
            If perc >= 100 Then Throw New Exception("*Nem lehet újabb fizetési ütemezést felvinni mert a teljes összegre készült már ütemezés!")
            Dim nwo As CRMEstate_Opportunity_Payment_Forecast = os_new.CreateObject(Of CRMEstate_Opportunity_Payment_Forecast)
            nwo.CRMEstate_Opportunity_Immovables = os_new.GetObjectByKey(Of CRMEstate_Opportunity_Immovables)(opportunity_immovable.Oid)
            nwo.CurrencyName = os_new.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            Dim xpo1 As ImmovablesGroupsParameters = os_new.FindObject(Of ImmovablesGroupsParameters)(CriteriaOperator.Parse("ImmovablesGroups=?", os_new.GetObjectByKey(Of ImmovablesGroups)(opportunity_immovable.CRMEstate_Leads_Immovables.Immovables.ImmovableGroups.Oid)))
            If xpo1 IsNot Nothing Then
                nwo.CustomersFrom = xpo1.CustomersFrom
            End If
            nwo.DateExecution = GeneralFunction.GetSQLTime(os_new.Session)
            nwo.RowIndex = xpc.Count + 1
            ' SumPriceBruttoHUF receives the lead immovable's full gross list price, not the share
            ' matching the remaining percentage.
            nwo.SumPriceBruttoHUF = opportunity_immovable.CRMEstate_Leads_Immovables.ListPriceBruttoHUF
            nwo.SumPricePercent = 100 - perc
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os_new, "CRMEstate_Opportunity_Payment_Forecast_DetailView", True, nwo)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub CRMEstate_Opportunity_Immovables_CRMEstate_Opportunity_Payment_Forecast_ListView_DeleteAction_Executing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            Dim xpos As XPObjectSpace = DirectCast(View.ObjectSpace, XPObjectSpace)
            For Each xpo As CRMEstate_Opportunity_Payment_Forecast In View.SelectedObjects
                ' e.Cancel is set before the Throw, so the deletion stays cancelled even though
                ' the Catch only shows the message.
                If Not xpo.ContractRows Is Nothing Then
                    e.Cancel = True
                    Throw New Exception("*A kiválasztott sorok közt van olyan amiről készült már szerződési sor!" & vbCrLf & "Törlés előtt a szerződést kell stornózni!")
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Offers contract templates marked IsImmovables in their own object space. When none exist,
    ''' the exception stops the popup from being given a view, and the message is shown.
    ''' </summary>
    Private Sub aCreateContractRent_CustomizePopupWindowParams(sender As System.Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateContractRent.CustomizePopupWindowParams
        Try
            Dim os_new As XPObjectSpace = Application.CreateObjectSpace
            Dim opportunity As CRMEstate_Opportunity = TryCast(View.SelectedObjects(0), CRMEstate_Opportunity)
            Dim cs_contracts As New CollectionSource(os_new, GetType(ContractTemplate))
            cs_contracts.BeginUpdateCriteria()
            cs_contracts.Criteria.Add("Criteria", CriteriaOperator.Parse("IsImmovables='True'"))
            cs_contracts.EndUpdateCriteria()
            If cs_contracts.List.Count = 0 Then Throw New Exception("*Nincs egyetlen olyan szerződés sablon sem, amely használható lenne!")
            e.View = Application.CreateListView("ContractTemplate_ListView", cs_contracts, False)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' For each selected opportunity immovable, each rent record and each customer, it reuses or
    ''' creates the contract keyed on customer and opportunity immovable. It then adds monthly fixed
    ''' rows, and each customer's rows carry the full rent amount. A single commit at the end stores
    ''' everything; an exception leaves it all uncommitted.
    ''' </summary>
    Private Sub aCreateContractRent_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateContractRent.Execute
        Try
            Dim xpos As XPObjectSpace = DirectCast(View.ObjectSpace, XPObjectSpace)
            Dim opportunity As CRMEstate_Opportunity = TryCast(View.SelectedObjects(0), CRMEstate_Opportunity)
            Dim contract_template As ContractTemplate = TryCast(e.PopupWindow.View.SelectedObjects(0), ContractTemplate)
            Dim lpe = DirectCast(TryCast(View, DevExpress.ExpressApp.DetailView).FindItem("CRMEstate_Opportunity_Immovables"), Editors.ListPropertyEditor)
            Dim months As Long
            Dim contract_header As Contracts
            Dim contract_rows As ContractRows
            For Each obj As CRMEstate_Opportunity_Immovables In lpe.ListView.SelectedObjects
                For Each rent As CRMEstate_Opportunity_Rent In obj.CRMEstate_Opportunity_Rent
                    ' Missing group parameters stop the whole run before this rent record produces
                    ' any row.
                    Dim xpo As ImmovablesGroupsParameters = xpos.FindObject(Of ImmovablesGroupsParameters)(CriteriaOperator.Parse("ImmovablesGroups=?", obj.CRMEstate_Leads_Immovables.Immovables.ImmovableGroups))
                    If xpo Is Nothing Then
                        Throw New Exception("*Nincs beállítva paraméter a(z) " & obj.CRMEstate_Leads_Immovables.Immovables.ImmovableGroups.ShortName & " ingatlancsoporthoz!" & vbCrLf & "Kérem ellenőrizze!")
                    End If
                    For Each opportunity_customer As CRMEstate_Opportunity_Customers In obj.CRMEstate_Opportunity_Customers
                        contract_header = xpos.FindObject(Of Contracts)(CriteriaOperator.Parse("Customers=? AND CRMEstate_Opportunity_Immovables=?", opportunity_customer.Customers, obj))
                        If contract_header Is Nothing Then
                            contract_header = xpos.CreateObject(Of Contracts)
                            contract_header.State = State.Ready
                            ' A document number is requested from the template's number generator
                            ' only when a new header is created.
                            contract_header.DocumentNumber = contract_template.NumberGenerator.GetNewNumber(contract_template.NumberGenerator, "", "")
                            contract_header.CustomersFrom = rent.CustomersFrom
                            contract_header.Customers = opportunity_customer.Customers
                            contract_header.DateCreated = GeneralFunction.GetSQLTime(xpos.Session)
                            contract_header.ShortName = obj.CRMEstate_Leads_Immovables.Immovables.UniqueObjects.Name & " Bérleti szerződés"
                            contract_header.CRMEstate_Opportunity_Immovables = obj
                            contract_header.UniqueObjects = obj.CRMEstate_Leads_Immovables.Immovables.UniqueObjects
                            contract_header.DateExecution = rent.DateStart
                            contract_header.DateExpectClose = rent.DateStop
                            contract_header.ContractTemplate = xpos.GetObjectByKey(Of ContractTemplate)(contract_template.Oid)
                            contract_header.HRResponsible = opportunity.HRPerson
                            contract_header.CurrencyName = rent.CurrencyName
                            contract_header.CurrencyName_Invoice = rent.CurrencyName
                            contract_header.JobNumberObjects = xpo.ImmovablesGroups.JobNumberObjects
                            ' DateDiff counts month boundaries crossed, so a start of 15 Jan and a
                            ' stop of 15 Apr give 3, and so does 31 Jan to 1 Apr. months is set
                            ' only when a header is created. When an existing header is found, the
                            ' loop uses the value left from earlier in this run, or 0, which adds
                            ' no rows.
                            months = DateDiff(DateInterval.Month, rent.DateStart, rent.DateStop)
                        End If
                        For i As Long = 1 To months
                            contract_rows = xpos.CreateObject(Of ContractRows)
                            contract_rows.Contracts = contract_header
                            ' Row i falls in the month i months after the start, on day
                            ' DayOfExecution. For a start of 15 Jan, months = 3 and day 10, the
                            ' rows are dated 10 Feb, 10 Mar and 10 Apr. A day past the month's end
                            ' makes CDate throw, and the Catch reports it.
                            contract_rows.DateExecution = CDate(rent.DateStart.AddMonths(CInt(i)).Year & "/" _
                                                                & rent.DateStart.AddMonths(CInt(i)).Month & "/" & CInt(rent.DayOfExecution))
                            contract_rows.ContractRowsType = eContractRowsType.eFix
                            contract_rows.Controlling = xpo.Controlling_Rent
                            contract_rows.CostHolder = xpo.CostHolder
                            contract_rows.CostPlace = xpo.CostPlace
                            contract_rows.CurrencyName = rent.CurrencyName
                            contract_rows.ShortName = "Bértleti díj " & obj.CRMEstate_Leads_Immovables.Immovables.UniqueObjects.Name
                            contract_rows.UniqueObjects = obj.CRMEstate_Leads_Immovables.Immovables.UniqueObjects
                            contract_rows.JobNumberObjects = obj.CRMEstate_Leads_Immovables.Immovables.ImmovableGroups.JobNumberObjects
                            contract_rows.NettoPriceDEV = rent.AmountNettoDEV
                            contract_rows.NettoPriceHUF = rent.AmountNettoHUF
                            contract_rows.PaymentOption = xpo.PaymentOption
                            contract_rows.QTT = 1
                            contract_rows.Units = xpos.FindObject(Of Units)(CriteriaOperator.Parse("ShortName LIKE '%DB%'"))
                            contract_rows.VAT = xpo.VAT
                            contract_rows.UniqueObjects = obj.CRMEstate_Leads_Immovables.Immovables.UniqueObjects
                            ' The rent record ends up pointing at the header of the last customer
                            ' processed.
                            rent.Contracts = contract_header
                        Next
                    Next
                Next
            Next
            xpos.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Offers the same IsImmovables template list as the rent action, built in its own object
    ''' space.
    ''' </summary>
    Private Sub aCreateContractSold_CustomizePopupWindowParams(sender As System.Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateContractSold.CustomizePopupWindowParams
        Try
            Dim os_new As XPObjectSpace = Application.CreateObjectSpace
            Dim opportunity As CRMEstate_Opportunity = TryCast(View.SelectedObjects(0), CRMEstate_Opportunity)

            Dim cs_contracts As New CollectionSource(os_new, GetType(ContractTemplate))
            cs_contracts.BeginUpdateCriteria()
            cs_contracts.Criteria.Add("Criteria", CriteriaOperator.Parse("IsImmovables='True'"))
            cs_contracts.EndUpdateCriteria()
            If cs_contracts.List.Count = 0 Then Throw New Exception("*Nincs egyetlen olyan szerződés sablon sem, amely használható lenne!")
            e.View = Application.CreateListView("ContractTemplate_ListView", cs_contracts, False)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Works in two passes over the selected opportunity immovables. The first pass only validates,
    ''' so a failure on any one of them aborts before any contract is created. The second pass
    ''' creates one contract per opportunity immovable and customer, and adds one eAdvance row per
    ''' payment forecast and customer, split by the customer's ownership quota.
    ''' </summary>
    Private Sub aCreateContractSold_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateContractSold.Execute
        Try
            Dim xpos As XPObjectSpace = DirectCast(View.ObjectSpace, XPObjectSpace)
            Dim opportunity As CRMEstate_Opportunity = TryCast(View.SelectedObjects(0), CRMEstate_Opportunity)
            Dim lpe = DirectCast(CType(View, DevExpress.ExpressApp.DetailView).FindItem("CRMEstate_Opportunity_Immovables"), Editors.ListPropertyEditor)
            Dim contract_header As Contracts
            Dim contract_rows As ContractRows
            Dim xpo_adv As CRMEstate_Opportunity_AdvanceMoney
            Dim xs1, xs2 As Integer
            Dim contract_template As ContractTemplate = xpos.GetObjectByKey(Of ContractTemplate)(TryCast(e.PopupWindow.View.SelectedObjects(0), ContractTemplate).Oid)

            For Each obj As CRMEstate_Opportunity_Immovables In lpe.ListView.SelectedObjects
                ' At least one advance declaration is required; the first one later supplies the
                ' issuing company and the currency.
                If obj.CRMEstate_Opportunity_AdvanceMoney.Count = 0 Then Throw New Exception("*Nincs kitötltött szándéknyilatkozat a(z) (" & obj.CRMEstate_Leads_Immovables.Immovables.UniqueObjects.Name & ") ingatlanra! Kérjük ellenőrizze!")
                xs1 = 0
                For Each xo_c As CRMEstate_Opportunity_Customers In obj.CRMEstate_Opportunity_Customers
                    xs1 += xo_c.RightQuota
                Next
                ' Quotas must add up to exactly 100, for example 50 + 30 + 20.
                If xs1 <> 100 Then Throw New Exception("*A tulajdoni hányadok nem adják ki a 100%-ot kérjük ellenőrizze!")
                xs1 = 0
                xs2 = 0
                For Each xo_pf As CRMEstate_Opportunity_Payment_Forecast In obj.CRMEstate_Opportunity_Payment_Forecast
                    ' xs1 and xs2 are Integers, so each summed value is converted with VB's
                    ' rounding. Totals above Integer range raise an overflow that the Catch
                    ' reports.
                    xs1 += xo_pf.SumPriceNettoHUF
                Next
                If TypeOf obj.CRMEstate_Leads_Immovables.Immovables Is Apartments Then
                    ' Apartments and offices accept a forecast total within 100 HUF of the rounded
                    ' area × net area price. For example, 60.5 × 500,000 = 30,250,000 accepts
                    ' 30,249,950 and rejects 30,249,800.
                    xs2 = Math.Round(Math.Round(CType(obj.CRMEstate_Leads_Immovables.Immovables, Apartments).AreaNettoForSale * obj.CRMEstate_Leads_Immovables.AreaListPriceNettoHUF, 0, MidpointRounding.AwayFromZero))
                    If xs1 < xs2 - 100 Or xs1 > xs2 + 100 Then Throw New Exception("*A fizetési ütemezés nem fedi a teljes vételárat! Kérjük ellenőrizze!")
                End If
                If TypeOf obj.CRMEstate_Leads_Immovables.Immovables Is Offices Then
                    xs2 = Math.Round(Math.Round(CType(obj.CRMEstate_Leads_Immovables.Immovables, Offices).AreaNettoForSale * obj.CRMEstate_Leads_Immovables.AreaListPriceNettoHUF, 0, MidpointRounding.AwayFromZero))
                    If xs1 < xs2 - 100 Or xs1 > xs2 + 100 Then Throw New Exception("*A fizetési ütemezés nem fedi a teljes vételárat! Kérjük ellenőrizze!")
                End If
                If TypeOf obj.CRMEstate_Leads_Immovables.Immovables Is Garages Then
                    ' Garages and containers need the forecast total to equal the net price
                    ' exactly, with no tolerance.
                    If xs1 <> CType(obj.CRMEstate_Leads_Immovables.Immovables, Garages).PriceNettoHUF Then Throw New Exception("*A fizetési ütemezés nem fedi a teljes vételárat! Kérjük ellenőrizze!")
                End If
                If TypeOf obj.CRMEstate_Leads_Immovables.Immovables Is Container Then
                    If xs1 <> CType(obj.CRMEstate_Leads_Immovables.Immovables, Container).PriceNettoHUF Then Throw New Exception("*A fizetési ütemezés nem fedi a teljes vételárat! Kérjük ellenőrizze!")
                End If
            Next
            For Each obj As CRMEstate_Opportunity_Immovables In lpe.ListView.SelectedObjects
                For Each xo_pf1 As CRMEstate_Opportunity_Payment_Forecast In obj.CRMEstate_Opportunity_Payment_Forecast
                    ' Each forecast reads the opportunity immovable's first advance declaration to
                    ' take the contract currency.
                    xpo_adv = xo_pf1.CRMEstate_Opportunity_Immovables.CRMEstate_Opportunity_AdvanceMoney(0)
                    Dim group_parameters As ImmovablesGroupsParameters = xpos.FindObject(Of ImmovablesGroupsParameters)(CriteriaOperator.Parse("ImmovablesGroups=?", obj.CRMEstate_Leads_Immovables.Immovables.ImmovableGroups))
                    If group_parameters Is Nothing Then Throw New Exception("*Nincs beállítva paraméter a(z) " & obj.CRMEstate_Leads_Immovables.Immovables.ImmovableGroups.ShortName & " ingatlancsoporthoz!" & vbCrLf & "Kérem ellenőrizze!")
                    For Each opportunity_customer As CRMEstate_Opportunity_Customers In obj.CRMEstate_Opportunity_Customers
                        ' Headers are keyed on opportunity immovable and customer. With several
                        ' forecasts, the first one creates the header and the later ones add rows
                        ' to it.
                        contract_header = xpos.FindObject(Of Contracts)(CriteriaOperator.Parse("CRMEstate_Opportunity_Immovables=? AND Customers=?", obj, opportunity_customer.Customers))
                        If contract_header Is Nothing Then
                            contract_header = xpos.CreateObject(Of Contracts)
                            contract_header.ContractTemplate = contract_template
                            contract_header.State = State.Ready
                            contract_header.DocumentNumber = contract_template.NumberGenerator.GetNewNumber(contract_template.NumberGenerator, "", "")
                            contract_header.CRMEstate_Opportunity_Immovables = obj
                            contract_header.CustomersFrom = obj.CRMEstate_Opportunity_AdvanceMoney(0).CustomersFrom
                            contract_header.Customers = opportunity_customer.Customers
                            contract_header.ShortName = obj.CRMEstate_Leads_Immovables.Immovables.UniqueObjects.Name & " adásvételi szerződés"
                            contract_header.CurrencyName = xpo_adv.CurrencyName
                            contract_header.CurrencyName_Invoice = xpo_adv.CurrencyName
                            contract_header.CRMEstate_Opportunity_Immovables = obj
                        End If
                        contract_rows = xpos.CreateObject(Of ContractRows)
                        contract_rows.Contracts = contract_header
                        contract_rows.JobNumberObjects = obj.CRMEstate_Leads_Immovables.Immovables.ImmovableGroups.JobNumberObjects
                        contract_rows.DateExecution = GeneralFunction.GetSQLTime(xpos.Session)
                        contract_rows.ContractRowsType = eContractRowsType.eAdvance
                        contract_rows.Controlling = group_parameters.Controlling_Final
                        contract_rows.CostHolder = group_parameters.CostHolder
                        contract_rows.CostPlace = group_parameters.CostPlace
                        ' Each customer's row is its quota of the forecast's net amount, rounded
                        ' half away from zero. A 10,000,000 forecast split 50/30/20 gives
                        ' 5,000,000, 3,000,000 and 2,000,000.
                        contract_rows.NettoPriceHUF = Math.Round(xo_pf1.SumPriceNettoHUF * (opportunity_customer.RightQuota / 100), 0, MidpointRounding.AwayFromZero)
                        contract_rows.VAT = group_parameters.VAT
                        contract_rows.UniqueObjects = obj.CRMEstate_Leads_Immovables.Immovables.UniqueObjects
                        contract_rows.PaymentOption = group_parameters.PaymentOption
                        contract_rows.ShortName = obj.CRMEstate_Leads_Immovables.Immovables.UniqueObjects.Name & " előleg"
                    Next
                Next
            Next
            ' One commit stores every header and row. An exception before it leaves them
            ' uncommitted in the view's object space and shows the message.
            xpos.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class

' Controls which actions are available in the opportunity views, and creates or links records that
' belong to an opportunity. OnActivated switches standard and custom actions on or off by View.Id,
' and OnDeactivated switches many of them back; every switch uses the same empty key, so the last
' assignment decides the state. Most action handlers read the master CRM_Opportunities from the
' PropertyCollectionSource of a nested list view. Creation handlers build the new object in a
' fresh object space and return it as a root detail view through ShowViewParameters. Link, unlink,
' delete and recalculation handlers change the view's own object space and commit it.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Templates

''' <summary>
''' The actions handled below (aCRM_O_...) are declared in the designer part of this class, which
''' InitializeComponent fills in. Each handler is bound with a Handles clause, so it runs only for
''' its own action.
''' </summary>
Public Class CRM_OpportunitiesVC
    Inherits ViewController

    ''' <summary>
    ''' InitializeComponent must run before RegisterActions, because it creates the action instances
    ''' inside components that RegisterActions then adds to the controller.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Both registry actions start as off for every view. Only the two RegistryTask list views
        ' below switch one of them back on. The controller is fetched from the frame by its type,
        ' and the same lookup pattern is used for the other controllers.
        Frame.GetController(Of CRM_OpportunitiesVC).aCRM_O_Set_Registry.Active("") = False
        Frame.GetController(Of CRM_OpportunitiesVC).aCRM_O_UnSet_Registry.Active("") = False

        ' For the opportunity list view, the standard New and Delete are hidden. The
        ' task-with-activity action owned by CRM_LeadsVC is enabled, and OnDeactivated turns it
        ' off again for this view.
        If View.Id = "CRM_Opportunities_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of CRM_LeadsVC).aCRMCreateTaskwithActivity.Active("") = True
        End If

        ' The detail view gets the same setup as the list view. OnDeactivated, however, restores
        ' only New and Delete for this Id.
        If View.Id = "CRM_Opportunities_DetailView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of CRM_LeadsVC).aCRMCreateTaskwithActivity.Active("") = True
        End If

        ' For the opportunity's contracts list, link/unlink, New, Clone and Delete are all
        ' disabled.
        If View.Id = "CRM_Opportunities_Contracts_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
        End If

        ' For the contacts-roles list, only link/unlink and Clone are disabled here. New and
        ' Delete keep the state they already had.
        If View.Id = "CRM_Opportunities_CRM_Opportunities_Contacts_Roles_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False
        End If


        ' Turning off ListViewProcessCurrentObjectController stops the default
        ' open-on-double-click behaviour, so delivery notes are read-only rows in this nested
        ' list.
        If View.Id = "CRM_Opportunities_DeliveryNoteOutHeader_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active("") = False
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False
        End If


        ' Invoices get the same lock-down as delivery notes. In addition, the print and finalize
        ' actions of InvoiceVC are enabled, and OnDeactivated disables them again for this Id.
        If View.Id = "CRM_Opportunities_InvoiceHeader_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active("") = False
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False

            Frame.GetController(Of InvoiceVC).aPrintSelectedInvoices.Active("") = True
            Frame.GetController(Of InvoiceVC).aFinalizeInvoice.Active("") = True
        End If

        ' The PCI detail rows get the same lock-down as delivery notes and invoices.
        If View.Id = "CRM_Opportunities_PCIDetail_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active("") = False
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False
        End If


        ' Outgoing offers keep the double-click processing; only the editing actions are disabled.
        If View.Id = "CRM_Opportunities_OfferOutHeader_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False
        End If

        ' Incoming offers get the same lock-down as outgoing offers, and the state-change action
        ' of OffersInVC is enabled for them.
        If View.Id = "CRM_Opportunities_OfferInHeader_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False

            Frame.GetController(Of OffersInVC).aOfferIn_ChangeState.Active("") = True
        End If

        If View.Id = "CRM_Opportunities_OrderInHeader_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False
        End If

        ' For activities, the edit action from CRM_LeadsVC is enabled while New, Delete and
        ' link/unlink are off.
        If View.Id = "CRM_Opportunities_CRM_Leads_Activity_ListView" Then
            Frame.GetController(Of CRM_LeadsVC).aEdit_CRM_Leads_Activity.Active("") = True
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
        End If

        ' MarkCompleted is an action that ObjectMethodActionsViewController generates from a Task
        ' method. It is looked up by its action Id and hidden only in this nested list.
        If View.Id = "CRM_Opportunities_CRM_Leads_Activity_Task_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of ObjectMethodActionsViewController).Actions("Task.MarkCompleted").Active("") = False
        End If

        ' This view lists registry tasks that are not yet tied to an opportunity. It enables the
        ' Set action, disables the standard editing actions, and restricts the rows to the current
        ' user's tasks.
        If View.Id = "CRM_Opportunities_RegistryTask_ListView_NotSet" Then
            Frame.GetController(Of CRM_OpportunitiesVC).aCRM_O_Set_Registry.Active("") = True
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False

            Dim lstView As ListView = TryCast(View, ListView)
            Dim pcsModelView = CType(lstView.CollectionSource, PropertyCollectionSource)
            Dim pcsMasterObject As CRM_Opportunities = TryCast(pcsModelView.MasterObject, CRM_Opportunities)
            ' Storing the criterion under the named key "ByUser" replaces any earlier criterion
            ' with the same key instead of adding a second one. The "?" placeholder binds the
            ' current user name as a parameter value.
            lstView.CollectionSource.Criteria("ByUser") = CriteriaOperator.Parse("HRPerson.User.UserName=?", SecuritySystem.CurrentUserName)
        End If

        ' This view lists the registry tasks already tied to the master opportunity. It enables
        ' Unset and RegistryVC's next-step action, and disables the standard editing actions.
        If View.Id = "CRM_Opportunities_RegistryTask_ListView_Set" Then
            Frame.GetController(Of CRM_OpportunitiesVC).aCRM_O_UnSet_Registry.Active("") = True

            Frame.GetController(Of RegistryVC).aRegistryTaskGotoNextStep.Active("") = True

            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False

            Dim lstView As ListView = TryCast(View, ListView)
            Dim pcsModelView = CType(lstView.CollectionSource, PropertyCollectionSource)
            Dim pcsMasterObject As CRM_Opportunities = TryCast(pcsModelView.MasterObject, CRM_Opportunities)
            ' BeginUpdateCriteria and EndUpdateCriteria group the criterion change, so the
            ' collection reloads once, at EndUpdateCriteria.
            lstView.CollectionSource.BeginUpdateCriteria()
            ' Rows are filtered by the master opportunity's Oid reached through the task's
            ' RegistryHeader. This line needs the master object, so it expects the view to be
            ' nested under a CRM_Opportunities.
            lstView.CollectionSource.Criteria("Current") = CriteriaOperator.Parse("RegistryHeader.CRM_Opportunities.Oid=?", pcsMasterObject.Oid)
            lstView.CollectionSource.EndUpdateCriteria()
        End If

        ' For the business-directory list, New stays available; only Delete, link/unlink and Clone
        ' are disabled.
        If View.Id = "CRM_Opportunities_CRM_Opportunities_BusinessDirectory_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False
        End If

        ' Customer links are added through aCRM_O_CRM_O_Customers_New and removed through
        ' aCRM_O_CRM_O_Customers_Delete, and the standard equivalents are disabled here.
        If View.Id = "CRM_Opportunities_CRM_Opportunities_Customers_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False
        End If

        ' Customer-contact links are added through aCRM_O_CRM_O_CustomersContacts_New and removed
        ' through aCRM_O_CRM_O_CustomersContacts_Delete, and the standard equivalents are disabled
        ' here.
        If View.Id = "CRM_Opportunities_CRM_Opportunities_CustomersContacts_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False
        End If

    End Sub
    ''' <summary>
    ''' Runs when the view closes and turns back on many of the actions that OnActivated turned off,
    ''' again branching on View.Id.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        ' Clone is re-enabled for every view, whatever its Id, so the per-Id blocks below do not
        ' need to restore it.
        Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = True

        ' Restores New and Delete for the list view and turns off the task-with-activity action
        ' that OnActivated enabled.
        If View.Id = "CRM_Opportunities_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of NewObjectViewController).Active("") = True
            Frame.GetController(Of CRM_LeadsVC).aCRMCreateTaskwithActivity.Active("") = False
        End If


        If View.Id = "CRM_Opportunities_DetailView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of NewObjectViewController).Active("") = True
        End If

        ' Restores double-click processing and the editing actions for delivery notes. Clone was
        ' already restored above.
        If View.Id = "CRM_Opportunities_DeliveryNoteOutHeader_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active("") = True
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of LinkUnlinkController).Active("") = True
            Frame.GetController(Of NewObjectViewController).Active("") = True
        End If


        ' Restores all four editing actions for the contacts-roles list, including New and Delete,
        ' which OnActivated did not change for this Id.
        If View.Id = "CRM_Opportunities_CRM_Opportunities_Contacts_Roles_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active("") = True
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = True
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of NewObjectViewController).Active("") = True
        End If

        ' Besides the standard actions, this block turns off the print and finalize invoice
        ' actions again.
        If View.Id = "CRM_Opportunities_InvoiceHeader_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active("") = True
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of LinkUnlinkController).Active("") = True
            Frame.GetController(Of NewObjectViewController).Active("") = True

            Frame.GetController(Of InvoiceVC).aPrintSelectedInvoices.Active("") = False
            Frame.GetController(Of InvoiceVC).aFinalizeInvoice.Active("") = False
        End If

        ' Restores the PCI detail list in the same way as delivery notes.
        If View.Id = "CRM_Opportunities_PCIDetail_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active("") = True
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of LinkUnlinkController).Active("") = True
            Frame.GetController(Of NewObjectViewController).Active("") = True
        End If

        ' Turns off the OffersInVC state-change action again, in addition to restoring the
        ' standard actions.
        If View.Id = "CRM_Opportunities_OfferInHeader_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of LinkUnlinkController).Active("") = True
            Frame.GetController(Of NewObjectViewController).Active("") = True
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = True

            Frame.GetController(Of OffersInVC).aOfferIn_ChangeState.Active("") = False
        End If

        If View.Id = "CRM_Opportunities_OfferOutHeader_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of LinkUnlinkController).Active("") = True
            Frame.GetController(Of NewObjectViewController).Active("") = True
        End If

        ' Besides New, Delete and link/unlink, this block also sets double-click processing
        ' active, which OnActivated did not touch for this Id.
        If View.Id = "CRM_Opportunities_OrderInHeader_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of LinkUnlinkController).Active("") = True
            Frame.GetController(Of NewObjectViewController).Active("") = True
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active("") = True
        End If


        ' Restores the standard actions for activities. The activity edit action enabled by
        ' OnActivated is left as it is.
        If View.Id = "CRM_Opportunities_CRM_Leads_Activity_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of LinkUnlinkController).Active("") = True
            Frame.GetController(Of NewObjectViewController).Active("") = True
        End If

        ' Writes the same states as OnActivated for this Id: Set stays on and the standard editing
        ' actions stay off.
        If View.Id = "CRM_Opportunities_RegistryTask_ListView_NotSet" Then
            Frame.GetController(Of CRM_OpportunitiesVC).aCRM_O_Set_Registry.Active("") = True
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False
        End If

        ' Turns off the Unset and next-step actions and keeps the standard editing actions off.
        If View.Id = "CRM_Opportunities_RegistryTask_ListView_Set" Then
            Frame.GetController(Of CRM_OpportunitiesVC).aCRM_O_UnSet_Registry.Active("") = False
            Frame.GetController(Of RegistryVC).aRegistryTaskGotoNextStep.Active("") = False
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False
        End If

        ' Restores the three actions that OnActivated disabled for the business-directory list.
        If View.Id = "CRM_Opportunities_CRM_Opportunities_BusinessDirectory_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of LinkUnlinkController).Active("") = True
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = True
        End If

        ' Sets all four editing actions active for the customers-order list view.
        If View.Id = "CRM_Opportunities_CRM_Opportunities_CustomersOrder_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of LinkUnlinkController).Active("") = True
            Frame.GetController(Of NewObjectViewController).Active("") = True
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = True
        End If

        ' Sets all four editing actions active for the customers-order contacts list view.
        If View.Id = "CRM_Opportunities_CRM_Opportunities_CustomersOrderContacts_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of LinkUnlinkController).Active("") = True
            Frame.GetController(Of NewObjectViewController).Active("") = True
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = True
        End If

    End Sub

    ''' <summary>
    ''' Creates an outgoing offer for the master opportunity. The new offer is prefilled with the
    ''' opportunity's own company, contact and customer, and is marked editable. Without an own
    ''' company (CustomersFrom), the handler throws a UserFriendlyException, which the application
    ''' shows to the user.
    ''' </summary>
    Private Sub aCRM_O_CreateOfferOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCRM_O_CreateOfferOut.Execute
        Dim lstView As ListView = CType(View, ListView)
        Dim pcsModelView = CType(lstView.CollectionSource, PropertyCollectionSource)
        Dim pcsMasterObject As CRM_Opportunities = TryCast(pcsModelView.MasterObject, CRM_Opportunities)
        If pcsMasterObject.CustomersFrom IsNot Nothing Then


            ' The offer is built in a new object space, so it is saved or discarded on its own and
            ' does not touch the nested view's unsaved state.
            Dim os As XPObjectSpace = Application.CreateObjectSpace
            Dim newOfferOutHeader As OfferOutHeader = os.CreateObject(Of OfferOutHeader)
            ' GetObject returns each referenced object as it exists in the new object space.
            ' References cannot be assigned across object spaces directly.
            newOfferOutHeader.CustomersFrom = os.GetObject(Of CustomersFrom)(pcsMasterObject.CustomersFrom)
            newOfferOutHeader.Contact = os.GetObject(Of Contacts)(pcsMasterObject.Contacts)
            newOfferOutHeader.Customers = os.GetObject(Of Customers)(pcsMasterObject.Customers)
            newOfferOutHeader.IsEditable = True
            newOfferOutHeader.CRM_Opportunities = os.GetObject(Of CRM_Opportunities)(pcsMasterObject)
            ' The detail view is created as a root view that owns os. Setting CreatedView makes
            ' the application show it once the action has finished.
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "OfferOutHeader_DetailView", True, newOfferOutHeader)


        Else
            Throw New UserFriendlyException("Nincs beállítva saját cég!")
        End If
        View.Refresh()
    End Sub

    ''' <summary>
    ''' Creates an incoming order for the master opportunity. The order is prefilled with contact,
    ''' customer, own company and the opportunity itself, and the handler fails in the same way as
    ''' the offer when no own company is set.
    ''' </summary>
    Private Sub aCRM_O_CreateOrderIn_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCRM_O_CreateOrderIn.Execute
        Dim lstView As ListView = CType(View, ListView)
        Dim pcsModelView = TryCast(lstView.CollectionSource, PropertyCollectionSource)
        Dim pcsMasterObject As CRM_Opportunities = TryCast(pcsModelView.MasterObject, CRM_Opportunities)


        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim os_ActiveSessionObjectSpace As XPObjectSpace = Application.CreateObjectSpace

        Dim newOrderInHeader As OrderInHeader = os_ActiveSessionObjectSpace.CreateObject(Of OrderInHeader)

        If Not pcsMasterObject.CustomersFrom Is Nothing Then

            newOrderInHeader.Contacts = os_ActiveSessionObjectSpace.GetObject(Of Contacts)(pcsMasterObject.Contacts)
            ' The customer is fetched by its Oid, so this line needs the master opportunity to
            ' have a customer assigned.
            newOrderInHeader.Customers = os_ActiveSessionObjectSpace.GetObjectByKey(Of Customers)(pcsMasterObject.Customers.Oid)
            newOrderInHeader.CustomersFrom = os_ActiveSessionObjectSpace.GetObject(Of CustomersFrom)(pcsMasterObject.CustomersFrom)
            newOrderInHeader.CRM_Opportunities = os_ActiveSessionObjectSpace.GetObject(Of CRM_Opportunities)(pcsMasterObject)

            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os_ActiveSessionObjectSpace, "OrderInHeader_DetailView", True, newOrderInHeader)
        Else
            Throw New UserFriendlyException("Nincs beállítva saját cég!")
        End If
        View.Refresh()
    End Sub

    ''' <summary>
    ''' Opens the lead behind the first selected opportunity as a root detail view in its own object
    ''' space. It reads only SelectedObjects(0), so it needs at least one selected row.
    ''' </summary>
    Private Sub aCRM_O_ViewLeads_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCRM_O_ViewLeads.Execute
        Dim os As XPObjectSpace = Application.CreateObjectSpace
        Dim selectedObject As CRM_Opportunities = TryCast(View.SelectedObjects(0), CRM_Opportunities)
        Dim ocrmLeads As CRM_Leads = selectedObject.CRM_Leads

        e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "CRM_Leads_DetailView", True, _
                                                                        os.GetObject(Of CRM_Leads)(ocrmLeads))

    End Sub

    ''' <summary>
    ''' Creates an activity prefilled with the master opportunity, its lead and its responsible
    ''' HRPerson, and opens it as a root detail view. Nothing is saved until the user saves that
    ''' view.
    ''' </summary>
    Private Sub aCRM_O_CreateActivity_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCRM_O_CreateActivity.Execute
        Dim os As XPObjectSpace = Application.CreateObjectSpace
        Dim lstView As ListView = TryCast(View, ListView)
        Dim pcsModelView = TryCast(lstView.CollectionSource, PropertyCollectionSource)
        Dim pcsMasterObject As CRM_Opportunities = TryCast(pcsModelView.MasterObject, CRM_Opportunities)

        Dim newCRM_Leads_Activity As CRM_Leads_Activity = os.CreateObject(Of CRM_Leads_Activity)
        newCRM_Leads_Activity.CRM_Leads = os.GetObject(Of CRM_Leads)(pcsMasterObject.CRM_Leads)
        newCRM_Leads_Activity.CRM_Opportunities = os.GetObject(Of CRM_Opportunities)(pcsMasterObject)
        newCRM_Leads_Activity.HRPerson = os.GetObject(Of HRPerson)(pcsMasterObject.HRPerson)
        e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "CRM_Leads_Activity_DetailView", True, newCRM_Leads_Activity)

    End Sub

    ''' <summary>
    ''' Creates an incoming offer for the master opportunity. Both references are fetched by Oid in
    ''' the new object space, so the opportunity must have an own company set. When no master object
    ''' is found, nothing happens.
    ''' </summary>
    Private Sub aCRM_O_CreateOfferIn_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCRM_O_CreateOfferIn.Execute
        Dim os As XPObjectSpace = Application.CreateObjectSpace
        Dim lstView As ListView = TryCast(View, ListView)
        Dim pcsModelView = TryCast(lstView.CollectionSource, PropertyCollectionSource)
        Dim pcsMasterObject As CRM_Opportunities = TryCast(pcsModelView.MasterObject, CRM_Opportunities)
        If pcsMasterObject IsNot Nothing Then
            Dim newOfferInHeader As OfferInHeader = os.CreateObject(Of OfferInHeader)
            newOfferInHeader.CRM_Opportunities = os.GetObjectByKey(Of CRM_Opportunities)(pcsMasterObject.Oid)
            newOfferInHeader.CustomersFrom = os.GetObjectByKey(Of CustomersFrom)(pcsMasterObject.CustomersFrom.Oid)
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "OfferInHeader_DetailView", True, newOfferInHeader)
        End If
    End Sub

    ''' <summary>
    ''' Builds the parameter object shown in the contract popup. The object is created in a new
    ''' object space and preset with the master opportunity. The detail view is not root (isRoot
    ''' False) because the popup window hosts it. Without a master opportunity, a plain Exception is
    ''' thrown.
    ''' </summary>
    Private Sub aCRM_O_CreateContracts_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCRM_O_CreateContracts.CustomizePopupWindowParams
        Dim os As XPObjectSpace = Application.CreateObjectSpace
        Dim lstView As ListView = TryCast(View, ListView)
        Dim pcsModelView = TryCast(lstView.CollectionSource, PropertyCollectionSource)
        Dim pcsMasterObject As CRM_Opportunities = TryCast(pcsModelView.MasterObject, CRM_Opportunities)
        If pcsMasterObject IsNot Nothing Then
            Dim newCreateContracts_CustomizePupUp As CreateContracts_CustomizePupUp = os.CreateObject(Of CreateContracts_CustomizePupUp)
            newCreateContracts_CustomizePupUp.CRM_Opportunities = os.GetObjectByKey(Of CRM_Opportunities)(pcsMasterObject.Oid)
            e.View = Application.CreateDetailView(os, "CreateContracts_CustomizePupUp_DetailView", False, newCreateContracts_CustomizePupUp)
        Else
            Throw New Exception("*Nincs CRM ügy!")
        End If


    End Sub


    ''' <summary>
    ''' Runs after the user confirms the contract popup. It checks the chosen template and
    ''' controlling number, then builds a Contracts object in a separate object space and opens it
    ''' in a new window. Any exception, including the two validation ones, is caught and shown in a
    ''' message box, so the popup closes without a contract view.
    ''' </summary>
    Private Sub aCRM_O_CreateContracts_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCRM_O_CreateContracts.Execute
        Try


            ' Two object spaces are used. os is the view's own space, in which the popup
            ' parameters and their references are read. os_ActiveSessionObjectSpace is a new space
            ' that owns the contract and its rows.
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim os_ActiveSessionObjectSpace As XPObjectSpace = Application.CreateObjectSpace

            ' The popup's parameter object is re-fetched into the view's object space before its
            ' properties are read.
            Dim oCreateContracts_CustomizePupUp As CreateContracts_CustomizePupUp = os.GetObject(Of CreateContracts_CustomizePupUp)(TryCast(e.PopupWindow.View.SelectedObjects(0), CreateContracts_CustomizePupUp))
            Dim oContractTemplate As ContractTemplate = os.GetObject(Of ContractTemplate)(oCreateContracts_CustomizePupUp.ContractTemplate)

            ' Both checks run before anything is created, so a missing template or controlling
            ' number leaves no partial contract behind.
            If oContractTemplate Is Nothing Then Throw New Exception("*Nem lett beállítva szerződés sablon, a folyamat megszakadt!")
            If oCreateContracts_CustomizePupUp.Controlling Is Nothing Then Throw New Exception("*Nem lett beállítva contollszám, a folyamat megszakadt!")

            Dim newContracts As Contracts = os_ActiveSessionObjectSpace.CreateObject(Of Contracts)
            newContracts.CRM_Opportunities = os_ActiveSessionObjectSpace.GetObject(Of CRM_Opportunities)(oCreateContracts_CustomizePupUp.CRM_Opportunities)
            newContracts.ContractTemplate = os_ActiveSessionObjectSpace.GetObject(Of ContractTemplate)(oContractTemplate)
            newContracts.CustomersFrom = os_ActiveSessionObjectSpace.GetObject(Of CustomersFrom)(oCreateContracts_CustomizePupUp.CRM_Opportunities.CustomersFrom)
            newContracts.Customers = os_ActiveSessionObjectSpace.GetObject(Of Customers)(oCreateContracts_CustomizePupUp.CRM_Opportunities.Customers)
            ' The creation date comes from GetSQLTime on the view's session. Every new contract
            ' starts in the Preparation state.
            newContracts.DateCreated = GetSQLTime(os.Session)
            newContracts.State = State.Preparation

            ' The source document depends on the popup's CreateContractsFrom value. Any value
            ' other than the two handled here leaves the contract without a source document,
            ' currency or rows.
            Select Case oCreateContracts_CustomizePupUp.CreateContractsFrom
                Case eCreateContractsFrom.eOrderInAcknowledgement
                    newContracts.OrderInAcknowledgementHeader = os.GetObject(Of OrderInAcknowledgementHeader)(TryCast(e.PopupWindow.View.SelectedObjects(0), CreateContracts_CustomizePupUp).OrderInAcknowledgementHeader)
                    ' The contract currency is taken from the parameters of the order that this
                    ' order acknowledgement belongs to.
                    newContracts.CurrencyName = newContracts.OrderInAcknowledgementHeader.OrderInHeader.OrderInParameters.CurrencyName

                    ' When WithOfferInRows is set, each acknowledgement row becomes one fixed-type
                    ' contract row. Each row gets the row's sum prices as net prices, the header's
                    ' payment and shipment options, and the controlling number chosen in the
                    ' popup. For example, three acknowledgement rows give three ContractRows, all
                    ' linked to newContracts.
                    If oCreateContracts_CustomizePupUp.WithOfferInRows = True Then
                        For Each row As OrderInAcknowledgementRows In newContracts.OrderInAcknowledgementHeader.OrderInAcknowledgementRows
                            Dim newContractRows As ContractRows = os_ActiveSessionObjectSpace.CreateObject(Of ContractRows)
                            newContractRows.Contracts = newContracts
                            newContractRows.ContractRowsType = eContractRowsType.eFix
                            newContractRows.CurrencyName = os_ActiveSessionObjectSpace.GetObject(Of CurrencyName)(row.OrderInAcknowledgementHeader.OrderInHeader.OrderInParameters.CurrencyName)
                            newContractRows.Description = row.Description
                            newContractRows.NettoPriceDEV = row.SumPriceDEV
                            newContractRows.NettoPriceHUF = row.SumPriceHUF
                            newContractRows.PaymentOption = os.GetObject(Of PaymentOption)(row.OrderInAcknowledgementHeader.PaymentOption)
                            newContractRows.QTT = row.QTT
                            newContractRows.QualityOption = os_ActiveSessionObjectSpace.GetObject(Of QualityOption)(row.QualityOption)
                            newContractRows.RowGroup1 = row.RowGroup1
                            newContractRows.RowGroup2 = row.RowGroup2
                            newContractRows.ShipmentOption = os_ActiveSessionObjectSpace.GetObject(Of ShipmentOption)(row.OrderInAcknowledgementHeader.ShipmentOption)
                            newContractRows.Units = os_ActiveSessionObjectSpace.GetObject(Of Units)(row.Units)
                            newContractRows.VAT = os_ActiveSessionObjectSpace.GetObject(Of VAT)(row.VAT)
                            newContractRows.ShortName = row.ShortName
                            newContractRows.Controlling = os_ActiveSessionObjectSpace.GetObject(Of Controlling)(oCreateContracts_CustomizePupUp.Controlling)
                            newContractRows.DateExecution = row.DateExecution
                        Next
                    End If

                ' For an outgoing offer, the contract takes the offer's currency. Each offer row
                ' copies the same fields as in the acknowledgement case.
                Case eCreateContractsFrom.eOfferOutHeader
                    newContracts.OfferOutHeader = os_ActiveSessionObjectSpace.GetObject(Of OfferOutHeader)(TryCast(e.PopupWindow.View.SelectedObjects(0), CreateContracts_CustomizePupUp).OfferOutHeader)
                    newContracts.CurrencyName = os_ActiveSessionObjectSpace.GetObject(Of CurrencyName)(newContracts.OfferOutHeader.CurrencyName)

                    If oCreateContracts_CustomizePupUp.WithOfferInRows = True Then
                        For Each row As OfferOutRows In newContracts.OfferOutHeader.OfferOutRows
                            Dim newContractRows As ContractRows = os_ActiveSessionObjectSpace.CreateObject(Of ContractRows)
                            newContractRows.Contracts = newContracts
                            newContractRows.ContractRowsType = eContractRowsType.eFix
                            newContractRows.CurrencyName = os_ActiveSessionObjectSpace.GetObject(Of CurrencyName)(newContracts.CurrencyName)
                            newContractRows.Description = row.Description
                            newContractRows.NettoPriceDEV = row.SumPriceDEV
                            newContractRows.NettoPriceHUF = row.SumPriceHUF
                            newContractRows.PaymentOption = os_ActiveSessionObjectSpace.GetObject(Of PaymentOption)(row.OfferOutHeader.PaymentOption)
                            newContractRows.QTT = row.QTT
                            newContractRows.QualityOption = os_ActiveSessionObjectSpace.GetObject(Of QualityOption)(row.QualityOption)
                            newContractRows.RowGroup1 = row.RowGroup1
                            newContractRows.RowGroup2 = row.RowGroup2
                            newContractRows.ShipmentOption = os_ActiveSessionObjectSpace.GetObject(Of ShipmentOption)(row.OfferOutHeader.ShipmentOption)
                            newContractRows.Units = os_ActiveSessionObjectSpace.GetObject(Of Units)(row.Units)
                            newContractRows.VAT = os_ActiveSessionObjectSpace.GetObject(Of VAT)(row.VAT)
                            newContractRows.ShortName = row.ShortName
                            newContractRows.Controlling = os_ActiveSessionObjectSpace.GetObject(Of Controlling)(oCreateContracts_CustomizePupUp.Controlling)
                            ' Unlike the acknowledgement case, the execution date comes from the
                            ' offer header, so all rows copied from one offer share the same date.
                            newContractRows.DateExecution = row.OfferOutHeader.DateExecution
                        Next
                    End If

            End Select
            ' The contract view is root and owns os_ActiveSessionObjectSpace, so the contract and
            ' its rows are saved together only when the user saves that window.
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os_ActiveSessionObjectSpace, "Contracts_DetailView", True, newContracts)
            e.ShowViewParameters.TargetWindow = TargetWindow.NewWindow

        Catch ex As Exception
            ' Every exception, including the validation messages above, ends here as a message box
            ' with a fixed title.
            MsgBox(ex.Message, , "Információ")
        End Try
    End Sub

    ''' <summary>
    ''' Ties the first selected registry task's header to the master opportunity. The link is set
    ''' only when the header has no opportunity yet, so a header already tied elsewhere is not
    ''' moved. The view's object space is committed in both cases.
    ''' </summary>
    Private Sub aCRM_O_Set_Registry_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCRM_O_Set_Registry.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim selectedObject As RegistryTasks = TryCast(View.SelectedObjects(0), RegistryTasks)

        Dim lstView As ListView = TryCast(View, ListView)
        Dim pcsModelView = TryCast(lstView.CollectionSource, PropertyCollectionSource)
        Dim pcsMasterObject As CRM_Opportunities = pcsModelView.MasterObject

        If selectedObject IsNot Nothing Then
            If selectedObject.RegistryHeader.CRM_Opportunities Is Nothing Then
                selectedObject.RegistryHeader.CRM_Opportunities = pcsMasterObject
            End If
        End If

        os.CommitChanges()
    End Sub

    ''' <summary>
    ''' Reverses Set: it clears the opportunity on the selected task's header, if one is set, and
    ''' commits the view's object space.
    ''' </summary>
    Private Sub aCRM_O_UnSet_Registry_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCRM_O_UnSet_Registry.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim selectedObject As RegistryTasks = TryCast(View.SelectedObjects(0), RegistryTasks)

        Dim lstView As ListView = TryCast(View, ListView)
        Dim pcsModelView = TryCast(lstView.CollectionSource, PropertyCollectionSource)
        Dim pcsMasterObject As CRM_Opportunities = pcsModelView.MasterObject

        If selectedObject IsNot Nothing Then
            If selectedObject.RegistryHeader.CRM_Opportunities IsNot Nothing Then
                selectedObject.RegistryHeader.CRM_Opportunities = Nothing
            End If
        End If

        os.CommitChanges()
    End Sub

    ''' <summary>
    ''' Recalculates the estimated revenue of every selected opportunity that has at least one
    ''' outgoing offer, and commits once at the end. Opportunities without offers keep their
    ''' previous estimates.
    ''' </summary>
    Private Sub aCRM_O_RecalculateEstimatedRevenue_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCRM_O_RecalculateEstimatedRevenue.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        For Each selectedObject As CRM_Opportunities In View.SelectedObjects
            ' Both totals are reset to 0 only when offers exist, and are then summed again from
            ' scratch.
            If selectedObject.OfferOutHeader.Count > 0 Then
                selectedObject.EstimatedRevenueHUF = 0
                selectedObject.EstimatedRevenue = 0

                For Each ooh As OfferOutHeader In selectedObject.OfferOutHeader
                    ' Only offers in progress or under consideration count. For example, offer A
                    ' in progress (100000 HUF, 300 in the estimate currency), offer B being
                    ' considered (50000 HUF, 150 in another currency) and offer C in any other
                    ' state (20000 HUF) give EstimatedRevenueHUF = 150000 and EstimatedRevenue =
                    ' 300.
                    If ooh.OfferOutState = eOfferOutState.eInProgress Or ooh.OfferOutState = eOfferOutState.eInThinkingOf Then
                        selectedObject.EstimatedRevenueHUF += ooh.SumPriceHUF
                        ' Is compares object references, not values. The foreign-currency amount
                        ' is added only when the offer's CurrencyName is the same loaded instance
                        ' as the opportunity's EstimatedCurrencyName.
                        If ooh.CurrencyName Is selectedObject.EstimatedCurrencyName Then
                            selectedObject.EstimatedRevenue += ooh.SumPriceDEV
                        End If
                    End If
                Next

            End If
        Next

        os.CommitChanges()
    End Sub

    ''' <summary>
    ''' Prepares the task popup for the first selected business-directory entry. It starts on the
    ''' SQL server's current time with status NotStarted, and takes its subject and description from
    ''' the entry's short name and task description.
    ''' </summary>
    Private Sub aCRM_O_CreateBusinessDirectoryTask_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCRM_O_CreateBusinessDirectoryTask.CustomizePopupWindowParams
        Dim os As XPObjectSpace = Application.CreateObjectSpace
        Dim oBusinessDirectory As BusinessDirectory = TryCast(View.SelectedObjects(0), BusinessDirectory)
        Dim newCRM_O_CreateBusinessDirectoryTask_PopUp As New CRM_O_CreateBusinessDirectoryTask_PopUp(os.Session)
        With newCRM_O_CreateBusinessDirectoryTask_PopUp
            .StartDate = GetSQLTime(os.Session)
            .Status = DevExpress.Persistent.Base.General.TaskStatus.NotStarted
            .Subject = oBusinessDirectory.ShortName
            .Description = oBusinessDirectory.TaskDescription
        End With
        ' This popup view is created as root (True) over the new object space, unlike the contract
        ' popup.
        e.View = Application.CreateDetailView(os, "CRM_O_CreateBusinessDirectoryTask_PopUp_DetailView", True, newCRM_O_CreateBusinessDirectoryTask_PopUp)
    End Sub

    ''' <summary>
    ''' Creates a task from the confirmed popup and commits it in the view's own object space. The
    ''' task is linked to the master opportunity and gets the selected business-directory entry's
    ''' Oid as MasterKey, so it can be traced back to that entry.
    ''' </summary>
    Private Sub aCRM_O_CreateBusinessDirectoryTask_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCRM_O_CreateBusinessDirectoryTask.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim lstView As ListView = TryCast(View, ListView)
        Dim pcsModelView = TryCast(lstView.CollectionSource, PropertyCollectionSource)
        Dim pcsMasterObject As CRM_Opportunities = TryCast(pcsModelView.MasterObject, CRM_Opportunities)
        If pcsMasterObject IsNot Nothing Then
            Dim CRM_O_CreateBusinessDirectoryTask_PopUp As CRM_O_CreateBusinessDirectoryTask_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), CRM_O_CreateBusinessDirectoryTask_PopUp)
            Dim oBusinessDirectory As BusinessDirectory = TryCast(View.SelectedObjects(0), BusinessDirectory)

            Dim newCRM_Leads_Activity_Task As New CRM_Leads_Activity_Task(os.Session)
            With newCRM_Leads_Activity_Task
                .CRM_Opportunities = pcsMasterObject
                .MasterKey = oBusinessDirectory.Oid
                .Description = CRM_O_CreateBusinessDirectoryTask_PopUp.Description
                .StartDate = CRM_O_CreateBusinessDirectoryTask_PopUp.StartDate
                .DueDate = CRM_O_CreateBusinessDirectoryTask_PopUp.DueDate
                .Subject = CRM_O_CreateBusinessDirectoryTask_PopUp.Subject
                .Status = CRM_O_CreateBusinessDirectoryTask_PopUp.Status
                ' HRPerson and AlertPeriod are fetched by Oid into the view's object space, so
                ' both must be filled in the popup.
                .HRPerson = os.GetObjectByKey(Of HRPerson)(CRM_O_CreateBusinessDirectoryTask_PopUp.HRPerson.Oid)
                .AlertPeriod = os.GetObjectByKey(Of AlertPeriod)(CRM_O_CreateBusinessDirectoryTask_PopUp.AlertPeriod.Oid)
            End With

            os.CommitChanges()

        End If
    End Sub

    ''' <summary>
    ''' Shows every customer in a new object space as a selection list for linking to the
    ''' opportunity.
    ''' </summary>
    Private Sub aCRM_O_CRM_O_Customers_New_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCRM_O_CRM_O_Customers_New.CustomizePopupWindowParams
        Dim os As XPObjectSpace = Application.CreateObjectSpace
        Dim customersCollection As New CollectionSource(os, GetType(Customers))
        e.View = Application.CreateListView("Customers_ListView", customersCollection, True)
    End Sub

    ''' <summary>
    ''' Creates one CRM_Opportunities_Customers link per customer picked in the popup, all in the
    ''' view's session, and commits them together. Choosing a customer that is already linked
    ''' creates another link.
    ''' </summary>
    Private Sub aCRM_O_CRM_O_Customers_New_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCRM_O_CRM_O_Customers_New.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim pcsModelView = TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource)
        Dim pcsMasterObject As CRM_Opportunities = TryCast(pcsModelView.MasterObject, CRM_Opportunities)
        If pcsMasterObject IsNot Nothing Then
            For Each selectedObject As Customers In e.PopupWindow.View.SelectedObjects

                Dim newCRM_Opportunities_Customers As New CRM_Opportunities_Customers(os.Session)
                With newCRM_Opportunities_Customers
                    .CRM_Opportunities = pcsMasterObject
                    .Customers = os.GetObject(Of Customers)(selectedObject)

                End With

            Next
            os.CommitChanges()

            Dim nestedFrame As NestedFrame = TryCast(Frame, NestedFrame)

            ' When the controller runs inside a nested frame, that view's object space is
            ' refreshed so that it shows the new links.
            If nestedFrame IsNot Nothing AndAlso nestedFrame.View IsNot Nothing Then nestedFrame.View.ObjectSpace.Refresh()

        End If
    End Sub

    ''' <summary>
    ''' Limits the contact popup to contacts of customers already linked to the master opportunity.
    ''' It does this by building an "Oid in(...)" criteria string from their Oids.
    ''' </summary>
    Private Sub aCRM_O_CRM_O_CustomersContacts_New_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCRM_O_CRM_O_CustomersContacts_New.CustomizePopupWindowParams
        Dim os As XPObjectSpace = Application.CreateObjectSpace
        Dim pcsModelView = TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource)
        Dim pcsMasterObject As CRM_Opportunities = TryCast(pcsModelView.MasterObject, CRM_Opportunities)

        Dim contactsCollection As New CollectionSource(os, GetType(Contacts))

        Dim crit As String = "Oid in("

        For Each selectedOjects As CRM_Opportunities_Customers In pcsMasterObject.CRM_Opportunities_Customers
            For Each oConacts As Contacts In selectedOjects.Customers.Contacts
                ' Each Oid is quoted and followed by ", ". For two contacts g1 and g2, the string
                ' becomes "Oid in('g1', 'g2', " at this point.
                crit = crit + "'" + oConacts.Oid.ToString + "', "
            Next
        Next

        ' "Oid in(" is 7 characters long, so a longer string means at least one Oid was added. The
        ' trailing ", " is then removed and ")" is appended, which gives "Oid in('g1', 'g2')".
        ' With no linked contacts, "1=2" matches nothing and the popup list is empty.
        If crit.Length > 7 Then
            crit = crit.Remove(crit.Length - 2, 2)
            crit = crit + ")"
        Else
            crit = "1=2"
        End If

        contactsCollection.BeginUpdateCriteria()
        contactsCollection.Criteria.Add("First", CriteriaOperator.Parse(crit))
        contactsCollection.EndUpdateCriteria()

        e.View = Application.CreateListView("Contacts_ListView", contactsCollection, True)

    End Sub

    ''' <summary>
    ''' Creates one CRM_Opportunities_CustomersContacts link per contact picked in the popup and
    ''' commits them in the view's object space.
    ''' </summary>
    Private Sub aCRM_O_CRM_O_CustomersContacts_New_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCRM_O_CRM_O_CustomersContacts_New.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim pcsModelView = TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource)
        Dim pcsMasterObject As CRM_Opportunities = TryCast(pcsModelView.MasterObject, CRM_Opportunities)
        If pcsMasterObject IsNot Nothing Then
            For Each selectedObject As Contacts In e.PopupWindow.View.SelectedObjects

                Dim newCRM_Opportunities_CustomersContact As New CRM_Opportunities_CustomersContacts(os.Session)
                With newCRM_Opportunities_CustomersContact
                    .CRM_Opportunities = pcsMasterObject
                    .Contacts = os.GetObject(Of Contacts)(selectedObject)

                End With

            Next
            os.CommitChanges()

        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected contact links and commits the change straight away, without a
    ''' confirmation step.
    ''' </summary>
    Private Sub aCRM_O_CRM_O_CustomersContacts_Delete_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCRM_O_CRM_O_CustomersContacts_Delete.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        os.Delete(View.SelectedObjects)
        os.CommitChanges()
    End Sub

    ''' <summary>
    ''' Removes the selected customer links from the opportunity, together with this opportunity's
    ''' contact links whose contact belongs to that customer. All deletions are committed in a
    ''' single CommitChanges.
    ''' </summary>
    Private Sub aCRM_O_CRM_O_Customers_Delete_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCRM_O_CRM_O_Customers_Delete.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim pcsModelView = TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource)
        Dim pcsMasterObject As CRM_Opportunities = TryCast(pcsModelView.MasterObject, CRM_Opportunities)
        For Each oCRM_Opportunities_Customers As CRM_Opportunities_Customers In View.SelectedObjects
            ' The query matches the current opportunity and the link's customer through each
            ' contact's Customers reference. Contact links of other opportunities or other
            ' customers are left alone.
            Dim col_CustomersContacts As New XPCollection(Of CRM_Opportunities_CustomersContacts)(os.Session, CriteriaOperator.Parse("CRM_Opportunities=? AND Contacts.Customers=?", pcsMasterObject, oCRM_Opportunities_Customers.Customers))
            If col_CustomersContacts.Count > 0 Then
                os.Delete(col_CustomersContacts)
            End If
            os.Delete(oCRM_Opportunities_Customers)
        Next
        os.CommitChanges()
    End Sub
End Class

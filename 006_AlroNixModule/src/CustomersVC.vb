' Hosts the actions and per-view controller switches for customer records and the data hanging off
' them: orders, order documents, file attachments, opportunities, business directories, contacts
' and PCI detail rows. OnActivated turns standard framework controllers or actions off for
' specific view ids, and OnDeactivated turns the same Active keys back on, so the two lists must
' be edited as a pair. Some handlers change objects in the current view's object space and commit
' it. Others build a separate object space to feed a popup window or a newly opened view.
' Long-running handlers report progress by raising InitWork, then DoWork once per item, then
' FinalWork.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Utils
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports Newtonsoft.Json
Imports System.IO


''' <summary>
''' No view or object type target is set on the controller itself, so it activates broadly and
''' filters by exact View.Id strings in OnActivated. Each action narrows itself through the
''' TargetObjectType, TargetViewId, TargetViewType and SelectionDependencyType values assigned in
''' InitializeComponent.
''' </summary>
Public Class CustomersVC
    Inherits ViewController

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    ''' <summary>
    ''' Starts a progress run. Every call in this class passes 1 for _Minimum and _Step and the item
    ''' count of the coming loop as _Maximum; for example, five selected orders give InitWork(1, 1,
    ''' 5).
    ''' </summary>
    Public Event InitWork(_Minimum As Int64, _Step As Int64, _Maximum As Int64)
    ''' <summary>
    ''' Raised once per processed item, either at the top or at the bottom of the loop body
    ''' depending on the handler.
    ''' </summary>
    Public Event DoWork()
    ''' <summary>
    ''' Ends a progress run. The two supplier-mark handlers raise it in Finally, so it fires after
    ''' an error too; the other handlers raise it only when their loops finish normally.
    ''' </summary>
    Public Event FinalWork()

    ''' <summary>
    ''' Designer constructor: chains to the parameterless constructor first so all actions exist
    ''' before the controller joins the container.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' InitializeComponent must run before RegisterActions, because the components container it
    ''' passes is created there and is Nothing until then.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        RegisterActions(Me.components)
    End Sub

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only the explicit disposal path releases the container and the actions it owns; the
        ' finalizer path leaves them alone.
        If disposing AndAlso (Not components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.aCustomers_Open = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aGetCustomersQuota = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aCreateOpportunityFromCustomers = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aCustomersFileAttachment_ChangeGroup = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(components)
        Me.aRecreateCustomersOrderDocuments = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aMergeCustomers = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(components)
        Me.aCustomersFileAttachmentRemove = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aPCICheck_Customers = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aCustomersSetToCustomers = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(components)
        Me.aCustomersSetSupplierMarkInfo = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(components)
        Me.aCustomersDeleteSupplierMarkInfo = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aCustomersToContacts = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aCustomersToCustomersOrder = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aCustomers_ChangeCustomers = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(components)
        Me.aCustomers_CreateBusinessDirectory = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aViewPCIDetail_Customers = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aCustomers_OpenDHUrl = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        '
        'aCustomers_Open
        '
        Me.aCustomers_Open.Caption = "aCustomers_Open"
        Me.aCustomers_Open.ConfirmationMessage = Nothing
        Me.aCustomers_Open.Id = "aCustomers_Open"
        Me.aCustomers_Open.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aCustomers_Open.TargetViewId = "Customers_ListView_CRM_Outlook"
        Me.aCustomers_Open.ToolTip = Nothing
        '
        'aGetCustomersQuota
        '
        Me.aGetCustomersQuota.Caption = "aGet Customers Quota"
        Me.aGetCustomersQuota.ConfirmationMessage = Nothing
        Me.aGetCustomersQuota.Id = "aGetCustomersQuota"
        Me.aGetCustomersQuota.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aGetCustomersQuota.TargetObjectType = GetType(CustomersQuota)
        Me.aGetCustomersQuota.ToolTip = Nothing
        '
        'aCreateOpportunityFromCustomers
        '
        Me.aCreateOpportunityFromCustomers.Caption = "Create opportunity"
        Me.aCreateOpportunityFromCustomers.ConfirmationMessage = "Do you want to execute command ?"
        Me.aCreateOpportunityFromCustomers.Id = "aCreateOpportunityFromCustomers"
        Me.aCreateOpportunityFromCustomers.ImageName = "BO_Opportunity"
        Me.aCreateOpportunityFromCustomers.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aCreateOpportunityFromCustomers.TargetObjectType = GetType(Customers)
        Me.aCreateOpportunityFromCustomers.TargetViewId = ""
        Me.aCreateOpportunityFromCustomers.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aCreateOpportunityFromCustomers.ToolTip = Nothing
        Me.aCreateOpportunityFromCustomers.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'aCustomersFileAttachment_ChangeGroup
        '
        Me.aCustomersFileAttachment_ChangeGroup.AcceptButtonCaption = Nothing
        Me.aCustomersFileAttachment_ChangeGroup.CancelButtonCaption = Nothing
        Me.aCustomersFileAttachment_ChangeGroup.Caption = "aCustomersFileAttachment_ChangeGroup"
        Me.aCustomersFileAttachment_ChangeGroup.ConfirmationMessage = Nothing
        Me.aCustomersFileAttachment_ChangeGroup.Id = "aCustomersFileAttachment_ChangeGroup"
        Me.aCustomersFileAttachment_ChangeGroup.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aCustomersFileAttachment_ChangeGroup.TargetObjectType = GetType(CustomersFileAttachment)
        Me.aCustomersFileAttachment_ChangeGroup.ToolTip = Nothing
        '
        'aRecreateCustomersOrderDocuments
        '
        Me.aRecreateCustomersOrderDocuments.Caption = "aRecreateCustomersOrderDocuments"
        Me.aRecreateCustomersOrderDocuments.ConfirmationMessage = "Do you want to execute command ?"
        Me.aRecreateCustomersOrderDocuments.Id = "aRecreateCustomersOrderDocuments"
        Me.aRecreateCustomersOrderDocuments.ImageName = "BO_Opportunity"
        Me.aRecreateCustomersOrderDocuments.TargetObjectType = GetType(CustomersOrder)
        Me.aRecreateCustomersOrderDocuments.TargetViewId = ""
        Me.aRecreateCustomersOrderDocuments.ToolTip = Nothing
        '
        'aMergeCustomers
        '
        Me.aMergeCustomers.AcceptButtonCaption = Nothing
        Me.aMergeCustomers.CancelButtonCaption = Nothing
        Me.aMergeCustomers.Caption = "aMerge Customers"
        Me.aMergeCustomers.Category = "RecordEdit"
        Me.aMergeCustomers.ConfirmationMessage = Nothing
        Me.aMergeCustomers.Id = "aMergeCustomers"
        Me.aMergeCustomers.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aMergeCustomers.TargetObjectType = GetType(Customers)
        Me.aMergeCustomers.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aMergeCustomers.ToolTip = Nothing
        Me.aMergeCustomers.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'aCustomersFileAttachmentRemove
        '
        Me.aCustomersFileAttachmentRemove.Caption = "aCustomers File Attachment Remove"
        Me.aCustomersFileAttachmentRemove.Category = "Edit"
        Me.aCustomersFileAttachmentRemove.ConfirmationMessage = Nothing
        Me.aCustomersFileAttachmentRemove.Id = "aCustomersFileAttachmentRemove"
        Me.aCustomersFileAttachmentRemove.ImageName = "Action_Delete"
        Me.aCustomersFileAttachmentRemove.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aCustomersFileAttachmentRemove.TargetObjectType = GetType(CustomersFileAttachment)
        Me.aCustomersFileAttachmentRemove.ToolTip = Nothing
        '
        'aPCICheck_Customers
        '
        Me.aPCICheck_Customers.Caption = "aPCICheck_Customers"
        Me.aPCICheck_Customers.Category = "RecordEdit"
        Me.aPCICheck_Customers.ConfirmationMessage = Nothing
        Me.aPCICheck_Customers.Id = "aPCICheck_Customers"
        Me.aPCICheck_Customers.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aPCICheck_Customers.TargetObjectType = GetType(Customers)
        Me.aPCICheck_Customers.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aPCICheck_Customers.ToolTip = Nothing
        Me.aPCICheck_Customers.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'aCustomersSetToCustomers
        '
        Me.aCustomersSetToCustomers.AcceptButtonCaption = Nothing
        Me.aCustomersSetToCustomers.CancelButtonCaption = Nothing
        Me.aCustomersSetToCustomers.Caption = "aCustomers Set To Customers"
        Me.aCustomersSetToCustomers.ConfirmationMessage = Nothing
        Me.aCustomersSetToCustomers.Id = "aCustomersSetToCustomers"
        Me.aCustomersSetToCustomers.TargetObjectType = GetType(Customers)
        Me.aCustomersSetToCustomers.TargetViewId = "Customers_ListView"
        Me.aCustomersSetToCustomers.ToolTip = Nothing
        '
        'aCustomersSetSupplierMarkInfo
        '
        Me.aCustomersSetSupplierMarkInfo.AcceptButtonCaption = Nothing
        Me.aCustomersSetSupplierMarkInfo.CancelButtonCaption = Nothing
        Me.aCustomersSetSupplierMarkInfo.Caption = "aCustomersSetSupplierMarkInfo"
        Me.aCustomersSetSupplierMarkInfo.ConfirmationMessage = Nothing
        Me.aCustomersSetSupplierMarkInfo.Id = "aCustomersSetSupplierMarkInfo"
        Me.aCustomersSetSupplierMarkInfo.TargetObjectType = GetType(Customers)
        Me.aCustomersSetSupplierMarkInfo.TargetViewId = "Customers_ListView"
        Me.aCustomersSetSupplierMarkInfo.ToolTip = Nothing
        '
        'aCustomersDeleteSupplierMarkInfo
        '
        Me.aCustomersDeleteSupplierMarkInfo.Caption = "aCustomers Delete Supplier Mark Info"
        Me.aCustomersDeleteSupplierMarkInfo.ConfirmationMessage = Nothing
        Me.aCustomersDeleteSupplierMarkInfo.Id = "aCustomersDeleteSupplierMarkInfo"
        Me.aCustomersDeleteSupplierMarkInfo.TargetObjectType = GetType(Customers)
        Me.aCustomersDeleteSupplierMarkInfo.TargetViewId = "Customers_ListView"
        Me.aCustomersDeleteSupplierMarkInfo.ToolTip = Nothing
        '
        'aCustomersToContacts
        '
        Me.aCustomersToContacts.Caption = "aCustomers To Contacts"
        Me.aCustomersToContacts.ConfirmationMessage = Nothing
        Me.aCustomersToContacts.Id = "aCustomersToContacts"
        Me.aCustomersToContacts.TargetObjectType = GetType(Contacts)
        Me.aCustomersToContacts.TargetViewId = "Customers_Contacts_ListView"
        Me.aCustomersToContacts.ToolTip = Nothing
        '
        'aCustomersToCustomersOrder
        '
        Me.aCustomersToCustomersOrder.Caption = "aCustomers To Customers Order"
        Me.aCustomersToCustomersOrder.ConfirmationMessage = "Do you want to execute ?"
        Me.aCustomersToCustomersOrder.Id = "aCustomersToCustomersOrder"
        Me.aCustomersToCustomersOrder.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aCustomersToCustomersOrder.TargetObjectType = GetType(Customers)
        Me.aCustomersToCustomersOrder.ToolTip = Nothing
        '
        'aCustomers_ChangeCustomers
        '
        Me.aCustomers_ChangeCustomers.AcceptButtonCaption = Nothing
        Me.aCustomers_ChangeCustomers.CancelButtonCaption = Nothing
        Me.aCustomers_ChangeCustomers.Caption = "aCustomers_ChangeCustomers"
        Me.aCustomers_ChangeCustomers.ConfirmationMessage = Nothing
        Me.aCustomers_ChangeCustomers.Id = "aCustomers_ChangeCustomers"
        Me.aCustomers_ChangeCustomers.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aCustomers_ChangeCustomers.TargetObjectType = GetType(Customers)
        Me.aCustomers_ChangeCustomers.TargetViewId = "Customers_ListView"
        Me.aCustomers_ChangeCustomers.ToolTip = Nothing
        '
        'aCustomers_CreateBusinessDirectory
        '
        Me.aCustomers_CreateBusinessDirectory.Caption = "aCustomers_CreateBusinessDirectory"
        Me.aCustomers_CreateBusinessDirectory.Category = "ObjectsCreation"
        Me.aCustomers_CreateBusinessDirectory.ConfirmationMessage = Nothing
        Me.aCustomers_CreateBusinessDirectory.Id = "aCustomers_CreateBusinessDirectory"
        Me.aCustomers_CreateBusinessDirectory.TargetObjectType = GetType(Customers)
        Me.aCustomers_CreateBusinessDirectory.TargetViewId = ""
        Me.aCustomers_CreateBusinessDirectory.ToolTip = Nothing
        '
        'aViewPCIDetail_Customers
        '
        Me.aViewPCIDetail_Customers.Caption = "aViewPCIDetail_Customers"
        Me.aViewPCIDetail_Customers.ConfirmationMessage = Nothing
        Me.aViewPCIDetail_Customers.Id = "aViewPCIDetail_Customers"
        Me.aViewPCIDetail_Customers.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewPCIDetail_Customers.TargetObjectType = GetType(Customers)
        Me.aViewPCIDetail_Customers.ToolTip = Nothing
        '
        'aCustomers_OpenDHUrl
        '
        Me.aCustomers_OpenDHUrl.Caption = "aCustomers_OpenDHUrl"
        Me.aCustomers_OpenDHUrl.ConfirmationMessage = Nothing
        Me.aCustomers_OpenDHUrl.Id = "aCustomers_OpenDHUrl"
        Me.aCustomers_OpenDHUrl.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aCustomers_OpenDHUrl.TargetObjectType = GetType(Customers)
        Me.aCustomers_OpenDHUrl.ToolTip = Nothing

    End Sub
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses further down bind each Execute or
    ''' CustomizePopupWindowParams handler; assigning a new instance to a field moves its handlers
    ''' to that instance.
    ''' </summary>
    Friend WithEvents aCreateOpportunityFromCustomers As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aRecreateCustomersOrderDocuments As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCustomersFileAttachment_ChangeGroup As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aMergeCustomers As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aGetCustomersQuota As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCustomersFileAttachmentRemove As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCustomers_Open As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aPCICheck_Customers As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCustomersSetToCustomers As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCustomersSetSupplierMarkInfo As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCustomersDeleteSupplierMarkInfo As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCustomersToContacts As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCustomersToCustomersOrder As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCustomers_ChangeCustomers As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCustomers_CreateBusinessDirectory As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewPCIDetail_Customers As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCustomers_OpenDHUrl As DevExpress.ExpressApp.Actions.SimpleAction

    ''' <summary>
    ''' Each block compares View.Id to one exact string and sets the empty-string key of a
    ''' controller's or action's Active list. A view id renamed in the model simply stops matching,
    ''' with no error.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        ' The line after the base call runs for every view, so aCustomersSetToCustomers is always
        ' switched off; neither method here sets that key back to True.
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        Frame.GetController(Of CustomersVC).aCustomersSetToCustomers.Active.SetItemValue("", False)

        ' Oid=Oid holds for every row, and InTransaction also counts unsaved objects, so the
        ' lookup returns any CustomersNG at all. New is allowed in these views only while none
        ' exists.
        If View.Id = "CustomersNG_ListView" Or View.Id = "CustomersNG_LookupListView" Then
            Dim _Customers As CustomersNG = TryCast(View.ObjectSpace, XPObjectSpace).Session.FindObject(Of CustomersNG)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("Oid=Oid"))
            If _Customers Is Nothing Then
                Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Else
                Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            End If
        End If


        ' Opportunities listed under a customer cannot be created, linked, unlinked or cloned from
        ' this nested list.
        If View.Id = "Customers_CRM_Opportunities_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ' The collection detail view gets the same three controllers switched off as the
        ' opportunities list.
        If View.Id = "CustomersNGCollection_DetailView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
        End If


        ' Bank accounts nested under a customer cannot be cloned, and the link dialog and the
        ' link/unlink actions are off.
        If View.Id = "Customers_CustomersBankAccounts_ListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkDialogController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
        End If

        ' Same restrictions as the customer bank-account list, applied to the list nested under
        ' CustomersFrom.
        If View.Id = "CustomersFrom_CustomersBankAccounts_ListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkDialogController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
        End If

        ' Besides disabling Clone, this subscribes the Delete action and all three save actions;
        ' the save variants share one handler. The same handler addresses are removed in
        ' OnDeactivated, and each AddHandler without a matching RemoveHandler would add one more
        ' subscription on the next activation.
        If View.Id = "Customers_DetailView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            AddHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf Customers_DetailView_DeleteAction_Executing
            AddHandler Frame.GetController(Of ModificationsController).SaveAction.Executing, AddressOf Customers_DetailView_Save_Executing
            AddHandler Frame.GetController(Of ModificationsController).SaveAndCloseAction.Executing, AddressOf Customers_DetailView_Save_Executing
            AddHandler Frame.GetController(Of ModificationsController).SaveAndNewAction.Executing, AddressOf Customers_DetailView_Save_Executing
        End If

        ' Lookup lists of customers cannot clone the chosen record.
        If View.Id = "Customers_LookupListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ' Deleting is switched off for the stand-alone attachment list. Removal from a customer
        ' goes through aCustomersFileAttachmentRemove instead.
        If View.Id = "CustomersFileAttachment_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
        End If

        ' Same as the stand-alone list: the standard Delete is off in the attachment list nested
        ' under a customer.
        If View.Id = "Customers_CustomersFileAttachment_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
        End If

        ' Business directory entries nested under a customer cannot be linked, unlinked or cloned
        ' here.
        If View.Id = "Customers_Customers_BusinessDirectory_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ' The deleted-customers list switches off this controller's creating and merging actions,
        ' Clone and Delete, and then makes the underlying collection include records marked as
        ' deleted.
        If View.Id = "Customers_ListView_Deleted" Then
            Frame.GetController(Of CustomersVC).aCreateOpportunityFromCustomers.Active.SetItemValue("", False)
            Frame.GetController(Of CustomersVC).aCustomersToCustomersOrder.Active.SetItemValue("", False)
            Frame.GetController(Of CustomersVC).aPCICheck_Customers.Active.SetItemValue("", False)
            Frame.GetController(Of CustomersVC).aCustomers_CreateBusinessDirectory.Active.SetItemValue("", False)
            Frame.GetController(Of CustomersVC).aMergeCustomers.Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            ' The checks walk ListView, CollectionSource, Collection, ProxyCollection and its
            ' OriginalCollection in turn. They stop without error at the first step that is
            ' missing or of another type, in which case SelectDeleted is not set.
            If TypeOf View Is ListView Then
                If CType(View, ListView).CollectionSource IsNot Nothing Then
                    If CType(View, ListView).CollectionSource.Collection IsNot Nothing Then
                        If TypeOf CType(View, ListView).CollectionSource.Collection Is ProxyCollection Then
                            If CType(CType(View, ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection IsNot Nothing Then
                                If TypeOf CType(CType(View, ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection Is XPCollection Then
                                    CType(CType(CType(View, ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection, XPCollection).SelectDeleted = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        End If


    End Sub
    ''' <summary>
    ''' Mirrors OnActivated block by block, setting each same key back to True. When a view id is
    ''' added to one method, add it to the other as well.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
        ' Both outcomes set New back to True, so leaving either NG view always re-enables it.
        If View.Id = "CustomersNG_ListView" Or View.Id = "CustomersNG_LookupListView" Then
            Dim _Customers As CustomersNG = TryCast(View.ObjectSpace, XPObjectSpace).Session.FindObject(Of CustomersNG)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("Oid=Oid"))
            If _Customers Is Nothing Then
                Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Else
                Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            End If
        End If

        ' Restores New, link/unlink and Clone for the nested opportunities list.
        If View.Id = "Customers_CRM_Opportunities_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        ' Restores the three controllers switched off for the collection detail view.
        If View.Id = "CustomersNGCollection_DetailView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)

        End If
        ' Restores Clone, the link dialog and link/unlink for the customer bank-account list.
        If View.Id = "Customers_CustomersBankAccounts_ListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkDialogController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
        End If

        ' Same restore for the bank-account list nested under CustomersFrom.
        If View.Id = "CustomersFrom_CustomersBankAccounts_ListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkDialogController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
        End If

        ' RemoveHandler has to name exactly the handlers added in OnActivated, one for each of the
        ' four actions.
        If View.Id = "Customers_DetailView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            RemoveHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf Customers_DetailView_DeleteAction_Executing
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAction.Executing, AddressOf Customers_DetailView_Save_Executing
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAndCloseAction.Executing, AddressOf Customers_DetailView_Save_Executing
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAndNewAction.Executing, AddressOf Customers_DetailView_Save_Executing
        End If

        ' Restores Clone for the customer lookup list.
        If View.Id = "Customers_LookupListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        ' Restores the standard Delete for the stand-alone attachment list.
        If View.Id = "CustomersFileAttachment_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If

        ' Restores the standard Delete for the nested attachment list.
        If View.Id = "Customers_CustomersFileAttachment_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If

        ' Restores link/unlink and Clone for the nested business directory list.
        If View.Id = "Customers_Customers_BusinessDirectory_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        ' Re-enables the actions and controllers switched off for the deleted-customers list. The
        ' collection's SelectDeleted flag is not touched here.
        If View.Id = "Customers_ListView_Deleted" Then
            Frame.GetController(Of CustomersVC).aCreateOpportunityFromCustomers.Active.SetItemValue("", True)
            Frame.GetController(Of CustomersVC).aCustomersToCustomersOrder.Active.SetItemValue("", True)
            Frame.GetController(Of CustomersVC).aPCICheck_Customers.Active.SetItemValue("", True)
            Frame.GetController(Of CustomersVC).aCustomers_CreateBusinessDirectory.Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CustomersVC).aMergeCustomers.Active.SetItemValue("", True)

        End If

    End Sub

    ''' <summary>
    ''' Works on the single selected customer. It sets default GL parameters when missing, creates a
    ''' qualified lead when the customer has none, then creates an opportunity linked to the
    ''' customer, the lead and the current user's HRPerson. Everything is saved in the list's object
    ''' space, and the new opportunity is opened in a separate object space.
    ''' </summary>
    Private Sub aCreateOpportunityFromCustomers_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCreateOpportunityFromCustomers.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _Customers As Customers = TryCast(View.SelectedObjects(0), Customers)
        Dim _CRM_Leads As CRM_Leads
        Dim _CRM_Opportunities As CRM_Opportunities
        ' The current user is resolved by key into this object space. HRPerson is looked up by
        ' that User and is Nothing when no HRPerson points to the user.
        Dim _User As DevExpress.Persistent.BaseImpl.User = _ObjectSpace.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(_ObjectSpace.GetKeyValue(SecuritySystem.CurrentUser))
        Dim _HRPerson As HRPerson = _ObjectSpace.FindObject(Of HRPerson)(CriteriaOperator.Parse("User=?", _User))
        Dim _NewObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        ' Both defaults use DefaultforBusiness=True. When none matches, Nothing is assigned; when
        ' several match, FindObject returns one of them.
        Dim _CRM_FirstMeet As CRM_FirstMeet = _ObjectSpace.FindObject(Of CRM_FirstMeet)(CriteriaOperator.Parse("DefaultforBusiness=True"))
        Dim _CustomersGLParameters As CustomersGLParameters = _ObjectSpace.FindObject(Of CustomersGLParameters)(CriteriaOperator.Parse("DefaultforBusiness=True"))

        If _Customers.CustomersGLParameters Is Nothing Then
            _Customers.CustomersGLParameters = _CustomersGLParameters
        End If


        ' A lead is created only when the customer has none. Its e-mail, phone and name fields are
        ' filled with a dash, and its company name and topic come from the customer's FullName.
        If _Customers.CRM_Leads Is Nothing Then
            _CRM_Leads = _ObjectSpace.CreateObject(Of CRM_Leads)
            _CRM_Leads.LeadStatus = eLeadStatus.Qualified
            _CRM_Leads.Customers = _ObjectSpace.GetObject(Of Customers)(_Customers)
            _CRM_Leads.CompanyName = _Customers.FullName
            _CRM_Leads.Topic = _Customers.FullName
            _CRM_Leads.EMail = "-"
            _CRM_Leads.MobilePhone = "-"
            _CRM_Leads.LastName = "-"
            _CRM_Leads.FirstName = "-"
            _CRM_Leads.CRM_FirstMeet = _CRM_FirstMeet
            _Customers.CRM_Leads = _CRM_Leads

        End If

        _CRM_Opportunities = _ObjectSpace.CreateObject(Of CRM_Opportunities)()
        _CRM_Opportunities.Customers = _Customers
        _CRM_Opportunities.CRM_Leads = _Customers.CRM_Leads
        _CRM_Opportunities.HRPerson = _HRPerson
        ' Picks one probability record with 0 < Probability <= 30; for example a record with 25
        ' qualifies, while 0 or 40 do not. Nothing is assigned when none is in range.
        _CRM_Opportunities.CRM_Opportunities_Probability = _ObjectSpace.FindObject(Of CRM_Opportunities_Probability)(CriteriaOperator.Parse("Probability<=30 and Probability>0"))

        ' The commit must come before the view is created, because the second object space loads
        ' the opportunity by key from the database.
        _ObjectSpace.CommitChanges()


        e.ShowViewParameters.CreatedView = Application.CreateDetailView(_NewObjectSpace, "CRM_Opportunities_DetailView", True, _NewObjectSpace.GetObject(Of CRM_Opportunities)(_CRM_Opportunities))


    End Sub

    ''' <summary>
    ''' Subscribed only while Customers_DetailView is active. It runs before Save, SaveAndClose and
    ''' SaveAndNew, and its CancelEventArgs can stop the action.
    ''' </summary>
    Private Sub Customers_DetailView_Save_Executing(sender As Object, e As System.ComponentModel.CancelEventArgs)

    End Sub

    ''' <summary>
    ''' Subscribed only while Customers_DetailView is active. It runs before Delete, and its
    ''' CancelEventArgs can stop the deletion.
    ''' </summary>
    Private Sub Customers_DetailView_DeleteAction_Executing(sender As Object, e As System.ComponentModel.CancelEventArgs)

    End Sub

    ''' <summary>
    ''' For each selected order, makes sure there is one order document per currency. Each missing
    ''' currency gets a new document with its own number generator copied from a template document,
    ''' and the order's existing OrderOutHeader rows in that currency are relinked to it.
    ''' Persistence validation is off for the whole run and is turned back on in Finally.
    ''' </summary>
    Private Sub aRecreateCustomersOrderDocuments_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aRecreateCustomersOrderDocuments.Execute
        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)
        Try
            ' Message strings beginning with an asterisk are thrown here and shown as they are by
            ' the Catch block.
            If View.SelectedObjects.Count = 0 Then
                Throw New Exception("*Nincs kiválasztva egyetlen sor sem!")
            End If

            Dim _ObjectSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim _CustomersOrderDocuments As CustomersOrderDocuments
            Dim _NumberGenerator As NumberGenerator
            Dim _CurrencyNameCollection As XPCollection

            ' 1=1 matches every row, so any existing order document serves as the template for the
            ' number generator settings. Without one the run stops before any change is made.
            _CustomersOrderDocuments = _ObjectSpace.FindObject(Of CustomersOrderDocuments)(CriteriaOperator.Parse("1=1"))
            If _CustomersOrderDocuments Is Nothing Then
                Throw New Exception("*A csoportos beállítás előtt legalább egy rendelési dokumentumot létre kell hozni!")
            End If

            _NumberGenerator = _CustomersOrderDocuments.NumberGenerator
            ' All currencies are loaded once and reused for every selected order.
            _CurrencyNameCollection = _ObjectSpace.CreateCollection(GetType(CurrencyName), CriteriaOperator.Parse("1=1"))

            RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)

            For Each _Obj As CustomersOrder In View.SelectedObjects
                RaiseEvent DoWork()

                ' An order whose document count equals the currency count is skipped. For example,
                ' 3 currencies and 3 documents create nothing, while 3 currencies and 2 documents
                ' run the per-currency search below.
                If _Obj.CustomersOrderDocuments.Count = _CurrencyNameCollection.Count Then

                Else
                    For Each _CurrName As CurrencyName In _CurrencyNameCollection
                        ' Documents are matched by currency ShortName and order, so a currency is
                        ' treated as missing only when no document of this order has that short
                        ' name.
                        Dim _CustomersOrderDocuments_actual As CustomersOrderDocuments = _ObjectSpace.FindObject(Of CustomersOrderDocuments)(CriteriaOperator.Parse("CurrencyName.ShortName=? AND CustomersOrder=?", _CurrName.ShortName, _Obj))
                        If _CustomersOrderDocuments_actual Is Nothing Then
                            Dim _NumberGenerator_actual As NumberGenerator = _ObjectSpace.CreateObject(Of NumberGenerator)
                            _NumberGenerator_actual.NumberGeneratorGroups = _NumberGenerator.NumberGeneratorGroups

                            ' Groups and the prefix are copied from the template, and the suffix
                            ' is the currency short name; both are joined with a dash. The year
                            ' part is always two-digit, whatever the template uses.
                            _NumberGenerator_actual.PrefixString = _NumberGenerator.PrefixString
                            _NumberGenerator_actual.PrefixTag = "-"

                            _NumberGenerator_actual.SuffixString = _CurrName.ShortName
                            _NumberGenerator_actual.SuffixTag = "-"

                            ' Serial number position, digit count, per-year restart and month
                            ' placement are copied from the template unchanged.
                            _NumberGenerator_actual.SerialNumberPlace = _NumberGenerator.SerialNumberPlace
                            _NumberGenerator_actual.SerialNumberDigit = _NumberGenerator.SerialNumberDigit
                            _NumberGenerator_actual.YearFormat = eYearFormat.YearTwoDigit
                            _NumberGenerator_actual.NewNumberPerYear = _NumberGenerator.NewNumberPerYear

                            _NumberGenerator_actual.ShortName = "Szállítói rendelések sorszámai: " & _Obj.DisplayName & ", " & _CurrName.ShortName
                            _NumberGenerator_actual.MonthAfterYear = _NumberGenerator.MonthAfterYear

                            Dim _CustomersOrderDocuments_New As CustomersOrderDocuments = _ObjectSpace.CreateObject(Of CustomersOrderDocuments)()
                            _CustomersOrderDocuments_New.CurrencyName = _CurrName
                            _CustomersOrderDocuments_New.CustomersOrder = _Obj
                            _CustomersOrderDocuments_New.NumberGenerator = _NumberGenerator_actual
                            _CustomersOrderDocuments_New.OrderOutMainType = eOrderOutMainType.eFromProducts

                            ' The new document is added to the order's collection so the order and
                            ' document stay consistent in memory before the commit.
                            _Obj.CustomersOrderDocuments.Add(_CustomersOrderDocuments_New)

                            ' Existing order-out headers of this order and currency are pointed at
                            ' the new document; when there are none, only the document and its
                            ' generator are created.
                            Dim _OrderOutHeaderCollection As XPCollection = _ObjectSpace.CreateCollection(GetType(OrderOutHeader), CriteriaOperator.Parse("CustomersOrder=? AND CurrencyName.ShortName=?", _Obj, _CurrName.ShortName))
                            If _OrderOutHeaderCollection.Count <> 0 Then
                                For Each _Obj2 As OrderOutHeader In _OrderOutHeaderCollection
                                    _Obj2.CustomersOrderDocuments = _CustomersOrderDocuments_New

                                Next
                            End If

                        End If
                    Next

                    ' Commits once per order. Orders processed before an error stay saved, while
                    ' the failing order's changes remain uncommitted in the object space.
                    _ObjectSpace.CommitChanges()
                End If

            Next
            RaiseEvent FinalWork()


        Catch ex As Exception
            ' Errors end the whole loop and skip FinalWork, so a listener sees InitWork without a
            ' matching FinalWork.
            MsgBox(ex.Message)
        Finally
            ' Runs on success and on error, so validation is never left switched off.
            Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
        End Try

    End Sub
    ''' <summary>
    ''' The popup object lives in its own object space, so cancelling the popup leaves the
    ''' attachment list's data untouched. The action Id is stored in the popup view's Tag.
    ''' </summary>
    Private Sub aCustomersFileAttachment_ChangeGroup_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aCustomersFileAttachment_ChangeGroup.CustomizePopupWindowParams
        Try
            Dim _NewObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim ActionName As String
            Dim _ChangeFileAttachment_PopUp As ChangeFileAttachment_PopUp = _NewObjectSpace.CreateObject(Of ChangeFileAttachment_PopUp)()
            e.View = Application.CreateDetailView(_NewObjectSpace, "ChangeFileAttachment_PopUp_DetailView", True, _ChangeFileAttachment_PopUp)
            ActionName = e.Action.Id
            e.View.Tag = ActionName
        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly, "Hiba")
        End Try

    End Sub

    ''' <summary>
    ''' Each value on the popup is applied only when its matching Change flag is ticked, and it is
    ''' applied to every selected attachment; unticked fields keep each row's own value. One commit
    ''' saves all rows together.
    ''' </summary>
    Private Sub aCustomersFileAttachment_ChangeGroup_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aCustomersFileAttachment_ChangeGroup.Execute
        Try
            Dim _ObjectSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim _ChangeFileAttachment_PopUp As ChangeFileAttachment_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), ChangeFileAttachment_PopUp)

            For Each _Obj As CustomersFileAttachment In View.SelectedObjects
                If _ChangeFileAttachment_PopUp.ChangeStatus Then
                    _Obj.Status = _ChangeFileAttachment_PopUp.Status
                End If
                If _ChangeFileAttachment_PopUp.ChangeRowGroup1 Then
                    _Obj.RowGroup1 = _ChangeFileAttachment_PopUp.RowGroup1
                End If
                If _ChangeFileAttachment_PopUp.ChangeRowGroup2 Then
                    _Obj.RowGroup2 = _ChangeFileAttachment_PopUp.RowGroup2
                End If
            Next


            _ObjectSpace.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly, "Hiba")
        End Try

    End Sub

    ''' <summary>
    ''' The first selected customer becomes the main record and the others become the ones to merge;
    ''' for example, selecting A, B and C gives main A and list B, C. Everything is loaded into a
    ''' new object space behind the popup.
    ''' </summary>
    Private Sub aMergeCustomers_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aMergeCustomers.CustomizePopupWindowParams
        Dim _NewObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _CustomersMergePopup As CustomersMergePopup = _NewObjectSpace.CreateObject(Of CustomersMergePopup)()
        _CustomersMergePopup.CustomersMain = _NewObjectSpace.GetObject(Of Customers)(TryCast(View.SelectedObjects(0), Customers))
        ' 1=2 matches no row, so the collection starts empty and holds only the customers added in
        ' the loop.
        _CustomersMergePopup.Customers = New XPCollection(Of Customers)(_NewObjectSpace.Session, CriteriaOperator.Parse("1=2"))

        For Each _Obj As Customers In View.SelectedObjects
            ' Compared by reference against the first selected object, so only that exact instance
            ' is left out.
            If _Obj Is View.SelectedObjects(0) Then


            Else
                _CustomersMergePopup.Customers.Add(_NewObjectSpace.GetObject(Of Customers)(_Obj))
            End If
        Next


        e.View = Application.CreateDetailView(_NewObjectSpace, "CustomersMergePopup_DetailView", True, _CustomersMergePopup)
    End Sub

    ''' <summary>
    ''' For every customer in the popup list, collects all objects that reference it and points
    ''' those references at the main customer. The work happens in a fresh object space with one
    ''' commit at the end. The merged customer records themselves are not removed here.
    ''' </summary>
    Private Sub aMergeCustomers_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aMergeCustomers.Execute
        Try
            Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)

            Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim _CustomersMergePopup As CustomersMergePopup = CType(e.PopupWindow.View.SelectedObjects(0), CustomersMergePopup)

            For Each _Obj As Customers In _CustomersMergePopup.Customers

                ' The customer is reloaded by Oid into this object space, so the referencing
                ' objects and the comparison below use the same session.
                For Each _ObjRef As Object In _ObjectSpace.Session.CollectReferencingObjects(_ObjectSpace.GetObjectByKey(Of Customers)(_Obj.Oid))

                    Try
                        For Each _Property As Reflection.PropertyInfo In _ObjRef.GetType.GetProperties
                            ' The match is on the property type's exact name. Only a property typed
                            ' Customers that points at the merged customer is set to the main
                            ' customer. Properties typed as a subclass or base class are left
                            ' untouched.
                            If _Property.PropertyType.Name = "Customers" AndAlso _Property.GetValue(_ObjRef, Nothing) Is _ObjectSpace.GetObjectByKey(Of Customers)(_Obj.Oid) Then
                                ' The main customer is loaded by Oid in this object space before
                                ' assignment, so the reference belongs to the session being
                                ' committed.
                                _Property.SetValue(_ObjRef, _ObjectSpace.GetObjectByKey(Of Customers)(_CustomersMergePopup.CustomersMain.Oid), Nothing)
                            End If

                        Next


                    Catch ex As Exception
                        ' Any reflection error ends the whole merge; only its message reaches the
                        ' outer handler.
                        Throw New Exception(ex.Message)

                    End Try


                Next _ObjRef
            Next


            ' A single commit saves every redirected reference together. An error before this
            ' point leaves this object space uncommitted.
            _ObjectSpace.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' Validation is switched back on whether the merge succeeded or failed.
            Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
        End Try
    End Sub

    Private Sub aGetCustomersQuota_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aGetCustomersQuota.Execute

    End Sub

    ''' <summary>
    ''' Runs in a nested attachment list whose master is either a Customers or a
    ''' CustomersOrderPriority; for the latter the order's collection is used. Selected attachments
    ''' are removed from that association collection rather than deleted through the object space,
    ''' then the list's object space is committed.
    ''' </summary>
    Private Sub aCustomersFileAttachmentRemove_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCustomersFileAttachmentRemove.Execute
        Try
            Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim _View As ListView = TryCast(View, ListView)
            ' Outside a nested list these casts give Nothing, and the resulting exception is shown
            ' in the message box.
            Dim _CollectionSource As PropertyCollectionSource = TryCast(_View.CollectionSource, PropertyCollectionSource)
            Dim _Customers As Customers = TryCast(_CollectionSource.MasterObject, Customers)
            Dim _CustomersOrderPriority As CustomersOrderPriority = TryCast(_CollectionSource.MasterObject, CustomersOrderPriority)

            For Each _Obj As CustomersFileAttachment In e.SelectedObjects
                If _Customers IsNot Nothing Then
                    _Customers.CustomersFileAttachment.Remove(_Obj)
                End If
                If _CustomersOrderPriority IsNot Nothing Then
                    _CustomersOrderPriority.CustomersOrder.CustomersFileAttachment.Remove(_Obj)
                End If

            Next
            _ObjectSpace.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try

    End Sub

    ''' <summary>
    ''' Opens the selected customer in a new object space, so edits in the detail view are
    ''' independent of the list it was started from.
    ''' </summary>
    Private Sub aCustomers_Open_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCustomers_Open.Execute
        Try
            Dim _NewObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim _Customers As Customers = _NewObjectSpace.GetObject(Of Customers)(TryCast(View.SelectedObjects(0), Customers))
            If _Customers Is Nothing Then
                Throw New Exception("*Nem lehet azonosítani a partnert!")
            End If

            e.ShowViewParameters.CreatedView = Application.CreateDetailView(_NewObjectSpace, "Customers_DetailView", True, _Customers)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try

    End Sub

    ''' <summary>
    ''' For each selected customer and each CustomersFrom record, clears that pair's PCIDetail rows
    ''' with direct SQL. It then detaches invoices from PCI groups no longer referenced, deletes
    ''' those groups, and rebuilds PCI data through GLFunctions.ReconfigurePCI from four sources: GL
    ''' accounts, invoices, registry entries and GL rows. The work uses its own UnitOfWork on the
    ''' view's data layer.
    ''' </summary>
    Private Sub aPCICheck_Customers_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aPCICheck_Customers.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _UnitOfWork As New UnitOfWork(_ObjectSpace.Session.DataLayer)
        Dim _Customers As Customers
        Dim _CustomersFrom As CustomersFrom
        ' Loaded without criteria, so every CustomersFrom record takes part; for example, 2
        ' customers and 3 CustomersFrom records give 6 clear-and-rebuild passes.
        Dim _CustomersFromCollection As New XPCollection(Of CustomersFrom)(_UnitOfWork)
        Dim _GLAccountsCollection As XPCollection(Of GLAccounts)
        Dim _InvoiceHeaderCollection As XPCollection(Of InvoiceHeader)
        Dim _RegistryHeaderCollection As XPCollection(Of RegistryHeader)
        Dim _GLRowsCollection As XPCollection(Of GLRows)


        ' The loop variable is replaced by the UnitOfWork's copy, so the later queries and rebuild
        ' calls use objects from the same session.
        For Each _Customers In View.SelectedObjects
            _Customers = _UnitOfWork.GetObjectByKey(Of Customers)(_Customers.Oid)
            For Each _CustomersFrom In _CustomersFromCollection
                ' PostgreSQL needs double-quoted identifiers; every other SQL type gets the same
                ' statements with bare names.
                Select Case GLOBAL_SQLType
                    Case eSQLType.PostgreSQL
                        _UnitOfWork.ExecuteNonQuery("delete from ""PCIDetail"" where ""Customers""='" & _Customers.Oid.ToString & "' and ""CustomersFrom""='" & _CustomersFrom.Oid.ToString & "'")
                        ' The delete is committed before the orphan cleanup, so the NOT IN
                        ' subqueries see PCIDetail without this pair's rows.
                        _UnitOfWork.CommitChanges()
                        _UnitOfWork.ExecuteNonQuery("update ""InvoiceHeader"" set ""PCIGroup""=NULL where ""PCIGroup"" not in (select ""PCIGroup"" from ""PCIDetail"")")
                        _UnitOfWork.ExecuteNonQuery("delete from ""PCIGroup"" where ""Oid"" not in (select ""PCIGroup"" from ""PCIDetail"")")
                        _UnitOfWork.CommitChanges()
                    Case Else
                        _UnitOfWork.ExecuteNonQuery("delete from PCIDetail where Customers='" & _Customers.Oid.ToString & "' and CustomersFrom='" & _CustomersFrom.Oid.ToString & "'")
                        _UnitOfWork.CommitChanges()
                        _UnitOfWork.ExecuteNonQuery("update InvoiceHeader set PCIGroup=NULL where PCIGroup not in (select PCIGroup from PCIDetail)")
                        _UnitOfWork.ExecuteNonQuery("delete from PCIGroup where Oid not in (select PCIGroup from PCIDetail)")
                        _UnitOfWork.CommitChanges()
                End Select


                ' Each source set starts its own InitWork/FinalWork run, so listeners see four
                ' progress runs per customer and CustomersFrom pair.
                _GLAccountsCollection = New XPCollection(Of GLAccounts)(PersistentCriteriaEvaluationBehavior.InTransaction, _UnitOfWork, CriteriaOperator.Parse("IsDeleted=False and CustomersFrom.Oid=? and Customers.Oid=? and IsEditable=False", _CustomersFrom.Oid, _Customers.Oid))
                RaiseEvent InitWork(1, 1, _GLAccountsCollection.Count)
                For Each _GLAccounts In _GLAccountsCollection
                    RaiseEvent DoWork()
                    If _GLAccounts IsNot Nothing Then GLFunctions.ReconfigurePCI(_UnitOfWork, _GLAccounts.CustomersFrom, _GLAccounts.Customers, _GLAccounts.PartnerType, _GLAccounts.ConnectInfo)
                Next
                RaiseEvent FinalWork()
                ' Only numbered, non-editable, non-deleted invoices without a GL account are
                ' rebuilt, always as receivables.
                _InvoiceHeaderCollection = New XPCollection(Of InvoiceHeader)(PersistentCriteriaEvaluationBehavior.InTransaction, _UnitOfWork, CriteriaOperator.Parse("IsDeleted=False and isnull(DocumentNumber)=False and CustomersFrom.Oid=? and Customers.Oid=? and IsEditable=False and isnull(GLAccounts)=True", _CustomersFrom.Oid, _Customers.Oid))
                RaiseEvent InitWork(1, 1, _InvoiceHeaderCollection.Count)
                For Each _InvoiceHeader In _InvoiceHeaderCollection
                    RaiseEvent DoWork()
                    If _InvoiceHeader IsNot Nothing Then GLFunctions.ReconfigurePCI(_UnitOfWork, _InvoiceHeader.CustomersFrom, _InvoiceHeader.Customers, ePartnerType.eReceivables, _InvoiceHeader.ConnectInfo)
                Next
                RaiseEvent FinalWork()

                ' Registry entries are filtered by fixed numeric state and type values and by a
                ' missing F_GLAccounts, and are rebuilt as payables using F_ConnectInfo.
                _RegistryHeaderCollection = New XPCollection(Of RegistryHeader)(PersistentCriteriaEvaluationBehavior.InTransaction, _UnitOfWork, CriteriaOperator.Parse("IsStorno=False and IsDeleted=False and RegistryAcceptState=0 and RegistryType.RegistryMainType =0 and CustomersFrom.Oid=? and Customers.Oid=? and IsEditable=False and isnull(F_GLAccounts)=True", _CustomersFrom.Oid, _Customers.Oid))
                RaiseEvent InitWork(1, 1, _RegistryHeaderCollection.Count)
                For Each _RegistryHeader In _RegistryHeaderCollection
                    RaiseEvent DoWork()
                    If _RegistryHeader IsNot Nothing Then GLFunctions.ReconfigurePCI(_UnitOfWork, _RegistryHeader.CustomersFrom, _RegistryHeader.Customers, ePartnerType.ePayabels, _RegistryHeader.F_ConnectInfo)
                Next
                RaiseEvent FinalWork()

                ' GL rows are selected through their header's CustomersFrom and the row's
                ' Customer, limited to fixed partner-type and document-type codes. Each row passes
                ' its own PartnerType.
                _GLRowsCollection = New XPCollection(Of GLRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _UnitOfWork, CriteriaOperator.Parse("GLHeader.IsDeleted=False and GLHeader.CustomersFrom.Oid=? and Customer.Oid=? and PartnerType in (0,1) and  GLHeader.GLDocumentType in (0,2,3,4,5)", _CustomersFrom.Oid, _Customers.Oid))
                RaiseEvent InitWork(1, 1, _GLRowsCollection.Count)
                For Each _GLRows In _GLRowsCollection
                    RaiseEvent DoWork()
                    If _GLRows IsNot Nothing Then GLFunctions.ReconfigurePCI(_UnitOfWork, _GLRows.GLHeader.CustomersFrom, _GLRows.Customer, _GLRows.PartnerType, _GLRows.ConnectInfo)
                Next
                RaiseEvent FinalWork()

            Next
        Next
        ' The UnitOfWork is separate from the view's object space, so objects already loaded in
        ' the list are not changed by this method.
        _UnitOfWork.Dispose()

    End Sub

    ''' <summary>
    ''' Offers every customer in a separate object space through the Customers_ListView_Select list
    ''' view.
    ''' </summary>
    Private Sub aCustomersSetToCustomers_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aCustomersSetToCustomers.CustomizePopupWindowParams
        Try
            Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim _CollectionSource As New CollectionSource(_ObjectSpace, GetType(Customers))
            e.View = Application.CreateListView("Customers_ListView_Select", _CollectionSource, False)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    Private Sub aCustomersSetToCustomers_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aCustomersSetToCustomers.Execute
        Try
            Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Offers only customers whose SupplierMark is neither null nor empty; IsNull substitutes an
    ''' empty string for null before the comparison.
    ''' </summary>
    Private Sub aCustomersSetSupplierMarkInfo_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aCustomersSetSupplierMarkInfo.CustomizePopupWindowParams
        Try
            Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim _CollectionSource As New CollectionSource(_ObjectSpace, GetType(Customers))
            _CollectionSource.BeginUpdateCriteria()
            _CollectionSource.Criteria.Add("Criteria", CriteriaOperator.Parse("IsNull(SupplierMark, '')<>''"))
            _CollectionSource.EndUpdateCriteria()
            e.View = Application.CreateListView("Customers_ListView_Select", _CollectionSource, False)


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try

    End Sub

    ''' <summary>
    ''' Joins the SupplierMark of every customer picked in the popup with ", " and stores that same
    ''' text on each customer selected in the list.
    ''' </summary>
    Private Sub aCustomersSetSupplierMarkInfo_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aCustomersSetSupplierMarkInfo.Execute
        Try
            Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim _Customers_Selected As Customers
            Dim _SupplierMarkInfo As String = ""

            ' Maximum is the number of list customers being updated, and DoWork fires once per
            ' customer in the second loop.
            RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
            For Each _Customers_Selected In e.PopupWindow.View.SelectedObjects
                ' Popup objects come from another object space and are re-fetched into the list's
                ' space before their marks are read.
                _Customers_Selected = _ObjectSpace.GetObject(Of Customers)(_Customers_Selected)
                _SupplierMarkInfo = _SupplierMarkInfo + _Customers_Selected.SupplierMark + ", "
            Next
            ' Drops the final ", "; for example, marks A and B build "A, B, " which becomes "A,
            ' B". With nothing picked the string is empty, Remove throws, and the error is shown
            ' in the message box.
            _SupplierMarkInfo = _SupplierMarkInfo.Remove(_SupplierMarkInfo.Length - 2, 2)

            For Each _Customers As Customers In View.SelectedObjects
                _Customers.SupplierMarkInfo = _SupplierMarkInfo
                RaiseEvent DoWork()
            Next
            _ObjectSpace.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            RaiseEvent FinalWork()
        End Try
    End Sub

    ''' <summary>
    ''' Clears SupplierMarkInfo on every selected customer with one commit; FinalWork fires even
    ''' when the commit fails.
    ''' </summary>
    Private Sub aCustomersDeleteSupplierMarkInfo_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCustomersDeleteSupplierMarkInfo.Execute
        Try
            Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
            For Each _Customers As Customers In View.SelectedObjects
                _Customers.SupplierMarkInfo = Nothing
                RaiseEvent DoWork()
            Next
            _ObjectSpace.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            RaiseEvent FinalWork()
        End Try
    End Sub

    ''' <summary>
    ''' Runs in the contacts list nested under a customer. It builds a new contact in a separate
    ''' object space, prefilled from that master customer, and opens it unsaved so the user decides
    ''' whether to keep it.
    ''' </summary>
    Private Sub aCustomersToContacts_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCustomersToContacts.Execute
        Try
            Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim _NewObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            ' The ListView and PropertyCollectionSource casts give Nothing outside a nested list,
            ' which leads to the exception below.
            Dim _Customers As Customers = TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, Customers)


            If _Customers Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            Dim _Contacts As New Contacts(_NewObjectSpace.Session)
            With _Contacts
                ' Reference values are re-fetched into the new object space, while plain values
                ' are copied directly from the master customer.
                .Customers = _NewObjectSpace.GetObject(Of Customers)(_Customers)
                .MotherName = _Customers.MotherName
                ' The birthplace is filled only when both the birth address and its city exist;
                ' otherwise it keeps its default.
                If _Customers.BirthAddress IsNot Nothing AndAlso _Customers.BirthAddress.City IsNot Nothing Then
                    .BirthPlace = _Customers.BirthAddress.City

                End If

                .TAJNumber = _Customers.TAJNumber
                .Birthday = _Customers.BirthDate
                .Address1 = _NewObjectSpace.GetObject(Of Address)(_Customers.Address1)
                .Address2 = _NewObjectSpace.GetObject(Of Address)(_Customers.Address2)
            End With

            e.ShowViewParameters.CreatedView = Application.CreateDetailView(_NewObjectSpace, "Contacts_DetailView", True, _Contacts)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try


    End Sub

    ''' <summary>
    ''' Turns selected customers into CustomersOrder records with direct SQL. When no CustomersOrder
    ''' row shares the customer's Oid, it looks up the XPObjectType id of the CustomersOrder type
    ''' name, inserts a bare row with that Oid, and sets the Party row's ObjectType to it, so XPO
    ''' loads the record as the derived class.
    ''' </summary>
    Private Sub aCustomersToCustomersOrder_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCustomersToCustomersOrder.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _SelectedData As SelectedData = Nothing
        Dim _SelectStatement As String = ""
        Dim _SelectStatementResultRow As SelectStatementResultRow
        Dim _Customers As Customers
        Dim _ExistsCG As Boolean = False
        Dim _ObjectType As Long = 0

        For Each _Customers In View.SelectedObjects
            ' Reset for each customer, so one customer's existing row does not hide another's.
            _ExistsCG = False

            ' MSSQL and PostgreSQL share the double-quoted form, and MySQL uses bare identifiers.
            Select Case GLOBAL_SQLType
                Case eSQLType.MSSQL, eSQLType.PostgreSQL
                    _SelectStatement = "select ""Oid"" from ""CustomersOrder"" where ""Oid""='" & _Customers.Oid.ToString & "'"

                Case eSQLType.MySQL
                    _SelectStatement = "select Oid from CustomersOrder where Oid='" & _Customers.Oid.ToString & "'"

            End Select
            _SelectedData = _ObjectSpace.Session.ExecuteQuery(_SelectStatement)
            ' Any returned row means the customer is already a CustomersOrder and is left as it
            ' is.
            If _SelectedData.ResultSet.Length > 0 Then
                For Each _SelectStatementResultRow In _SelectedData.ResultSet(0).Rows
                    _ExistsCG = True
                Next
            End If

            If Not _ExistsCG Then
                Select Case GLOBAL_SQLType
                    Case eSQLType.MSSQL, eSQLType.PostgreSQL
                        _SelectStatement = "select ""Oid"" from ""XPObjectType"" where ""TypeName""='AlroNix.Module.CustomersOrder'"

                    Case eSQLType.MySQL
                        _SelectStatement = "select Oid from XPObjectType where TypeName='AlroNix.Module.CustomersOrder'"

                End Select
                _SelectedData = _ObjectSpace.Session.ExecuteQuery(_SelectStatement)
                If _SelectedData.ResultSet.Length > 0 Then
                    For Each _SelectStatementResultRow In _SelectedData.ResultSet(0).Rows
                        ' Takes the last row's value. With no rows, _ObjectType keeps its earlier
                        ' value, which is 0 for the first customer.
                        _ObjectType = CLng(_SelectStatementResultRow.Values(0))
                    Next
                End If

                Select Case GLOBAL_SQLType
                    Case eSQLType.MSSQL, eSQLType.PostgreSQL
                        _SelectStatement = "insert ""CustomersOrder"" (""Oid"") values ('" & _Customers.Oid.ToString & "')"
                    Case eSQLType.MySQL
                        _SelectStatement = "insert CustomersOrder (Oid) values ('" & _Customers.Oid.ToString & "')"
                End Select
                _ObjectSpace.Session.ExecuteNonQuery(_SelectStatement)

                Select Case GLOBAL_SQLType
                    Case eSQLType.MSSQL, eSQLType.PostgreSQL
                        ' ObjectType is what XPO reads to pick the class, so this update is what
                        ' makes the customer load as a CustomersOrder.
                        _SelectStatement = "Update ""Party"" set ""ObjectType""=" & _ObjectType & " where ""Oid""='" & _Customers.Oid.ToString & "'"
                    Case eSQLType.MySQL
                        _SelectStatement = "Update Party set ObjectType=" & _ObjectType & " where Oid='" & _Customers.Oid.ToString & "'"
                End Select
                _ObjectSpace.Session.ExecuteNonQuery(_SelectStatement)
                _ObjectSpace.CommitChanges()
                ' Refreshes after each converted customer so the list reloads objects with their
                ' new type.
                Frame.GetController(Of RefreshController).RefreshAction.DoExecute()

            End If

        Next

    End Sub

    ''' <summary>
    ''' The popup object is created in its own object space's session and shown in
    ''' Customers_Change_PopUP_DetailView.
    ''' </summary>
    Private Sub aCustomers_ChangeCustomers_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aCustomers_ChangeCustomers.CustomizePopupWindowParams
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _Customers_Change_PopUP As New Customers_Change_PopUP(_ObjectSpace.Session)
        e.View = Application.CreateDetailView(_ObjectSpace, "Customers_Change_PopUP_DetailView", True, _Customers_Change_PopUP)
    End Sub

    ''' <summary>
    ''' Copies each popup value whose Change flag is ticked onto every selected customer. Reference
    ''' values are re-fetched into the list's object space first. One commit follows the loop; there
    ''' is no Catch, so an error leaves FinalWork unraised.
    ''' </summary>
    Private Sub aCustomers_ChangeCustomers_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aCustomers_ChangeCustomers.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The popup object is brought into the list's object space so its reference values can be
        ' read and assigned there.
        Dim _Customers_Change_PopUP As Customers_Change_PopUP = CType(_ObjectSpace.GetObject(e.PopupWindow.View.SelectedObjects(0)), Customers_Change_PopUP)

        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        For Each _Customers As Customers In View.SelectedObjects
            ' Country changes write into the linked Address object itself, and customers without
            ' that address are skipped.
            If _Customers_Change_PopUP.Change_Country1 Then
                If _Customers.Address1 IsNot Nothing Then
                    _Customers.Address1.Country = _ObjectSpace.GetObject(Of Country)(_Customers_Change_PopUP.Country1)
                End If
            End If

            If _Customers_Change_PopUP.Change_Country2 Then
                If _Customers.Address2 IsNot Nothing Then
                    _Customers.Address2.Country = _ObjectSpace.GetObject(Of Country)(_Customers_Change_PopUP.Country2)
                End If
            End If

            ' Plain values such as the credit-line days and the profile are assigned directly,
            ' with no re-fetch.
            If _Customers_Change_PopUP.Change_CreditlineDay Then
                _Customers.CreditlineDay = _Customers_Change_PopUP.CreditlineDay
            End If

            If _Customers_Change_PopUP.Change_CustomersGLParameters Then
                _Customers.CustomersGLParameters = _ObjectSpace.GetObject(Of CustomersGLParameters)(_Customers_Change_PopUP.CustomersGLParameters)
            End If

            If _Customers_Change_PopUP.Change_IsAssetsHandling Then
                _Customers.IsAssetsHandling = _ObjectSpace.GetObject(Of Boolean)(_Customers_Change_PopUP.IsAssetsHandling)
            End If

            If _Customers_Change_PopUP.Change_LateChargesCountMode Then
                _Customers.LateChargesCountMode = _ObjectSpace.GetObject(Of LateChargesCountMode)(_Customers_Change_PopUP.LateChargesCountMode)
            End If


            If _Customers_Change_PopUP.Change_PaymentOption Then
                _Customers.PaymentOption = _ObjectSpace.GetObject(Of PaymentOption)(_Customers_Change_PopUP.PaymentOption)
            End If

            If _Customers_Change_PopUP.Change_Pricing Then
                _Customers.Pricing = _ObjectSpace.GetObject(Of Pricing)(_Customers_Change_PopUP.Pricing)
            End If

            If _Customers_Change_PopUP.Change_PricingIn Then
                _Customers.PricingIn = _ObjectSpace.GetObject(Of Pricing)(_Customers_Change_PopUP.PricingIn)
            End If

            If _Customers_Change_PopUP.Change_Profile Then
                _Customers.Profile = _Customers_Change_PopUP.Profile
            End If

            If _Customers_Change_PopUP.Change_QualityOption Then
                _Customers.QualityOption = _ObjectSpace.GetObject(Of QualityOption)(_Customers_Change_PopUP.QualityOption)
            End If


            If _Customers_Change_PopUP.Change_ShipmentOption Then
                _Customers.ShipmentOption = _ObjectSpace.GetObject(Of ShipmentOption)(_Customers_Change_PopUP.ShipmentOption)
            End If
            RaiseEvent DoWork()

        Next

        _ObjectSpace.CommitChanges()
        RaiseEvent FinalWork()

    End Sub

    ''' <summary>
    ''' Works only when the selected customer has no master directory. It finds or creates the root
    ''' directory, identified by its fixed ShortName and having no parent, and then creates a child
    ''' directory for the customer under it.
    ''' </summary>
    Private Sub aCustomers_CreateBusinessDirectory_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCustomers_CreateBusinessDirectory.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _Customers As Customers = TryCast(View.SelectedObjects(0), Customers)
        Dim _BusinessDirectory_Root As BusinessDirectory

        If _Customers.MasterBusinessDirectory Is Nothing Then
            _BusinessDirectory_Root = _ObjectSpace.FindObject(Of BusinessDirectory)(CriteriaOperator.Parse("ShortName='Ügyfelek' AND IsNull(BusinessDirectory_Parent)=True"))
            ' A missing root is created in the same session and is saved by the commit below along
            ' with the child that references it.
            If _BusinessDirectory_Root Is Nothing Then
                _BusinessDirectory_Root = New BusinessDirectory(_ObjectSpace.Session)
                With _BusinessDirectory_Root
                    .ShortName = "Ügyfelek"
                    .BusinessDirectory_Parent = Nothing
                End With

            End If

            Dim _BusinessDirectory As New BusinessDirectory(_ObjectSpace.Session)
            With _BusinessDirectory
                ' Example: FullName "Name", city "Town", number "123" gives "Name  Town 123", with
                ' two spaces after the name. Without Address1 the city part is empty.
                .ShortName = String.Format("{0}  {1} {2}", _Customers.FullName, If(_Customers.Address1 IsNot Nothing, _Customers.Address1.City, Nothing), _Customers.CustomerNumber)
                .BusinessDirectory_Parent = _BusinessDirectory_Root

            End With
            ' Save only marks the object for the session; the database write happens in
            ' CommitChanges.
            _BusinessDirectory.Save()
            _Customers.MasterBusinessDirectory = _BusinessDirectory
            _ObjectSpace.CommitChanges()

        End If
    End Sub

    ''' <summary>
    ''' Opens the PCIDetail rows of the selected customer in a new object space. The filter is
    ''' stored under the criteria key "Customers", so it replaces any earlier filter with that key.
    ''' </summary>
    Private Sub aViewPCIDetail_Customers_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewPCIDetail_Customers.Execute
        Dim _NewObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _Customers As Customers = _NewObjectSpace.GetObject(Of Customers)(TryCast(View.SelectedObjects(0), Customers))
        Dim _CollectionSource As New CollectionSource(_NewObjectSpace, GetType(PCIDetail))
        _CollectionSource.BeginUpdateCriteria()
        _CollectionSource.Criteria.Item("Customers") = CriteriaOperator.Parse("Customers=?", _Customers)
        _CollectionSource.EndUpdateCriteria()

        e.ShowViewParameters.CreatedView = Application.CreateListView("PCIDetail_ListView_Customers", _CollectionSource, False)


    End Sub

    ''' <summary>
    ''' Starts the external browser configured in the model options, with the customer's Url_DH as
    ''' an argument. The configured path is used only when the model options implement the extender
    ''' interface and the file exists; otherwise nothing starts and no message is shown.
    ''' </summary>
    Private Sub aCustomers_OpenDHUrl_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCustomers_OpenDHUrl.Execute
        Dim _Obj As Customers = TryCast(View.SelectedObjects(0), Customers)

        If _Obj IsNot Nothing Then

            Dim _BrowserPath As String = Nothing
            If TypeOf Application.Model.Options Is IModelOptionsExtender Then
                If File.Exists(CType(Application.Model.Options, IModelOptionsExtender).ExternalBrowserPath) Then
                    _BrowserPath = CType(Application.Model.Options, IModelOptionsExtender).ExternalBrowserPath
                End If
            End If

            Dim _Process As New Process()
            With _Process.StartInfo
                .FileName = _BrowserPath
                ' For example, a Url_DH of X gives the argument text ` url "X"`, with a leading
                ' space and the URL in double quotes.
                .Arguments = " url """ & _Obj.Url_DH & """"
            End With
            If _BrowserPath IsNot Nothing Then _Process.Start()
            ' Disposing the Process object releases only its handle; the launched browser keeps
            ' running.
            _Process.Dispose()


        End If


    End Sub
End Class

' Keeps the link records that tie one Technologies object to Customers, Products, Services and
' Contacts, working inside the nested list views of those links. Each Add action opens a popup
' list built in a separate object space. Its Execute handler then creates a Technologies* link
' record in the current view's object space for each selected item not already linked, commits,
' and refreshes. Each Remove action finds the link records for the master and the selected rows,
' deletes them and commits in one step. OnActivated switches off standard XAF controllers on these
' views, and OnDeactivated switches the same ones back on.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports DevExpress.Data
Imports DevExpress.Data.Filtering
Imports DevExpress.Data.Filtering.Helpers
Imports DevExpress.Xpo
Imports DevExpress.Xpo.Metadata
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.Persistent.Base.ModelAdapter

''' <summary>
''' The seven actions are bound to their list views through TargetViewId, so each Add or Remove
''' button appears only in the matching Technologies_*_ListView.
''' </summary>
Public Class Technologies_VC
    Inherits ViewController

    ''' <summary>
    ''' Runs the parameterless constructor first, so the actions exist and are registered before the
    ''' controller joins the container; disposing the container then disposes this controller too.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    'System.ComponentModel.IContainer.Dispose  için geçersiz kılınan metot.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The components container owns all seven actions, because each was constructed with
        ' Me.components, so disposing it releases them.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Bileşen Tasarımcısı için gerekli
    Private components As System.ComponentModel.IContainer

    'NOT: Aşağıdaki yordam Bileşen Tasarımcısı için gereklidir.
    'Bileşen Tasarımcısı kullanılarak değiştirilebilir.  
    'Kod düzenleyicisini kullanarak değiştirmeyin.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aTechnologies_AddCustomers = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aTechnologies_AddProducts = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aTechnologies_AddServices = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aTechnologies_RemoveServices = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aTechnologies_RemoveCustomers = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aTechnologies_RemoveProducts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aTechnologies_AddContacts = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aTechnologies_AddCustomers
        '
        Me.aTechnologies_AddCustomers.AcceptButtonCaption = Nothing
        Me.aTechnologies_AddCustomers.CancelButtonCaption = Nothing
        Me.aTechnologies_AddCustomers.Caption = "aTechnologies_AddCustomers"
        Me.aTechnologies_AddCustomers.Category = "ObjectsCreation"
        Me.aTechnologies_AddCustomers.ConfirmationMessage = Nothing
        Me.aTechnologies_AddCustomers.Id = "aTechnologies_AddCustomers"
        Me.aTechnologies_AddCustomers.ImageName = Nothing
        Me.aTechnologies_AddCustomers.Shortcut = Nothing
        Me.aTechnologies_AddCustomers.Tag = Nothing
        Me.aTechnologies_AddCustomers.TargetObjectsCriteria = Nothing
        Me.aTechnologies_AddCustomers.TargetViewId = "Technologies_Customers_ListView"
        Me.aTechnologies_AddCustomers.ToolTip = Nothing
        Me.aTechnologies_AddCustomers.TypeOfView = Nothing
        '
        'aTechnologies_AddProducts
        '
        Me.aTechnologies_AddProducts.AcceptButtonCaption = Nothing
        Me.aTechnologies_AddProducts.CancelButtonCaption = Nothing
        Me.aTechnologies_AddProducts.Caption = "aTechnologies_AddProducts"
        Me.aTechnologies_AddProducts.Category = "ObjectsCreation"
        Me.aTechnologies_AddProducts.ConfirmationMessage = Nothing
        Me.aTechnologies_AddProducts.Id = "aTechnologies_AddProducts"
        Me.aTechnologies_AddProducts.ImageName = Nothing
        Me.aTechnologies_AddProducts.Shortcut = Nothing
        Me.aTechnologies_AddProducts.Tag = Nothing
        Me.aTechnologies_AddProducts.TargetObjectsCriteria = Nothing
        Me.aTechnologies_AddProducts.TargetViewId = "Technologies_Products_ListView"
        Me.aTechnologies_AddProducts.ToolTip = Nothing
        Me.aTechnologies_AddProducts.TypeOfView = Nothing
        '
        'aTechnologies_AddServices
        '
        Me.aTechnologies_AddServices.AcceptButtonCaption = Nothing
        Me.aTechnologies_AddServices.CancelButtonCaption = Nothing
        Me.aTechnologies_AddServices.Caption = "aTechnologies_AddServices"
        Me.aTechnologies_AddServices.Category = "ObjectsCreation"
        Me.aTechnologies_AddServices.ConfirmationMessage = Nothing
        Me.aTechnologies_AddServices.Id = "aTechnologies_AddServices"
        Me.aTechnologies_AddServices.ImageName = Nothing
        Me.aTechnologies_AddServices.Shortcut = Nothing
        Me.aTechnologies_AddServices.Tag = Nothing
        Me.aTechnologies_AddServices.TargetObjectsCriteria = Nothing
        Me.aTechnologies_AddServices.TargetViewId = "Technologies_Services_ListView"
        Me.aTechnologies_AddServices.ToolTip = Nothing
        Me.aTechnologies_AddServices.TypeOfView = Nothing
        '
        'aTechnologies_RemoveServices
        '
        Me.aTechnologies_RemoveServices.Caption = "aTechnologies_RemoveServices"
        Me.aTechnologies_RemoveServices.Category = "RecordEdit"
        Me.aTechnologies_RemoveServices.ConfirmationMessage = Nothing
        Me.aTechnologies_RemoveServices.Id = "aTechnologies_RemoveServices"
        Me.aTechnologies_RemoveServices.ImageName = Nothing
        Me.aTechnologies_RemoveServices.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aTechnologies_RemoveServices.Shortcut = Nothing
        Me.aTechnologies_RemoveServices.Tag = Nothing
        Me.aTechnologies_RemoveServices.TargetObjectsCriteria = Nothing
        Me.aTechnologies_RemoveServices.TargetViewId = "Technologies_Services_ListView"
        Me.aTechnologies_RemoveServices.ToolTip = Nothing
        Me.aTechnologies_RemoveServices.TypeOfView = Nothing
        '
        'aTechnologies_RemoveCustomers
        '
        Me.aTechnologies_RemoveCustomers.Caption = "aTechnologies_RemoveCustomers"
        Me.aTechnologies_RemoveCustomers.Category = "RecordEdit"
        Me.aTechnologies_RemoveCustomers.ConfirmationMessage = Nothing
        Me.aTechnologies_RemoveCustomers.Id = "aTechnologies_RemoveCustomers"
        Me.aTechnologies_RemoveCustomers.ImageName = Nothing
        Me.aTechnologies_RemoveCustomers.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aTechnologies_RemoveCustomers.Shortcut = Nothing
        Me.aTechnologies_RemoveCustomers.Tag = Nothing
        Me.aTechnologies_RemoveCustomers.TargetObjectsCriteria = Nothing
        Me.aTechnologies_RemoveCustomers.TargetViewId = "Technologies_Customers_ListView"
        Me.aTechnologies_RemoveCustomers.ToolTip = Nothing
        Me.aTechnologies_RemoveCustomers.TypeOfView = Nothing
        '
        'aTechnologies_RemoveProducts
        '
        Me.aTechnologies_RemoveProducts.Caption = "aTechnologies_RemoveProducts"
        Me.aTechnologies_RemoveProducts.Category = "RecordEdit"
        Me.aTechnologies_RemoveProducts.ConfirmationMessage = Nothing
        Me.aTechnologies_RemoveProducts.Id = "aTechnologies_RemoveProducts"
        Me.aTechnologies_RemoveProducts.ImageName = Nothing
        Me.aTechnologies_RemoveProducts.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aTechnologies_RemoveProducts.Shortcut = Nothing
        Me.aTechnologies_RemoveProducts.Tag = Nothing
        Me.aTechnologies_RemoveProducts.TargetObjectsCriteria = Nothing
        Me.aTechnologies_RemoveProducts.TargetViewId = "Technologies_Products_ListView"
        Me.aTechnologies_RemoveProducts.ToolTip = Nothing
        Me.aTechnologies_RemoveProducts.TypeOfView = Nothing
        '
        'aTechnologies_AddContacts
        '
        Me.aTechnologies_AddContacts.AcceptButtonCaption = Nothing
        Me.aTechnologies_AddContacts.CancelButtonCaption = Nothing
        Me.aTechnologies_AddContacts.Caption = "aTechnologies_AddContacts"
        Me.aTechnologies_AddContacts.Category = "ObjectsCreation"
        Me.aTechnologies_AddContacts.ConfirmationMessage = Nothing
        Me.aTechnologies_AddContacts.Id = "aTechnologies_AddContacts"
        Me.aTechnologies_AddContacts.ImageName = Nothing
        Me.aTechnologies_AddContacts.Shortcut = Nothing
        Me.aTechnologies_AddContacts.Tag = Nothing
        Me.aTechnologies_AddContacts.TargetObjectsCriteria = Nothing
        Me.aTechnologies_AddContacts.TargetViewId = "Technologies_Contacts_ListView"
        Me.aTechnologies_AddContacts.ToolTip = Nothing
        Me.aTechnologies_AddContacts.TypeOfView = Nothing

    End Sub
    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below attach the CustomizePopupWindowParams and
    ''' Execute handlers; the Add fields are popup actions and the Remove fields are SimpleActions
    ''' set to SelectionDependencyType.RequireMultipleObjects.
    ''' </summary>
    Friend WithEvents aTechnologies_AddCustomers As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aTechnologies_AddProducts As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aTechnologies_AddServices As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aTechnologies_RemoveServices As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aTechnologies_RemoveCustomers As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aTechnologies_RemoveProducts As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aTechnologies_AddContacts As DevExpress.ExpressApp.Actions.PopupWindowShowAction

    ''' <summary>
    ''' InitializeComponent must run before RegisterActions, because registration reads the actions
    ''' from the components container that InitializeComponent fills.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        Me.RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Every switch-off here uses the same key that OnDeactivated uses, so the True written there
    ''' replaces the False written here for the same controller.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' On the Products, Services and Customers link lists, the add and remove actions of this
        ' controller take the place of the standard link, unlink, clone, new and delete commands.
        If View.Id = "Technologies_Products_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)

        End If
        If View.Id = "Technologies_Services_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)

        End If
        If View.Id = "Technologies_Customers_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)

        End If
        ' On the Contacts list the DeleteObjectsViewController is left active, unlike the three
        ' lists above.
        If View.Id = "Technologies_Contacts_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
        End If
        ' On this list only linking and cloning are switched off; new and delete stay available.
        If View.Id = "Technologies_Technologies_BusinessDirectory_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
    End Sub
    ''' <summary>
    ''' Mirrors OnActivated view by view and controller by controller; if the two lists drift apart,
    ''' a controller stays disabled for the rest of the frame's life.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "Technologies_Products_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)

        End If
        If View.Id = "Technologies_Services_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)

        End If
        If View.Id = "Technologies_Customers_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)

        End If
        If View.Id = "Technologies_Contacts_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "Technologies_Technologies_BusinessDirectory_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
    End Sub

    ''' <summary>
    ''' The popup gets its own new object space, so its selected customers belong to that space and
    ''' must be brought over with GetObject before they are assigned.
    ''' </summary>
    Private Sub aTechnologies_AddCustomers_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aTechnologies_AddCustomers.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim cs As CollectionSource = New CollectionSource(os, GetType(Customers))
        e.View = Application.CreateListView("Customers_ListView", cs, True)
    End Sub
    ''' <summary>
    ''' Creates one TechnologiesCustomers record per newly selected customer and saves them all with
    ''' a single commit.
    ''' </summary>
    Private Sub aTechnologies_AddCustomers_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aTechnologies_AddCustomers.Execute
        Dim objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The master is read from the PropertyCollectionSource, so this only works when the view
        ' is a nested list over a property of a Technologies object.
        Dim master As Technologies = TryCast(CType(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, Technologies)
        For Each customer As Customers In e.PopupWindow.View.SelectedObjects
            ' A customer that is already linked is skipped, so no second TechnologiesCustomers
            ' record is added for the same pair.
            If objectSpace.FindObject(Of TechnologiesCustomers)(CriteriaOperator.Parse("Technologies=? AND Customers=?", master, objectSpace.GetObject(customer))) IsNot Nothing Then Continue For
            ' The link is created in the view's own session, the same one the commit below saves.
            Dim TechnologiesCustomers As TechnologiesCustomers = New TechnologiesCustomers(objectSpace.Session)
            With TechnologiesCustomers
                .Customers = objectSpace.GetObject(customer)
                .Technologies = master
            End With
        Next
        objectSpace.CommitChanges()
        ' Reloading the object space lets the list show the link records just committed.
        Dim nested As NestedFrame = TryCast(Frame, NestedFrame)
        If Not nested Is Nothing Then
            nested.View.ObjectSpace.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the customers popup, but it opens the Products_ListView_Find list view.
    ''' </summary>
    Private Sub aTechnologies_AddProducts_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aTechnologies_AddProducts.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim cs As CollectionSource = New CollectionSource(os, GetType(Products))
        e.View = Application.CreateListView("Products_ListView_Find", cs, True)
    End Sub

    ''' <summary>
    ''' Links each selected product to the master, skipping pairs that already have a
    ''' TechnologiesProducts record, then commits once and refreshes.
    ''' </summary>
    Private Sub aTechnologies_AddProducts_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aTechnologies_AddProducts.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim master As Technologies = TryCast(CType(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, Technologies)
        For Each obj As Products In e.PopupWindow.View.SelectedObjects
            ' The duplicate check compares the master with the product as loaded into this object
            ' space, not with the popup's copy.
            If os.FindObject(Of TechnologiesProducts)(CriteriaOperator.Parse("Technologies=? AND Products=?", master, os.GetObject(obj))) IsNot Nothing Then Continue For
            Dim TechnologiesProducts As TechnologiesProducts = New TechnologiesProducts(os.Session)
            With TechnologiesProducts
                .Products = os.GetObject(obj)
                .Technologies = master
            End With
        Next
        os.CommitChanges()
        Dim nested As NestedFrame = TryCast(Frame, NestedFrame)
        If Not nested Is Nothing Then
            nested.View.ObjectSpace.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Candidate services are listed in a separate object space, in the same way as customers and
    ''' products.
    ''' </summary>
    Private Sub aTechnologies_AddServices_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aTechnologies_AddServices.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim cs As CollectionSource = New CollectionSource(os, GetType(Services))
        e.View = Application.CreateListView("Services_ListView", cs, True)
    End Sub
    ''' <summary>
    ''' Creates a TechnologiesServices record for each selected service not yet linked to the
    ''' master, then commits once and refreshes.
    ''' </summary>
    Private Sub aTechnologies_AddServices_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aTechnologies_AddServices.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim master As Technologies = TryCast(CType(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, Technologies)
        For Each obj As Services In e.PopupWindow.View.SelectedObjects
            If os.FindObject(Of TechnologiesServices)(CriteriaOperator.Parse("Technologies=? AND Services=?", master, os.GetObject(obj))) IsNot Nothing Then Continue For
            Dim TechnologiesServices As TechnologiesServices = New TechnologiesServices(os.Session)
            With TechnologiesServices
                .Services = os.GetObject(obj)
                .Technologies = master
            End With
        Next
        os.CommitChanges()
        Dim nested As NestedFrame = TryCast(Frame, NestedFrame)
        If Not nested Is Nothing Then
            nested.View.ObjectSpace.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Selected rows come from the view itself, so they already belong to this object space and
    ''' need no GetObject. A selected service with no link record is skipped silently.
    ''' </summary>
    Private Sub aTechnologies_RemoveServices_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aTechnologies_RemoveServices.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim master As Technologies = TryCast(CType(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, Technologies)
        Dim objectsToDelete As ArrayList = New ArrayList()
        For Each obj As Services In View.SelectedObjects
            Dim TechnologiesServices As TechnologiesServices = os.FindObject(Of TechnologiesServices)(CriteriaOperator.Parse("Technologies=? AND Services=?", master, obj))
            If Not TechnologiesServices Is Nothing Then
                objectsToDelete.Add(TechnologiesServices)
            End If
        Next

        ' All collected link records are deleted together and saved by the one commit that
        ' follows.
        os.Delete(objectsToDelete)
        os.CommitChanges()
        Dim nested As NestedFrame = TryCast(Frame, NestedFrame)
        If Not nested Is Nothing Then
            nested.View.ObjectSpace.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Removing a customer link also removes the master's links to that customer's contacts. For
    ''' example, removing customer C, whose contacts K1 and K2 are both linked, deletes
    ''' TechnologiesCustomers(master, C) and both TechnologiesContacts records.
    ''' </summary>
    Private Sub aTechnologies_RemoveCustomers_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aTechnologies_RemoveCustomers.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim master As Technologies = TryCast(CType(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, Technologies)
        Dim objectsToDelete As ArrayList = New ArrayList()
        For Each obj As Customers In View.SelectedObjects
            Dim TechnologiesCustomers As TechnologiesCustomers = os.FindObject(Of TechnologiesCustomers)(CriteriaOperator.Parse("Technologies=? AND Customers=?", master, obj))
            If Not TechnologiesCustomers Is Nothing Then
                objectsToDelete.Add(TechnologiesCustomers)
            End If
            ' The contact links are loaded through the same session, and the criterion follows the
            ' path from each contact to its customer.
            Dim TechnologiesContactsCollection As XPCollection(Of TechnologiesContacts) = New XPCollection(Of TechnologiesContacts) _
                                                               (os.Session, CriteriaOperator.Parse("Technologies=? AND Contacts.Customers=?", master, obj))
            ' AddRange adds every matching contact link; with none, nothing is added for contacts.
            If TechnologiesContactsCollection.Count > 0 Then
                objectsToDelete.AddRange(TechnologiesContactsCollection)
            End If
        Next

        os.Delete(objectsToDelete)
        os.CommitChanges()
        Dim nested As NestedFrame = TryCast(Frame, NestedFrame)
        If Not nested Is Nothing Then
            nested.View.ObjectSpace.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Works like the services removal: it gathers the matching TechnologiesProducts records,
    ''' deletes them together and commits once.
    ''' </summary>
    Private Sub aTechnologies_RemoveProducts_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aTechnologies_RemoveProducts.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim master As Technologies = TryCast(CType(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, Technologies)
        Dim objectsToDelete As ArrayList = New ArrayList()
        For Each obj As Products In View.SelectedObjects
            Dim TechnologiesProducts As TechnologiesProducts = os.FindObject(Of TechnologiesProducts)(CriteriaOperator.Parse("Technologies=? AND Products=?", master, obj))
            If Not TechnologiesProducts Is Nothing Then
                objectsToDelete.Add(TechnologiesProducts)
            End If
        Next

        os.Delete(objectsToDelete)
        os.CommitChanges()
        Dim nested As NestedFrame = TryCast(Frame, NestedFrame)
        If Not nested Is Nothing Then
            nested.View.ObjectSpace.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Only contacts whose customer is among the master's customers are offered.
    ''' </summary>
    Private Sub aTechnologies_AddContacts_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aTechnologies_AddContacts.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim master As Technologies = TryCast(CType(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, Technologies)
        ' The popup view is built only when the current list has a Technologies master.
        If Not master Is Nothing Then
            Dim cs As CollectionSource = New CollectionSource(os, GetType(Contacts))
            Dim crt As String
            ' The string is built up as an IN list of quoted Oids. With customer Oids a and b, the
            ' loop yields "Customers.Oid in('a','b','"; trimming two characters and appending ")"
            ' gives "Customers.Oid in('a','b')".
            crt = "Customers.Oid in('"
            For Each o As Customers In master.Customers
                crt = crt + o.Oid.ToString + "','"
            Next
            ' The prefix alone is 18 characters, and any customer adds at least 4 more. So a
            ' length under 20 means the master has no customers, and "1=2" gives an empty popup
            ' list.
            If crt.Length < 20 Then
                crt = "1=2"
            Else
                crt = crt.Remove(crt.Length - 2, 2)
                crt = crt + ")"
            End If
            cs.BeginUpdateCriteria()
            ' The criterion is stored under the key "First" on the popup's collection source;
            ' BeginUpdateCriteria and EndUpdateCriteria around it apply the change as one update.
            cs.Criteria.Add("First", CriteriaOperator.Parse(crt))
            cs.EndUpdateCriteria()
            e.View = Application.CreateListView("Contacts_ListView", cs, True)
        End If
    End Sub
    ''' <summary>
    ''' Links each selected contact to the master unless a TechnologiesContacts record for the pair
    ''' already exists, then commits and refreshes like the other Add actions.
    ''' </summary>
    Private Sub aTechnologies_AddContacts_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aTechnologies_AddContacts.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim master As Technologies = TryCast(CType(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, Technologies)
        For Each obj As Contacts In e.PopupWindow.View.SelectedObjects
            ' The popup's contact is brought into this object space before the duplicate check, as
            ' in the other Add handlers.
            If os.FindObject(Of TechnologiesContacts)(CriteriaOperator.Parse("Technologies=? AND Contacts=?", master, os.GetObject(obj))) IsNot Nothing Then Continue For
            Dim TechnologiesContacts As TechnologiesContacts = New TechnologiesContacts(os.Session)
            With TechnologiesContacts
                .Contacts = os.GetObject(obj)
                .Technologies = master
            End With
        Next
        os.CommitChanges()
        Dim nested As NestedFrame = TryCast(Frame, NestedFrame)
        If Not nested Is Nothing Then
            nested.View.ObjectSpace.Refresh()
        End If
    End Sub
End Class

' Adds two popup actions that exchange contact data between the application's Contacts objects and
' Outlook through Office interop. For each action, the popup setup first deletes every stored
' Contacts_OutlookFolderContact record, then opens a detail view on a new Contacts_SysncOutlook
' object whose settings the matching Execute handler reads to pick a direction and an overwrite
' mode. The two sides are linked by the contact's Oid, written into the Outlook item's User1 field
' and found again with Items.Find, and by the folder EntryID stored on the contact. Both Execute
' handlers turn off persistence validation and drive the shared _WaitFormClass through Initwork,
' one DoWork per item and FinalWork, restoring validation in Finally.
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.ExpressApp.Security
Imports VELTEVIK.Core.Security
Imports System.ComponentModel
Imports System.Linq
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.XtraEditors.Controls
Imports System.Drawing
Imports DevExpress.XtraEditors.Repository
Imports AlroNix.Module
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module.Objects
Imports AlroNix.Module.Common
Imports VELTEVIK.Core.Classes
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Validation
Imports System.IO
Imports Microsoft.Office.Interop.Outlook

''' <summary>
''' Extends the base contacts controller from AlroNix.Module with the two Outlook actions; the base
''' type supplies the DoWork, InitWork and FinalWork events wired below.
''' </summary>
Public Class ContactsVC
    Inherits AlroNix.Module.ContactsVC

    'Required by the Controllers Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Exports selected contacts to Outlook or moves data between selected contacts and their
    ''' linked Outlook items, depending on the popup's SyscType.
    ''' </summary>
    Friend WithEvents aContacts_SysncToOutlook As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    ''' <summary>
    ''' Works over every item of one chosen Outlook folder rather than over the view's selection.
    ''' </summary>
    Friend WithEvents aContacts_SysncFromOutlook As DevExpress.ExpressApp.Actions.PopupWindowShowAction

    ''' <summary>
    ''' One instance per controller, used directly by both Execute handlers and also attached to the
    ''' base events while a Contacts view is active.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Runs the parameterless constructor first so the actions exist and are registered before
        ' this controller joins the designer container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The components container owns both actions, so disposing it releases them as well.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Controllers Designer
    'It can be modified using the Controllers Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aContacts_SysncToOutlook = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aContacts_SysncFromOutlook = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aContacts_SysncToOutlook
        '
        Me.aContacts_SysncToOutlook.AcceptButtonCaption = Nothing
        Me.aContacts_SysncToOutlook.CancelButtonCaption = Nothing
        Me.aContacts_SysncToOutlook.Caption = "aContacts_SysncToOutlook"
        Me.aContacts_SysncToOutlook.Category = ""
        Me.aContacts_SysncToOutlook.ConfirmationMessage = Nothing
        Me.aContacts_SysncToOutlook.Id = "aContacts_SysncToOutlook"
        Me.aContacts_SysncToOutlook.ImageName = Nothing
        Me.aContacts_SysncToOutlook.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.Independent
        Me.aContacts_SysncToOutlook.Shortcut = Nothing
        Me.aContacts_SysncToOutlook.Tag = Nothing
        Me.aContacts_SysncToOutlook.TargetObjectsCriteria = Nothing
        Me.aContacts_SysncToOutlook.TargetObjectType = GetType(Contacts)
        Me.aContacts_SysncToOutlook.TargetViewId = Nothing
        Me.aContacts_SysncToOutlook.ToolTip = Nothing
        Me.aContacts_SysncToOutlook.TypeOfView = Nothing
        '
        'aContacts_SysncFromOutlook
        '
        Me.aContacts_SysncFromOutlook.AcceptButtonCaption = Nothing
        Me.aContacts_SysncFromOutlook.CancelButtonCaption = Nothing
        Me.aContacts_SysncFromOutlook.Caption = "aContacts_SysncFromOutlook"
        Me.aContacts_SysncFromOutlook.Category = ""
        Me.aContacts_SysncFromOutlook.ConfirmationMessage = Nothing
        Me.aContacts_SysncFromOutlook.Id = "aContacts_SysncFromOutlook"
        Me.aContacts_SysncFromOutlook.ImageName = Nothing
        Me.aContacts_SysncFromOutlook.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.Independent
        Me.aContacts_SysncFromOutlook.Shortcut = Nothing
        Me.aContacts_SysncFromOutlook.Tag = Nothing
        Me.aContacts_SysncFromOutlook.TargetObjectsCriteria = Nothing
        Me.aContacts_SysncFromOutlook.TargetObjectType = GetType(Contacts)
        Me.aContacts_SysncFromOutlook.TargetViewId = Nothing
        Me.aContacts_SysncFromOutlook.ToolTip = Nothing
        Me.aContacts_SysncFromOutlook.TypeOfView = Nothing

    End Sub

    ''' <summary>
    ''' Actions must be built by InitializeComponent before RegisterActions can hand them to the
    ''' framework; swapping these two calls would register an empty set.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' The Like pattern matches any view id that starts with "Contacts_", for example
        ' "Contacts_ListView", but not "Customers_ListView", so the progress handlers only serve
        ' contact views.
        If View.Id Like "Contacts_*" Then
            ' Attaching the handlers to the base events lets the base controller's work run report
            ' through the same _WaitFormClass instance.
            AddHandler DoWork, AddressOf _WaitFormClass.DoWork
            AddHandler InitWork, AddressOf _WaitFormClass.Initwork
            AddHandler FinalWork, AddressOf _WaitFormClass.FinalWork
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Uses the same test as OnActivated so each detach pairs with an earlier attach and
        ' handlers do not pile up across repeated activations.
        If View.Id Like "Contacts_*" Then
            RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
            RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
            RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork
        End If
    End Sub
#Region " aContacts_SysncToOutlook_CustomizePopupWindowParams "
    ''' <summary>
    ''' Builds the settings popup for exporting; if any step throws, the message box reports it and
    ''' no popup view is assigned.
    ''' </summary>
    Private Sub aContacts_SysncToOutlook_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aContacts_SysncToOutlook.CustomizePopupWindowParams
        Try
            ' This object space belongs to the popup view and is not committed here; the popup
            ' settings object lives only in it.
            Dim _Os = CType(Application.CreateObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            'xoa folder id da chon
            Dim _OsDelete = CType(Application.CreateObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            ' A separate object space is used for the deletion so that removing all stored folder
            ' records can be committed on its own without leaving pending deletions in the popup's
            ' object space.
            Dim _XpCollection As New XPCollection(Of Contacts_OutlookFolderContact)(_OsDelete.Session)
            If _XpCollection.Count > 0 Then
                _OsDelete.Delete(_XpCollection)
            End If
            _OsDelete.CommitChanges()
            _OsDelete.Dispose()
            'end xoa folder id
            Dim aContacts_SysncOutlook = _Os.CreateObject(Of Contacts_SysncOutlook)()
            ' Passing True makes the detail view the root of its object space, so the popup
            ' controls the lifetime of _Os.
            e.View = Application.CreateDetailView(_Os, "Contacts_SysncOutlook_DetailView", True, aContacts_SysncOutlook)
        Catch ex As System.Exception
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    Private Sub aContacts_SysncToOutlook_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aContacts_SysncToOutlook.Execute
        Try
            ' Validation is switched off so that saving contacts changed during sync is not
            ' blocked by validation rules; the Finally block reactivates it with the same key.
            Frame.GetController(Of PersistenceValidationController)().Active.SetItemValue("", False)
            ' Changes to contacts are made in the current view's object space, not the popup's, so
            ' the final commit persists them for this view.
            Dim _Os = CType(View.ObjectSpace, XPObjectSpace)
            Dim _needcomit = False
            ' The first selected object of the popup's detail view is its Contacts_SysncOutlook
            ' settings; if the cast yields Nothing, the first member access below throws and the
            ' Catch reports it.
            Dim _Contacts_SysncOutlook = TryCast(e.PopupWindow.View.SelectedObjects(0), Contacts_SysncOutlook)
            Dim ns As [NameSpace]
            Dim olApp As New Microsoft.Office.Interop.Outlook.Application
            ns = olApp.GetNamespace("MAPI")
            ' Logs on without showing a profile dialog and in a new session, so the sync does not
            ' stop for user input.
            ns.Logon(,, False, True)
            ' Progress total is the number of selected contacts; with no selection the loops below
            ' do nothing.
            Me._WaitFormClass.Initwork(0, 1, View.SelectedObjects.Count)
            Select Case _Contacts_SysncOutlook.SyscType
                Case eSyscType.SPZtoOutlook
                    '*****************************************************************
                    'dong bo giu ly va danh ba di dong
                    '*****************************************************************
                    Dim _MAPIFolderTarget = ns.GetFolderFromID(_Contacts_SysncOutlook.Contacts_OutlookFolderContact.EntryID)
                    For Each Item As Contacts In View.SelectedObjects
                        ' DoWork runs before the IsOutlookSync test so progress advances for every
                        ' selected contact, including ones that are skipped.
                        Me._WaitFormClass.DoWork()
                        If Item.IsOutlookSync Then
                            Dim _ImagePath As String = Path.GetTempPath & Item.Oid.ToString & ".jpg"

                            ' CreateItem makes a new contact item in the default contacts folder;
                            ' it is moved to the chosen folder after saving.
                            Dim _ContactItem As ContactItem = olApp.CreateItem(OlItemType.olContactItem)
                            With _ContactItem
                                .FirstName = Item.FirstName
                                .LastName = Item.LastName

                                .Email1Address = Item.Email
                                .Birthday = Item.Birthday
                                .JobTitle = Item.Position

                                .BusinessTelephoneNumber = Item.BusinessTelephoneNumber
                                .BusinessFaxNumber = Item.BusinessFaxNumber
                                .HomeFaxNumber = Item.HomeFaxNumber
                                .MobileTelephoneNumber = Item.MobileTelephoneNumber
                                ' Address and company fields are only copied when the related
                                ' object exists, so a missing address or customer leaves those
                                ' Outlook fields empty.
                                If Not Item.Address1 Is Nothing Then
                                    .BusinessAddress = Item.Address1.FullAddress
                                    .BusinessAddressCity = Item.Address1.City
                                    If Not Item.Address1.Country Is Nothing Then .BusinessAddressCountry = Item.Address1.Country.Name
                                    .BusinessAddressPostalCode = Item.Address1.ZipPostal
                                    .BusinessAddressState = Item.Address1.StateProvince
                                    .BusinessAddressStreet = Item.Address1.Street
                                End If
                                If Not Item.Customers Is Nothing Then
                                    .Companies = Item.Customers.FullName
                                    .CompanyName = Item.Customers.Name
                                End If

                            End With

                            ' User1 carries the contact's Oid; later syncs find this Outlook item
                            ' again with a filter on User1.
                            _ContactItem.User1 = Item.Oid.ToString
                            ' The item is saved before it is moved, so a persisted item is what
                            ' lands in the target folder.
                            _ContactItem.Save()
                            _ContactItem.Move(_MAPIFolderTarget)
                            If File.Exists(_ImagePath) Then File.Delete(_ImagePath)
                            ' Storing the folder EntryID on the contact lets the reverse direction
                            ' open the right folder for that contact later.
                            Item.ContactItemFolderEntryID_Outlook = _MAPIFolderTarget.EntryID
                        End If
                    Next
                    ' Commit is needed because each exported contact was changed by the EntryID
                    ' assignment above.
                    _needcomit = True
                Case eSyscType.OutlooktoSPZ
                    ' Only the two listed overwrite modes do anything; any other value leaves both
                    ' sides untouched.
                    Select Case _Contacts_SysncOutlook.OverWriteDataType
                        Case eOverWriteDataType.OverWriteAlroNixData
                            '1.giu khong thay doi , thay doi data
                            For Each item As Contacts In View.SelectedObjects
                                Me._WaitFormClass.DoWork()
                                Dim _ImagePath As String = Path.GetTempPath & item.Oid.ToString & ".jpg"
                                ' Each contact opens its own stored folder, so contacts exported
                                ' to different folders are all reached.
                                Dim _MAPIFolderTarget = ns.GetFolderFromID(item.ContactItemFolderEntryID_Outlook)
                                Dim _Items = _MAPIFolderTarget.Items
                                ' For a contact whose Oid prints as g, the filter reads [User1] =
                                ' 'g', matching the item written during export; a contact with no
                                ' matching item is skipped.
                                Dim _sFilter As String = "[User1] = '" & item.Oid.ToString & "'"
                                Dim _ItemContact As ContactItem = _Items.Find(_sFilter)
                                If Not _ItemContact Is Nothing Then
                                    With _ItemContact
                                        .FirstName = item.FirstName
                                        .LastName = item.LastName

                                        .Email1Address = item.Email
                                        .Birthday = item.Birthday
                                        .JobTitle = item.Position

                                        .BusinessTelephoneNumber = item.BusinessTelephoneNumber
                                        .BusinessFaxNumber = item.BusinessFaxNumber
                                        .HomeFaxNumber = item.HomeFaxNumber
                                        .MobileTelephoneNumber = item.MobileTelephoneNumber
                                        If Not item.Address1 Is Nothing Then
                                            .BusinessAddress = item.Address1.FullAddress
                                            .BusinessAddressCity = item.Address1.City
                                            If Not item.Address1.Country Is Nothing Then .BusinessAddressCountry = item.Address1.Country.Name
                                            .BusinessAddressPostalCode = item.Address1.ZipPostal
                                            .BusinessAddressState = item.Address1.StateProvince
                                            .BusinessAddressStreet = item.Address1.Street
                                        End If
                                        If Not item.Customers Is Nothing Then
                                            .Companies = item.Customers.FullName
                                            .CompanyName = item.Customers.Name
                                        End If

                                    End With
                                    If File.Exists(_ImagePath) Then File.Delete(_ImagePath)
                                    _ItemContact.Save()
                                End If
                            Next
                        ' This mode copies the linked Outlook item's fields back into the contact,
                        ' which is why the commit flag is set afterwards.
                        Case eOverWriteDataType.OverWriteOutlookData
                            '2.giu nguyen data thay doi thog tin outlook

                            For Each item As Contacts In View.SelectedObjects
                                Me._WaitFormClass.DoWork()
                                Dim _MAPIFolderTarget = ns.GetFolderFromID(item.ContactItemFolderEntryID_Outlook)
                                Dim _Items = _MAPIFolderTarget.Items
                                Dim _sFilter As String = "[User1] = '" & item.Oid.ToString & "'"
                                Dim _ItemContact As ContactItem = _Items.Find(_sFilter)
                                If Not _ItemContact Is Nothing Then
                                    Dim _ImagePath As String = Path.GetTempPath & item.Oid.ToString & ".jpg"
                                    With item
                                        .FirstName = _ItemContact.FirstName
                                        .LastName = _ItemContact.LastName
                                        .Email = _ItemContact.Email1Address
                                        .Birthday = _ItemContact.Birthday
                                        .Position = _ItemContact.JobTitle

                                        .BusinessTelephoneNumber = _ItemContact.BusinessTelephoneNumber
                                        .BusinessFaxNumber = _ItemContact.BusinessFaxNumber
                                        .HomeFaxNumber = _ItemContact.HomeFaxNumber
                                        .MobileTelephoneNumber = _ItemContact.MobileTelephoneNumber
                                        ' A new Address and a new Country are created in this
                                        ' object space on every pass rather than reusing the
                                        ' contact's existing ones.
                                        Dim _Address = New Address(_Os.Session)
                                        _Address.City = _ItemContact.BusinessAddressCity
                                        Dim _Country = New Country(_Os.Session)
                                        _Country.Name = _ItemContact.BusinessAddressCountry
                                        _Address.Country = _Country
                                        _Address.ZipPostal = _ItemContact.BusinessAddressPostalCode
                                        _Address.StateProvince = _ItemContact.BusinessAddressState
                                        _Address.Street = _ItemContact.BusinessAddressStreet
                                        .Address1 = _Address
                                        ' The customer is matched by FullName against the Outlook
                                        ' Companies text; with no match or empty text the contact
                                        ' keeps its current customer.
                                        If Not String.IsNullOrEmpty(_ItemContact.Companies) Then
                                            Dim _Customers = _Os.FindObject(Of Customers)(CriteriaOperator.Parse("FullName=?", _ItemContact.Companies))
                                            If Not _Customers Is Nothing Then
                                                ' GetObject returns the customer as an instance of
                                                ' _Os, so the reference assigned to the contact
                                                ' belongs to the same session.
                                                .Customers = _Os.GetObject(Of Customers)(_Customers)
                                            End If
                                        End If

                                    End With

                                End If
                            Next
                            _needcomit = True
                    End Select


            End Select

            ' One commit at the end persists all changed contacts together; if any item throws
            ' first, nothing from this run is committed here.
            If _needcomit Then
                _Os.CommitChanges()
            End If
        Catch ex As System.Exception
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            ' FinalWork and the validation reset sit in Finally so progress closes and validation
            ' returns even after an error.
            Me._WaitFormClass.FinalWork()
            Frame.GetController(Of PersistenceValidationController)().Active.SetItemValue("", True)
        End Try
    End Sub

#End Region
#Region " aContacts_SysncFromOutlook_CustomizePopupWindowParams "
    ''' <summary>
    ''' Same preparation as the export popup, but the settings object is marked as coming from
    ''' Outlook before the view is shown.
    ''' </summary>
    Private Sub aContacts_SysncFromOutlook_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aContacts_SysncFromOutlook.CustomizePopupWindowParams
        Try
            Dim _Os = CType(Application.CreateObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            'xoa folder id da chon
            Dim _OsDelete = CType(Application.CreateObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            Dim _XpCollection As New XPCollection(Of Contacts_OutlookFolderContact)(_OsDelete.Session)
            If _XpCollection.Count > 0 Then
                _OsDelete.Delete(_XpCollection)
            End If
            _OsDelete.CommitChanges()
            _OsDelete.Dispose()
            'end xoa folder id
            Dim aContacts_SysncOutlook = _Os.CreateObject(Of Contacts_SysncOutlook)()
            aContacts_SysncOutlook.IsFromOutlook = True
            ' SyscType is preset here, although the import Execute handler below branches only on
            ' OverWriteDataType.
            aContacts_SysncOutlook.SyscType = eSyscType.SPZtoOutlook
            e.View = Application.CreateDetailView(_Os, "Contacts_SysncOutlook_DetailView", True, aContacts_SysncOutlook)
        Catch ex As System.Exception
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    Private Sub aContacts_SysncFromOutlook_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aContacts_SysncFromOutlook.Execute
        Try
            Frame.GetController(Of PersistenceValidationController)().Active.SetItemValue("", False)
            Dim _Os = CType(View.ObjectSpace, XPObjectSpace)
            Dim _needcomit = False
            ' Reads the popup's settings object; the chosen folder record on it gives the Outlook
            ' folder to walk.
            Dim _Contacts_SysncOutlook = TryCast(e.PopupWindow.View.SelectedObjects(0), Contacts_SysncOutlook)
            Dim ns As [NameSpace]
            Dim olApp As New Microsoft.Office.Interop.Outlook.Application
            ns = olApp.GetNamespace("MAPI")
            ns.Logon(,, False, True)
            Dim _MAPIFolderTarget = ns.GetFolderFromID(_Contacts_SysncOutlook.Contacts_OutlookFolderContact.EntryID)
            Dim _Items = _MAPIFolderTarget.Items
            ' Progress total is the number of items in the chosen folder, since this action walks
            ' the folder rather than the selection.
            Me._WaitFormClass.Initwork(0, 1, _Items.Count)
            Select Case _Contacts_SysncOutlook.OverWriteDataType
                Case eOverWriteDataType.OverWriteAlroNixData
                    '1.giu khong thay doi , thay doi data
                    For Each item As ContactItem In _Items
                        Me._WaitFormClass.DoWork()
                        ' Finds the contact whose Oid equals the item's User1; an item with no
                        ' matching contact is deleted from Outlook.
                        Dim _ItemDelete = _Os.FindObject(Of Contacts)(CriteriaOperator.Parse("Oid=?", item.User1))
                        If _ItemDelete Is Nothing Then
                            item.Delete()
                        Else
                            Dim _ImagePath As String = Path.GetTempPath & _ItemDelete.Oid.ToString & ".jpg"
                            With item
                                .FirstName = _ItemDelete.FirstName
                                .LastName = _ItemDelete.LastName
                                .Email1Address = _ItemDelete.Email

                                .Birthday = _ItemDelete.Birthday
                                .JobTitle = _ItemDelete.Position

                                .BusinessTelephoneNumber = _ItemDelete.BusinessTelephoneNumber
                                .BusinessFaxNumber = _ItemDelete.BusinessFaxNumber
                                .HomeFaxNumber = _ItemDelete.HomeFaxNumber
                                .MobileTelephoneNumber = _ItemDelete.MobileTelephoneNumber
                                ' A picture is only added when the contact has a photo; AddPicture
                                ' receives the temporary path built from the contact's Oid.
                                If Not _ItemDelete.Photo Is Nothing Then
                                    item.AddPicture(_ImagePath)
                                End If
                                If Not _ItemDelete.Address1 Is Nothing Then
                                    .BusinessAddress = _ItemDelete.Address1.FullAddress
                                    .BusinessAddressCity = _ItemDelete.Address1.City
                                    If Not _ItemDelete.Address1.Country Is Nothing Then .BusinessAddressCountry = _ItemDelete.Address1.Country.Name
                                    .BusinessAddressPostalCode = _ItemDelete.Address1.ZipPostal
                                    .BusinessAddressState = _ItemDelete.Address1.StateProvince
                                    .BusinessAddressStreet = _ItemDelete.Address1.Street
                                End If
                                If Not _ItemDelete.Customers Is Nothing Then
                                    .Companies = _ItemDelete.Customers.FullName
                                    .CompanyName = _ItemDelete.Customers.Name
                                End If

                            End With
                            '**delete file image:
                            If File.Exists(_ImagePath) Then File.Delete(_ImagePath)
                            ' Only the Outlook item is saved in this mode; _needcomit stays False
                            ' in this method, so no contact changes are committed.
                            item.Save()
                        End If
                    Next
                ' This mode pulls Outlook data into contacts, creating a contact for any item
                ' whose User1 matches none.
                Case eOverWriteDataType.OverWriteOutlookData
                    '2.giu nguyen data thay doi thog tin outlook
                    For Each ItemContact As ContactItem In _Items
                        Me._WaitFormClass.DoWork()
                        Dim _Contacts = _Os.FindObject(Of Contacts)(CriteriaOperator.Parse("Oid=?", ItemContact.User1))
                        If _Contacts Is Nothing Then
                            ' A new contact is created in the view's session so it can be
                            ' committed and linked back to its Outlook item below.
                            _Contacts = New Contacts(_Os.Session)
                        End If

                        Dim _ImagePath As String = Path.GetTempPath & _Contacts.Oid.ToString & ".jpg"
                        With _Contacts
                            .FirstName = ItemContact.FirstName
                            .LastName = ItemContact.LastName

                            .Email = ItemContact.Email1Address
                            .Birthday = ItemContact.Birthday
                            .Position = ItemContact.JobTitle

                            .BusinessTelephoneNumber = ItemContact.BusinessTelephoneNumber
                            .BusinessFaxNumber = ItemContact.BusinessFaxNumber
                            .HomeFaxNumber = ItemContact.HomeFaxNumber
                            .MobileTelephoneNumber = ItemContact.MobileTelephoneNumber
                            Dim _Address = New Address(_Os.Session)
                            _Address.City = ItemContact.BusinessAddressCity
                            Dim _Country = New Country(_Os.Session)
                            _Country.Name = ItemContact.BusinessAddressCountry
                            _Address.Country = _Country
                            _Address.ZipPostal = ItemContact.BusinessAddressPostalCode
                            _Address.StateProvince = ItemContact.BusinessAddressState
                            _Address.Street = ItemContact.BusinessAddressStreet
                            .Address1 = _Address
                            If Not String.IsNullOrEmpty(ItemContact.Companies) Then
                                Dim _Customers = _Os.FindObject(Of Customers)(CriteriaOperator.Parse("FullName=?", ItemContact.Companies))
                                If Not _Customers Is Nothing Then
                                    .Customers = _Os.GetObject(Of Customers)(_Customers)
                                End If
                            End If
                            ' Marks the contact for export and stores this folder's EntryID so the
                            ' export direction can find the same item later.
                            .IsOutlookSync = True
                            .ContactItemFolderEntryID_Outlook = _Contacts_SysncOutlook.Contacts_OutlookFolderContact.EntryID
                        End With
                        ' Commit happens per item, before User1 is written, so each Outlook item
                        ' only points at a contact already saved; an error later in the loop
                        ' leaves earlier items saved on both sides.
                        _Os.CommitChanges()
                        ' Writing the Oid back into User1 links a newly created contact to its
                        ' item for the next sync.
                        ItemContact.User1 = _Contacts.Oid.ToString
                        ItemContact.Save()
                    Next


            End Select


            ' _needcomit is never set in this method, so this block is skipped; the second mode
            ' has already committed per item.
            If _needcomit Then
                _Os.CommitChanges()
            End If
        Catch ex As System.Exception
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            ' Runs whether the loop finished or threw, closing progress and reactivating
            ' validation with the same key used to turn it off.
            Me._WaitFormClass.FinalWork()
            Frame.GetController(Of PersistenceValidationController)().Active.SetItemValue("", True)
        End Try
    End Sub


#End Region
End Class

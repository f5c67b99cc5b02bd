' Persistent XPO record of an outgoing Outlook e-mail with recipients, subject, HTML body,
' creation audit data, optional links to CRM records and a collection of attachment records.
' AfterConstruction stamps the creator and creation time when a new record is made. SendMail
' drives Outlook through COM: it builds a message in the Outbox, writes each attachment to a
' temporary file and attaches it, saves the message to obtain its EntryID, sends it and can commit
' the record. The eCRMEstate_Leads value controls which CRM link fields the appearance rules hide.
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Utils
Imports DevExpress.XtraReports.UI
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook

Imports System.Windows.Forms
Imports DevExpress.ExpressApp.Xpo

''' <summary>
''' With eCRMEstate_Leads = 0 only CRMEstate_Leads is hidden, with 1 CRM_Leads and CRM_Opportunities
''' are hidden, and with 2 all three link fields are hidden.
''' </summary>
<AppearanceAttribute("Hide CRMEstate_Leads", AppearanceItemType.ViewItem, "eCRMEstate_Leads=0", TargetItems:="CRMEstate_Leads", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)> _
<AppearanceAttribute("Hide CRM_Leads, CRM_Opportunities", AppearanceItemType.ViewItem, "eCRMEstate_Leads=1", TargetItems:="CRM_Leads;CRM_Opportunities", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)> _
<AppearanceAttribute("Hide CRM_Leads, CRM_Opportunities,eCRMEstate_Leads", AppearanceItemType.ViewItem, "eCRMEstate_Leads=2", TargetItems:="CRM_Leads;CRM_Opportunities;CRMEstate_Leads", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)> _
<DefaultClassOptions()> _
<NavigationItem("Outlook e-mail")>
Public Class OutlookEMail
    Inherits BaseObject

    Private _Recipients As String
    <Size(255)>
    <RuleRequiredField("OutlookEMail-Recipients", DefaultContexts.Save)>
    Public Property Recipients() As String
        Get
            Return _Recipients
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Recipients", _Recipients, value)
        End Set
    End Property

    Private _Subject As String
    <Size(255)> _
    <RuleRequiredField("OutlookEMail-Subject", DefaultContexts.Save)> _
    Public Property Subject() As String
        Get
            Return _Subject
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Subject", _Subject, value)
        End Set
    End Property

    Private _HTMLBody As String
    <Size(SizeAttribute.Unlimited)> _
    Public Property HTMLBody() As String
        Get
            Return _HTMLBody
        End Get
        Set(ByVal value As String)
            SetPropertyValue("HTMLBody", _HTMLBody, value)
        End Set
    End Property

    Private _EntryID As String
    <Size(255)> _
    <Browsable(False)>
    Public Property EntryID() As String
        Get
            Return _EntryID
        End Get
        Set(value As String)
            SetPropertyValue("EntryID", _EntryID, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    <NonCloneable()> _
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As User
    <NonCloneable()>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _OwnerUser As User
    Public Property OwnerUser As User
        Get
            Return _OwnerUser
        End Get
        Set(value As User)
            SetPropertyValue("OwnerUser", _OwnerUser, value)
        End Set
    End Property

    Public Sub New(session As DevExpress.Xpo.Session)
        MyBase.New(session)

        ' Sets the backing field directly, so no change notification is raised here.
        _EntryID = ""
    End Sub

    ''' <summary>
    ''' XPO calls AfterConstruction only for newly created objects, so the audit fields are set once
    ''' and not overwritten when a record is loaded.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

        Dim currentUser As User
        ' Loads the current security user by key through this object's own session, so the stored
        ' reference belongs to the same session as the e-mail.
        currentUser = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        ObjectCreated = GeneralFunction.GetSQLTime(Session)
        UserCreated = currentUser
    End Sub

    Private _CRM_Leads As CRM_Leads
    Public Property CRM_Leads() As CRM_Leads
        Get
            Return _CRM_Leads
        End Get
        Set(value As CRM_Leads)
            SetPropertyValue("CRM_Leads", _CRM_Leads, value)
        End Set
    End Property

    Private _CRM_Opportunities As CRM_Opportunities
    Public Property CRM_Opportunities() As CRM_Opportunities
        Get
            Return _CRM_Opportunities
        End Get
        Set(value As CRM_Opportunities)
            SetPropertyValue("CRM_Opportunities", _CRM_Opportunities, value)
        End Set
    End Property

    Private _CRMEstate_Leads As CRMEstate_Leads
    Public Property CRMEstate_Leads() As CRMEstate_Leads
        Get
            Return _CRMEstate_Leads
        End Get
        Set(value As CRMEstate_Leads)
            SetPropertyValue("CRMEstate_Leads", _CRMEstate_Leads, value)
        End Set
    End Property

    Private _eCRMEstate_Leads As eCRMEstate_Leads
    ''' <summary>
    ''' Posts the value as soon as it changes, so the appearance rules above re-evaluate and hide
    ''' the matching fields without leaving the editor.
    ''' </summary>
    <ImmediatePostData()>
    Public Property eCRMEstate_Leads() As eCRMEstate_Leads
        Get
            Return _eCRMEstate_Leads
        End Get
        Set(value As eCRMEstate_Leads)
            SetPropertyValue("eCRMEstate_Leads", _eCRMEstate_Leads, value)
        End Set
    End Property

    Private _OutlookEMailIn_Oid As String
    <Browsable(False)> _
    <VisibleInListView(False)> _
    <VisibleInDetailView(False)> _
    Public Property OutlookEMailIn_Oid() As String
        Get
            Return _OutlookEMailIn_Oid
        End Get
        Set(value As String)
            SetPropertyValue("OutlookEMailIn_Oid", _OutlookEMailIn_Oid, value)
        End Set
    End Property

    ''' <summary>
    ''' Other end of the OutlookEMail association on OutlookEMailAttachments; the collection is
    ''' filled by setting that reference.
    ''' </summary>
    <VisibleInListView(False)> _
    <Association("OutlookEMail-OutlookEMailAttachments", GetType(OutlookEMailAttachments))> _
    Public ReadOnly Property OutlookEMailAttachments() As XPCollection(Of OutlookEMailAttachments)
        Get
            Return GetCollection(Of OutlookEMailAttachments)("OutlookEMailAttachments")
        End Get
    End Property

    ''' <summary>
    ''' Works on the passed _OutlookEmail, not necessarily Me. The Outlook EntryID is written to the
    ''' record, and the record is committed only when _WithCommit is True; otherwise the caller must
    ''' commit _ObjectSpace.
    ''' </summary>
    Public Sub SendMail(ByVal _OutlookEmail As OutlookEMail, _ObjectSpace As XPObjectSpace, Optional ByVal _WithCommit As Boolean = False)
        Dim app As New Outlook.Application
        Dim mail As Outlook.MailItem = app.CreateItem(Outlook.OlItemType.olMailItem)
        Dim oNS As Outlook.NameSpace = app.GetNamespace("MAPI")
        ' The arguments after the profile and password are ShowDialog and NewSession, so Outlook
        ' may show its profile dialog.
        oNS.Logon(Missing.Value, Missing.Value, True, True)
        Dim oOutbox As Outlook.MAPIFolder = oNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderOutbox)
        ' Replaces the item from CreateItem with one created directly in the Outbox folder; all
        ' later settings apply to this Outbox item.
        mail = oOutbox.Items.Add(Outlook.OlItemType.olMailItem)
        mail.Subject = _OutlookEmail.Subject
        mail.To = _OutlookEmail.Recipients

        mail.HTMLBody = _OutlookEmail.HTMLBody

        If _OutlookEmail.OutlookEMailAttachments.Count > 0 Then
            For Each _OutlookEMailAttachments As OutlookEMailAttachments In _OutlookEmail.OutlookEMailAttachments
                ' Only the file name is kept and placed in the temp folder, e.g. FileName
                ' "C:\docs\a.pdf" becomes "<temp>\a.pdf". Two attachments with the same name reuse
                ' the path, but each is attached before the next one is written.
                Dim _File As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, System.IO.Path.GetFileName(_OutlookEMailAttachments.DocumentFileData.File.FileName))
                Dim bytes As System.IO.Stream
                bytes = New System.IO.FileStream(_File, System.IO.FileMode.Create)
                _OutlookEMailAttachments.DocumentFileData.File.SaveToStream(bytes)
                ' The stream must be closed before Outlook reads the file in Attachments.Add.
                bytes.Close()

                Dim objAttachs As Outlook.Attachments = mail.Attachments
                Dim oAttach As Outlook.Attachment = objAttachs.Add(_File)
                ' Outlook copies the file content when it is added, so the temporary copy can be
                ' removed right after attaching.
                If System.IO.File.Exists(_File) = True Then
                    System.IO.File.Delete(_File)
                End If

            Next
        End If

        ' The message is saved first because EntryID is read from the saved item right after; it
        ' is stored on the record before sending.
        mail.Save()
        _OutlookEmail.EntryID = mail.EntryID

        mail.UnRead = True
        mail.Send()

        If _WithCommit Then
            ' Save marks the record for persistence, and CommitChanges then writes it, including
            ' the new EntryID, to the database.
            _OutlookEmail.Save()
            _ObjectSpace.CommitChanges()
        End If
    End Sub

End Class

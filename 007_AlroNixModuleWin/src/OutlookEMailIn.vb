' Stores one incoming e-mail as a persistent XPO record that appears in the XAF UI under the
' "Outlook e-mail" navigation item. It holds sender, receiver, subject, body, received time, owner
' user, read and qualified flags, and an aggregated collection of attachment records.
' AfterConstruction sets the flags for a brand-new object, and OnSaving fills the creation time
' and creating user only on the first save. OutllokEmailInHasAttachments works out a display icon
' from the attachments collection each time it is read. Every stored property writes through
' SetPropertyValue, so XPO tracks each change.
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Utils
Imports System.Drawing
Imports DevExpress.Utils
Imports DevExpress.XtraReports.UI
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Windows.Forms
Imports DevExpress.ExpressApp

''' <summary>
''' EntryID is always hidden because the criterion "1=1" is always true. With
''' DeferredDeletion(False), deleting a record removes its row instead of marking it deleted.
''' </summary>
<DefaultClassOptions()>
<NavigationItem("Outlook e-mail")>
<Appearance("Hide EntryID", AppearanceItemType.ViewItem, "1=1", TargetItems:="EntryID", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<DeferredDeletion(False)>
<CreatableItem(False)>
Public Class OutlookEMailIn
    Inherits BaseObject

    ''' <summary>
    ''' The object is bound to the XPO session passed in here, and OnSaving uses that same session
    ''' to look up the current user and the time.
    ''' </summary>
    Public Sub New(session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        MyBase.AfterConstruction()

        ' A new incoming mail starts unread and not qualified.
        IsReaded = False
        Qualified = False
    End Sub

    ''' <summary>
    ''' The creation stamps are set on the first save, not at construction, so they record save
    ''' time. Later saves leave them unchanged.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        If Session.IsNewObject(Me) Then
            Dim currentUser As User
            ' The current security user is loaded again by its key inside this object's own
            ' session, because an XPO reference property must point to an object from the same
            ' session as its owner.
            currentUser = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
            ' The stamp comes from GeneralFunction.GetSQLTime called with this session, not from
            ' the local clock through Now.
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            UserCreated = currentUser
        End If
    End Sub

    Private _SenderName As String
    <Size(255)>
    Public Property SenderName() As String
        Get
            Return _SenderName
        End Get
        Set(ByVal value As String)
            ' SetPropertyValue stores the value in the backing field and raises the change
            ' notification that XPO and the UI rely on. The properties below follow the same
            ' pattern.
            SetPropertyValue("SenderName", _SenderName, value)
        End Set
    End Property

    Private _SenderEmailAddress As String
    <Size(255)>
    Public Property SenderEmailAddress() As String
        Get
            Return _SenderEmailAddress
        End Get
        Set(ByVal value As String)
            SetPropertyValue("SenderEmailAddress", _SenderEmailAddress, value)
        End Set
    End Property

    Private _EmailSubject As String
    <Size(255)>
    Public Property EmailSubject() As String
        Get
            Return _EmailSubject
        End Get
        Set(ByVal value As String)
            SetPropertyValue("EmailSubject", _EmailSubject, value)
        End Set
    End Property

    Private _EmailBody As String
    ''' <summary>
    ''' The unlimited size maps the body to an unbounded text column, unlike the 255-character
    ''' columns for sender and subject, so bodies longer than 255 characters still fit.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property EmailBody() As String
        Get
            Return _EmailBody
        End Get
        Set(ByVal value As String)
            SetPropertyValue("EmailBody", _EmailBody, value)
        End Set
    End Property

    Private _EntryID As String
    ''' <summary>
    ''' Browsable(False) also keeps EntryID out of property grids and column choosers, on top of the
    ''' appearance rule that hides its view items.
    ''' </summary>
    <Size(255)>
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
    ''' <summary>
    ''' NonCloneable leaves the creation time out of copies made by the XAF clone feature, so a copy
    ''' is a new object that gets its own stamp on its first save.
    ''' </summary>
    <NonCloneable()>
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As User
    ''' <summary>
    ''' The creating user is left out of clones for the same reason, so OnSaving sets it afresh for
    ''' the copy.
    ''' </summary>
    <NonCloneable()>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _ReceivedTime As Date
    Public Property ReceivedTime As Date
        Get
            Return _ReceivedTime
        End Get
        Set(value As Date)
            SetPropertyValue("ReceivedTime", _ReceivedTime, value)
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

    ''' <summary>
    ''' XPO maps the property name to the column name, so renaming it changes the database schema.
    ''' </summary>
    Private _ReceiverEmailAdress As String
    Public Property ReceiverEmailAdress() As String
        Get
            Return _ReceiverEmailAdress
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ReceiverEmailAdress", _ReceiverEmailAdress, value)
        End Set
    End Property

    Private _Qualified As Boolean
    Public Property Qualified() As Boolean
        Get
            Return _Qualified
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Qualified", _Qualified, value)
        End Set
    End Property

    Private _IsReaded As Boolean
    Public Property IsReaded() As Boolean
        Get
            Return _IsReaded
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsReaded", _IsReaded, value)
        End Set
    End Property

    ''' <summary>
    ''' Aggregated makes the attachments part of this mail, so they are edited together with it and
    ''' deleted together with it.
    ''' </summary>
    <VisibleInListView(False)>
    <Association("OutlookEMailIn-OutlookEMailAttachments", GetType(OutlookEMailAttachments))> _
    <Aggregated()> _
    Public ReadOnly Property OutlookEMailAttachments() As XPCollection(Of OutlookEMailAttachments)
        Get
            ' The string passed to GetCollection must equal the property name, or XPO cannot
            ' resolve the association.
            Return GetCollection(Of OutlookEMailAttachments)("OutlookEMailAttachments")
        End Get
    End Property

    ''' <summary>
    ''' A computed, read-only image that is not stored. It shows the attach icon when there are
    ''' attachments and "NoImage" when there are none. Reading Count loads the collection.
    ''' </summary>
    Public ReadOnly Property OutllokEmailInHasAttachments As Image
        Get
            Dim _Image As Image = Nothing
            ' Count is never negative, so exactly one of the two checks is true and sets _Image.
            ' For example, a mail with 2 attachments gets the attach icon, and one with 0 gets
            ' "NoImage".
            If Me.OutlookEMailAttachments.Count > 0 Then _
               _Image = ImageLoader.Instance.GetImageInfo("Action_FileAttachment_Attach").Image

            If Me.OutlookEMailAttachments.Count = 0 Then _
             _Image = ImageLoader.Instance.GetImageInfo("NoImage").Image
            Return _Image
        End Get
    End Property

End Class

' Stores a file attached to a CRM_Leads record, along with a status, two grouping texts, a short
' name, a description and the file's own created and modified dates. FileAttachmentBase supplies
' the file itself. This class adds three things: the link to the lead, creation stamps that
' OnSaving writes on the first save, and a list icon that ImageType works out from the file's
' extension. Setting CRM_Leads goes through a named association, so XPO keeps the lead's side of
' that link in step.
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports System.Windows.Forms

''' <summary>
''' These attributes keep the class out of the navigation menu and the New action, so these records
''' are not opened or created from the main menus.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class CRM_LeadsDocumentation
    Inherits DevExpress.Persistent.BaseImpl.FileAttachmentBase

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Creation stamps are written on the first save only. IsNewObject is true until the object has
    ''' been committed once, so later edits leave ObjectCreated and UserCreated unchanged.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user is looked up again by key in this object's session. An XPO
            ' reference must belong to the same session as the object that holds it, so
            ' SecuritySystem.CurrentUser itself is not assigned.
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    ''' <summary>
    ''' XPO pairs this reference with the other end of the link by the association name, so the name
    ''' must stay identical on both sides.
    ''' </summary>
    <Association("CRM_Leads-CRM_LeadsDocumentation", GetType(CRM_Leads))> _
    Public Property CRM_Leads() As CRM_Leads
        Get
            Return _CRM_Leads
        End Get
        Set(ByVal value As CRM_Leads)
            ' SetPropertyValue updates the field and raises change notification only when the
            ' value differs. For this association reference it also moves the object between the
            ' old and new lead's collections.
            SetPropertyValue(Of CRM_Leads)("CRM_Leads", _CRM_Leads, value)
        End Set
    End Property

    Private _CRM_Leads As CRM_Leads

    Public Property Status() As eProductsDocumentationStatus
        Get
            Return _Status
        End Get
        Set(ByVal value As eProductsDocumentationStatus)
            SetPropertyValue(Of eProductsDocumentationStatus)("Status", _Status, value)
        End Set
    End Property

    Private _Status As eProductsDocumentationStatus

    ''' <summary>
    ''' RowGroup1 and RowGroup2 are free text with no checks or defaults, so a new record starts
    ''' with both as Nothing.
    ''' </summary>
    Public Property RowGroup1() As String
        Get
            Return _RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowGroup1", _RowGroup1, value)
        End Set
    End Property

    Private _RowGroup1 As String

    Public Property RowGroup2() As String
        Get
            Return _RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowGroup2", _RowGroup2, value)
        End Set
    End Property

    Private _RowGroup2 As String

    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Private _ShortName As String

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

    Private _Description As String

    ''' <summary>
    ''' FileCreated and FileModified are not set anywhere in this class and default to
    ''' DateTime.MinValue. They are separate from ObjectCreated, which OnSaving stamps.
    ''' </summary>
    Public Property FileCreated() As DateTime
        Get
            Return _FileCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("FileCreated", _FileCreated, value)
        End Set
    End Property

    Private _FileCreated As DateTime

    Public Property FileModified() As DateTime
        Get
            Return _FileModified
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("FileModified", _FileModified, value)
        End Set
    End Property

    Private _FileModified As DateTime

    ''' <summary>
    ''' NonCloneable keeps a cloned copy from inheriting the original's creation time. Because the
    ''' copy is new, OnSaving gives it its own stamp when it is first saved.
    ''' </summary>
    <NonCloneable()> _
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _ObjectCreated As DateTime

    <NonCloneable()> _
    Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _UserCreated As DevExpress.Persistent.BaseImpl.User


    ''' <summary>
    ''' ImageType is computed on every read and never stored. It is hidden in the detail view. The
    ''' extension is lowercased before matching: for example, "Offer.DOCX" becomes ".docx" and gets
    ''' the DOC image. A record without a file gets an empty string and falls to Case Else.
    ''' </summary>
    <VisibleInDetailView(False)> _
    Public ReadOnly Property ImageType() As Image
        Get
            Dim ext As String = If(File Is Nothing, String.Empty, LCase(Path.GetExtension(File.FileName)))

            Select Case ext
                Case ".xls", ".xlsx"
                    Return ImageLoader.Instance.GetImageInfo("XLS").Image
                Case ".doc", ".docx"
                    Return ImageLoader.Instance.GetImageInfo("DOC").Image
                Case ".pdf"
                    Return ImageLoader.Instance.GetImageInfo("PDF").Image
                Case ".txt"
                    Return ImageLoader.Instance.GetImageInfo("NoImage").Image
                Case Else
                    Return ImageLoader.Instance.GetImageInfo("NoImage").Image
            End Select
        End Get
    End Property
End Class

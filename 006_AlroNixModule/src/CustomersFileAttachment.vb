' Stores one file attached to a Customers record in XPO, together with descriptive metadata, a
' status and two grouping strings. On its first save it stamps a creation time and the current
' user, and it derives a file-type icon from the attached file's extension for list views. Every
' writable property goes through SetPropertyValue, so XPO sees each change and marks the object as
' modified before it is committed.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports System.Drawing.Drawing2D
Imports System.IO

''' <summary>
''' NavigationItem(False) and CreatableItem(False) keep this type out of the navigation and New
''' menus, so users reach records through their Customers owner.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
Public Class CustomersFileAttachment
    Inherits FileAttachmentBase

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        ' IsNewObject is true only until the first commit, so the creation time and user are
        ' written once and later saves leave them unchanged.
        If (Session.IsNewObject(Me)) Then
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user is fetched again by key in this object's own Session, so the stored
            ' reference lives in the same session as the attachment, as XPO requires for
            ' references.
            Me.UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If

    End Sub

    Private _FileType As String
    Private _Customers As Customers
    Private _Status As eProductsDocumentationStatus
    Private _RowGroup1 As String
    Private _RowGroup2 As String
    Private _ShortName As String
    Private _Description As String
    Private _FileCreated As DateTime
    Private _FileModified As DateTime
    Private _ObjectCreated As DateTime
    Private _UserCreated As User


    ''' <summary>
    ''' The association name links this reference to the matching collection on the Customers side,
    ''' and Browsable(false) hides the owner from editors.
    ''' </summary>
    <Browsable(false), Association("Customers-CustomersFileAttachment", GetType(Customers))>
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

    Public Property FileType As String
        Get
            Return _FileType
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("FileType", _FileType, value)
        End Set
    End Property

    Public Property Status As eProductsDocumentationStatus
        Get
            Return _Status
        End Get
        Set(value As eProductsDocumentationStatus)
            SetPropertyValue(Of eProductsDocumentationStatus)("Status", _Status, value)
        End Set
    End Property

    Public Property RowGroup1 As String
        Get
            Return _RowGroup1
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("RowGroup1", _RowGroup1, value)
        End Set
    End Property

    Public Property RowGroup2 As String
        Get
            Return _RowGroup2
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("RowGroup2", _RowGroup2, value)
        End Set
    End Property

    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

    Public Property FileCreated() As DateTime
        Get
            Return _FileCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("FileCreated", _FileCreated, value)
        End Set
    End Property

    Public Property FileModified() As DateTime
        Get
            Return _FileModified
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("FileModified", _FileModified, value)
        End Set
    End Property

    ''' <summary>
    ''' NonCloneable keeps this stamp, and UserCreated below, from being copied when XAF clones a
    ''' record, so a clone gets fresh values in OnSaving.
    ''' </summary>
    <NonCloneable>
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    <NonCloneable>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    ''' <summary>
    ''' The icon is worked out on every read from the current file and has no setter or backing
    ''' field.
    ''' </summary>
    <VisibleInDetailView(False)>
    Public ReadOnly Property ImageType() As Image
        Get
            Dim result As Image
            ' With no file, GetExtension gets an empty string and Case Else returns NoImage.
            ' Matching is case-sensitive and lists only all-lower or all-upper forms, so
            ' "plan.XLSX" gets the XLS icon while "plan.Xlsx" gets NoImage.
            Select Case Path.GetExtension(If(Me.File Is Nothing, "", Me.File.FileName))
                Case ".xlsx", ".xls", ".XLS", ".XLSX"
                    result = DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("XLS").Image
                    Exit Select
                Case ".docx", ".doc", ".DOC", ".DOCX"
                    result = DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("DOC").Image
                    Exit Select
                Case ".pdf", ".PDF"
                    result = DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("PDF").Image
                    Exit Select
                ' Text files get the same NoImage icon as any unlisted extension.
                Case ".txt", ".TXT"
                    result = DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("NoImage").Image
                    Exit Select
                Case Else
                    result = DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("NoImage").Image
                    Exit Select
            End Select
            Return result
        End Get
    End Property

End Class

' Documentation file attached to a product group rather than to one product. It carries the same
' status, row-group, naming, file-date and audit fields as the per-product attachment. On creation
' the status is set to public, the first save records the database time and the current user, and
' ImageType turns the attached file's extension into an icon for list display. The ProductsGroups
' association makes each attachment belong to one group's documentation collection.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Security

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class ProductsGroupsDocumentations
    Inherits DevExpress.Persistent.BaseImpl.FileAttachmentBase

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' The status default applies only to newly created records; a record loaded from storage
        ' keeps whatever status was saved.
        Status = eProductsDocumentationStatus.ePublic
    End Sub

    Protected Overloads Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' New-object check: the creation stamps are written on the first commit only and stay
        ' fixed afterwards.
        If Session.IsNewObject(Me) Then
            ' The creation time is read through GeneralFunction.GetSQLTime with this session
            ' instead of the local clock.
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The user object is looked up by key within this session, since an object loaded in
            ' another session cannot be assigned to an XPO reference.
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    Private _ProductsGroups As ProductsGroups
    ''' <summary>
    ''' The association name links this side to the group's collection and must match the name
    ''' declared there.
    ''' </summary>
    <Persistent()> _
    <AssociationAttribute("ProductsGroups-ProductsGroupsDocumentations")> _
    Public Property ProductsGroups() As ProductsGroups
        Get
            Return _ProductsGroups
        End Get
        Set(ByVal value As ProductsGroups)
            SetPropertyValue("ProductsGroups", _ProductsGroups, value)
        End Set
    End Property

    Private _Status As eProductsDocumentationStatus
    Public Property Status() As eProductsDocumentationStatus
        Get
            Return _Status
        End Get
        Set(ByVal value As eProductsDocumentationStatus)
            SetPropertyValue("Status", _Status, value)
        End Set
    End Property

    Private _RowGroup1 As String
    Public Property RowGroup1() As String
        Get
            Return _RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RowGroup1", _RowGroup1, value)
        End Set
    End Property

    Private _RowGroup2 As String
    Public Property RowGroup2() As String
        Get
            Return _RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RowGroup2", _RowGroup2, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    Private _FileCreated As Date
    Public Property FileCreated() As Date
        Get
            Return _FileCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("FileCreated", _FileCreated, value)
        End Set
    End Property
    Private _FileModified As Date
    Public Property FileModified() As Date
        Get
            Return _FileModified
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("FileModified", _FileModified, value)
        End Set
    End Property
    Private _ObjectCreated As Date
    ''' <summary>
    ''' Marked NonCloneable, so a cloned attachment does not copy this timestamp and gets its own on
    ''' its first save.
    ''' </summary>
    <NonCloneable()> _
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal Value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, Value)
        End Set
    End Property
    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    ''' <summary>
    ''' Also NonCloneable, so the copy is attributed to the user who saves it and not to the
    ''' original creator.
    ''' </summary>
    <NonCloneable()> _
    Public Property UserCreated As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(ByVal Value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue("UserCreated", _UserCreated, Value)
        End Set
    End Property

    <VisibleInDetailViewAttribute(False)> _
    Public ReadOnly Property ImageType As System.Drawing.Image
        Get
            ' Matching is case-insensitive because the extension is lowercased first. For example,
            ' Scan.DOCX becomes .docx and maps to the DOC icon, and a record with no file falls
            ' through to NoImage.
            Select Case LCase(System.IO.Path.GetExtension(If(Me.File Is Nothing, "", Me.File.FileName)))
                Case ".xls", ".xlsx"
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("XLS").Image
                Case ".doc", ".docx"
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("DOC").Image
                Case ".pdf"
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("PDF").Image
                ' Plain text shares the NoImage icon with all unlisted extensions.
                Case ".txt"
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("NoImage").Image
                Case Else
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("NoImage").Image
            End Select
        End Get
    End Property
End Class

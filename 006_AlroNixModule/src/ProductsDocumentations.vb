' File attachment for a single product. It stores a publication status, two free-text row groups,
' a short name, a description, file dates and audit stamps. New records start as public, and the
' first save records the database time and the creating user. ImageType picks a list icon from the
' attached file's extension. The Products association ties each attachment to exactly one product
' and makes it part of that product's documentation collection.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Security

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class ProductsDocumentations
    Inherits DevExpress.Persistent.BaseImpl.FileAttachmentBase

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' AfterConstruction runs only when an object is created, not when it is loaded from the
        ' database, so existing records keep their stored status.
        Status = eProductsDocumentationStatus.ePublic
    End Sub

    Protected Overloads Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' The stamp is taken once. After the first commit IsNewObject is false, so later edits
        ' keep the original time and user.
        If Session.IsNewObject(Me) Then
            ' The time comes from GeneralFunction.GetSQLTime called with this session, not from
            ' the local Now.
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user is loaded again by its key inside this session, because XPO rejects
            ' a reference to an object that belongs to another session.
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    Private _Products As Products
    ''' <summary>
    ''' Persistent together with the association name binds this reference to the product's
    ''' documentation collection, and the name has to be the same at both ends.
    ''' </summary>
    <Persistent()> _
    <AssociationAttribute("Products-ProductsDocumentations")> _
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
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
    ''' NonCloneable keeps a copied attachment from carrying over the original's creation time; the
    ''' copy receives a fresh stamp on its own first save.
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
            ' The extension is lowercased before matching, so Report.PDF yields .pdf and the PDF
            ' icon. With no file attached, an empty string is passed, GetExtension returns an
            ' empty string, and Case Else supplies NoImage.
            Select Case LCase(System.IO.Path.GetExtension(If(Me.File Is Nothing, "", Me.File.FileName)))
                Case ".xls", ".xlsx"
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("XLS").Image
                Case ".doc", ".docx"
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("DOC").Image
                Case ".pdf"
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("PDF").Image
                ' Text files get the same NoImage icon as every extension not listed here.
                Case ".txt"
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("NoImage").Image
                Case Else
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("NoImage").Image
            End Select
        End Get
    End Property

End Class

' Persistent XPO business object for one dashboard entry of a mobile list: it holds a group index
' and name, a short name, a row index, a 32x32 image and links to a role and a business directory.
' It appears in the default UI but cannot be created there and has no navigation item. The
' dashboards controller narrows these records to the current user's roles through the Role link.
Imports System.Drawing
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions _
 , CreatableItem(False) _
 , NavigationItem(False) _
> _
Public Class MobileListDashboards
       Inherits BaseObject 


       Public Sub New(ByVal session As Session)
           MyBase.New(session)
       End Sub

       Public Overrides Sub AfterConstruction()
           MyBase.AfterConstruction()
       End Sub

       ''' <summary>
       ''' GroupIndex and RowIndex are plain numbers with no range check, and nothing here keeps
       ''' them unique.
       ''' </summary>
       Private _GroupIndex As Long
       Public Property GroupIndex() As Long
           Get
               Return _GroupIndex
           End Get
           Set(ByVal value As Long)
               ' SetPropertyValue stores the value and raises change notification so the session
               ' tracks the object as modified; the other persistent properties follow the same
               ' pattern.
               SetPropertyValue(Of Long)("GroupIndex", _GroupIndex, value)
           End Set
       End Property
       Private _GroupName As String
       Public Property GroupName() As String
           Get
               Return _GroupName
           End Get
           Set(ByVal value As String)
               SetPropertyValue(Of String)("GroupName", _GroupName, value)
           End Set
       End Property
       Private _ShortName As String
       Public Property ShortName() As String
           Get
               Return _ShortName
           End Get
           Set(ByVal value As String)
               SetPropertyValue(Of String)("ShortName", _ShortName, value)
           End Set
       End Property
       Private _RowIndex As Long
       Public Property RowIndex() As Long
           Get
               Return _RowIndex
           End Get
           Set(ByVal value As Long)
               SetPropertyValue(Of Long)("RowIndex", _RowIndex, value)
           End Set
       End Property
       Private _Description As String
       Private _Image_32x32 As System.Drawing.Image
       ''' <summary>
       ''' The converter turns the image into a storable value for the database and back again when
       ''' the object is loaded.
       ''' </summary>
       <ValueConverter(GetType(DevExpress.Xpo.Metadata.ImageValueConverter))> _
       Public Property Image_32x32() As Image
           Get
               Return _Image_32x32
           End Get
           Set(ByVal value As Image)
               SetPropertyValue(Of Image)("Image_32x32", _Image_32x32, value)
           End Set
       End Property
       ''' <summary>
       ''' The dashboards controller filters on Role.Oid, so a record with no role never appears in
       ''' the per-user list view.
       ''' </summary>
       Private _Role As Role
       Public Property Role() As Role
           Get
               Return _Role
           End Get
           Set(ByVal value As Role)
               SetPropertyValue(Of Role)("Role", _Role, value)
           End Set
       End Property
       ''' <summary>
       ''' Reference to another persistent object, stored as a link rather than a copy.
       ''' </summary>
       Private _BusinessDirectory As BusinessDirectory
       Public Property BusinessDirectory() As BusinessDirectory
           Get
               Return _BusinessDirectory
           End Get
           Set(ByVal value As BusinessDirectory)
               SetPropertyValue(Of BusinessDirectory)("BusinessDirectory", _BusinessDirectory, value)
           End Set
       End Property
   End Class

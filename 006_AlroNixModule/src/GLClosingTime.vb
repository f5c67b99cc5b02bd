Imports System
Imports System.Linq
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base.General
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Xpo
Imports System.Windows.Forms


''' <summary>
''' DefaultClassOptions would list this class in navigation and the New menu;
''' CreatableItem(False) and NavigationItem(False) remove both.
''' </summary>
<DefaultClassOptions(), CreatableItem(False), NavigationItem(False)>
Public Class GLClosingTime
    Inherits BaseObject ' Inherit from a different class to provide a custom primary key, concurrency and deletion behavior, etc. (https://documentation.devexpress.com/eXpressAppFramework/CustomDocument113146.aspx).
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' if (!IsLoading){
        '    It is now OK to place your initialization code here.
        ' }
        ' or as an alternative, move your initialization code into the AfterConstruction method.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here (https://documentation.devexpress.com/eXpressAppFramework/CustomDocument112834.aspx).
    End Sub

    ''' <summary>
    ''' Creation stamps are written only on the first save of a new object, so later edits keep
    ''' the original time and user.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If (Session.IsNewObject(Me)) Then
            ' The time is taken from GeneralFunction.GetSQLTime using this object's session,
            ' not from the local machine clock.
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user is loaded again by key in this object's own session, because
            ' XPO does not allow referencing an object from another session.
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub
    Dim _GLClosingType As eGLClosingType
    Public Property GLClosingType() As eGLClosingType
        Get
            Return _GLClosingType
        End Get
        Set(value As eGLClosingType)
            SetPropertyValue("GLClosingType", _GLClosingType, value)
        End Set
    End Property

    Dim _DateFrom As Date
    Public Property DateFrom() As Date
        Get
            Return _DateFrom
        End Get
        Set(value As Date)
            SetPropertyValue("DateFrom", _DateFrom, value)
        End Set
    End Property

    Dim _DateTo As Date
    Public Property DateTo() As Date
        Get
            Return _DateTo
        End Get
        Set(value As Date)
            SetPropertyValue("DateTo", _DateTo, value)
        End Set
    End Property

    ''' <summary>
    ''' NonCloneable keeps cloning from copying the stamp; a clone is new, so its own first save
    ''' sets a fresh time and user.
    ''' </summary>
    Dim _ObjectCreated As Date
    <NonCloneable()> _
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Dim _UserCreated As User
    <NonCloneable()> _
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    Dim _DocumentFile As FileData
    Public Property DocumentFile() As FileData
        Get
            Return _DocumentFile
        End Get
        Set(value As FileData)
            SetPropertyValue("DocumentFile", _DocumentFile, value)
        End Set
    End Property

    Dim _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

End Class

' Defines two persistent XPO classes: a query header and the link rows that tie it to
' CustomersFrom sources. When a new ABRQueryHeader is constructed, it creates one
' ABRQueryCustomersFrom link for each CustomersFrom the session returns, so every new header
' starts tied to all existing sources. The links reach the header through a paired association,
' which also fills the header's ABRQueryCustomersFrom collection. On its first save the header
' stamps its creation time and creator. Rows and row details attach to the header through two
' further associations whose other ends are declared in other classes.
Imports System
Imports System.ComponentModel
Imports System.Linq
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Link row between one header and one CustomersFrom. CreatableItem(False) keeps it out of the New
''' menu, and the header's AfterConstruction creates these rows.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), DeferredDeletion(False)>
Public Class ABRQueryCustomersFrom
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage 
        ' Do not place any code here. 
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code. 
    End Sub

#Region "Business"

#End Region

#Region "Properties"
    Private _ABRQueryHeader As ABRQueryHeader
    ''' <summary>
    ''' Owning side of the header's ABRQueryCustomersFrom collection. The association name must
    ''' match the one on ABRQueryHeader for XPO to pair the two ends.
    ''' </summary>
    <Association("ABRQueryHeader-ABRQueryCustomersFrom", GetType(ABRQueryHeader))>
    Public Property ABRQueryHeader() As ABRQueryHeader
        Get
            Return _ABRQueryHeader
        End Get
        Set(ByVal value As ABRQueryHeader)
            SetPropertyValue(Of ABRQueryHeader)("ABRQueryHeader", _ABRQueryHeader, value)
        End Set
    End Property

    ''' <summary>
    ''' A plain reference, not an association, so CustomersFrom gets no back collection of these
    ''' links.
    ''' </summary>
    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property


#End Region
#Region "Calculated Property"

#End Region

End Class

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), DeferredDeletion(False)>
Public Class ABRQueryHeader
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' Written to the field rather than through SetPropertyValue, so no change is recorded. The
        ' constructor also runs when an object is loaded, and the stored value then replaces this
        ' default.
        _ABRQueryDateType = eABRQueryDateType.eFromDateExecution
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

        Dim _ABRQueryCustomersFrom As ABRQueryCustomersFrom
        Dim _CustomersFrom As CustomersFrom
        ' The collection has no criteria, so it loads every CustomersFrom this session can see. If
        ' there are none, the header gets no link rows.
        Dim _xpCustomersFrom As XPCollection(Of CustomersFrom) = New XPCollection(Of CustomersFrom)(Session)
        For Each _CustomersFrom In _xpCustomersFrom
            _ABRQueryCustomersFrom = New ABRQueryCustomersFrom(Session)
            ' Setting the header through the association adds the link to this header's
            ' ABRQueryCustomersFrom collection. The links are created in the same session as the
            ' header.
            _ABRQueryCustomersFrom.ABRQueryHeader = Me
            _ABRQueryCustomersFrom.CustomersFrom = _CustomersFrom
        Next

        ' Uses the local clock through Now, whereas BallanceHeader takes its DateClose from
        ' GeneralFunction.GetSQLTime.
        DateClose = Now
    End Sub

#Region "Business"

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' Creation data is stamped only on the first save, so later edits keep the original time
        ' and user.
        If Session.IsNewObject(Me) Then
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current security user is looked up again by key inside this object's Session, so
            ' the reference belongs to the same session as the header.
            Me.UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

#End Region

#Region "Properties"
    Private _DateClose As Date
    Public Property DateClose() As Date
        Get
            Return _DateClose
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateClose", _DateClose, value)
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

    Private _PartnerType As ePartnerType
    Public Property PartnerType() As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(ByVal value As ePartnerType)
            SetPropertyValue(Of ePartnerType)("PartnerType", _PartnerType, value)
        End Set
    End Property

    Private _UserCreated As User
    <NonCloneable()>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    <NonCloneable()>
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Private _ABRQueryDateType As eABRQueryDateType
    Public Property ABRQueryDateType() As eABRQueryDateType
        Get
            Return _ABRQueryDateType
        End Get
        Set(ByVal value As eABRQueryDateType)
            SetPropertyValue(Of eABRQueryDateType)("ABRQueryDateType", _ABRQueryDateType, value)
        End Set
    End Property

    <Association("ABRQueryHeader-ABRQueryRows", GetType(ABRQueryRows))>
    <VisibleInListView(False)>
    Public ReadOnly Property ABRQueryRows() As XPCollection(Of ABRQueryRows)
        Get
            Return GetCollection(Of ABRQueryRows)("ABRQueryRows")
        End Get
    End Property

    <Association("ABRQueryHeader-ABRQueryRowsDetail", GetType(ABRQueryRowsDetail))>
    <VisibleInListView(False)>
    Public ReadOnly Property ABRQueryRowsDetail() As XPCollection(Of ABRQueryRowsDetail)
        Get
            Return GetCollection(Of ABRQueryRowsDetail)("ABRQueryRowsDetail")
        End Get
    End Property

    <Association("ABRQueryHeader-ABRQueryCustomersFrom", GetType(ABRQueryCustomersFrom))>
    <VisibleInListView(False)>
    Public ReadOnly Property ABRQueryCustomersFrom() As XPCollection(Of ABRQueryCustomersFrom)
        Get
            Return GetCollection(Of ABRQueryCustomersFrom)("ABRQueryCustomersFrom")
        End Get
    End Property

#End Region

End Class

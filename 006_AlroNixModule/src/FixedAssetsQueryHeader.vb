' Persistent header of a fixed-asset query: it stores the customer scope and the closing date that
' the generate action in FixedAssetsQueryVC reads, and it owns the FixedAssetsQueryRows that this
' action fills. On its first save it stamps its creation time and the creating user.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class FixedAssetsQueryHeader
    Inherits BaseObject

    Private _CustomersFrom As CustomersFrom
    Private _DateClose As DateTime
    Private _ObjectCreated As DateTime
    Private _UserCreated As User

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' Only new objects are stamped, so later saves keep the original creation values.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user is looked up by key inside this object's own session, because a
            ' reference must belong to the same session as the object holding it.
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    ''' <summary>
    ''' Used as an inclusive cut-off: the generator matches plan rows whose DateTo falls before the
    ''' day after this date.
    ''' </summary>
    Public Property DateClose() As DateTime
        Get
            Return _DateClose
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateClose", _DateClose, value)
        End Set
    End Property

    ''' <summary>
    ''' NonCloneable stops a copy from inheriting the original's stamps, so the copy gets its own
    ''' stamps on its first save.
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

    <NonCloneable()> _
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    <Association("FixedAssetsQueryHeader-FixedAssetsQueryRows", GetType(FixedAssetsQueryRows))> _
    Public ReadOnly Property FixedAssetsQueryRows() As XPCollection(Of FixedAssetsQueryRows)
        Get
            Return GetCollection(Of FixedAssetsQueryRows)("FixedAssetsQueryRows")
        End Get
    End Property
End Class

' Persistent browser header that holds an originating customer together with the time and user of
' its creation. OnSaving fills both stamps once, while the object is still new, from
' GeneralFunction.GetSQLTime and from the current security user looked up again in this object's
' session.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class OfferBrowserHeader
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    ' Constructors and Methods
    '------------------------------------------------------------------------------------------
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ''' <summary>
    ''' Stamping happens only before the first insert, so edits saved later keep the original
    ''' creation time and user.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
        End If
    End Sub

    ' Fields...
    '------------------------------------------------------------------------------------------

    Private _CustomersFrom As Customers
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of Customers)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    ''' <summary>
    ''' NonCloneable leaves these stamps out of a clone, so a clone is stamped on its own first
    ''' save.
    ''' </summary>
    <NonCloneable()> _
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    <NonCloneable()> _
    Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.User)("UserCreated", _UserCreated, value)
        End Set
    End Property

End Class

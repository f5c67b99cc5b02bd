' Stores a CustomersFrom choice and exposes, as a query, the OrderInTo links whose incoming order
' header belongs to that customer. On the first save it stamps the creation time and the creating
' user. Both stamps are disabled in every view and excluded from cloning. Choosing a customer
' posts immediately, so the view can re-read the dependent list.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
<Appearance("OrderInToDispose - Disable ObjectCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", enabled:=False)>
<Appearance("OrderInToDispose - Disable UserCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", enabled:=False)>
Public Class OrderInToDispose
    Inherits BaseObject

#Region "Constructor"
    Public Sub New(ByVal session As Session)
        MyBase.New(session)

    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    ''' <summary>
    ''' IsNewObject is true only before the first commit, so later saves leave the stamps untouched.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        If Session.IsNewObject(Me) Then

            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user is fetched again by its key through this object's Session, so the
            ' reference belongs to the same session as the object being saved.
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))

        End If
    End Sub
#End Region

#Region "Fields"
    Private _CustomersFrom As CustomersFrom
    Private _UserCreated As User
    Private _ObjectCreated As Date
#End Region

#Region "Properties"
    <ImmediatePostData(True)>
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    '--- Creator
    <NonCloneable()>
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    <NonCloneable()>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    Public ReadOnly Property OrderInTo As XPCollection(Of OrderInTo)
        Get
            ' VB evaluates this left to right as (CustomersFrom Is Nothing) = False, so the branch
            ' runs when a customer is set.
            If Me.CustomersFrom Is Nothing = False Then
                ' A new XPCollection is built on every read, matching rows whose
                ' OrderInHeader.CustomersFrom has this customer's Oid. With no customer, the
                ' property returns Nothing instead of an empty collection.
                Return New XPCollection(Of OrderInTo)(Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("OrderInRows.OrderInHeader.CustomersFrom.Oid=?", Me.CustomersFrom.Oid))
            Else
                Return Nothing
            End If
        End Get
    End Property

#End Region

#Region "Metodi"

#End Region


End Class

' Describes a subcontractor tied to one customer, with owned lists of customers, worksheet types
' and documents. The first save stamps the creation time and user. Appearance rules keep those two
' fields read-only and lock the customer once it is chosen. Two computed lists query related data
' on each read: the users behind the customer's contacts, and the role records pointing at this
' subcontractor.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo.Metadata

''' <summary>
''' The criterion "1=1" is always true, so the creation stamps can never be edited in a view; the
''' customer field locks as soon as it is not null.
''' </summary>
<DefaultClassOptions(), NavigationItem("Customers")>
<Appearance("Disable Subcontractor-ObjectCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)>
<Appearance("Disable Subcontractor-UserCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)>
<Appearance("Disable Subcontractor-Customers, when is not nothing", AppearanceItemType.ViewItem, "IsNull(Customers)=False", TargetItems:="Customers", Enabled:=False)>
Public Class Subcontractor
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' Stamps only on the first save and loads the current user into this session by key, as
        ' the other stamped classes do.
        If Session.IsNewObject(Me) Then 'Object pri kazdem Create
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Session)
            Me.UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    Private _Customers As Customers
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

    ''' <summary>
    ''' Both creation stamps are NonCloneable, so a copy starts blank and is stamped on its own
    ''' first save.
    ''' </summary>
    Private _ObjectCreated As Date
    <NonCloneable>
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(Of Date)("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    <NonCloneable>
    Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.User)("UserCreated", _UserCreated, value)
        End Set
    End Property
    ''' <summary>
    ''' Aggregated collections are owned: their items are edited inside the subcontractor's detail
    ''' view and deleted with it.
    ''' </summary>
    <VisibleInListView(False)>
    <Aggregated, Association("Subcontractor-SubcontractorCustomers", GetType(SubcontractorCustomers))>
    Public ReadOnly Property SubcontractorCustomers As XPCollection(Of SubcontractorCustomers)
        Get
            Return GetCollection(Of SubcontractorCustomers)("SubcontractorCustomers")
        End Get
    End Property
    <VisibleInListView(False)>
    <Aggregated, Association("Subcontractor-SubcontractorWorksheetType", GetType(SubcontractorWorksheetType))>
    Public ReadOnly Property SubcontractorWorksheetType As XPCollection(Of SubcontractorWorksheetType)
        Get
            Return GetCollection(Of SubcontractorWorksheetType)("SubcontractorWorksheetType")
        End Get
    End Property
    <VisibleInListView(False)>
    <Aggregated, Association("Subcontractor-SubcontractorDocuments", GetType(SubcontractorDocuments))>
    Public ReadOnly Property SubcontractorDocuments As XPCollection(Of SubcontractorDocuments)
        Get
            Return GetCollection(Of SubcontractorDocuments)("SubcontractorDocuments")
        End Get
    End Property
    ''' <summary>
    ''' Starts from an empty collection, since "1=2" matches no row. For each contact of the
    ''' customer that has a user, it adds that user loaded by Oid into this session. It returns
    ''' Nothing rather than an empty list when no customer is set.
    ''' </summary>
    Public ReadOnly Property SubcontractorUser As XPCollection(Of DevExpress.Persistent.BaseImpl.User)
        Get
            Dim C As XPCollection(Of DevExpress.Persistent.BaseImpl.User) = _
          New XPCollection(Of DevExpress.Persistent.BaseImpl.User)(Session, CriteriaOperator.Parse("1=2"))
            If Me.Customers Is Nothing = False Then
                For Each A As Contacts In New XPCollection(Of Contacts)(Session, CriteriaOperator.Parse("Customers=?", Me.Customers))
                    If A.User Is Nothing = False Then
                        C.Add(Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(A.User.Oid))
                    End If
                Next

                Return C
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing while the session is loading or saving objects, so the query never runs
    ''' during those operations. Otherwise it builds a new collection of the roles whose
    ''' Subcontractor has this Oid on each read.
    ''' </summary>
    Public ReadOnly Property SubcontractorUserRoles As XPCollection(Of SubcontractorUserRoles)
        Get
            If Session.IsObjectsLoading = False And Session.IsObjectsSaving = False Then
                Return New XPCollection(Of SubcontractorUserRoles)(Session, CriteriaOperator.Parse("Subcontractor.Oid=?", Me.Oid))
            Else
                Return Nothing 'pokud nacita nebo uklada objekt, tak tady pocakam nez se nacte
            End If

        End Get
    End Property
End Class

' Item of a subcontractor's owned customer list, optionally narrowed to one workplace of that
' customer. It cannot be created on its own and does not appear in navigation.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo.Metadata

<DefaultClassOptions()>
<CreatableItem(False), NavigationItem(False)>
Public Class SubcontractorCustomers
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _Subcontractor As Subcontractor
    <Association("Subcontractor-SubcontractorCustomers", GetType(Subcontractor))> _
    Public Property Subcontractor() As Subcontractor
        Get
            Return _Subcontractor
        End Get
        Set(ByVal value As Subcontractor)
            SetPropertyValue(Of Subcontractor)("Subcontractor", _Subcontractor, value)
        End Set
    End Property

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
    ''' The lookup offers only workplaces whose Customers equals this row's Customers, so the
    ''' customer should be picked first. The workplace is not copied when the row is cloned.
    ''' </summary>
    Private _Workplace As WorkPlace
    <NonCloneable>
    <DataSourceCriteria("Customers='@This.Customers'")>
    Public Property Workplace() As WorkPlace
        Get
            Return _Workplace
        End Get
        Set(ByVal value As WorkPlace)
            SetPropertyValue("Workplace", _Workplace, value)
        End Set
    End Property



End Class

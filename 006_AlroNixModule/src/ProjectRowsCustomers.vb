' Link record that ties one ProjectRows task to a Customers entry. It is hidden from navigation
' and from direct creation. Its ProjectRows property carries the
' "ProjectRows-ProjectRowsCustomers" association, so assigning it places the link in that row's
' ProjectRowsCustomers collection.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
<DefaultClassOptions, _
CreatableItem(False), _
NavigationItem(False)> _
Public Class ProjectRowsCustomers
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _ProjectRows As ProjectRows
    <Association("ProjectRows-ProjectRowsCustomers", GetType(ProjectRowsCustomers)), VisibleInListView(False)> _
    Public Property ProjectRows() As ProjectRows
        Get
            Return _ProjectRows
        End Get
        Set(ByVal value As ProjectRows)
            SetPropertyValue(Of ProjectRows)("ProjectRows", _ProjectRows, value)
        End Set
    End Property
    ''' <summary>
    ''' This is a plain reference with no association, so Customers keeps no list of the task rows
    ''' it is linked to.
    ''' </summary>
    Private _Customers As Customers
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

End Class

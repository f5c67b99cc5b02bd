' Link record that ties a ProjectHeader to one Customers entry. It is hidden from navigation and
' from direct creation. The ProjectHeader property is the single end of the
' "ProjectHeader-ProjectCustomers" association, so setting it puts this link into the header's
' ProjectCustomers collection.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
<DefaultClassOptions> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class ProjectCustomers
	Inherits BaseObject
	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub
    Private _ProjectHeader As ProjectHeader
    <Association("ProjectHeader-ProjectCustomers", GetType(ProjectHeader)), VisibleInListView(False)> _
    Public Property ProjectHeader() As ProjectHeader
        Get
            Return _ProjectHeader
        End Get
        Set(ByVal value As ProjectHeader)
            SetPropertyValue(Of ProjectHeader)("ProjectHeader", _ProjectHeader, value)
        End Set
    End Property
    ''' <summary>
    ''' This is a plain reference with no association, so Customers holds no list of its project
    ''' links.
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

' Joins a Customers owner to an Address and tags it with an address type. Rows are not created
' from navigation or the New menu, so they are edited through the owning customer.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Model

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class CustomersAddress
	Inherits BaseObject
	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub
	Dim fCustomers As Customers
	''' <summary>
	''' ExpandObjectMembers.Never keeps the owner's members from being expanded inline in this row's
	''' views.
	''' </summary>
	<Association("Customers-CustomersAddress", GetType(Customers)), ExpandObjectMembers(ExpandObjectMembers.Never)> _
	Public Property Customers() As Customers
		Get
			Return fCustomers
		End Get
		Set(ByVal Value As Customers)
			SetPropertyValue("Customers", fCustomers, Value)
		End Set
	End Property
	Dim fAddressType As eAddressType
	Public Property AddressType() As eAddressType
		Get
			Return fAddressType
		End Get
		Set(ByVal Value As eAddressType)
			SetPropertyValue("AddressType", fAddressType, Value)
		End Set
	End Property
	''' <summary>
	''' The Address reference carries no association, so deleting this link leaves the Address
	''' object in place.
	''' </summary>
	Dim fAddress As Address
	Public Property Address() As Address
		Get
			Return fAddress
		End Get
		Set(ByVal Value As Address)
			SetPropertyValue("Address", fAddress, Value)
		End Set
	End Property
End Class

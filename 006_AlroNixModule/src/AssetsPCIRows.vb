' Defines a persistent detail record that belongs to an AssetsPCIHeader and carries per-customer
' dates, currency and amounts in two parallel field sets. It computes nothing itself: every value
' is set by other code, and each setter goes through SetPropertyValue so XPO tracks the change.
' The navigation and creatable attributes keep it out of the menu and new-object lists, so rows
' are reached through a header's AssetsPCIRows collection.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<DeferredDeletion(false)> _
Public Class AssetsPCIRows
	Inherits BaseObject
	
	Public Sub New(session As Session)
		MyBase.New(session)
	End Sub
	
	''' <summary>
	''' Back reference to the owning header; it is the single-object end of the
	''' AssetsPCIHeader-AssetsPCIRows association.
	''' </summary>
	Private _AssetsPCIHeader As AssetsPCIHeader
	Private _CustomersFrom As CustomersFrom
	Private _Customers As Customers
	Private _PartnerType As ePartnerType
	Private _ConnectInfo As String
	Private _CurrencyName As CurrencyName
	''' <summary>
	''' This DateExecution is separate from the header's DateExecution, and this class does not copy
	''' one into the other.
	''' </summary>
	Private _DateExecution As DateTime
	Private _DateCreated As DateTime
	Private _DatePayment As DateTime
	''' <summary>
	''' Nothing in this class bounds the delay, so negative or very large values are stored as
	''' given.
	''' </summary>
	Private _DelayedDay As Long
	''' <summary>
	''' The two amount and balance pairs are independent fields; nothing here keeps them consistent
	''' with each other or with CurrencyName.
	''' </summary>
	Private _AmountHUF_Account As Double
	Private _AmountDEV_Account As Double
	Private _BallanceHUF As Double
	Private _BallanceDEV As Double
	
	''' <summary>
	''' The association name matches the one on AssetsPCIHeader.AssetsPCIRows, so assigning a header
	''' adds this row to that header's collection, and setting Nothing removes it.
	''' </summary>
	<Association("AssetsPCIHeader-AssetsPCIRows",GetType(AssetsPCIHeader))> _
	Public Property AssetsPCIHeader() As AssetsPCIHeader
		Get
			Return _AssetsPCIHeader
		End Get
		Set(ByVal Value As AssetsPCIHeader)
			' SetPropertyValue compares the old and new values, and only when they differ does it
			' update the field and raise change notification.
			SetPropertyValue(Of AssetsPCIHeader)("AssetsPCIHeader", _AssetsPCIHeader, value)
		End Set
	End Property
	
	Public Property CustomersFrom() As CustomersFrom
		Get
			Return _CustomersFrom
		End Get
		Set(ByVal Value As CustomersFrom)
			SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
		End Set
	End Property
	
	Public Property Customers() As Customers
		Get
			Return _Customers
		End Get
		Set(ByVal Value As Customers)
			SetPropertyValue(Of Customers)("Customers", _Customers, value)
		End Set
	End Property
	
	Public Property PartnerType() As ePartnerType
		Get
			Return _PartnerType
		End Get
		Set(ByVal Value As ePartnerType)
			SetPropertyValue(Of ePartnerType)("PartnerType", _PartnerType, value)
		End Set
	End Property
	
	Public Property ConnectInfo() As String
		Get
			Return _ConnectInfo
		End Get
		Set(ByVal Value As String)
			SetPropertyValue(Of String)("ConnectInfo", _ConnectInfo, value)
		End Set
	End Property	

	Public Property CurrencyName() As CurrencyName
		Get
			Return _CurrencyName
		End Get
		Set(ByVal Value As CurrencyName)
			SetPropertyValue(Of CurrencyName)("CurrencyName", _CurrencyName, value)
		End Set
	End Property
	
	Public Property DateExecution() As DateTime
		Get
			Return _DateExecution
		End Get
		Set(ByVal value As DateTime)
			SetPropertyValue("DateExecution", _DateExecution, value)
		End Set
	End Property

	Public Property DateCreated() As DateTime
		Get
			Return _DateCreated
		End Get
		Set(ByVal value As DateTime)
			SetPropertyValue("DateCreated", _DateCreated, value)
		End Set
	End Property

	Public Property DatePayment() As DateTime
		Get
			Return _DatePayment
		End Get
		Set(ByVal value As DateTime)
			SetPropertyValue("DatePayment", _DatePayment, value)
		End Set
	End Property

	Public Property DelayedDay() As Long
		Get
			Return _DelayedDay
		End Get
		Set(ByVal Value As Long)
			SetPropertyValue(Of Long)("DelayedDay", _DelayedDay, value)
		End Set
	End Property
	
	Public Property BallanceHUF() As Double
		Get
			Return _BallanceHUF
		End Get
		Set(ByVal Value As Double)
			SetPropertyValue(Of Double)("BallanceHUF", _BallanceHUF, value)
		End Set
	End Property
	
	Public Property BallanceDEV() As Double
		Get
			Return _BallanceDEV
		End Get
		Set(ByVal Value As Double)
			SetPropertyValue(Of Double)("BallanceDEV", _BallanceDEV, value)
		End Set
	End Property
	
	Public Property AmountHUF_Account() As Double
		Get
			Return _AmountHUF_Account
		End Get
		Set(ByVal Value As Double)
			SetPropertyValue(Of Double)("AmountHUF_Account", _AmountHUF_Account, value)
		End Set
	End Property
	
	Public Property AmountDEV_Account() As Double
		Get
			Return _AmountDEV_Account
		End Get
		Set(ByVal Value As Double)
			SetPropertyValue(Of Double)("AmountDEV_Account", _AmountDEV_Account, value)
		End Set
	End Property
	
End Class

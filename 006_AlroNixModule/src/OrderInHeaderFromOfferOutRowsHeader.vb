' Describes a header that groups rows copied from offers and ties them to one OrderInParameters
' record, one currency and one customer source. The OrderInParameters lookup is filtered by this
' header's CurrencyName and CustomersFrom, so only parameter sets that match both are offered.
' Save validation requires OrderInParameters and CurrencyName, while CustomersFrom may stay empty.
' The rows hang off the header through a one-to-many XPO association.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Editors
''' <summary>
''' The type is kept out of navigation and out of the New action.
''' </summary>
<NavigationItem(False), CreatableItem(False)> _
<DefaultClassOptions(), Appearance("Hide CurrencyName and CustomersFrom", AppearanceItemType.LayoutItem, "1=1", TargetItems:="CurrencyName;CustomersFrom", Visibility:=ViewItemVisibility.Show)> _
Public Class OrderInHeaderFromOfferOutRowsHeader
	Inherits BaseObject

	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub
	
	Private _OrderInParameters As OrderInParameters
	<RuleRequiredField("OrderInHeaderFromOfferOutRowsHeader-OrderInParameters", DefaultContexts.Save)> _
	<DataSourceCriteria("CustomersFrom='@This.CustomersFrom' AND CurrencyName='@This.CurrencyName'")> _
	Public Property OrderInParameters() As OrderInParameters
		Get
			Return _OrderInParameters
		End Get
		Set(value As OrderInParameters)
			SetPropertyValue("OrderInParameters", _OrderInParameters, value)
		End Set
	End Property

	Private _CurrencyName As CurrencyName
	<RuleRequiredField("OrderInHeaderFromOfferOutRowsHeader-CurrencyName", DefaultContexts.Save)> _
	Public Property CurrencyName() As CurrencyName
		Get
			Return _CurrencyName
		End Get
		Set(value As CurrencyName)
			SetPropertyValue("CurrencyName", _CurrencyName, value)
		End Set
	End Property

	Private _CustomersFrom As CustomersFrom
	Public Property CustomersFrom() As CustomersFrom
		Get
			Return _CustomersFrom
		End Get
		Set(value As CustomersFrom)
			SetPropertyValue("CustomersFrom", _CustomersFrom, value)
		End Set
	End Property
	
	''' <summary>
	''' The association name must match the attribute on the row class's reference property.
	''' GetCollection resolves by the string, so it has to equal this property's name exactly.
	''' </summary>
	<Association("OrderInHeaderFromOfferOutRowsHeader-OrderInHeaderFromOfferOutRowsRows", GetType(OrderInHeaderFromOfferOutRowsRows)), VisibleInListView(False)> _
	Public ReadOnly Property OrderInHeaderFromOfferOutRowsRows() As XPCollection(Of OrderInHeaderFromOfferOutRowsRows)
		Get
			Return GetCollection(Of OrderInHeaderFromOfferOutRowsRows)("OrderInHeaderFromOfferOutRowsRows")
		End Get
	End Property
	
End Class

' Joins an opportunity to one of the lead's properties and owns the per-property detail lists:
' customers, payment forecast, rent rows and advance money. Appearance rules use the parent
' opportunity's OpportunityType to hide the detail lists that do not apply. Immovables_Oid exposes
' the underlying property's key as text by walking through the lead property.
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Xpo
Imports System.ComponentModel

''' <summary>
''' When the parent's OpportunityType is 1, the rent list is hidden. When it is 0, the
''' payment-forecast and advance-money lists are hidden. This matches the action rules on
''' CRMEstate_Opportunity.
''' </summary>
<DefaultClassOptions, NavigationItem(false), CreatableItem(false)> _
<Appearance("Hide CRMEstate_Opportunity_Rent when CRMEstate_Opportunity.OpportunityType=1", AppearanceItemType.LayoutItem, "CRMEstate_Opportunity.OpportunityType=1", TargetItems:="CRMEstate_Opportunity_Rent", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide CRMEstate_Opportunity_Payment_Forecast when CRMEstate_Opportunity.OpportunityType=0", AppearanceItemType.LayoutItem, "CRMEstate_Opportunity.OpportunityType=0", TargetItems:="CRMEstate_Opportunity_Payment_Forecast;CRMEstate_Opportunity_AdvanceMoney", Visibility:=ViewItemVisibility.Hide)> _
Public Class CRMEstate_Opportunity_Immovables
	Inherits BaseObject

	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub

	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub

	''' <summary>
	''' This is the many side of the opportunity's association. Setting it adds this row to that
	''' opportunity's CRMEstate_Opportunity_Immovables collection.
	''' </summary>
	Private _CRMEstate_Opportunity As CRMEstate_Opportunity
	<Association("CRMEstate_Opportunity-CRMEstate_Opportunity_Immovables", GetType(CRMEstate_Opportunity))> _
	Public Property CRMEstate_Opportunity() As CRMEstate_Opportunity
		Get
			Return _CRMEstate_Opportunity
		End Get
		Set(ByVal value As CRMEstate_Opportunity)
			SetPropertyValue("CRMEstate_Opportunity", _CRMEstate_Opportunity, value)
		End Set
	End Property

	''' <summary>
	''' This plain reference is the path to the actual property. Immovables_Oid here and the VAT
	''' lookup in CRMEstate_Opportunity_Payment_Forecast both go through it.
	''' </summary>
	Private _CRMEstate_Leads_Immovables As CRMEstate_Leads_Immovables
	Public Property CRMEstate_Leads_Immovables() As CRMEstate_Leads_Immovables
		Get
			Return _CRMEstate_Leads_Immovables
		End Get
		Set(ByVal value As CRMEstate_Leads_Immovables)
			SetPropertyValue("CRMEstate_Leads_Immovables", _CRMEstate_Leads_Immovables, value)
		End Set
	End Property

	<VisibleInListView(False)> _
	<Association("CRMEstate_Opportunity_Immovables-CRMEstate_Opportunity_Customers", GetType(CRMEstate_Opportunity_Customers))> _
	Public ReadOnly Property CRMEstate_Opportunity_Customers() As XPCollection(Of CRMEstate_Opportunity_Customers)
		Get
			Return GetCollection(Of CRMEstate_Opportunity_Customers)("CRMEstate_Opportunity_Customers")
		End Get
	End Property

	<VisibleInListView(False)> _
	<Association("CRMEstate_Opportunity_Immovables-CRMEstate_Opportunity_Payment_Forecast", GetType(CRMEstate_Opportunity_Payment_Forecast))> _
	Public ReadOnly Property CRMEstate_Opportunity_Payment_Forecast() As XPCollection(Of CRMEstate_Opportunity_Payment_Forecast)
		Get
			Return GetCollection(Of CRMEstate_Opportunity_Payment_Forecast)("CRMEstate_Opportunity_Payment_Forecast")
		End Get
	End Property

	''' <summary>
	''' The association name is written rent-first, and it must match exactly the name used on
	''' CRMEstate_Opportunity_Rent.
	''' </summary>
	<VisibleInListView(False)> _
	<Association("CRMEstate_Opportunity_Rent-CRMEstate_Opportunity_Immovables", GetType(CRMEstate_Opportunity_Rent))> _
	Public ReadOnly Property CRMEstate_Opportunity_Rent() As XPCollection(Of CRMEstate_Opportunity_Rent)
		Get
			Return GetCollection(Of CRMEstate_Opportunity_Rent)("CRMEstate_Opportunity_Rent")
		End Get
	End Property

	<VisibleInListView(False)> _
	<Association("CRMEstate_Opportunity_Immovables-CRMEstate_Opportunity_AdvanceMoney", GetType(CRMEstate_Opportunity_AdvanceMoney))> _
	Public ReadOnly Property CRMEstate_Opportunity_AdvanceMoney() As XPCollection(Of CRMEstate_Opportunity_AdvanceMoney)
		Get
			Return GetCollection(Of CRMEstate_Opportunity_AdvanceMoney)("CRMEstate_Opportunity_AdvanceMoney")
		End Get
	End Property

	''' <summary>
	''' This is hidden in every view. It returns an empty string unless both the lead property and
	''' its property are set, and otherwise it returns the property's Oid as text.
	''' </summary>
	<VisibleInDetailView(False), VisibleInLookupListView(False), VisibleInListView(False)> _
	Public ReadOnly Property Immovables_Oid() As String
		Get
			Dim Result As String = ""
			If Me.CRMEstate_Leads_Immovables IsNot Nothing Then
				If Me.CRMEstate_Leads_Immovables.Immovables IsNot Nothing Then
					Result = Me.CRMEstate_Leads_Immovables.Immovables.Oid.ToString
				End If
			End If
			Return Result
		End Get
	End Property

End Class

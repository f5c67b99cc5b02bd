' Holds a real-estate transaction opportunity: its lead, type, document number, description,
' creation date and responsible HRPerson. It owns a set of CRMEstate_Opportunity_Immovables
' through an association, and Contracts are reached through those children by a criteria query.
' Appearance rules hide one of the two contract-creation actions depending on OpportunityType.
' DisplayName joins the document number, the lead's name and the creation date.
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors

''' <summary>
''' When OpportunityType is 1, aCreateContractRent is hidden; when it is 0, aCreateContractSold is
''' hidden. Context "Any" applies these rules in every view.
''' </summary>
<DefaultClassOptions, NavigationItem("RealEstateTransactions")> _
<DefaultProperty("DisplayName")> _
<Appearance("Hide rent Action if opportunity type not rent", AppearanceItemType:="Action", Criteria:="OpportunityType=1", Context:="Any", TargetItems:="aCreateContractRent", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide sold Action if opportunity type not sold", AppearanceItemType:="Action", Criteria:="OpportunityType=0", Context:="Any", TargetItems:="aCreateContractSold", Visibility:=ViewItemVisibility.Hide)> _
Public Class CRMEstate_Opportunity
	Inherits BaseObject

	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub

	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub

	''' <summary>
	''' This is a plain reference with no Association attribute, so no collection on the lead side
	''' is kept in sync by this property.
	''' </summary>
	Private _CRMEstate_Leads As CRMEstate_Leads
	Public Property CRMEstate_Leads() As CRMEstate_Leads
		Get
			Return _CRMEstate_Leads
		End Get
		Set(ByVal value As CRMEstate_Leads)
			SetPropertyValue("CRMEstate_Leads", _CRMEstate_Leads, value)
		End Set
	End Property

	Private _OpportunityType As eOpportunityType
	Public Property OpportunityType() As eOpportunityType
		Get
			Return _OpportunityType
		End Get
		Set(ByVal value As eOpportunityType)
			SetPropertyValue("OpportunityType", _OpportunityType, value)
		End Set
	End Property

	Private _DocumentNumber As String
	''' <summary>
	''' NonCloneable keeps the document number from being copied when the object is cloned through
	''' the framework's clone feature.
	''' </summary>
	<NonCloneable()> _
	Public Property DocumentNumber() As String
		Get
			Return _DocumentNumber
		End Get
		Set(ByVal value As String)
			SetPropertyValue("DocumentNumber", _DocumentNumber, value)
		End Set
	End Property

	Private _Description As String
	''' <summary>
	''' Size(4000) sets the stored text length for the description column.
	''' </summary>
	<Size(4000)> _
	Public Property Description() As String
		Get
			Return _Description
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Description", _Description, value)
		End Set
	End Property

	Private _ObjectCreated As Date
	Public Property ObjectCreated() As Date
		Get
			Return _ObjectCreated
		End Get
		Set(ByVal value As Date)
			SetPropertyValue("ObjectCreated", _ObjectCreated, value)
		End Set
	End Property

	Private _HRPerson As HRPerson
	Public Property HRPerson() As HRPerson
		Get
			Return _HRPerson
		End Get
		Set(ByVal value As HRPerson)
			SetPropertyValue("HRPerson", _HRPerson, value)
		End Set
	End Property

	''' <summary>
	''' This is the owning side of the one-to-many association. The name string must match the
	''' Association on CRMEstate_Opportunity_Immovables.CRMEstate_Opportunity.
	''' </summary>
	<VisibleInListView(False)> _
	<Association("CRMEstate_Opportunity-CRMEstate_Opportunity_Immovables", GetType(CRMEstate_Opportunity_Immovables))> _
	Public ReadOnly Property CRMEstate_Opportunity_Immovables() As XPCollection(Of CRMEstate_Opportunity_Immovables)
		Get
			Return GetCollection(Of CRMEstate_Opportunity_Immovables)("CRMEstate_Opportunity_Immovables")
		End Get
	End Property

	<VisibleInListView(False)> _
	Public ReadOnly Property Contracts() As XPCollection(Of Contracts)
		Get
			' Each read builds a new collection, and it is not an association. It selects
			' Contracts whose CRMEstate_Opportunity_Immovables reference points to a child of this
			' opportunity.
			Return New XPCollection(Of Contracts)(Session, CriteriaOperator.Parse("CRMEstate_Opportunity_Immovables.CRMEstate_Opportunity=?", Me))
		End Get
	End Property

	<VisibleInListView(False)> _
	Public ReadOnly Property InvoiceHeader() As XPCollection(Of InvoiceHeader)
		Get
			' The criteria "Oid<>Oid" is false for every row, so this collection always comes back
			' empty.
			Return New XPCollection(Of InvoiceHeader)(Session, CriteriaOperator.Parse("Oid<>Oid"))
		End Get
	End Property

	<VisibleInListView(False)> _
	Public ReadOnly Property PCIGroup() As XPCollection(Of PCIGroup)
		Get
			' The same always-false criteria is used here, so this collection is always empty too.
			Return New XPCollection(Of PCIGroup)(Session, CriteriaOperator.Parse("Oid<>Oid"))
		End Get
	End Property

	''' <summary>
	''' No type is declared, so the property is typed as Object. VB's &amp; turns a Nothing string
	''' into empty text.
	''' </summary>
	Public ReadOnly Property DisplayName()
		Get
			' Without a lead the name part is left out. ObjectCreated is turned into text with the current culture's
			' default date format, e.g. "DocNo, LastName FirstName, date".
			If CRMEstate_Leads Is Nothing Then Return DocumentNumber & ", " & ObjectCreated
			Return DocumentNumber & ", " & CRMEstate_Leads.LastName & " " & CRMEstate_Leads.FirstName & ", " & ObjectCreated
		End Get
	End Property

End Class

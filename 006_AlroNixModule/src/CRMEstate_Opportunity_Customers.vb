' Links a customer to an opportunity property, holding that customer's personal, address and
' ownership-right data for the deal. When a user picks a Customers value, the setter pre-fills the
' personal and address fields from an earlier row for the same customer. Most fields have
' save-time required rules, so a row cannot be saved until all of them are filled.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

''' <summary>
''' These rows are reached only through their parent property's collection, not through navigation
''' or a standalone create. Customers is used as the display text.
''' </summary>
<DefaultClassOptions, NavigationItem(false), CreatableItem(false)> _
<DefaultProperty("Customers")> _
Public Class CRMEstate_Opportunity_Customers
	Inherits BaseObject

	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub

	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub

	Private _CRMEstate_Opportunity_Immovables As CRMEstate_Opportunity_Immovables
	''' <summary>
	''' This is the many side of the association that CRMEstate_Opportunity_Immovables exposes as
	''' CRMEstate_Opportunity_Customers.
	''' </summary>
	<Association("CRMEstate_Opportunity_Immovables-CRMEstate_Opportunity_Customers", GetType(CRMEstate_Opportunity_Immovables))> _
	Public Property CRMEstate_Opportunity_Immovables() As CRMEstate_Opportunity_Immovables
		Get
			Return _CRMEstate_Opportunity_Immovables
		End Get
		Set(value As CRMEstate_Opportunity_Immovables)
			SetPropertyValue("CRMEstate_Opportunity_Immovables", _CRMEstate_Opportunity_Immovables, value)
		End Set
	End Property

	Private _Customers As Customers
	''' <summary>
	''' ImmediatePostData makes the view post the choice at once, so the copying in the setter runs
	''' and the copied fields show before the user goes on.
	''' </summary>
	<ImmediatePostData(), RuleRequiredField("CRMEstate_Opportunity_Customers.Customers", DefaultContexts.Save)> _
	Public Property Customers() As Customers
		Get
			Return _Customers
		End Get
		Set(value As Customers)
			SetPropertyValue("Customers", _Customers, value)
			' Copying runs only on interactive edits. While objects load or save, the stored
			' values must not be overwritten by another row's values.
			If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
				If value IsNot Nothing Then
					' The lookup uses no ordering. If several earlier rows exist for the customer,
					' whichever FindObject returns supplies the values.
					Dim CRMEstate_Opportunity_Customers_Temp As CRMEstate_Opportunity_Customers = Session.FindObject(Of CRMEstate_Opportunity_Customers)(CriteriaOperator.Parse("Customers=?", value))
					If CRMEstate_Opportunity_Customers_Temp IsNot Nothing Then
						' These assignments overwrite anything already typed into these fields.
						' RightQuota, RightState, KSHNumber and CorporateNumber are not copied and
						' stay per row.
						AddressInvoice = CRMEstate_Opportunity_Customers_Temp.AddressInvoice
						AddressNotice = CRMEstate_Opportunity_Customers_Temp.AddressNotice
						BirthDay = CRMEstate_Opportunity_Customers_Temp.BirthDay
						MotherName = CRMEstate_Opportunity_Customers_Temp.MotherName
						PlaceOfBirth = CRMEstate_Opportunity_Customers_Temp.PlaceOfBirth
						SocialNumber = CRMEstate_Opportunity_Customers_Temp.SocialNumber
						SocialNumberLastFourDigit = CRMEstate_Opportunity_Customers_Temp.SocialNumberLastFourDigit
					End If
				End If
			End If
		End Set
	End Property

	Private _BirthDay As Date
	<RuleRequiredField("CRMEstate_Opportunity_Customers.BirthDay", DefaultContexts.Save)> _
	Public Property BirthDay() As Date
		Get
			Return _BirthDay
		End Get
		Set(value As Date)
			SetPropertyValue("BirthDay", _BirthDay, value)
		End Set
	End Property

	Private _PlaceOfBirth As String
	<RuleRequiredField("CRMEstate_Opportunity_Customers.PlaceOfBirth", DefaultContexts.Save)> _
	Public Property PlaceOfBirth() As String
		Get
			Return _PlaceOfBirth
		End Get
		Set(value As String)
			SetPropertyValue("PlaceOfBirth", _PlaceOfBirth, value)
		End Set
	End Property

	Private _SocialNumberLastFourDigit As String
	<RuleRequiredField("CRMEstate_Opportunity_Customers.SocialNumberLastFourDigit", DefaultContexts.Save)> _
	Public Property SocialNumberLastFourDigit() As String
		Get
			Return _SocialNumberLastFourDigit
		End Get
		Set(value As String)
			SetPropertyValue("SocialNumberLastFourDigit", _SocialNumberLastFourDigit, value)
		End Set
	End Property

	Private _SocialNumber As String
	<RuleRequiredField("CRMEstate_Opportunity_Customers.SocialNumber", DefaultContexts.Save)> _
	Public Property SocialNumber() As String
		Get
			Return _SocialNumber
		End Get
		Set(value As String)
			SetPropertyValue("SocialNumber", _SocialNumber, value)
		End Set
	End Property

	Private _MotherName As String
	<RuleRequiredField("CRMEstate_Opportunity_Customers.MotherName", DefaultContexts.Save)> _
	Public Property MotherName() As String
		Get
			Return _MotherName
		End Get
		Set(value As String)
			SetPropertyValue("MotherName", _MotherName, value)
		End Set
	End Property

	Private _AddressNotice As [Address]
	<RuleRequiredField("CRMEstate_Opportunity_Customers.AddressNotice", DefaultContexts.Save)> _
	Public Property AddressNotice() As [Address]
		Get
			Return _AddressNotice
		End Get
		Set(value As [Address])
			SetPropertyValue("AddressNotice", _AddressNotice, value)
		End Set
	End Property

	Private _AddressInvoice As [Address]
	<RuleRequiredField("CRMEstate_Opportunity_Customers.AddressInvoice", DefaultContexts.Save)> _
	Public Property AddressInvoice() As [Address]
		Get
			Return _AddressInvoice
		End Get
		Set(value As [Address])
			SetPropertyValue("AddressInvoice", _AddressInvoice, value)
		End Set
	End Property

	''' <summary>
	''' This is the customer's share of the right on the property. It is required on save, but no
	''' range is enforced here.
	''' </summary>
	Private _RightQuota As Double
	<RuleRequiredField("CRMEstate_Opportunity_Customers.RightQuota", DefaultContexts.Save)> _
	Public Property RightQuota() As Double
		Get
			Return _RightQuota
		End Get
		Set(value As Double)
			SetPropertyValue("RightQuota", _RightQuota, value)
		End Set
	End Property

	Private _RightState As eRightState
	<RuleRequiredField("CRMEstate_Opportunity_Customers.RightState", DefaultContexts.Save)> _
	Public Property RightState() As eRightState
		Get
			Return _RightState
		End Get
		Set(value As eRightState)
			SetPropertyValue("RightState", _RightState, value)
		End Set
	End Property

	''' <summary>
	''' KSHNumber and CorporateNumber carry no validation rule, so they may stay empty.
	''' </summary>
	Private _KSHNumber As String
	Public Property KSHNumber() As String
		Get
			Return _KSHNumber
		End Get
		Set(value As String)
			SetPropertyValue("KSHNumber", _KSHNumber, value)
		End Set
	End Property

	Private _CorporateNumber As String
	Public Property CorporateNumber() As String
		Get
			Return _CorporateNumber
		End Get
		Set(value As String)
			SetPropertyValue("CorporateNumber", _CorporateNumber, value)
		End Set
	End Property

End Class

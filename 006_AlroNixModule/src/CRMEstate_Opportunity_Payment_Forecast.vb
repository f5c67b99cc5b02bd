' Describes one planned payment for an opportunity property: payer, row order, milestone, invoice
' type, currency, date and amounts. Amounts are kept as net, VAT and gross, in HUF or in another
' currency (the DEV fields). Editing a net or gross HUF amount, or a net DEV amount, recalculates
' the others using the VAT percent from the ImmovablesGroupsParameters found through the
' property's group. All recalculation is skipped while objects load or save, and nothing is
' recalculated when no parameters are found.
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' A currency short name of HUF shows the HUF amounts and hides the DEV ones, and any other
''' currency does the reverse. The rule with criteria "1=1" always disables the VAT and gross
''' fields, so only the net amounts are typed in the view.
''' </summary>
<DefaultClassOptions, NavigationItem(false), CreatableItem(false)> _
<Appearance("CRMEstate_Opportunity_Payment_Forecast Hide HUF If currencyname != HUF", AppearanceItemType:="LayoutItem", Criteria:="CurrencyName.ShortName != 'HUF'", Context:="Any", TargetItems:="SumPriceNettoHUF;SumPriceVATHUF;SumPriceBruttoHUF", Visibility:= ViewItemVisibility.Hide)> _
<Appearance("CRMEstate_Opportunity_Payment_Forecast Hide DEV If currencyname = HUF", AppearanceItemType:="LayoutItem", Criteria:="CurrencyName.ShortName = 'HUF'", Context:="Any", TargetItems:="SumPriceNettoDEV;SumPriceVATDEV;SumPriceBruttoDEV", Visibility:= ViewItemVisibility.Hide)> _
<Appearance("CRMEstate_Opportunity_Payment_Forecast disable some porperties", AppearanceItemType:="ViewItem", Criteria:="1=1", TargetItems:="SumPriceVATHUF;SumPriceVATDEV;SumPriceBruttoHUF;SumPriceBruttoDEV", Enabled:=False)> _
Public Class CRMEstate_Opportunity_Payment_Forecast
	Inherits BaseObject

	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub

	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
		' A new row starts at 100 percent. At construction there is no parent link, so the gross
		' HUF multiply leaves 0 and no recalculation happens.
		SumPricePercent = 100
	End Sub

	Private _CRMEstate_Opportunity_Immovables As CRMEstate_Opportunity_Immovables
	<Association("CRMEstate_Opportunity_Immovables-CRMEstate_Opportunity_Payment_Forecast", GetType(CRMEstate_Opportunity_Immovables))> _
	Public Property CRMEstate_Opportunity_Immovables() As CRMEstate_Opportunity_Immovables
		Get
			Return _CRMEstate_Opportunity_Immovables
		End Get
		Set(value As CRMEstate_Opportunity_Immovables)
			SetPropertyValue("CRMEstate_Opportunity_Immovables", _CRMEstate_Opportunity_Immovables, value)
		End Set
	End Property

	Private _CustomersFrom As CustomersFrom
	<RuleRequiredField("CRMEstate_Opportunity_Payment_Forecast.CustomersFrom", DefaultContexts.Save)> _
	Public Property CustomersFrom() As CustomersFrom
		Get
			Return _CustomersFrom
		End Get
		Set(value As CustomersFrom)
			SetPropertyValue("CustomersFrom", _CustomersFrom, value)
		End Set
	End Property

	Private _RowIndex As Long
	<RuleRequiredField("CRMEstate_Opportunity_Payment_Forecast.RowIndex", DefaultContexts.Save)> _
	Public Property RowIndex() As Long
		Get
			Return _RowIndex
		End Get
		Set(value As Long)
			SetPropertyValue("RowIndex", _RowIndex, value)
		End Set
	End Property

	Private _MileStonePayment As eMileStonePayment
	Public Property MileStonePayment() As eMileStonePayment
		Get
			Return _MileStonePayment
		End Get
		Set(value As eMileStonePayment)
			SetPropertyValue("MileStonePayment", _MileStonePayment, value)
		End Set
	End Property

	Private _InvoiceTypeBase As eInvoiceTypeBase
	Public Property InvoiceTypeBase() As eInvoiceTypeBase
		Get
			Return _InvoiceTypeBase
		End Get
		Set(value As eInvoiceTypeBase)
			SetPropertyValue("InvoiceTypeBase", _InvoiceTypeBase, value)
		End Set
	End Property

	Private _CurrencyName As CurrencyName
	''' <summary>
	''' ImmediatePostData posts the currency at once, so the HUF or DEV appearance rules switch
	''' straight away.
	''' </summary>
	<ImmediatePostData(), RuleRequiredField("CRMEstate_Opportunity_Payment_Forecast.CurrencyName", DefaultContexts.Save)> _
	Public Property CurrencyName() As CurrencyName
		Get
			Return _CurrencyName
		End Get
		Set(value As CurrencyName)
			SetPropertyValue("CurrencyName", _CurrencyName, value)
		End Set
	End Property

	Private _DateExecution As Date
	Public Property DateExecution() As Date
		Get
			Return _DateExecution
		End Get
		Set(value As Date)
			SetPropertyValue("DateExecution", _DateExecution, value)
		End Set
	End Property

	Private _Description As String
	''' <summary>
	''' Size(-1) maps the column to unlimited-length text.
	''' </summary>
	<Size(-1)> _
	Public Property Description() As String
		Get
			Return _Description
		End Get
		Set(value As String)
			SetPropertyValue("Description", _Description, value)
		End Set
	End Property

	Private _SumPriceNettoHUF As Double
	''' <summary>
	''' The range rule applies only when the currency is HUF. A HUF row whose net amount is below
	''' 0.1, including zero, fails validation on save.
	''' </summary>
	<ImmediatePostData(), RuleRange("CRMEstate_Opportunity_Payment_Forecast.SumPriceNettoHUF", DefaultContexts.Save, 0.1, Long.MaxValue, TargetCriteria:="CurrencyName.ShortName = 'HUF'")> _
	Public Property SumPriceNettoHUF() As Double
		Get
			Return _SumPriceNettoHUF
		End Get
		Set(value As Double)
			SetPropertyValue("SumPriceNettoHUF", _SumPriceNettoHUF, value)
			If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
				' This check stops the two setters from looping. With VAT 20, setting net 1000
				' gives VAT 200 and gross 1200. The gross setter then finds 1000 = 1200 - 200 and
				' stops. If the stored gross already equals the new net plus the current VAT,
				' nothing is recalculated.
				If ImmovablesGroupsParameters IsNot Nothing AndAlso SumPriceBruttoHUF <> value + SumPriceVATHUF Then
					' VAT is rounded to whole units, away from zero. For example, net 1234 at 20
					' percent gives 246.8, which becomes 247.
					SumPriceVATHUF = Math.Round(value * (ImmovablesGroupsParameters.VAT.KeyValuePercent / 100), 0, MidpointRounding.AwayFromZero)
					SumPriceBruttoHUF = value + SumPriceVATHUF
				End If
			End If
		End Set
	End Property

	Private _SumPriceVATHUF As Double
	<RuleRange("CRMEstate_Opportunity_Payment_Forecast.SumPriceVATHUF", DefaultContexts.Save, 0.1, Long.MaxValue, TargetCriteria:="CurrencyName.ShortName = 'HUF'")> _
	Public Property SumPriceVATHUF() As Double
		Get
			Return _SumPriceVATHUF
		End Get
		Set(value As Double)
			SetPropertyValue("SumPriceVATHUF", _SumPriceVATHUF, value)
		End Set
	End Property

	Private _SumPriceBruttoHUF As Double
	<ImmediatePostData(), RuleRange("CRMEstate_Opportunity_Payment_Forecast.SumPriceBruttoHUF", DefaultContexts.Save, 0.1, Long.MaxValue, TargetCriteria:="CurrencyName.ShortName = 'HUF'")> _
	Public Property SumPriceBruttoHUF() As Double
		Get
			Return _SumPriceBruttoHUF
		End Get
		Set(value As Double)
			SetPropertyValue("SumPriceBruttoHUF", _SumPriceBruttoHUF, value)
			If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
				If ImmovablesGroupsParameters IsNot Nothing AndAlso SumPriceNettoHUF <> value - SumPriceVATHUF Then
					' Gross is split back into VAT and net. For example, gross 1000 at 20 percent
					' gives 1000 / 120 * 20 = 166.67, rounded to VAT 167 and net 833. The net
					' setter then sees gross 1000 = 833 + 167 and stops.
					SumPriceVATHUF = Math.Round(value / (100 + ImmovablesGroupsParameters.VAT.KeyValuePercent) * ImmovablesGroupsParameters.VAT.KeyValuePercent, 0, MidpointRounding.AwayFromZero)
					SumPriceNettoHUF = value - SumPriceVATHUF
				End If
			End If
		End Set
	End Property

	Private _SumPriceNettoDEV As Double
	<RuleRange("CRMEstate_Opportunity_Payment_Forecast.SumPriceNettoDEV", DefaultContexts.Save, 0.1, Long.MaxValue, TargetCriteria:="CurrencyName.ShortName != 'HUF'")> _
	Public Property SumPriceNettoDEV() As Double
		Get
			Return _SumPriceNettoDEV
		End Get
		Set(value As Double)
			SetPropertyValue("SumPriceNettoDEV", _SumPriceNettoDEV, value)
			If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
				' The DEV path has no equality guard. It rounds VAT to two decimals, for example
				' net 99.99 at 20 percent gives 20.00 and gross 119.99. The gross DEV setter does
				' not recalculate, so the chain ends there.
				If ImmovablesGroupsParameters IsNot Nothing Then
					SumPriceVATDEV = Math.Round(value * (ImmovablesGroupsParameters.VAT.KeyValuePercent / 100), 2, MidpointRounding.AwayFromZero)
					SumPriceBruttoDEV = value + SumPriceVATDEV
				End If
			End If
		End Set
	End Property

	Private _SumPriceVATDEV As Double
	<RuleRange("CRMEstate_Opportunity_Payment_Forecast.SumPriceVATDEV", DefaultContexts.Save, 0.1, Long.MaxValue, TargetCriteria:="CurrencyName.ShortName != 'HUF'")> _
	Public Property SumPriceVATDEV() As Double
		Get
			Return _SumPriceVATDEV
		End Get
		Set(value As Double)
			SetPropertyValue("SumPriceVATDEV", _SumPriceVATDEV, value)
		End Set
	End Property

	Private _SumPriceBruttoDEV As Double
	<RuleRange("CRMEstate_Opportunity_Payment_Forecast.SumPriceBruttoDEV", DefaultContexts.Save, 0.1, Long.MaxValue, TargetCriteria:="CurrencyName.ShortName != 'HUF'")> _
	Public Property SumPriceBruttoDEV() As Double
		Get
			Return _SumPriceBruttoDEV
		End Get
		Set(value As Double)
			SetPropertyValue("SumPriceBruttoDEV", _SumPriceBruttoDEV, value)
		End Set
	End Property

	Private _SumPricePercent As Double
	Public Property SumPricePercent() As Double
		Get
			Return _SumPricePercent
		End Get
		Set(value As Double)
			SetPropertyValue("SumPricePercent", _SumPricePercent, value)
			If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
				' The percent scales the current gross HUF, not an original amount. Gross 1200 set
				' to 50 becomes 600, and the gross setter then gives VAT 100 and net 500 at 20
				' percent. Setting 50 again halves it once more. DEV amounts are not scaled.
				SumPriceBruttoHUF *= value / 100
			End If
		End Set
	End Property

	Private _ContractRows As ContractRows
	Public Property ContractRows() As ContractRows
		Get
			Return _ContractRows
		End Get
		Set(value As ContractRows)
			SetPropertyValue("ContractRows", _ContractRows, value)
		End Set
	End Property

	<Browsable(False)> _
	Public ReadOnly Property ImmovablesGroupsParameters() As ImmovablesGroupsParameters
		Get
			' Each read runs a new FindObject query, and the HUF setters read this property more
			' than once per edit.
			If CRMEstate_Opportunity_Immovables IsNot Nothing AndAlso CRMEstate_Opportunity_Immovables.CRMEstate_Leads_Immovables IsNot Nothing AndAlso CRMEstate_Opportunity_Immovables.CRMEstate_Leads_Immovables.Immovables IsNot Nothing Then
				' Finds the parameters for the linked property's group. The lead property and
				' its property are set here. With no criteria order, the first
				' match is used if several rows share a group.
				Dim Result As ImmovablesGroupsParameters = _
					Session.FindObject(Of ImmovablesGroupsParameters)(CriteriaOperator.Parse("ImmovablesGroups=?", _
						CRMEstate_Opportunity_Immovables.CRMEstate_Leads_Immovables.Immovables.ImmovableGroups))
				Return Result
			Else
				' With no linked opportunity property, lead property or property there is no
				' VAT rate, so amounts cannot
				' be recalculated.
				Return Nothing
			End If
		End Get
	End Property

End Class

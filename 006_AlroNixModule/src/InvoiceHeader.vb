' Stores an invoice header with its lines, VAT summary rows, issuer and customer snapshots,
' payment terms and currency totals, and carries the logic that books it to the ledger. Property
' setters chain defaults: choosing a customer fills empty payment, shipment and quality options,
' and changing the payment option or execution date recomputes DatePayment from
' PaymentOption.PayDay. RecalculateInvoice rebuilds InvoiceVATRows from the lines grouped by VAT
' rate and sums them into the Total fields. BookEntry copies those figures into a GLAccounts
' header with one GLRows entry per line and per VAT row, after BookEntryCheck approves and
' BookEntryRemove has undone any earlier booking. GeneratePDFs renders the invoice report into
' PDF_Original or PDF_Copy.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Security
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports System.Windows.Forms
Imports DevExpress.XtraReports.UI
Imports DevExpress.ExpressApp.Reports
Imports System.Data.SqlClient
Imports DevExpress.ExpressApp.Xpo
Imports System.IO
Imports System.Drawing

''' <summary>
''' The framework evaluates these declarative UI and validation rules. Every detail item locks when
''' IsEditable is False, and InvoiceType and Customers lock once they are set. UserCreated is always
''' read-only, and BankInformation is hidden for PayMode 0. HUF invoices hide CurrencyRate and the
''' DEV row price, while other currencies hide the HUF row price. The save rule refuses an invoice
''' whose IsVATClosed is True. In aToTable_Invoice_Contexts, row_Controlling passes only if it is
''' not a parent, or if it is empty and the invoice type does not require controlling, or if the
''' invoice is a corrigendum.
''' </summary>
<NavigationItem("BusinessTransactions"), System.ComponentModel.DefaultProperty("DisplayName")>
<Appearance("Disable UserCreated InvoiceHeader", AppearanceItemType:="ViewItem", TargetItems:="UserCreated", Enabled:=False, Criteria:="1=1")>
<Appearance("Disable, all properties when IsEditable = False", AppearanceItemType:="ViewItem", TargetItems:="*", Enabled:=False, Criteria:="IsEditable=False", Context:="DetailView")>
<Appearance("Hide BankInfo when PaymentOption.PayMode = 0", AppearanceItemType:="ViewItem", TargetItems:="BankInformation", Criteria:="PaymentOption.PayMode = 0", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Disable InvoiceType when is not empty", AppearanceItemType:="ViewItem", TargetItems:="InvoiceType", Enabled:=False, Criteria:="IsNull(InvoiceType) = False", Context:="DetailView")>
<Appearance("Disable Customers when is not empty in invoice", AppearanceItemType:="ViewItem", TargetItems:="Customers", Enabled:=False, Context:="DetailView", Criteria:="IsNull(Customers) = False")>
<RuleCriteria("RuleCriteria InvoiceHeader-Controlling", "aToTable_Invoice_Contexts", "((row_Controlling.IsParent=False) or (InvoiceType.Rule5DMatrix.RequireControlling=False and isnull(row_Controlling)=True)) or IsCorrigendum=True", CustomMessageTemplate:="Gyüjtő kontrollszám nem választható ki!", SkipNullOrEmptyValues:=False)>
<RuleCriteria("RuleCriteria InvoiceHeader-DateExecution", DefaultContexts.Save, "IsVATClosed=False", CustomMessageTemplate:="ÁFA időszak zárva, nem lehet rögzíteni !", SkipNullOrEmptyValues:=False)>
<Appearance("InvoiceHeader - Hide aCreateInvoiceCreditNote", AppearanceItemType:="Action", TargetItems:="aCreateInvoiceCreditNote", Criteria:="IsEditable=True OR IsStorno=True OR DocumentNumber=''", Visibility:=ViewItemVisibility.Hide)>
<Appearance("InvoiceHeader.TotalNettoDEV Hide", AppearanceItemType:="ViewItem", TargetItems:="row_ListPriceDEV", Criteria:="CurrencyName.ShortName = 'HUF'", Visibility:=ViewItemVisibility.Hide)>
<Appearance("InvoiceHeader.TotalNettoHUF Hide", AppearanceItemType:="ViewItem", TargetItems:="row_ListPriceHUF", Criteria:="CurrencyName.ShortName != 'HUF'", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Hide row_ info when IsEditable=False", AppearanceItemType:="ViewItem", TargetItems:="row_ShortName; row_Description; row_ListPriceHUF; row_ListPriceDEV; row_DiscountPercent;row_QTT; row_Units; row_VAT; row_QualityOption; row_Controlling; row_UniqueObjects; row_CostHolder; row_CostPlace; row_JobNumberObjects; row_CustomsTariffs; row_InvoicePeriod", Criteria:="IsEditable=False", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Hide CurrencyRate", AppearanceItemType:="ViewItem", TargetItems:="CurrencyRate", Criteria:="CurrencyName.ShortName = 'HUF'", Visibility:=ViewItemVisibility.Hide)>
Public Class InvoiceHeader
	Inherits BaseObject
	''' <summary>
	''' Pairs one VAT rate with six amounts: netto, VAT and brutto, each in HUF and in the invoice
	''' currency (DEV). These are the same six amounts that InvoiceVATRows carries.
	''' </summary>
	Structure sVAT
		Public VAT As VAT
		Public AmountNettoHUF As Double
		Public AmountVATHUF As Double
		Public AmountBruttoHUF As Double
		Public AmountNettoDEV As Double
		Public AmountVATDEV As Double
		Public AmountBruttoDEV As Double
	End Structure

	''' <summary>
	''' XPO needs this session constructor to load existing rows, so defaults for new invoices
	''' belong in AfterConstruction, which runs only for newly created objects.
	''' </summary>
	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub

	''' <summary>
	''' Gives a new invoice its starting values: both dates come from GetSQLTime, the currency is
	''' HUF, and the row entry fields start with the VAT and unit records flagged as default and a
	''' quantity of 1.
	''' </summary>
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
		DateCreated = GetSQLTime(Session)
		DateExecution = GetSQLTime(Session)
		' If no currency with short name HUF exists, CurrencyName stays Nothing, and the
		' required-field rule on CurrencyName then stops the save.
		CurrencyName = Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName = 'HUF'"))
		row_VAT = Session.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes='True'"))
		row_Units = Session.FindObject(Of Units)(CriteriaOperator.Parse("DefaultForBusinnes='True'"))
		' A quantity of 1 lets the row_QTT rule, which rejects zero, pass until the user types
		' another value.
		row_QTT = 1
		IsAssetsHandling = True
		VATAvowalType = eVATAvowalType.eGeneral
	End Sub
	''' <summary>
	''' Runs on every save, not only the first one, so the period fields below always follow the
	''' current DateExecution.
	''' </summary>
	Protected Overrides Sub OnSaving()
		MyBase.OnSaving()
		If CurrencyName.ShortName <> "HUF" Then
		End If
		' UserCreated is filled only once, so later saves by other users keep the original
		' creator.
		If UserCreated Is Nothing Then
			' The current user is loaded again by key into this invoice's own session, because XPO
			' refuses to link objects that belong to different sessions.
			UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
		End If
		' The period fields are refilled whenever they differ from DateExecution, so a later
		' change of DateExecution updates them. They are stored without leading
		' zeros: a date in August gives month "8" and quarter "3".
		If DateExecutionYear <> DateExecution.Year.ToString() Then
			DateExecutionYear = DateExecution.Year.ToString()
		End If
		If DateExecutionMonth <> DateExecution.Month.ToString() Then
			DateExecutionMonth = DateExecution.Month.ToString()
		End If
		' DatePart returns the quarter as 1 to 4, so a date in November is stored as "4".
		If DateExecutionQuarter <> DatePart(DateInterval.Quarter, DateExecution).ToString() Then
			DateExecutionQuarter = DatePart(DateInterval.Quarter, DateExecution).ToString()
		End If
		' DatePart with its default arguments counts weeks from Sunday, with week 1 being the week
		' that contains 1 January. So 1 January always gives "1", and late December can give 53 or
		' 54.
		If DateExecutionWeek <> DatePart(DateInterval.WeekOfYear, DateExecution).ToString() Then
			DateExecutionWeek = DatePart(DateInterval.WeekOfYear, DateExecution).ToString()
		End If
	End Sub
#Region "Invoice"
	''' <summary>
	''' These are the invoice lines. RecalculateInvoice groups them by VAT, BookEntry turns each one
	''' into a netto ledger row, and the three collection properties near the end collect related
	''' order, worksheet and contract headers from them.
	''' </summary>
	<VisibleInListView(False)>
	<Association("InvoiceHeader")>
	Public ReadOnly Property InvoiceRows As XPCollection(Of InvoiceRows)
		Get
			Return GetCollection(Of InvoiceRows)("InvoiceRows")
		End Get
	End Property

	''' <summary>
	''' This is the VAT summary per rate. RecalculateInvoice deletes and rebuilds it, and BookEntry
	''' turns each entry that has a VAT into a VAT ledger row.
	''' </summary>
	<VisibleInListView(False)>
	<Association("InvoiceHeader-InvoiceVATRows")>
	Public ReadOnly Property InvoiceVATRows As XPCollection(Of InvoiceVATRows)
		Get
			Return GetCollection(Of InvoiceVATRows)("InvoiceVATRows")
		End Get
	End Property

	''' <summary>
	''' Not an association: each read runs a fresh query for InvoiceHold records whose InvoiceHeader
	''' is this invoice, so the list always reflects the database and the session at the moment of
	''' the read.
	''' </summary>
	<VisibleInListView(False)>
	<VisibleInDetailView(False)>
	<VisibleInLookupListView(False)>
	Public ReadOnly Property InvoiceHold As XPCollection(Of InvoiceHold)
		Get
			Return New XPCollection(Of InvoiceHold)(Session, CriteriaOperator.Parse("InvoiceHeader=?", Me))
		End Get
	End Property

	Private _InvoiceType As InvoiceType
	''' <summary>
	''' The lookup offers only invoice types of the same issuing company whose InvoiceTypeBase is 2
	''' or 3. Once a type is set, an appearance rule locks the field in the detail view.
	''' </summary>
	<DataSourceCriteriaAttribute("CustomersFrom='@This.CustomersFrom' and InvoiceTypeBase in (2,3)")>
	<RuleRequiredField("InvoiceHeader-InvoiceType", DefaultContexts.Save)>
	Public Property InvoiceType() As InvoiceType
		Get
			Return _InvoiceType
		End Get
		Set(ByVal value As InvoiceType)
			SetPropertyValue("InvoiceType", _InvoiceType, value)
		End Set
	End Property

	Private _InvoicePeriod As String
	Public Property InvoicePeriod() As String
		Get
			Return _InvoicePeriod
		End Get
		Set(ByVal value As String)
			SetPropertyValue("InvoicePeriod", _InvoicePeriod, value)
		End Set
	End Property

	''' <summary>
	''' Marked NonCloneable, so a copied invoice starts without a number. DisplayName, the PDF file
	''' names, and the GL header's DocumentNumber and RegistryNumber all derive from this value.
	''' </summary>
	Private _DocumentNumber As String
	<NonCloneable()>
	Public Property DocumentNumber() As String
		Get
			Return _DocumentNumber
		End Get
		Set(ByVal value As String)
			SetPropertyValue("DocumentNumber", _DocumentNumber, value)
		End Set
	End Property

	Private _DocumentNumberProforma As String
	<NonCloneable()>
	Public Property DocumentNumberProforma() As String
		Get
			Return _DocumentNumberProforma
		End Get
		Set(ByVal value As String)
			SetPropertyValue("DocumentNumberProforma", _DocumentNumberProforma, value)
		End Set
	End Property

	''' <summary>
	''' This value is passed unchanged to the GL header, to every GL row that BookEntry creates, and
	''' to GLFunctions.ReconfigurePCI in RecalculateInvoice.
	''' </summary>
	Private _ConnectInfo As String
	<NonCloneable()>
	Public Property ConnectInfo() As String
		Get
			Return _ConnectInfo
		End Get
		Set(ByVal value As String)
			SetPropertyValue("ConnectInfo", _ConnectInfo, value)
		End Set
	End Property

	''' <summary>
	''' The issuing company. It filters the InvoiceType and BankInformation lookups and selects
	''' which VAT report IsVATClosed consults. It is required only in the contracts-rows context.
	''' </summary>
	Private _CustomersFrom As CustomersFrom
	<RuleRequiredField("InvoiceHeader.CustomersFrom", "aInvoiceFromContractsRows_Context")>
	Public Property CustomersFrom() As CustomersFrom
		Get
			Return _CustomersFrom
		End Get
		Set(ByVal value As CustomersFrom)
			SetPropertyValue("CustomersFrom", _CustomersFrom, value)
		End Set
	End Property

	''' <summary>
	''' The buyer. Its setter copies the customer's default payment, shipment and quality options
	''' onto the invoice.
	''' </summary>
	Private _Customers As Customers
	<RuleRequiredField("InvoiceHeader.Customers", "aInvoiceFromContractsRows_Context")>
	Public Property Customers() As Customers
		Get
			Return _Customers
		End Get
		Set(ByVal value As Customers)
			SetPropertyValue("Customers", _Customers, value)
			' This guard limits the defaulting to user edits, so loading a stored invoice or
			' saving it never changes its options.
			If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
				If value IsNot Nothing Then
					' Each option is copied only while the invoice field is still empty, so a
					' value the user has already chosen is never overwritten. Choosing a different
					' customer later does not refresh the options.
					If value.PaymentOption IsNot Nothing And PaymentOption Is Nothing Then
						PaymentOption = value.PaymentOption
					End If
					If value.ShipmentOption IsNot Nothing And ShipmentOption Is Nothing Then
						ShipmentOption = value.ShipmentOption
					End If
					If value.QualityOption IsNot Nothing And QualityOption Is Nothing Then
						QualityOption = value.QualityOption
					End If
				End If
			End If

		End Set
	End Property

	Private _DateCreated As Date
	Public Property DateCreated() As Date
		Get
			Return _DateCreated
		End Get
		Set(ByVal value As Date)
			SetPropertyValue("DateCreated", _DateCreated, value)
		End Set
	End Property

	Private _DateExecution As Date
	''' <summary>
	''' ImmediatePostData sends each edit straight to this setter, so a recomputed DatePayment shows
	''' up while the user is still in the form.
	''' </summary>
	<RuleRequiredField("InvoiceHeader.DateExecution", "aInvoiceFromContractsRows_Context")>
	<ImmediatePostData()>
	Public Property DateExecution() As Date
		Get
			Return _DateExecution
		End Get
		Set(ByVal value As Date)
			SetPropertyValue("DateExecution", _DateExecution, value)
			If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
				If PaymentOption IsNot Nothing Then
					' Only the eDateExecution mode recalculates here. In any other mode, a change
					' of execution date leaves DatePayment as it was.
					Select Case DatePaymentMode
						Case eDatePaymentMode.eDateExecution
							' For example, an execution date of 10 March with a PayDay of 8 gives
							' a payment date of 18 March.
							DatePayment = DateExecution.AddDays(PaymentOption.PayDay)
						Case eDatePaymentMode.eDateCreated
						Case Else
							Exit Select
					End Select
				End If
			End If
			If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
				' Clearing the execution date back to Date.MinValue also clears the payment date,
				' so no due date is left computed from an empty date.
				If DateExecution = Date.MinValue Then
					DatePayment = Date.MinValue
				End If
			End If
		End Set
	End Property

#Region "Calendar Year"
	Private _VATAvowalType As eVATAvowalType
	Public Property VATAvowalType() As eVATAvowalType
		Get
			Return _VATAvowalType
		End Get
		Set(ByVal value As eVATAvowalType)
			SetPropertyValue("VATAvowalType", _VATAvowalType, value)
		End Set
	End Property

	''' <summary>
	''' These period fields are rewritten by OnSaving from DateExecution and hidden from every view,
	''' so any value set by hand is replaced at the next save.
	''' </summary>
	Private _DateExecutionYear As String
	<VisibleInDetailView(False)>
	<VisibleInListView(False)>
	<VisibleInLookupListView(False)>
	Public Property DateExecutionYear() As String
		Get
			Return _DateExecutionYear
		End Get
		Set(ByVal value As String)
			SetPropertyValue("DateExecutionYear", _DateExecutionYear, value)
		End Set
	End Property

	Private _DateExecutionMonth As String
	<VisibleInDetailView(False)>
	<VisibleInListView(False)>
	<VisibleInLookupListView(False)>
	Public Property DateExecutionMonth() As String
		Get
			Return _DateExecutionMonth
		End Get
		Set(ByVal value As String)
			SetPropertyValue("DateExecutionMonth", _DateExecutionMonth, value)
		End Set
	End Property

	Private _DateExecutionQuarter As String
	<VisibleInDetailView(False)>
	<VisibleInListView(False)>
	<VisibleInLookupListView(False)>
	Public Property DateExecutionQuarter() As String
		Get
			Return _DateExecutionQuarter
		End Get
		Set(ByVal value As String)
			SetPropertyValue("DateExecutionQuarter", _DateExecutionQuarter, value)
		End Set
	End Property

	Private _DateExecutionWeek As String
	<VisibleInDetailView(False)>
	<VisibleInListView(False)>
	<VisibleInLookupListView(False)>
	Public Property DateExecutionWeek() As String
		Get
			Return _DateExecutionWeek
		End Get
		Set(ByVal value As String)
			SetPropertyValue("DateExecutionWeek", _DateExecutionWeek, value)
		End Set
	End Property
#End Region

	''' <summary>
	''' Computed by the DateExecution and PaymentOption setters from PayDay and DatePaymentMode. A
	''' direct assignment stands only until one of those setters runs again.
	''' </summary>
	Private _DatePayment As Date
	Public Property DatePayment() As Date
		Get
			Return _DatePayment
		End Get
		Set(ByVal value As Date)
			SetPropertyValue("DatePayment", _DatePayment, value)
		End Set
	End Property

	''' <summary>
	''' Chooses the base date for DatePayment: the execution date for eDateExecution, the creation
	''' date for eDateCreated. Any other value stops the setters from computing a payment date.
	''' </summary>
	Private _DatePaymentMode As eDatePaymentMode
	Public Property DatePaymentMode() As eDatePaymentMode
		Get
			Return _DatePaymentMode
		End Get
		Set(ByVal value As eDatePaymentMode)
			SetPropertyValue("DatePaymentMode", _DatePaymentMode, value)
		End Set
	End Property
	Private _Description As String
	<Size(SizeAttribute.Unlimited)>
	Public Property Description() As String
		Get
			Return _Description
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Description", _Description, value)
		End Set
	End Property

	Private _DescriptionHeader As String
	<Size(SizeAttribute.Unlimited)>
	Public Property DescriptionHeader() As String
		Get
			Return _DescriptionHeader
		End Get
		Set(ByVal value As String)
			SetPropertyValue("DescriptionHeader", _DescriptionHeader, value)
		End Set
	End Property

	''' <summary>
	''' Required on save and in the generate-from-contracts context. Its PayMode also drives the
	''' appearance rule and the validation rule for BankInformation.
	''' </summary>
	Private _PaymentOption As PaymentOption
	<ImmediatePostData()>
	<RuleRequiredField("InvoiceHeader-PaymentOption", "aGenerateInvoicefromContractsRows_Context")>
	<RuleRequiredField("InvoiceHeader-PaymentOption2", DefaultContexts.Save)>
	Public Property PaymentOption() As PaymentOption
		Get
			Return _PaymentOption
		End Get
		Set(ByVal value As PaymentOption)
			SetPropertyValue("PaymentOption", _PaymentOption, value)
			If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
				' Storno invoices keep their dates: picking a payment option on one changes
				' neither DatePayment nor DateExecution.
				If IsStorno = False Then
					' The 1900 bound skips an unset execution date (Date.MinValue), so a due date
					' is never computed from an empty date.
					If DateExecution > #1/1/1900# And PaymentOption IsNot Nothing Then
						Select Case DatePaymentMode
							Case eDatePaymentMode.eDateExecution
								DatePayment = DateExecution.AddDays(PaymentOption.PayDay)
							Case eDatePaymentMode.eDateCreated
								' For example, a creation date of 1 May with a PayDay of 30 gives
								' a payment date of 31 May.
								DatePayment = DateCreated.AddDays(PaymentOption.PayDay)
							Case Else
								Exit Select
						End Select
					End If
					' For cash payments, both dates are reset to the current server time. Setting
					' DateExecution runs its own setter first, but the following line sets
					' DatePayment to the same time in any case.
					If value IsNot Nothing AndAlso value.PayMode = ePayMode.InCash Then
						DateExecution = GetSQLTime(Session)
						DatePayment = GetSQLTime(Session)
					End If
				End If
			End If

		End Set
	End Property

	Private _ShipmentOption As ShipmentOption
	Public Property ShipmentOption() As ShipmentOption
		Get
			Return _ShipmentOption
		End Get
		Set(ByVal value As ShipmentOption)
			SetPropertyValue("ShipmentOption", _ShipmentOption, value)
		End Set
	End Property

	Private _QualityOption As QualityOption
	Public Property QualityOption() As QualityOption
		Get
			Return _QualityOption
		End Get
		Set(ByVal value As QualityOption)
			SetPropertyValue("QualityOption", _QualityOption, value)
		End Set
	End Property


	''' <summary>
	''' ImmediatePostData(True) re-evaluates the appearance rules as soon as the currency changes,
	''' which swaps the visible price fields and shows or hides CurrencyRate.
	''' </summary>
	Private _CurrencyName As CurrencyName
	<RuleRequiredField("InvoiceHeader.CurrencyName required", DefaultContexts.Save)>
	<ImmediatePostData(True)>
	Public Property CurrencyName() As CurrencyName
		Get
			Return _CurrencyName
		End Get
		Set(ByVal value As CurrencyName)
			SetPropertyValue("CurrencyName", _CurrencyName, value)
		End Set
	End Property

	''' <summary>
	''' For any currency other than HUF, the rate must be at least 1, both on save and in
	''' aToTable_Invoice_Contexts. A HUF invoice may keep the default of 0.
	''' </summary>
	Private _CurrencyRate As Double = 0
	<RuleRange("InvoiceHeader-CurrencyRate-aToTable", "aToTable_Invoice_Contexts", 1, Double.MaxValue, TargetCriteria:="CurrencyName.ShortName<>'HUF'")>
	<RuleRange("InvoiceHeader-CurrencyRate", DefaultContexts.Save, 1, Double.MaxValue, TargetCriteria:="CurrencyName.ShortName <> 'HUF'")>
	Public Property CurrencyRate() As Double
		Get
			Return _CurrencyRate
		End Get
		Set(ByVal value As Double)
			SetPropertyValue("CurrencyRate", _CurrencyRate, value)
		End Set
	End Property

	''' <summary>
	''' Starts as True for new invoices. When it is False, one appearance rule disables every detail
	''' item, another hides the row_ entry fields, and IsVATClosed starts checking VAT reports. It
	''' is NonCloneable, so a copy is always editable.
	''' </summary>
	Private _IsEditable As Boolean = True
	<NonCloneable()>
	Public Property IsEditable() As Boolean
		Get
			Return _IsEditable
		End Get
		Set(ByVal value As Boolean)
			SetPropertyValue("IsEditable", _IsEditable, value)
		End Set
	End Property

	''' <summary>
	''' When True, the PaymentOption setter leaves the dates alone, and the credit-note action is
	''' hidden.
	''' </summary>
	Private _IsStorno As Boolean = False
	<NonCloneable()>
	Public Property IsStorno() As Boolean
		Get
			Return _IsStorno
		End Get
		Set(ByVal value As Boolean)
			SetPropertyValue("IsStorno", _IsStorno, value)
		End Set
	End Property

	Private _IsProforma As Boolean = False
	<NonCloneable()>
	Public Property IsProforma() As Boolean
		Get
			Return _IsProforma
		End Get
		Set(ByVal value As Boolean)
			SetPropertyValue("IsProforma", _IsProforma, value)
		End Set
	End Property

	''' <summary>
	''' When True, most row_ entry rules stop applying, and the controlling rule on the class passes
	''' regardless of the chosen row_Controlling.
	''' </summary>
	Private _IsCorrigendum As Boolean = False
	<VisibleInDetailView(False)>
	Public Property IsCorrigendum() As Boolean
		Get
			Return _IsCorrigendum
		End Get
		Set(ByVal value As Boolean)
			SetPropertyValue("IsCorrigendum", _IsCorrigendum, value)
		End Set
	End Property

	Private _IsCreditNote As Boolean = False
	<VisibleInDetailView(False)>
	Public Property IsCreditNote() As Boolean
		Get
			Return _IsCreditNote
		End Get
		Set(ByVal value As Boolean)
			SetPropertyValue("IsCreditNote", _IsCreditNote, value)
		End Set
	End Property


	''' <summary>
	''' The lookup offers only bank entries of the issuing company. The field is required on save
	''' for transfers (PayMode 1), except on earnest-of-tender and advance-payment invoice types.
	''' </summary>
	Private _BankInformation As BankInformation
	<DataSourceCriteriaAttribute("LiquidAssests.CustomerFrom = '@This.CustomersFrom'")>
	<RuleRequiredField("InvoiceHeader-BankInformation", DefaultContexts.Save, TargetCriteria:="PaymentOption.PayMode = 1 and not (InvoiceType.InvoiceTypeBase in ('eEarnestofTender','eAdvancePayment'))")>
	Public Property BankInformation() As BankInformation
		Get
			Return _BankInformation
		End Get
		Set(ByVal value As BankInformation)
			SetPropertyValue("BankInformation", _BankInformation, value)
		End Set
	End Property

	Private _InvoiceHeader As InvoiceHeader
	<NonCloneable()>
	Public Property InvoiceHeader As InvoiceHeader
		Get
			Return _InvoiceHeader
		End Get
		Set(ByVal value As InvoiceHeader)
			SetPropertyValue("InvoiceHeader", _InvoiceHeader, value)
		End Set
	End Property
	Private _LateChargesCountMode As LateChargesCountMode
	Public Property LateChargesCountMode() As LateChargesCountMode
		Get
			Return _LateChargesCountMode
		End Get
		Set(ByVal value As LateChargesCountMode)
			SetPropertyValue("LateChargesCountMode", _LateChargesCountMode, value)
		End Set
	End Property

	''' <summary>
	''' Starts as True, both here and again in AfterConstruction.
	''' </summary>
	Private _IsAssetsHandling As Boolean = True
	<VisibleInDetailView(False)>
	<VisibleInLookupListView(False)>
	Public Property IsAssetsHandling() As Boolean
		Get
			Return _IsAssetsHandling
		End Get
		Set(ByVal value As Boolean)
			SetPropertyValue("IsAssetsHandling", _IsAssetsHandling, value)
		End Set
	End Property

	Private _AssetsHandling_Note As String
	<Size(SizeAttribute.Unlimited)>
	<VisibleInDetailView(False)>
	<VisibleInListView(False)>
	<VisibleInLookupListView(False)>
	Public Property AssetsHandling_Note() As String
		Get
			Return _AssetsHandling_Note
		End Get
		Set(ByVal value As String)
			SetPropertyValue("AssetsHandling_Note", _AssetsHandling_Note, value)
		End Set
	End Property

	Private _AssetsHandlingStatus As AssetsHandlingStatus
	Public Property AssetsHandlingStatus() As AssetsHandlingStatus
		Get
			Return _AssetsHandlingStatus
		End Get
		Set(ByVal value As AssetsHandlingStatus)
			SetPropertyValue("AssetsHandlingStatus", _AssetsHandlingStatus, value)
		End Set
	End Property

	Private _AssetsHandling_GLMixed As GLMixed
	<VisibleInDetailView(False)>
	Public Property AssetsHandling_GLMixed() As GLMixed
		Get
			Return _AssetsHandling_GLMixed
		End Get
		Set(ByVal value As GLMixed)
			SetPropertyValue("AssetsHandling_GLMixed", _AssetsHandling_GLMixed, value)
		End Set
	End Property

	Private _IsLateCharge As Boolean = True
	<VisibleInDetailView(False)>
	Public Property IsLateCharge() As Boolean
		Get
			Return _IsLateCharge
		End Get
		Set(ByVal value As Boolean)
			SetPropertyValue("IsLateCharge", _IsLateCharge, value)
		End Set
	End Property

	''' <summary>
	''' NonCloneable, so a copied invoice gets the copying user at its first save through OnSaving.
	''' </summary>
	Private _UserCreated As User
	<NonCloneable()>
	Public Property UserCreated() As User
		Get
			Return _UserCreated
		End Get
		Set(ByVal value As User)
			SetPropertyValue("UserCreated", _UserCreated, value)
		End Set
	End Property

	Private _NotNeedFinancial As Boolean = False
	Public Property NotNeedFinancial() As Boolean
		Get
			Return _NotNeedFinancial
		End Get
		Set(ByVal value As Boolean)
			SetPropertyValue("NotNeedFinancial", _NotNeedFinancial, value)
		End Set
	End Property

	Private _LateChargesBalanceHUF As Double
	Public Property LateChargesBalanceHUF() As Double
		Get
			Return _LateChargesBalanceHUF
		End Get
		Set(ByVal value As Double)
			SetPropertyValue("LateChargesBalanceHUF", _LateChargesBalanceHUF, value)
		End Set
	End Property

	''' <summary>
	''' The Saved_ fields are plain stored strings holding the customer's and the issuer's details
	''' as separate columns. Being NonCloneable, they start empty on a copied invoice.
	''' </summary>
	Private _Saved_Customers_Name As String
	<NonCloneable()>
	Public Property Saved_Customers_Name() As String
		Get
			Return _Saved_Customers_Name
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_Customers_Name", _Saved_Customers_Name, value)
		End Set
	End Property

	Private _Saved_Customers_Address_Country As String
	<NonCloneable()>
	Public Property Saved_Customers_Address_Country() As String
		Get
			Return _Saved_Customers_Address_Country
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_Customers_Address_Country", _Saved_Customers_Address_Country, value)
		End Set
	End Property

	Private _Saved_Customers_Address_ZipPostal As String
	<NonCloneable()>
	Public Property Saved_Customers_Address_ZipPostal() As String
		Get
			Return _Saved_Customers_Address_ZipPostal
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_Customers_Address_ZipPostal", _Saved_Customers_Address_ZipPostal, value)
		End Set
	End Property

	Private _Saved_Customers_Address_Street As String
	<NonCloneable()>
	Public Property Saved_Customers_Address_Street() As String
		Get
			Return _Saved_Customers_Address_Street
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_Customers_Address_Street", _Saved_Customers_Address_Street, value)
		End Set
	End Property

	Private _Saved_Customers_Address_City As String
	<NonCloneable()>
	Public Property Saved_Customers_Address_City() As String
		Get
			Return _Saved_Customers_Address_City
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_Customers_Address_City", _Saved_Customers_Address_City, value)
		End Set
	End Property

	Private _Saved_Customers_Address_StateProvince As String
	<NonCloneable()>
	Public Property Saved_Customers_Address_StateProvince() As String
		Get
			Return _Saved_Customers_Address_StateProvince
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_Customers_Address_StateProvince", _Saved_Customers_Address_StateProvince, value)
		End Set
	End Property

	Private _Saved_Customers_VATNumber As String
	<NonCloneable()>
	Public Property Saved_Customers_VATNumber() As String
		Get
			Return _Saved_Customers_VATNumber
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_Customers_VATNumber", _Saved_Customers_VATNumber, value)
		End Set
	End Property

	Private _Saved_Customers_VATNumberEU As String
	<NonCloneable()>
	Public Property Saved_Customers_VATNumberEU() As String
		Get
			Return _Saved_Customers_VATNumberEU
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_Customers_VATNumberEU ", _Saved_Customers_VATNumberEU, value)
		End Set
	End Property


	Private _Saved_CustomersFrom_Name As String
	<NonCloneable()>
	Public Property Saved_CustomersFrom_Name() As String
		Get
			Return _Saved_CustomersFrom_Name
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_CustomersFrom_Name", _Saved_CustomersFrom_Name, value)
		End Set
	End Property

	Private _Saved_CustomersFrom_Address_Country As String
	<NonCloneable()>
	Public Property Saved_CustomersFrom_Address_Country() As String
		Get
			Return _Saved_CustomersFrom_Address_Country
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_CustomersFrom_Address_Country", _Saved_CustomersFrom_Address_Country, value)
		End Set
	End Property

	Private _Saved_CustomersFrom_Address_ZipPostal As String
	<NonCloneable()>
	Public Property Saved_CustomersFrom_Address_ZipPostal() As String
		Get
			Return _Saved_CustomersFrom_Address_ZipPostal
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_CustomersFrom_Address_ZipPostal", _Saved_CustomersFrom_Address_ZipPostal, value)
		End Set
	End Property

	Private _Saved_CustomersFrom_Address_Street As String
	<NonCloneable()>
	Public Property Saved_CustomersFrom_Address_Street() As String
		Get
			Return _Saved_CustomersFrom_Address_Street
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_CustomersFrom_Address_Street", _Saved_CustomersFrom_Address_Street, value)
		End Set
	End Property

	Private _Saved_CustomersFrom_Address_City As String
	<NonCloneable()>
	Public Property Saved_CustomersFrom_Address_City() As String
		Get
			Return _Saved_CustomersFrom_Address_City
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_CustomersFrom_Address_City", _Saved_CustomersFrom_Address_City, value)
		End Set
	End Property

	Private _Saved_CustomersFrom_Address_StateProvince As String
	<NonCloneable()>
	Public Property Saved_CustomersFrom_Address_StateProvince() As String
		Get
			Return _Saved_CustomersFrom_Address_StateProvince
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_CustomersFrom_Address_StateProvince", _Saved_CustomersFrom_Address_StateProvince, value)
		End Set
	End Property

	Private _Saved_CustomersFrom_VATNumber As String
	<NonCloneable()>
	Public Property Saved_CustomersFrom_VATNumber() As String
		Get
			Return _Saved_CustomersFrom_VATNumber
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_CustomersFrom_VATNumber", _Saved_CustomersFrom_VATNumber, value)
		End Set
	End Property

	Private _Saved_CustomersFrom_VATNumberEU As String
	<NonCloneable()>
	Public Property Saved_CustomersFrom_VATNumberEU() As String
		Get
			Return _Saved_CustomersFrom_VATNumberEU
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_CustomersFrom_VATNumberEU", _Saved_CustomersFrom_VATNumberEU, value)
		End Set
	End Property

	Private _Saved_CustomersFrom_Bank_ShortName As String
	<NonCloneable()>
	Public Property Saved_CustomersFrom_Bank_ShortName() As String
		Get
			Return _Saved_CustomersFrom_Bank_ShortName
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_CustomersFrom_Bank_ShortName", _Saved_CustomersFrom_Bank_ShortName, value)
		End Set
	End Property

	Private _Saved_CustomersFrom_Bank_IBAN As String
	<NonCloneable()>
	Public Property Saved_CustomersFrom_Bank_IBAN() As String
		Get
			Return _Saved_CustomersFrom_Bank_IBAN
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_CustomersFrom_Bank_IBAN", _Saved_CustomersFrom_Bank_IBAN, value)
		End Set
	End Property

	Private _Saved_CustomersFrom_Bank_SWIFT As String
	<NonCloneable()>
	Public Property Saved_CustomersFrom_Bank_SWIFT() As String
		Get
			Return _Saved_CustomersFrom_Bank_SWIFT
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_CustomersFrom_Bank_SWIFT", _Saved_CustomersFrom_Bank_SWIFT, value)

		End Set
	End Property

	Private _Saved_CustomersFrom_Bank_AccountNumber As String
	<NonCloneable()>
	Public Property Saved_CustomersFrom_Bank_AccountNumber() As String
		Get
			Return _Saved_CustomersFrom_Bank_AccountNumber
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Saved_CustomersFrom_Bank_AccountNumber", _Saved_CustomersFrom_Bank_AccountNumber, value)
		End Set
	End Property

	''' <summary>
	''' The result is laid out as "zip city", a line break, the street, a line break, and then the
	''' country. Empty parts stay as blanks, because &amp; treats Nothing as an empty string.
	''' </summary>
	Public ReadOnly Property Saved_Customers_FullAddress As String
		Get
			Return "" & Saved_Customers_Address_ZipPostal & " " & Saved_Customers_Address_City & " " & Chr(13) & Chr(10) & Saved_Customers_Address_Street & Chr(13) & Chr(10) & Saved_Customers_Address_Country
		End Get
	End Property

	Public ReadOnly Property Saved_CustomersFrom_FullAddress As String
		Get
			Return "" & Saved_CustomersFrom_Address_ZipPostal & " " & Saved_CustomersFrom_Address_City & " " & Chr(13) & Chr(10) & Saved_CustomersFrom_Address_Street & Chr(13) & Chr(10) & Saved_CustomersFrom_Address_Country
		End Get
	End Property

	''' <summary>
	''' The Total fields are written by RecalculateInvoice as sums over InvoiceVATRows, and
	''' BookEntry copies the brutto totals to the GL header. The brutto totals are NonCloneable.
	''' </summary>
	Private _TotalBruttoHUF As Double = 0
	<NonCloneable()>
	Public Property TotalBruttoHUF() As Double
		Get
			Return _TotalBruttoHUF
		End Get
		Set(ByVal value As Double)
			SetPropertyValue("TotalBruttoHUF", _TotalBruttoHUF, value)
		End Set
	End Property

	Private _TotalNettoHUF As Double = 0
	Public Property TotalNettoHUF() As Double
		Get
			Return _TotalNettoHUF
		End Get
		Set(ByVal value As Double)
			SetPropertyValue("TotalNettoHUF", _TotalNettoHUF, value)
		End Set
	End Property

	Private _TotalVATHUF As Double = 0
	Public Property TotalVATHUF() As Double
		Get
			Return _TotalVATHUF
		End Get
		Set(ByVal value As Double)
			SetPropertyValue("TotalVATHUF", _TotalVATHUF, value)
		End Set
	End Property

	Private _TotalBruttoDEV As Double = 0
	<NonCloneable()>
	Public Property TotalBruttoDEV() As Double
		Get
			Return _TotalBruttoDEV
		End Get
		Set(ByVal value As Double)
			SetPropertyValue("TotalBruttoDEV", _TotalBruttoDEV, value)
		End Set
	End Property

	Private _TotalNettoDEV As Double = 0
	Public Property TotalNettoDEV() As Double
		Get
			Return _TotalNettoDEV
		End Get
		Set(ByVal value As Double)
			SetPropertyValue("TotalNettoDEV", _TotalNettoDEV, value)
		End Set
	End Property

	Private _TotalVATDEV As Double = 0
	Public Property TotalVATDEV() As Double
		Get
			Return _TotalVATDEV
		End Get
		Set(ByVal value As Double)
			SetPropertyValue("TotalVATDEV", _TotalVATDEV, value)
		End Set
	End Property

	Private _PCIGroup As PCIGroup
	Public Property PCIGroup() As PCIGroup
		Get
			Return _PCIGroup
		End Get
		Set(ByVal value As PCIGroup)
			SetPropertyValue("PCIGroup", _PCIGroup, value)
		End Set
	End Property

	''' <summary>
	''' RecalculateInvoice fills this from the brutto total in the invoice's own currency. The
	''' column holds 255 characters.
	''' </summary>
	Private _HUNumberToText As String = ""
	<Size(255)>
	<NonCloneable()>
	Public Property HUNumberToText() As String
		Get
			Return _HUNumberToText
		End Get
		Set(ByVal value As String)
			SetPropertyValue("HUNumberToText", _HUNumberToText, value)
		End Set
	End Property

	Private _IsImported As Boolean = False

	<NonCloneable()>
	Public Property IsImported() As Boolean
		Get
			Return _IsImported
		End Get
		Set(ByVal value As Boolean)
			SetPropertyValue("IsImported", _IsImported, value)
		End Set
	End Property


	''' <summary>
	''' The ledger header created by BookEntry. While it is set, IsBookEntry is True and
	''' BookEntryCheck refuses to book again. BookEntryRemove deletes it and resets it to Nothing.
	''' </summary>
	Private _GLAccounts As GLAccounts
	<NonCloneable()>
	Public Property GLAccounts() As GLAccounts
		Get
			Return _GLAccounts
		End Get
		Set(ByVal value As GLAccounts)
			SetPropertyValue("GLAccounts", _GLAccounts, value)
		End Set
	End Property

	''' <summary>
	''' Holds the message of the latest failed booking step. BookEntryCheck and BookEntryRemove save
	''' it even when they abort.
	''' </summary>
	Private _BookEntryErrorString As String = ""
	<Size(255)>
	<NonCloneable()>
	Public Property BookEntryErrorString() As String
		Get
			Return _BookEntryErrorString
		End Get
		Set(ByVal value As String)
			SetPropertyValue("BookEntryErrorString", _BookEntryErrorString, value)
		End Set
	End Property

	Private _ReadyforBookEntry As Boolean = False
	<NonCloneable()>
	Public Property ReadyforBookEntry() As Boolean
		Get
			Return _ReadyforBookEntry
		End Get
		Set(ByVal value As Boolean)
			SetPropertyValue("ReadyforBookEntry", _ReadyforBookEntry, value)
		End Set
	End Property

	Private _PDF_Original As FileData
	Public Property PDF_Original() As FileData
		Get
			Return _PDF_Original
		End Get
		Set(ByVal value As FileData)
			SetPropertyValue("PDF_Original", _PDF_Original, value)
		End Set
	End Property

	Private _PDF_Copy As FileData
	Public Property PDF_Copy() As FileData
		Get
			Return _PDF_Copy
		End Get
		Set(ByVal value As FileData)
			SetPropertyValue("PDF_Copy", _PDF_Copy, value)
		End Set
	End Property

	''' <summary>
	''' GeneratePDFs stores the rendered PDF as PDF_Original when this is exactly 1, and as PDF_Copy
	''' for any other value, 0 included.
	''' </summary>
	Private _PrintCopy As Long = 0
	Public Property PrintCopy() As Long
		Get
			Return _PrintCopy
		End Get
		Set(ByVal value As Long)
			SetPropertyValue("PrintCopy", _PrintCopy, value)
		End Set
	End Property

	''' <summary>
	''' True exactly when the invoice has a ledger header, which means it has been booked.
	''' </summary>
	Public ReadOnly Property IsBookEntry() As Boolean
		Get
			If _GLAccounts IsNot Nothing Then
				Return True
			Else
				Return False
			End If
		End Get
	End Property

	''' <summary>
	''' Combines DocumentNumber and the currency code with a comma, for example "number,HUF".
	''' Without a currency, it is just the number.
	''' </summary>
	<VisibleInDetailView(False)>
	Public ReadOnly Property DisplayName() As String
		Get
			If CurrencyName IsNot Nothing Then
				Return DocumentNumber & "," & CurrencyName.ShortName
			Else
				Return DocumentNumber
			End If
		End Get
	End Property

	''' <summary>
	''' Reads the postal display name of the contact on the first order header linked through the
	''' invoice lines. It returns an empty string when no line refers to an order.
	''' </summary>
	<VisibleInListView(False)>
	<VisibleInDetailView(False)>
	<VisibleInLookupListView(False)>
	Public ReadOnly Property Contact_string As String
		Get
			Dim p1 As String = ""
			If OrderInHeader_Collection.Count > 0 Then
				p1 = OrderInHeader_Collection(0).Contacts.DisplayNamePostal.ToString()
			End If
			Return p1
		End Get
	End Property

	<VisibleInListView(False)>
	<VisibleInDetailView(False)>
	<VisibleInLookupListView(False)>
	Public ReadOnly Property CustomersRefNumber_string As String
		Get
			' Works like Contact_string, but returns the customer reference number of the first
			' linked order header, if it has one.
			Dim p1 As String = ""
			If OrderInHeader_Collection.Count > 0 Then
				If OrderInHeader_Collection(0).CustomersRefNumber <> Nothing Then
					p1 = OrderInHeader_Collection(0).CustomersRefNumber.ToString()
				End If
			End If
			Return p1
		End Get
	End Property

#Region "Factoring"
	''' <summary>
	''' The factoring fields are stored values only; nothing in this class reads or derives them.
	''' </summary>
	Private _IsFactoring As Boolean = False
	Public Property IsFactoring() As Boolean
		Get
			Return _IsFactoring
		End Get
		Set(ByVal value As Boolean)
			SetPropertyValue("IsFactoring", _IsFactoring, value)
		End Set
	End Property

	Private _Factoring_PDF_Signed As FileData
	Public Property Factoring_PDF_Signed() As FileData
		Get
			Return _Factoring_PDF_Signed
		End Get
		Set(ByVal value As FileData)
			SetPropertyValue("Factoring_PDF_Signed", _Factoring_PDF_Signed, value)
		End Set
	End Property

	Private _Factoring_Send As Boolean = False
	Public Property Factoring_Send() As Boolean
		Get
			Return _Factoring_Send
		End Get
		Set(ByVal value As Boolean)
			SetPropertyValue("Factoring_Send", _Factoring_Send, value)
		End Set
	End Property

	Private _Factoring_Send_Date As Date
	Public Property Factoring_Send_Date() As Date
		Get
			Return _Factoring_Send_Date
		End Get
		Set(ByVal value As Date)
			SetPropertyValue("Factoring_Send_Date", _Factoring_Send_Date, value)
		End Set
	End Property

	Private _Factoring_Send_Number As String
	Public Property Factoring_Send_Number() As String
		Get
			Return _Factoring_Send_Number
		End Get
		Set(ByVal value As String)
			SetPropertyValue("Factoring_Send_Number", _Factoring_Send_Number, value)
		End Set
	End Property

	Private _InvoiceFactoringRows As InvoiceFactoringRows
	Public Property InvoiceFactoringRows() As InvoiceFactoringRows
		Get
			Return _InvoiceFactoringRows
		End Get
		Set(ByVal value As InvoiceFactoringRows)
			SetPropertyValue("InvoiceFactoringRows", _InvoiceFactoringRows, value)
		End Set
	End Property

	Private _InvoiceFactoringParameter As InvoiceFactoringParameter
	Public Property InvoiceFactoringParameter() As InvoiceFactoringParameter
		Get
			Return _InvoiceFactoringParameter
		End Get
		Set(ByVal value As InvoiceFactoringParameter)
			SetPropertyValue("InvoiceFactoringParameter", _InvoiceFactoringParameter, value)
		End Set
	End Property

	Private _InvoiceFactoringBank As InvoiceFactoringBank
	Public Property InvoiceFactoringBank() As InvoiceFactoringBank
		Get
			Return _InvoiceFactoringBank
		End Get
		Set(ByVal value As InvoiceFactoringBank)
			SetPropertyValue("InvoiceFactoringBank", _InvoiceFactoringBank, value)
		End Set
	End Property

#End Region

#End Region

#Region "InvoiceRows"
	''' <summary>
	''' The row_ properties are NonPersistent entry fields for composing a new invoice line on the
	''' header form. They live only in memory, are validated in aToTable_Invoice_Contexts, and are
	''' hidden when IsEditable is False.
	''' </summary>
	Private _row_CustomsTariffs As CustomsTariffs
	<NonPersistent()>
	<VisibleInListView(False)>
	Public Property row_CustomsTariffs() As CustomsTariffs
		Get
			Return _row_CustomsTariffs
		End Get
		Set(ByVal value As CustomsTariffs)
			SetPropertyValue("row_CustomsTariffs", _row_CustomsTariffs, value)
		End Set
	End Property

	Private _row_ShortName As String
	''' <summary>
	''' Required in the row-entry context unless the invoice is a corrigendum.
	''' </summary>
	<RuleRequiredField("InvoiceHeader-row_ShortName", "aToTable_Invoice_Contexts", TargetCriteria:="IsCorrigendum=False")>
	<NonPersistent()>
	<VisibleInListView(False)>
	Public Property row_ShortName() As String
		Get
			Return _row_ShortName
		End Get
		Set(ByVal value As String)
			SetPropertyValue("row_ShortName", _row_ShortName, value)
		End Set
	End Property

	Private _row_Description As String
	<NonPersistent()>
	<VisibleInListView(False)>
	<Size(4000)>
	Public Property row_Description() As String
		Get
			Return _row_Description
		End Get
		Set(ByVal value As String)
			SetPropertyValue("row_Description", _row_Description, value)
		End Set
	End Property

	Private _row_ListPriceHUF As Double = 0
	''' <summary>
	''' The lower bound of 0.00001 rejects zero and negative HUF prices, but only on HUF invoices.
	''' </summary>
	<RuleRange("InvoiceHeader-row_ListPriceHUF", "aToTable_Invoice_Contexts", 0.00001, Double.MaxValue, TargetCriteria:="CurrencyName.ShortName='HUF'")>
	<NonPersistent()>
	<VisibleInListView(False)>
	Public Property row_ListPriceHUF() As Double
		Get
			Return _row_ListPriceHUF
		End Get
		Set(ByVal value As Double)
			SetPropertyValue("row_ListPriceHUF", _row_ListPriceHUF, value)
		End Set
	End Property

	Private _row_ListPriceDEV As Double = 0
	''' <summary>
	''' On other currencies, the DEV price must be positive unless the invoice is a corrigendum.
	''' </summary>
	<RuleRange("InvoiceHeader-row_ListPriceDEV", "aToTable_Invoice_Contexts", 0.00001, Double.MaxValue, TargetCriteria:="CurrencyName.ShortName!='HUF' and IsCorrigendum=False")>
	<NonPersistent()>
	<VisibleInListView(False)>
	Public Property row_ListPriceDEV() As Double
		Get
			Return _row_ListPriceDEV
		End Get
		Set(ByVal value As Double)
			SetPropertyValue("row_ListPriceDEV", _row_ListPriceDEV, value)
			' The HUF price is derived only on user edits, so loading and saving never overwrite
			' it.
			If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
				' The rate is rounded to two decimals before the multiplication, and the product
				' is not rounded. For example, a rate of 385.4567 and a price of 10 give 385.46 ×
				' 10 = 3854.6. A later change of CurrencyRate does not update row_ListPriceHUF.
				row_ListPriceHUF = Math.Round(CurrencyRate, 2, MidpointRounding.AwayFromZero) * value
			End If
		End Set
	End Property

	Private _row_DiscountPercent As Double
	''' <summary>
	''' The discount must lie between 0 and 99 inclusive, so a line can never be discounted to zero.
	''' </summary>
	<RuleRange("InvoiceHeader-row_DiscountPercent", "aToTable_Invoice_Contexts", 0, 99, TargetCriteria:="IsCorrigendum=False")>
	<NonPersistent()>
	<VisibleInListView(False)>
	Public Property row_DiscountPercent() As Double
		Get
			Return _row_DiscountPercent
		End Get
		Set(ByVal value As Double)
			SetPropertyValue("row_DiscountPercent", _row_DiscountPercent, value)
		End Set
	End Property

	Private _row_QTT As Double = 0
	''' <summary>
	''' Any value except zero passes, so negative quantities are allowed.
	''' </summary>
	<RuleValueComparison("InvoiceHeader-row_QTT", "aToTable_Invoice_Contexts", ValueComparisonType.NotEquals, 0)>
	<NonPersistent()>
	<VisibleInListView(False)>
	Public Property row_QTT() As Double
		Get
			Return _row_QTT
		End Get
		Set(ByVal value As Double)
			SetPropertyValue("row_QTT", _row_QTT, value)
		End Set
	End Property

	Private _row_Units As Units
	<RuleRequiredField("InvoiceHeader-row_Units", "aToTable_Invoice_Contexts", TargetCriteria:="IsCorrigendum=False")>
	<NonPersistent()>
	<VisibleInListView(False)>
	Public Property row_Units() As Units
		Get
			Return _row_Units
		End Get
		Set(ByVal value As Units)
			SetPropertyValue("row_Units", _row_Units, value)
		End Set
	End Property

	Private _row_VAT As VAT
	<RuleRequiredField("InvoiceHeader-row_VAT", "aToTable_Invoice_Contexts", TargetCriteria:="IsCorrigendum=False")>
	<NonPersistent()>
	<VisibleInListView(False)>
	Public Property row_VAT() As VAT
		Get
			Return _row_VAT
		End Get
		Set(ByVal value As VAT)
			SetPropertyValue("row_VAT", _row_VAT, value)
		End Set
	End Property

	Private _row_QualityOption As QualityOption
	<NonPersistent()>
	<VisibleInListView(False)>
	Public Property row_QualityOption() As QualityOption
		Get
			Return _row_QualityOption
		End Get
		Set(ByVal value As QualityOption)
			SetPropertyValue("row_QualityOption", _row_QualityOption, value)
		End Set
	End Property

	''' <summary>
	''' Hidden in the detail and lookup views.
	''' </summary>
	Private _row_InvoicePeriod As String
	<NonPersistent()>
	<VisibleInDetailView(False)>
	<VisibleInLookupListView(False)>
	Public Property row_InvoicePeriod() As String
		Get
			Return _row_InvoicePeriod
		End Get
		Set(ByVal value As String)
			SetPropertyValue("row_InvoicePeriod", _row_InvoicePeriod, value)
		End Set
	End Property

	''' <summary>
	''' row_Products and row_Services are hidden in every view, so only code can set them.
	''' </summary>
	Private _row_Products As Products
	<NonPersistent()>
	<VisibleInListView(False)>
	<VisibleInDetailView(False)>
	<VisibleInLookupListView(False)>
	Public Property row_Products() As Products
		Get
			Return _row_Products
		End Get
		Set(ByVal value As Products)
			SetPropertyValue("row_Products", _row_Products, value)
		End Set
	End Property

	Private _row_Services As Services
	<NonPersistent()>
	<VisibleInListView(False)>
	<VisibleInDetailView(False)>
	<VisibleInLookupListView(False)>
	Public Property row_Services() As Services
		Get
			Return _row_Services
		End Get
		Set(ByVal value As Services)
			SetPropertyValue("row_Services", _row_Services, value)
		End Set
	End Property

	Private _row_Controlling As Controlling
	''' <summary>
	''' The lookup excludes advance-payment controlling entries. The field is required only when the
	''' invoice type's Rule5DMatrix sets RequireControlling and the invoice is not a corrigendum.
	''' </summary>
	<NonPersistent()>
	<VisibleInListView(False)>
	<DataSourceCriteria("IsAdvancePayment=False")>
	<RuleRequiredField("InvoiceHeader-row_Controlling", "aToTable_Invoice_Contexts", TargetCriteria:="InvoiceType.Rule5DMatrix.RequireControlling=True and IsCorrigendum=False")>
	Public Property row_Controlling() As Controlling
		Get
			Return _row_Controlling
		End Get

		Set(ByVal value As Controlling)
			SetPropertyValue("row_Controlling", _row_Controlling, value)
		End Set
	End Property

	Private _row_UniqueObjects As UniqueObjects
	''' <summary>
	''' This and the next three dimension fields follow the same pattern: each is required only when
	''' its Require flag in the invoice type's Rule5DMatrix is set and the invoice is not a
	''' corrigendum.
	''' </summary>
	<NonPersistent()>
	<VisibleInListView(False)>
	<RuleRequiredField("InvoiceHeader-row_UniqueObjects", "aToTable_Invoice_Contexts", TargetCriteria:="InvoiceType.Rule5DMatrix.RequireUniqueObjects=True and IsCorrigendum=False")>
	Public Property row_UniqueObjects() As UniqueObjects
		Get
			Return _row_UniqueObjects
		End Get
		Set(ByVal value As UniqueObjects)
			SetPropertyValue("row_UniqueObjects", _row_UniqueObjects, value)
		End Set
	End Property

	Private _row_CostHolder As CostHolder
	<NonPersistent()>
	<VisibleInListView(False)>
	<RuleRequiredField("InvoiceHeader-row_CostHolder", "aToTable_Invoice_Contexts", TargetCriteria:="InvoiceType.Rule5DMatrix.RequireCostHolder=True and IsCorrigendum=False")>
	Public Property row_CostHolder() As CostHolder
		Get
			Return _row_CostHolder
		End Get
		Set(ByVal value As CostHolder)
			SetPropertyValue("row_CostHolder", _row_CostHolder, value)
		End Set
	End Property

	Private _row_CostPlace As CostPlace
	<NonPersistent()>
	<VisibleInListView(False)>
	<RuleRequiredField("InvoiceHeader-row_CostPlace", "aToTable_Invoice_Contexts", TargetCriteria:="InvoiceType.Rule5DMatrix.RequireCostPlace=True and IsCorrigendum=False")>
	Public Property row_CostPlace() As CostPlace
		Get
			Return _row_CostPlace
		End Get
		Set(ByVal value As CostPlace)
			SetPropertyValue("row_CostPlace", _row_CostPlace, value)
		End Set
	End Property

	Private _row_JobNumberObjects As JobNumberObjects
	<NonPersistent()>
	<VisibleInListView(False)>
	<RuleRequiredField("InvoiceHeader-row_JobNumberObjects", "aToTable_Invoice_Contexts", TargetCriteria:="InvoiceType.Rule5DMatrix.RequireJobNumberObjects=True and IsCorrigendum=False")>
	Public Property row_JobNumberObjects() As JobNumberObjects
		Get
			Return _row_JobNumberObjects
		End Get
		Set(ByVal value As JobNumberObjects)
			SetPropertyValue("row_JobNumberObjects", _row_JobNumberObjects, value)
		End Set
	End Property

#End Region

#Region "VAT recalculate"
	''' <summary>
	''' VAT recalculator
	''' </summary>
	Public Sub RecalculateInvoice(ByVal _InvoiceHeader As InvoiceHeader, ByVal _ocur As XPObjectSpace)
		' Rebuilds the VAT summary of _InvoiceHeader from its lines through _ocur and commits it.
		' Callers must supply an invoice whose CurrencyName is set, because the currency's short
		' name is read near the end.
		Dim invlines As InvoiceVATRows
		Dim c As Int64 = 1
		Dim c2 As Int64 = 1
		Dim _Changed As Boolean = False

		' The old summary rows are deleted first, so each run replaces the summary instead of
		' adding to it.
		_ocur.Delete(_InvoiceHeader.InvoiceVATRows)

		' The grouping is done by the database: one group per VAT record, with the netto sum taken
		' as (list price − discount price) × quantity. Lines without a VAT form their own group.
		Dim vatGroups = From invoice In New XPQuery(Of InvoiceRows)(_ocur.Session) Where invoice.InvoiceHeader.Oid = _InvoiceHeader.Oid Group invoice By invoice.VAT Into g = Group _
			Select VAT, AmountNettoHUF = g.Sum(Function(inv) (inv.ListPriceHUF - inv.DiscountPriceHUF) * inv.QTT), AmountNettoDEV = g.Sum(Function(inv) (inv.ListPriceDEV - inv.DiscountPriceDEV) * inv.QTT), _
			S2 = g.Sum(Function(inv) inv.ListPriceDEV), M1 = g.Max(Function(inv) inv.DiscountPriceHUF * inv.QTT)
		For Each vatGroup In vatGroups
			invlines = _ocur.CreateObject(Of InvoiceVATRows)()
			invlines.InvoiceHeader = _InvoiceHeader
			invlines.VAT = vatGroup.VAT
			invlines.AmountNettoHUF = vatGroup.AmountNettoHUF
			invlines.AmountVATHUF = 0
			' A group without a VAT gets a VAT amount of 0, so its brutto equals its rounded
			' netto.
			If vatGroup.VAT IsNot Nothing Then
				' The VAT is taken from the unrounded netto and rounded to whole forints. For
				' example, a rate of 0.27 and a netto of 1000.4 give a VAT of 270.108, rounded to
				' 270.
				invlines.AmountVATHUF = Math.Round(vatGroup.VAT.KeyValue * invlines.AmountNettoHUF, 0, MidpointRounding.AwayFromZero)
			End If
			' Continuing the example: the brutto is 1000 + 270 = 1270, and only after that is the
			' stored netto rounded to 1000.
			invlines.AmountBruttoHUF = Math.Round(invlines.AmountNettoHUF, 0, MidpointRounding.AwayFromZero) + invlines.AmountVATHUF
			invlines.AmountNettoHUF = Math.Round(invlines.AmountNettoHUF, 0, MidpointRounding.AwayFromZero)

			' In the invoice currency, the netto is rounded to two decimals first and the VAT is
			' computed from that rounded value. For example, 100.125 becomes 100.13, and at 0.27
			' the VAT is 27.0351, which rounds to 27.04, giving a brutto of 127.17.
			invlines.AmountNettoDEV = Math.Round(vatGroup.AmountNettoDEV, 2, MidpointRounding.AwayFromZero)
			invlines.AmountVATDEV = 0
			If vatGroup.VAT IsNot Nothing Then
				invlines.AmountVATDEV = Math.Round(vatGroup.VAT.KeyValue * invlines.AmountNettoDEV, 2, MidpointRounding.AwayFromZero)
			End If

			invlines.AmountBruttoDEV = invlines.AmountNettoDEV + invlines.AmountVATDEV

			_InvoiceHeader.InvoiceVATRows.Add(invlines)
		Next

		' The totals are written to the instance this method runs on, while the VAT rows and
		' HUNumberToText go to _InvoiceHeader.
		TotalBruttoDEV = 0
		TotalBruttoHUF = 0
		TotalNettoHUF = 0
		TotalVATHUF = 0
		TotalNettoDEV = 0
		TotalVATDEV = 0

		' The totals sum the rounded amounts on the VAT rows, so they match the summary exactly
		' rather than the raw line values.
		For Each invlines In _InvoiceHeader.InvoiceVATRows
			TotalBruttoHUF += invlines.AmountBruttoHUF
			TotalBruttoDEV += invlines.AmountBruttoDEV
			TotalNettoHUF += invlines.AmountNettoHUF
			TotalNettoDEV += invlines.AmountNettoDEV
			TotalVATHUF += invlines.AmountVATHUF
			TotalVATDEV += invlines.AmountVATDEV
		Next
		' The amount put into words is the brutto in the invoice's own currency.
		If _InvoiceHeader.CurrencyName.ShortName = "HUF" Then
			_InvoiceHeader.HUNumberToText = GetHUNumberToText(TotalBruttoHUF)
		Else
			_InvoiceHeader.HUNumberToText = GetHUNumberToText(TotalBruttoDEV)
		End If

		' The commit comes first so that the separate unit of work below, which reads through the
		' same data layer, sees the new summary.
		_ocur.CommitChanges()
		Using uow = New UnitOfWork(_ocur.Session.DataLayer)
			GLFunctions.ReconfigurePCI(uow, _InvoiceHeader.CustomersFrom, _InvoiceHeader.Customers, ePartnerType.eReceivables, _InvoiceHeader.ConnectInfo)
		End Using
	End Sub

#End Region

#Region "BookEntry"
	''' <summary>
	''' Undoes a booking: it deletes the invoice's GL rows and GL header in _uow, unlinks them, and
	''' clears the ready flags. It commits only when _WithCommit is set. It requires GLAccounts to
	''' be set, and BookEntry calls it only in that case.
	''' </summary>
	Public Sub BookEntryRemove(ByVal _p_InvoiceHeader As InvoiceHeader, ByVal _uow As UnitOfWork, Optional ByVal _WithCommit As Boolean = False, Optional ByVal _KeepReady As Boolean = False)

		Dim r As InvoiceRows
		Dim r_vat As InvoiceVATRows

		' The invoice is reloaded inside _uow, so all changes below belong to the caller's unit of
		' work and not to the session of the object that was passed in.
		Dim _InvoiceHeader = _uow.GetObjectByKey(Of InvoiceHeader)(_p_InvoiceHeader.Oid)
		' Bookings can be removed only while a ledger year matching the execution year exists and
		' is not closed. Otherwise, a message is stored and nothing is deleted.
		Dim _ChartOfAccountsYear = _uow.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", _InvoiceHeader.DateExecution.Year))
		If _ChartOfAccountsYear Is Nothing Then
			_InvoiceHeader.BookEntryErrorString = String.Format("Nincs megnyitva a {0} főkönyvi év !", _InvoiceHeader.DateExecution.Year.ToString())
			_InvoiceHeader.Save()
			' On these early exits the message itself is saved. It is committed only when
			' _WithCommit is set.
			If _WithCommit Then
				_uow.CommitTransaction()
			End If
			Exit Sub
		End If

		If _ChartOfAccountsYear.IsClosed Then
			_InvoiceHeader.BookEntryErrorString = String.Format("Zárolt főkönyvi év ! {0}", _InvoiceHeader.DateExecution.Year.ToString())
			_InvoiceHeader.Save()
			If _WithCommit Then
				_uow.CommitTransaction()
			End If
			Exit Sub
		End If

		' The rows are deleted before their header, and both are selected by the Oid of the linked
		' GL header.
		Dim _GLRows = New XPCollection(Of GLRows)(_uow, CriteriaOperator.Parse("GLHeader.Oid=?", _InvoiceHeader.GLAccounts.Oid))
		_uow.Delete(_GLRows)
		Dim _GLHeader = New XPCollection(Of GLAccounts)(_uow, CriteriaOperator.Parse("Oid=?", _InvoiceHeader.GLAccounts.Oid))
		_uow.Delete(_GLHeader)
		_InvoiceHeader.GLAccounts = Nothing
		_InvoiceHeader.ReadyforBookEntry = False
		' Unless _KeepReady is set, every line and VAT row is flagged not ready, so
		' BookEntryCheck refuses a new booking until they are marked ready again.
		For Each r In _InvoiceHeader.InvoiceRows
			If _KeepReady = False Then r.ReadyforBookEntryRows = False
		Next

		For Each r_vat In _InvoiceHeader.InvoiceVATRows
			If _KeepReady = False Then r_vat.ReadyforBookEntryRows = False
		Next
		If _WithCommit Then
			_uow.CommitChanges()
		End If
	End Sub
	''' <summary>
	''' In mode 0, this posts the invoice to the ledger. It first fills DateVAT on every VAT row
	''' that lacks one, then rebooks the invoice if needed, and creates a GL header plus one netto
	''' row per invoice line and one VAT row per VAT summary entry, all sharing one registry GUID.
	''' </summary>
	Public Sub BookEntry(ByVal _p_BookEntryMode As Long, ByVal _p_InvoiceHeader As InvoiceHeader, ByVal _uow As UnitOfWork, Optional ByVal _WithCommit As Boolean = False)
		Dim _ConnectInfo As String = ""
		' The same update is written in each database dialect's syntax. It copies the header's
		' execution date into DateVAT wherever DateVAT is still NULL.
		Select Case GLOBAL_SQLType
			Case eSQLType.MySQL
				_ConnectInfo = " UPDATE InvoiceVATRows t1 JOIN Invoiceheader t2 ON"
				_ConnectInfo &= " t1.InvoiceHeader = t2.Oid"
				_ConnectInfo &= " SET t1.DateVAT = t2.DateExecution"
				_ConnectInfo &= " WHERE t1.DateVAT IS NULL AND t2.GCRecord IS NULL"
			Case eSQLType.MSSQL
				_ConnectInfo = " UPDATE InvoiceVATRows SET DateVAT=t2.DateExecution"
				_ConnectInfo &= " from InvoiceVATRows t1 JOIN Invoiceheader t2 ON"
				_ConnectInfo &= " t1.InvoiceHeader = t2.Oid"
				_ConnectInfo &= " WHERE t1.DateVAT Is NULL And t2.GCRecord Is NULL"
			Case eSQLType.PostgreSQL
				_ConnectInfo = "UPDATE ""InvoiceVATRows"" set ""DateVAT""=t2.""DateExecution"""
				_ConnectInfo &= " from ""InvoiceVATRows"" t1 JOIN ""InvoiceHeader"" t2 ON"
				_ConnectInfo &= " t1.""InvoiceHeader""=t2.""Oid"""
				_ConnectInfo &= " WHERE t1.""DateVAT"" IS NULL AND t2.""GCRecord"" IS NULL"
		End Select
		' The update covers VAT rows of every invoice, not only this one. The GCRecord IS NULL
		' condition leaves out headers that XPO has marked as deleted.
		_uow.ExecuteNonQuery(_ConnectInfo)
		' The backfill is committed here, before any check, so it persists even if the booking is
		' later rejected.
		_uow.CommitChanges()
		' Calling with Nothing runs only the DateVAT backfill.
		If _p_InvoiceHeader Is Nothing Then
			Exit Sub
		End If
		Dim _InvoiceHeader = _uow.GetObjectByKey(Of InvoiceHeader)(_p_InvoiceHeader.Oid)
		Dim r As InvoiceRows
		Dim r_vat As InvoiceVATRows
		Dim _GLHeader As GLAccounts
		Dim _GLRows As GLRows
		' The partner account comes from the customer's ledger parameters for the execution year,
		' in outgoing-VAT mode. It is used as the counterpart of every GL row.
		Dim ChartOfAccounts_Partner As ChartOfAccounts = _InvoiceHeader.Customers.CustomersGLParameters.GetChartOfAccounts(_InvoiceHeader.DateExecution.Year, eVATMode.eOut)
		Dim ChartOfAccounts_par As ChartOfAccounts
		Dim Controlling_par As Controlling
		Dim CostHolder_par As CostHolder
		Dim CostPlace_par As CostPlace
		Dim JobNumberObjects_par As JobNumberObjects
		Dim UniqueObjects_par As UniqueObjects
		' One GUID per call groups all rows of this booking together.
		Dim _RegistryNumber As Guid = Guid.NewGuid()
		Dim _Amount As Double = 0
		Dim _Amount_VAT As Double = 0
		' Removal must come before the check, because BookEntryCheck rejects an invoice that
		' still has GLAccounts. The removal is not committed here, and the rows stay ready.
		If _InvoiceHeader.GLAccounts IsNot Nothing Then
			Me.BookEntryRemove(_InvoiceHeader, _uow, False, True)
		End If
		' A failed check has already stored its message and committed, so the method just stops
		' here.
		If Me.BookEntryCheck(_p_BookEntryMode, _InvoiceHeader, _uow, _WithCommit) = False Then
			Exit Sub
		End If
		If _p_BookEntryMode = 0 Then
			_GLHeader = New GLAccounts(_uow)
			_GLHeader.AmountDEVBrutto = _InvoiceHeader.TotalBruttoDEV
			_GLHeader.AmountHUFBrutto = _InvoiceHeader.TotalBruttoHUF
			' The GL header copies the invoice's totals, partner, currency, rate and dates. The
			' dates are stripped of their time by .Date. The document number becomes both
			' DocumentNumber and RegistryNumber.
			_GLHeader.ImportedInvoice = _InvoiceHeader
			_GLHeader.Customers = _InvoiceHeader.Customers
			_GLHeader.PartnerType = ePartnerType.eReceivables
			_GLHeader.PaymentOption = _InvoiceHeader.PaymentOption
			_GLHeader.CurrencyName = _InvoiceHeader.CurrencyName
			_GLHeader.CurrencyRate = _InvoiceHeader.CurrencyRate
			_GLHeader.CustomersFrom = _InvoiceHeader.CustomersFrom
			_GLHeader.DateCreated = _InvoiceHeader.DateCreated.Date
			_GLHeader.DateExecution = _InvoiceHeader.DateExecution.Date
			_GLHeader.DatePayment = _InvoiceHeader.DatePayment.Date
			_GLHeader.DocumentNumber = _InvoiceHeader.DocumentNumber
			_GLHeader.ConnectInfo = _InvoiceHeader.ConnectInfo
			_GLHeader.IsEditable = False
			_GLHeader.IsStorno = False
			_GLHeader.NoteHeader = _InvoiceHeader.Description
			_GLHeader.RegistryNumber = _InvoiceHeader.DocumentNumber
			_InvoiceHeader.GLAccounts = _GLHeader
			For Each r In _InvoiceHeader.InvoiceRows
				_GLRows = New GLRows(_uow)
				' A line without its own execution date is booked on the invoice's execution date.
				If r.DateExecution = Date.MinValue Then
					_GLRows.DateExecution = _InvoiceHeader.DateExecution
				Else
					_GLRows.DateExecution = r.DateExecution
				End If
				' Lines generated from a contract take their controlling and cost dimensions from
				' the contract row. Other lines use their own. In both cases, an explicit
				' ChartOfAccounts on the line overrides the account derived from the controlling
				' entry.
				If r.ContractRows IsNot Nothing Then
					If r.ChartOfAccounts Is Nothing Then
						ChartOfAccounts_par = r.ContractRows.Controlling.GetChartOfAccounts(_InvoiceHeader.DateExecution.Year, False)
					Else
						ChartOfAccounts_par = r.ChartOfAccounts
					End If

					Controlling_par = r.ContractRows.Controlling
					CostHolder_par = r.ContractRows.CostHolder
					CostPlace_par = r.ContractRows.CostPlace
					JobNumberObjects_par = r.ContractRows.JobNumberObjects
					UniqueObjects_par = r.ContractRows.UniqueObjects
				Else
					If r.ChartOfAccounts Is Nothing Then
						ChartOfAccounts_par = r.Controlling.GetChartOfAccounts(_InvoiceHeader.DateExecution.Year, False)
					Else
						ChartOfAccounts_par = r.ChartOfAccounts
					End If

					Controlling_par = r.Controlling
					CostHolder_par = r.CostHolder
					CostPlace_par = r.CostPlace
					JobNumberObjects_par = r.JobNumberObjects
					UniqueObjects_par = r.UniqueObjects
				End If
				_GLRows.InvoiceRows = r
				' Each line posts its SumPriceDEV and SumPriceHUF as a netto row against the
				' partner account.
				_GLRows.AddGLRows(_GLHeader, ChartOfAccounts_Partner, ChartOfAccounts_par, r.SumPriceDEV, r.SumPriceHUF, Nothing, _InvoiceHeader.Customers, _InvoiceHeader.DateExecution.Date, r.VAT, r.Description, UniqueObjects_par, Controlling_par, JobNumberObjects_par, CostPlace_par, CostHolder_par, _InvoiceHeader.ConnectInfo, eGLRowsTypeVAT.eNettoRow, _RegistryNumber, eTransactionType.eNotSet, eCashType.ePartner, ePartnerType.eReceivables)
				_Amount = _Amount + r.SumPriceHUF
			Next
			For Each r_vat In _InvoiceHeader.InvoiceVATRows
				' VAT summary entries without a VAT get no ledger row, but their netto still
				' counts toward the balance check below.
				If r_vat.VAT IsNot Nothing Then
					_GLRows = New GLRows(_uow)
					_GLRows.AddGLRows(_GLHeader, ChartOfAccounts_Partner, r_vat.VAT.GetChartOfAccounts(_InvoiceHeader.DateExecution.Year, eVATMode.eOut), r_vat.AmountVATDEV, r_vat.AmountVATHUF, Nothing, _InvoiceHeader.Customers, r_vat.DateVAT.Date, r_vat.VAT, "", Nothing, Nothing, Nothing, Nothing, Nothing, _InvoiceHeader.ConnectInfo, eGLRowsTypeVAT.eVATRow, _RegistryNumber, eTransactionType.eNotSet, eCashType.ePartner, ePartnerType.eReceivables)
				End If
				' Brutto minus VAT is the rounded netto per rate, so _Amount_VAT ends up as the
				' rounded netto total, while _Amount sums the unrounded line values.
				_Amount_VAT = _Amount_VAT + (r_vat.AmountBruttoHUF - r_vat.AmountVATHUF)
			Next
			' Any rounding gap is moved onto the GL row with the largest AmountHUF, the first one
			' after a descending sort. For example, if the line netto sums to 999.6 and the VAT
			' rows give 1000, that row gains 0.4.
			If Math.Round(_Amount_VAT - _Amount, 2, MidpointRounding.AwayFromZero) <> 0 Then
				_GLHeader.GLRows.Sorting.Add(New SortProperty("AmountHUF", DB.SortingDirection.Descending))
				For Each r_g As GLRows In _GLHeader.GLRows
					r_g.AmountHUF += Math.Round(_Amount_VAT - _Amount, 2, MidpointRounding.AwayFromZero)
					Exit For
				Next
			End If
		ElseIf _p_BookEntryMode = 1 Then


		End If
		' Without _WithCommit, the new header, the rows and the removal done above remain pending
		' in _uow.
		If _WithCommit Then
			_uow.CommitChanges()
		End If
	End Sub
	''' <summary>
	''' Returns True only if every check passes. On the first failure it stores a message in
	''' BookEntryErrorString, saves it, commits the transaction (whether or not WithCommit is set)
	''' and returns False. The function declares no return type, so it returns Object holding a
	''' Boolean.
	''' </summary>
	Public Function BookEntryCheck(ByVal _BookEntryMode As Long, ByVal _InvoiceHeader As InvoiceHeader, ByVal _uow As UnitOfWork, Optional ByVal WithCommit As Boolean = False)
		Dim r As InvoiceRows
		Dim r_vat As InvoiceVATRows
		Dim _ChartOfAccountsYear = _uow.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", _InvoiceHeader.DateExecution.Year))
		If _ChartOfAccountsYear Is Nothing Then
			_InvoiceHeader.BookEntryErrorString = String.Format("Nincs megnyitva a {0} főkönyvi év !", _InvoiceHeader.DateExecution.Year.ToString())
			_InvoiceHeader.Save()
			_uow.CommitTransaction()
			Return False
		End If

		If _ChartOfAccountsYear.IsClosed Then
			_InvoiceHeader.BookEntryErrorString = String.Format("Zárolt főkönyvi év ! {0}", _InvoiceHeader.DateExecution.Year.ToString())
			_InvoiceHeader.Save()
			_uow.CommitTransaction()
			Return False
		End If

		' An invoice that is already booked is refused, which is why BookEntry removes the old
		' booking first.
		If _InvoiceHeader.GLAccounts IsNot Nothing Then
			_InvoiceHeader.BookEntryErrorString = String.Format("Könyvelve {0}", _InvoiceHeader.DocumentNumber)
			_InvoiceHeader.Save()
			_uow.CommitTransaction()
			Return False
		End If
		' Each line needs a controlling entry, taken from its contract row when it has one, and
		' that entry must resolve to a ledger account for the execution year. These are the same
		' sources BookEntry uses.
		For Each r In _InvoiceHeader.InvoiceRows
			If r.ContractRows IsNot Nothing Then
				If r.ContractRows.Controlling Is Nothing Then
					_InvoiceHeader.BookEntryErrorString = String.Format("Nincs kontrollszám: {0}", r.ShortName)
					_InvoiceHeader.Save()
					_uow.CommitTransaction()
					Return False
				Else
					If r.ContractRows.Controlling.GetChartOfAccounts(_InvoiceHeader.DateExecution.Year, False) Is Nothing Then
						_InvoiceHeader.BookEntryErrorString = String.Format("Nincs FK. szám: {0}", r.ContractRows.Controlling.Name)
						_InvoiceHeader.Save()
						_uow.CommitTransaction()
						Return False
					End If
				End If
			Else
				If r.Controlling Is Nothing Then
					_InvoiceHeader.BookEntryErrorString = String.Format("Nincs kontrollszám: {0}", r.ShortName)
					_InvoiceHeader.Save()
					_uow.CommitTransaction()
					Return False
				Else
					If r.Controlling.GetChartOfAccounts(_InvoiceHeader.DateExecution.Year, False) Is Nothing Then
						_InvoiceHeader.BookEntryErrorString = String.Format("Nincs FK. szám: {0}", r.Controlling.Name)
						_InvoiceHeader.Save()
						_uow.CommitTransaction()
						Return False
					End If
				End If
			End If
			' Every line must be flagged ready. BookEntryRemove clears these flags unless it is
			' told to keep them.
			If r.ReadyforBookEntryRows = False Then
				_InvoiceHeader.BookEntryErrorString = String.Format("Nem könyvelhető minden nettó sor !")
				_InvoiceHeader.Save()
				_uow.CommitTransaction()
				Return False
			End If
		Next
		For Each r_vat In _InvoiceHeader.InvoiceVATRows
			If r_vat.ReadyforBookEntryRows = False Then
				_InvoiceHeader.BookEntryErrorString = String.Format("Nem könyvelhető minden ÁFA sor !")
				_InvoiceHeader.Save()
				_uow.CommitTransaction()
				Return False
			End If
		Next
		' An invoice with no lines and no VAT rows passes every check.
		Return True
	End Function
#End Region

#Region "PDF operations"
	''' <summary>
	''' Renders the invoice's report to PDF and attaches the result as PDF_Original or PDF_Copy. It
	''' returns the temporary file path when _DeletePDF is False. Otherwise, and whenever no report
	''' is found, it returns an empty string.
	''' </summary>
	Public Function GeneratePDFs(ByVal _ocur As XPObjectSpace, _InvoiceHeader As InvoiceHeader, Optional ByVal _DeletePDF As Boolean = True, Optional ByVal _ReportData As ReportData = Nothing) As String

		Dim _FilterCriteria As String

		If _ReportData Is Nothing Then

			' Unless a report is passed in, one is chosen by currency: HUF uses ReportData, EUR
			' uses ReportData_DEV_EU, and every other currency uses ReportData_DEV. If the chosen
			' slot is empty, the method returns an empty string.
			Select Case _InvoiceHeader.CurrencyName.ShortName
				Case Is = "HUF"
					' Passing True to FindObject also finds objects that exist only within the
					' object space's current transaction.
					If _InvoiceHeader.InvoiceType.ReportData IsNot Nothing Then _ReportData = _ocur.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", _InvoiceHeader.InvoiceType.ReportData.Oid), True)
				Case Is = "EUR"
					If _InvoiceHeader.InvoiceType.ReportData_DEV_EU IsNot Nothing Then _ReportData = _ocur.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", _InvoiceHeader.InvoiceType.ReportData_DEV_EU.Oid), True)
				Case Else
					If _InvoiceHeader.InvoiceType.ReportData_DEV IsNot Nothing Then _ReportData = _ocur.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", _InvoiceHeader.InvoiceType.ReportData_DEV.Oid), True)
			End Select
		End If

		If _ReportData IsNot Nothing Then


			Dim _Report = CType(_ReportData.LoadReport(_ocur), XafReport)

			' The filter restricts the report to this invoice by its Oid.
			_FilterCriteria = "[InvoiceHeader.Oid]='" & _InvoiceHeader.Oid.ToString & "'"
			_Report.FilterString = _FilterCriteria
			' The file is named after the corrected document number in the temp folder, and
			' FileMode.Create overwrites any earlier file of the same name.
			Dim fileName As String = System.IO.Path.GetTempPath() & CorrectFileName(_InvoiceHeader.DocumentNumber) & ".pdf"
			Dim fstr As FileStream = New FileStream(fileName, FileMode.Create)
			_Report.ExportToPdf(fstr)
			fstr.Close()

			' The exported file is opened again for reading so that its bytes can be loaded into
			' the FileData.
			fstr = New FileStream(fileName, FileMode.Open, FileAccess.Read)
			Dim reader As StreamReader = New StreamReader(fstr)

			fstr.Seek(0, SeekOrigin.Begin)
			' Each run replaces the FileData in one slot only, chosen by PrintCopy, and leaves the
			' other slot as it was.
			If _InvoiceHeader.PrintCopy = 1 Then
				_InvoiceHeader.PDF_Original = New FileData(_ocur.Session)
				_InvoiceHeader.PDF_Original.LoadFromStream(CorrectFileName(_InvoiceHeader.DocumentNumber) & "_ORIGINAL.pdf", fstr)
				_InvoiceHeader.PDF_Original.FileName = CorrectFileName(_InvoiceHeader.DocumentNumber) & "_ORIGINAL.pdf"
			Else
				_InvoiceHeader.PDF_Copy = New FileData(_ocur.Session)
				_InvoiceHeader.PDF_Copy.LoadFromStream(CorrectFileName(_InvoiceHeader.DocumentNumber) & "_COPY.pdf", fstr)
				_InvoiceHeader.PDF_Copy.FileName = CorrectFileName(_InvoiceHeader.DocumentNumber) & "_COPY.pdf"
			End If

			reader.Close()
			fstr.Close()
			' The temporary file is deleted only after both streams have been closed.
			If _DeletePDF Then
				File.Delete(fileName)
				Return ""
			Else
				Return fileName
			End If
		Else
			Return ""
		End If

	End Function
#End Region

#Region "Invoice operations"
	''' <summary>
	''' Collects the order headers behind the invoice lines, through both OrderInRows and
	''' OrderInRowsOther, by building an "Oid in (...)" criteria text.
	''' </summary>
	<VisibleInListView(False)>
	<VisibleInDetailView(False)>
	<VisibleInLookupListView(False)>
	Public ReadOnly Property OrderInHeader_Collection As XPCollection(Of OrderInHeader)
		Get
			Dim _Where As String = ""
			For Each InvRows As InvoiceRows In Me.InvoiceRows
				If InvRows.OrderInRows IsNot Nothing Then
					If _Where = "" Then
						' For example, two linked lines give " Oid in ('g1', 'g2')" once the
						' closing parenthesis is added. An Oid that repeats is listed again, which
						' does not change what the query returns.
						_Where = " Oid in ('" & InvRows.OrderInRows.OrderInHeader.Oid.ToString() & "'"
					Else
						_Where += "," & " '" & InvRows.OrderInRows.OrderInHeader.Oid.ToString() & "'"
					End If
				End If
				If InvRows.OrderInRowsOther IsNot Nothing Then
					If _Where = "" Then
						_Where = " Oid in ('" & InvRows.OrderInRowsOther.OrderInHeader.Oid.ToString() & "'"
					Else
						_Where += "," & " '" & InvRows.OrderInRowsOther.OrderInHeader.Oid.ToString() & "'"
					End If
				End If
			Next
			If _Where <> "" Then
				_Where = _Where & ")"
			End If

			If _Where = "" Then
				' "1=2" never matches, so an invoice without linked orders returns an empty
				' collection instead of every order header.
				Return New XPCollection(Of OrderInHeader)(Session, CriteriaOperator.Parse("1=2"))
			Else
				Return New XPCollection(Of OrderInHeader)(Session, CriteriaOperator.Parse(_Where))
			End If
		End Get
	End Property

	''' <summary>
	''' Works like OrderInHeader_Collection, but collects the worksheet headers of lines that come
	''' from worksheet cost rows.
	''' </summary>
	<VisibleInListView(False)>
	<VisibleInDetailView(False)>
	<VisibleInLookupListView(False)>
	Public ReadOnly Property WorkSheet_Header_Collection As XPCollection(Of WorkSheet_Header)
		Get
			Dim _Where As String = ""
			For Each InvRows As InvoiceRows In Me.InvoiceRows
				If InvRows.Worksheet_CostRows IsNot Nothing Then
					If _Where = "" Then
						_Where = " Oid in ('" & InvRows.Worksheet_CostRows.WorkSheet_Header.Oid.ToString() & "'"
					Else
						_Where += "," & " '" & InvRows.Worksheet_CostRows.WorkSheet_Header.Oid.ToString() & "'"
					End If
				End If
			Next
			If _Where <> "" Then
				_Where = _Where & ")"
			End If

			If _Where = "" Then
				Return New XPCollection(Of WorkSheet_Header)(Session, CriteriaOperator.Parse("1=2"))
			Else
				Return New XPCollection(Of WorkSheet_Header)(Session, CriteriaOperator.Parse(_Where))
			End If
		End Get
	End Property

	''' <summary>
	''' Works like OrderInHeader_Collection, but collects the contracts of lines that come from
	''' contract rows.
	''' </summary>
	<VisibleInListView(False)>
	<VisibleInDetailView(False)>
	<VisibleInLookupListView(False)>
	Public ReadOnly Property Contracts_Collection As XPCollection(Of Contracts)
		Get
			Dim _Where As String = ""
			For Each InvRows As InvoiceRows In Me.InvoiceRows
				If InvRows.ContractRows IsNot Nothing Then
					If _Where = "" Then
						_Where = " Oid in ('" & InvRows.ContractRows.Contracts.Oid.ToString() & "'"
					Else
						_Where += "," & " '" & InvRows.ContractRows.Contracts.Oid.ToString() & "'"
					End If
				End If
			Next
			If _Where <> "" Then
				_Where = _Where & ")"
			End If

			If _Where = "" Then
				Return New XPCollection(Of Contracts)(Session, CriteriaOperator.Parse("1=2"))
			Else
				Return New XPCollection(Of Contracts)(Session, CriteriaOperator.Parse(_Where))
			End If
		End Get
	End Property

#End Region

#Region "VAT Periodus"
	''' <summary>
	''' This property feeds the save rule on the class: when it is True, saving is refused.
	''' </summary>
	<VisibleInListView(False)>
	<VisibleInLookupListView(False)>
	<VisibleInDetailView(False)>
	Public ReadOnly Property IsVATClosed As Boolean
		Get
			Dim _Closed As Boolean = False
			If CustomersFrom IsNot Nothing Then
				' An invoice that is still editable, or that has no issuer, always counts as open,
				' so the save rule never blocks it.
				If Not Me.IsEditable Then
					' It looks for a closed VAT report of the same issuer whose date range,
					' compared by date only, includes the execution date. Any such report makes
					' the result True.
					Dim VATReport = Session.FindObject(Of VATReport)(CriteriaOperator.Parse("GetDate(DateFrom)<=? and GetDate(DateTo)>=? and CustomersFrom=? and Closed=True", Me.DateExecution.Date, Me.DateExecution.Date, Me.CustomersFrom))
					If VATReport IsNot Nothing Then
						_Closed = VATReport.Closed
					End If
				End If
			End If

			Return _Closed
		End Get
	End Property

#End Region

End Class

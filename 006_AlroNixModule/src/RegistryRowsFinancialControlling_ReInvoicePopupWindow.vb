' Non-persistent popup object that gathers the data for re-invoicing a
' RegistryRowsFinancialControlling row: target contract, execution date, VAT, payment option,
' analytic dimensions and texts. All rules run in the Reinvoice_ok context. Source row, contract,
' date, VAT and payment option are always required there. Cost holder, cost place, job number and
' unique object become required only when the chosen contract's template matrix asks for them. The
' source row drives both the contract filter and the read-only re-invoice reason, so it must be
' assigned before the object is shown or validated.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), NonPersistent()>
Public Class RegistryRowsFinancialControlling_ReInvoicePopupWindow
    Inherits DevExpress.Persistent.BaseImpl.BaseObject
    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub
    Private _RegistryRowsFinancialControlling As RegistryRowsFinancialControlling
    ''' <summary>
    ''' This is the source row for the re-invoice. The contract filter and ReInvoiceReason both read
    ''' through it.
    ''' </summary>
    <RuleRequiredField("RegistryRowsFinancialControlling_ReInvoicePopupWindow.RegistryRowsFinancialControlling", "Reinvoice_ok")>
    Public Property RegistryRowsFinancialControlling As RegistryRowsFinancialControlling
        Get
            Return _RegistryRowsFinancialControlling
        End Get
        Set(Value As RegistryRowsFinancialControlling)
            SetPropertyValue(Of RegistryRowsFinancialControlling)("RegistryRowsFinancialControlling", _RegistryRowsFinancialControlling, Value)
        End Set
    End Property
    Private _Contracts As Contracts
    ''' <summary>
    ''' Only contracts of the row's ReInvoice_Customers issued from its header's CustomersFrom with
    ''' template PartnerType 0 are offered. This differs from the PartnerType 1 filter in the
    ''' financial controlling popup.
    ''' </summary>
    <RuleRequiredField("RegistryRowsFinancialControlling_ReInvoicePopupWindow.Contracts", "Reinvoice_ok"), DataSourceCriteria("Customers='@This.RegistryRowsFinancialControlling.ReInvoice_Customers' And CustomersFrom = '@This.RegistryRowsFinancialControlling.RegistryHeader.CustomersFrom' And ContractTemplate.PartnerType=0")>
    Public Property Contracts As Contracts
        Get
            Return _Contracts
        End Get
        Set(Value As Contracts)
            SetPropertyValue(Of Contracts)("Contracts", _Contracts, Value)
        End Set
    End Property
    Private _DateExecution As Date
    <RuleRequiredField("RegistryRowsFinancialControlling_ReInvoicePopupWindow.DateExecution", "Reinvoice_ok")>
    Public Property DateExecution As Date
        Get
            Return _DateExecution
        End Get
        Set(Value As Date)
            SetPropertyValue("DateExecution", _DateExecution, Value)
        End Set
    End Property
    ''' <summary>
    ''' Both amounts are only stored here; nothing in this class computes or checks them.
    ''' </summary>
    Private _SumAmountOfSelectedItems As Double
    Public Property SumAmountOfSelectedItems As Double
        Get
            Return _SumAmountOfSelectedItems
        End Get
        Set(Value As Double)
            SetPropertyValue(Of Double)("SumAmountOfSelectedItems", _SumAmountOfSelectedItems, Value)
        End Set
    End Property
    Private _FinalAmount As Double
    Public Property FinalAmount As Double
        Get
            Return _FinalAmount
        End Get
        Set(Value As Double)
            SetPropertyValue(Of Double)("FinalAmount", _FinalAmount, Value)
        End Set
    End Property
    Private _VAT As VAT
    <RuleRequiredField("RegistryRowsFinancialControlling_ReInvoicePopupWindow.vat", "Reinvoice_ok")>
    Public Property VAT As VAT
        Get
            Return _VAT
        End Get
        Set(Value As VAT)
            SetPropertyValue(Of VAT)("VAT", _VAT, Value)
        End Set
    End Property
    ''' <summary>
    ''' This is a read-only pass-through to the source row's ReInvoiceReason, so
    ''' RegistryRowsFinancialControlling must be set before it is read. It is required only when the
    ''' contract's Rule5DMatrix has RequireControlling True. With that flag True, a source row
    ''' without a reason fails Reinvoice_ok validation.
    ''' </summary>
    <RuleRequiredField("RegistryRowsFinancialControlling_ReInvoicePopupWindow.Controlling", "Reinvoice_ok", TargetCriteria:="Contracts.ContractTemplate.Rule5DMatrix.RequireControlling=True")>
    Public ReadOnly Property ReInvoiceReason As Controlling
        Get
            Return Me.RegistryRowsFinancialControlling.ReInvoiceReason
        End Get
    End Property
    Private _CostHolder As CostHolder
    ''' <summary>
    ''' TargetCriteria makes the rule conditional. With Rule5DMatrix.RequireCostHolder False an
    ''' empty cost holder passes; with True it fails.
    ''' </summary>
    <RuleRequiredField("RegistryRowsFinancialControlling_ReInvoicePopupWindow.CostHolder", "Reinvoice_ok", TargetCriteria:="Contracts.ContractTemplate.Rule5DMatrix.RequireCostHolder=True")>
    Public Property CostHolder As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(Value As CostHolder)
            SetPropertyValue(Of CostHolder)("CostHolder", _CostHolder, Value)
        End Set
    End Property
    Private _CostPlace As CostPlace
    ''' <summary>
    ''' Same conditional pattern as the cost holder, driven by RequireCostPlace.
    ''' </summary>
    <RuleRequiredField("RegistryRowsFinancialControlling_ReInvoicePopupWindow.CostPlace", "Reinvoice_ok", TargetCriteria:="Contracts.ContractTemplate.Rule5DMatrix.RequireCostPlace=True")>
    Public Property CostPlace As CostPlace
        Get
            Return _CostPlace
        End Get
        Set(Value As CostPlace)
            SetPropertyValue(Of CostPlace)("CostPlace", _CostPlace, Value)
        End Set
    End Property
    Private _JobNumberObjects As JobNumberObjects
    ''' <summary>
    ''' Driven by RequireJobNumberObjects; the unique object rule below uses RequireUniqueObjects
    ''' the same way.
    ''' </summary>
    <RuleRequiredField("RegistryRowsFinancialControlling_ReInvoicePopupWindow.JobNumberObjects", "Reinvoice_ok", TargetCriteria:="Contracts.ContractTemplate.Rule5DMatrix.RequireJobNumberObjects=True")>
    Public Property JobNumberObjects As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(Value As JobNumberObjects)
            SetPropertyValue(Of JobNumberObjects)("JobNumberObjects", _JobNumberObjects, Value)
        End Set
    End Property
    Private _UniqueObjects As UniqueObjects
    <RuleRequiredField("RegistryRowsFinancialControlling_ReInvoicePopupWindow.UniqueObjects", "Reinvoice_ok", TargetCriteria:="Contracts.ContractTemplate.Rule5DMatrix.RequireUniqueObjects=True")>
    Public Property UniqueObjects As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(Value As UniqueObjects)
            SetPropertyValue(Of UniqueObjects)("UniqueObjects", _UniqueObjects, Value)
        End Set
    End Property
    Private _Description As String
    ''' <summary>
    ''' Size(-1) marks the text as unlimited length instead of the default string size; ShortName
    ''' below uses the same setting.
    ''' </summary>
    <Size(-1)>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(Value As String)
            SetPropertyValue(Of String)("Description", _Description, Value)
        End Set
    End Property
    Private _ShortName As String
    <Size(-1)>
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(Value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, Value)
        End Set
    End Property
    Private _PaymentOption As PaymentOption
    ''' <summary>
    ''' Required regardless of the chosen contract, like VAT and the execution date.
    ''' </summary>
    <RuleRequiredField("RegistryRowsFinancialControlling_ReInvoicePopupWindow.PaymentOption", "Reinvoice_ok")>
    Public Property PaymentOption As PaymentOption
        Get
            Return _PaymentOption
        End Get
        Set(Value As PaymentOption)
            SetPropertyValue(Of PaymentOption)("PaymentOption", _PaymentOption, Value)
        End Set
    End Property
End Class

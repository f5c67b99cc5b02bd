' Persists an advance-money record tied to one opportunity immovable row, with a receiving and a
' paying customer, dates, an amount, a currency and a payment option. New objects default to the
' currency whose ShortName is 'HUF' and the payment option with PayMode 0. Two setters derive
' other fields, but only outside XPO loading and saving, so values read from or written to the
' database are not recomputed. The currency decides which amount field is shown and which one the
' range rule checks.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
<Appearance("Hide HUF If currencyname != HUF", AppearanceItemType:="LayoutItem", Context:="Any", TargetItems:="AmountHUF", Criteria:="CurrencyName.ShortName != 'HUF'", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Hide DEV If currencyname = HUF", AppearanceItemType:="LayoutItem", Context:="Any", TargetItems:="AmountDEV", Criteria:="CurrencyName.ShortName = 'HUF'", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
Public Class CRMEstate_Opportunity_AdvanceMoney
    Inherits BaseObject

    Private fCRMEstate_Opportunity_Immovables As CRMEstate_Opportunity_Immovables
    Private fCustomersFrom As CustomersFrom
    Private fCustomers As Customers
    Private fDocumentNumber As String
    Private fDateCreated As Date
    Private fDateExpiration As Date
    Private fAmountHUF As Double
    Private fAmountDEV As Double
    Private fCurrencyName As CurrencyName
    Private fActive As Boolean = False
    Private fContractRows As ContractRows
    Private fPaymentOption As PaymentOption

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' FindObject gives Nothing when no currency matches; the required-field rule on
        ' CurrencyName then blocks saving until one is chosen.
        Me.CurrencyName = Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
        ' Picks the PaymentOption whose PayMode is 0 as the default; if none is found, the
        ' required-field rule on PaymentOption blocks saving.
        Me.PaymentOption = Me.Session.FindObject(Of PaymentOption)(CriteriaOperator.Parse("PayMode=0"))
    End Sub

    <Association("CRMEstate_Opportunity_Immovables-CRMEstate_Opportunity_AdvanceMoney", GetType(CRMEstate_Opportunity_Immovables))>
    Public Property CRMEstate_Opportunity_Immovables() As CRMEstate_Opportunity_Immovables
        Get
            Return fCRMEstate_Opportunity_Immovables
        End Get
        Set(ByVal value As CRMEstate_Opportunity_Immovables)
            SetPropertyValue("CRMEstate_Opportunity_Immovables", fCRMEstate_Opportunity_Immovables, value)
            ' This is skipped while XPO is loading or saving, so a stored CustomersFrom is not
            ' replaced when the reference is filled from the database.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Not CRMEstate_Opportunity_Immovables Is Nothing Then
                    ' TryCast yields Nothing when the owner is not a CustomersFrom, which clears
                    ' CustomersFrom; a Nothing lead-immovable or immovable in the chain throws
                    ' instead.
                    Me.CustomersFrom = TryCast(CRMEstate_Opportunity_Immovables.CRMEstate_Leads_Immovables.Immovables.CustomersOwner, CustomersFrom)
                End If
            End If
        End Set
    End Property

    <RuleRequiredField("CRMEstate_Opportunity_AdvanceMoney.Customers", DefaultContexts.Save)>
    Public Property Customers() As Customers
        Get
            Return fCustomers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", fCustomers, value)
        End Set
    End Property

    <RuleRequiredField("CRMEstate_Opportunity_AdvanceMoney.CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return fCustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", fCustomersFrom, value)
        End Set
    End Property

    ''' <summary>
    ''' Kept out of clones, so a copied advance does not carry the source's document number.
    ''' </summary>
    <NonCloneable>
    Public Property DocumentNumber As String
        Get
            Return fDocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DocumentNumber", fDocumentNumber, value)
        End Set
    End Property

    <RuleRequiredField("CRMEstate_Opportunity_AdvanceMoney.DateCreated", DefaultContexts.Save)>
    <ImmediatePostData()>
    Public Property DateCreated() As Date
        Get
            Return fDateCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateCreated", fDateCreated, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' The expiration is reset on every change of DateCreated; for example, a creation
                ' on the 1st gives the 15th. A manually entered DateExpiration stays only until
                ' DateCreated changes again.
                Me.DateExpiration = value.AddDays(14)
            End If
        End Set
    End Property

    <RuleRequiredField("CRMEstate_Opportunity_AdvanceMoney.DateExpiration", DefaultContexts.Save)>
    Public Property DateExpiration() As Date
        Get
            Return fDateExpiration
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateExpiration", fDateExpiration, value)
        End Set
    End Property

    ''' <summary>
    ''' Checked only when the currency is HUF. A HUF amount below 0.1, such as 0, blocks saving,
    ''' while AmountDEV is left unchecked in that case.
    ''' </summary>
    <RuleRange("CRMEstate_Opportunity_AdvanceMoney.AmountHUF", DefaultContexts.Save, 0.1, Long.MaxValue, TargetCriteria:="CurrencyName.ShortName = 'HUF'")>
    Public Property AmountHUF() As Double
        Get
            Return fAmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountHUF", fAmountHUF, value)
        End Set
    End Property

    ''' <summary>
    ''' Same range, applied only when the currency is not HUF, so a foreign-currency advance needs
    ''' an AmountDEV of at least 0.1.
    ''' </summary>
    <RuleRange("CRMEstate_Opportunity_AdvanceMoney.AmountDEV", DefaultContexts.Save, 0.1, Long.MaxValue, TargetCriteria:="CurrencyName.ShortName != 'HUF'")>
    Public Property AmountDEV() As Double
        Get
            Return fAmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountDEV", fAmountDEV, value)
        End Set
    End Property

    <RuleRequiredField("CRMEstate_Opportunity_AdvanceMoney.CurrencyName", DefaultContexts.Save)>
    <ImmediatePostData>
    Public Property CurrencyName() As CurrencyName
        Get
            Return fCurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue("CurrencyName", fCurrencyName, value)
        End Set
    End Property

    Public Property Active As Boolean
        Get
            Return fActive
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("Active", fActive, value)
        End Set
    End Property

    Public Property ContractRows() As ContractRows
        Get
            Return fContractRows
        End Get
        Set(ByVal value As ContractRows)
            SetPropertyValue("ContractRows", fContractRows, value)
        End Set
    End Property

    <RuleRequiredField("CRMEstate_Opportunity_AdvanceMoney.PaymentOption", DefaultContexts.Save)>
    Public Property PaymentOption As PaymentOption
        Get
            Return fPaymentOption
        End Get
        Set(ByVal value As PaymentOption)
            SetPropertyValue(Of PaymentOption)("PaymentOption", fPaymentOption, value)
        End Set
    End Property

End Class

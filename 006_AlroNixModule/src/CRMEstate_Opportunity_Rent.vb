' Persists a rental period for one opportunity immovable row, with customer, contract, start and
' stop dates, execution day, net amount, currency and accounting references. A new object takes
' DateCreated from GeneralFunction.GetSQLTime and the currency whose ShortName is 'HUF'. Choosing
' the immovable copies its owner and net rent prices, but only outside XPO loading and saving.
' Before each save, CheckImmovableForRent looks for another rent on the same immovable with an
' overlapping interval and throws if it finds one.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
<Appearance("CRMEstate_Opportunity_Rent Hide HUF If currencyname != HUF", AppearanceItemType:="LayoutItem", Context:="Any", TargetItems:="AmountNettoHUF", Criteria:="CurrencyName.ShortName != 'HUF'", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("CRMEstate_Opportunity_Rent Hide DEV If currencyname = HUF", AppearanceItemType:="LayoutItem", Context:="Any", TargetItems:="AmountNettoDEV", Criteria:="CurrencyName.ShortName = 'HUF'", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
Public Class CRMEstate_Opportunity_Rent
    Inherits BaseObject

    Private fCRMEstate_Opportunity_Immovables As CRMEstate_Opportunity_Immovables
    Private fCustomersFrom As CustomersFrom
    Private fContracts As Contracts
    Private fDateCreated As Date
    Private fDateStart As Date
    Private fDateStop As Date
    Private fDayOfExecution As eDayOfMonth
    Private fAmountNettoHUF As Double
    Private fAmountNettoDEV As Double
    Private fCurrencyName As CurrencyName
    Private fDescription As String
    Private fControlling As Controlling
    Private fPaymentOption As PaymentOption
    Private fCostHolder As CostHolder
    Private fCostPlace As CostPlace

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' AfterConstruction runs only for new objects, so the creation time is filled once from
        ' GeneralFunction.GetSQLTime and not from user input.
        Me.DateCreated = GeneralFunction.GetSQLTime(Session)
        Me.CurrencyName = Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        ' The Boolean result is ignored here; a conflict is reported only by the exception, which
        ' propagates out of the save.
        CheckImmovableForRent(Me)

    End Sub

    Protected Overrides Sub OnDeleting()
        MyBase.OnDeleting()
    End Sub

    <Association("CRMEstate_Opportunity_Rent-CRMEstate_Opportunity_Immovables", GetType(CRMEstate_Opportunity_Immovables))>
    Public Property CRMEstate_Opportunity_Immovables() As CRMEstate_Opportunity_Immovables
        Get
            Return fCRMEstate_Opportunity_Immovables
        End Get
        Set(ByVal value As CRMEstate_Opportunity_Immovables)
            SetPropertyValue("CRMEstate_Opportunity_Immovables", fCRMEstate_Opportunity_Immovables, value)
            ' This is skipped while XPO is loading or saving, so stored customer and amounts are
            ' not overwritten when the reference is filled from the database.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Not value Is Nothing Then
                    ' An owner that is not a CustomersFrom leaves the current CustomersFrom
                    ' unchanged rather than clearing it.
                    If TypeOf (value.CRMEstate_Leads_Immovables.Immovables.CustomersOwner) Is CustomersFrom Then Me.CustomersFrom = value.CRMEstate_Leads_Immovables.Immovables.CustomersOwner
                    ' Both net rent prices are copied whatever the currency, replacing amounts
                    ' typed earlier each time the immovable is set; a Nothing in the
                    ' lead-immovable chain throws.
                    Me.AmountNettoHUF = value.CRMEstate_Leads_Immovables.Immovables.PriceNettoHUFRent
                    Me.AmountNettoDEV = value.CRMEstate_Leads_Immovables.Immovables.PriceNettoDEVRent
                End If
            End If
        End Set
    End Property

    Public Property Contracts() As Contracts
        Get
            Return fContracts
        End Get
        Set(ByVal value As Contracts)
            SetPropertyValue("Contracts", fContracts, value)
        End Set
    End Property

    <RuleRequiredField("CRMEstate_Opportunity_Rent.CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return fCustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", fCustomersFrom, value)
        End Set
    End Property

    <RuleRequiredField("CRMEstate_Opportunity_Rent.DateCreated", DefaultContexts.Save)>
    Public Property DateCreated() As Date
        Get
            Return fDateCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateCreated", fDateCreated, value)
        End Set
    End Property

    <RuleRequiredField("CRMEstate_Opportunity_Rent.DateStart", DefaultContexts.Save)>
    Public Property DateStart() As Date
        Get
            Return fDateStart
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateStart", fDateStart, value)
        End Set
    End Property

    <RuleRequiredField("CRMEstate_Opportunity_Rent.DateStop", DefaultContexts.Save)>
    Public Property DateStop() As Date
        Get
            Return fDateStop
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateStop", fDateStop, value)
        End Set
    End Property

    Public Property DayOfExecution() As eDayOfMonth
        Get
            Return fDayOfExecution
        End Get
        Set(ByVal value As eDayOfMonth)
            SetPropertyValue("DayOfExecution", fDayOfExecution, value)
        End Set
    End Property

    ''' <summary>
    ''' The range 0.1 to Long.MaxValue is checked only for HUF; AmountNettoDEV gets the same check
    ''' only for other currencies.
    ''' </summary>
    <RuleRange("CRMEstate_Opportunity_Rent.AmountNettoHUF", DefaultContexts.Save, 0.1, Long.MaxValue, TargetCriteria:="CurrencyName.ShortName = 'HUF'")>
    Public Property AmountNettoHUF() As Double
        Get
            Return fAmountNettoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountNettoHUF", fAmountNettoHUF, value)
        End Set
    End Property

    <RuleRange("CRMEstate_Opportunity_Rent.AmountNettoDEV", DefaultContexts.Save, 0.1, Long.MaxValue, TargetCriteria:="CurrencyName.ShortName != 'HUF'")>
    Public Property AmountNettoDEV() As Double
        Get
            Return fAmountNettoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountNettoDEV", fAmountNettoDEV, value)
        End Set
    End Property

    <RuleRequiredField("CRMEstate_Opportunity_Rent.CurrencyRate", DefaultContexts.Save)>
    <ImmediatePostData()>
    Public Property CurrencyName() As CurrencyName
        Get
            Return fCurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue("CurrencyName", fCurrencyName, value)
        End Set
    End Property

    ''' <summary>
    ''' Size 4000 makes the stored column longer than XPO's default string length.
    ''' </summary>
    <Size(4000)>
    Public Property Description() As String
        Get
            Return fDescription
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", fDescription, value)
        End Set
    End Property

    <RuleRequiredField("CRMEstate_Opportunity_Rent-Controlling", DefaultContexts.Save)>
    <DataSourceCriteria("IsParent=False")>
    Public Property Controlling() As Controlling
        Get
            Return fControlling
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue("Controlling", fControlling, value)
        End Set
    End Property

    ''' <summary>
    ''' Required only when the linked contract's template has PartnerType 0.
    ''' </summary>
    <RuleRequiredField("CRMEstate_Opportunity_Rent-PaymentOptions", DefaultContexts.Save, TargetCriteria:="Contracts.ContractTemplate.PartnerType = 0")>
    Public Property PaymentOption() As PaymentOption
        Get
            Return fPaymentOption
        End Get
        Set(ByVal value As PaymentOption)
            SetPropertyValue("PaymentOption", fPaymentOption, value)
        End Set
    End Property

    <RuleRequiredField("CRMEstate_Opportunity_Rent-CostHolder", DefaultContexts.Save)>
    Public Property CostHolder() As CostHolder
        Get
            Return fCostHolder
        End Get
        Set(ByVal value As CostHolder)
            SetPropertyValue("CostHolder", fCostHolder, value)
        End Set
    End Property

    Public Property CostPlace() As CostPlace
        Get
            Return fCostPlace
        End Get
        Set(ByVal value As CostPlace)
            SetPropertyValue("CostPlace", fCostPlace, value)
        End Set
    End Property

    ''' <summary>
    ''' Works on the rent passed in rather than on Me, and OnSaving passes Me. It returns True when
    ''' no conflict is found and throws otherwise, so it never returns False.
    ''' </summary>
    Public Function CheckImmovableForRent(ByVal p_CRMEstate_Opportunity_Rent As CRMEstate_Opportunity_Rent) As Boolean

        Dim _Accept As Boolean = False
        ' Receives the first stored rent for the same immovable whose DateStart is on or before
        ' this DateStop and whose DateStop is on or after this DateStart, with this Oid excluded.
        ' Shared end days count as an overlap: an existing rent for days 1–10 blocks a new one for
        ' days 10–20, while days 11–20 pass because 10 >= 11 fails.
        Dim _SearchOpportunityImm As CRMEstate_Opportunity_Rent

        ''Check Immovable for rent (ütközés)
        _SearchOpportunityImm = Session.FindObject(Of CRMEstate_Opportunity_Rent)(CriteriaOperator.Parse("CRMEstate_Opportunity_Immovables =? AND DateStart<=? AND DateStop>=? AND Oid<>?",
                                                                                                        p_CRMEstate_Opportunity_Rent.CRMEstate_Opportunity_Immovables,
                                                                                                        p_CRMEstate_Opportunity_Rent.DateStop,
                                                                                                        p_CRMEstate_Opportunity_Rent.DateStart,
                                                                                                        p_CRMEstate_Opportunity_Rent.Oid))
        ' The message names the immovable's unique object and shows the conflicting rent's
        ' DateStart and DateStop as text, so the user sees which interval blocks the save.
        If Not _SearchOpportunityImm Is Nothing And Not _SearchOpportunityImm Is p_CRMEstate_Opportunity_Rent Then Throw New Exception("*A kiválasztott ingatlanra (" & p_CRMEstate_Opportunity_Rent.CRMEstate_Opportunity_Immovables.CRMEstate_Leads_Immovables.Immovables.UniqueObjects.Name & ") vonatkozó foglalás ütközik egy foglalással a következő időintervallumra: " & _SearchOpportunityImm.DateStart.ToString & " - " & _SearchOpportunityImm.DateStop.ToString & "!")

        _Accept = True
        Return _Accept

    End Function

End Class

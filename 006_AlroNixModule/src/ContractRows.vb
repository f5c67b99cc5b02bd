' Persists one line of a contract: quantity, unit, net unit price in HUF or in another currency,
' VAT, cost and controlling dimensions, and links to the invoice, registry and certificate rows
' that record what has been done with the line. AfterConstruction sets the defaults, and outside
' loading and saving the HUF price is recalculated whenever the foreign price or the rate changes.
' OnSaving turns the unit prices into rounded net and gross totals. Setting Controlling,
' CostHolder, JobNumberObjects or UniqueObjects copies the value into an attached
' RegistryRowsFinancialControlling and saves it. Class-level rules lock the line once it is
' invoiced or controlled.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Data.Linq.Helpers

''' <summary>
''' Any InvoiceRows link makes the listed data fields read-only everywhere. Delete, divide and merge
''' are disabled while the row is controlled, invoiced or advance-invoiced, and each open-document
''' action stays disabled until its link exists. PartnerType 0 templates hide the certificate and
''' registry status fields, PartnerType 1 templates hide the invoice fields, and IsCRM=False hides
''' the row groups and the shipment and quality options. The final save rule rejects a Controlling
''' whose IsParent is true, but it is met outright when the template has no Rule5DMatrix.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)> _
<CreatableItem(False)> _
<Appearance("Hide DEV when DEV is HUF", TargetItems:="NettoPriceDEV;CurrencyRate", Criteria:="CurrencyName.ShortName='HUF'", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide, Context:="DetailView")>
<Appearance("Hide MileStone when DEV ContractRowsType<>1", TargetItems:="MileStone", Criteria:="ContractRowsType<>1", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide, Context:="DetailView")>
<Appearance("Disable edit when invoicerow not nothing", Enabled:=False, TargetItems:="MileStone;DateExecution;Controlling;UniqueObjects;ShortName;Description;QTT;Units;NettoPriceHUF;NettoPriceDEV;CurrencyName;" +
            "CurrencyRate;PaymentOption;ShipmentOption;QualityOption;VAT;ContractRowsType;CostHolder;CostPlace;InvoicePeriod", Criteria:="IsNull(InvoiceRows)=False", Context:="Any")>
<Appearance("Disable delete and modifications if Controlled Or Invoiced", AppearanceItemType:="Action", TargetItems:="Delete,aDivideContractRows,aMergeContractRows", Criteria:="IsNull(RegistryRowsFinancialControlling)=False OR IsNull(InvoiceRows)=False OR IsNull(InvoiceRowsAdvance)=" +
            "False", Enabled:=False, Context:="Any")>
<Appearance("Disable open coc if not certificated", AppearanceItemType:="Action", TargetItems:="aOpenCOCFromContractRows", Criteria:="IsNull(CertificateofContractRows)", Enabled:=False, Context:="Any")>
<Appearance("Disable open invoice if not invoiced", AppearanceItemType:="Action", TargetItems:="aOpenInvoiceFromContractRows", Criteria:="IsNull(InvoiceRows)", Enabled:=False, Context:="Any")>
<Appearance("Disable open registry invoice if not controlled", AppearanceItemType:="Action", TargetItems:="aOpenRegistryInvoiceFromContractRows", Criteria:="IsNull(RegistryRowsFinancialControlling)", Enabled:=False, Context:="Any")>
<Appearance("Status in rows in PartnerType=0", AppearanceItemType:="ViewItem", Criteria:="Contracts.ContractTemplate.PartnerType=0", TargetItems:="eContractRowsCOCState;eContractRowsRRFCState", Enabled:=False, Context:="Any")>
<Appearance("Status in rows in PartnerType=1", AppearanceItemType:="ViewItem", Criteria:="Contracts.ContractTemplate.PartnerType=1", TargetItems:="eContractRowsInvoiceState", Enabled:=False, Context:="Any")>
<Appearance("Disable ContractRows-RowGroup1, RowGroup2 when Contracts.ContractTemplate.IsCRM=False", AppearanceItemType.ViewItem, "Contracts.ContractTemplate.IsCRM=False", _
    TargetItems:="RowGroup1;RowGroup2", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Disable ContractRows-ShipmentOption, QualityOption when Contracts.ContractTemplate.IsCRM=False", AppearanceItemType.ViewItem, "Contracts.ContractTemplate.IsCRM=False", _
    TargetItems:="ShipmentOption;QualityOption", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Disable ContractRows-InvoiceRows;eContractRowsInvoiceState;InvoiceRowsAdvance;CustomsTariffs when Contracts.ContractTemplate.PartnerType=1", AppearanceItemType.ViewItem, "Contracts.ContractTemplate.PartnerType=1", _
    TargetItems:="InvoiceRows;eContractRowsInvoiceState;InvoiceRowsAdvance;CustomsTariffs", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Disable ContractRows-eContractRowsCOCState;eContractRowsRRFCState; when Contracts.ContractTemplate.PartnerType=0", AppearanceItemType.ViewItem, "Contracts.ContractTemplate.PartnerType=0", _
    TargetItems:="eContractRowsCOCState;eContractRowsRRFCState", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<DefaultProperty("DisplayName")>
<RuleCriteria("RuleCriteria ContactRows-Controlling", DefaultContexts.Save, "(Controlling.IsParent=False) or (Contracts.ContractTemplate.Rule5DMatrix.RequireControlling=False and isnul" +
    "l(Controlling)=True) or (IsNull(Contracts.ContractTemplate.Rule5DMatrix)=True)", "Gyüjtő kontrollszám nem választható ki!", SkipNullOrEmptyValues:=False)>
Public Class ContractRows
    Inherits BaseObject

    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' InTransaction lets the lookup also find a unit created but not yet committed in this
        ' session. If no unit with ShortName 'DB' exists, Units stays Nothing and the
        ' ContractRows_Units rule blocks the save until one is picked.
        Me.Units = Session.FindObject(Of Units)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("ShortName='DB'"))
        ' QTT starts at 1, so the totals in OnSaving equal the unit prices until the user changes
        ' the quantity.
        Me.QTT = 1
        ' Defaulting to HUF makes the HUF price rule apply and hides NettoPriceDEV and
        ' CurrencyRate in the detail view. It also keeps the DEV and rate setters from overwriting
        ' NettoPriceHUF. If no HUF currency is found, CurrencyName stays Nothing, which skips that
        ' recalculation too.
        Me.CurrencyName = Session.FindObject(Of CurrencyName)(PersistentCriteriaEvaluationBehavior.InTransaction, _
                        XpoObjectInCriteriaProcessingHelper.ParseCriteria(Session, "ShortName='HUF'"))
    End Sub
    Private _Contracts As Contracts
    ''' <summary>
    ''' Two-way link to the owning contract. Its template drives most of the conditional rules and
    ''' appearance criteria on this class, and its DocumentNumber and Customers feed DisplayName.
    ''' </summary>
    <Association("Contracts-ContractRows")> _
    Public Property Contracts() As Contracts
        Get
            Return _Contracts
        End Get
        Set(ByVal value As Contracts)
            SetPropertyValue(Of Contracts)("Contracts", _Contracts, value)
        End Set
    End Property
    Private _MileStone As ContractMileStone
    ''' <summary>
    ''' Required only for rows of ContractRowsType 1, the same condition under which the class
    ''' appearance rule shows the field.
    ''' </summary>
    <RuleRequiredField("ContractRows-MileStone", DefaultContexts.Save, TargetCriteria:="ContractRowsType=1")>
    Public Property MileStone() As ContractMileStone
        Get
            Return _MileStone
        End Get
        Set(ByVal value As ContractMileStone)
            SetPropertyValue(Of ContractMileStone)("MileStone", _MileStone, value)
        End Set
    End Property
    Private _DateExecution As DateTime
    ''' <summary>
    ''' Required only when the contract template is not a products template and the row is not of
    ''' type 1, so type 1 rows, which carry a MileStone, may omit it.
    ''' </summary>
    <RuleRequiredField("ContactRows-DateExecution", DefaultContexts.Save, TargetCriteria:="Contracts.ContractTemplate.IsProducts=False and ContractRowsType<>1")>
    Public Property DateExecution() As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property
    Private _ShortName As String
    <RuleRequiredField("ContactRows-ShortName", DefaultContexts.Save)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property
    Private _Description As String
    ''' <summary>
    ''' Size(-1) maps Description to an unlimited-length text column instead of the default string
    ''' size.
    ''' </summary>
    <Size(-1)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property
    Private _QTT As Double
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT", _QTT, value)
        End Set
    End Property
    Private _Units As Units
    <RuleRequiredField("ContractRows_Units", DefaultContexts.Save)>
    Public Property Units() As Units
        Get
            Return _Units
        End Get
        Set(ByVal value As Units)
            SetPropertyValue(Of Units)("Units", _Units, value)
        End Set
    End Property
    Private _NettoPriceHUF As Double
    ''' <summary>
    ''' Required only for HUF rows. For other currencies the value is kept in step by the
    ''' NettoPriceDEV and CurrencyRate setters rather than typed in.
    ''' </summary>
    <RuleRequiredField("ContractRows_NettoPriceHUF", DefaultContexts.Save, TargetCriteria:="CurrencyName.ShortName='HUF'")>
    Public Property NettoPriceHUF() As Double
        Get
            Return _NettoPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("NettoPriceHUF", _NettoPriceHUF, value)
        End Set
    End Property
    Private _NettoPriceDEV As Double
    ''' <summary>
    ''' Required only when the currency is not HUF; for HUF rows the detail view hides this field.
    ''' </summary>
    <RuleRequiredField("ContractRows_NettoPriceDEV", DefaultContexts.Save, TargetCriteria:="CurrencyName.ShortName<>'HUF'")>
    Public Property NettoPriceDEV() As Double
        Get
            Return _NettoPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("NettoPriceDEV", _NettoPriceDEV, value)
            ' The recalculation is skipped while XPO loads or saves, so stored HUF prices are not
            ' rewritten when objects are read back. It runs only after the new value is stored,
            ' and changing CurrencyName alone never triggers it.
            If (Not Session.IsObjectsSaving) And (Not Session.IsObjectsLoading) Then
                If CurrencyName IsNot Nothing Then
                    If CurrencyName.ShortName <> "HUF" Then
                        ' The HUF price is the rate times the foreign price, rounded to whole
                        ' units with halves away from zero: a rate of 392.5 and a price of 10.3
                        ' give 4042.75, stored as 4043.
                        NettoPriceHUF = Math.Round(CurrencyRate * value, 0, MidpointRounding.AwayFromZero)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' The four Sum fields are hidden in every view and written only by OnSaving, so they reflect
    ''' the values at the last save, not unsaved edits.
    ''' </summary>
    Private _SumNettoPriceHUF As Double
    <VisibleInListView(False)>
    <VisibleInDetailView(False)> _
    <VisibleInLookupListView(False)>
    Public Property SumNettoPriceHUF() As Double
        Get
            Return _SumNettoPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumNettoPriceHUF", _SumNettoPriceHUF, value)
        End Set
    End Property
    Private _SumNettoPriceDEV As Double
    <VisibleInListView(False)>
    <VisibleInDetailView(False)> _
    <VisibleInLookupListView(False)>
    Public Property SumNettoPriceDEV() As Double
        Get
            Return _SumNettoPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumNettoPriceDEV", _SumNettoPriceDEV, value)
        End Set
    End Property
    Private _SumBruttoPriceHUF As Double
    <VisibleInListView(False)>
    <VisibleInDetailView(False)> _
    <VisibleInLookupListView(False)>
    Public Property SumBruttoPriceHUF() As Double
        Get
            Return _SumBruttoPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumBruttoPriceHUF", _SumBruttoPriceHUF, value)

        End Set
    End Property
    Private _SumBruttoPriceDEV As Double
    <VisibleInListView(False)>
    <VisibleInDetailView(False)> _
    <VisibleInLookupListView(False)>
    Public Property SumBruttoPriceDEV() As Double
        Get
            Return _SumBruttoPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumBruttoPriceDEV", _SumBruttoPriceDEV, value)
        End Set
    End Property

    Private _CurrencyName As CurrencyName
    ''' <summary>
    ''' ImmediatePostData sends the choice at once, so the HUF-based appearance and rule criteria
    ''' are re-evaluated while the user is still editing.
    ''' </summary>
    <ImmediatePostData(True)>
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("CurrencyName", _CurrencyName, value)
        End Set
    End Property
    ''' <summary>
    ''' Defaults to 1. The save rule requiring a value above zero applies only to non-HUF rows,
    ''' where the rate multiplies NettoPriceDEV.
    ''' </summary>
    Private _CurrencyRate As Double = 1
    <RuleValueComparison("ContractRows-CurrencyRate 0<", DefaultContexts.Save, ValueComparisonType.GreaterThan, 0, TargetCriteria:="CurrencyName.ShortName<>'HUF'")>
    Public Property CurrencyRate() As Double
        Get
            Return _CurrencyRate
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("CurrencyRate", _CurrencyRate, value)
            If (Not Session.IsObjectsSaving) And (Not Session.IsObjectsLoading) Then
                If CurrencyName IsNot Nothing Then
                    If CurrencyName.ShortName <> "HUF" Then
                        ' Mirrors the NettoPriceDEV setter with the new rate: NettoPriceDEV 12.5
                        ' at rate 400 gives 5000. Setting either value recomputes the HUF price
                        ' from both.
                        NettoPriceHUF = Math.Round(NettoPriceDEV * value, 0, MidpointRounding.AwayFromZero)
                    End If
                End If
            End If
        End Set
    End Property
    Private _PaymentOption As PaymentOption
    ''' <summary>
    ''' Required when the contract template's PartnerType is 0, the same partner type for which the
    ''' certificate and registry status fields are hidden.
    ''' </summary>
    <RuleRequiredField("ContractRows.PaymentOptions", DefaultContexts.Save, TargetCriteria:="Contracts.ContractTemplate.PartnerType = 0")>
    Public Property PaymentOption() As PaymentOption
        Get
            Return _PaymentOption
        End Get
        Set(ByVal value As PaymentOption)
            SetPropertyValue(Of PaymentOption)("PaymentOption", _PaymentOption, value)
        End Set
    End Property
    Private _ShipmentOption As ShipmentOption
    Public Property ShipmentOption() As ShipmentOption
        Get
            Return _ShipmentOption
        End Get
        Set(ByVal value As ShipmentOption)
            SetPropertyValue(Of ShipmentOption)("ShipmentOption", _ShipmentOption, value)
        End Set
    End Property
    Private _QualityOption As QualityOption
    Public Property QualityOption() As QualityOption
        Get
            Return _QualityOption
        End Get
        Set(ByVal value As QualityOption)
            SetPropertyValue(Of QualityOption)("QualityOption", _QualityOption, value)
        End Set
    End Property
    Private _VAT As VAT
    ''' <summary>
    ''' Required for PartnerType 0. On other templates it may be empty, and OnSaving then sets the
    ''' gross totals equal to the net totals.
    ''' </summary>
    <RuleRequiredField("VAT is required if ContractsTemplate receiveables", DefaultContexts.Save, TargetCriteria:="Contracts.ContractTemplate.PartnerType=0")>
    Public Property VAT() As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue(Of VAT)("VAT", _VAT, value)
        End Set
    End Property
    Private _InvoiceRows As InvoiceRows
    ''' <summary>
    ''' NonCloneable keeps a copied row from inheriting the invoice link, since any InvoiceRows
    ''' value locks editing and deletion and marks the row as invoiced.
    ''' </summary>
    <NonCloneable>
    Public Property InvoiceRows() As InvoiceRows
        Get
            Return _InvoiceRows
        End Get
        Set(ByVal value As InvoiceRows)
            SetPropertyValue(Of InvoiceRows)("InvoiceRows", _InvoiceRows, value)
        End Set
    End Property
    Private _InvoiceRowsAdvance As InvoiceRows
    ''' <summary>
    ''' Advance-invoice link. It counts as invoiced in eContractRowsInvoiceState and blocks delete,
    ''' divide and merge, but unlike InvoiceRows it does not make the data fields read-only.
    ''' </summary>
    <NonCloneable>
    Public Property InvoiceRowsAdvance() As InvoiceRows
        Get
            Return _InvoiceRowsAdvance
        End Get
        Set(ByVal value As InvoiceRows)
            SetPropertyValue(Of InvoiceRows)("InvoiceRowsAdvance", _InvoiceRowsAdvance, value)
        End Set
    End Property
    Private _ContractRowsType As eContractRowsType
    ''' <summary>
    ''' ImmediatePostData lets the visibility of MileStone, its required rule and the DateExecution
    ''' rule follow a type change without saving first.
    ''' </summary>
    <ImmediatePostData(True)>
    Public Property ContractRowsType() As eContractRowsType
        Get
            Return _ContractRowsType
        End Get
        Set(ByVal value As eContractRowsType)
            SetPropertyValue(Of eContractRowsType)("ContractRowsType", _ContractRowsType, value)

        End Set
    End Property
    Private _InvoicePeriod As String
    Public Property InvoicePeriod() As String
        Get
            Return _InvoicePeriod
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("InvoicePeriod", _InvoicePeriod, value)
        End Set
    End Property
    Private _ImmovablesCostRecordEvents As ImmovablesCostRecordEvents
    <Browsable(False)>
    Public Property ImmovablesCostRecordEvents() As ImmovablesCostRecordEvents
        Get
            Return _ImmovablesCostRecordEvents
        End Get
        Set(ByVal value As ImmovablesCostRecordEvents)
            SetPropertyValue(Of ImmovablesCostRecordEvents)("ImmovablesCostRecordEvents", _ImmovablesCostRecordEvents, value)
        End Set
    End Property
    Private _Controlling As Controlling
    ''' <summary>
    ''' Required when the template's Rule5DMatrix demands controlling. The class-level rule also
    ''' rejects a parent Controlling unless the template lacks a Rule5DMatrix.
    ''' </summary>
    <RuleRequiredField("ContactRows-Controlling", DefaultContexts.Save, TargetCriteria:="Contracts.ContractTemplate.Rule5DMatrix.RequireControlling=True")>
    Public Property Controlling() As Controlling
        Get
            Return _Controlling
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling", _Controlling, value)
            ' Once the row has a registry row, a new Controlling is copied into it and saved, so
            ' both objects carry the same value. The reference comparison skips the write when
            ' nothing changed, and loading and saving are excluded so stored data is not
            ' rewritten.
            If (Not Session.IsObjectsLoading) And (Not Session.IsObjectsSaving) And RegistryRowsFinancialControlling IsNot Nothing Then
                If Not RegistryRowsFinancialControlling.Controlling Is value Then
                    ' Writes through the backing field, which holds the same object the property
                    ' returns.
                    _RegistryRowsFinancialControlling.Controlling = value
                    _RegistryRowsFinancialControlling.Save()
                End If
            End If
        End Set
    End Property
    Private _CostHolder As CostHolder
    <RuleRequiredField("ContactRows-CostHolder", DefaultContexts.Save, TargetCriteria:="Contracts.ContractTemplate.Rule5DMatrix.RequireCostHolder=True")>
    Public Property CostHolder() As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(ByVal value As CostHolder)
            SetPropertyValue(Of CostHolder)("CostHolder", _CostHolder, value)
            ' Same propagation as Controlling, applied to the registry row's CostHolder.
            If (Not Session.IsObjectsLoading) And (Not Session.IsObjectsSaving) And RegistryRowsFinancialControlling IsNot Nothing Then
                If Not RegistryRowsFinancialControlling.CostHolder Is value Then
                    RegistryRowsFinancialControlling.CostHolder = value
                    RegistryRowsFinancialControlling.Save()
                End If
            End If
        End Set
    End Property
    Private _CostPlace As CostPlace
    ''' <summary>
    ''' Required per Rule5DMatrix like the other cost dimensions, but this setter does not copy
    ''' CostPlace into the linked registry row.
    ''' </summary>
    <RuleRequiredField("ContactRows-CostPlace", DefaultContexts.Save, TargetCriteria:="Contracts.ContractTemplate.Rule5DMatrix.RequireCostPlace=True")>
    Public Property CostPlace() As CostPlace
        Get
            Return _CostPlace
        End Get
        Set(ByVal value As CostPlace)
            SetPropertyValue(Of CostPlace)("CostPlace", _CostPlace, value)
        End Set
    End Property
    Private _JobNumberObjects As JobNumberObjects
    <RuleRequiredField("ContactRows-JobNumberObjects", DefaultContexts.Save, TargetCriteria:="Contracts.ContractTemplate.Rule5DMatrix.RequireJobNumberObjects=True")>
    Public Property JobNumberObjects() As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(ByVal value As JobNumberObjects)
            SetPropertyValue(Of JobNumberObjects)("JobNumberObjects", _JobNumberObjects, value)
            ' Propagates JobNumberObjects to the registry row, as the Controlling setter does.
            If (Not Session.IsObjectsLoading) And (Not Session.IsObjectsSaving) And RegistryRowsFinancialControlling IsNot Nothing Then
                If Not RegistryRowsFinancialControlling.JobNumberObjects Is value Then
                    RegistryRowsFinancialControlling.JobNumberObjects = value
                    RegistryRowsFinancialControlling.Save()
                End If
            End If
        End Set
    End Property
    Private _UniqueObjects As UniqueObjects
    <RuleRequiredField("ContactRows-UniqueObjects", DefaultContexts.Save, TargetCriteria:="Contracts.ContractTemplate.Rule5DMatrix.RequireUniqueObjects=True")>
    Public Property UniqueObjects() As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(ByVal value As UniqueObjects)
            SetPropertyValue(Of UniqueObjects)("UniqueObjects", _UniqueObjects, value)
            ' Propagates UniqueObjects to the registry row the same way, writing through the
            ' backing field.
            If (Not Session.IsObjectsLoading) And (Not Session.IsObjectsSaving) And RegistryRowsFinancialControlling IsNot Nothing Then
                If Not RegistryRowsFinancialControlling.UniqueObjects Is value Then
                    _RegistryRowsFinancialControlling.UniqueObjects = value
                    _RegistryRowsFinancialControlling.Save()
                End If
            End If
        End Set
    End Property
    Private _RegistryRowsFinancialControlling As RegistryRowsFinancialControlling
    ''' <summary>
    ''' NonCloneable, so a copy starts uncontrolled. While set, this link disables delete, divide
    ''' and merge, enables the open-registry action and receives the dimension propagation above.
    ''' </summary>
    <NonCloneable>
    Public Property RegistryRowsFinancialControlling() As RegistryRowsFinancialControlling
        Get
            Return _RegistryRowsFinancialControlling
        End Get
        Set(ByVal value As RegistryRowsFinancialControlling)
            SetPropertyValue(Of RegistryRowsFinancialControlling)("RegistryRowsFinancialControlling", _RegistryRowsFinancialControlling, value)
        End Set
    End Property
    Private _RowGroup1 As String
    Public Property RowGroup1() As String
        Get
            Return _RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowGroup1", _RowGroup1, value)
        End Set
    End Property
    Private _RowGroup2 As String
    Public Property RowGroup2() As String
        Get
            Return _RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowGroup2", _RowGroup2, value)
        End Set
    End Property
    Private _CustomsTariffs As CustomsTariffs
    Public Property CustomsTariffs() As CustomsTariffs
        Get
            Return _CustomsTariffs
        End Get
        Set(ByVal value As CustomsTariffs)
            SetPropertyValue(Of CustomsTariffs)("CustomsTariffs", _CustomsTariffs, value)
        End Set
    End Property
    Private _CertificateofContractRows As CertificateofContractRows
    ''' <summary>
    ''' Any value here enables the open-certificate action and marks the row as certificated. The
    ''' certificate row's ContractRows lookup offers only rows where this is still empty.
    ''' </summary>
    <NonCloneable>
    Public Property CertificateofContractRows() As CertificateofContractRows
        Get
            Return _CertificateofContractRows
        End Get
        Set(ByVal value As CertificateofContractRows)
            SetPropertyValue(Of CertificateofContractRows)("CertificateofContractRows", _CertificateofContractRows, value)
        End Set
    End Property

    ''' <summary>
    ''' Joins the parts with commas: ShortName and DateExecution alone when there is no contract,
    ''' the contract's DocumentNumber first when there is one, and the customer's FullName last when
    ''' the contract has a customer. A Nothing string concatenates as empty, and CStr formats the
    ''' date in the current culture.
    ''' </summary>
    Public Readonly Property DisplayName As String
        Get
            If Contracts Is Nothing Then
                Return ShortName + ", " + CStr(DateExecution)
            Else
                If Contracts.Customers Is Nothing Then
                    Return Contracts.DocumentNumber + ", " + ShortName + ", " + CStr(DateExecution)
                Else
                    Return Contracts.DocumentNumber + ", " + ShortName + ", " + CStr(DateExecution) + ", " + Contracts.Customers.FullName
                End If
            End If
        End Get

    End Property


    ''' <summary>
    ''' The three state properties have no setter and are computed from the links on every read. The
    ''' appearance rules hide or disable them by partner type.
    ''' </summary>
    Public Readonly Property eContractRowsCOCState As eContractRowsCOCState
        Get
            If Not CertificateofContractRows Is Nothing Then
                Return eContractRowsCOCState.eCertificated
            Else
                Return eContractRowsCOCState.eNotCertificated
            End If
        End Get
    End Property
    Public Readonly Property eContractRowsInvoiceState As eContractRowsInvoiceState
        Get
            ' Either the invoice link or the advance-invoice link counts as invoiced.
            If Not InvoiceRows Is Nothing Or Not InvoiceRowsAdvance Is Nothing Then
                Return eContractRowsInvoiceState.eInvoiced
            Else
                Return eContractRowsInvoiceState.eNotInvoiced
            End If
        End Get
    End Property
    Public Readonly Property eContractRowsRRFCState As eContractRowsRRFCState
        Get
            If Not RegistryRowsFinancialControlling Is Nothing Then
                Return eContractRowsRRFCState.eControlled
            Else
                Return eContractRowsRRFCState.eNotControlled
            End If
        End Get
    End Property
    ''' <summary>
    ''' This and the next three property-object references are hidden from list, detail and lookup
    ''' views.
    ''' </summary>
    Private _Apartments As Apartments
    <VisibleInDetailView(False)> _
    <VisibleInLookupListView(False)>
    <VisibleInListView(False)>
    Public Property Apartments() As Apartments
        Get
            Return _Apartments
        End Get
        Set(ByVal value As Apartments)
            SetPropertyValue(Of Apartments)("Apartments", _Apartments, value)
        End Set
    End Property
    Private _Garages As Garages
    <VisibleInDetailView(False)> _
    <VisibleInLookupListView(False)>
    <VisibleInListView(False)>
    Public Property Garages() As Garages
        Get
            Return _Garages
        End Get
        Set(ByVal value As Garages)
            SetPropertyValue(Of Garages)("Garages", _Garages, value)
        End Set
    End Property
    Private _Container As Container
    <VisibleInDetailView(False)> _
    <VisibleInLookupListView(False)>
    <VisibleInListView(False)>
    Public Property Container() As Container
        Get
            Return _Container
        End Get
        Set(ByVal value As Container)
            SetPropertyValue(Of Container)("Container", _Container, value)
        End Set
    End Property
    Private _Offices As Offices
    <VisibleInDetailView(False)> _
    <VisibleInLookupListView(False)>
    <VisibleInListView(False)>
    Public Property Offices() As Offices
        Get
            Return _Offices
        End Get
        Set(ByVal value As Offices)
            SetPropertyValue(Of Offices)("Offices", _Offices, value)
        End Set
    End Property
    Private _XLSGuid As String
    <Browsable(False)>
    Public Property XLSGuid() As String
        Get
            Return _XLSGuid
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("XLSGuid", _XLSGuid, value)
        End Set
    End Property

    Protected Overrides Sub OnSaving()
        ' Totals are derived only here, after the base class's saving logic, from QTT and the unit
        ' prices.
        MyBase.OnSaving()
        ' Without VAT, the gross totals equal the net totals.
        If VAT Is Nothing Then

            SumNettoPriceHUF = Math.Round(QTT * NettoPriceHUF, 0, MidpointRounding.AwayFromZero)
            SumBruttoPriceHUF = SumNettoPriceHUF
            SumNettoPriceDEV = Math.Round(QTT * NettoPriceDEV, 2, MidpointRounding.AwayFromZero)
            SumBruttoPriceDEV = SumNettoPriceDEV

        Else
            ' HUF totals round to whole units and DEV totals to two decimals, with halves away
            ' from zero. Gross is computed from the already rounded net, with VAT.KeyValue as a
            ' fraction: QTT 3 and 1000.4 HUF give 3001, and KeyValue 0.27 gives 3811.27, stored as
            ' 3811.
            SumNettoPriceHUF = Math.Round(QTT * NettoPriceHUF, 0, MidpointRounding.AwayFromZero)
            SumBruttoPriceHUF = Math.Round(SumNettoPriceHUF * (1 + VAT.KeyValue), 0, MidpointRounding.AwayFromZero)
            ' DEV example: QTT 2.5 and a price of 12.34 give 30.85, and with 0.27 VAT the 39.1795
            ' rounds to 39.18.
            SumNettoPriceDEV = Math.Round(QTT * NettoPriceDEV, 2, MidpointRounding.AwayFromZero)
            SumBruttoPriceDEV = Math.Round(SumNettoPriceDEV * (1 + VAT.KeyValue), 2, MidpointRounding.AwayFromZero)
        End If
    End Sub
End Class

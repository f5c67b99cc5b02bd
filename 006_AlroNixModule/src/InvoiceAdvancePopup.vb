' Defines two non-persistent objects that carry values through a dialog rather than being stored.
' The first holds a single free-text description. The second gathers the data for an advance
' invoice. AfterConstruction fills in defaults, and several setters cascade into other fields: a
' cash payment option stamps DateExecution, DateExecution copies itself into DatePayment, and
' AmountDEV converts into AmountHUF. Class-level appearance rules and Save-context validation
' rules decide what the user sees and must fill, depending on the currency, the pay mode,
' IsEditable and the chosen InvoiceType.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Xpo.Metadata
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

''' <summary>
''' A one-field parameter object holding only a Description. The attributes keep it out of
''' navigation and out of the New action, so it is reached only through code that creates it.
''' </summary>
<DefaultClassOptions, NonPersistent, NavigationItem(False), CreatableItem(False)> _
Public Class InvoiceHeader_DescriptionChanger_PopUp
    Inherits BaseObject
    Private _Description As String
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property
End Class

''' <summary>
''' For HUF the foreign amount and the rate are hidden, since the rate defaults to 1.
''' BankInformation is shown only for PayMode 1. When IsEditable is False, the accounting fields are
''' hidden and the parties and currency are locked instead of hidden.
''' </summary>
<NonPersistent, NavigationItem(False), CreatableItem(False), Appearance("Hide DEV properties", AppearanceItemType.ViewItem, "CurrencyName.ShortName='HUF'", Visibility:=ViewItemVisibility.Hide, TargetItems:="AmountDEV;CurrencyRate")> _
<Appearance("Hide BankInformation", AppearanceItemType.ViewItem, "PaymentOption.PayMode != 1", Visibility:=ViewItemVisibility.Hide, TargetItems:="BankInformation")> _
<Appearance("Hide when IsEditable=False", AppearanceItemType.ViewItem, "IsEditable=False", Visibility:=ViewItemVisibility.Hide, TargetItems:="Controlling;CostHolder;CostPlace;UniqueObjects;JobNumberObjects;VAT;InvoiceType;PaymentOption;Controlling;DatePayment")> _
<Appearance("Disable when IsEditable=False", AppearanceItemType.ViewItem, "IsEditable=False", TargetItems:="CustomersFrom;Customers;CurrencyName", Enabled:=False)> _
Public Class InvoiceAdvancePopup
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' FindObject returns the first match, or Nothing when no VAT is flagged as default; VAT is
        ' then left empty and Save validation stops on it.
        VAT = Session.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes=True"))
        CurrencyName = Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
        ' The rate of 1 matches the HUF default above, so AmountDEV and AmountHUF start out on the
        ' same scale.
        CurrencyRate = 1
        ' Starting as True, IsEditable keeps every field visible and enabled until some other code
        ' clears it.
        IsEditable = True
    End Sub

    Private _CustomersFrom As CustomersFrom
    <RuleRequiredField("InvoiceAdvancePopup.CustomersFrom",DefaultContexts.Save)> _
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _Customers As Customers
    <RuleRequiredField("InvoiceAdvancePopup.Customers",DefaultContexts.Save)> _
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

    ''' <summary>
    ''' Read only at the moment AmountDEV is set. Changing the rate afterwards leaves AmountHUF
    ''' unchanged until AmountDEV is set again.
    ''' </summary>
    Private _CurrencyRate As Double
    Public Property CurrencyRate() As Double
        Get
            Return _CurrencyRate
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("CurrencyRate", _CurrencyRate, value)
        End Set
    End Property

    Private _CurrencyName As CurrencyName
    <RuleRequiredField("InvoiceAdvancePopup.CurrencyName",DefaultContexts.Save)> _
    <ImmediatePostData> _
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("CurrencyName", _CurrencyName, value)
        End Set
    End Property

    Private _Description As String
    ''' <summary>
    ''' Size -1 removes the length limit, so the description can hold long multi-line text.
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
    Private _DateExecution As Date
    <RuleRequiredField("InvoiceAdvancePopup.DateExecution",DefaultContexts.Save)> _
    <ImmediatePostData> _
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(Of Date)("DateExecution", _DateExecution, value)
            ' While the session is loading or saving, the copy is skipped so stored values are not
            ' overwritten. Otherwise each new DateExecution replaces any DatePayment entered
            ' earlier.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then DatePayment = value
        End Set
    End Property
    Private _DatePayment As Date
    Public Property DatePayment() As Date
        Get
            Return _DatePayment
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(Of Date)("DatePayment", _DatePayment, value)
        End Set
    End Property

    Private _PaymentOption As PaymentOption
    <RuleRequiredField("InvoiceAdvancePopup.PaymentOption",DefaultContexts.Save), ImmediatePostData()> _
    Public Property PaymentOption() As PaymentOption
        Get
            Return _PaymentOption
        End Get
        Set(ByVal value As PaymentOption)
            SetPropertyValue(Of PaymentOption)("PaymentOption", _PaymentOption, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' Picking an in-cash option stamps DateExecution with the time from
                ' GeneralFunction.GetSQLTime. Through DateExecution's setter, DatePayment receives
                ' the same value. Other pay modes leave both dates alone.
                If value IsNot Nothing AndAlso value.PayMode = ePayMode.InCash Then DateExecution = GeneralFunction.GetSQLTime(Session)
            End If
        End Set
    End Property


    ''' <summary>
    ''' For HUF this is entered directly. For any other currency, each change to AmountDEV
    ''' overwrites it.
    ''' </summary>
    Private _AmountHUF As Double
    Public Property AmountHUF() As Double
        Get
            Return _AmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUF", _AmountHUF, value)
        End Set
    End Property

    Private _AmountDEV As Double
    <ImmediatePostData()> _
    Public Property AmountDEV() As Double
        Get
            Return _AmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountDEV", _AmountDEV, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Me.CurrencyName IsNot Nothing AndAlso Me.CurrencyName.ShortName <> "HUF" Then
                    ' The amount is rounded to whole forints, away from zero. For example, 10.25
                    ' at rate 2 gives 20.5, which becomes 21, and -20.5 becomes -21. If
                    ' CurrencyName is Nothing, no conversion happens.
                    AmountHUF = Math.Round(AmountDEV * Me.CurrencyRate, 0, MidpointRounding.AwayFromZero)
                End If
            End If
        End Set
    End Property

    Private _Controlling As Controlling
    ''' <summary>
    ''' Required only when the selected InvoiceType's Rule5DMatrix demands it; with no InvoiceType
    ''' the condition is not met. The lookup offers only advance-payment Controlling records that
    ''' are not parents.
    ''' </summary>
    <RuleRequiredField("InvoiceAdvancePopup-Controlling",DefaultContexts.Save,TargetCriteria:="InvoiceType.Rule5DMatrix.RequireControlling=True")> _
    <DataSourceCriteria("IsAdvancePayment=True and IsParent=False")> _
    Public Property Controlling() As Controlling
        Get
            Return _Controlling
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling", _Controlling, value)
        End Set
    End Property

    Private _CostHolder As CostHolder
    ''' <summary>
    ''' Same conditional requirement as Controlling, driven by RequireCostHolder in the
    ''' InvoiceType's Rule5DMatrix.
    ''' </summary>
    <RuleRequiredField("InvoiceAdvancePopup-CostHolder",DefaultContexts.Save,TargetCriteria:="InvoiceType.Rule5DMatrix.RequireCostHolder=True")> _
    Public Property CostHolder() As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(ByVal value As CostHolder)
            SetPropertyValue(Of CostHolder)("CostHolder", _CostHolder, value)
        End Set
    End Property

    Private _CostPlace As CostPlace
    ''' <summary>
    ''' Same conditional requirement, driven by RequireCostPlace.
    ''' </summary>
    <RuleRequiredField("InvoiceAdvancePopup-CostPlace",DefaultContexts.Save,TargetCriteria:="InvoiceType.Rule5DMatrix.RequireCostPlace=True")> _
    Public Property CostPlace() As CostPlace
        Get
            Return _CostPlace
        End Get
        Set(ByVal value As CostPlace)
            SetPropertyValue(Of CostPlace)("CostPlace", _CostPlace, value)
        End Set
    End Property

    Private _UniqueObjects As UniqueObjects
    ''' <summary>
    ''' Same conditional requirement, driven by RequireUniqueObjects.
    ''' </summary>
    <RuleRequiredField("InvoiceAdvancePopup-UniqueObjects",DefaultContexts.Save,TargetCriteria:="InvoiceType.Rule5DMatrix.RequireUniqueObjects=True")> _
    Public Property UniqueObjects() As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(ByVal value As UniqueObjects)
            SetPropertyValue(Of UniqueObjects)("UniqueObjects", _UniqueObjects, value)
        End Set
    End Property

    Private _JobNumberObjects As JobNumberObjects
    ''' <summary>
    ''' Same conditional requirement, driven by RequireJobNumberObjects.
    ''' </summary>
    <RuleRequiredField("InvoiceAdvancePopup-JobNumberObjects",DefaultContexts.Save,TargetCriteria:="InvoiceType.Rule5DMatrix.RequireJobNumberObjects=True")> _
    Public Property JobNumberObjects() As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(ByVal value As JobNumberObjects)
            SetPropertyValue(Of JobNumberObjects)("JobNumberObjects", _JobNumberObjects, value)
        End Set
    End Property

    Private _VAT As VAT
    <RuleRequiredField("InvoiceAdvancePopup.VAT",DefaultContexts.Save)> _
    Public Property VAT() As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue(Of VAT)("VAT", _VAT, value)
        End Set
    End Property

    Private _BankInformation As BankInformation
    ''' <summary>
    ''' The requirement uses the same PayMode 1 condition as the appearance rule that shows this
    ''' field. The lookup lists only bank records whose LiquidAssests.CustomerFrom equals this
    ''' object's CustomersFrom, so it stays empty until CustomersFrom is chosen.
    ''' </summary>
    <RuleRequiredField("InvoiceAdvancePopup.BankInformation",DefaultContexts.Save,TargetCriteria:="PaymentOption.PayMode = 1")> _
    <DataSourceCriteria("LiquidAssests.CustomerFrom = '@This.CustomersFrom'")> _
    Public Property BankInformation() As BankInformation
        Get
            Return _BankInformation
        End Get
        Set(value As BankInformation)
            SetPropertyValue(Of BankInformation)("BankInformation", _BankInformation, value)
        End Set
    End Property

    Private _InvoiceType As InvoiceType
    ''' <summary>
    ''' AND binds tighter than OR in this criteria. The lookup therefore lists base-0 types
    ''' belonging to this CustomersFrom, plus every base-1 type regardless of CustomersFrom.
    ''' </summary>
    <DataSourceCriteria("CustomersFrom ='@This.CustomersFrom' AND InvoiceTypeBase = 0 OR InvoiceTypeBase = 1")> _
    <RuleRequiredField("InvoiceAdvancePopup.InvoiceType",DefaultContexts.Save)> _
    Public Property InvoiceType() As InvoiceType
        Get
            Return _InvoiceType
        End Get
        Set(ByVal value As InvoiceType)
            SetPropertyValue(Of InvoiceType)("InvoiceType", _InvoiceType, value)
        End Set
    End Property


    Private _IsEditable As Boolean
    ''' <summary>
    ''' Hidden from the UI and used only as the switch for the IsEditable appearance rules on the
    ''' class.
    ''' </summary>
    <Browsable(False)> _
    Public Property IsEditable() As Boolean
        Get
            Return _IsEditable
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsEditable", _IsEditable, value)
        End Set
    End Property

End Class

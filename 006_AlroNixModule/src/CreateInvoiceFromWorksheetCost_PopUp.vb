' Non-persistent popup object that gathers the settings needed to bill worksheet costs: customer,
' invoice type, period, descriptions, dates, payment option, currency rate and bank account. It
' reads through the hidden WorkSheet_Header link. That link filters the invoice-type and bank
' lookups to the header's issuing customer and drives the rule that disables the currency rate.
' Choosing a payment option rewrites the execution and payment dates. DatePayment starts from
' GeneralFunction.GetSQLTime, so the dates begin at that shared clock rather than the local one.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' The first rule locks CurrencyRate when the worksheet header's currency short name is 'HUF'. The
''' second locks BankInformation while the chosen payment option has PayMode 0. Both are
''' re-evaluated as the bound values change.
''' </summary>
<DefaultClassOptionsAttribute, NonPersistent, NavigationItem(False), CreatableItem(False)>
<Appearance("Disable CreateInvoiceFromWorksheetCost_PopUp-CurrencyRate, when WorkSheet_Header.CurrencyName.ShortName=HUF ", AppearanceItemType.ViewItem, " WorkSheet_Header.CurrencyName.ShortName='HUF'", TargetItems:="CurrencyRate", Enabled:=False),
     Appearance("Disable CreateInvoiceFromWorksheetCost_PopUp-BankInformation, when PaymentOption.PayMode=0 ", AppearanceItemType.ViewItem, "PaymentOption.PayMode=0", TargetItems:="BankInformation", Enabled:=False)>
Public Class CreateInvoiceFromWorksheetCost_PopUp
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Gives a new popup a payment date before any payment option is chosen; the PaymentOption
        ' setter may later overwrite it.
        DatePayment = GeneralFunction.GetSQLTime(Session)
    End Sub
    Dim _Customers As Customers
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property
    Dim _InvoiceType As InvoiceType
    ''' <summary>
    ''' Only invoice types whose CustomersFrom matches the worksheet header's CustomersFrom and
    ''' whose InvoiceTypeBase is 2 or 3 are offered in the lookup.
    ''' </summary>
    <DataSourceCriteria("CustomersFrom='@This.WorkSheet_Header.CustomersFrom' and InvoiceTypeBase in (2,3)")>
    Public Property InvoiceType() As InvoiceType
        Get
            Return _InvoiceType
        End Get
        Set(ByVal value As InvoiceType)
            SetPropertyValue("InvoiceType", _InvoiceType, value)
        End Set
    End Property
    Dim _InvoicePeriod As String
    Public Property InvoicePeriod() As String
        Get
            Return _InvoicePeriod
        End Get
        Set(ByVal value As String)
            SetPropertyValue("InvoicePeriod", _InvoicePeriod, value)
        End Set
    End Property
    Dim _Description As String
    <Size(-1)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property
    Dim _DescriptionHeader As String
    <Size(-1)>
    Public Property DescriptionHeader() As String
        Get
            Return _DescriptionHeader
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DescriptionHeader", _DescriptionHeader, value)
        End Set
    End Property
    Dim _DateExecution As DateTime
    Public Property DateExecution() As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property
    Dim _DatePayment As DateTime
    Public Property DatePayment() As DateTime
        Get
            Return _DatePayment
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DatePayment", _DatePayment, value)
        End Set
    End Property
    Dim _PaymentOption As PaymentOption
    ''' <summary>
    ''' ImmediatePostData pushes the selection to the object as soon as it changes, so the date
    ''' adjustments in the setter show up in the dialog at once.
    ''' </summary>
    <ImmediatePostData>
    Public Property PaymentOption() As PaymentOption
        Get
            Return _PaymentOption
        End Get
        Set(ByVal value As PaymentOption)
            SetPropertyValue("PaymentOption", _PaymentOption, value)
            ' The guard keeps the date rewrites out of object loading and saving, and skips them
            ' when the option is cleared to Nothing.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving And value IsNot Nothing Then
                If value.PayMode = ePayMode.InCash Then
                    ' Cash: execution and payment dates are both set to the current GetSQLTime
                    ' value.
                    DateExecution = GeneralFunction.GetSQLTime(Session)
                    DatePayment = GeneralFunction.GetSQLTime(Session)
                ElseIf value.PayMode = ePayMode.InContinuous Then
                    ' Continuous: the execution date follows whatever payment date is already
                    ' there, so it keeps its earlier value, including the AfterConstruction
                    ' default.
                    DateExecution = DatePayment
                ElseIf value.PayMode = ePayMode.InTransfer Then
                    ' Transfer: the payment date is the current GetSQLTime value plus PayDay days,
                    ' e.g. PayDay 8 gives a due date eight days from now; DateExecution is left
                    ' unchanged.
                    DatePayment = DateAdd(DateInterval.Day, value.PayDay, GeneralFunction.GetSQLTime(Session))
                End If
            End If
        End Set
    End Property
    Dim _CurrencyRate As Double
    Public Property CurrencyRate() As Double
        Get
            Return _CurrencyRate
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CurrencyRate", _CurrencyRate, value)
        End Set
    End Property
    Dim _BankInformation As BankInformation
    ''' <summary>
    ''' Bank accounts are limited to those whose LiquidAssests.CustomerFrom equals the worksheet
    ''' header's CustomersFrom.
    ''' </summary>
    <DataSourceCriteria("LiquidAssests.CustomerFrom = '@This.WorkSheet_Header.CustomersFrom'")>
    Public Property BankInformation() As BankInformation
        Get
            Return _BankInformation
        End Get
        Set(ByVal value As BankInformation)
            SetPropertyValue("BankInformation", _BankInformation, value)
        End Set
    End Property
    Dim _WorkSheet_Header As WorkSheet_Header
    ''' <summary>
    ''' Hidden in both list and detail views; the lookup filters and the currency appearance rule
    ''' above all read through this link.
    ''' </summary>
    <VisibleInListView(False), VisibleInDetailView(False)>
    Public Property WorkSheet_Header() As WorkSheet_Header
        Get
            Return _WorkSheet_Header
        End Get
        Set(ByVal value As WorkSheet_Header)
            SetPropertyValue("WorkSheet_Header", _WorkSheet_Header, value)
        End Set
    End Property
End Class

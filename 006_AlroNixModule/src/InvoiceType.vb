' Persisted business object that defines a kind of invoice: the issuing customer and bank account,
' the number generators, the report layouts, the workflow system and a rule matrix. Each property
' keeps its value in a private field and writes it through SetPropertyValue, so the owning session
' tracks every change. Save-context validation rules block saving while any required reference is
' empty. The bank account lookup is filtered by the chosen CustomersFrom, so that value should be
' set first.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Validation
Imports System.ComponentModel
Imports System.Drawing
''' <summary>
''' DefaultClassOptions exposes the class in the application UI, and NavigationItem places it under
''' the "BusinessStocks" navigation group.
''' </summary>
<DefaultClassOptions, NavigationItem("BusinessStocks")> _
Public Class InvoiceType
    Inherits BaseObject

    ''' <summary>
    ''' XPO needs this session constructor to create and load instances; every object belongs to the
    ''' session passed in.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _InvoiceTypeBase As eInvoiceTypeBase
    Public Property InvoiceTypeBase() As eInvoiceTypeBase
        Get
            Return _InvoiceTypeBase
        End Get
        Set(ByVal Value As eInvoiceTypeBase)
            ' SetPropertyValue assigns the field only when the value differs and raises the change
            ' notification; assigning the field directly would skip change tracking.
            SetPropertyValue("InvoiceTypeBase", _InvoiceTypeBase, Value)
        End Set
    End Property

    Private _CustomersFrom As CustomersFrom
    ''' <summary>
    ''' Saving fails validation while this is Nothing.
    ''' </summary>
    <RuleRequiredField("InvoiceType-CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal Value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, Value)
        End Set
    End Property

    Private _CustomerBankAccounts As CustomerBankAccounts
    ''' <summary>
    ''' Only the lookup list is filtered, to accounts whose Customers equals this object's
    ''' CustomersFrom; the stored value is not rechecked against the filter when CustomersFrom
    ''' changes.
    ''' </summary>
    <DataSourceCriteria("Customers='@This.CustomersFrom'")> _
    Public Property CustomerBankAccounts() As CustomerBankAccounts
        Get
            Return _CustomerBankAccounts
        End Get
        Set(ByVal Value As CustomerBankAccounts)
            SetPropertyValue("CustomerBankAccounts", _CustomerBankAccounts, Value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("ShortName", _ShortName, Value)
        End Set
    End Property

    Private _Description As String
    ''' <summary>
    ''' Size(-1) maps the column to unlimited length instead of the default string size.
    ''' </summary>
    <Size(-1)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("Description", _Description, Value)
        End Set
    End Property

    Private _NumberGenerator As NumberGenerator
    <RuleRequiredField("InvoiceType-NumberGenerator", DefaultContexts.Save)>
    Public Property NumberGenerator() As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(ByVal Value As NumberGenerator)
            SetPropertyValue("NumberGenerator", _NumberGenerator, Value)
        End Set
    End Property

    ''' <summary>
    ''' Has no required rule, so it may stay Nothing while NumberGenerator must be set.
    ''' </summary>
    Private _NumberGeneratorProforma As NumberGenerator
    Public Property NumberGeneratorProforma() As NumberGenerator
        Get
            Return _NumberGeneratorProforma
        End Get
        Set(ByVal Value As NumberGenerator)
            SetPropertyValue("NumberGeneratorProforma", _NumberGeneratorProforma, Value)
        End Set
    End Property

    Private _ReportData As ReportData
    <RuleRequiredField("InvoiceType-ReportData", DefaultContexts.Save)>
    Public Property ReportData() As ReportData
        Get
            Return _ReportData
        End Get
        Set(ByVal Value As ReportData)
            SetPropertyValue("ReportData", _ReportData, Value)
        End Set
    End Property

    ''' <summary>
    ''' Required like ReportData, so ReportData, ReportData_DEV and ReportData_DEV_EU must all be
    ''' filled before a save succeeds.
    ''' </summary>
    Private _ReportData_DEV As ReportData
    <RuleRequiredField("InvoiceType-ReportData_DEV", DefaultContexts.Save)>
    Public Property ReportData_DEV() As ReportData
        Get
            Return _ReportData_DEV
        End Get
        Set(ByVal Value As ReportData)
            SetPropertyValue("ReportData_DEV", _ReportData_DEV, Value)
        End Set
    End Property

    Private _ReportData_DEV_EU As ReportData
    <RuleRequiredField("InvoiceType-ReportData_DEV_EU", DefaultContexts.Save)>
    Public Property ReportData_DEV_EU() As ReportData
        Get
            Return _ReportData_DEV_EU
        End Get
        Set(ByVal Value As ReportData)
            SetPropertyValue("ReportData_DEV_EU", _ReportData_DEV_EU, Value)
        End Set
    End Property

    Private _ReportData_HUF_DEV As ReportData
    ''' <summary>
    ''' Unlike the other layouts it has no required rule and may be Nothing.
    ''' </summary>
    Public Property ReportData_HUF_DEV() As ReportData
        Get
            Return _ReportData_HUF_DEV
        End Get
        Set(ByVal Value As ReportData)
            SetPropertyValue("ReportData_HUF_DEV", _ReportData_HUF_DEV, Value)
        End Set
    End Property

    Private _WorkflowSystem As WorkflowSystem
    ''' <summary>
    ''' Required on save, and the lookup offers only workflow systems whose PartnerType is 0.
    ''' </summary>
    <RuleRequiredField("InvoiceType-WorkflowSystem", DefaultContexts.Save), DataSourceCriteria("PartnerType = 0")>
    Public Property WorkflowSystem() As WorkflowSystem
        Get
            Return _WorkflowSystem
        End Get
        Set(ByVal Value As WorkflowSystem)
            SetPropertyValue("WorkflowSystem", _WorkflowSystem, Value)
        End Set
    End Property

    Private _Rule5DMatrix As Rule5DMatrix
    ''' <summary>
    ''' Optional reference with no validation rule.
    ''' </summary>
    Public Property Rule5DMatrix() As Rule5DMatrix
        Get
            Return _Rule5DMatrix
        End Get
        Set(ByVal Value As Rule5DMatrix)
            SetPropertyValue("Rule5DMatrix", _Rule5DMatrix, Value)
        End Set
    End Property
End Class

' Stores the settings a contract template gives its contracts: numbering, report data, header and
' footer text, document body, invoice types, partner side, analytic rules and a technical flag. No
' logic lives here, and every setter goes through SetPropertyValue, so XPO marks the object
' changed and raises property-change notification in its session. ContractsVC reads the template
' through a contract's ContractTemplate reference. NumberGenerator supplies document numbers,
' IsTechnical locks views, and the two invoice types pick the invoice kind during custom-rate
' invoicing.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' Template of contracts: partner side, numbering, invoice types and the certificate of contract report.
''' </summary>
<DefaultClassOptions()>
<NavigationItem("Contracts")>
Public Class ContractTemplate
    Inherits BaseObject

    ''' <summary>
    ''' XPO creates and loads persistent objects through this session constructor, and the session
    ''' passed in owns the instance.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub


    Public Property COC_NumberGenerator() As NumberGenerator
        Get
            Return _COC_NumberGenerator
        End Get
        Set(ByVal value As NumberGenerator)
            ' The name string must match the property name, because XPO uses it for change
            ' tracking and notification. The same holds for every setter below.
            SetPropertyValue(Of NumberGenerator)("COC_NumberGenerator", _COC_NumberGenerator, value)
        End Set
    End Property
    Private _COC_NumberGenerator As NumberGenerator


    Public Property COC_ReportData() As ReportData
        Get
            Return _COC_ReportData
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue(Of ReportData)("COC_ReportData", _COC_ReportData, value)
        End Set
    End Property
    Private _COC_ReportData As ReportData


    ''' <summary>The header text a new certificate of contract of this template starts with (RegistryVC).</summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property COC_ReportHeader() As String
        Get
            Return _COC_ReportHeader
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("COC_ReportHeader", _COC_ReportHeader, value)
        End Set
    End Property
    Private _COC_ReportHeader As String


    ''' <summary>The footer text a new certificate of contract of this template starts with (RegistryVC).</summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property COC_ReportFooter() As String
        Get
            Return _COC_ReportFooter
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("COC_ReportFooter", _COC_ReportFooter, value)
        End Set
    End Property
    Private _COC_ReportFooter As String


    Public Property Controlling() As Controlling
        Get
            Return _Controlling
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling", _Controlling, value)
        End Set
    End Property
    Private _Controlling As Controlling


    ''' <summary>
    ''' Unlimited size stores the text in a column with no length limit instead of XPO's default
    ''' string length. Cloning a contract copies the source contract's own DocumentBody, not this
    ''' one.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property DocumentBody() As String
        Get
            Return _DocumentBody
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DocumentBody", _DocumentBody, value)
        End Set
    End Property
    Private _DocumentBody As String


    Public Property InvoiceType() As InvoiceType
        Get
            Return _InvoiceType
        End Get
        Set(ByVal value As InvoiceType)
            SetPropertyValue(Of InvoiceType)("InvoiceType", _InvoiceType, value)
        End Set
    End Property
    Private _InvoiceType As InvoiceType


    ''' <summary>
    ''' During custom-rate invoicing, a new invoice gets this type when the first row of its group
    ''' is an advance row (eAdvance).
    ''' </summary>
    Public Property InvoiceTypeAdvanced() As InvoiceType
        Get
            Return _InvoiceTypeAdvanced
        End Get
        Set(ByVal value As InvoiceType)
            SetPropertyValue(Of InvoiceType)("InvoiceTypeAdvanced", _InvoiceTypeAdvanced, value)
        End Set
    End Property
    Private _InvoiceTypeAdvanced As InvoiceType


    ''' <summary>
    ''' Custom-rate invoicing uses this type when the group's first row is not an advance row. The
    ''' type's proforma number generator, if set, numbers the proforma invoice.
    ''' </summary>
    Public Property InvoiceTypeCustomRate() As InvoiceType
        Get
            Return _InvoiceTypeCustomRate
        End Get
        Set(ByVal value As InvoiceType)
            SetPropertyValue(Of InvoiceType)("InvoiceTypeCustomRate", _InvoiceTypeCustomRate, value)
        End Set
    End Property
    Private _InvoiceTypeCustomRate As InvoiceType


    ''' <summary>
    ''' When True, ContractsVC turns off modify, delete and clone for this template's contracts,
    ''' both on the detail view and on the nested rows list. On the detail view it also hides every
    ''' state action except send-back-to-edit. On the rows list, new is also off and opening a row
    ''' is blocked.
    ''' </summary>
    Public Property IsTechnical() As Boolean
        Get
            Return _IsTechnical
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsTechnical", _IsTechnical, value)
        End Set
    End Property
    Private _IsTechnical As Boolean


    ''' <summary>
    ''' Must be set before contracts of this template are cloned or marked Ready or Signed with an
    ''' empty DocumentNumber, because those steps call GetNewNumber on it.
    ''' </summary>
    Public Property NumberGenerator() As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property
    Private _NumberGenerator As NumberGenerator


    Public Property PartnerType() As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(ByVal value As ePartnerType)
            SetPropertyValue(Of ePartnerType)("PartnerType", _PartnerType, value)
        End Set
    End Property
    Private _PartnerType As ePartnerType


    ''' <summary>Which analytic fields (unique object, controlling, cost holder, cost place, project) the
    ''' technical template requires when registry tasks are booked (RegistryVC).</summary>
    Public Property Rule5DMatrix() As Rule5DMatrix
        Get
            Return _Rule5DMatrix
        End Get
        Set(ByVal value As Rule5DMatrix)
            SetPropertyValue(Of Rule5DMatrix)("Rule5DMatrix", _Rule5DMatrix, value)
        End Set
    End Property
    Private _Rule5DMatrix As Rule5DMatrix


    Public Property ReportData() As ReportData
        Get
            Return _ReportData
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue(Of ReportData)("ReportData", _ReportData, value)
        End Set
    End Property
    Private _ReportData As ReportData
End Class

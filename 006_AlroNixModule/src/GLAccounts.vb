' General ledger document of the account kind, built on GLHeader. AfterConstruction stamps new
' instances with their document type. RecalculateTotal sums the inherited GLRows into the two
' gross amount fields, and CreateRegistry copies those amounts with the header data into a
' RegistryHeader. CreateRegistry reads the stored gross amounts and does not recompute them, so
' RecalculateTotal has to run first after the rows change, or the registry receives stale totals.
' Every setter goes through SetPropertyValue for change tracking.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' A general ledger document (header) of the accounts kind.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
Public Class GLAccounts
    Inherits GLHeader

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' The IsNewObject check limits the stamp to objects that are not yet persisted, so a
        ' loaded document keeps the type stored for it.
        If Session.IsNewObject(Me) Then GLDocumentType = eGLDocumentType.eGLAccount
    End Sub


    Public Property AmountDEVBrutto() As Double
        Get
            Return _AmountDEVBrutto
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountDEVBrutto", _AmountDEVBrutto, value)
        End Set
    End Property
    Private _AmountDEVBrutto As Double


    Public Property AmountHUFBrutto() As Double
        Get
            Return _AmountHUFBrutto
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUFBrutto", _AmountHUFBrutto, value)
        End Set
    End Property
    Private _AmountHUFBrutto As Double


    Public Property ConnectInfo() As String
        Get
            Return _ConnectInfo
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ConnectInfo", _ConnectInfo, value)
        End Set
    End Property
    Private _ConnectInfo As String


    Public Property Controlling_InCash() As Controlling
        Get
            Return _Controlling_InCash
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling_InCash", _Controlling_InCash, value)
        End Set
    End Property
    Private _Controlling_InCash As Controlling


    Public Property CurrencyRateVAT() As Double
        Get
            Return _CurrencyRateVAT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("CurrencyRateVAT", _CurrencyRateVAT, value)
        End Set
    End Property
    Private _CurrencyRateVAT As Double


    Public Property CustomerBankAccounts() As CustomerBankAccounts
        Get
            Return _CustomerBankAccounts
        End Get
        Set(ByVal value As CustomerBankAccounts)
            SetPropertyValue(Of CustomerBankAccounts)("CustomerBankAccounts", _CustomerBankAccounts, value)
        End Set
    End Property
    Private _CustomerBankAccounts As CustomerBankAccounts


    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property
    Private _Customers As Customers


    Public Property DocumentFile() As FileData
        Get
            Return _DocumentFile
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue(Of FileData)("DocumentFile", _DocumentFile, value)
        End Set
    End Property
    Private _DocumentFile As FileData


    Public Property GLMixed_InCash() As GLMixed
        Get
            Return _GLMixed_InCash
        End Get
        Set(ByVal value As GLMixed)
            SetPropertyValue(Of GLMixed)("GLMixed_InCash", _GLMixed_InCash, value)
        End Set
    End Property
    Private _GLMixed_InCash As GLMixed


    <Size(SizeAttribute.Unlimited)>
    Public Property HeaderInfo() As String
        Get
            Return _HeaderInfo
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("HeaderInfo", _HeaderInfo, value)
        End Set
    End Property
    Private _HeaderInfo As String


    Public Property IsControlling_InCash() As Boolean
        Get
            Return _IsControlling_InCash
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsControlling_InCash", _IsControlling_InCash, value)
        End Set
    End Property
    Private _IsControlling_InCash As Boolean


    Public Property IsRegistry() As Boolean
        Get
            Return _IsRegistry
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsRegistry", _IsRegistry, value)
        End Set
    End Property
    Private _IsRegistry As Boolean


    Public Property PartnerType() As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(ByVal value As ePartnerType)
            SetPropertyValue(Of ePartnerType)("PartnerType", _PartnerType, value)
        End Set
    End Property
    Private _PartnerType As ePartnerType


    Public Property PaymentOption() As PaymentOption
        Get
            Return _PaymentOption
        End Get
        Set(ByVal value As PaymentOption)
            SetPropertyValue(Of PaymentOption)("PaymentOption", _PaymentOption, value)
        End Set
    End Property
    Private _PaymentOption As PaymentOption


    Public Property VATAvowalType() As eVATAvowalType
        Get
            Return _VATAvowalType
        End Get
        Set(ByVal value As eVATAvowalType)
            SetPropertyValue(Of eVATAvowalType)("VATAvowalType", _VATAvowalType, value)
        End Set
    End Property
    Private _VATAvowalType As eVATAvowalType


    Public Property row_ChartOfAccounts() As ChartOfAccounts
        Get
            Return _row_ChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue(Of ChartOfAccounts)("row_ChartOfAccounts", _row_ChartOfAccounts, value)
        End Set
    End Property
    Private _row_ChartOfAccounts As ChartOfAccounts

    ''' <summary>
    ''' Rebuilds the gross totals from the rows: every row counts except reverse-charge VAT rows,
    ''' which book both sides on VAT accounts and leave the partner's amount unchanged. With
    ''' _WithSave the document is saved afterwards (the database updater saves it itself).
    ''' </summary>
    Public Sub RecalculateTotal(Optional ByVal _WithSave As Boolean = True)
        ' Both sums start at zero, so a document without rows ends with gross amounts of 0.
        Dim _HUF As Double = 0
        Dim _DEV As Double = 0
        For Each _GLRows As GLRows In GLRows
            ' AndAlso short-circuits, so VAT is checked for Nothing before InversState is read.
            ' Only VAT rows whose VAT has InversState set are skipped. Example: a net row of 1000
            ' and a VAT row of 270 give 1270, but if that VAT row's VAT is inverse the total stays
            ' 1000.
            If _GLRows.GLRowsTypeVAT = eGLRowsTypeVAT.eVATRow AndAlso _GLRows.VAT IsNot Nothing AndAlso _GLRows.VAT.InversState Then Continue For
            _HUF += _GLRows.AmountHUF
            _DEV += _GLRows.AmountDEV
        Next
        ' The totals are overwritten, not added to, so running the method twice gives the same
        ' result.
        AmountHUFBrutto = _HUF
        AmountDEVBrutto = _DEV
        ' Passing False leaves saving to the caller. The default True saves the document right
        ' away.
        If _WithSave Then Save()
    End Sub

    ''' <summary>
    ''' Files this document in the registry: fills the given registry header, or a new one, from
    ''' the document (partner, own company, dates, currency, gross amounts, pay mode, file) under
    ''' the own company's registry type kept for GL documents (RegistryGLAccount) of the matching
    ''' direction (receivables: output, payables: input). Saving the header gives it its registry
    ''' number. Returns Nothing when the company has no such registry type.
    ''' </summary>
    Public Function CreateRegistry(ByVal _ocur As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal _RegistryHeader As RegistryHeader) As RegistryHeader
        ' Only eReceivables maps to output, and every other PartnerType value, payables included,
        ' files as input.
        Dim _Direction As eRegistryDirection = If(PartnerType = ePartnerType.eReceivables, eRegistryDirection.eOutput, eRegistryDirection.eInput)
        If _RegistryHeader Is Nothing Then
            ' The positional parameters fill the two question marks in order. Passing True for
            ' inTransaction makes the search include objects created or changed but not yet
            ' committed in this object space.
            Dim _RegistryType As RegistryType = _ocur.FindObject(Of RegistryType)(CriteriaOperator.Parse("RegistryGLAccount=True and CustomersFrom=? and RegistryDirection=?", CustomersFrom, _Direction), True)
            ' No registry header is created in this case, so callers must handle a Nothing result.
            If _RegistryType Is Nothing Then Return Nothing
            ' Own company, read-only flag and registry type are set only on a newly created
            ' header. A header passed in keeps its own type and company unchanged.
            _RegistryHeader = _ocur.CreateObject(Of RegistryHeader)()
            _RegistryHeader.CustomersFrom = CustomersFrom
            _RegistryHeader.IsEditable = False
            _RegistryHeader.RegistryType = _RegistryType
        End If
        ' These fields are refreshed on every call, for new and passed-in headers alike, so
        ' calling again after edits overwrites the earlier values.
        With _RegistryHeader
            .Customers = Customers
            .ShortName = NoteHeader
            .DocumentNumber = DocumentNumber
            .DocumentFile = DocumentFile
            .F_DateCreated = DateCreated
            .F_DateExecution = DateExecution
            .F_DatePayment = DatePayment
            .F_CurrencyName = CurrencyName
            .F_CurrencyRate = CurrencyRate
            .F_AmountBruttoHUF = AmountHUFBrutto
            .F_AmountBruttoDEV = AmountDEVBrutto
            .F_ConnectInfo = ConnectInfo
            .F_CustomerBankAccounts = CustomerBankAccounts
            .F_VATAvowalType = VATAvowalType
            ' When no PaymentOption is set, F_PayMode is left as it was, so a reused header keeps
            ' its previous pay mode.
            If PaymentOption IsNot Nothing Then .F_PayMode = PaymentOption.PayMode
            .F_IsImported = True
            ' Save registers the header in the object space, but nothing here commits _ocur.
            ' Persisting it depends on the caller's commit.
            .Save()
        End With
        Return _RegistryHeader
    End Function
End Class

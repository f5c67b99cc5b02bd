' Persistent XPO record that holds the parameters and totals for one bank transfer batch: the
' customer source, cost option, currency, urgency, execution date, bank account, output folder and
' file name, and transfer count and sums. The class is hidden from navigation and cannot be
' created from the UI. Saving requires a currency and a bank information entry. The bank
' information lookup is filtered by CustomersFrom, so choosing CustomersFrom first narrows the
' accounts offered. PCIGroup runs a separate query in the same session.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Actions

<DefaultClassOptions, NavigationItem(False), CreatableItem(False)> _
Public Class BankParameterDEV
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' New records start with an empty file name rather than Nothing, so string operations on
        ' CustomFileName do not meet a null before the user edits it.
        CustomFileName = ""
    End Sub

    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            ' SetPropertyValue stores the value and raises change notification, which lets the
            ' BankInformation lookup criteria react to the new CustomersFrom.
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _BankCost As eBankCost
    Public Property BankCost() As eBankCost
        Get
            Return _BankCost
        End Get
        Set(ByVal value As eBankCost)
            SetPropertyValue("BankCost", _BankCost, value)
        End Set
    End Property

    Private _CurrencyName As CurrencyName
    ''' <summary>
    ''' Save-context rule: the record cannot be committed while no currency is chosen.
    ''' </summary>
    <RuleRequiredField("BankParameterDEV-CurrencyName", DefaultContexts.Save)> _
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue("CurrencyName", _CurrencyName, value)
        End Set
    End Property

    Private _Ref As String

    Private _Urgent As Boolean = False
    Public Property Urgent() As Boolean
        Get
            Return _Urgent
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Urgent", _Urgent, value)
        End Set
    End Property

    Private _DateExecution As Date
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property

    Private _BankInformation As BankInformation
    ''' <summary>
    ''' Both the required-field rule and the lookup filter apply here. Only BankInformation rows
    ''' whose LiquidAssests.CustomerFrom equals this record's CustomersFrom are offered. Changing
    ''' CustomersFrom later does not clear an already chosen value in the shown code.
    ''' </summary>
    <RuleRequiredField("BankParameterDEV-BankInformation", DefaultContexts.Save)> _
    <DataSourceCriteria("LiquidAssests.CustomerFrom='@This.CustomersFrom'")> _
    Public Property BankInformation() As BankInformation
        Get
            Return _BankInformation
        End Get
        Set(ByVal value As BankInformation)
            SetPropertyValue("BankInformation", _BankInformation, value)
        End Set
    End Property

    Private _FolderName As String
    ''' <summary>
    ''' Limits the persisted column to 255 characters.
    ''' </summary>
    <Size(255)> _
    Public Property FolderName() As String
        Get
            Return _FolderName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("FolderName", _FolderName, value)
        End Set
    End Property

    Private _TransferCount As Long
    Public Property TransferCount() As Long
        Get
            Return _TransferCount
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("TransferCount", _TransferCount, value)
        End Set
    End Property

    Private _TransferTotalHUF As Double
    Public Property TransferTotalHUF() As Double
        Get
            Return _TransferTotalHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("TransferTotalHUF", _TransferTotalHUF, value)
        End Set
    End Property

    Private _TransferTotalDEV As Double
    Public Property TransferTotalDEV() As Double
        Get
            Return _TransferTotalDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("TransferTotalDEV", _TransferTotalDEV, value)
        End Set
    End Property

    Private _CustomFileName As String
    Public Property CustomFileName() As String
        Get
            Return _CustomFileName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("CustomFileName", _CustomFileName, value)
        End Set
    End Property
    ''' <summary>
    ''' Each read builds a new collection that loads from this object's session, with no link to the
    ''' current record. It returns every PCIGroup whose PartnerType is 1 and whose BallanceHUF is
    ''' below zero.
    ''' </summary>
    Public ReadOnly Property PCIGroup() As XPCollection(Of PCIGroup)
        Get
            Return New XPCollection(Of PCIGroup)(Session, CriteriaOperator.Parse("PartnerType=1 and BallanceHUF<0"))
        End Get
    End Property
End Class

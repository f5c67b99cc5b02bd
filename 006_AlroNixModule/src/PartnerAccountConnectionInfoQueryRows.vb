' Holds one persistent result row of a partner account connection query, attached to its
' PartnerAccountConnectionInfoQueryHeader through an association. A row carries a row type, the
' partner and partner type, a document number, execution and payment dates, and HUF and DEV
' variants of Amount, AmountNetto, AmountVAT and Ballance, all stored as given with nothing
' computed here. A ForDelete flag, hidden from the UI, starts False on each new row.
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base

''' <summary>
''' Rows are removed physically and are hidden from navigation and from the New action, so they are
''' created only by code.
''' </summary>
<DeferredDeletion(False)>
<NavigationItem(False)>
<CreatableItem(False)>
<DefaultClassOptions>
Public Class PartnerAccountConnectionInfoQueryRows
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' AfterConstruction runs only for newly created objects, so rows loaded from the database keep
    ''' their stored ForDelete. The assignment agrees with the field initializer, which also gives
    ''' False.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ForDelete = False
    End Sub
    Private _PartnerAccountConnectionInfoQueryHeader As PartnerAccountConnectionInfoQueryHeader
    ''' <summary>
    ''' Many side of the header association. Assigning a header files the row under that header's
    ''' collection, and Nothing detaches it.
    ''' </summary>
    <Association("PartnerAccountConnectionInfoQueryHeader-PartnerAccountConnectionInfoQueryRows", GetType(PartnerAccountConnectionInfoQueryHeader))>
    Public Property PartnerAccountConnectionInfoQueryHeader() As PartnerAccountConnectionInfoQueryHeader
        Get
            Return _PartnerAccountConnectionInfoQueryHeader
        End Get
        Set(ByVal value As PartnerAccountConnectionInfoQueryHeader)
            SetPropertyValue(Of PartnerAccountConnectionInfoQueryHeader)("PartnerAccountConnectionInfoQueryHeader", _PartnerAccountConnectionInfoQueryHeader, value)
        End Set
    End Property
    ''' <summary>
    ''' RowType is stored as an enum value. This class does not tie it to which amount or date
    ''' fields are filled.
    ''' </summary>
    Private _RowType As ePACIQRows
    Public Property RowType() As ePACIQRows
        Get
            Return _RowType
        End Get
        Set(ByVal value As ePACIQRows)
            SetPropertyValue(Of ePACIQRows)("RowType", _RowType, value)
        End Set
    End Property
    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _Customers As Customers
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property
    ''' <summary>
    ''' PartnerType is stored independently of Customers, and no check here makes the two agree.
    ''' </summary>
    Private _PartnerType As ePartnerType
    Public Property PartnerType() As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(ByVal value As ePartnerType)
            SetPropertyValue(Of ePartnerType)("PartnerType", _PartnerType, value)
        End Set
    End Property
    Private _ConnectInfo As String
    Public Property ConnectInfo() As String
        Get
            Return _ConnectInfo
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ConnectInfo", _ConnectInfo, value)
        End Set
    End Property
    ''' <summary>
    ''' DocumentNumber is free text with no uniqueness or format rule, so several rows may carry the
    ''' same number.
    ''' </summary>
    Private _DocumentNumber As String
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property
    Private _CurrencyName As CurrencyName
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("CurrencyName", _CurrencyName, value)
        End Set
    End Property
    Private _DateExecution As Date
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(Of Date)("DateExecution", _DateExecution, value)
        End Set
    End Property
    ''' <summary>
    ''' DatePayment is stored independently of DateExecution. No rule here requires it to fall on or
    ''' after the execution date.
    ''' </summary>
    Private _DatePayment As Date
    Public Property DatePayment() As Date
        Get
            Return _DatePayment
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(Of Date)("DatePayment", _DatePayment, value)
        End Set
    End Property
    ''' <summary>
    ''' The amounts come in HUF and DEV pairs, stored as Double and set independently. None is
    ''' recalculated from the others: setting AmountNettoHUF to 100 and AmountVATHUF to 27 does not
    ''' make AmountHUF 127.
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
    Public Property AmountDEV() As Double
        Get
            Return _AmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountDEV", _AmountDEV, value)
        End Set
    End Property
    Private _AmountNettoHUF As Double
    Public Property AmountNettoHUF() As Double
        Get
            Return _AmountNettoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountNettoHUF", _AmountNettoHUF, value)
        End Set
    End Property
    Private _AmountNettoDEV As Double
    Public Property AmountNettoDEV() As Double
        Get
            Return _AmountNettoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountNettoDEV", _AmountNettoDEV, value)
        End Set
    End Property
    Private _AmountVATHUF As Double
    Public Property AmountVATHUF() As Double
        Get
            Return _AmountVATHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountVATHUF", _AmountVATHUF, value)
        End Set
    End Property
    Private _AmountVATDEV As Double
    Public Property AmountVATDEV() As Double
        Get
            Return _AmountVATDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountVATDEV", _AmountVATDEV, value)
        End Set
    End Property
    ''' <summary>
    ''' The balances are stored values, not running totals computed across the rows of a header.
    ''' </summary>
    Private _BallanceHUF As Double
    Public Property BallanceHUF() As Double
        Get
            Return _BallanceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceHUF", _BallanceHUF, value)
        End Set
    End Property
    Private _BallanceDEV As Double
    Public Property BallanceDEV() As Double
        Get
            Return _BallanceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceDEV", _BallanceDEV, value)
        End Set
    End Property
    Private _ForDelete As Boolean = False
    ''' <summary>
    ''' Browsable(False) hides the flag from the property grid and from generated views, so only
    ''' code changes it. The value is still persisted with the row.
    ''' </summary>
    <Browsable(False)>
    Public Property ForDelete() As Boolean
        Get
            Return _ForDelete
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("ForDelete", _ForDelete, value)
        End Set
    End Property
End Class

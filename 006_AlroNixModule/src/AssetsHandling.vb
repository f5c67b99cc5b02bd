' Persists one receivables-handling row that links a customer pair, an invoice and a queued
' e-mail, with balances, dates and flags. The controller actions pick rows by IsActive,
' NoAssetsHandling and QueueIndex. They recompute LateChargesBalanceHUF from the newest
' LateCharges record and sum BalanceHUF per Customers and CustomersFrom pair into one e-mail. They
' also move QueueIndex between 0 and 1 as rows enter or leave the e-mail queue. Every property
' writes through SetPropertyValue, so the session tracks edits until they are committed.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' Handling of a customer's assets (IT invoicing).
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
Public Class AssetsHandling
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Aggregated makes the AssetsHandlingPCI children part of this object, so they are deleted
    ''' with it. The association name must be spelled identically on the child's side for XPO to
    ''' pair the two ends.
    ''' </summary>
    <Association("AssetsHandlin-AssetsHandlingPCI"), Aggregated>
    Public ReadOnly Property AssetsHandlingPCI() As XPCollection(Of AssetsHandlingPCI)
        Get
            ' GetCollection loads the children lazily on first access, and the string must equal
            ' this property's name.
            Return GetCollection(Of AssetsHandlingPCI)("AssetsHandlingPCI")
        End Get
    End Property


    Public Property AmountDEV_Account() As Double
        Get
            Return _AmountDEV_Account
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountDEV_Account", _AmountDEV_Account, value)
        End Set
    End Property
    Private _AmountDEV_Account As Double


    Public Property AmountHUF_Account() As Double
        Get
            Return _AmountHUF_Account
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUF_Account", _AmountHUF_Account, value)
        End Set
    End Property
    Private _AmountHUF_Account As Double


    Public Property BalanceDEV() As Double
        Get
            Return _BalanceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BalanceDEV", _BalanceDEV, value)
        End Set
    End Property
    Private _BalanceDEV As Double


    ''' <summary>
    ''' Summed across all listed rows of the same Customers and CustomersFrom pair to give the {2}
    ''' amount in the e-mail body.
    ''' </summary>
    Public Property BalanceHUF() As Double
        Get
            Return _BalanceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BalanceHUF", _BalanceHUF, value)
        End Set
    End Property
    Private _BalanceHUF As Double


    ''' <summary>
    ''' The count-late-charges action flips this value late-bound, so the name and the Boolean type
    ''' must stay as they are.
    ''' </summary>
    Public Property CountLateCharges() As Boolean
        Get
            Return _CountLateCharges
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("CountLateCharges", _CountLateCharges, value)
        End Set
    End Property
    Private _CountLateCharges As Boolean


    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property
    Private _Customers As Customers


    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _CustomersFrom As CustomersFrom


    ''' <summary>
    ''' For rows not excluded from handling, this is the date up to which late charges are
    ''' calculated in the ungrouped recalculation.
    ''' </summary>
    Public Property DateClose() As DateTime
        Get
            Return _DateClose
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateClose", _DateClose, value)
        End Set
    End Property
    Private _DateClose As DateTime


    Public Property DateCreated() As DateTime
        Get
            Return _DateCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateCreated", _DateCreated, value)
        End Set
    End Property
    Private _DateCreated As DateTime


    Public Property DateExecution() As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateExecution", _DateExecution, value)
        End Set
    End Property
    Private _DateExecution As DateTime


    Public Property DatePayment() As DateTime
        Get
            Return _DatePayment
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DatePayment", _DatePayment, value)
        End Set
    End Property
    Private _DatePayment As DateTime


    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property
    Private _DocumentNumber As String


    ''' <summary>
    ''' Several rows of one Customers and CustomersFrom pair can point at the same queued e-mail.
    ''' Removing that e-mail clears this link on all of them.
    ''' </summary>
    Public Property EMailSendQueueRows() As EMailSendQueueRows
        Get
            Return _EMailSendQueueRows
        End Get
        Set(ByVal value As EMailSendQueueRows)
            SetPropertyValue(Of EMailSendQueueRows)("EMailSendQueueRows", _EMailSendQueueRows, value)
        End Set
    End Property
    Private _EMailSendQueueRows As EMailSendQueueRows


    Public Property InvoiceHeader() As InvoiceHeader
        Get
            Return _InvoiceHeader
        End Get
        Set(ByVal value As InvoiceHeader)
            SetPropertyValue(Of InvoiceHeader)("InvoiceHeader", _InvoiceHeader, value)
        End Set
    End Property
    Private _InvoiceHeader As InvoiceHeader


    Public Property IsActive() As Boolean
        Get
            Return _IsActive
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsActive", _IsActive, value)
        End Set
    End Property
    Private _IsActive As Boolean


    ''' <summary>
    ''' Zeroed before each recalculation, then set to the newest LateCharges balance rounded to
    ''' whole units. A row with no LateCharges record therefore ends at 0.
    ''' </summary>
    Public Property LateChargesBalanceHUF() As Double
        Get
            Return _LateChargesBalanceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("LateChargesBalanceHUF", _LateChargesBalanceHUF, value)
        End Set
    End Property
    Private _LateChargesBalanceHUF As Double


    ''' <summary>
    ''' True keeps the row out of the e-mail batch and out of the late-charge recalculation. The
    ''' group-change popup writes its value here and also into Customers.IsAssetsHandling.
    ''' </summary>
    Public Property NoAssetsHandling() As Boolean
        Get
            Return _NoAssetsHandling
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("NoAssetsHandling", _NoAssetsHandling, value)
        End Set
    End Property
    Private _NoAssetsHandling As Boolean


    ''' <summary>
    ''' 0 marks a row as eligible for the next e-mail batch. Building the batch sets it to 1 and
    ''' removing the e-mail resets it to 0, and each time the invoice status is looked up by the
    ''' same index.
    ''' </summary>
    Public Property QueueIndex() As Long
        Get
            Return _QueueIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("QueueIndex", _QueueIndex, value)
        End Set
    End Property
    Private _QueueIndex As Long
End Class

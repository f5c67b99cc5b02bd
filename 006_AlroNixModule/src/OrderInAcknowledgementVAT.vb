' Persistent XPO record carrying the totals for one VAT entry of an acknowledgement header, in two
' currencies marked HUF and DEV. Each row points back to its header through a named association
' and to a VAT object, and stores net, VAT and gross amounts as plain doubles. Nothing here
' derives one amount from another, so whoever fills the row must set all six values. Every setter
' goes through SetPropertyValue, so changes raise property-change notification and mark the object
' modified for the next commit.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports System
Imports DevExpress.Persistent.Validation

<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class OrderInAcknowledgementVAT
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _OrderInAcknowledgementHeader As OrderInAcknowledgementHeader
    ''' <summary>
    ''' The association name links this reference to the header's collection of VAT rows. Assigning
    ''' a header adds the row to that collection, and setting Nothing removes it.
    ''' </summary>
    <Association("OrderInAcknowledgementHeader-OrderInAcknowledgementVAT", GetType(OrderInAcknowledgementHeader))>
    Public Property OrderInAcknowledgementHeader() As OrderInAcknowledgementHeader
        Get
            Return _OrderInAcknowledgementHeader
        End Get
        Set(ByVal value As OrderInAcknowledgementHeader)
            SetPropertyValue("OrderInAcknowledgementHeader", _OrderInAcknowledgementHeader, value)
        End Set
    End Property
    Private _VAT As VAT
    Public Property VAT() As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue("VAT", _VAT, value)
        End Set
    End Property

    Private _AmountNettoHUF As Double
    ''' <summary>
    ''' Amounts are Double, so sums over many rows can carry binary rounding; for example, 0.1 + 0.2
    ''' gives 0.30000000000000004 rather than 0.3.
    ''' </summary>
    Public Property AmountNettoHUF() As Double
        Get
            Return _AmountNettoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountNettoHUF", _AmountNettoHUF, value)
        End Set
    End Property

    Private _AmountVATHUF As Double
    Public Property AmountVATHUF() As Double
        Get
            Return _AmountVATHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountVATHUF", _AmountVATHUF, value)
        End Set
    End Property

    Private _AmountBruttoHUF As Double
    Public Property AmountBruttoHUF() As Double
        Get
            Return _AmountBruttoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountBruttoHUF", _AmountBruttoHUF, value)
        End Set
    End Property

    Private _AmountNettoDEV As Double
    Public Property AmountNettoDEV() As Double
        Get
            Return _AmountNettoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountNettoDEV", _AmountNettoDEV, value)
        End Set
    End Property

    Private _AmountVATDEV As Double
    Public Property AmountVATDEV() As Double
        Get
            Return _AmountVATDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountVATDEV", _AmountVATDEV, value)
        End Set
    End Property

    Private _AmountBruttoDEV As Double
    Public Property AmountBruttoDEV() As Double
        Get
            Return _AmountBruttoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountBruttoDEV", _AmountBruttoDEV, value)
        End Set
    End Property

End Class

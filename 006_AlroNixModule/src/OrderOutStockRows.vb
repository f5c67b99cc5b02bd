' Describes one result line of a stock query, owned by an OrderOutStockHeader through a
' one-to-many association. Each line can point to a product, a StorageComputed record, two
' StorageOutCirculation records (_PrevYear and _CurrentYear) and two CustomersOrderPriority
' records, alongside a set of quantity figures. The class only stores these values. Nothing in it
' computes, validates or relates the quantities to each other, so whatever fills a row gives them
' their meaning.
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<NavigationItem(False), CreatableItem(False), DefaultClassOptions()>
Public Class OrderOutStockRows
    Inherits BaseObject
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
#Region "Audit"
    ''' <summary>
    ''' Setting this reference adds the row to the header's OrderOutStockRows collection, and
    ''' clearing it removes the row, because both sides share the association name
    ''' OrderOutStockHeader-OrderOutStockRows.
    ''' </summary>
    <DevExpress.Xpo.Association("OrderOutStockHeader-OrderOutStockRows", GetType(OrderOutStockHeader))>
    Public Property OrderOutStockHeader As OrderOutStockHeader
        Get
            Return _OrderOutStockHeader
        End Get
        Set(value As OrderOutStockHeader)
            SetPropertyValue("OrderOutStockHeader", _OrderOutStockHeader, value)
        End Set
    End Property

#End Region
    ''' <summary>
    ''' The backing field sits after its property. VB allows fields anywhere in the class, so this
    ''' order has no effect.
    ''' </summary>
    Dim _OrderOutStockHeader As OrderOutStockHeader
    Dim _Products As Products
    ''' <summary>
    ''' Products and StorageComputed are the two types the header's criterion can target. A row may
    ''' carry either or both, and nothing here requires one of them to be set.
    ''' </summary>
    Public Property Products As Products
        Get
            Return _Products
        End Get
        Set(value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property
    Dim _StorageComputed As StorageComputed
    Public Property StorageComputed As StorageComputed
        Get
            Return _StorageComputed
        End Get
        Set(value As StorageComputed)
            SetPropertyValue("StorageComputed", _StorageComputed, value)
        End Set
    End Property

    ''' <summary>
    ''' The two StorageOutCirculation references are independent, and setting one does not touch the
    ''' other.
    ''' </summary>
    Dim _StorageOutCirculation_PrevYear As StorageOutCirculation
    Public Property StorageOutCirculation_PrevYear As StorageOutCirculation
        Get
            Return _StorageOutCirculation_PrevYear
        End Get
        Set(value As StorageOutCirculation)
            SetPropertyValue("StorageOutCirculation_PrevYear", _StorageOutCirculation_PrevYear, value)
        End Set
    End Property

    Dim _StorageOutCirculation_CurrentYear As StorageOutCirculation
    Public Property StorageOutCirculation_CurrentYear As StorageOutCirculation
        Get
            Return _StorageOutCirculation_CurrentYear
        End Get
        Set(value As StorageOutCirculation)
            SetPropertyValue("StorageOutCirculation_CurrentYear", _StorageOutCirculation_CurrentYear, value)
        End Set
    End Property

    ''' <summary>
    ''' No check keeps QTT_Minimum at or below QTT_Maximum, and both accept any Double, including
    ''' negative values.
    ''' </summary>
    Dim _QTT_Minimum As Double
    Public Property QTT_Minimum As Double
        Get
            Return _QTT_Minimum
        End Get
        Set(value As Double)
            SetPropertyValue("QTT_Minimum", _QTT_Minimum, value)
        End Set
    End Property
    Dim _QTT_Maximum As Double
    Public Property QTT_Maximum As Double
        Get
            Return _QTT_Maximum
        End Get
        Set(value As Double)
            SetPropertyValue("QTT_Maximum", _QTT_Maximum, value)
        End Set
    End Property

    ''' <summary>
    ''' Quantities are stored as Double, so fractional amounts are kept as entered. On a new row
    ''' they start at 0.
    ''' </summary>
    Dim _QTT_Arrived As Double
    Public Property QTT_Arrived As Double
        Get
            Return _QTT_Arrived
        End Get
        Set(value As Double)
            SetPropertyValue("QTT_Arrived", _QTT_Arrived, value)
        End Set
    End Property
    Dim _QTT_OrderOut As Double
    Public Property QTT_OrderOut As Double
        Get
            Return _QTT_OrderOut
        End Get
        Set(value As Double)
            SetPropertyValue("QTT_OrderOut", _QTT_OrderOut, value)
        End Set
    End Property
    Dim _QTT_Offer As Double
    Public Property QTT_Offer As Double
        Get
            Return _QTT_Offer
        End Get
        Set(value As Double)
            SetPropertyValue("QTT_Offer", _QTT_Offer, value)
        End Set
    End Property
    Dim _QTT_Process As Double
    Public Property QTT_Process As Double
        Get
            Return _QTT_Process
        End Get
        Set(value As Double)
            SetPropertyValue("QTT_Process", _QTT_Process, value)
        End Set
    End Property
    ''' <summary>
    ''' QTT_Offer_Minimum and QTT_Offer_Maximum form a second range, separate from QTT_Minimum and
    ''' QTT_Maximum, and no ordering is enforced between them either.
    ''' </summary>
    Dim _QTT_Offer_Minimum As Double
    Public Property QTT_Offer_Minimum As Double
        Get
            Return _QTT_Offer_Minimum
        End Get
        Set(value As Double)
            SetPropertyValue("QTT_Offer_Minimum", _QTT_Offer_Minimum, value)
        End Set
    End Property
    Dim _QTT_Offer_Maximum As Double
    Public Property QTT_Offer_Maximum As Double
        Get
            Return _QTT_Offer_Maximum
        End Get
        Set(value As Double)
            SetPropertyValue("QTT_Offer_Maximum", _QTT_Offer_Maximum, value)
        End Set
    End Property


    ''' <summary>
    ''' Two priority references of the same type are kept side by side, and the class gives neither
    ''' precedence over the other.
    ''' </summary>
    Dim _CustomersOrderPriority1 As CustomersOrderPriority
    Public Property CustomersOrderPriority1 As CustomersOrderPriority
        Get
            Return _CustomersOrderPriority1
        End Get
        Set(value As CustomersOrderPriority)
            SetPropertyValue("CustomersOrderPriority1", _CustomersOrderPriority1, value)
        End Set
    End Property

    Dim _CustomersOrderPriority2 As CustomersOrderPriority
    Public Property CustomersOrderPriority2 As CustomersOrderPriority
        Get
            Return _CustomersOrderPriority2
        End Get
        Set(value As CustomersOrderPriority)
            SetPropertyValue("CustomersOrderPriority2", _CustomersOrderPriority2, value)
        End Set
    End Property
End Class

' Defines a persistent VAT summary line attached to one outgoing offer header. Each record names a
' VAT entry and stores net, VAT and gross amounts, once in HUF and once in DEV. All six amounts
' are independent Double fields set through SetPropertyValue. The class does not check that net
' plus VAT equals gross.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' No DeferredDeletion(False) is given here, unlike the cost rows, so BaseObject's soft delete
''' applies. Deleted VAT rows stay in the table marked as deleted.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class OfferOutVATRows
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' Runs only for new objects. It sets no defaults, so all amounts start at 0.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    '************************************************************************************************************************************************************************************
    '************************************************************************************************************************************************************************************
    '******************************************************************************   SÉMA PARAMÉTEREI   ********************************************************************************
    '************************************************************************************************************************************************************************************
    '************************************************************************************************************************************************************************************

    <Association("OfferOutHeader-OfferOutVATRows", GetType(OfferOutHeader))> _
    Public Property OfferOutHeader() As OfferOutHeader
        Get
            Return _OfferOutHeader
        End Get
        Set(ByVal value As OfferOutHeader)
            ' The association name "OfferOutHeader-OfferOutVATRows" must match the header's
            ' collection end for XPO to keep both sides synchronised.
            SetPropertyValue("OfferOutHeader", _OfferOutHeader, value)
        End Set
    End Property
    Dim _OfferOutHeader As OfferOutHeader

    Public Property VAT As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            ' Plain reference to a VAT record. It may be null, and nothing here requires it to be
            ' set.
            SetPropertyValue("VAT", _VAT, value)
        End Set
    End Property
    Dim _VAT As VAT

    ''' <summary>
    ''' The HUF amounts and the DEV amounts further down are separate fields. Changing one set does
    ''' not convert or update the other.
    ''' </summary>
    Public Property AmountNettoHUF As Double
        Get
            Return _AmountNettoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountNettoHUF", _AmountNettoHUF, value)
        End Set
    End Property
    Dim _AmountNettoHUF As Double

    Public Property AmountVATHUF As Double
        Get
            Return _AmountVATHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountVATHUF", _AmountVATHUF, value)
        End Set
    End Property
    Dim _AmountVATHUF As Double

    Public Property AmountBruttoHUF As Double
        Get
            Return _AmountBruttoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountBruttoHUF", _AmountBruttoHUF, value)
        End Set
    End Property
    Dim _AmountBruttoHUF As Double

    Public Property AmountNettoDEV As Double
        Get
            Return _AmountNettoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountNettoDEV", _AmountNettoDEV, value)
        End Set
    End Property
    Dim _AmountNettoDEV As Double

    Public Property AmountVATDEV As Double
        Get
            Return _AmountVATDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountVATDEV", _AmountVATDEV, value)
        End Set
    End Property
    Dim _AmountVATDEV As Double

    Public Property AmountBruttoDEV As Double
        Get
            Return _AmountBruttoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountBruttoDEV", _AmountBruttoDEV, value)
        End Set
    End Property
    Dim _AmountBruttoDEV As Double
End Class

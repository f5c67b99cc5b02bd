' Defines a persistent cost line that belongs to one outgoing offer header and can also point at a
' single offer row. Each record stores two text grouping keys, a row index, a name and
' description, and a quantity with its unit. It also holds four "Out" price values, four "In"
' price values and three difference values, split between HUF and DEV variants. Every property is
' a plain stored value written through SetPropertyValue, and nothing in the class computes or
' checks one value from another. Any totals or differences therefore hold whatever the code that
' fills the row assigned.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model.DomainLogics

''' <summary>
''' NavigationItem(False) and CreatableItem(False) keep the type out of the navigation and New menus
''' that DefaultClassOptions would otherwise enable, so rows are only created in code or through the
''' header. DeferredDeletion(False) turns off BaseObject's soft delete, so deleting a row removes
''' its database record instead of marking it.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False), DeferredDeletion(False)>
Public Class OfferOutCostRows
    Inherits BaseObject

    ''' <summary>
    ''' XPO needs this session constructor both to load existing rows and to create new ones inside
    ''' a given session or unit of work.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' XPO calls this only for newly created objects, not when loading them. Defaults placed here
    ''' would not overwrite stored values.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub


    '************************************************************************************************************************************************************************************
    '************************************************************************************************************************************************************************************
    '******************************************************************************   SÉMA PARAMÉTEREI   ********************************************************************************
    '************************************************************************************************************************************************************************************
    '************************************************************************************************************************************************************************************

    <Association("OfferOutCostRows", GetType(OfferOutHeader))> _
    Public Property OfferOutHeader() As OfferOutHeader
        Get
            Return _OfferOutHeader
        End Get
        Set(ByVal value As OfferOutHeader)
            ' Because the reference carries a named Association, XPO keeps the header's matching
            ' collection in step when this value changes. The association name must match the one
            ' on the header's collection end.
            SetPropertyValue("OfferOutHeader", _OfferOutHeader, value)
        End Set
    End Property
    ''' <summary>
    ''' Backing field for the header reference. It is null until the row is attached to a header.
    ''' </summary>
    Dim _OfferOutHeader As OfferOutHeader

    Public Property OfferOutRows() As OfferOutRows
        Get
            Return _OfferOutRows
        End Get
        Set(ByVal value As OfferOutRows)
            ' This reference has no Association attribute. XPO stores it as a foreign key with no
            ' paired collection on the offer row, so an offer row cannot list its cost rows
            ' through this link.
            SetPropertyValue("OfferOutRows", _OfferOutRows, value)
        End Set
    End Property
    Dim _OfferOutRows As OfferOutRows


    ''' <summary>
    ''' Free-text grouping key with no Size attribute, so XPO gives the column its default string
    ''' length.
    ''' </summary>
    Public Property RowGroup1 As String
        Get
            Return _RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RowGroup1", _RowGroup1, value)
        End Set
    End Property
    Dim _RowGroup1 As String

    Public Property RowGroup2 As String
        Get
            Return _RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RowGroup2", _RowGroup2, value)
        End Set
    End Property
    Dim _RowGroup2 As String

    ''' <summary>
    ''' Stored as entered. Nothing here keeps indexes unique or consecutive within a header.
    ''' </summary>
    Public Property RowIndex As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("RowIndex", _RowIndex, value)
        End Set
    End Property
    Dim _RowIndex As Long

    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    Dim _ShortName As String

    ''' <summary>
    ''' Without a Size attribute, longer descriptions do not fit XPO's default column length. Add
    ''' Size or SizeAttribute.Unlimited before storing long text.
    ''' </summary>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property
    Dim _Description As String

    ''' <summary>
    ''' Quantity is a Double, so fractional amounts are allowed. Zero and negative values are not
    ''' rejected.
    ''' </summary>
    Public Property QTT As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT", _QTT, value)
        End Set
    End Property
    Dim _QTT As Double

    Public Property Units As Units
        Get
            Return _Units
        End Get
        Set(ByVal value As Units)
            SetPropertyValue("Units", _Units, value)
        End Set
    End Property
    Dim _Units As Units

    ''' <summary>
    ''' The four "Out" values are independent fields. For example, setting QTT to 2 and
    ''' FinalPriceHUF_Out to 100 leaves SumPriceHUF_Out unchanged until other code assigns it.
    ''' </summary>
    Public Property FinalPriceHUF_Out As Double
        Get
            Return _FinalPriceHUF_Out
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("FinalPriceHUF_Out", _FinalPriceHUF_Out, value)
        End Set
    End Property
    Dim _FinalPriceHUF_Out As Double

    Public Property FinalPriceDEV_Out As Double
        Get
            Return _FinalPriceDEV_Out
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("FinalPriceDEV_Out", _FinalPriceDEV_Out, value)
        End Set
    End Property
    Dim _FinalPriceDEV_Out As Double

    Public Property SumPriceHUF_Out As Double
        Get
            Return _SumPriceHUF_Out
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumPriceHUF_Out", _SumPriceHUF_Out, value)
        End Set
    End Property
    Dim _SumPriceHUF_Out As Double

    Public Property SumPriceDEV_Out As Double
        Get
            Return _SumPriceDEV_Out
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumPriceDEV_Out", _SumPriceDEV_Out, value)
        End Set
    End Property
    Dim _SumPriceDEV_Out As Double


    ''' <summary>
    ''' The "In" values mirror the "Out" ones and, like them, are never derived from each other
    ''' here.
    ''' </summary>
    Public Property FinalPriceHUF_In As Double
        Get
            Return _FinalPriceHUF_In
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("FinalPriceHUF_In", _FinalPriceHUF_In, value)
        End Set
    End Property
    Dim _FinalPriceHUF_In As Double

    Public Property FinalPriceDEV_In As Double
        Get
            Return _FinalPriceDEV_In
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("FinalPriceDEV_In", _FinalPriceDEV_In, value)
        End Set
    End Property
    Dim _FinalPriceDEV_In As Double

    Public Property SumPriceHUF_In As Double
        Get
            Return _SumPriceHUF_In
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumPriceHUF_In", _SumPriceHUF_In, value)
        End Set
    End Property
    Dim _SumPriceHUF_In As Double

    Public Property SumPriceDEV_In As Double
        Get
            Return _SumPriceDEV_In
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumPriceDEV_In", _SumPriceDEV_In, value)
        End Set
    End Property
    Dim _SumPriceDEV_In As Double


    ''' <summary>
    ''' The difference fields are stored, not calculated, so they can disagree with the In and Out
    ''' values if one side changes without the other being reassigned.
    ''' </summary>
    Public Property DifferentPercent As Double
        Get
            Return _DifferentPercent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("DifferentPercent", _DifferentPercent, value)
        End Set
    End Property
    Dim _DifferentPercent As Double

    Public Property DifferentHUF As Double
        Get
            Return _DifferentHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("DifferentHUF", _DifferentHUF, value)
        End Set
    End Property
    Dim _DifferentHUF As Double

    Public Property DifferentDEV As Double
        Get
            Return _DifferentDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("DifferentDEV", _DifferentDEV, value)
        End Set
    End Property
    Dim _DifferentDEV As Double


End Class

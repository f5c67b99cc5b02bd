' Persistent detail line of an Intrastat header, holding the goods classification, transaction,
' shipping, country and quantity data for one entry. It joins its header through a named two-way
' association. The class never assigns RowIndex, so the code that creates rows must set it. All
' setters go through SetPropertyValue so XPO tracks changes before saving.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class IntrastatRows
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _IntrastatHeader As IntrastatHeader
    ''' <summary>
    ''' The association name must match the one on the header's collection for XPO to pair the two
    ''' sides; setting this reference links the row to that header.
    ''' </summary>
    <Association("IntrastatHeader - IntrastatRows", GetType(IntrastatHeader))> _
    Public Property IntrastatHeader() As IntrastatHeader
        Get
            Return _IntrastatHeader
        End Get
        Set(ByVal value As IntrastatHeader)
            SetPropertyValue("IntrastatHeader", _IntrastatHeader, value)
        End Set
    End Property

    ''' <summary>
    ''' A Long whole number; nothing in this class keeps it unique or consecutive within a header.
    ''' </summary>
    Private _RowIndex As Long
    Public Property RowIndex() As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("RowIndex", _RowIndex, value)
        End Set
    End Property

    Private _CustomsTariffs As CustomsTariffs
    Public Property CustomsTariffs() As CustomsTariffs
        Get
            Return _CustomsTariffs
        End Get
        Set(ByVal value As CustomsTariffs)
            SetPropertyValue("CustomsTariffs", _CustomsTariffs, value)
        End Set
    End Property

    ''' <summary>
    ''' Kept as free text, with no format or length check in this class.
    ''' </summary>
    Private _ITransactionNumber As String
    Public Property ITransactionNumber() As String
        Get
            Return _ITransactionNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ITransactionNumber", _ITransactionNumber, value)
        End Set
    End Property

    Private _ShipmentOption As ShipmentOption
    Public Property ShipmentOption() As ShipmentOption
        Get
            Return _ShipmentOption
        End Get
        Set(ByVal value As ShipmentOption)
            SetPropertyValue("ShipmentOption", _ShipmentOption, value)
        End Set
    End Property

    Private _ShipingCode As String
    Public Property ShipingCode() As String
        Get
            Return _ShipingCode
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShipingCode", _ShipingCode, value)
        End Set
    End Property

    ''' <summary>
    ''' The sender country and the origin country are two separate references, so each can point to
    ''' a different country.
    ''' </summary>
    Private _CountrySender As Country
    Public Property CountrySender() As Country
        Get
            Return _CountrySender
        End Get
        Set(ByVal value As Country)
            SetPropertyValue("CountrySender", _CountrySender, value)
        End Set
    End Property

    Private _CountryFrom As Country
    Public Property CountryFrom() As Country
        Get
            Return _CountryFrom
        End Get
        Set(ByVal value As Country)
            SetPropertyValue("CountryFrom", _CountryFrom, value)
        End Set
    End Property

    ''' <summary>
    ''' Weight and Area are stored as given, with no unit conversion or rounding applied here.
    ''' </summary>
    Private _Weight As Double
    Public Property Weight() As Double
        Get
            Return _Weight
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Weight", _Weight, value)
        End Set
    End Property

    Private _Area As Double
    Public Property Area() As Double
        Get
            Return _Area
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Area", _Area, value)
        End Set
    End Property

    ''' <summary>
    ''' The amount exists only in HUF, since the row has no currency field.
    ''' </summary>
    Private _AmountHUF As Double
    Public Property AmountHUF() As Double
        Get
            Return _AmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountHUF", _AmountHUF, value)
        End Set
    End Property

End Class

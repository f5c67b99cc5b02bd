' Holds the options for a bulk product change as one in-memory object: every property is
' NonPersistent, so the values live only in this instance and are lost with it. AfterConstruction
' preselects the HUF currency, and the CurrencyName setter then reloads CurrencyRate from stored
' CurrencyRate records, so choosing a currency is the only step that runs any logic. Every other
' member only stores what it is given, and most of the value members are paired by name with an
' Is... Boolean that starts False. The code here never links a flag to its value, so whatever
' reads this object decides how each pair is used.
Imports System
Imports System.Drawing
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Utils
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Filtering
Imports DevExpress.Persistent.Validation.ValidationResult
Imports DevExpress.ExpressApp.CloneObject
Imports AlroNix
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports System.ServiceModel

''' <summary>
''' NavigationItem(False) and CreatableItem(False) keep the class out of the navigation and the New
''' menu, so an instance comes only from code that creates it with a Session, and AfterConstruction
''' then runs.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class ModifyProductsParameters
    Inherits BaseObject
    ''' <summary>
    ''' The object belongs to the Session passed in here, and the setters below query that same
    ''' Session for currencies and rates.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' AfterConstruction runs for newly created objects, not for ones loaded from the store, so
        ' the HUF default is applied once, at creation. FindObject returns Nothing when no
        ' CurrencyName has ShortName 'HUF'. Either way the setter leaves CurrencyRate at 0, since
        ' both HUF and Nothing skip the rate lookup.
        Me.CurrencyName = Session.FindObject(Of CurrencyName)(XpoObjectInCriteriaProcessingHelper.ParseCriteria(Session, "ShortName='HUF'"))
    End Sub

#Region "Parameters"
    ''' <summary>
    ''' Backing field for CurrencyRate. Inside the CurrencyName setter a local of the same name
    ''' hides it, so rates are written there through Me.CurrencyRate.
    ''' </summary>
    Private _CurrencyRate As Double
    Private _CurrencyName As CurrencyName

    ''' <summary>
    ''' ImmediatePostData makes the editor commit a currency choice as soon as it changes, so the
    ''' setter below refreshes CurrencyRate while the view is still open.
    ''' </summary>
    <NonPersistent()> _
    <ImmediatePostData(True)> _
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            ' SetPropertyValue stores the new currency and raises its change notification first.
            ' The rate reset and lookup run after it, so CurrencyRate is recomputed for the
            ' currency just set.
            SetPropertyValue("CurrencyName", _CurrencyName, value)
            ' The lookup runs only for edits, not while the session loads or saves objects,
            ' and never for HUF or Nothing. On an edit CurrencyRate is first set to 0, so it
            ' stays 0 when no lookup runs or no rate is found.
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then Me.CurrencyRate = 0
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading AndAlso value IsNot Nothing AndAlso value.ShortName <> "HUF" Then
                ' This local of type CurrencyRate hides the Double field _CurrencyRate for the
                ' rest of the block, so _CurrencyRate here means the found record, not the stored
                ' rate.
                Dim _CurrencyRate As CurrencyRate
                ' Looks for a record flagged IsMNB for this currency whose DateValid falls on the
                ' date part of GeneralFunction.GetSQLTime(Session). GetDate drops the time of day
                ' on the stored side and .Date drops it on the other, so a DateValid at any hour
                ' of that day matches. FindObject returns one match or Nothing, and this criteria
                ' sets no order among several matches.
                _CurrencyRate = Session.FindObject(Of CurrencyRate)(XpoObjectInCriteriaProcessingHelper.ParseCriteria(Session, "IsMNB=? AND GetDate(DateValid)=? AND CurrencyName=?", True, GeneralFunction.GetSQLTime(Session).Date, value))
                ' Falls back one day only. Example: with no rate for today, yesterday's is
                ' used. A rate from two days back is never reached, and CurrencyRate then
                ' stays 0.
                If _CurrencyRate Is Nothing Then
                    _CurrencyRate = Session.FindObject(Of CurrencyRate)(XpoObjectInCriteriaProcessingHelper.ParseCriteria(Session, "IsMNB=? AND GetDate(DateValid)=? AND CurrencyName=?", True, GeneralFunction.GetSQLTime(Session).Date.AddDays(-1), value))
                    ' Only RateAverage is copied. For example, a record with RateAverage 390.5
                    ' sets CurrencyRate to 390.5.
                    If _CurrencyRate IsNot Nothing Then Me.CurrencyRate = _CurrencyRate.RateAverage
                Else
                    If _CurrencyRate IsNot Nothing Then Me.CurrencyRate = _CurrencyRate.RateAverage
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' CurrencyRate can also be written directly. A value entered here is replaced by 0 or a
    ''' looked-up rate the next time CurrencyName changes outside loading and saving.
    ''' </summary>
    <NonPersistent()> _
    Public Property CurrencyRate() As Double
        Get
            Return _CurrencyRate
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CurrencyRate", _CurrencyRate, value)
        End Set
    End Property

    ''' <summary>
    ''' ProductType and IsProductType go through SetPropertyValue and so raise change notifications.
    ''' The members from Parameter_01 on assign their fields directly and raise none, so a bound
    ''' editor does not refresh when code changes them. An unset ProductType holds the enum's zero
    ''' value.
    ''' </summary>
    <NonPersistent()> _
    Public Property ProductType() As eProductType
        Get
            Return _ProductType
        End Get
        Set(ByVal value As eProductType)
            SetPropertyValue("ProductType", _ProductType, value)
        End Set
    End Property
    Dim _ProductType As eProductType

    <NonPersistent()> _
    Public Property IsProductType() As Boolean
        Get
            Return _IsProductType
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsProductType", _IsProductType, value)
        End Set
    End Property
    Dim _IsProductType As Boolean = False

    ''' <summary>
    ''' Parameter_01 to Parameter_10 are ten free-text slots, each starting as Nothing. Nothing in
    ''' this class gives them a meaning or checks their content.
    ''' </summary>
    <NonPersistent()> _
    Public Property Parameter_01() As [String]
        Get
            Return _Parameter_01
        End Get
        Set(ByVal value As [String])
            _Parameter_01 = value
        End Set
    End Property
    Private _Parameter_01 As [String]

    <NonPersistent()> _
    Public Property Parameter_02() As [String]
        Get
            Return _Parameter_02
        End Get
        Set(ByVal value As [String])
            _Parameter_02 = value
        End Set
    End Property
    Private _Parameter_02 As [String]

    <NonPersistent()> _
    Public Property Parameter_03() As [String]
        Get
            Return _Parameter_03
        End Get
        Set(ByVal value As [String])
            _Parameter_03 = value
        End Set
    End Property
    Private _Parameter_03 As [String]

    <NonPersistent()> _
    Public Property Parameter_04() As [String]
        Get
            Return _Parameter_04
        End Get
        Set(ByVal value As [String])
            _Parameter_04 = value
        End Set
    End Property
    Private _Parameter_04 As [String]

    <NonPersistent()> _
    Public Property Parameter_05() As [String]
        Get
            Return _Parameter_05
        End Get
        Set(ByVal value As [String])
            _Parameter_05 = value
        End Set
    End Property
    Private _Parameter_05 As [String]

    <NonPersistent()> _
    Public Property Parameter_06() As [String]
        Get
            Return _Parameter_06
        End Get
        Set(ByVal value As [String])
            _Parameter_06 = value
        End Set
    End Property
    Private _Parameter_06 As [String]

    <NonPersistent()> _
    Public Property Parameter_07() As [String]
        Get
            Return _Parameter_07
        End Get
        Set(ByVal value As [String])
            _Parameter_07 = value
        End Set
    End Property
    Private _Parameter_07 As [String]

    <NonPersistent()> _
    Public Property Parameter_08() As [String]
        Get
            Return _Parameter_08
        End Get
        Set(ByVal value As [String])
            _Parameter_08 = value
        End Set
    End Property
    Private _Parameter_08 As [String]

    <NonPersistent()> _
    Public Property Parameter_09() As [String]
        Get
            Return _Parameter_09
        End Get
        Set(ByVal value As [String])
            _Parameter_09 = value
        End Set
    End Property
    Private _Parameter_09 As [String]

    <NonPersistent()> _
    Public Property Parameter_10() As [String]
        Get
            Return _Parameter_10
        End Get
        Set(ByVal value As [String])
            _Parameter_10 = value
        End Set
    End Property
    Private _Parameter_10 As [String]

    ''' <summary>
    ''' IsParameter_01 to IsParameter_10 match Parameter_01 to Parameter_10 by number and start
    ''' False. Setting a flag leaves its text untouched, and the reverse holds as well.
    ''' </summary>
    <NonPersistent()> _
    Public Property IsParameter_01() As Boolean
        Get
            Return _IsParameter_01
        End Get
        Set(ByVal value As Boolean)
            _IsParameter_01 = value
        End Set
    End Property
    Private _IsParameter_01 As Boolean = False

    <NonPersistent()> _
    Public Property IsParameter_02() As Boolean
        Get
            Return _IsParameter_02
        End Get
        Set(ByVal value As Boolean)
            _IsParameter_02 = value
        End Set
    End Property
    Private _IsParameter_02 As Boolean = False

    <NonPersistent()> _
    Public Property IsParameter_03() As Boolean
        Get
            Return _IsParameter_03
        End Get
        Set(ByVal value As Boolean)
            _IsParameter_03 = value
        End Set
    End Property
    Private _IsParameter_03 As Boolean = False

    <NonPersistent()> _
    Public Property IsParameter_04() As Boolean
        Get
            Return _IsParameter_04
        End Get
        Set(ByVal value As Boolean)
            _IsParameter_04 = value
        End Set
    End Property
    Private _IsParameter_04 As Boolean = False

    <NonPersistent()> _
    Public Property IsParameter_05() As Boolean
        Get
            Return _IsParameter_05
        End Get
        Set(ByVal value As Boolean)
            _IsParameter_05 = value
        End Set
    End Property
    Private _IsParameter_05 As Boolean = False

    <NonPersistent()> _
    Public Property IsParameter_06() As Boolean
        Get
            Return _IsParameter_06
        End Get
        Set(ByVal value As Boolean)
            _IsParameter_06 = value
        End Set
    End Property
    Private _IsParameter_06 As Boolean = False

    <NonPersistent()> _
    Public Property IsParameter_07() As Boolean
        Get
            Return _IsParameter_07
        End Get
        Set(ByVal value As Boolean)
            _IsParameter_07 = value
        End Set
    End Property
    Private _IsParameter_07 As Boolean = False

    <NonPersistent()> _
    Public Property IsParameter_08() As Boolean
        Get
            Return _IsParameter_08
        End Get
        Set(ByVal value As Boolean)
            _IsParameter_08 = value
        End Set
    End Property
    Private _IsParameter_08 As Boolean = False

    <NonPersistent()> _
    Public Property IsParameter_09() As Boolean
        Get
            Return _IsParameter_09
        End Get
        Set(ByVal value As Boolean)
            _IsParameter_09 = value
        End Set
    End Property
    Private _IsParameter_09 As Boolean = False

    <NonPersistent()> _
    Public Property IsParameter_10() As Boolean
        Get
            Return _IsParameter_10
        End Get
        Set(ByVal value As Boolean)
            _IsParameter_10 = value
        End Set
    End Property
    Private _IsParameter_10 As Boolean = False

    ''' <summary>
    ''' The flags from here to IsCustomersOrder3 pair by name with reference properties further
    ''' down, for example IsCustomsTariffs with CustomsTariffs.
    ''' </summary>
    <NonPersistent()> _
    Public Property IsCurrencyName() As Boolean
        Get
            Return _IsCurrencyName
        End Get
        Set(ByVal value As Boolean)
            _IsCurrencyName = value
        End Set
    End Property
    Private _IsCurrencyName As Boolean = False

    <NonPersistent()> _
    Public Property IsCustomsTariffs() As Boolean
        Get
            Return _IsCustomsTariffs
        End Get
        Set(ByVal value As Boolean)
            _IsCustomsTariffs = value
        End Set
    End Property
    Private _IsCustomsTariffs As Boolean = False

    <NonPersistent()> _
    Public Property IsCountryFrom() As Boolean
        Get
            Return _IsCountryFrom
        End Get
        Set(ByVal value As Boolean)
            _IsCountryFrom = value
        End Set
    End Property
    Private _IsCountryFrom As Boolean = False

    <NonPersistent()> _
    Public Property IsCustomersOrder1() As Boolean
        Get
            Return _IsCustomersOrder1
        End Get
        Set(ByVal value As Boolean)
            _IsCustomersOrder1 = value
        End Set
    End Property
    Private _IsCustomersOrder1 As Boolean = False

    <NonPersistent()> _
    Public Property IsCustomersOrder2() As Boolean
        Get
            Return _IsCustomersOrder2
        End Get
        Set(ByVal value As Boolean)
            _IsCustomersOrder2 = value
        End Set
    End Property
    Private _IsCustomersOrder2 As Boolean = False

    <NonPersistent()> _
    Public Property IsCustomersOrder3() As Boolean
        Get
            Return _IsCustomersOrder3
        End Get
        Set(ByVal value As Boolean)
            _IsCustomersOrder3 = value
        End Set
    End Property
    Private _IsCustomersOrder3 As Boolean = False

    ''' <summary>
    ''' ProductsGroups has no matching flag, unlike the reference properties after it, and it is
    ''' Nothing until set.
    ''' </summary>
    <NonPersistent()> _
    Public Property ProductsGroups() As ProductsGroups
        Get
            Return _ProductsGroups
        End Get
        Set(ByVal value As ProductsGroups)
            _ProductsGroups = value
        End Set
    End Property
    Private _ProductsGroups As ProductsGroups

    <NonPersistent()> _
    Public Property IsUnits() As Boolean
        Get
            Return _IsUnits
        End Get
        Set(ByVal value As Boolean)
            _IsUnits = value
        End Set
    End Property
    Private _IsUnits As Boolean = False

    <NonPersistent()> _
      Public Property IsVAT() As Boolean
        Get
            Return _IsVAT
        End Get
        Set(ByVal value As Boolean)
            _IsVAT = value
        End Set
    End Property
    Private _IsVAT As Boolean = False

    ''' <summary>
    ''' The three order slots are independent references. The same CustomersOrder may be placed in
    ''' more than one of them, because nothing here compares them.
    ''' </summary>
    <NonPersistent()> _
 Public Property CustomersOrder1() As CustomersOrder
        Get
            Return _CustomersOrder1
        End Get
        Set(ByVal value As CustomersOrder)
            _CustomersOrder1 = value
        End Set
    End Property
    Private _CustomersOrder1 As CustomersOrder

    <NonPersistent()> _
    Public Property CustomersOrder2() As CustomersOrder
        Get
            Return _CustomersOrder2
        End Get
        Set(ByVal value As CustomersOrder)
            _CustomersOrder2 = value
        End Set
    End Property
    Private _CustomersOrder2 As CustomersOrder

    <NonPersistent()> _
    Public Property CustomersOrder3() As CustomersOrder
        Get
            Return _CustomersOrder3
        End Get
        Set(ByVal value As CustomersOrder)
            _CustomersOrder3 = value
        End Set
    End Property
    Private _CustomersOrder3 As CustomersOrder

    <NonPersistent()> _
    Public Property Units() As Units
        Get
            Return _Units
        End Get
        Set(ByVal value As Units)
            _Units = value
        End Set
    End Property
    Private _Units As Units

    <NonPersistent()> _
    Public Property VAT() As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            _VAT = value
        End Set
    End Property
    Private _VAT As VAT

    <NonPersistent()> _
    Public Property CustomsTariffs() As CustomsTariffs
        Get
            Return _CustomsTariffs
        End Get
        Set(ByVal value As CustomsTariffs)
            _CustomsTariffs = value
        End Set
    End Property
    Private _CustomsTariffs As CustomsTariffs

    <NonPersistent()> _
    Public Property CountryFrom() As Country
        Get
            Return _CountryFrom
        End Get
        Set(ByVal value As Country)
            _CountryFrom = value
        End Set
    End Property
    Private _CountryFrom As Country

    ''' <summary>
    ''' IsListPriceHUF and IsListPriceDEV are separate flags, so both may be True at once. No code
    ''' here makes them exclusive.
    ''' </summary>
    <NonPersistent()> _
    Public Property IsListPriceHUF() As Boolean
        Get
            Return _IsListPriceHUF
        End Get
        Set(ByVal value As Boolean)
            _IsListPriceHUF = value
        End Set
    End Property
    Private _IsListPriceHUF As Boolean = False

    <NonPersistent()> _
    Public Property IsListPriceDEV() As Boolean
        Get
            Return _IsListPriceDEV
        End Get
        Set(ByVal value As Boolean)
            _IsListPriceDEV = value
        End Set
    End Property
    Private _IsListPriceDEV As Boolean = False

    ''' <summary>
    ''' ListPricePercent starts at 0 and has no range check, so negative or very large values are
    ''' kept exactly as given.
    ''' </summary>
    <NonPersistent()> _
    Public Property ListPricePercent() As Double
        Get
            Return _ListPricePercent
        End Get
        Set(ByVal value As Double)
            _ListPricePercent = value
        End Set
    End Property
    Private _ListPricePercent As Double = 0

    <NonPersistent()> _
    Public Property IsListPriceRegenerate() As Boolean
        Get
            Return _IsListPriceRegenerate
        End Get
        Set(ByVal value As Boolean)
            _IsListPriceRegenerate = value
        End Set
    End Property
    Private _IsListPriceRegenerate As Boolean = False

    <NonPersistent()> _
    Public Property PriceMode() As ePriceMode
        Get
            Return _PriceMode
        End Get
        Set(ByVal value As ePriceMode)
            _PriceMode = value
        End Set
    End Property
    ''' <summary>
    ''' PriceMode starts as eDEVToHUF rather than the enum's zero value, so a new parameter object
    ''' carries this mode unless it is changed.
    ''' </summary>
    Private _PriceMode As ePriceMode = ePriceMode.eDEVToHUF

    ''' <summary>
    ''' This attribute has no line-continuation underscore. Implicit line continuation still
    ''' attaches it to the property that follows.
    ''' </summary>
    <NonPersistent()>
    Public Property IsProducer() As Boolean
        Get
            Return _IsProducer
        End Get
        Set(ByVal value As Boolean)
            _IsProducer = value
        End Set
    End Property
    Private _IsProducer As Boolean = False

    ''' <summary>
    ''' Producer holds a Customers record, and nothing here restricts which customer may be chosen.
    ''' </summary>
    <NonPersistent()> _
    Public Property Producer() As Customers
        Get
            Return _Producer
        End Get
        Set(ByVal value As Customers)
            _Producer = value
        End Set
    End Property
    Private _Producer As Customers

    <NonPersistent()> _
    Public Property IsDecimalIn() As Boolean
        Get
            Return _IsDecimalIn
        End Get
        Set(ByVal value As Boolean)
            _IsDecimalIn = value
        End Set
    End Property
    ''' <summary>
    ''' _IsDecimalIn and _IsDecimalOut have no initializer but still start False, the Boolean
    ''' default.
    ''' </summary>
    Private _IsDecimalIn As Boolean

    <NonPersistent()> _
    Public Property IsDecimalOut() As Boolean
        Get
            Return _IsDecimalOut
        End Get
        Set(ByVal value As Boolean)
            _IsDecimalOut = value
        End Set
    End Property
    Private _IsDecimalOut As Boolean

    <NonPersistent()> _
    Public Property DecimalIn() As Double
        Get
            Return _DecimalIn
        End Get
        Set(ByVal value As Double)
            _DecimalIn = value
        End Set
    End Property
    ''' <summary>
    ''' DecimalIn and DecimalOut start at 0 and are stored without any range or rounding check.
    ''' </summary>
    Private _DecimalIn As Double

    <NonPersistent()> _
     Public Property DecimalOut() As Double
        Get
            Return _DecimalOut
        End Get
        Set(ByVal value As Double)
            _DecimalOut = value
        End Set
    End Property
    Private _DecimalOut As Double
#End Region
End Class

' Defines two DevExpress XPO persistent objects that hold the result lines of an ABR query:
' ABRQueryRows keeps one summarised balance line per partner, and ABRQueryRowsDetail keeps one
' line per item with its document numbers and dates. Each class belongs to an ABRQueryHeader
' through its own association, so a header owns two separate collections. Both classes carry the
' same partner references and the same aging-bucket pairs, D00 to D08, each held in a HUF and a
' DEV amount. Every money setter rounds to two decimals before handing the value to XPO, so stored
' and compared values never carry more than two decimals.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl


''' <summary>
''' XAF attributes: NavigationItem(False) keeps the class out of the navigation, and
''' CreatableItem(False) keeps it out of the New-object menus. DeferredDeletion(False) makes a
''' delete remove the record instead of marking it with a GCRecord flag, so discarded query lines do
''' not pile up in the table.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<DeferredDeletion(False)> _
Public Class ABRQueryRows
  Inherits BaseObject

#Region "#reg1 Properties"
  ''' <summary>
  ''' XPO needs this session constructor to load and create instances, and every new row must be
  ''' created inside a session, normally the header's, so the association can link them.
  ''' </summary>
  Public Sub New(session As Session)
    MyBase.New(session)
  End Sub

  ''' <summary>
  ''' Runs only when a new object is created, not when an existing one is loaded; default values for
  ''' new rows would go here after the base call.
  ''' </summary>
  Public Overrides Sub AfterConstruction()
    MyBase.AfterConstruction()
  End Sub

#Region "1. Detail (Hivatkozás)"
  ''' <summary>
  ''' Backing field for the owning header; it stays Nothing until the row is attached.
  ''' </summary>
  Private _ABRQueryHeader As AlroNix.Module.ABRQueryHeader
  ''' <summary>
  ''' XPO pairs this end with the collection on ABRQueryHeader that carries the same association
  ''' name. Setting this property adds the row to that header's collection, so the two names must
  ''' stay identical.
  ''' </summary>
  <Association("ABRQueryHeader-ABRQueryRows", GetType(AlroNix.Module.ABRQueryHeader))> _
  Public Property ABRQueryHeader() As AlroNix.Module.ABRQueryHeader
    Get
      Return _ABRQueryHeader
    End Get
    Set(value As AlroNix.Module.ABRQueryHeader)
      SetPropertyValue("ABRQueryHeader", _ABRQueryHeader, value)
    End Set
  End Property

  'Ez csak tárolásra kell, de nem SQL-be
  Private _GLCardsHeader As AlroNix.Module.GLCardsHeader
  ''' <summary>
  ''' Browsable(False) hides the GL card link from the generated views, but it is still set through
  ''' the usual SetPropertyValue path like any other reference.
  ''' </summary>
  <Browsable(False)> _
  Public Property GLCardsHeader() As AlroNix.Module.GLCardsHeader
    Get
      Return _GLCardsHeader
    End Get
    Set(value As AlroNix.Module.GLCardsHeader)
      SetPropertyValue("GLCardsHeader", _GLCardsHeader, value)
    End Set
  End Property

#End Region

#Region "2. Partnerek"
  Private _CustomersFrom As AlroNix.Module.CustomersFrom
  ''' <summary>
  ''' Reference to the partner-source object; it is kept next to Customers and PartnerType, and
  ''' nothing here checks that they agree.
  ''' </summary>
  Public Property CustomersFrom() As AlroNix.Module.CustomersFrom
    Get
      Return _CustomersFrom
    End Get
    Set(value As AlroNix.Module.CustomersFrom)
      SetPropertyValue("CustomersFrom", _CustomersFrom, value)
    End Set
  End Property

  Private _Customers As AlroNix.Module.Customers
  Public Property Customers() As AlroNix.Module.Customers
    Get
      Return _Customers
    End Get
    Set(value As AlroNix.Module.Customers)
      SetPropertyValue("Customers", _Customers, value)
    End Set
  End Property

  ''' <summary>
  ''' An enum field starts at its underlying value 0 until a value is assigned.
  ''' </summary>
  Private _PartnerType As AlroNix.Module.ePartnerType
  Public Property PartnerType() As AlroNix.Module.ePartnerType
    Get
      Return _PartnerType
    End Get
    Set(value As AlroNix.Module.ePartnerType)
      SetPropertyValue("PartnerType", _PartnerType, value)
    End Set
  End Property
#End Region

#Region "3. Pénznem + Összegek"
  ''' <summary>
  ''' Currency of the account that the HUF/DEV amounts below are reported against.
  ''' </summary>
  Private _CurrencyName_Account As AlroNix.Module.CurrencyName
  Public Property CurrencyName_Account() As AlroNix.Module.CurrencyName
    Get
      Return _CurrencyName_Account
    End Get
    Set(value As AlroNix.Module.CurrencyName)
      SetPropertyValue("CurrencyName_Account", _CurrencyName_Account, value)
    End Set
  End Property

  ''' <summary>
  ''' Closing balance of the row in HUF; it is rounded on set like every other amount in this class.
  ''' </summary>
  Private _BallanceHUF As Double
  Public Property BallanceHUF() As Double
    Get
      Return _BallanceHUF
    End Get
    Set(value As Double)
      ' AwayFromZero rounds a midpoint up in magnitude: 0.125 is stored as 0.13 and -0.125 as
      ' -0.13, where the default banker's rounding would give 0.12. Because the rounded value is
      ' what SetPropertyValue compares, assigning 0.1249 over a stored 0.12 changes nothing and
      ' raises no change notice.
      SetPropertyValue("BallanceHUF", _BallanceHUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _BallanceDEV As Double
  ''' <summary>
  ''' DEV counterpart of BallanceHUF, rounded to two decimals the same way.
  ''' </summary>
  Public Property BallanceDEV() As Double
    Get
      Return _BallanceDEV
    End Get
    Set(value As Double)
      SetPropertyValue("BallanceDEV", _BallanceDEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  ''' <summary>
  ''' D00 to D08 form the aging buckets. Each bucket is a HUF/DEV pair, and the numeric prefix keeps
  ''' them in column order.
  ''' </summary>
  Private _D00_OpenLiquidHUF As Double = 0.0
  Public Property D00_OpenLiquidHUF() As Double
    Get
      Return _D00_OpenLiquidHUF
    End Get
    Set(value As Double)
      SetPropertyValue("D00_OpenLiquidHUF", _D00_OpenLiquidHUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D00_OpenLiquidDEV As Double = 0.0
  Public Property D00_OpenLiquidDEV() As Double
    Get
      Return _D00_OpenLiquidDEV
    End Get
    Set(value As Double)
      SetPropertyValue("D00_OpenLiquidDEV", _D00_OpenLiquidDEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property


  ''' <summary>
  ''' The setters below repeat one pattern: rounding to two decimals, then SetPropertyValue. A new
  ''' bucket must follow it so its totals stay comparable with the rest.
  ''' </summary>
  Private _D01_NotExpiredHUF As Double
  Public Property D01_NotExpiredHUF() As Double
    Get
      Return _D01_NotExpiredHUF
    End Get
    Set(value As Double)
      SetPropertyValue("D01_NotExpiredHUF", _D01_NotExpiredHUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D01_NotExpiredDEV As Double
  Public Property D01_NotExpiredDEV() As Double
    Get
      Return _D01_NotExpiredDEV
    End Get
    Set(value As Double)
      SetPropertyValue("D01_NotExpiredDEV", _D01_NotExpiredDEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property


  ''' <summary>
  ''' The number parts of the bucket names are day ranges, so this pair is named for 001 to 015.
  ''' </summary>
  Private _D02_001_015HUF As Double
  Public Property D02_001_015HUF() As Double
    Get
      Return _D02_001_015HUF
    End Get
    Set(value As Double)
      SetPropertyValue("D02_001_015HUF", _D02_001_015HUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D02_001_015DEV As Double
  Public Property D02_001_015DEV() As Double
    Get
      Return _D02_001_015DEV
    End Get
    Set(value As Double)
      SetPropertyValue("D02_001_015DEV", _D02_001_015DEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property


  Private _D03_016_030HUF As Double
  Public Property D03_016_030HUF() As Double
    Get
      Return _D03_016_030HUF
    End Get
    Set(value As Double)
      SetPropertyValue("D03_016_030HUF", _D03_016_030HUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D03_016_030DEV As Double
  Public Property D03_016_030DEV() As Double
    Get
      Return _D03_016_030DEV
    End Get
    Set(value As Double)
      SetPropertyValue("D03_016_030DEV", _D03_016_030DEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  ''' <summary>
  ''' The bucket ranges follow on without gaps in their names: 016_030 ends where 031_060 begins.
  ''' </summary>
  Private _D04_031_060HUF As Double
  Public Property D04_031_060HUF() As Double
    Get
      Return _D04_031_060HUF
    End Get
    Set(value As Double)
      SetPropertyValue("D04_031_060HUF", _D04_031_060HUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D04_031_060DEV As Double
  Public Property D04_031_060DEV() As Double
    Get
      Return _D04_031_060DEV
    End Get
    Set(value As Double)
      SetPropertyValue("D04_031_060DEV", _D04_031_060DEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property


  Private _D05_061_090HUF As Double
  Public Property D05_061_090HUF() As Double
    Get
      Return _D05_061_090HUF
    End Get
    Set(value As Double)
      SetPropertyValue("D05_061_090HUF", _D05_061_090HUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D05_061_090DEV As Double
  Public Property D05_061_090DEV() As Double
    Get
      Return _D05_061_090DEV
    End Get
    Set(value As Double)
      SetPropertyValue("D05_061_090DEV", _D05_061_090DEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D06_091_150HUF As Double
  Public Property D06_091_150HUF() As Double
    Get
      Return _D06_091_150HUF
    End Get
    Set(value As Double)
      SetPropertyValue("D06_091_150HUF", _D06_091_150HUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D06_091_150DEV As Double
  Public Property D06_091_150DEV() As Double
    Get
      Return _D06_091_150DEV
    End Get
    Set(value As Double)
      SetPropertyValue("D06_091_150DEV", _D06_091_150DEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property


  Private _D07_151_365HUF As Double
  Public Property D07_151_365HUF() As Double
    Get
      Return _D07_151_365HUF
    End Get
    Set(value As Double)
      SetPropertyValue("D07_151_365HUF", _D07_151_365HUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D07_151_365DEV As Double
  Public Property D07_151_365DEV() As Double
    Get
      Return _D07_151_365DEV
    End Get
    Set(value As Double)
      SetPropertyValue("D07_151_365DEV", _D07_151_365DEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property


  ''' <summary>
  ''' The last bucket has no upper number in its name, and it follows the 151_365 pair.
  ''' </summary>
  Private _D08_OverOneYearHUF As Double
  Public Property D08_OverOneYearHUF() As Double
    Get
      Return _D08_OverOneYearHUF
    End Get
    Set(value As Double)
      SetPropertyValue("D08_OverOneYearHUF", _D08_OverOneYearHUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D08_OverOneYearDEV As Double
  Public Property D08_OverOneYearDEV() As Double
    Get
      Return _D08_OverOneYearDEV
    End Get
    Set(value As Double)
      ' Same rounding rule as the HUF side, so a row's HUF and DEV figures always carry at most
      ' two decimals each.
      SetPropertyValue("D08_OverOneYearDEV", _D08_OverOneYearDEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property


#End Region

#End Region

End Class


''' <summary>
''' Item-level line of the same query. It carries the same partner and bucket columns as
''' ABRQueryRows plus document data, amounts and a delay count, and it has the same XAF and deletion
''' settings.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<DeferredDeletion(False)> _
Public Class ABRQueryRowsDetail
  Inherits BaseObject

#Region "#reg1 Properties"
  ''' <summary>
  ''' Session constructor required by XPO, matching the summary class.
  ''' </summary>
  Public Sub New(session As Session)
    MyBase.New(session)
  End Sub

  ''' <summary>
  ''' Called only for newly created detail rows, never on load.
  ''' </summary>
  Public Overrides Sub AfterConstruction()
    MyBase.AfterConstruction()
  End Sub

#Region "1. Detail (Hivatkozás)"
  ''' <summary>
  ''' Owner reference for detail rows. It is kept apart from the summary association, so a header
  ''' lists its detail rows separately.
  ''' </summary>
  Private _ABRQueryHeader As AlroNix.Module.ABRQueryHeader
  ''' <summary>
  ''' The association name differs from "ABRQueryHeader-ABRQueryRows". XPO therefore maps this to a
  ''' second collection on ABRQueryHeader, and the same name must appear there.
  ''' </summary>
  <Association("ABRQueryHeader-ABRQueryRowsDetail", GetType(AlroNix.Module.ABRQueryHeader))> _
  Public Property ABRQueryHeader() As AlroNix.Module.ABRQueryHeader
    Get
      Return _ABRQueryHeader
    End Get
    Set(value As AlroNix.Module.ABRQueryHeader)
      SetPropertyValue("ABRQueryHeader", _ABRQueryHeader, value)
    End Set
  End Property

  'Ez csak tárolásra kell, de nem SQL-be
  Private _GLCardsHeader As AlroNix.Module.GLCardsHeader
  ''' <summary>
  ''' Hidden from generated views like the one in ABRQueryRows.
  ''' </summary>
  <Browsable(False)> _
  Public Property GLCardsHeader() As AlroNix.Module.GLCardsHeader
    Get
      Return _GLCardsHeader
    End Get
    Set(value As AlroNix.Module.GLCardsHeader)
      SetPropertyValue("GLCardsHeader", _GLCardsHeader, value)
    End Set
  End Property

#End Region

#Region "2. Partnerek"
  ''' <summary>
  ''' The partner fields repeat the summary class, which lets a detail row be grouped under the
  ''' summary line of the same partner by matching these values.
  ''' </summary>
  Private _CustomersFrom As AlroNix.Module.CustomersFrom
  Public Property CustomersFrom() As AlroNix.Module.CustomersFrom
    Get
      Return _CustomersFrom
    End Get
    Set(value As AlroNix.Module.CustomersFrom)
      SetPropertyValue("CustomersFrom", _CustomersFrom, value)
    End Set
  End Property

  Private _Customers As AlroNix.Module.Customers
  Public Property Customers() As AlroNix.Module.Customers
    Get
      Return _Customers
    End Get
    Set(value As AlroNix.Module.Customers)
      SetPropertyValue("Customers", _Customers, value)
    End Set
  End Property

  ''' <summary>
  ''' The enum starts at underlying value 0 until it is set.
  ''' </summary>
  Private _PartnerType As AlroNix.Module.ePartnerType
  Public Property PartnerType() As AlroNix.Module.ePartnerType
    Get
      Return _PartnerType
    End Get
    Set(value As AlroNix.Module.ePartnerType)
      SetPropertyValue("PartnerType", _PartnerType, value)
    End Set
  End Property
#End Region

#Region "3. Tétel adatai"

  ''' <summary>
  ''' The string fields stay Nothing until assigned. SetPropertyValue stores text exactly as given,
  ''' with no trimming or length check here.
  ''' </summary>
  Private _ConnectInfo As String
  Private _DocumentNumber As String
  Private _RegistryNumber As String
  ''' <summary>
  ''' A DateTime field that is never assigned holds DateTime.MinValue, so code reading these dates
  ''' should treat that value as "not set".
  ''' </summary>
  Private _DateExecution As DateTime
  Private _DatePayment As DateTime

  ''' <summary>
  ''' Free-text link information for the item; it is stored as given.
  ''' </summary>
  Public Property ConnectInfo() As String
    Get
      Return _ConnectInfo
    End Get
    Set(value As String)
      SetPropertyValue("ConnectInfo", _ConnectInfo, value)
    End Set
  End Property

  ''' <summary>
  ''' Document number of the item; nothing here enforces uniqueness, so the same number may appear
  ''' on several rows.
  ''' </summary>
  Public Property DocumentNumber() As String
    Get
      Return _DocumentNumber
    End Get
    Set(value As String)
      SetPropertyValue("DocumentNumber", _DocumentNumber, value)
    End Set
  End Property

  Public Property RegistryNumber() As String
    Get
      Return _RegistryNumber
    End Get
    Set(value As String)
      SetPropertyValue("RegistryNumber", _RegistryNumber, value)
    End Set
  End Property

  ''' <summary>
  ''' Execution date of the item; it is stored without any rounding or time-of-day trimming.
  ''' </summary>
  Public Property DateExecution() As DateTime
    Get
      Return _DateExecution
    End Get
    Set(value As DateTime)
      SetPropertyValue("DateExecution", _DateExecution, value)
    End Set
  End Property

  ''' <summary>
  ''' Payment date, stored the same way as DateExecution, with its time part kept.
  ''' </summary>
  Public Property DatePayment() As DateTime
    Get
      Return _DatePayment
    End Get
    Set(value As DateTime)
      SetPropertyValue("DatePayment", _DatePayment, value)
    End Set
  End Property

#End Region

#Region "4. Pénznem + Összegek"
  ''' <summary>
  ''' Account currency for this item's amounts, as on the summary row.
  ''' </summary>
  Private _CurrencyName_Account As AlroNix.Module.CurrencyName
  Public Property CurrencyName_Account() As AlroNix.Module.CurrencyName
    Get
      Return _CurrencyName_Account
    End Get
    Set(value As AlroNix.Module.CurrencyName)
      SetPropertyValue("CurrencyName_Account", _CurrencyName_Account, value)
    End Set
  End Property


  ''' <summary>
  ''' Original item amount in HUF, kept apart from the remaining balance below; it is rounded to two
  ''' decimals on set.
  ''' </summary>
  Private _AmountHUF As Double = 0.0
  Public Property AmountHUF() As Double
    Get
      Return _AmountHUF
    End Get
    Set(value As Double)
      SetPropertyValue("AmountHUF", _AmountHUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  ''' <summary>
  ''' DEV amount of the item, rounded the same way, for example 0.125 becomes 0.13.
  ''' </summary>
  Private _AmountDEV As Double = 0.0
  Public Property AmountDEV() As Double
    Get
      Return _AmountDEV
    End Get
    Set(value As Double)
      SetPropertyValue("AmountDEV", _AmountDEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  ''' <summary>
  ''' Remaining balance of the item in HUF; it is rounded on set like the original amount.
  ''' </summary>
  Private _BallanceHUF As Double = 0.0
  Public Property BallanceHUF() As Double
    Get
      Return _BallanceHUF
    End Get
    Set(value As Double)
      SetPropertyValue("BallanceHUF", _BallanceHUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _BallanceDEV As Double = 0.0
  Public Property BallanceDEV() As Double
    Get
      Return _BallanceDEV
    End Get
    Set(value As Double)
      SetPropertyValue("BallanceDEV", _BallanceDEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  ''' <summary>
  ''' The bucket pairs from here to D08 mirror ABRQueryRows field for field, so totals over detail
  ''' rows line up with summary columns of the same name.
  ''' </summary>
  Private _D00_OpenLiquidHUF As Double = 0.0
  Public Property D00_OpenLiquidHUF() As Double
    Get
      Return _D00_OpenLiquidHUF
    End Get
    Set(value As Double)
      SetPropertyValue("D00_OpenLiquidHUF", _D00_OpenLiquidHUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D00_OpenLiquidDEV As Double = 0.0
  Public Property D00_OpenLiquidDEV() As Double
    Get
      Return _D00_OpenLiquidDEV
    End Get
    Set(value As Double)
      SetPropertyValue("D00_OpenLiquidDEV", _D00_OpenLiquidDEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  ''' <summary>
  ''' Each setter rounds before SetPropertyValue, so summing rounded detail values can differ by
  ''' cents from rounding a summed total.
  ''' </summary>
  Private _D01_NotExpiredHUF As Double = 0.0
  Public Property D01_NotExpiredHUF() As Double
    Get
      Return _D01_NotExpiredHUF
    End Get
    Set(value As Double)
      SetPropertyValue("D01_NotExpiredHUF", _D01_NotExpiredHUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D01_NotExpiredDEV As Double = 0.0
  Public Property D01_NotExpiredDEV() As Double
    Get
      Return _D01_NotExpiredDEV
    End Get
    Set(value As Double)
      SetPropertyValue("D01_NotExpiredDEV", _D01_NotExpiredDEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D02_001_015HUF As Double = 0.0
  Public Property D02_001_015HUF() As Double
    Get
      Return _D02_001_015HUF
    End Get
    Set(value As Double)
      SetPropertyValue("D02_001_015HUF", _D02_001_015HUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D02_001_015DEV As Double = 0.0
  Public Property D02_001_015DEV() As Double
    Get
      Return _D02_001_015DEV
    End Get
    Set(value As Double)
      SetPropertyValue("D02_001_015DEV", _D02_001_015DEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D03_016_030HUF As Double = 0.0
  Public Property D03_016_030HUF() As Double
    Get
      Return _D03_016_030HUF
    End Get
    Set(value As Double)
      SetPropertyValue("D03_016_030HUF", _D03_016_030HUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D03_016_030DEV As Double = 0.0
  Public Property D03_016_030DEV() As Double
    Get
      Return _D03_016_030DEV
    End Get
    Set(value As Double)
      SetPropertyValue("D03_016_030DEV", _D03_016_030DEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D04_031_060HUF As Double = 0.0
  Public Property D04_031_060HUF() As Double
    Get
      Return _D04_031_060HUF
    End Get
    Set(value As Double)
      SetPropertyValue("D04_031_060HUF", _D04_031_060HUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D04_031_060DEV As Double = 0.0
  Public Property D04_031_060DEV() As Double
    Get
      Return _D04_031_060DEV
    End Get
    Set(value As Double)
      SetPropertyValue("D04_031_060DEV", _D04_031_060DEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D05_061_090HUF As Double = 0.0
  Public Property D05_061_090HUF() As Double
    Get
      Return _D05_061_090HUF
    End Get
    Set(value As Double)
      SetPropertyValue("D05_061_090HUF", _D05_061_090HUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D05_061_090DEV As Double = 0.0
  Public Property D05_061_090DEV() As Double
    Get
      Return _D05_061_090DEV
    End Get
    Set(value As Double)
      SetPropertyValue("D05_061_090DEV", _D05_061_090DEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D06_091_150HUF As Double = 0.0
  Public Property D06_091_150HUF() As Double
    Get
      Return _D06_091_150HUF
    End Get
    Set(value As Double)
      SetPropertyValue("D06_091_150HUF", _D06_091_150HUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D06_091_150DEV As Double = 0.0
  Public Property D06_091_150DEV() As Double
    Get
      Return _D06_091_150DEV
    End Get
    Set(value As Double)
      SetPropertyValue("D06_091_150DEV", _D06_091_150DEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D07_151_365HUF As Double = 0.0
  Public Property D07_151_365HUF() As Double
    Get
      Return _D07_151_365HUF
    End Get
    Set(value As Double)
      SetPropertyValue("D07_151_365HUF", _D07_151_365HUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D07_151_365DEV As Double = 0.0
  Public Property D07_151_365DEV() As Double
    Get
      Return _D07_151_365DEV
    End Get
    Set(value As Double)
      SetPropertyValue("D07_151_365DEV", _D07_151_365DEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  ''' <summary>
  ''' The last bucket pair is shared with ABRQueryRows and keeps the same name.
  ''' </summary>
  Private _D08_OverOneYearHUF As Double = 0.0
  Public Property D08_OverOneYearHUF() As Double
    Get
      Return _D08_OverOneYearHUF
    End Get
    Set(value As Double)
      SetPropertyValue("D08_OverOneYearHUF", _D08_OverOneYearHUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property

  Private _D08_OverOneYearDEV As Double = 0.0
  Public Property D08_OverOneYearDEV() As Double
    Get
      Return _D08_OverOneYearDEV
    End Get
    Set(value As Double)
      SetPropertyValue("D08_OverOneYearDEV", _D08_OverOneYearDEV, Math.Round(value, 2, MidpointRounding.AwayFromZero))
    End Set
  End Property
#End Region

  ''' <summary>
  ''' Day count kept as Long, with no rounding and no range check. It is 0 until set and may take
  ''' any Long value assigned.
  ''' </summary>
  Private _DelayedDay As Long
  Public Property DelayedDay() As Long
    Get
      Return _DelayedDay
    End Get
    Set(value As Long)
      ' The explicit Of Long type argument calls the generic SetPropertyValue overload, which
      ' compares and stores the value as Long.
      SetPropertyValue(Of Long)("DelayedDay", _DelayedDay, value)
    End Set
  End Property

#End Region

End Class

' Defines three persisted business objects: a bank account record, a per-year set of ledger
' accounts for a liquid asset, and a lookup table of bank GIRO prefixes. All three keep their
' values in backing fields and write them through SetPropertyValue, which raises change
' notifications in the persistence framework. Setting a bank account number outside object loading
' and saving searches the session for the GIROInfo whose GIROID matches the number's first eight
' characters, and links it. LiquidAssetsYear records hang off a LiquidAssets through a named
' association. Save-time rules on LiquidAssetsYear accept only leaf ledger accounts.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Xpo.Metadata
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base.General
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Data.Filtering.Helpers

''' <summary>
''' The read-only FullBankAccount property is the default display value, so lookups and captions
''' show the combined IBAN, account number and SWIFT text.
''' </summary>
<DefaultClassOptions, NavigationItem("FinancialStock"), DefaultProperty("FullBankAccount")>
Public Class BankInformation
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub
    Private _LiquidAssets As LiquidAssets
    Public Property LiquidAssests As LiquidAssets
        Get
            Return _LiquidAssets
        End Get
        Set(ByVal value As LiquidAssets)
            ' The name passed must match the property's own spelling, LiquidAssests, because
            ' SetPropertyValue reports the change under that name.
            SetPropertyValue("LiquidAssests", _LiquidAssets, value)
        End Set
    End Property
    Private _SWIFT As String
    Public Property SWIFT As String
        Get
            Return _SWIFT
        End Get
        Set(ByVal value As String)
            SetPropertyValue("SWIFT", _SWIFT, value)
        End Set
    End Property
    Private _IBAN As String
    Public Property IBAN As String
        Get
            Return _IBAN
        End Get
        Set(ByVal value As String)
            SetPropertyValue("IBAN", _IBAN, value)
        End Set
    End Property
    Private _AccountNumber As String
    Public Property AccountNumber As String
        Get
            Return _AccountNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("AccountNumber", _AccountNumber, value)
            ' The lookup is skipped while the session loads or saves objects, so reading a stored
            ' record cannot replace the GIROInfo that was persisted with it.
            If (Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving) Then
                ' Mid takes the first eight characters of the new value, so "12345678-87654321"
                ' searches for GIROID "12345678"; a shorter number is used whole, and when no
                ' GIROInfo matches, FindObject returns Nothing and the link is cleared.
                Me.GIROInfo = Session.FindObject(Of GIROInfo)(CriteriaOperator.Parse("GIROID=?", Mid(AccountNumber, 1, 8)))
            End If
        End Set
    End Property
    Private _CurrencyName As CurrencyName
    Public Property CurrencyName As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue("CurrencyName", _CurrencyName, value)
        End Set
    End Property

    Private _GIROInfo As GIROInfo
    Public Property GIROInfo As GIROInfo
        Get
            Return _GIROInfo
        End Get
        Set(ByVal value As GIROInfo)
            SetPropertyValue("GIROInfo", _GIROInfo, value)
        End Set
    End Property
    ''' <summary>
    ''' Built from the backing fields on every read and not stored. VB's &amp; turns Nothing into
    ''' empty text, so a record with only a SWIFT code yields "IBAN:   SWIFT: " followed by the
    ''' code.
    ''' </summary>
    Public ReadOnly Property FullBankAccount As String
        Get
            Return "IBAN: " & _IBAN & " " & _AccountNumber & " SWIFT: " & _SWIFT
        End Get
    End Property
End Class
''' <summary>
''' Each of the three save rules rejects a ledger account that still has child accounts, so only
''' leaf accounts can be chosen for the normal, plus and minus slots.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False), RuleCriteria("RuleCriteria LiquidAssetsYear-ChartOfAccounts", DefaultContexts.Save, "ChartOfAccounts.Children.Count=0", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False),
     RuleCriteria("RuleCriteria LiquidAssetsYear-ChartOfAccountsPlus", DefaultContexts.Save, "ChartOfAccountsPlus.Children.Count=0", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False),
     RuleCriteria("RuleCriteria LiquidAssetsYear-ChartOfAccountsMinus", DefaultContexts.Save, "ChartOfAccountsMinus.Children.Count=0", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)>
Public Class LiquidAssetsYear
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub

    Dim _LiquidAssets As LiquidAssets
    ''' <summary>
    ''' This is the single-reference end of the association whose collection end is
    ''' LiquidAssets.LiquidAssetsYear, and GetChartOfAccounts searches that collection by
    ''' AccountYear.
    ''' </summary>
    <Association("LiquidAssets-LiquidAssetsYear", GetType(LiquidAssets))>
    Public Property LiquidAssets As LiquidAssets
        Get
            Return _LiquidAssets
        End Get
        Set(ByVal value As LiquidAssets)
            SetPropertyValue("LiquidAssets", _LiquidAssets, value)
        End Set
    End Property

    Dim _AccountYear As Long
    Public Property AccountYear As Long
        Get
            Return _AccountYear
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("AccountYear", _AccountYear, value)
        End Set
    End Property
    Dim _ChartOfAccounts As ChartOfAccounts
    ''' <summary>
    ''' The lookup editor offers only ChartOfAccounts rows whose AccountYear equals this record's
    ''' AccountYear, so AccountYear should be set before an account is picked.
    ''' </summary>
    <DataSourceCriteria("AccountYear='@This.AccountYear'")>
    Public Property ChartOfAccounts As ChartOfAccounts
        Get
            Return _ChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts", _ChartOfAccounts, value)
        End Set
    End Property
    Dim _ChartOfAccountsPlus As ChartOfAccounts
    <DataSourceCriteria("AccountYear='@This.AccountYear'")>
    Public Property ChartOfAccountsPlus As ChartOfAccounts
        Get
            Return _ChartOfAccountsPlus
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccountsPlus", _ChartOfAccountsPlus, value)
        End Set
    End Property
    Dim _ChartOfAccountsMinus As ChartOfAccounts
    <DataSourceCriteria("AccountYear='@This.AccountYear'")>
    Public Property ChartOfAccountsMinus As ChartOfAccounts
        Get
            Return _ChartOfAccountsMinus
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccountsMinus", _ChartOfAccountsMinus, value)
        End Set
    End Property
End Class

''' <summary>
''' GIROInfo rows are matched only by GIROID, which the BankInformation.AccountNumber setter
''' compares with an account number's eight-character prefix. They are displayed by ShortName.
''' </summary>
<DefaultClassOptions, DefaultProperty("ShortName"), NavigationItem(False), CreatableItem(False)>
Public Class GIROInfo
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub
    Private _GIROID As String
    Public Property GIROID As String
        Get
            Return _GIROID
        End Get
        Set(ByVal value As String)
            SetPropertyValue("GIROID", _GIROID, value)
        End Set
    End Property
    Private _ShortName As String
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    Private _Address As String
    Public Property Address As String
        Get
            Return _Address
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Address", _Address, value)
        End Set
    End Property
End Class

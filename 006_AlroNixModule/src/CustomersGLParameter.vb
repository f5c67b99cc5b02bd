' Defines named general-ledger parameter sets, each owning per-year rows. A year row names the In,
' Out, and No charts of accounts for one AccountYear. GetChartOfAccounts walks the year rows to
' find the requested year and returns the In or Out chart by VAT mode. On save, year rows are
' validated so the chosen In and Out charts have no children. Their lookups offer only charts of
' the row's own AccountYear, so AccountYear should be set before picking charts.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions()> _
<NavigationItem("Customers")> _
Public Class CustomersGLParameters
    Inherits BaseObject
    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Saving fails while ShortName is empty.
    ''' </summary>
    <RuleRequiredField("CustomersGLParameters-ShortName", DefaultContexts.Save)> _
    Public Property ShortName() As String
        Get
            Return fShortName
        End Get
        Set(value As String)
            SetPropertyValue("ShortName", fShortName, value)
        End Set
    End Property
    Private fShortName As String

    Public Property DefaultforBusiness() As Boolean
        Get
            Return fDefaultforBusiness
        End Get
        Set(value As Boolean)
            SetPropertyValue("DefaultforBusiness", fDefaultforBusiness, value)
        End Set
    End Property
    ''' <summary>
    ''' Starts as False so new parameter sets are not the business default until marked.
    ''' </summary>
    Private fDefaultforBusiness As Boolean = False

    ''' <summary>
    ''' The association name pairs this collection with the CustomersGLParameters reference on the
    ''' year class. Adding a year row here sets that reference. The collection is hidden from list
    ''' and lookup views.
    ''' </summary>
    <Association("CustomersGLParameters-CustomersGLParametersYear", GetType(CustomersGLParametersYear))> _
    <VisibleInLookupListView(False)> _
    <VisibleInListView(False)> _
    Public ReadOnly Property CustomersGLParametersYear() As XPCollection(Of CustomersGLParametersYear)
        Get
            Return GetCollection(Of CustomersGLParametersYear)("CustomersGLParametersYear")
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when no year row matches or the mode is neither eIn nor eOut.
    ''' ChartOfAccountsNo is never returned here.
    ''' </summary>
    Public Function GetChartOfAccounts(_AccountYear As Long, _CustomersGLParametersMode As eVATMode) As ChartOfAccounts
        GetChartOfAccounts = Nothing
        Select Case _CustomersGLParametersMode
            Case eVATMode.eIn
                ' Rows are checked in collection order. For example, rows for 2023 and 2024 with
                ' _AccountYear 2024 and eIn return the 2024 row's ChartOfAccountsIn.
                For Each _CustomersGLParametersYear In CustomersGLParametersYear
                    If _CustomersGLParametersYear.AccountYear = _AccountYear Then
                        GetChartOfAccounts = _CustomersGLParametersYear.ChartOfAccountsIn
                        ' Exit Select leaves both the loop and the Select at the first match, so
                        ' with duplicate rows for one year the first one wins.
                        Exit Select
                    End If
                Next
            Case eVATMode.eOut
                For Each _CustomersGLParametersYear In CustomersGLParametersYear
                    If _CustomersGLParametersYear.AccountYear = _AccountYear Then
                        GetChartOfAccounts = _CustomersGLParametersYear.ChartOfAccountsOut
                        Exit Select
                    End If
                Next
        End Select
    End Function
End Class


''' <summary>
''' Each RuleCriteria blocks a save unless the chosen chart has no children, so only leaf accounts
''' can be stored. SkipNullOrEmptyValues False makes the rule evaluate even when the reference is
''' empty.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<RuleCriteria("RuleCriteria CustomersGLParametersYear-ChartOfAccountsOut", DefaultContexts.Save, "ChartOfAccountsOut.Children.Count=0", _
 "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)> _
<RuleCriteria("RuleCriteria CustomersGLParametersYear-ChartOfAccountsIn", DefaultContexts.Save, "ChartOfAccountsIn.Children.Count=0", _
 "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)> _
Public Class CustomersGLParametersYear
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    <Association("CustomersGLParameters-CustomersGLParametersYear", GetType(CustomersGLParameters))> _
    Public Property CustomersGLParameters() As CustomersGLParameters
        Get
            Return fCustomersGLParameters
        End Get
        Set(ByVal Value As CustomersGLParameters)
            SetPropertyValue("CustomersGLParameters", fCustomersGLParameters, Value)
        End Set
    End Property
    Dim fCustomersGLParameters As CustomersGLParameters

    ''' <summary>
    ''' Drives both GetChartOfAccounts matching and the DataSourceCriteria filters on the three
    ''' chart properties.
    ''' </summary>
    Public Property AccountYear() As Long
        Get
            Return fAccountYear
        End Get
        Set(value As Long)
            SetPropertyValue("AccountYear", fAccountYear, value)
        End Set
    End Property
    Private fAccountYear As Long

    <DataSourceCriteria("AccountYear='@This.AccountYear'")> _
    Public Property ChartOfAccountsOut() As ChartOfAccounts
        Get
            Return fChartOfAccountsOut
        End Get
        Set(value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccountsOut", fChartOfAccountsOut, value)
        End Set
    End Property
    Private fChartOfAccountsOut As ChartOfAccounts

    <DataSourceCriteria("AccountYear='@This.AccountYear'")> _
    Public Property ChartOfAccountsIn() As ChartOfAccounts
        Get
            Return fChartOfAccountsIn
        End Get
        Set(value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccountsIn", fChartOfAccountsIn, value)
        End Set
    End Property
    Private fChartOfAccountsIn As ChartOfAccounts

    ''' <summary>
    ''' Filtered by year like the others, but neither class-level leaf rule covers this property.
    ''' </summary>
    <DataSourceCriteria("AccountYear='@This.AccountYear'")> _
Public Property ChartOfAccountsNo() As ChartOfAccounts
        Get
            Return fChartOfAccountsNo
        End Get
        Set(value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccountsNo", fChartOfAccountsNo, value)
        End Set
    End Property
    Private fChartOfAccountsNo As ChartOfAccounts

End Class

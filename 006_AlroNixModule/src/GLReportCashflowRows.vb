' Stores one computed line of a cash flow statement under a GLReportCashflowHeader. Each line has
' analytic dimensions (account, controlling, cost objects, companies, liquid asset), an execution
' date with its period keys, and opening, incoming and outgoing amounts in HUF and DEV. Only the
' DEV in/out setters alter their input, rounding it to four decimals. The other values are stored
' exactly as the calculation provides them. A class-level appearance rule colours the whole row by
' its source state.
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports System.Drawing
Imports System.Linq
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo

''' <summary>
''' The criteria compare the enum by member name. With TargetItems "*", every view item of an
''' eRegistry or eInvoice row turns blue, and rows in any other state keep the default colour.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
<Appearance("Color Blue when not from GLRows II", AppearanceItemType:="ViewItem", TargetItems:="*",
    Criteria:="GLReportRowsState in ('eRegistry','eInvoice')", FontColor:="Blue")>
Public Class GLReportCashflowRows
    Inherits BaseObject

    'BO for store result of Сashflow statement calculated for period in frame of GLReportDashboardType

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    'Source of a row entry in GLRows (Registry / Invoice / Contract)
    Public Property GLReportRowsState As eGLReportRowsState
        Get
            Return _GLReportRowsState
        End Get
        Set(ByVal value As eGLReportRowsState)
            SetPropertyValue("GLReportRowsState", _GLReportRowsState, value)
        End Set
    End Property
    Dim _GLReportRowsState As eGLReportRowsState

    ''' <summary>
    ''' This is the row side of the header's GLReportCashflowRows collection. Setting it moves the
    ''' row into that header's collection.
    ''' </summary>
    <Association("GLReportCashflowHeader-GLReportCashflowRows", GetType(GLReportCashflowHeader))>
    Public Property GLReportCashflowHeader As GLReportCashflowHeader
        Get
            Return _GLReportCashflowHeader
        End Get
        Set(ByVal value As GLReportCashflowHeader)
            SetPropertyValue(Of GLReportCashflowHeader)("GLReportCashflowHeader", _GLReportCashflowHeader, value)
        End Set
    End Property
    Dim _GLReportCashflowHeader As GLReportCashflowHeader

    Public Property ChartOfAccounts As ChartOfAccounts
        Get
            Return _ChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts", _ChartOfAccounts, value)
        End Set
    End Property
    Dim _ChartOfAccounts As ChartOfAccounts

    ''' <summary>
    ''' DataSourceCriteria only filters the lookup list offered in the UI, limiting the choice to
    ''' entries with IsParent False. Values assigned in code are not checked.
    ''' </summary>
    <DataSourceCriteria("IsParent=False")>
    Public Property Controlling As Controlling
        Get
            Return _Controlling
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue("Controlling", _Controlling, value)
        End Set
    End Property
    Dim _Controlling As Controlling

    Public Property UniqueObjects As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(ByVal value As UniqueObjects)
            SetPropertyValue("UniqueObjects", _UniqueObjects, value)
        End Set
    End Property
    Dim _UniqueObjects As UniqueObjects

    Public Property CostHolder As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(ByVal value As CostHolder)
            SetPropertyValue("CostHolder", _CostHolder, value)
        End Set
    End Property
    Dim _CostHolder As CostHolder

    Public Property CostPlace As CostPlace
        Get
            Return _CostPlace
        End Get
        Set(ByVal value As CostPlace)
            SetPropertyValue("CostPlace", _CostPlace, value)
        End Set
    End Property
    Dim _CostPlace As CostPlace

    Public Property JobNumberObjects As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(ByVal value As JobNumberObjects)
            SetPropertyValue("JobNumberObjects", _JobNumberObjects, value)
        End Set
    End Property
    Dim _JobNumberObjects As JobNumberObjects

    ''' <summary>
    ''' This value is stored independently of the header's CustomersFrom. Nothing here copies or
    ''' checks one against the other.
    ''' </summary>
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Dim _CustomersFrom As CustomersFrom

    Public Property Customers As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property
    Dim _Customers As Customers

    Public Property ConnectInfo As String
        Get
            Return _ConnectInfo
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ConnectInfo", _ConnectInfo, value)
        End Set
    End Property
    Dim _ConnectInfo As String

    ''' <summary>
    ''' The year, quarter, month and week keys are plain strings that this class never derives from
    ''' DateExecution. The code filling the row must keep all four consistent with that date.
    ''' </summary>
    Public Property DateExecution_Y As String
        Get
            Return _DateExecution_Y
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DateExecution_Y", _DateExecution_Y, value)
        End Set
    End Property
    Dim _DateExecution_Y As String

    Public Property DateExecution_Q As String
        Get
            Return _DateExecution_Q
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DateExecution_Q", _DateExecution_Q, value)
        End Set
    End Property
    Dim _DateExecution_Q As String

    Public Property DateExecution_M As String
        Get
            Return _DateExecution_M
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DateExecution_M", _DateExecution_M, value)
        End Set
    End Property
    Dim _DateExecution_M As String

    Public Property DateExecution_W As String
        Get
            Return _DateExecution_W
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DateExecution_W", _DateExecution_W, value)
        End Set
    End Property
    Dim _DateExecution_W As String

    Public Property DateExecution As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property
    Dim _DateExecution As Date

    Public Property LiquidAssets As LiquidAssets
        Get
            Return _LiquidAssets
        End Get
        Set(ByVal value As LiquidAssets)
            SetPropertyValue("LiquidAssets", _LiquidAssets, value)
        End Set
    End Property
    Dim _LiquidAssets As LiquidAssets

    ''' <summary>
    ''' The opening balances are stored unrounded, unlike the DEV in/out amounts below.
    ''' </summary>
    Public Property AmountHUF_Open As Double
        Get
            Return _AmountHUF_Open
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountHUF_Open", _AmountHUF_Open, value)
        End Set
    End Property
    Dim _AmountHUF_Open As Double

    Public Property AmountDEV_Open As Double
        Get
            Return _AmountDEV_Open
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountDEV_Open", _AmountDEV_Open, value)
        End Set
    End Property
    Dim _AmountDEV_Open As Double

    ''' <summary>
    ''' HUF in/out values keep full Double precision. No rounding is applied here.
    ''' </summary>
    Public Property InAmountHUF As Double
        Get
            Return _InAmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("InAmountHUF", _InAmountHUF, value)
        End Set
    End Property
    Dim _InAmountHUF As Double = 0

    Public Property OutAmountHUF As Double
        Get
            Return _OutAmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("OutAmountHUF", _OutAmountHUF, value)
        End Set
    End Property
    Dim _OutAmountHUF As Double = 0

    Public Property InAmountDEV As Double
        Get
            Return _InAmountDEV
        End Get
        Set(ByVal value As Double)
            ' Rounding happens before SetPropertyValue, so the change check compares rounded
            ' values. For example, 1.23456 is stored as 1.2346, and setting 1.23456 again raises
            ' no change.
            SetPropertyValue("InAmountDEV", _InAmountDEV, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property
    Dim _InAmountDEV As Double = 0

    Public Property OutAmountDEV As Double
        Get
            Return _OutAmountDEV
        End Get
        Set(ByVal value As Double)
            ' Uses the same four-decimal, away-from-zero rounding as InAmountDEV, so both DEV
            ' sides are stored with equal precision.
            SetPropertyValue("OutAmountDEV", _OutAmountDEV, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property
    Dim _OutAmountDEV As Double = 0

End Class

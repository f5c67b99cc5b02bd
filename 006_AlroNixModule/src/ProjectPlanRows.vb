' Persistent row of a project plan. It holds one controlling item, optional cost holder, cost
' place, unique object and job number links, an account, a year and month, debit/credit amount
' pairs for plan, fact and contract figures, and a currency. Each row belongs to a ProjectPlan
' through a named association, so assigning ProjectPlan also places the row in that plan's row
' collection. Every setter goes through SetPropertyValue for change tracking.
' DeferredDeletion(False) makes deletes physical rather than soft.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Xpo.Metadata
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Security

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<DeferredDeletion(False)> _
Public Class ProjectPlanRows
    Inherits BaseObject

    ''' <summary>
    ''' These backing fields are written only through their property's SetPropertyValue call, so XPO
    ''' records every change for the next commit.
    ''' </summary>
    Private _ProjectPlan As ProjectPlan
    Private _Controlling As Controlling
    Private _CostHolder As CostHolder
    Private _CostPlace As CostPlace
    Private _UniqueObjects As UniqueObjects
    Private _JobNumberObjects As JobNumberObjects
    Private _ChartOfAccountsName As String
    Private _AccountNumber As String
    Private _DateYear As Long
    Private _DateMonth As Long
    Private _DebitAmountPlanHUF As Double
    Private _CreditAmountPlanHUF As Double
    Private _DebitAmountFactHUF As Double
    Private _CreditAmountFactHUF As Double
    Private _DebitAmountContractHUF As Double
    Private _CreditAmountContractHUF As Double
    Private _CurrencyName As CurrencyName

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' The association name must match the one on ProjectPlan's collection side. Setting this to
    ''' another plan moves the row between the two collections, and Nothing detaches it.
    ''' </summary>
    <Association("ProjectPlan-ProjectPlanRows", GetType(ProjectPlan))> _
    Public Property ProjectPlan() As ProjectPlan
        Get
            Return _ProjectPlan
        End Get
        Set(ByVal value As ProjectPlan)
            SetPropertyValue(Of ProjectPlan)("ProjectPlan", _ProjectPlan, value)
        End Set
    End Property

    ''' <summary>
    ''' Save-context validation rejects a row without Controlling. DataSourceCriteria only narrows
    ''' the UI lookup to items with IsParent=False, so code can still assign a parent item.
    ''' </summary>
    <RuleRequiredField("ProjectPlanRows-Controlling", DefaultContexts.Save)> _
        <DataSourceCriteria("IsParent=False")> _
    Public Property Controlling() As Controlling
        Get
            Return _Controlling
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling", _Controlling, value)
        End Set
    End Property

    Public Property CostHolder() As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(ByVal value As CostHolder)
            SetPropertyValue(Of CostHolder)("CostHolder", _CostHolder, value)
        End Set
    End Property

    Public Property CostPlace() As CostPlace
        Get
            Return _CostPlace
        End Get
        Set(ByVal value As CostPlace)
            SetPropertyValue(Of CostPlace)("CostPlace", _CostPlace, value)
        End Set
    End Property

    Public Property UniqueObjects() As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(ByVal value As UniqueObjects)
            SetPropertyValue(Of UniqueObjects)("UniqueObjects", _UniqueObjects, value)
        End Set
    End Property

    Public Property JobNumberObjects() As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(ByVal value As JobNumberObjects)
            SetPropertyValue(Of JobNumberObjects)("JobNumberObjects", _JobNumberObjects, value)
        End Set
    End Property

    ''' <summary>
    ''' Size(255) sets the column length. AccountNumber below carries no Size and so gets XPO's
    ''' default string length.
    ''' </summary>
    <Size(255)> _
    Public Property ChartOfAccountsName() As String
        Get
            Return _ChartOfAccountsName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ChartOfAccountsName", _ChartOfAccountsName, value)
        End Set
    End Property

    Public Property AccountNumber() As String
        Get
            Return _AccountNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("AccountNumber", _AccountNumber, value)
        End Set
    End Property

    ''' <summary>
    ''' Year and month are kept as two separate Long values rather than one Date, and nothing here
    ''' checks their range.
    ''' </summary>
    Public Property DateYear() As Long
        Get
            Return _DateYear
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("DateYear", _DateYear, value)
        End Set
    End Property

    Public Property DateMonth() As Long
        Get
            Return _DateMonth
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("DateMonth", _DateMonth, value)
        End Set
    End Property

    ''' <summary>
    ''' Plan debit and credit are stored as separate Doubles and never netted here, so a row can
    ''' carry both, for example debit 500 and credit 200.
    ''' </summary>
    Public Property DebitAmountPlanHUF() As Double
        Get
            Return _DebitAmountPlanHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("DebitAmountPlanHUF", _DebitAmountPlanHUF, value)
        End Set
    End Property

    Public Property CreditAmountPlanHUF() As Double
        Get
            Return _CreditAmountPlanHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("CreditAmountPlanHUF", _CreditAmountPlanHUF, value)
        End Set
    End Property

    ''' <summary>
    ''' Fact amounts follow the same debit/credit split as the plan pair above.
    ''' </summary>
    Public Property DebitAmountFactHUF() As Double
        Get
            Return _DebitAmountFactHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("DebitAmountFactHUF", _DebitAmountFactHUF, value)
        End Set
    End Property

    Public Property CreditAmountFactHUF() As Double
        Get
            Return _CreditAmountFactHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("CreditAmountFactHUF", _CreditAmountFactHUF, value)
        End Set
    End Property

    ''' <summary>
    ''' Contract amounts follow the same split. The three pairs share no code, so each is set
    ''' independently.
    ''' </summary>
    Public Property DebitAmountContractHUF() As Double
        Get
            Return _DebitAmountContractHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("DebitAmountContractHUF", _DebitAmountContractHUF, value)
        End Set
    End Property

    Public Property CreditAmountContractHUF() As Double
        Get
            Return _CreditAmountContractHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("CreditAmountContractHUF", _CreditAmountContractHUF, value)
        End Set
    End Property

    ''' <summary>
    ''' The currency reference is stored alongside the HUF amounts, and nothing in this class
    ''' converts between them.
    ''' </summary>
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("CurrencyName", _CurrencyName, value)
        End Set
    End Property
End Class

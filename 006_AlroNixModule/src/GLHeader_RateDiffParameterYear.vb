' Stores, for one account year, which chart-of-accounts entries a GLHeader_RateDiffParameter uses
' for rate-difference, rounding and revaluation gains and losses. The parent's GetChartOfAccounts
' finds a record by AccountYear and reads one of these six account properties from it. Account
' lookups in the UI are filtered to the record's own year. Class-level criteria rules reject
' accounts that have children for the rate-difference and rounding fields on save.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Xpo
''' <summary>
''' Each rule checks that the chosen account has no children, so only leaf accounts can be saved;
''' SkipNullOrEmptyValues False makes the rule run even when the property is empty. The revaluation
''' accounts have no such rule.
''' </summary>
<DefaultClassOptions, CreatableItem(False), NavigationItem(False)> _
<RuleCriteria("RuleCriteria GLHeader_RateDiffParameterYear-ChartOfAccounts_RateDiff_Win", DefaultContexts.Save, "ChartOfAccounts_RateDiff_Win.Children.Count=0", _
    "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)> _
<RuleCriteria("RuleCriteria GLHeader_RateDiffParameterYear-ChartOfAccounts_RateDiff_Loss", DefaultContexts.Save, "ChartOfAccounts_RateDiff_Loss.Children.Count=0", _
"Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)> _
<RuleCriteria("RuleCriteria GLHeader_RateDiffParameterYear-ChartOfAccounts_Rounding_Win", DefaultContexts.Save, "ChartOfAccounts_Rounding_Win.Children.Count=0", _
    "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)> _
<RuleCriteria("RuleCriteria GLHeader_RateDiffParameterYear-ChartOfAccounts_Rounding_Loss", DefaultContexts.Save, "ChartOfAccounts_Rounding_Loss.Children.Count=0", _
"Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)> _
Public Class GLHeader_RateDiffParameterYear
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Many-to-one end of the association that the parent exposes as its
    ''' GLHeader_RateDiffParameterYear collection; setting it through SetPropertyValue lets XPO keep
    ''' that collection in step.
    ''' </summary>
    Private _GLHeader_RateDiffParameter As GLHeader_RateDiffParameter
    <Association("GLHeader_RateDiffParameter-GLHeader_RateDiffParameterYear", GetType(GLHeader_RateDiffParameter))> _
    Public Property GLHeader_RateDiffParameter As GLHeader_RateDiffParameter
        Get
            Return _GLHeader_RateDiffParameter
        End Get
        Set(Value As GLHeader_RateDiffParameter)
            SetPropertyValue("GLHeader_RateDiffParameter", _GLHeader_RateDiffParameter, Value)
        End Set
    End Property

    ''' <summary>
    ''' This is the key that GetChartOfAccounts matches on; no uniqueness rule is declared, so two
    ''' records of one parent can share a year, and then only the first one found is used.
    ''' </summary>
    Private _AccountYear As Int64
    Public Property AccountYear As Int64
        Get
            Return _AccountYear
        End Get
        Set(Value As Int64)
            SetPropertyValue("AccountYear", _AccountYear, Value)
        End Set
    End Property

    Private _ChartOfAccounts_RateDiff_Win As ChartOfAccounts
    ''' <summary>
    ''' The lookup shows only accounts whose AccountYear equals this record's AccountYear, so set
    ''' the year first; changing the year later does not clear accounts already chosen, because no
    ''' setter logic reacts to it.
    ''' </summary>
    <DataSourceCriteria("AccountYear='@This.AccountYear'"), RuleRequiredField("", DefaultContexts.Save)> _
    Public Property ChartOfAccounts_RateDiff_Win As ChartOfAccounts
        Get
            Return _ChartOfAccounts_RateDiff_Win
        End Get
        Set(Value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts_RateDiff_Win", _ChartOfAccounts_RateDiff_Win, Value)
        End Set
    End Property

    Private _ChartOfAccounts_RateDiff_Loss As ChartOfAccounts
    <DataSourceCriteria("AccountYear='@This.AccountYear'"), RuleRequiredField("", DefaultContexts.Save)> _
    Public Property ChartOfAccounts_RateDiff_Loss As ChartOfAccounts
        Get
            Return _ChartOfAccounts_RateDiff_Loss
        End Get
        Set(Value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts_RateDiff_Loss", _ChartOfAccounts_RateDiff_Loss, Value)
        End Set
    End Property

    Private _ChartOfAccounts_Rounding_Win As ChartOfAccounts
    <DataSourceCriteria("AccountYear='@This.AccountYear'"), RuleRequiredField("", DefaultContexts.Save)> _
    Public Property ChartOfAccounts_Rounding_Win As ChartOfAccounts
        Get
            Return _ChartOfAccounts_Rounding_Win
        End Get
        Set(Value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts_Rounding_Win", _ChartOfAccounts_Rounding_Win, Value)
        End Set
    End Property

    Private _ChartOfAccounts_Rounding_Loss As ChartOfAccounts
    ''' <summary>
    ''' Unlike the other five account properties, this one has no required-field rule, so it may be
    ''' left empty; the class-level leaf rule still runs on it.
    ''' </summary>
    <DataSourceCriteria("AccountYear='@This.AccountYear'")> _
    Public Property ChartOfAccounts_Rounding_Loss As ChartOfAccounts
        Get
            Return _ChartOfAccounts_Rounding_Loss
        End Get
        Set(Value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts_Rounding_Loss", _ChartOfAccounts_Rounding_Loss, Value)
        End Set
    End Property

    Private _ChartOfAccounts_Revaluation_Win As ChartOfAccounts
    ''' <summary>
    ''' Required on save but covered by no class-level leaf rule, so an account with children can be
    ''' chosen here and in the loss counterpart.
    ''' </summary>
    <DataSourceCriteria("AccountYear='@This.AccountYear'"), RuleRequiredField("", DefaultContexts.Save)>
    Public Property ChartOfAccounts_Revaluation_Win As ChartOfAccounts
        Get
            Return _ChartOfAccounts_Revaluation_Win
        End Get
        Set(Value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts_Revaluation_Win", _ChartOfAccounts_Revaluation_Win, Value)
        End Set
    End Property

    Private _ChartOfAccounts_Revaluation_Loss As ChartOfAccounts
    <DataSourceCriteria("AccountYear='@This.AccountYear'"), RuleRequiredField("", DefaultContexts.Save)>
    Public Property ChartOfAccounts_Revaluation_Loss As ChartOfAccounts
        Get
            Return _ChartOfAccounts_Revaluation_Loss
        End Get
        Set(Value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts_Revaluation_Loss", _ChartOfAccounts_Revaluation_Loss, Value)
        End Set
    End Property


#End Region

End Class

' Holds the ledger settings for exchange-rate differences, rounding and revaluation: controlling
' references kept on this object, and per-year chart-of-accounts choices kept in the child
' GLHeader_RateDiffParameterYear records. GetChartOfAccounts is the lookup path: given an account
' year and an eWinLoss kind, it scans the children and returns the matching account. The
' rate-difference and rounding controlling references must be filled before save, while the
' revaluation ones are optional. A caller needs a child record for each year it posts in, or it
' gets Nothing back.
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Xpo
Imports AlroNix

''' <summary>
''' Shown in the FinancialStock navigation group, while CreatableItem(False) keeps it out of the
''' generic New-object menu.
''' </summary>
<DefaultClassOptions, NavigationItem("FinancialStock"), CreatableItem(False)> _
Public Class GLHeader_RateDiffParameter
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

#Region ""
    ''' <summary>
    ''' These Browsable(False) account fields are hidden from generated views; the year-specific
    ''' accounts that GetChartOfAccounts returns come from the child records instead.
    ''' </summary>
    Private _ChartOfAccounts_RateDiff_Win As ChartOfAccounts
    <Browsable(False)> _
    Public Property ChartOfAccounts_RateDiff_Win As ChartOfAccounts
        Get
            Return _ChartOfAccounts_RateDiff_Win
        End Get
        Set(Value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts_RateDiff_Win", _ChartOfAccounts_RateDiff_Win, Value)
        End Set
    End Property

    Private _ChartOfAccounts_RateDiff_Loss As ChartOfAccounts
    <Browsable(False)> _
    Public Property ChartOfAccounts_RateDiff_Loss As ChartOfAccounts
        Get
            Return _ChartOfAccounts_RateDiff_Loss
        End Get
        Set(Value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts_RateDiff_Loss", _ChartOfAccounts_RateDiff_Loss, Value)
        End Set
    End Property

    Private _Controlling_RateDiff_Win As Controlling
    ''' <summary>
    ''' Required on save, and limited by DataSourceCriteria to controlling items whose IsParent is
    ''' False, so only leaf entries can be picked; the loss side and both rounding properties carry
    ''' the same pair of rules.
    ''' </summary>
    <RuleRequiredField("GLHeader_RateDiffParameter-Controlling_RateDiff_Win", DefaultContexts.Save)> _
    <DataSourceCriteria("IsParent=False")> _
    Public Property Controlling_RateDiff_Win As Controlling
        Get
            Return _Controlling_RateDiff_Win
        End Get
        Set(Value As Controlling)
            SetPropertyValue("Controlling_RateDiff_Win", _Controlling_RateDiff_Win, Value)
        End Set
    End Property

    Private _Controlling_RateDiff_Loss As Controlling
    <RuleRequiredField("GLHeader_RateDiffParameter-Controlling_RateDiff_Loss", DefaultContexts.Save)> _
    <DataSourceCriteria("IsParent=False")> _
    Public Property Controlling_RateDiff_Loss As Controlling
        Get
            Return _Controlling_RateDiff_Loss
        End Get
        Set(Value As Controlling)
            SetPropertyValue("Controlling_RateDiff_Loss", _Controlling_RateDiff_Loss, Value)
        End Set
    End Property

    Private _ChartOfAccounts_Rounding_Win As ChartOfAccounts
    <Browsable(False)> _
    Public Property ChartOfAccounts_Rounding_Win As ChartOfAccounts
        Get
            Return _ChartOfAccounts_Rounding_Win
        End Get
        Set(Value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts_Rounding_Win", _ChartOfAccounts_Rounding_Win, Value)
        End Set
    End Property

    Private _ChartOfAccounts_Rounding_Loss As ChartOfAccounts
    <Browsable(False)> _
    Public Property ChartOfAccounts_Rounding_Loss As ChartOfAccounts
        Get
            Return _ChartOfAccounts_Rounding_Loss
        End Get
        Set(Value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts_Rounding_Loss", _ChartOfAccounts_Rounding_Loss, Value)
        End Set
    End Property

    Private _Controlling_Rounding_Win As Controlling
    ''' <summary>
    ''' The rounding rule IDs use a different prefix from the rate-difference ones; rule IDs must
    ''' stay unique in the model, so keep them distinct when adding rules.
    ''' </summary>
    <RuleRequiredField("GLHeader_RoundingParameter-Controlling_Rounding_Win", DefaultContexts.Save)> _
    <DataSourceCriteria("IsParent=False")> _
    Public Property Controlling_Rounding_Win As Controlling
        Get
            Return _Controlling_Rounding_Win
        End Get
        Set(Value As Controlling)
            SetPropertyValue("Controlling_Rounding_Win", _Controlling_Rounding_Win, Value)
        End Set
    End Property

    Private _Controlling_Rounding_Loss As Controlling
    <RuleRequiredField("GLHeader_RoundingParameter-Controlling_Rounding_Loss", DefaultContexts.Save)> _
    <DataSourceCriteria("IsParent=False")> _
    Public Property Controlling_Rounding_Loss As Controlling
        Get
            Return _Controlling_Rounding_Loss
        End Get
        Set(Value As Controlling)
            SetPropertyValue("Controlling_Rounding_Loss", _Controlling_Rounding_Loss, Value)
        End Set
    End Property

    ''' <summary>
    ''' Unlike the rate-difference and rounding controlling fields, the revaluation pair has no
    ''' required-field rule and no IsParent filter, so it may stay empty and may point to a parent
    ''' item.
    ''' </summary>
    Private _Controlling_Revaluation_Win As Controlling
    Public Property Controlling_Revaluation_Win As Controlling
        Get
            Return _Controlling_Revaluation_Win
        End Get
        Set(Value As Controlling)
            SetPropertyValue("Controlling_Revaluation_Win", _Controlling_Revaluation_Win, Value)
        End Set
    End Property

    Private _Controlling_Revaluation_Loss As Controlling
    Public Property Controlling_Revaluation_Loss As Controlling
        Get
            Return _Controlling_Revaluation_Loss
        End Get
        Set(Value As Controlling)
            SetPropertyValue("Controlling_Revaluation_Loss", _Controlling_Revaluation_Loss, Value)
        End Set
    End Property



#End Region

#Region "Collections"
    ''' <summary>
    ''' Read-only one-to-many end of the association whose other end is
    ''' GLHeader_RateDiffParameterYear.GLHeader_RateDiffParameter; items are added or removed
    ''' through the collection itself.
    ''' </summary>
    <Association("GLHeader_RateDiffParameter-GLHeader_RateDiffParameterYear", GetType(GLHeader_RateDiffParameterYear)), VisibleInListView(False), VisibleInLookupListView(False)> _
    Public ReadOnly Property GLHeader_RateDiffParameterYear As XPCollection(Of GLHeader_RateDiffParameterYear)
        Get
            ' XPO resolves the collection by this name and loads it from the session, so the
            ' string must match the Association attribute on both classes.
            Return GetCollection(Of GLHeader_RateDiffParameterYear)("GLHeader_RateDiffParameterYear")
        End Get
    End Property
#End Region


    ''' <summary>
    ''' Returns the requested account from the first child record, in collection order, whose
    ''' AccountYear equals _AccountYear. It returns Nothing when no record has that year, when the
    ''' kind is none of the six handled cases, or when the matching record leaves that account
    ''' empty. Example: with records for years A and B, a call with B and eRateDiffWin returns B's
    ''' ChartOfAccounts_RateDiff_Win.
    ''' </summary>
    Public Function GetChartOfAccounts(_AccountYear As Int64, _WinLoss As eWinLoss) As ChartOfAccounts
        Dim _ChartOfAccounts As ChartOfAccounts = Nothing
        Select Case _WinLoss
            Case eWinLoss.eRateDiffLoss
                ' Every branch repeats the same scan and differs only in the account property it
                ' reads; a new eWinLoss value needs its own Case, or the call ends with Nothing.
                For Each _GLHeader_RateDiffParameterYear As GLHeader_RateDiffParameterYear In GLHeader_RateDiffParameterYear
                    If _GLHeader_RateDiffParameterYear.AccountYear = _AccountYear Then
                        _ChartOfAccounts = _GLHeader_RateDiffParameterYear.ChartOfAccounts_RateDiff_Loss
                        ' Exit For makes the first record with the matching year win, even if the
                        ' account it holds is empty, so a later record with the same year is never
                        ' consulted.
                        Exit For
                    End If
                Next
            Case eWinLoss.eRateDiffWin
                For Each _GLHeader_RateDiffParameterYear As GLHeader_RateDiffParameterYear In GLHeader_RateDiffParameterYear
                    If _GLHeader_RateDiffParameterYear.AccountYear = _AccountYear Then
                        _ChartOfAccounts = _GLHeader_RateDiffParameterYear.ChartOfAccounts_RateDiff_Win
                        Exit For
                    End If
                Next
            Case eWinLoss.eRoundingLoss
                For Each _GLHeader_RateDiffParameterYear As GLHeader_RateDiffParameterYear In GLHeader_RateDiffParameterYear
                    If _GLHeader_RateDiffParameterYear.AccountYear = _AccountYear Then
                        _ChartOfAccounts = _GLHeader_RateDiffParameterYear.ChartOfAccounts_Rounding_Loss
                        Exit For
                    End If
                Next
            Case eWinLoss.eRoundingWin
                For Each _GLHeader_RateDiffParameterYear As GLHeader_RateDiffParameterYear In GLHeader_RateDiffParameterYear
                    If _GLHeader_RateDiffParameterYear.AccountYear = _AccountYear Then
                        _ChartOfAccounts = _GLHeader_RateDiffParameterYear.ChartOfAccounts_Rounding_Win
                        Exit For
                    End If
                Next
            Case eWinLoss.eRevaluationWin
                For Each _GLHeader_RateDiffParameterYear As GLHeader_RateDiffParameterYear In GLHeader_RateDiffParameterYear
                    If _GLHeader_RateDiffParameterYear.AccountYear = _AccountYear Then
                        _ChartOfAccounts = _GLHeader_RateDiffParameterYear.ChartOfAccounts_Revaluation_Win
                        Exit For
                    End If
                Next
            Case eWinLoss.eRevaluationLoss
                For Each _GLHeader_RateDiffParameterYear As GLHeader_RateDiffParameterYear In GLHeader_RateDiffParameterYear
                    If _GLHeader_RateDiffParameterYear.AccountYear = _AccountYear Then
                        _ChartOfAccounts = _GLHeader_RateDiffParameterYear.ChartOfAccounts_Revaluation_Loss
                        Exit For
                    End If
                Next
        End Select
        Return _ChartOfAccounts
    End Function

End Class

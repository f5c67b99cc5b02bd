' Holds unsaved criteria for checking ledger rows, all declared as NonPersistent auto-properties:
' a chart-of-accounts year, debit and credit accounts, controlling dimensions, an execution date
' with an on/off flag, and a row type. The three RuleCriteria run in every context and reject a
' Controlling, debit account or credit account that has children, so only leaf items pass.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions, NavigationItem(False), CreatableItem(False), DeferredDeletion(False)> _
<RuleCriteria("RuleCriteria GLRowsCheck-Controlling", "*", "Controlling.Children.Count=0", "Csak gyermek objektum választható ki! (Controlling) ", SkipNullOrEmptyValues:=False)> _
<RuleCriteria("RuleCriteria GLRowsCheck-DebitChartOfAccounts", "*", "DebitChartOfAccounts.Children.Count=0", "Csak gyermek objektum választható ki! (DebitChartOfAccounts) ", SkipNullOrEmptyValues:=False)> _
<RuleCriteria("RuleCriteria GLRowsCheck-CreditChartOfAccounts", "*", "CreditChartOfAccounts.Children.Count=0", "Csak gyermek objektum választható ki! (CreditChartOfAccounts) ", SkipNullOrEmptyValues:=False)> _
Public Class GLRowsCheck
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' The constructor switches the date filter off and sets the row type to eNormal; the other
        ' properties keep their language defaults.
        Me.IsDateExecution = False
        Me.GLRowsType = eGLRowsType.eNormal
    End Sub
    <NonPersistent()>
    Public Property ChartOfAccountsYear As ChartOfAccountsYear
    <NonPersistent()>
    Public Property Controlling As Controlling
    <NonPersistent()>
    Public Property JobNumberObjects As JobNumberObjects
    <NonPersistent()>
    Public Property CostHolder As CostHolder
    <NonPersistent()>
    Public Property CostPlace As CostPlace
    <NonPersistent()>
    Public Property UniqueObjects As UniqueObjects
    <NonPersistent()>
    <DataSourceCriteria("AccountYear='@This.ChartOfAccountsYear.AccountYear'")>
    Public Property DebitChartOfAccounts As ChartOfAccounts
    <NonPersistent()>
    <DataSourceCriteria("AccountYear='@This.ChartOfAccountsYear.AccountYear'")>
    Public Property CreditChartOfAccounts As ChartOfAccounts
    <NonPersistent()>
    Public Property IsDateExecution As Boolean
    <NonPersistent()>
    Public Property DateExecution As Date
    <NonPersistent()>
    Public Property GLRowsType As eGLRowsType

End Class

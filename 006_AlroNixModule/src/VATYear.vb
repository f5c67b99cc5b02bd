' Persisted per-year override of a VAT's incoming and outgoing posting accounts, linked through
' the VAT-VATYear association and read by VAT.GetChartOfAccounts. It has no navigation entry and
' no New-menu item, so rows are added through the VAT's collection. Saving requires both chosen
' accounts to have no children.
Imports System
Imports System.Linq
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Validation

''' <summary>
''' Both rules run on save and pass only when the chosen account's Children count is 0.
''' SkipNullOrEmptyValues False keeps a rule from being skipped when its account is empty.
''' </summary>
<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
<RuleCriteria("RuleCriteria VATYear-ChartOfAccountsOut", DefaultContexts.Save, "ChartOfAccountsOut.Children.Count=0", "Csak gyermek objektum választható ki!",SkipNullOrEmptyValues:=False)>
<RuleCriteria("RuleCriteria VATYear-ChartOfAccountsIn", DefaultContexts.Save, "ChartOfAccountsIn.Children.Count=0", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)>
Public Class VATYear
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _VAT As VAT
    <Association("VAT-VATYear", GetType(VAT))> _
    Public Property VAT() As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue("VAT", _VAT, value)
        End Set
    End Property

    Private _AccountYear As Long
    Public Property AccountYear() As Long
        Get
            Return _AccountYear
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("AccountYear", _AccountYear, value)

        End Set
    End Property


    Private _ChartOfAccountsOut As ChartOfAccounts
    ''' <summary>
    ''' The lookup lists only ChartOfAccounts whose AccountYear equals this row's AccountYear, so
    ''' set AccountYear before picking accounts. Changing AccountYear later does not clear accounts
    ''' already chosen.
    ''' </summary>
    <DataSourceCriteria("AccountYear='@This.AccountYear'")>
    Public Property ChartOfAccountsOut() As ChartOfAccounts
        Get
            Return _ChartOfAccountsOut
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccountsOut", _ChartOfAccountsOut, value)
        End Set
    End Property

    Private _ChartOfAccountsIn As ChartOfAccounts
    <DataSourceCriteria("AccountYear='@This.AccountYear'")>
    Public Property ChartOfAccountsIn() As ChartOfAccounts
        Get
            Return _ChartOfAccountsIn
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccountsIn", _ChartOfAccountsIn, value)
        End Set
    End Property

   
End Class

' Carries a pair of years, a starting and a target chart-of-accounts year, in an object that has
' no database table. It is hidden from navigation and cannot be created from the New menu, so it
' can serve as a parameter form. Both properties go through SetPropertyValue so the UI sees each
' change.
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports AlroNix.Logic

<DefaultClassOptions()>
<NavigationItem(False)>
<DevExpress.Persistent.Base.CreatableItem(False)>
<NonPersistent()>
Public Class CopyChartOfAccounts_PopUp
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here.
    End Sub

    ''' <summary>
    ''' Both years are plain Long values with no range check, and each stays 0 until it is set.
    ''' </summary>
    Private _ChartOfAccountsYear_From As Long
    Public Property ChartOfAccountsYear_From() As Long
        Get
            Return _ChartOfAccountsYear_From
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("ChartOfAccountsYear_From", _ChartOfAccountsYear_From, value)
        End Set
    End Property

    Private _ChartOfAccountsYear_To As Long
    Public Property ChartOfAccountsYear_To() As Long
        Get
            Return _ChartOfAccountsYear_To
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("ChartOfAccountsYear_To", _ChartOfAccountsYear_To, value)
        End Set
    End Property

End Class

' Non-persistent holder for a single ChartOfAccounts choice, used as a parameter object rather
' than stored data. It cannot be created or reached from navigation.
Imports AlroNix.[Module]
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
<DefaultClassOptions(), NonPersistent(), NavigationItem(False), CreatableItem(False)>
Public Class GLAccountMixedPCI
    Inherits BaseObject

    Private _ChartOfAccounts As ChartOfAccounts

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here (http://documentation.devexpress.com/#Xaf/CustomDocument3146)
    End Sub
    ''' <summary>
    ''' Starts as Nothing, since AfterConstruction sets no default.
    ''' </summary>
    Public Property ChartOfAccounts() As ChartOfAccounts
        Get
            Return Me._ChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts", Me._ChartOfAccounts, value)
        End Set
    End Property

End Class

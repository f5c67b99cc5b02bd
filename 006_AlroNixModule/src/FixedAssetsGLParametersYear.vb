' Persistent year row under a FixedAssetsGLParameters record, holding an account year and the
' ChartOfAccounts entries used as the debit side and the credit side for that year. Its parent
' reference and the parent's collection are the two ends of one named XPO association, so setting
' FixedAssetsGLParameters here is what adds the row to the parent's list.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class FixedAssetsGLParametersYear
    Inherits BaseObject

    Private _FixedAssetsGLParameters As FixedAssetsGLParameters
    ''' <summary>
    ''' Plain number with no range check; nothing in this class stops two rows under the same parent
    ''' from carrying the same year.
    ''' </summary>
    Private _AccountYear As Long
    ''' <summary>
    ''' The debit and credit accounts are independent references, and each may be Nothing or point
    ''' to the same account as the other.
    ''' </summary>
    Private _DebitChartOfAccounts As ChartOfAccounts
    Private _CreditChartOfAccounts As ChartOfAccounts

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    <Association("FixedAssetsGLParameters-FixedAssetsGLParametersYear", GetType(FixedAssetsGLParameters))> _
    Public Property FixedAssetsGLParameters() As FixedAssetsGLParameters
        Get
            Return _FixedAssetsGLParameters
        End Get
        Set(ByVal value As FixedAssetsGLParameters)
            SetPropertyValue(Of FixedAssetsGLParameters)("FixedAssetsGLParameters", _FixedAssetsGLParameters, value)
        End Set
    End Property

    Public Property AccountYear() As Long
        Get
            Return _AccountYear
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("AccountYear", _AccountYear, value)
        End Set
    End Property

    Public Property DebitChartOfAccounts() As ChartOfAccounts
        Get
            Return _DebitChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue(Of ChartOfAccounts)("DebitChartOfAccounts", _DebitChartOfAccounts, value)
        End Set
    End Property

    Public Property CreditChartOfAccounts() As ChartOfAccounts
        Get
            Return _CreditChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue(Of ChartOfAccounts)("CreditChartOfAccounts", _CreditChartOfAccounts, value)
        End Set
    End Property
End Class

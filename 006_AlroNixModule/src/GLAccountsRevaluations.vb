' Stored record linking a GLAccounts entry and a GLRows entry to two rates, CurrencyRate and
' CurrencyRate_Revaluation. Unlike the parameter classes beside it, it has no NonPersistent
' attribute, so XPO keeps it in the database. AfterConstruction sets nothing, so both rates start
' at 0 and both references start at Nothing.
Imports AlroNix.[Module]
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports System
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
Public Class GLAccountsRevaluations
    Inherits BaseObject

#Region "CurrentMember"
    Private _GLAccounts As GLAccounts
    ''' <summary>
    ''' Declared without an access modifier, which in a VB class means Public, so it is exposed like
    ''' the other properties.
    ''' </summary>
    Property GLAccounts() As GLAccounts
        Get
            Return _GLAccounts
        End Get
        Set(ByVal value As GLAccounts)
            SetPropertyValue("GLAccounts", _GLAccounts, value)
        End Set
    End Property
#End Region
    Private _GLRows As GLRows
    Private _CurrencyRate As Double
    Private _CurrencyRate_Revaluation As Double

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Public Property GLRows() As GLRows
        Get
            Return _GLRows
        End Get
        Set(ByVal value As GLRows)
            SetPropertyValue("GLRows", _GLRows, value)
        End Set
    End Property

    Public Property CurrencyRate() As Double
        Get
            Return _CurrencyRate
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CurrencyRate", _CurrencyRate, value)
        End Set
    End Property

    Public Property CurrencyRate_Revaluation() As Double
        Get
            Return _CurrencyRate_Revaluation
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CurrencyRate_Revaluation", _CurrencyRate_Revaluation, value)
        End Set
    End Property
End Class

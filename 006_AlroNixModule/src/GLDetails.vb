' Persistent line of a general ledger entry. It belongs to a GLRows header and stores a side code,
' amounts in HUF and in the second currency, and a leaf account. The side code "T" or "K" drives
' each derived value. From the side, the read-only properties pick the contra account from the
' parent row, give a signed HUF amount, and split it into debit and credit columns.
' DeferredDeletion(False) makes deletes physical rather than soft.
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports System.ComponentModel

<DefaultClassOptions, NavigationItem(False), CreatableItem(False), DeferredDeletion(False)> _
Public Class GLDetails
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Private _GLRows As GLRows
    Public Property GLRows() As GLRows
        Get
            Return _GLRows
        End Get
        Set(value As GLRows)
            SetPropertyValue("GLRows", _GLRows, value)
        End Set
    End Property
    Private _Side As String
    Public Property Side() As String
        Get
            Return _Side
        End Get
        Set(value As String)
            SetPropertyValue("Side", _Side, value)
        End Set
    End Property
    Private _AmountHUF As Double
    Public Property AmountHUF() As Double
        Get
            Return _AmountHUF
        End Get
        Set(value As Double)
            SetPropertyValue("AmountHUF", _AmountHUF, value)
        End Set
    End Property
    Private _AmountDEV As Double
    Public Property AmountDEV() As Double
        Get
            Return _AmountDEV
        End Get
        Set(value As Double)
            SetPropertyValue("AmountDEV", _AmountDEV, value)
        End Set
    End Property
    Private _ChartOfAccounts As ChartOfAccounts
    ''' <summary>
    ''' The account lookup offers only accounts with IsParent False, so amounts are posted to leaf
    ''' accounts only.
    ''' </summary>
    <DataSourceCriteria("IsParent=False")> _
Public Property ChartOfAccounts() As ChartOfAccounts
        Get
            Return _ChartOfAccounts
        End Get
        Set(value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts", _ChartOfAccounts, value)
        End Set
    End Property


    ''' <summary>
    ''' The contra account comes from the parent row. For side "T" it is the credit account; for
    ''' every other side value, including an empty one, it is the debit account.
    ''' </summary>
    Public ReadOnly Property ChartsOfAccounts_Contra() As ChartOfAccounts
        Get
            If Side = "T" Then
                Return Me.GLRows.CreditChartOfAccounts
            Else
                Return Me.GLRows.DebitChartOfAccounts
            End If
        End Get
    End Property

    ''' <summary>
    ''' "T" keeps the amount and "K" negates it, so 1000 on side "K" yields -1000. Any other side
    ''' value falls through the Select and returns 0.
    ''' </summary>
    Public ReadOnly Property AmountHUFSign() As Double
        Get
            Select Case Side
                Case "T"
                    Return Me.AmountHUF
                Case "K"
                    Return Me.AmountHUF * -1
            End Select
        End Get
    End Property
    Public ReadOnly Property AmountHUF_Debit() As Double
        Get
            If Side = "T" Then Return Me.AmountHUF Else Return 0
        End Get
    End Property
    Public ReadOnly Property AmountHUF_Credit() As Double
        Get
            If Side = "K" Then Return Me.AmountHUF Else Return 0
        End Get
    End Property
    ''' <summary>
    ''' Debit minus credit. For 1000 on "T" this gives 1000, and on "K" it gives 0 - 1000 = -1000.
    ''' This matches AmountHUFSign for both known sides.
    ''' </summary>
    Public ReadOnly Property AmountHUF_Ballance() As Double
        Get
            Return Me.AmountHUF_Debit - Me.AmountHUF_Credit
        End Get
    End Property

    Private _AmountHUF_Rolling As Double
    ''' <summary>
    ''' Not stored in the database. The value lives only on the loaded object and is lost when the
    ''' object is reloaded.
    ''' </summary>
    <NonPersistent> _
    Public Property AmountHUF_Rolling() As Double
        Get
            Return _AmountHUF_Rolling
        End Get
        Set(value As Double)
            SetPropertyValue("AmountHUF_Rolling", _AmountHUF_Rolling, value)
        End Set
    End Property

End Class

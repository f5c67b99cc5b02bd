' One line of a trial balance that belongs to a TrialBalanceHeader. It carries the account number,
' name, parent flag, CustomersFrom record and two pairs of HUF debit and credit amounts. Every
' amount is rounded to two decimals both when it is set and when it is read. Two computed
' properties derive an indent and a level from the length of the account number, so lists can show
' the account hierarchy.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.ConditionalAppearance


<DefaultClassOptions> _
<DeferredDeletion(False)> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<Appearance("Disable UserCreated,ObjectCreated-TrialBalance", AppearanceItemType:="ViewItem", Enabled:=False, TargetItems:="ObjectCreated,UserCreated", Criteria:="1=1")> _
 Public Class TrialBalance
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub


    Private _TrialBalanceHeader As TrialBalanceHeader
    ''' <summary>
    ''' Back reference into the header's TrialBalance collection. The association name must match
    ''' the header's attribute exactly.
    ''' </summary>
    <Association("TrialBalanceHeader-TrialBalance", GetType(TrialBalanceHeader))> _
    Public Property TrialBalanceHeader() As TrialBalanceHeader
        Get
            Return _TrialBalanceHeader
        End Get
        Set(ByVal value As TrialBalanceHeader)
            SetPropertyValue(Of TrialBalanceHeader)("TrialBalanceHeader", _TrialBalanceHeader, value)
        End Set
    End Property

    Private _RowIndex As Long
    Public Property RowIndex As Long
        Get
            Return _RowIndex
        End Get
        Set(value As Long)
            SetPropertyValue(Of Long)("RowIndex", _RowIndex, value)
        End Set
    End Property

    Private _AccountNumber As String
    Public Property AccountNumber As String
        Get
            Return _AccountNumber
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("AccountNumber", _AccountNumber, value)
        End Set
    End Property

    Private _ShortName As String
    <Size(255)> _
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    ''' <summary>
    ''' A new line starts as a parent line because the field defaults to True; a loaded value
    ''' overrides the default.
    ''' </summary>
    Private _IsParent As Boolean = True
    Public Property IsParent As Boolean
        Get
            Return _IsParent
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("IsParent", _IsParent, value)
        End Set
    End Property

    Private _CustomersFrom As CustomersFrom
    ''' <summary>
    ''' The property is named CustomersForm, while its field and type use CustomersFrom.
    ''' SetPropertyValue is passed the property's name, and XPO uses that name for persistence and
    ''' change notification.
    ''' </summary>
    Public Property CustomersForm As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersForm", _CustomersFrom, value)
        End Set
    End Property

    Private _DebitAmountHUF As Double
    Public Property DebitAmountHUF As Double
        Get
            ' The getter rounds again, so a value placed in the field without going through the
            ' setter still reads back with two decimals.
            Return Math.Round(_DebitAmountHUF, 2, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            ' Rounding happens before SetPropertyValue, so both the stored value and its change
            ' check use two decimals, with midpoints rounded away from zero. For example, 2.125
            ' becomes 2.13 and -2.125 becomes -2.13, where banker's rounding would give 2.12.
            SetPropertyValue(Of Double)("DebitAmountHUF", _DebitAmountHUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Private _CreditAmountHUF As Double
    Public Property CreditAmountHUF As Double
        Get
            Return Math.Round(_CreditAmountHUF, 2, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("CreditAmountHUF", _CreditAmountHUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
        End Set
    End Property

    ''' <summary>
    ''' The second debit and credit pair follows the same rounding rule as the first.
    ''' </summary>
    Private _DebitRAmountHUF As Double
    Public Property DebitRAmountHUF As Double
        Get
            Return Math.Round(_DebitRAmountHUF, 2, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("DebitRAmountHUF", _DebitRAmountHUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Private _CreditRAmountHUF As Double
    Public Property CreditRAmountHUF As Double
        Get
            Return Math.Round(_CreditRAmountHUF, 2, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("CreditRAmountHUF", _CreditRAmountHUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Private _ChartOfAccounts As ChartOfAccounts
    ''' <summary>
    ''' The chart of accounts entry stays persistent but is hidden from the UI.
    ''' </summary>
    <Browsable(False)>
    Public Property ChartOfAccounts As ChartOfAccounts
        Get
            Return _ChartOfAccounts
        End Get
        Set(value As ChartOfAccounts)
            SetPropertyValue(Of ChartOfAccounts)("ChartOfAccounts", _ChartOfAccounts, value)
        End Set
    End Property

    Public ReadOnly Property ShortNameFormatted As String
        Get
            Dim str As String = ""
            ' Adds three spaces for each character of AccountNumber, so a four-character number
            ' gets an indent of 12 spaces. An empty or unset number gives no indent, because Len
            ' returns 0 for Nothing.
            For i As Integer = 1 To Len(Me.AccountNumber) Step 1
                str = str + "   "
            Next
            ' If ShortName is Nothing, the concatenation adds nothing and the result is the indent
            ' alone.
            Return str + Me.ShortName
        End Get
    End Property

    Public ReadOnly Property LevelNumber As Long
        Get
            ' The level equals the length of the account number: 1 for a one-character number, 4
            ' for a four-character one, and 0 when the number is unset.
            Return Len(Me.AccountNumber)
        End Get
    End Property

End Class

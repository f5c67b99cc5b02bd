' One trial balance line with opening and closing figures, belonging to a TrialBalanceHeader
' through its own association. It stores HUF debit and credit amounts and several balances,
' including opening, closing and the BallanceHUF491 figures. Each amount is rounded to two
' decimals, with midpoints rounded away from zero, both when it is set and when it is read.
' Nothing in this class computes one figure from another, so each must be set on its own. As with
' the plain trial balance line, the length of the account number drives an indented display name
' and a level number.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl


<DefaultClassOptions> _
<DeferredDeletion(False)> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class TrialBalanceOpenClose
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub

    Private _TrialBalanceHeader As TrialBalanceHeader
    ''' <summary>
    ''' Back reference under the TrialBalanceHeader-TrialBalanceOpenClose association, which is
    ''' separate from the one that holds the header's TrialBalance lines.
    ''' </summary>
    <Association("TrialBalanceHeader-TrialBalanceOpenClose", GetType(TrialBalanceHeader))> _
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
    ''' The property is named CustomersForm, and that name, not the field's spelling, is what
    ''' SetPropertyValue is passed and what persistence and notification use.
    ''' </summary>
    Public Property CustomersForm As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersForm", _CustomersFrom, value)
        End Set
    End Property

    Private _BallanceHUF491 As Double
    Public Property BallanceHUF491 As Double
        Get
            ' Rounding again on read keeps the result at two decimals even if the field was filled
            ' without the setter.
            Return Math.Round(_BallanceHUF491, 2, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            ' The value is rounded before the change check, so 0.125 is stored as 0.13; banker's
            ' rounding would give 0.12. Two inputs that differ only beyond the second decimal
            ' therefore count as the same value.
            SetPropertyValue(Of Double)("BallanceHUF491", _BallanceHUF491, Math.Round(value, 2, MidpointRounding.AwayFromZero))
        End Set
    End Property

    ''' <summary>
    ''' The opening balance follows the same two-decimal rule and is stored as given, not derived
    ''' from other fields.
    ''' </summary>
    Private _BallanceHUFOpen As Double
    Public Property BallanceHUFOpen As Double
        Get
            Return Math.Round(_BallanceHUFOpen, 2, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("BallanceHUFOpen", _BallanceHUFOpen, Math.Round(value, 2, MidpointRounding.AwayFromZero))
        End Set
    End Property

    ''' <summary>
    ''' The opening BallanceHUF491 figure, stored independently of BallanceHUF491 and rounded the
    ''' same way.
    ''' </summary>
    Private _BallanceHUF491Open As Double
    Public Property BallanceHUF491Open As Double
        Get
            Return Math.Round(_BallanceHUF491Open, 2, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("BallanceHUF491Open", _BallanceHUF491Open, Math.Round(value, 2, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Private _DebitAmountHUF As Double
    Public Property DebitAmountHUF As Double
        Get
            Return Math.Round(_DebitAmountHUF, 2, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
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
    ''' The period balance is not computed from DebitAmountHUF and CreditAmountHUF here; it holds
    ''' whatever value was assigned.
    ''' </summary>
    Private _BallanceHUF As Double
    Public Property BallanceHUF As Double
        Get
            Return Math.Round(_BallanceHUF, 2, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("BallanceHUF", _BallanceHUF, Math.Round(value, 2, MidpointRounding.AwayFromZero))
        End Set
    End Property

    ''' <summary>
    ''' The closing balance is likewise stored as given rather than computed from the opening
    ''' balance and the period movements.
    ''' </summary>
    Private _BallanceHUFClose As Double
    Public Property BallanceHUFClose As Double
        Get
            Return Math.Round(_BallanceHUFClose, 2, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("BallanceHUFClose", _BallanceHUFClose, Math.Round(value, 2, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Public ReadOnly Property ShortNameFormatted As String
        Get
            Dim str As String = ""
            ' Three spaces for each character of AccountNumber, so a two-character number is
            ' indented by 6 spaces. A number that is Nothing gives no indent, because Len returns
            ' 0.
            For i As Integer = 1 To Len(Me.AccountNumber) Step 1
                str = str + "   "
            Next
            Return str + Me.ShortName
        End Get
    End Property

    Public ReadOnly Property LevelNumber As Long
        Get
            ' The level is the length of the account number, and 0 when the number is unset.
            Return Len(Me.AccountNumber)
        End Get
    End Property

End Class

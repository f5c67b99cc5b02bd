' Persistent summary row of a trial balance, attached to one TrialBalanceHeader. It holds an
' account number, a short name, an owner, an eAccountSum category and five HUF amounts: opening
' balance, debit, credit, balance and closing balance. The amounts are plain stored Doubles and
' nothing in the class derives one from another, so the code that fills a row decides how they
' relate. RowIndex is likewise a stored Long that is set from outside rather than generated here.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<DeferredDeletion(False)> _
Public Class TrialBalanceSum
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _TrialBalanceHeader As TrialBalanceHeader
    ''' <summary>
    ''' Reference side of the TrialBalanceHeader-TrialBalanceSum association. Assigning a header
    ''' through SetPropertyValue also places this row in that header's collection, and assigning
    ''' Nothing detaches it.
    ''' </summary>
    <Association("TrialBalanceHeader-TrialBalanceSum", GetType(TrialBalanceHeader))> _
    Public Property TrialBalanceHeader() As TrialBalanceHeader
        Get
            Return _TrialBalanceHeader
        End Get
        Set(ByVal value As TrialBalanceHeader)
            SetPropertyValue(Of TrialBalanceHeader)("TrialBalanceHeader", _TrialBalanceHeader, value)
        End Set
    End Property
    Public Property RowIndex() As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("RowIndex", _RowIndex, value)
        End Set
    End Property
    Private _RowIndex As Long
    Private _AccountSum As eAccountSum
    Public Property AccountSum() As eAccountSum
        Get
            Return _AccountSum
        End Get
        Set(ByVal value As eAccountSum)
            SetPropertyValue(Of eAccountSum)("AccountSum", _AccountSum, value)
        End Set
    End Property
    Private _AccountNumber As String
    Public Property AccountNumber() As String
        Get
            Return _AccountNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("AccountNumber", _AccountNumber, value)
        End Set
    End Property
    Private _ShortName As String
    <Size(255)> _
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property
    Private _CustomersFrom As CustomersFrom
    ''' <summary>
    ''' The property is named CustomersForm, while its field and type use CustomersFrom. The name
    ''' passed to SetPropertyValue, and any criteria or model entries that refer to this property,
    ''' must use CustomersForm.
    ''' </summary>
    Public Property CustomersForm() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersForm", _CustomersFrom, value)
        End Set
    End Property
    Private _BallanceHUFOpen As Double
    Public Property BallanceHUFOpen() As Double
        Get
            Return _BallanceHUFOpen
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceHUFOpen", _BallanceHUFOpen, value)
        End Set
    End Property
    Private _DebitAmountHUF As Double
    Public Property DebitAmountHUF() As Double
        Get
            Return _DebitAmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("DebitAmountHUF", _DebitAmountHUF, value)
        End Set
    End Property
    Private _CreditAmountHUF As Double
    Public Property CreditAmountHUF() As Double
        Get
            Return _CreditAmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("CreditAmountHUF", _CreditAmountHUF, value)
        End Set
    End Property
    Private _BallanceHUF As Double
    Public Property BallanceHUF() As Double
        Get
            Return _BallanceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceHUF", _BallanceHUF, value)
        End Set
    End Property
    Private _BallanceHUFClose As Double
    Public Property BallanceHUFClose() As Double
        Get
            Return _BallanceHUFClose
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceHUFClose", _BallanceHUFClose, value)
        End Set
    End Property
End Class

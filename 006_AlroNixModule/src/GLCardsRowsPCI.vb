Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo

''' <summary>
''' Rows are not offered in navigation or the New menu. DeferredDeletion(False) makes a delete
''' remove the record at once instead of marking it deleted.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False), DeferredDeletion(False)>
Public Class GLCardsRowsPCI
    Inherits BaseObject
    'BO to store old versions of transactions sum. IN and sum OUT by Card Status and PCI Type, type eGLCard calculated by rule: IN-OUT

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    ''' <summary>
    ''' The header side must declare the same association name, or XPO cannot pair this
    ''' reference with the header's row collection.
    ''' </summary>
    <Association("GLCardsHeader-GLCardsRowsPCI", GetType(GLCardsHeader))>
    Public Property GLCardsHeader As GLCardsHeader
        Get
            Return _GLCardsHeader
        End Get
        Set(ByVal value As GLCardsHeader)
            SetPropertyValue(Of GLCardsHeader)("GLCardsHeader", _GLCardsHeader, value)
        End Set
    End Property
    Dim _GLCardsHeader As GLCardsHeader

    Public Property Customers As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property
    Dim _Customers As Customers

    Public Property PartnerType As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(ByVal value As ePartnerType)
            SetPropertyValue("PartnerType", _PartnerType, value)
        End Set
    End Property
    Dim _PartnerType As ePartnerType

    Public Property ConnectInfo As String
        Get
            Return _ConnectInfo
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ConnectInfo", _ConnectInfo, value)
        End Set
    End Property
    Dim _ConnectInfo As String

    'GL Сумма по дебету в валюте операции по транзакциям CARD
    Public Property BallanceHUF_Card_Debit As Double
        Get
            Return _BallanceHUF_Card_Debit
        End Get
        Set(ByVal value As Double)
            ' Amounts are Double and stored unrounded, so sums over many rows may carry small
            ' binary fractions. Compare them with a tolerance rather than for exact equality.
            SetPropertyValue("BallanceHUF_Card_Debit", _BallanceHUF_Card_Debit, value)
        End Set
    End Property
    Dim _BallanceHUF_Card_Debit As Double

    'GL Сумма по кредиту в валюте операции по транзакциям CARD
    Public Property BallanceHUF_Card_Credit As Double
        Get
            Return _BallanceHUF_Card_Credit
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("BallanceHUF_Card_Credit", _BallanceHUF_Card_Credit, value)
        End Set
    End Property
    Dim _BallanceHUF_Card_Credit As Double

    'GL Сумма по дебету/кредиту в валюте операции по транзакциям CARD PCI по формуле: Debit - Credit
    Public Property BallanceHUF_Card As Double
        Get
            Return _BallanceHUF_Card
        End Get
        Set(ByVal value As Double)
            ' Nothing here derives this value from Debit and Credit, so it holds whatever is
            ' assigned. Whoever changes either side must reset it. For example, debit 1500 and
            ' credit 400 give 1100.
            SetPropertyValue("BallanceHUF_Card", _BallanceHUF_Card, value)
        End Set
    End Property
    Dim _BallanceHUF_Card As Double

    'GL Сумма по транзакциям PCI в валюте операции по транзакциям CARD PCI со статусом для PCI
    Public Property BallanceHUF_PCI As Double
        Get
            Return _BallanceHUF_PCI
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("BallanceHUF_PCI", _BallanceHUF_PCI, value)
        End Set
    End Property
    Dim _BallanceHUF_PCI As Double

    'Сумма различий в валюте операции по транзакциям PCI - BallanceHUF_Card
    Public Property DifferentHUF As Double
        Get
            Return _DifferentHUF
        End Get
        Set(ByVal value As Double)
            ' This value is also only stored. Following the comment above, PCI 1000 and card
            ' 1100 give -100, so a negative value means the card side is larger.
            SetPropertyValue("DifferentHUF", _DifferentHUF, value)
        End Set
    End Property
    Dim _DifferentHUF As Double
End Class

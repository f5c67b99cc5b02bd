' One account row of a SpecTranRevaluation. It holds the partner, partner type and connection
' info, plus balances in BallanceDEV and in HUF before and after revaluation, their HUF difference
' and the account's rate. All stored values are set from outside this class. The only logic is
' BallanceRateDiffImage, which picks an icon from the partner type and the sign of the HUF balance
' change. The row joins its parent through the SpecTranRevaluation-SpecTranRevaluationRowsAccounts
' association.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl


<DefaultClassOptions>
<DeferredDeletion(False)>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class SpecTranRevaluationRowsAccounts
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        'Place here your initialization code.
    End Sub

    Private _SpecTranRevaluation As SpecTranRevaluation
    ''' <summary>
    ''' Back reference that places this row in the parent's SpecTranRevaluationRowsAccounts
    ''' collection. The association name must match the parent's attribute exactly.
    ''' </summary>
    <Association("SpecTranRevaluation-SpecTranRevaluationRowsAccounts", GetType(SpecTranRevaluation))>
    Public Property SpecTranRevaluation() As SpecTranRevaluation
        Get
            Return _SpecTranRevaluation
        End Get
        Set(ByVal value As SpecTranRevaluation)
            SetPropertyValue(Of SpecTranRevaluation)("SpecTranRevaluation", _SpecTranRevaluation, value)
        End Set
    End Property

    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _Customers As Customers
    Public Property Customers As Customers
        Get
            Return _Customers
        End Get
        Set(value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

    Private _PartnerType As ePartnerType
    Public Property PartnerType As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(value As ePartnerType)
            SetPropertyValue(Of ePartnerType)("PartnerType", _PartnerType, value)
        End Set
    End Property

    Private _ConnectInfo As String
    Public Property ConnectInfo As String
        Get
            Return _ConnectInfo
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ConnectInfo", _ConnectInfo, value)
        End Set
    End Property

    ''' <summary>
    ''' The balances and the rate are stored exactly as given, with no rounding applied by this
    ''' class.
    ''' </summary>
    Private _BallanceDEV As Double
    Public Property BallanceDEV As Double
        Get
            Return _BallanceDEV
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("BallanceDEV", _BallanceDEV, value)
        End Set
    End Property

    Private _BallanceHUF As Double
    Public Property BallanceHUF As Double
        Get
            Return _BallanceHUF
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("BallanceHUF", _BallanceHUF, value)
        End Set
    End Property

    Private _BallanceHUF_Revaluation As Double
    Public Property BallanceHUF_Revaluation As Double
        Get
            Return _BallanceHUF_Revaluation
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("BallanceHUF_Revaluation", _BallanceHUF_Revaluation, value)
        End Set
    End Property

    ''' <summary>
    ''' This field is stored on its own. BallanceRateDiffImage recomputes the difference from the
    ''' two HUF balances instead of reading it, so the icon does not depend on this value.
    ''' </summary>
    Private _DifferenceHUF As Double
    Public Property DifferenceHUF As Double
        Get
            Return _DifferenceHUF
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("DifferenceHUF", _DifferenceHUF, value)
        End Set
    End Property

    ''' <summary>
    ''' The property is read-only and computed on every read, so it is not persisted. It is hidden
    ''' from detail views and appears only in lists.
    ''' </summary>
    <VisibleInDetailView(False)>
    Public ReadOnly Property BallanceRateDiffImage As Drawing.Image
        Get
            ' For receivables, a positive result of BallanceHUF minus BallanceHUF_Revaluation
            ' shows a red down arrow, and zero or a negative result shows a green up arrow. For
            ' example, 1000 before and 900 after gives 100, which shows the red down arrow.
            If Me.PartnerType = ePartnerType.eReceivables Then
                If Me.BallanceHUF - Me.BallanceHUF_Revaluation > 0 Then
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("nav_down_red").Image
                Else
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("nav_up_green").Image
                End If
            ElseIf Me.PartnerType = ePartnerType.ePayabels Then
                If Me.BallanceHUF - Me.BallanceHUF_Revaluation > 0 Then
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("nav_up_green").Image
                Else
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("nav_down_red").Image
                End If
            Else
                ' Any other partner type shows a neutral blue ball, whatever the balances are.
                Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("bullet_ball_glass_blue").Image
            End If
        End Get
    End Property

    Private _CurrencyRate_Account As Double
    Public Property CurrencyRate_Account As Double
        Get
            Return _CurrencyRate_Account
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("CurrencyRate_Account", _CurrencyRate_Account, value)
        End Set
    End Property

    Private _GLAccounts As GLAccounts
    ''' <summary>
    ''' The general ledger account stays persistent but is hidden from the UI by Browsable(False).
    ''' </summary>
    <Browsable(False)>
    Public Property GLAccounts As GLAccounts
        Get
            Return _GLAccounts
        End Get
        Set(value As GLAccounts)
            SetPropertyValue(Of GLAccounts)("GLAccounts", _GLAccounts, value)
        End Set
    End Property

End Class

' Maps the rows of the database object vv_WaitforRateDiff onto an XPLiteObject whose fields are
' bound by Persistent names to columns of the same names. Each row pairs account-side amount,
' balance and rate values with transaction-side in and out amounts, their account counterparts and
' difference columns. The only logic is an image chosen from PartnerType and RateDiffState.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports System.Linq
''' <summary>
''' XPLiteObject adds no deferred-deletion or optimistic-locking columns, so the mapped source needs
''' only the listed fields.
''' </summary>
<DefaultClassOptions(), Persistent("vv_WaitforRateDiff"), NavigationItem(False), CreatableItem(False)>
Public Class RateDiffView
    Inherits XPLiteObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage 
        ' Do not place any code here. 
    End Sub

    ''' <summary>
    ''' Key(True) makes XPO generate the Guid for new instances; for loaded rows the value comes
    ''' from the Oid column.
    ''' </summary>
    <Key(True), Persistent("Oid")>
    Public Oid As Guid

    <Persistent("CustomersFrom")>
    Public CustomersFrom As CustomersFrom

    <Persistent("PartnerType")>
    Public PartnerType As ePartnerType

    <Persistent("Customers")>
    Public Customers As Customers

    <Persistent("ConnectInfo")>
    Public ConnectInfo As String


    <Persistent("DateExecution_Account")>
    Public DateExecution_Account As DateTime

    <Persistent("CurrencyName_Account")>
    Public CurrencyName_Account As CurrencyName
    <Persistent("AmountDEV_Account")>
    Public AmountDEV_Account As Double
    <Persistent("BallanceDEV_Account")>
    Public BallanceDEV_Account As Double
    <Persistent("CurrencyRate_Account")>
    Public CurrencyRate_Account As Double
    <Persistent("LiquidAssets")>
    Public LiquidAssets As LiquidAssets

    <Persistent("DateExecution")>
    Public DateExecution As DateTime


    <Persistent("InAmountDEV")>
    Public InAmountDEV As Double
    <Persistent("OutAmountDEV")>
    Public OutAmountDEV As Double

    <Persistent("InAmountDEV2")>
    Public InAmountDEV2 As Double
    <Persistent("OutAmountDEV2")>
    Public OutAmountDEV2 As Double

    <Persistent("CurrencyRate")>
    Public CurrencyRate As Double

    <Persistent("InAmountHUF")>
    Public InAmountHUF As Double
    <Persistent("OutAmountHUF")>
    Public OutAmountHUF As Double

    <Persistent("InAmountHUF_Account")>
    Public InAmountHUF_Account As Double
    <Persistent("OutAmountHUF_Account")>
    Public OutAmountHUF_Account As Double

    <Persistent("InAmountHUF_Diff")>
    Public InAmountHUF_Diff As Double
    <Persistent("OutAmountHUF_Diff")>
    Public OutAmountHUF_Diff As Double

    ''' <summary>
    ''' Browsable(False) hides both fields from the UI, but RateDiffState still drives
    ''' BallanceRateDiffImage.
    ''' </summary>
    <Persistent("GLRowsRatediff"), Browsable(False)>
    Public GLRowsRatediff As Double
    <Persistent("RateDiffState"), Browsable(False)>
    Public RateDiffState As Long

#Region "Design"
    <VisibleInDetailView(False)>
    Public ReadOnly Property BallanceRateDiffImage() As Image
        Get
            ' For eReceivables, only a state of -1 gives the red down arrow; 0, 1 or any other
            ' value gives the green up arrow.
            If PartnerType = ePartnerType.eReceivables Then
                If RateDiffState = -1 Then Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("nav_down_red").Image
                Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("nav_up_green").Image
            ElseIf PartnerType = ePartnerType.ePayabels Then
                ' For ePayabels the test is reversed: only 1 gives the green up arrow, so 0 or -1
                ' gives the red down arrow. A state of 0 therefore shows green for a receivable
                ' but red for a payable.
                If RateDiffState = 1 Then Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("nav_up_green").Image
                Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("nav_down_red").Image
            End If
            ' Any other partner type gets the blue bullet, whatever RateDiffState holds.
            Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("bullet_ball_glass_blue").Image
        End Get
    End Property
#End Region

End Class

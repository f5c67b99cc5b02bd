' Persistent business object that holds one partner balance in two amounts, HUF and DEV, together
' with document, registry, invoice, account and ledger links. Assigning BallanceHUF or BallanceDEV
' in code, outside loading and saving, splits the value into a payable (_P) or receivable (_R)
' column by PartnerType and recomputes the net _B column. The HUF setter also derives
' BallanceState, BallanceRateDiff and RateDiffState, and BallanceRateDiffImage reads these to pick
' an icon. PartnerType, the currencies and BallanceDEV should be set before BallanceHUF, because
' the HUF setter reads all of them. DelayedDayLastConnected counts days from the linked invoice's
' payment date.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports System.Drawing
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo.Metadata


''' <summary>
''' The object is hidden from navigation and cannot be created from the UI; DeferredDeletion(False)
''' makes XPO delete rows physically instead of marking them deleted.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False), CreatableItem(False), DeferredDeletion(False)> _
Public Class PCIGroup
    Inherits BaseObject


    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' Runs only for newly created objects, not ones loaded from the database. Each assignment goes
    ''' through its setter, so the split and state logic runs using whatever PartnerType and
    ''' currencies hold at construction time.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        BallanceDEV = 0.0
        BallanceDEV_B = 0.0
        BallanceDEV_P = 0.0
        BallanceDEV_R = 0.0
        BallanceHUF = 0.0
        BallanceHUF_B = 0.0
        BallanceHUF_P = 0.0
        BallanceHUF_R = 0.0
        ' These two run after the BallanceHUF setter has derived them, so every new object starts
        ' with state 0 and rate difference -1 whatever that setter produced.
        BallanceState = 0
        BallanceRateDiff = -1
    End Sub
    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _Customers As Customers
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property
    ''' <summary>
    ''' Decides which split column (_P or _R) the balance setters fill and how RateDiffState is
    ''' signed.
    ''' </summary>
    Private _PartnerType As ePartnerType
    Public Property PartnerType() As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(ByVal value As ePartnerType)
            SetPropertyValue("PartnerType", _PartnerType, value)
        End Set
    End Property
    Private _ConnectInfo As String
    Public Property ConnectInfo() As String
        Get
            Return _ConnectInfo
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ConnectInfo", _ConnectInfo, value)
        End Set
    End Property
    Private _DocumentNumber As String = String.Empty
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property
    Private _RegistryNumber As String = String.Empty
    Public Property RegistryNumber() As String
        Get
            Return _RegistryNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RegistryNumber", _RegistryNumber, value)
        End Set
    End Property
    ''' <summary>
    ''' Fallback currency; it is consulted in the state logic only when CurrencyName_Account is
    ''' Nothing.
    ''' </summary>
    Private _CurrencyName As CurrencyName
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue("CurrencyName", _CurrencyName, value)
        End Set
    End Property
    Private _BallanceHUF As Double
    Public Property BallanceHUF() As Double
        Get
            Return _BallanceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("BallanceHUF", _BallanceHUF, value)
            ' Derived columns are recomputed only on assignments made in code, not while XPO fills
            ' the object from the database or saves it. This keeps the stored values exactly as
            ' loaded.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' Payables are stored negated and receivables as given. For any other partner type
                ' neither column changes, so it keeps its previous value.
                Select Case PartnerType
                    Case ePartnerType.ePayabels
                        BallanceHUF_P = value * -1
                    Case ePartnerType.eReceivables
                        BallanceHUF_R = value
                End Select

                ' Net is receivable minus payable, e.g. R = 12000 and P = 5000 give B = 7000. Both
                ' columns are read, so a column filled under an earlier PartnerType still counts
                ' here.
                BallanceHUF_B = BallanceHUF_R - BallanceHUF_P
                ' The flags are reset first because each branch below only sets them to
                ' non-default values.
                BallanceState = 0
                RateDiffState = 0
                BallanceRateDiff = 0
                ' The account currency takes precedence over CurrencyName when deciding how the
                ' balance is judged.
                If CurrencyName_Account IsNot Nothing Then
                    If _CurrencyName_Account.ShortName = "HUF" Then
                        ' A HUF account never has a rate difference. The balance counts as settled
                        ' when it rounds to zero at whole units with midpoint away from zero, e.g.
                        ' 0.4 gives settled but 0.5 rounds to 1 and does not.
                        BallanceRateDiff = -1
                        If Math.Round(value, 0, MidpointRounding.AwayFromZero) = 0 Then
                            BallanceState = 1
                        End If

                    Else

                        ' For a foreign account the DEV balance decides settlement at two
                        ' decimals. This reads the current BallanceDEV, so if it is assigned after
                        ' BallanceHUF the state is based on the old value.
                        If Math.Round(BallanceDEV, 2, MidpointRounding.AwayFromZero) = 0 Then
                            BallanceState = 1
                        End If
                        ' A rate difference means the foreign balance is cleared but HUF is not,
                        ' e.g. DEV 0.004 rounds to 0.00 while HUF 150 stays 150, giving
                        ' BallanceRateDiff = 1.
                        If Math.Round(value, 0, MidpointRounding.AwayFromZero) <> 0 And Math.Round(BallanceDEV, 2, MidpointRounding.AwayFromZero) = 0 Then
                            BallanceRateDiff = 1

                            ' The sign is reversed between the two partner types: a positive HUF
                            ' remainder gives -1 for receivables and 1 for payables. Other partner
                            ' types leave RateDiffState at 0.
                            If PartnerType = ePartnerType.eReceivables Then
                                If Math.Round(value, 0, MidpointRounding.AwayFromZero) > 0 Then
                                    RateDiffState = -1
                                Else
                                    RateDiffState = 1
                                End If
                            ElseIf PartnerType = ePartnerType.ePayabels Then
                                If Math.Round(value, 0, MidpointRounding.AwayFromZero) > 0 Then
                                    RateDiffState = 1
                                Else
                                    RateDiffState = -1
                                End If

                            End If


                        End If
                    End If

                Else
                    ' Without an account currency, BallanceRateDiff stays 0 rather than -1 even
                    ' for HUF, and only BallanceState is derived.
                    If CurrencyName IsNot Nothing Then
                        If CurrencyName.ShortName = "HUF" Then

                            If Math.Round(value, 0, MidpointRounding.AwayFromZero) = 0 Then
                                BallanceState = 1
                            End If
                        Else

                            If Math.Round(BallanceDEV, 2, MidpointRounding.AwayFromZero) = 0 Then
                                BallanceState = 1
                            End If
                        End If
                    Else
                        ' With no currency at all, the balance is judged like HUF, at whole units.
                        If Math.Round(value, 0, MidpointRounding.AwayFromZero) = 0 Then
                            BallanceState = 1
                        End If
                    End If
                End If
            End If
        End Set
    End Property
    Private _BallanceDEV As Double
    Public Property BallanceDEV() As Double
        Get
            Return _BallanceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("BallanceDEV", _BallanceDEV, value)
            ' Same loading and saving guard and the same P/R/B split as BallanceHUF, but no state
            ' flags are derived here. BallanceState therefore reflects a new DEV balance only
            ' after BallanceHUF is assigned again.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then

                Select Case PartnerType
                    Case ePartnerType.ePayabels
                        BallanceDEV_P = value * -1
                    Case ePartnerType.eReceivables
                        BallanceDEV_R = value
                End Select
                BallanceDEV_B = BallanceDEV_R - BallanceDEV_P

            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting a split column directly does not recompute the matching _B column; only the
    ''' BallanceHUF and BallanceDEV setters do that.
    ''' </summary>
    Private _BallanceHUF_P As Double
    Public Property BallanceHUF_P() As Double
        Get
            Return _BallanceHUF_P
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("BallanceHUF_P", _BallanceHUF_P, value)
        End Set
    End Property
    Private _BallanceDEV_P As Double
    Public Property BallanceDEV_P() As Double
        Get
            Return _BallanceDEV_P
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("BallanceDEV_P", _BallanceDEV_P, value)
        End Set
    End Property
    Private _BallanceHUF_R As Double
    Public Property BallanceHUF_R() As Double
        Get
            Return _BallanceHUF_R
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("BallanceHUF_R", _BallanceHUF_R, value)
        End Set
    End Property
    Private _BallanceDEV_R As Double
    Public Property BallanceDEV_R() As Double
        Get
            Return _BallanceDEV_R
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("BallanceDEV_R", _BallanceDEV_R, value)
        End Set
    End Property
    Private _BallanceHUF_B As Double
    Public Property BallanceHUF_B() As Double
        Get
            Return _BallanceHUF_B
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("BallanceHUF_B", _BallanceHUF_B, value)
        End Set
    End Property
    Private _BallanceDEV_B As Double
    Public Property BallanceDEV_B() As Double
        Get
            Return _BallanceDEV_B
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("BallanceDEV_B", _BallanceDEV_B, value)
        End Set
    End Property
    Private _DateCreated_Account As Date
    Public Property DateCreated_Account() As Date
        Get
            Return _DateCreated_Account
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateCreated_Account", _DateCreated_Account, value)
        End Set
    End Property
    Private _DatePayment_Account As Date
    Public Property DatePayment_Account() As Date
        Get
            Return _DatePayment_Account
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DatePayment_Account", _DatePayment_Account, value)
        End Set
    End Property
    Private _DateExecution_Account As Date
    Public Property DateExecution_Account() As Date
        Get
            Return _DateExecution_Account
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateExecution_Account", _DateExecution_Account, value)
        End Set
    End Property
    ''' <summary>
    ''' When set, this currency drives the HUF-or-foreign choice in the BallanceHUF setter and
    ''' enables rate-difference detection.
    ''' </summary>
    Private _CurrencyName_Account As CurrencyName
    Public Property CurrencyName_Account() As CurrencyName
        Get
            Return _CurrencyName_Account
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue("CurrencyName_Account", _CurrencyName_Account, value)
        End Set
    End Property

    Private _Paymode_Account As ePayMode
    Public Property Paymode_Account() As ePayMode
        Get
            Return _Paymode_Account
        End Get
        Set(ByVal value As ePayMode)
            SetPropertyValue("Paymode_Account", _Paymode_Account, value)


        End Set
    End Property
    Private _AmountHUF_Account As Double
    Public Property AmountHUF_Account() As Double
        Get
            Return _AmountHUF_Account
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountHUF_Account", _AmountHUF_Account, value)

        End Set
    End Property

    Private _AmountDEV_Account As Double
    Public Property AmountDEV_Account() As Double
        Get
            Return _AmountDEV_Account
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountDEV_Account", _AmountDEV_Account, value)
        End Set
    End Property
    ''' <summary>
    ''' 1 when the relevant balance rounds to zero, otherwise 0. It is written by the BallanceHUF
    ''' setter and AfterConstruction.
    ''' </summary>
    Private _BallanceState As Long
    Public Property BallanceState() As Long
        Get
            Return _BallanceState
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("BallanceState", _BallanceState, value)
        End Set
    End Property
    ''' <summary>
    ''' -1 for HUF accounts and new objects, 1 when a foreign balance is cleared but HUF is not, and
    ''' 0 otherwise.
    ''' </summary>
    Private _BallanceRateDiff As Long
    Public Property BallanceRateDiff() As Long

        Get
            Return _BallanceRateDiff
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("BallanceRateDiff", _BallanceRateDiff, value)
        End Set
    End Property
    ''' <summary>
    ''' -1, 0 or 1, signed by PartnerType and the sign of the HUF remainder; read by
    ''' BallanceRateDiffImage.
    ''' </summary>
    Private _RateDiffState As Long = 0
    Public Property RateDiffState() As Long
        Get
            Return _RateDiffState
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("RateDiffState", _RateDiffState, value)
        End Set
    End Property
    Private _ChartOfAccounts_Customers As ChartOfAccounts
    Private _DateLastConnected As Date
    Public Property DateLastConnected() As Date
        Get
            Return _DateLastConnected
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateLastConnected", _DateLastConnected, value)
        End Set
    End Property
    ''' <summary>
    ''' Has no setter, so the icon is chosen on each read. For receivables only -1 shows red down
    ''' and anything else, including 0, shows green up. For payables only 1 shows green up and
    ''' anything else shows red down; other partner types show a blue ball.
    ''' </summary>
    <VisibleInDetailView(False)>
    Public ReadOnly Property BallanceRateDiffImage() As System.Drawing.Image
        Get
            If PartnerType = ePartnerType.eReceivables Then
                If RateDiffState = -1 Then
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("nav_down_red").Image
                Else
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("nav_up_green").Image
                End If
            ElseIf PartnerType = ePartnerType.ePayabels Then
                If RateDiffState = 1 Then
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("nav_up_green").Image
                Else
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("nav_down_red").Image
                End If

            Else
                Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("bullet_ball_glass_blue").Image
            End If
        End Get
    End Property
    Private _Description As String
    ''' <summary>
    ''' Size(-1) maps the column to unlimited-length text instead of the default string size.
    ''' </summary>
    <DevExpress.Xpo.Size(-1)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    Private _InvoiceHeader As InvoiceHeader
    Public Property InvoiceHeader() As InvoiceHeader
        Get
            Return _InvoiceHeader
        End Get
        Set(ByVal value As InvoiceHeader)
            SetPropertyValue("InvoiceHeader", _InvoiceHeader, value)
        End Set
    End Property
    Private _RegistryHeader As RegistryHeader
    Public Property RegistryHeader() As RegistryHeader
        Get
            Return _RegistryHeader
        End Get
        Set(ByVal value As RegistryHeader)
            SetPropertyValue("RegistryHeader", _RegistryHeader, value)
        End Set
    End Property

    Private _GLAccounts As GLAccounts
    Public Property GLAccounts() As GLAccounts
        Get
            Return _GLAccounts
        End Get
        Set(ByVal value As GLAccounts)
            SetPropertyValue("GLAccounts", _GLAccounts, value)
        End Set
    End Property
    ''' <summary>
    ''' Whole days from the invoice's payment date to DateLastConnected, or to today when
    ''' DateLastConnected is still Date.MinValue, the default for an unset date. Time parts are
    ''' dropped, e.g. payment on the 10th and last connection on the 25th give 15. A connection
    ''' before the payment date gives a negative count, and no invoice gives 0.
    ''' </summary>
    Public ReadOnly Property DelayedDayLastConnected() As Long
        Get
            Dim _Now As Date = Now()
            If DateLastConnected <> Date.MinValue Then
                If InvoiceHeader IsNot Nothing Then
                    Return DateDiff(DateInterval.Day, InvoiceHeader.DatePayment.Date, DateLastConnected.Date)
                Else
                    Return 0
                End If
            Else
                If InvoiceHeader IsNot Nothing Then
                    Return DateDiff(DateInterval.Day, InvoiceHeader.DatePayment.Date, Now.Date)
                Else
                    Return 0
                End If
            End If
        End Get
    End Property
End Class

' Three business objects sit here: an in-memory parameter object for regenerating liquid-asset
' currency figures, persistent dated rate rows attached to a LiquidAssets record, and the header
' of a general-ledger year close and reopen. The header defaults to closing the previous calendar
' year and opening the current one, using server time. The first time a new header is saved, it
' creates five trial balance headers for the stages of the close. On every save it also makes sure
' a single GLMixed entry dated the last day of the closed year exists. All of these objects are
' created and saved in the header's own Session, and the header holds references to them.
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp


#Region "IAmountSplit"

#End Region

#Region "LiquidAsset"
''' <summary>
''' The NonPersistent attribute means this object is never stored; it only carries a LiquidAssets
''' record and a start date as input.
''' </summary>
<DefaultClassOptions(), NonPersistent(), NavigationItem(False), CreatableItem(False)> _
Public Class LiquidAssetsRegenerateCurrency
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Public Property LiquidAssets As LiquidAssets
    Public Property DateFrom As DateTime
End Class

#End Region

#Region "LiquidAssetsRate"
''' <summary>
''' Unlike the popup above, this class has no NonPersistent attribute, so each rate row is stored in
''' the database.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class LiquidAssetsRate
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ''' <summary>
    ''' This is the single-object end of the LiquidAssets-LiquidAssetsRate association, so each rate
    ''' row belongs to at most one LiquidAssets record. Setting it through SetPropertyValue lets XPO
    ''' keep the collection on the other end in step.
    ''' </summary>
    <Association("LiquidAssets-LiquidAssetsRate", GetType(LiquidAssets))> _
    Public Property LiquidAssets() As LiquidAssets
        Get
            Return _LiquidAssets
        End Get
        Set(ByVal value As LiquidAssets)
            SetPropertyValue("LiquidAssets", _LiquidAssets, value)
        End Set
    End Property
    Private _LiquidAssets As LiquidAssets
    Public Property DateExecution() As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property
    Private _DateExecution As DateTime
    ''' <summary>
    ''' Each row stores a forint amount (AmountHUF) and an AmountDEV amount for one execution date.
    ''' Nothing in this class links the two amounts or checks them against each other.
    ''' </summary>
    Public Property AmountHUF() As Double
        Get
            Return _AmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountHUF", _AmountHUF, value)
        End Set
    End Property
    Private _AmountHUF As Double
    Public Property AmountDEV() As Double
        Get
            Return _AmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountDEV", _AmountDEV, value)
        End Set
    End Property
    Private _AmountDEV As Double
End Class
#End Region

#Region "GLOpenCloseHeader"
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class GLOpenCloseHeader
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' The years come from the database server clock. If the server reads year Y, AccountYearClose
    ''' becomes Y-1 and AccountYearOpen becomes Y. The four stage flags are reset to False, which
    ''' matches their field initialisers.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        AccountYearClose = GeneralFunction.GetSQLTime(Session).Year - 1
        AccountYearOpen = GeneralFunction.GetSQLTime(Session).Year
        IsClosedBallance = False
        IsClosedSheetProfit = False
        IsDividend = False
        IsOpenNew = False
    End Sub
    ''' <summary>
    ''' Creation stamps and the trial balance headers are added only while the object is still new.
    ''' The GLMixed check below runs on every save, so an entry that is cleared later is recreated
    ''' the next time the header is saved.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user is reloaded by key in this header's own Session, so the stored
            ' reference belongs to the same session as the header.
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
            ' Only the before-close reference is tested. The five headers are created together as
            ' one group, so an existing before-close header skips all five.
            If TrialBalanceHeaderBeforeClose Is Nothing Then
                'Előtte
                TrialBalanceHeaderBeforeClose = New TrialBalanceHeader(Session)
                ' Every stage header gets the same CustomersFrom, the full calendar span of
                ' AccountYearClose (1 January to 31 December), eHeader date mode, query level 10
                ' and IsGLOpenClose = True. They differ only in the suffix added to ShortName. For
                ' example, a close year of Y gives each header the span 1 January Y to 31 December
                ' Y.
                TrialBalanceHeaderBeforeClose.CustomersFrom = CustomersFrom
                TrialBalanceHeaderBeforeClose.DateFrom = New Date(AccountYearClose, 1, 1)
                TrialBalanceHeaderBeforeClose.DateTo = New Date(AccountYearClose, 12, 31)
                TrialBalanceHeaderBeforeClose.GLReportDateExecutionMode = eDateExecutionMode.eHeader
                TrialBalanceHeaderBeforeClose.QueryLevel = 10
                TrialBalanceHeaderBeforeClose.ShortName = ShortName & " - zárás előtti főkönyvi kivonat"
                TrialBalanceHeaderBeforeClose.IsGLOpenClose = True
                ' Save is called on the header's Session in the middle of OnSaving, so each new
                ' stage header is saved together with the header itself.
                TrialBalanceHeaderBeforeClose.Save()
                'eredményszámlák zárása után
                TrialBalanceHeaderAfterClose_SheetProfit = New TrialBalanceHeader(Session)
                TrialBalanceHeaderAfterClose_SheetProfit.CustomersFrom = CustomersFrom
                TrialBalanceHeaderAfterClose_SheetProfit.DateFrom = New Date(AccountYearClose, 1, 1)
                TrialBalanceHeaderAfterClose_SheetProfit.DateTo = New Date(AccountYearClose, 12, 31)
                TrialBalanceHeaderAfterClose_SheetProfit.GLReportDateExecutionMode = eDateExecutionMode.eHeader
                TrialBalanceHeaderAfterClose_SheetProfit.QueryLevel = 10
                TrialBalanceHeaderAfterClose_SheetProfit.ShortName = ShortName & " - eredményszámlák zárása utáni főkönyvi kivonat"
                TrialBalanceHeaderAfterClose_SheetProfit.IsGLOpenClose = True
                TrialBalanceHeaderAfterClose_SheetProfit.Save()
                'Mérlegszámlák zárása után
                TrialBalanceHeaderAfterClose_Ballance = New TrialBalanceHeader(Session)
                TrialBalanceHeaderAfterClose_Ballance.CustomersFrom = CustomersFrom
                TrialBalanceHeaderAfterClose_Ballance.DateFrom = New Date(AccountYearClose, 1, 1)
                TrialBalanceHeaderAfterClose_Ballance.DateTo = New Date(AccountYearClose, 12, 31)
                TrialBalanceHeaderAfterClose_Ballance.GLReportDateExecutionMode = eDateExecutionMode.eHeader
                TrialBalanceHeaderAfterClose_Ballance.QueryLevel = 10
                TrialBalanceHeaderAfterClose_Ballance.ShortName = ShortName & " - mérlegszámlák zárása utáni főkönyvi kivonat"
                TrialBalanceHeaderAfterClose_Ballance.IsGLOpenClose = True
                TrialBalanceHeaderAfterClose_Ballance.Save()

                'Osztalék elszámolás után
                TrialBalanceHeaderAfterDividend = New TrialBalanceHeader(Session)
                TrialBalanceHeaderAfterDividend.CustomersFrom = CustomersFrom
                TrialBalanceHeaderAfterDividend.DateFrom = New Date(AccountYearClose, 1, 1)
                TrialBalanceHeaderAfterDividend.DateTo = New Date(AccountYearClose, 12, 31)
                TrialBalanceHeaderAfterDividend.GLReportDateExecutionMode = eDateExecutionMode.eHeader
                TrialBalanceHeaderAfterDividend.QueryLevel = 10
                TrialBalanceHeaderAfterDividend.ShortName = ShortName & " - osztalék elszámolás utáni főkönyvi kivonat"
                TrialBalanceHeaderAfterDividend.IsGLOpenClose = True
                TrialBalanceHeaderAfterDividend.Save()

                'Nyitás utáni
                TrialBalanceHeaderAfterOpen = New TrialBalanceHeader(Session)
                TrialBalanceHeaderAfterOpen.CustomersFrom = CustomersFrom
                TrialBalanceHeaderAfterOpen.DateFrom = New Date(AccountYearClose, 1, 1)
                TrialBalanceHeaderAfterOpen.DateTo = New Date(AccountYearClose, 12, 31)
                TrialBalanceHeaderAfterOpen.GLReportDateExecutionMode = eDateExecutionMode.eHeader
                TrialBalanceHeaderAfterOpen.QueryLevel = 10
                TrialBalanceHeaderAfterOpen.ShortName = ShortName & " - nyitás utáni főkönyvi kivonat"
                TrialBalanceHeaderAfterOpen.IsGLOpenClose = True
                TrialBalanceHeaderAfterOpen.Save()
            End If
        End If

        ' This method creates only the after-dividend GLMixed entry. The AfterClose_SheetProfit,
        ' AfterClose_Ballance and AfterOpen references are never assigned here.
        If GLMixed_AfterDividend Is Nothing Then
            GLMixed_AfterDividend = New GLMixed(Session)
            GLMixed_AfterDividend.CustomersFrom = CustomersFrom
            ' The execution, creation and payment dates are all set to 31 December of the closed
            ' year.
            GLMixed_AfterDividend.DateExecution = New Date(AccountYearClose, 12, 31)
            GLMixed_AfterDividend.DateCreated = GLMixed_AfterDividend.DateExecution
            GLMixed_AfterDividend.DatePayment = GLMixed_AfterDividend.DateExecution
            ' The currency is looked up by ShortName 'HUF'. If no currency with that name matches,
            ' FindObject returns Nothing and the entry is saved without a currency.
            GLMixed_AfterDividend.CurrencyName = Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            GLMixed_AfterDividend.Save()
        End If
    End Sub

    Private _ShortName As String
    Private _CustomersFrom As CustomersFrom
    Private _AccountYearClose As Long
    Private _AccountYearOpen As Long
    Private _ObjectCreated As DateTime
    Private _UserCreated As User
    ''' <summary>
    ''' IsEditable is the only flag that starts as True; no code in this class changes it.
    ''' </summary>
    Private _IsEditable As Boolean = True
    Private _IsClosedBallance As Boolean = False
    Private _IsClosedSheetProfit As Boolean = False
    Private _IsDividend As Boolean = False
    Private _IsOpenNew As Boolean = False
    Private _TrialBalanceHeaderBeforeClose As TrialBalanceHeader
    Private _TrialBalanceHeaderAfterClose_Ballance As TrialBalanceHeader
    Private _TrialBalanceHeaderAfterClose_SheetProfit As TrialBalanceHeader
    Private _TrialBalanceHeaderAfterDividend As TrialBalanceHeader
    Private _TrialBalanceHeaderAfterOpen As TrialBalanceHeader
    Private _GLMixed_AfterClose_SheetProfit As GLMixed
    Private _GLMixed_AfterClose_Ballance As GLMixed
    Private _GLMixed_AfterDividend As GLMixed
    ''' <summary>
    ''' This field is declared without a type, so it is Object. That is why the GLMixed_AfterOpen
    ''' setter calls SetPropertyValue(Of Object), and why the getter converts the value back to
    ''' GLMixed implicitly.
    ''' </summary>
    Private _GLMixed_AfterOpen

    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Public Property AccountYearClose As Long
        Get
            Return _AccountYearClose
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("AccountYearClose", _AccountYearClose, value)
        End Set
    End Property
    Public Property AccountYearOpen As Long
        Get
            Return _AccountYearOpen
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("AccountYearOpen", _AccountYearOpen, value)
        End Set
    End Property
    ''' <summary>
    ''' NonCloneable keeps XAF cloning from copying the stamp. A clone is a new object, so OnSaving
    ''' stamps it again with its own time and user.
    ''' </summary>
    <NonCloneable()> _
    Public Property ObjectCreated As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    <NonCloneable()> _
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
    Public Property IsEditable As Boolean
        Get
            Return _IsEditable
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsEditable", _IsEditable, value)
        End Set
    End Property
    Public Property IsClosedBallance As Boolean
        Get
            Return _IsClosedBallance
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsClosedBallance", _IsClosedBallance, value)
        End Set
    End Property
    Public Property IsClosedSheetProfit As Boolean
        Get
            Return _IsClosedSheetProfit
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsClosedSheetProfit", _IsClosedSheetProfit, value)
        End Set
    End Property
    Public Property IsDividend As Boolean
        Get
            Return _IsDividend
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsDividend", _IsDividend, value)
        End Set
    End Property
    Public Property IsOpenNew As Boolean
        Get
            Return _IsOpenNew
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsOpenNew", _IsOpenNew, value)
        End Set
    End Property
    ''' <summary>
    ''' The five trial balance header references are hidden from views because OnSaving fills them
    ''' in rather than the user.
    ''' </summary>
    <Browsable(False)> _
    Public Property TrialBalanceHeaderBeforeClose As TrialBalanceHeader
        Get
            Return _TrialBalanceHeaderBeforeClose
        End Get
        Set(ByVal value As TrialBalanceHeader)
            SetPropertyValue("TrialBalanceHeaderBeforeClose", _TrialBalanceHeaderBeforeClose, value)
        End Set
    End Property
    <Browsable(False)> _
    Public Property TrialBalanceHeaderAfterClose_Ballance As TrialBalanceHeader
        Get
            Return _TrialBalanceHeaderAfterClose_Ballance
        End Get
        Set(ByVal value As TrialBalanceHeader)
            SetPropertyValue("TrialBalanceHeaderAfterClose_Ballance", _TrialBalanceHeaderAfterClose_Ballance, value)
        End Set
    End Property
    <Browsable(False)> _
    Public Property TrialBalanceHeaderAfterClose_SheetProfit As TrialBalanceHeader
        Get
            Return _TrialBalanceHeaderAfterClose_SheetProfit
        End Get
        Set(ByVal value As TrialBalanceHeader)
            SetPropertyValue("TrialBalanceHeaderAfterClose_SheetProfit", _TrialBalanceHeaderAfterClose_SheetProfit, value)
        End Set
    End Property
    <Browsable(False)> _
    Public Property TrialBalanceHeaderAfterDividend As TrialBalanceHeader
        Get
            Return _TrialBalanceHeaderAfterDividend
        End Get
        Set(ByVal value As TrialBalanceHeader)
            SetPropertyValue("TrialBalanceHeaderAfterDividend", _TrialBalanceHeaderAfterDividend, value)
        End Set
    End Property
    <Browsable(False)> _
    Public Property TrialBalanceHeaderAfterOpen As TrialBalanceHeader
        Get
            Return _TrialBalanceHeaderAfterOpen
        End Get
        Set(ByVal value As TrialBalanceHeader)
            SetPropertyValue("TrialBalanceHeaderAfterOpen", _TrialBalanceHeaderAfterOpen, value)
        End Set
    End Property
    ''' <summary>
    ''' The four GLMixed references are hidden from detail, list and lookup views alike, so users
    ''' cannot view or edit them in the UI.
    ''' </summary>
    <VisibleInDetailView(False)> _
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public Property GLMixed_AfterClose_SheetProfit As GLMixed
        Get
            Return _GLMixed_AfterClose_SheetProfit
        End Get
        Set(ByVal value As GLMixed)
            SetPropertyValue("GLMixed_AfterClose_SheetProfit", _GLMixed_AfterClose_SheetProfit, value)
        End Set
    End Property
    <VisibleInDetailView(False)> _
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public Property GLMixed_AfterClose_Ballance As GLMixed
        Get
            Return _GLMixed_AfterClose_Ballance
        End Get
        Set(ByVal value As GLMixed)
            SetPropertyValue("GLMixed_AfterClose_Ballance", _GLMixed_AfterClose_Ballance, value)
        End Set
    End Property
    <VisibleInDetailView(False)> _
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public Property GLMixed_AfterDividend As GLMixed
        Get
            Return _GLMixed_AfterDividend
        End Get
        Set(ByVal value As GLMixed)
            SetPropertyValue("GLMixed_AfterDividend", _GLMixed_AfterDividend, value)
        End Set
    End Property
    <VisibleInDetailView(False)> _
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public Property GLMixed_AfterOpen As GLMixed
        Get
            Return _GLMixed_AfterOpen
        End Get
        Set(ByVal value As GLMixed)
            ' The generic Of Object overload is needed because the backing field is typed as
            ' Object, and ByRef passing requires the field type to match exactly.
            SetPropertyValue(Of Object)("GLMixed_AfterOpen", _GLMixed_AfterOpen, value)
        End Set
    End Property
End Class
#End Region

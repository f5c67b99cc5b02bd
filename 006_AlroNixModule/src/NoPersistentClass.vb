' Defines two non-persistent popup objects bound to an XPO session. InvoiceHoldPopup holds one
' InvoiceHeader and collects a payment date, a percentage and an amount. Appearance rules show the
' HUF or the DEV amount depending on the header's currency ShortName, and validation rules fire
' only in the aToTable_InvoiceHold_Contexts context. Setting row_Percent derives both amounts from
' the header's gross totals, so InvoiceHeader must be assigned before row_Percent.
' InvoiceRows_Changer_Popup only carries a date and five reference selections.
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Validation

''' <summary>
''' For a HUF header only row_AmountHUF shows, and for any other currency only row_AmountDEV shows.
''' Once the header is neither editable nor a proforma, the listed actions and the row_ input items
''' are hidden.
''' </summary>
<DefaultClassOptions(), NonPersistent(), NavigationItem(False), CreatableItem(False)>
<Appearance("Hide when CurrencyName is not HUF", AppearanceItemType:="ViewItem", Criteria:="InvoiceHeader.CurrencyName.ShortName='HUF'", TargetItems:="row_AmountDEV;", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Hide when CurrencyName is HUF", AppearanceItemType:="ViewItem", Criteria:="InvoiceHeader.CurrencyName.ShortName<>'HUF'", TargetItems:="row_AmountHUF;", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Hide when Finalized Action", AppearanceItemType:="Action", Criteria:="InvoiceHeader.IsEditable=False and InvoiceHeader.IsProforma=False", TargetItems:="aToTable_InvoiceHold;aToTableD_InvoiceHold;aBackToRowEdit_InvoiceHold;aUp_InvoiceHold;aDown_InvoiceHold", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Hide when Finalized ViewItem", AppearanceItemType:="ViewItem", Criteria:="InvoiceHeader.IsEditable=False and InvoiceHeader.IsProforma=False", TargetItems:="row_DatePayment;row_ShortName;row_AmountDEV;row_AmountHUF;row_Percent", Visibility:=ViewItemVisibility.Hide)>
Public Class InvoiceHoldPopup
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Source of the currency, totals and filter that every rule, calculation and the InvoiceHold
    ''' list below read through.
    ''' </summary>
    Private _InvoiceHeader As InvoiceHeader
    Public Property InvoiceHeader() As InvoiceHeader
        Get
            Return _InvoiceHeader
        End Get
        Set(ByVal value As InvoiceHeader)
            SetPropertyValue("InvoiceHeader", _InvoiceHeader, value)
        End Set
    End Property

    Private _row_DatePayment As DateTime
    ''' <summary>
    ''' Required only when validating the aToTable_InvoiceHold_Contexts context, not on every
    ''' commit.
    ''' </summary>
    <NonPersistent, RuleRequiredField("InvoiceHoldPopup-row_DatePayment", "aToTable_InvoiceHold_Contexts")>
    Public Property row_DatePayment() As DateTime
        Get
            Return _row_DatePayment
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("row_DatePayment", _row_DatePayment, value)
        End Set
    End Property

    Private _row_ShortName As String
    <NonPersistent>
    Public Property row_ShortName() As String
        Get
            Return _row_ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("row_ShortName", _row_ShortName, value)
        End Set
    End Property

    Private _row_AmountHUF As Double
    ''' <summary>
    ''' Must exceed zero, checked only for a HUF header; row_AmountDEV carries the inverse
    ''' TargetCriteria, so only the visible amount is validated.
    ''' </summary>
    <NonPersistent, RuleValueComparison("InvoiceHoldPopup-row_AmountHUF", "aToTable_InvoiceHold_Contexts", DevExpress.Persistent.Validation.ValueComparisonType.GreaterThan, "0", TargetCriteria:="InvoiceHeader.CurrencyName.ShortName='HUF'")>
    Public Property row_AmountHUF() As Double
        Get
            Return _row_AmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_AmountHUF", _row_AmountHUF, value)
        End Set
    End Property

    Private _row_AmountDEV As Double
    <NonPersistent, RuleValueComparison("InvoiceHoldPopup-row_AmountDEV", "aToTable_InvoiceHold_Contexts", DevExpress.Persistent.Validation.ValueComparisonType.GreaterThan, "0", TargetCriteria:="InvoiceHeader.CurrencyName.ShortName<>'HUF'")>
    Public Property row_AmountDEV() As Double
        Get
            Return _row_AmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_AmountDEV", _row_AmountDEV, value)
        End Set
    End Property

    Private _row_Percent As Double
    ''' <summary>
    ''' The 1 to 99 range applies only at validation in that context; the setter calculates with any
    ''' value it receives.
    ''' </summary>
    <NonPersistent, RuleRange("InvoiceHoldPopup", "aToTable_InvoiceHold_Contexts", "1", "99")>
    Public Property row_Percent() As Double
        Get
            Return _row_Percent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_Percent", _row_Percent, value)
            ' Amounts are derived only outside XPO loading and saving. Example: 30 percent of
            ' TotalBruttoHUF 12345 is 3703.5, rounded away from zero to 3704; 30 percent of
            ' TotalBruttoDEV 99.99 is 29.997, rounded to two places as 30.00.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' Reads InvoiceHeader without a null check, so the header must be set first;
                ' assigning through the properties raises change notifications.
                Me.row_AmountHUF = Math.Round(Me.InvoiceHeader.TotalBruttoHUF * (value / 100), 0, MidpointRounding.AwayFromZero)
                Me.row_AmountDEV = Math.Round(Me.InvoiceHeader.TotalBruttoDEV * (value / 100), 2, MidpointRounding.AwayFromZero)
            End If
        End Set
    End Property

    <VisibleInListView(False), VisibleInLookupListView(False)>
    Public ReadOnly Property InvoiceHold() As XPCollection(Of InvoiceHold)
        Get
            ' Builds a fresh collection on every read, selecting InvoiceHold rows whose
            ' InvoiceHeader equals this popup's header, with an empty sort list.
            Return New XPCollection(Of InvoiceHold)(Session, CriteriaOperator.Parse("InvoiceHeader=?", InvoiceHeader), New DevExpress.Xpo.SortProperty() {})
        End Get
    End Property

End Class

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), NonPersistent()>
Public Class InvoiceRows_Changer_Popup
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Auto-properties bypass SetPropertyValue, so their changes are not reported through XPO
    ''' change tracking.
    ''' </summary>
    Public Property DateExecution() As Date

    Public Property Controlling() As Controlling

    Public Property CostPlace() As CostPlace

    Public Property CostHolder() As CostHolder

    Public Property UniqueObjects() As UniqueObjects

    Public Property JobNumberObjects() As JobNumberObjects

End Class

' Persisted VAT rate definition holding a rate (KeyValue, or InversKeyValue when InversState is
' set), default-use flags, report field identifiers and posting accounts for incoming and outgoing
' entries. Two appearance rules show only the rate field that matches InversState. The InversState
' setter also zeroes the other field during editing, so only one of them holds a value. Accounts
' can be overridden per account year through the associated VATYear rows. GetChartOfAccounts
' returns the year-specific account when a row matches, otherwise the account stored on the VAT
' itself.
Imports System
Imports System.ComponentModel
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors

''' <summary>
''' The rules read the current InversState: True hides KeyValue, False hides InversKeyValue.
''' ImmediatePostData on InversState makes the view re-evaluate them as soon as the value changes.
''' </summary>
<DefaultClassOptions> _
<NavigationItem("FinancialStock")> _
<Appearance("Hide KeyValue if InverState=True", _
AppearanceItemType:="ViewItem", TargetItems:="KeyValue", _
Criteria:="InversState=True", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide InversKeyValue if InverState=False", _
AppearanceItemType:="ViewItem", TargetItems:="InversKeyValue", _
Criteria:="InversState=False", Visibility:=ViewItemVisibility.Hide)> _
Public Class VAT
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Read-only and computed on each access, so XPO does not store it; a KeyValue of 0.27 gives
    ''' 27. It ignores InversKeyValue, so once InversState has been switched on through its setter
    ''' this reads 0.
    ''' </summary>
    Public ReadOnly Property KeyValuePercent() As Double
        Get
            Return Me.KeyValue * 100
        End Get
    End Property

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    Private _KeyValue As Double
    Public Property KeyValue() As Double
        Get
            Return _KeyValue
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("KeyValue", _KeyValue, value)
        End Set
    End Property

    ''' <summary>
    ''' Browsable(False) keeps both default accounts out of generated editors. They are the fallback
    ''' GetChartOfAccounts returns when no VATYear row matches the requested year.
    ''' </summary>
    Private _ChartOfAccountsOut As ChartOfAccounts
    <System.ComponentModel.Browsable(False)> _
    Public Property ChartOfAccountsOut() As ChartOfAccounts
        Get
            Return _ChartOfAccountsOut
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccountsOut", _ChartOfAccountsOut, value)
        End Set
    End Property

    Private _ChartOfAccountsIn As ChartOfAccounts
    <System.ComponentModel.Browsable(False)> _
    Public Property ChartOfAccountsIn() As ChartOfAccounts
        Get
            Return _ChartOfAccountsIn
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccountsIn", _ChartOfAccountsIn, value)
        End Set
    End Property

    Private _ClaimState As Boolean
    Public Property ClaimState() As Boolean
        Get
            Return _ClaimState
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("ClaimState", _ClaimState, value)
        End Set
    End Property


    Private _Active As Boolean
    Public Property Active() As Boolean
        Get
            Return _Active
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Active", _Active, value)
        End Set
    End Property

    Private _InversState As Boolean = False
    <ImmediatePostData()> _
    Public Property InversState() As Boolean
        Get
            Return _InversState
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("InversState", _InversState, value)
            ' The zeroing runs only outside loading and saving. While the session loads or saves
            ' objects, property setters also run, and clearing the counterpart then would wipe a
            ' stored rate. It runs even if the value did not change. Example: switching
            ' InversState from False to True sets KeyValue to 0 and leaves InversKeyValue as
            ' entered.
            If Not Me.Session.IsObjectsLoading AndAlso Not Me.Session.IsObjectsSaving Then
                If value Then
                    Me.KeyValue = 0
                Else
                    Me.InversKeyValue = 0
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds the rate used when InversState is True. The InversState setter resets it to 0 when the
    ''' state is switched off outside loading or saving.
    ''' </summary>
    Private _InverskeyValue As Double
    Public Property InversKeyValue() As Double
        Get
            Return _InverskeyValue
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("InversKeyValue", _InverskeyValue, value)
        End Set
    End Property


    ''' <summary>
    ''' The DefaultFor flags are independent Booleans that start as False. This class does not keep
    ''' them exclusive, either across VAT rows or against each other.
    ''' </summary>
    Private _DefaultForBusinnes As Boolean = False
    Public Property DefaultForBusinnes() As Boolean
        Get
            Return _DefaultForBusinnes
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("DefaultForBusinnes", _DefaultForBusinnes, value)
        End Set
    End Property

    Private _DefaultForExternalEUNoVAT As Boolean = False
    Public Property DefaultForExternalEUNoVAT() As Boolean
        Get
            Return _DefaultForExternalEUNoVAT
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("DefaultForExternalEUNoVAT", _DefaultForExternalEUNoVAT, value)
        End Set
    End Property
   
    Private _DefaultForExternalOther As Boolean = False
    Public Property DefaultForExternalOther() As Boolean
        Get
            Return _DefaultForExternalOther
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("DefaultForExternalOther", _DefaultForExternalOther, value)
        End Set
    End Property

    Private _DefaultForInversVAT As Boolean = False
    Public Property DefaultForInversVAT() As Boolean
        Get
            Return _DefaultForInversVAT
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("DefaultForInversVAT", _DefaultForInversVAT, value)
        End Set
    End Property

    ''' <summary>
    ''' The XML65A strings come in In/Out, BaseValue/Value and Sum variants. They are stored as
    ''' given; nothing in this class reads or validates them.
    ''' </summary>
    Private _XML65AFieldIDBaseValueIn As String
    Public Property XML65AFieldIDBaseValueIn() As String
        Get
            Return _XML65AFieldIDBaseValueIn
        End Get
        Set(ByVal value As String)
            SetPropertyValue("XML65AFieldIDBaseValueIn", _XML65AFieldIDBaseValueIn, value)
        End Set
    End Property

    Private _XML65AFieldIDValueIn As String
    Public Property XML65AFieldIDValueIn() As String
        Get
            Return _XML65AFieldIDValueIn
        End Get
        Set(ByVal value As String)
            SetPropertyValue("XML65AFieldIDValueIn", _XML65AFieldIDValueIn, value)
        End Set
    End Property

    Private _XML65AFieldIDBaseValueOut As String
    Public Property XML65AFieldIDBaseValueOut() As String
        Get
            Return _XML65AFieldIDBaseValueOut
        End Get
        Set(ByVal value As String)
            SetPropertyValue("XML65AFieldIDBaseValueOut", _XML65AFieldIDBaseValueOut, value)
        End Set
    End Property

    Private _XML65AFieldIDValueOut As String
    Public Property XML65AFieldIDValueOut() As String
        Get
            Return _XML65AFieldIDValueOut
        End Get
        Set(ByVal value As String)
            SetPropertyValue("XML65AFieldIDValueOut", _XML65AFieldIDValueOut, value)
        End Set
    End Property

    Private _XML65AFieldIDBaseValueInSum As String
    Public Property XML65AFieldIDBaseValueInSum() As String
        Get
            Return _XML65AFieldIDBaseValueInSum
        End Get
        Set(ByVal value As String)
            SetPropertyValue("XML65AFieldIDBaseValueInSum", _XML65AFieldIDBaseValueInSum, value)
        End Set
    End Property

    Private _XML65AFieldIDValueInSum As String
    Public Property XML65AFieldIDValueInSum() As String
        Get
            Return _XML65AFieldIDValueInSum
        End Get
        Set(ByVal value As String)
            SetPropertyValue("XML65AFieldIDValueInSum", _XML65AFieldIDValueInSum, value)
        End Set
    End Property

    Private _XML65AFieldIDBaseValueOutSum As String
    Public Property XML65AFieldIDBaseValueOutSum() As String
        Get
            Return _XML65AFieldIDBaseValueOutSum
        End Get
        Set(ByVal value As String)
            SetPropertyValue("XML65AFieldIDBaseValueOutSum", _XML65AFieldIDBaseValueOutSum, value)
        End Set
    End Property

    Private _XML65AFieldIDValueOutSum As String
    Public Property XML65AFieldIDValueOutSum() As String
        Get
            Return _XML65AFieldIDValueOutSum
        End Get
        Set(ByVal value As String)
            SetPropertyValue("XML65AFieldIDValueOutSum", _XML65AFieldIDValueOutSum, value)
        End Set
    End Property

    Private _VATBag As String
    Public Property VATBag() As String
        Get
            Return _VATBag
        End Get
        Set(ByVal value As String)
            SetPropertyValue("VATBag", _VATBag, value)
        End Set
    End Property

    ''' <summary>
    ''' Pairs with VATYear.VAT under the same association name. GetCollection returns the
    ''' XPO-managed collection, so adding a VATYear here sets its VAT reference, and setting that
    ''' reference adds the row here.
    ''' </summary>
    <Association("VAT-VATYear", GetType(VATYear))> _
    <VisibleInLookupListView(False)> _
    <VisibleInListView(False)> _
    Public ReadOnly Property VATYear() As XPCollection(Of VATYear)
        Get
            Return GetCollection(Of VATYear)("VATYear")
        End Get
    End Property

    ''' <summary>
    ''' Starts from this VAT's own In or Out account, then scans VATYear in collection order. The
    ''' first row whose AccountYear equals _AccountYear replaces it, even when that row's account is
    ''' Nothing. Any _VATMode other than eIn or eOut returns Nothing.
    ''' </summary>
    Public Function GetChartOfAccounts(ByVal _AccountYear As Long, ByVal _VATMode As eVATMode) As ChartOfAccounts
        GetChartOfAccounts = Nothing

        Select Case _VATMode
            Case eVATMode.eIn
                GetChartOfAccounts = Me.ChartOfAccountsIn

                ' Example: if VATYear holds rows for years A and B and _AccountYear is B, the
                ' result is B's ChartOfAccountsIn. A year with no row returns this VAT's
                ' ChartOfAccountsIn. Duplicate years resolve to the first row found.
                For Each obj As VATYear In Me.VATYear
                    If obj.AccountYear = _AccountYear Then
                        GetChartOfAccounts = obj.ChartOfAccountsIn
                        Exit For
                    End If
                Next

            Case eVATMode.eOut
                GetChartOfAccounts = Me.ChartOfAccountsOut

                For Each obj As VATYear In Me.VATYear
                    If obj.AccountYear = _AccountYear Then
                        GetChartOfAccounts = obj.ChartOfAccountsOut
                        Exit For
                    End If
                Next

        End Select


    End Function

End Class

' Persistent revaluation document for a CustomersFrom record at a closing date in a chosen
' currency, owning account rows and liquid asset rows through two associations. A new instance
' starts with DateClose set to now. Picking a currency then looks up the matching exchange rate
' for that date and prefills CurrencyRate. The first save stamps the creator and the creation
' time, and the Appearance rule keeps both fields read-only in views.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.SystemModule
Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance


''' <summary>
''' The criteria 1=1 is always true, so the ObjectCreated and UserCreated editors are disabled in
''' every state of the object.
''' </summary>
<DefaultClassOptions>
<DeferredDeletion(False)>
<NavigationItem(False)>
<CreatableItem(False)>
<Appearance("Disable UserCreated,ObjectCreated-SpecTranRevaluation", AppearanceItemType:="ViewItem", Enabled:=False, TargetItems:="ObjectCreated,UserCreated", Criteria:="1=1")>
    Public Class SpecTranRevaluation
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' The audit fields are set once, on the first save only.
        If Me.Session.IsNewObject(Me) Then
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Me.Session)
            ' Reloading the current user by key yields a User object from this session, so the
            ' persistent reference stays within one session.
            Me.UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        'Place here your initialization code.
        If Me.Session.IsNewObject(Me) Then
            ' DateClose is the date that the currency rate lookup uses, so it should hold the
            ' intended date before a currency is picked. Changing it later does not refresh the
            ' rate.
            Me.DateClose = Now()
        End If
    End Sub

    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _DateClose As Date
    Public Property DateClose As Date
        Get
            Return _DateClose
        End Get
        Set(value As Date)
            SetPropertyValue("DateClose", _DateClose, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Private _CurrencyName As CurrencyName
    ''' <summary>
    ''' ImmediatePostData posts the currency to the object as soon as the user picks it, so the rate
    ''' filled in by the setter shows up at once.
    ''' </summary>
    <ImmediatePostData(True)>
    Public Property CurrencyName As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("CurrencyName", _CurrencyName, value)
            ' The lookup runs only for edits, not while the session is loading or saving objects,
            ' and not when the currency is cleared to Nothing.
            If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving AndAlso value IsNot Nothing Then
                ' Looks for a rate flagged IsMNB whose DateValid falls on the date part of
                ' DateClose and whose currency has the same ShortName. If no rate matches,
                ' CurrencyRate is left as it was.
                Dim ObjCurrencyRate As CurrencyRate = Me.Session.FindObject(Of CurrencyRate)(CriteriaOperator.Parse("IsMNB=True and GetDate(DateValid)=? and CurrencyName.ShortName=?", Me.DateClose.Date, value.ShortName))
                If ObjCurrencyRate IsNot Nothing Then
                    ' RateAverage is copied only while CurrencyRate is still 0, so a rate already
                    ' entered or fetched is kept. For example, once one currency has filled in its
                    ' rate, switching to another currency leaves that first rate in place.
                    If Me.CurrencyRate = 0 Then
                        Me.CurrencyRate = ObjCurrencyRate.RateAverage
                    End If
                End If
            End If
        End Set
    End Property

    Private _CurrencyRate As Double
    Public Property CurrencyRate As Double
        Get
            Return _CurrencyRate
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("CurrencyRate", _CurrencyRate, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    <NonCloneable()>
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As User
    <NonCloneable()>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    ''' <summary>
    ''' Per-account rows of this revaluation; each row joins by setting its SpecTranRevaluation back
    ''' reference, and the collection is hidden in list views.
    ''' </summary>
    <Association("SpecTranRevaluation-SpecTranRevaluationRowsAccounts", GetType(SpecTranRevaluationRowsAccounts))>
    <VisibleInListView(False)>
    Public ReadOnly Property SpecTranRevaluationRowsAccounts As XPCollection(Of SpecTranRevaluationRowsAccounts)
        Get
            Return GetCollection(Of SpecTranRevaluationRowsAccounts)("SpecTranRevaluationRowsAccounts")
        End Get
    End Property

    ''' <summary>
    ''' Liquid asset rows of the revaluation, joined through their own association name.
    ''' </summary>
    <Association("SpecTranRevaluation-SpecTranRevaluationLiquidAssets", GetType(SpecTranRevaluationLiquidAssets))>
    Public ReadOnly Property SpecTranRevaluationLiquidAssets As XPCollection(Of SpecTranRevaluationLiquidAssets)
        Get
            Return GetCollection(Of SpecTranRevaluationLiquidAssets)("SpecTranRevaluationLiquidAssets")
        End Get
    End Property


End Class

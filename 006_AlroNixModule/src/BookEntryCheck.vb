' Holds the parameters of a book entry check: an account year, a leaf account, controlling
' dimensions and an optional execution date. None of them is saved to the database. Two flags
' drive the detail view through appearance rules. A manager check hides ChartOfAccounts, and
' DateExecution stays hidden unless date filtering is switched on. A validation rule limits
' Controlling to nodes that have no children.
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.Validation
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' The criteria rule accepts only a Controlling whose Children count is zero. With
''' SkipNullOrEmptyValues set to False, the rule is not skipped when Controlling is empty.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), DeferredDeletion(False)>
<RuleCriteria("RuleCriteria BookEntryCheck-Controlling", "*", "Controlling.Children.Count=0", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)>
<Appearance("Hide ChartOfAccounts when IsManagerCheck=True", AppearanceItemType.ViewItem, "IsManagerCheck=True", Visibility:=ViewItemVisibility.Hide, TargetItems:="ChartOfAccounts")>
<Appearance("Hide DateExecution when IsDateExecution=False", AppearanceItemType.ViewItem, "IsDateExecution=False", Visibility:=ViewItemVisibility.Hide, TargetItems:="DateExecution")>
Public Class BookEntryCheck
    Inherits BaseObject

#Region "ctor"
    ''' <summary>
    ''' Both flags start False, so a new check shows ChartOfAccounts and hides DateExecution until
    ''' the user turns date filtering on.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        IsManagerCheck = False
        IsDateExecution = False
    End Sub

#End Region

#Region "Non-persistent"
    Private _ChartOfAccountsYear As ChartOfAccountsYear
    ''' <summary>
    ''' NonPersistent keeps the value only in this instance, and it is lost when the object is
    ''' reloaded; every property in this region behaves the same way.
    ''' </summary>
    <NonPersistent()>
    Public Property ChartOfAccountsYear As ChartOfAccountsYear
        Get
            Return _ChartOfAccountsYear
        End Get
        Set(ByVal Value As ChartOfAccountsYear)
            _ChartOfAccountsYear = Value
        End Set
    End Property

    Private _ChartOfAccounts As ChartOfAccounts
    ''' <summary>
    ''' DataSourceCriteria limits the lookup to accounts whose IsParent is False, so only leaf
    ''' accounts can be picked.
    ''' </summary>
    <NonPersistent(), DataSourceCriteria("IsParent=False")>
    Public Property ChartOfAccounts As ChartOfAccounts
        Get
            Return _ChartOfAccounts
        End Get
        Set(ByVal Value As ChartOfAccounts)
            _ChartOfAccounts = Value
        End Set
    End Property

    Private _JobNumberObjects As JobNumberObjects
    <NonPersistent()>
    Public Property JobNumberObjects As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(ByVal Value As JobNumberObjects)
            _JobNumberObjects = Value
        End Set
    End Property

    Private _CostHolder As CostHolder
    <NonPersistent()>
    Public Property CostHolder As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(ByVal Value As CostHolder)
            _CostHolder = Value
        End Set
    End Property

    Private _CostPlace As CostPlace
    <NonPersistent()>
    Public Property CostPlace As CostPlace
        Get
            Return _CostPlace
        End Get
        Set(ByVal Value As CostPlace)
            _CostPlace = Value
        End Set
    End Property

    Private _UniqueObjects As UniqueObjects
    <NonPersistent()>
    Public Property UniqueObjects As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(ByVal Value As UniqueObjects)
            _UniqueObjects = Value
        End Set
    End Property

    Private _Controlling As Controlling
    <NonPersistent()>
    Public Property Controlling As Controlling
        Get
            Return _Controlling
        End Get
        Set(ByVal Value As Controlling)
            _Controlling = Value
        End Set
    End Property

    Private _IsManagerCheck As Boolean
    ''' <summary>
    ''' Browsable(False) keeps this flag out of the UI, so only code sets it. ImmediatePostData
    ''' sends each change to the view at once, so the ChartOfAccounts appearance rule is
    ''' re-evaluated without a save.
    ''' </summary>
    <NonPersistent(), Browsable(False), ImmediatePostData()>
    Public Property IsManagerCheck As Boolean
        Get
            Return _IsManagerCheck
        End Get
        Set(ByVal Value As Boolean)
            _IsManagerCheck = Value
        End Set
    End Property

    Private _IsDateExecution As Boolean
    ''' <summary>
    ''' ImmediatePostData lets toggling this flag show or hide the DateExecution editor as soon as
    ''' the value changes.
    ''' </summary>
    <NonPersistent(), ImmediatePostData()>
    Public Property IsDateExecution As Boolean
        Get
            Return _IsDateExecution
        End Get
        Set(ByVal Value As Boolean)
            _IsDateExecution = Value
        End Set
    End Property

    Private _DateExecution As Date
    ''' <summary>
    ''' The constructor never sets this field, so it holds the default Date value until assigned. It
    ''' is shown only while IsDateExecution is True.
    ''' </summary>
    <NonPersistent()>
    Public Property DateExecution As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal Value As Date)
            _DateExecution = Value
        End Set
    End Property

#End Region

End Class

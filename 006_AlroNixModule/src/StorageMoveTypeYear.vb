Imports Microsoft.VisualBasic
Imports System
Imports System.Linq
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Maps a movement type and product group to a debit and a credit account. Hidden from
''' navigation and not creatable from the user interface.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class StorageMoveTypeYear
    Inherits BaseObject
    Private _StorageMoveType As StorageMoveType
    Private _DebitChartOfAccounts As ChartOfAccounts
    Private _CreditChartOfAccounts As ChartOfAccounts
    Private _ProductsGroups As ProductsGroups
    ''' <summary>
    ''' Save is refused without a product group. Debit and credit accounts are required the same
    ''' way, while StorageMoveType has no such rule.
    ''' </summary>
    <RuleRequiredField("StorageMoveType-ProductsGroups", DefaultContexts.Save)>
    Public Property ProductsGroups As ProductsGroups
        Get
            Return _ProductsGroups
        End Get
        Set(value As ProductsGroups)
            SetPropertyValue("ProductsGroups", _ProductsGroups, value)
        End Set
    End Property
    Public Sub New(ByVal session As Session)
        MyBase.New(session)

        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '   It is now OK to place your initialization code here.
        ' End If
        ' or as an alternative, move your initialization code into the AfterConstruction method.
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Here you can set your default values
    End Sub

    ''' <summary>
    ''' The many side of the "StorageMoveType-StorageMoveTypeYear" association. The other end
    ''' must use the same association name.
    ''' </summary>
    <Association("StorageMoveType-StorageMoveTypeYear", GetType(StorageMoveType))>
    Public Property StorageMoveType() As StorageMoveType
        Get
            Return _StorageMoveType
        End Get
        Set(ByVal value As StorageMoveType)
            SetPropertyValue("StorageMoveType", _StorageMoveType, value)
        End Set
    End Property

    ''' <summary>
    ''' Required on save, together with CreditChartOfAccounts and ProductsGroups.
    ''' </summary>
    <RuleRequiredField("StorageMoveType-DebitChartOfAccounts", DefaultContexts.Save)>
    Public Property DebitChartOfAccounts() As ChartOfAccounts
        Get
            Return _DebitChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("DebitChartOfAccounts", _DebitChartOfAccounts, value)
        End Set
    End Property

    <RuleRequiredField("StorageMoveType-CreditChartOfAccounts", DefaultContexts.Save)>
    Public Property CreditChartOfAccounts() As ChartOfAccounts
        Get
            Return _CreditChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("CreditChartOfAccounts", _CreditChartOfAccounts, value)
        End Set
    End Property

End Class

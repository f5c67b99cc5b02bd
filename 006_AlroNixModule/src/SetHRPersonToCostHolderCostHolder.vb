' Holds one in-memory row of the cost-holder list in the assignment dialog: a cost holder, the
' work percent shown for it, and a hidden MasterKey. Rows are created by the
' SetHRPersonToCostHolder cost-holder list getter. That getter copies its own MasterKey in and
' fills WorkPercent from a matching HRPersonCostHolder record when one exists.
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports System
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors

''' <summary>
''' The Appearance rule's criteria 1=1 is always true, so the OpenObject action is hidden for every
''' row.
''' </summary>
<DefaultClassOptions, NonPersistent, NavigationItem(False), CreatableItem(False), Appearance("Disable OpeneObject - SetHRPersonToCostHolderCostHolder", AppearanceItemType.Action, "1=1", TargetItems:="OpenObject", Visibility:=ViewItemVisibility.Hide)>
Public Class SetHRPersonToCostHolderCostHolder
    Inherits BaseObject

    ' Persistent Field
    Dim _MasterKey As Guid

    Dim _CostHolder As CostHolder

    Dim _WorkPercent As Double

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' In your constructor, you can assign values to properties depending on context 
        ' (is object being cloned, inherited or loaded from a database).
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Set DefaultValue to properties here, NOT for a constructor.
    End Sub
    <Browsable(False)>
    Public Property MasterKey As Guid
        Get
            Return _MasterKey
        End Get
        Set(value As Guid)
            SetPropertyValue("MasterKey", _MasterKey, value)
        End Set
    End Property

    Public Property CostHolder As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(value As CostHolder)
            SetPropertyValue("CostHolder", _CostHolder, value)
        End Set
    End Property

    ''' <summary>
    ''' Stays 0 when no HRPersonCostHolder matched the pair and both dates.
    ''' </summary>
    Public Property WorkPercent As Double
        Get
            Return _WorkPercent
        End Get
        Set(value As Double)
            SetPropertyValue("WorkPercent", _WorkPercent, value)
        End Set
    End Property
End Class

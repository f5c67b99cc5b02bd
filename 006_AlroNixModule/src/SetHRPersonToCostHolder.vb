' Backs a non-persistent dialog that shows work percentages between HR persons and cost holders
' for one exact DateFrom and DateTo period. Mode picks the direction: with Mode 0 the CostHolder
' property is the fixed side and the person list is shown, and with Mode 1 HRPerson is fixed and
' the cost-holder list is shown. Each list getter builds in-memory rows for every person or every
' cost holder in the session and fills WorkPercent from a matching HRPersonCostHolder record. The
' getters read Mode's fixed side, the dates and MasterKey at the moment of the read, so these must
' be set before the lists are shown.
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
''' The two Appearance rules each hide one list: Mode=1 hides the person list and Mode=0 hides the
''' cost-holder list, while any other Mode value leaves both lists visible.
''' </summary>
<DefaultClassOptions, NonPersistent, NavigationItem(False), CreatableItem(False)>
<Appearance("Hide SetHRPersonToCostHolderHRPerson when Mode=1", AppearanceItemType:="ViewItem", TargetItems:="SetHRPersonToCostHolderHRPerson", Criteria:="Mode=1", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Hide SetHRPersonToCostHolderCostHolder when Mode=0", AppearanceItemType:="ViewItem", TargetItems:="SetHRPersonToCostHolderCostHolder", Criteria:="Mode=0", Visibility:=ViewItemVisibility.Hide)>
Public Class SetHRPersonToCostHolder
    Inherits BaseObject

    ' Persistent Field
    Dim _Mode As Long

    Dim _HRPerson As HRPerson

    Dim _CostHolder As CostHolder

    Dim _DateFrom As Date

    Dim _DateTo As Date

    Dim _MasterKey As Guid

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
    Public Property Mode As Long
        Get
            Return _Mode
        End Get
        Set(value As Long)
            SetPropertyValue("Mode", _Mode, value)
        End Set
    End Property
    <Browsable(False)>
    Public Property MasterKey As Guid
        Get
            Return _MasterKey
        End Get
        Set(value As Guid)
            SetPropertyValue("MasterKey", _MasterKey, value)
        End Set
    End Property

    <Browsable(False)>
    Public Property HRPerson As HRPerson
        Get
            Return _HRPerson
        End Get
        Set(value As HRPerson)
            SetPropertyValue("HRPerson", _HRPerson, value)
        End Set
    End Property

    <Browsable(False)>
    Public Property CostHolder As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(value As CostHolder)
            SetPropertyValue("CostHolder", _CostHolder, value)
        End Set
    End Property


    Public Property DateFrom As Date
        Get
            Return _DateFrom
        End Get
        Set(value As Date)
            SetPropertyValue("DateFrom", _DateFrom, value)
        End Set
    End Property

    Public Property DateTo As Date
        Get
            Return _DateTo
        End Get
        Set(value As Date)
            SetPropertyValue("DateTo", _DateTo, value)
        End Set
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <Appearance("Disable OpeneObject - SetHRPersonToCostHolder", AppearanceItemType.Action, "1=1", TargetItems:="OpenObject", Visibility:=ViewItemVisibility.Hide)>
    Public ReadOnly Property SetHRPersonToCostHolderHRPerson() As DevExpress.Xpo.XPCollection(Of SetHRPersonToCostHolderHRPerson)
        Get
            ' The criteria 1=2 matches nothing, so the collection starts empty and holds only the
            ' rows added below.
            Dim retVal As New XPCollection(Of SetHRPersonToCostHolderHRPerson)(Session, CriteriaOperator.Parse("1=2"))
            ' InTransaction evaluates the always-true 1=1 criteria against the session, including
            ' changes not yet committed in it.
            Dim xpc As New XPCollection(Of HRPerson)(PersistentCriteriaEvaluationBehavior.InTransaction, Session, CriteriaOperator.Parse("1=1"))
            For Each prod As HRPerson In xpc
                Dim newItem As SetHRPersonToCostHolderHRPerson = New SetHRPersonToCostHolderHRPerson(Session)
                newItem.MasterKey = _MasterKey
                newItem.HRPerson = prod

                ' A match needs an equal cost holder, person, DateFrom and DateTo. Example: a
                ' stored link with the same dates and 50 gives this row 50, while one that differs
                ' only in DateTo is not found and the row keeps 0.
                Dim personCostHolder As HRPersonCostHolder = Session.FindObject(Of HRPersonCostHolder)(CriteriaOperator.Parse("CostHolder=? And HRPerson=? And DateFrom=? And DateTo=?", CostHolder, prod, DateFrom, DateTo))

                If Not personCostHolder Is Nothing Then
                    newItem.WorkPercent = personCostHolder.WorkPercent
                End If

                ' Rows are rebuilt on each read, so WorkPercent edits made on rows from an earlier
                ' read are not carried into a later one.
                retVal.Add(newItem)
            Next
            Return retVal
        End Get
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property SetHRPersonToCostHolderCostHolder() As DevExpress.Xpo.XPCollection(Of SetHRPersonToCostHolderCostHolder)
        Get
            Dim retVal As New XPCollection(Of SetHRPersonToCostHolderCostHolder)(Session, CriteriaOperator.Parse("1=2"))
            Dim xpc As New XPCollection(Of CostHolder)(PersistentCriteriaEvaluationBehavior.InTransaction, Session, CriteriaOperator.Parse("1=1"))
            For Each prod As CostHolder In xpc
                Dim newItem As SetHRPersonToCostHolderCostHolder = New SetHRPersonToCostHolderCostHolder(Session)
                newItem.MasterKey = _MasterKey
                newItem.CostHolder = prod

                Dim personCostHolder As HRPersonCostHolder = Session.FindObject(Of HRPersonCostHolder)(CriteriaOperator.Parse("CostHolder=? And HRPerson=? And DateFrom=? And DateTo=?", prod, HRPerson, DateFrom, DateTo))

                If Not personCostHolder Is Nothing Then
                    newItem.WorkPercent = personCostHolder.WorkPercent
                End If

                retVal.Add(newItem)
            Next
            Return retVal
        End Get
    End Property

End Class

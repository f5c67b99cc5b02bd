' Persistent step belonging to one WorkflowSystem through the WFS-WFSSteps association. It stores
' ordering, references to HR records, eWFAction choices and a few flags, but contains no logic of
' its own, so any meaning of these values comes from code that reads them.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Hidden from navigation and from the New menu, so steps are reached through a WorkflowSystem's
''' WorkflowSystemSteps collection.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class WorkflowSystemSteps
    Inherits BaseObject ' FYI BaseObject already implements IXafBaseObject and INotifyPropertyChanged 

    Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

    ''' <summary>
    ''' Owning end of the association: setting it adds this step to the workflow's collection, and
    ''' clearing it removes the step.
    ''' </summary>
    Private _WorkflowSystem As WorkflowSystem
    <Association("WFS-WFSSteps", GetType(WorkflowSystem))> _
    Public Property WorkflowSystem() As WorkflowSystem
        Get
            Return _WorkflowSystem
        End Get
        Set(value As WorkflowSystem)
            SetPropertyValue(Of WorkflowSystem)("WorkflowSystem", _WorkflowSystem, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; nothing here keeps indexes unique or gapless within a workflow, so any
    ''' ordering depends on readers sorting by it.
    ''' </summary>
    Private _StepIndex As Long
    Public Property StepIndex() As Long
        Get
            Return _StepIndex
        End Get
        Set(value As Long)
            SetPropertyValue(Of Long)("StepIndex", _StepIndex, value)
        End Set
    End Property

    Private _TaskDescription As String
    Public Property TaskDescription() As String
        Get
            Return _TaskDescription
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("TaskDescription", _TaskDescription, value)
        End Set
    End Property

    ''' <summary>
    ''' HRResponsibleGroups and HRResponsible are separate references; neither is required, and no
    ''' rule ties the person to the group.
    ''' </summary>
    Private _HRResponsibleGroups As HRGroups
    Public Property HRResponsibleGroups() As HRGroups
        Get
            Return _HRResponsibleGroups
        End Get
        Set(value As HRGroups)
            SetPropertyValue(Of HRGroups)("HRResponsibleGroups", _HRResponsibleGroups, value)
        End Set
    End Property

    Private _HRResponsible As HRPerson
    Public Property HRResponsible() As HRPerson
        Get
            Return _HRResponsible
        End Get
        Set(value As HRPerson)
            SetPropertyValue(Of HRPerson)("HRResponsible", _HRResponsible, value)
        End Set
    End Property

    ''' <summary>
    ''' Whole-number value with no range check; new steps start at 0.
    ''' </summary>
    Private _ExpirationDayofFailure As Long
    Public Property ExpirationDayofFailure() As Long
        Get
            Return _ExpirationDayofFailure
        End Get
        Set(value As Long)
            SetPropertyValue(Of Long)("ExpirationDayofFailure", _ExpirationDayofFailure, value)
        End Set
    End Property

    Private _HRDayofFailurePerson As HRPerson
    Public Property HRDayofFailurePerson() As HRPerson
        Get
            Return _HRDayofFailurePerson
        End Get
        Set(value As HRPerson)
            SetPropertyValue(Of HRPerson)("HRDayofFailurePerson", _HRDayofFailurePerson, value)
        End Set
    End Property

    ''' <summary>
    ''' ActionOnSuccess and ActionOnFailure have no initializer, so new steps start at eWFAction's
    ''' zero value.
    ''' </summary>
    Private _ActionOnSuccess As eWFAction
    Public Property ActionOnSuccess() As eWFAction
        Get
            Return _ActionOnSuccess
        End Get
        Set(value As eWFAction)
            SetPropertyValue(Of eWFAction)("ActionOnSuccess", _ActionOnSuccess, value)
        End Set
    End Property

    Private _ActionOnFailure As eWFAction
    Public Property ActionOnFailure() As eWFAction
        Get
            Return _ActionOnFailure
        End Get
        Set(value As eWFAction)
            SetPropertyValue(Of eWFAction)("ActionOnFailure", _ActionOnFailure, value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to False; nothing here stops several steps of one workflow from being marked last.
    ''' </summary>
    Private _IsLastStep As Boolean = False
    Public Property IsLastStep() As Boolean
        Get
            Return _IsLastStep
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("IsLastStep", _IsLastStep, value)
        End Set
    End Property

    ''' <summary>
    ''' The initializer gives False on construction, and a loaded step then receives its stored
    ''' value.
    ''' </summary>
    Private _IsReadyForImport As Boolean = False
    Public Property IsReadyForImport() As Boolean
        Get
            Return _IsReadyForImport
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("IsReadyForImport", _IsReadyForImport, value)
        End Set
    End Property

    ''' <summary>
    ''' Explicitly initialized to eNoCheck, which is the value new steps get.
    ''' </summary>
    Private _StepFinancialType As eStepFinancialType = eStepFinancialType.eNoCheck
    Public Property StepFinancialType() As eStepFinancialType
        Get
            Return _StepFinancialType
        End Get
        Set(value As eStepFinancialType)
            SetPropertyValue(Of eStepFinancialType)("StepFinancialType", _StepFinancialType, value)
        End Set
    End Property

    ''' <summary>
    ''' Reference to an AlertPeriod record; it may be left empty.
    ''' </summary>
    Private _AlertPeriod As AlertPeriod
    Public Property AlertPeriod() As AlertPeriod
        Get
            Return _AlertPeriod
        End Get
        Set(value As AlertPeriod)
            SetPropertyValue(Of AlertPeriod)("AlertPeriod", _AlertPeriod, value)
        End Set
    End Property


End Class

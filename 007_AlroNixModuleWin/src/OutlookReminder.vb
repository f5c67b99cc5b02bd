' A persistent XPO business object, listed in navigation under "Outlook e-mail". It stores a
' subject, body, due date, reminder day with hour and minute, and a hidden task entry ID. Every
' setter goes through SetPropertyValue, which records the change and raises property-change
' notification. Save validation limits Hours and Minutes to fixed ranges.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Validation
Imports System.ComponentModel

<DefaultClassOptions(), NavigationItem("Outlook e-mail")> _
Public Class OutlookReminder
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
#Region "Recurrence"
    ' Fields...
    Private _Subject As String
    ''' <summary>
    ''' Marked Size Unlimited, so the body is stored without the 255-character limit used for
    ''' Subject.
    ''' </summary>
    Private _Body As String
    Private _DueDate As Date
    ''' <summary>
    ''' The reminder day, Hours and Minutes are stored as separate values. Nothing in this class
    ''' combines them.
    ''' </summary>
    Private _ReminderTimeDay As Date
    Private _Hours As Integer
    Private _Minutes As Integer
    Private _TaskEntryID As String


    ''' <summary>
    ''' Limited to 255 characters in storage.
    ''' </summary>
    <Size(255)> _
    Public Property [Subject]() As String
        Get
            Return _Subject
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Subject", _Subject, value)
        End Set
    End Property
    <Size(SizeAttribute.Unlimited)> _
    Public Property Body() As String
        Get
            Return _Body
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Body", _Body, value)
        End Set
    End Property
    Public Property DueDate() As Date
        Get
            Return _DueDate
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DueDate", _DueDate, value)
        End Set
    End Property

    Public Property ReminderTimeDay() As Date
        Get
            Return _ReminderTimeDay
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ReminderTimeDay", _ReminderTimeDay, value)
        End Set

    End Property


    ''' <summary>
    ''' RuleRange checks on save that the value lies between 0 and 24, so for example 25 blocks
    ''' saving.
    ''' </summary>
    <RuleRangeAttribute("Hours", DefaultContexts.Save, 0, 24)> _
    Public Property Hours() As Integer
        Get
            Return _Hours
        End Get
        Set(ByVal value As Integer)
            SetPropertyValue("Hours", _Hours, value)
        End Set
    End Property

    ''' <summary>
    ''' Validated on save against the range 0 to 60.
    ''' </summary>
    <RuleRangeAttribute("Minutes", DefaultContexts.Save, 0, 60)> _
    Public Property Minutes() As Integer
        Get
            Return _Minutes
        End Get
        Set(ByVal value As Integer)
            SetPropertyValue("Minutes", _Minutes, value)
        End Set
    End Property


    ''' <summary>
    ''' Browsable(False) hides this value from the UI. It is stored with up to 255 characters.
    ''' </summary>
    <Size(255)> _
    <Browsable(False)> _
    Public Property TaskEntryID() As String
        Get
            Return _TaskEntryID
        End Get
        Set(value As String)
            SetPropertyValue("TaskEntryID", _TaskEntryID, value)
        End Set
    End Property




#End Region

End Class

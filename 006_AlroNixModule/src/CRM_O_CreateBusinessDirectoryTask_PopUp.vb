' Holds the values for a task: a responsible HRPerson, an alert period, a task status, start and
' due dates, a subject and a long description. The class has no logic of its own. Each property is
' a stored value set through SetPropertyValue, which raises change notification when the value
' changes. Unlike the pop-up classes marked NonPersistent, this one has no such attribute, so XPO
' maps it to a table of its own.
Imports Microsoft.VisualBasic
Imports System

Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance

Imports DevExpress.Persistent.Base.General
''' <summary>
''' The class is hidden from the navigation menu and the New action, so instances are not created
''' from the main menus.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class CRM_O_CreateBusinessDirectoryTask_PopUp
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _HRPerson As HRPerson
    Public Property HRPerson() As HRPerson
        Get
            Return _HRPerson
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue(Of HRPerson)("HRPerson", _HRPerson, value)
        End Set
    End Property

    Private _AlertPeriod As AlertPeriod
    Public Property AlertPeriod() As AlertPeriod
        Get
            Return _AlertPeriod
        End Get
        Set(ByVal value As AlertPeriod)
            SetPropertyValue(Of AlertPeriod)("AlertPeriod", _AlertPeriod, value)
        End Set
    End Property

    ''' <summary>
    ''' TaskStatus is the type imported from DevExpress.Persistent.Base.General. AfterConstruction
    ''' sets nothing, so a new object starts with the type's default value.
    ''' </summary>
    Private _Status As TaskStatus
    Public Property Status() As TaskStatus
        Get
            Return _Status
        End Get
        Set(ByVal value As TaskStatus)
            SetPropertyValue(Of TaskStatus)("Status", _Status, value)
        End Set
    End Property

    ''' <summary>
    ''' StartDate and DueDate default to Date.MinValue. No rule ties one to the other, so a DueDate
    ''' before StartDate is stored as entered.
    ''' </summary>
    Private _StartDate As Date
    Public Property StartDate() As Date
        Get
            Return _StartDate
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("StartDate", _StartDate, value)
        End Set
    End Property

    Private _DueDate As Date
    Public Property DueDate() As Date
        Get
            Return _DueDate
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DueDate", _DueDate, value)
        End Set
    End Property

    Private _Subject As String
    Public Property Subject() As String
        Get
            Return _Subject
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Subject", _Subject, value)
        End Set
    End Property

    Private _Description As String
    ''' <summary>
    ''' Size(-1) gives the column unlimited length, so a long description is not cut to XPO's
    ''' default string size.
    ''' </summary>
    <Size(-1)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

End Class

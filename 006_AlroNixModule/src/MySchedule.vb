' Extends the framework's persistent Event with an event type, an HR person and the creating user,
' and another partial declaration adds Email_Oid. Each setter goes through SetPropertyValue, which
' stores the value and raises change notification.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' A scheduled activity (appointment); base of the CRM lead activities.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
Public Class MySchedule
    Inherits DevExpress.Persistent.BaseImpl.Event

    ''' <summary>
    ''' XPO creates and loads instances through this session constructor, which hands the session on
    ''' to Event.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub


    Public Property EventType() As eEventType
        Get
            Return _EventType
        End Get
        Set(ByVal value As eEventType)
            SetPropertyValue(Of eEventType)("EventType", _EventType, value)
        End Set
    End Property
    Private _EventType As eEventType


    Public Property HRPerson() As HRPerson
        Get
            Return _HRPerson
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue(Of HRPerson)("HRPerson", _HRPerson, value)
        End Set
    End Property
    Private _HRPerson As HRPerson


    ''' <summary>
    ''' No code here fills UserCreated, so it stays Nothing until a caller assigns it.
    ''' </summary>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property
    Private _UserCreated As User
End Class

' Holds two kinds of dated link records for an HRPerson: one ties the person to a CostHolder, the
' other to a Customers record, each with a period and a work percentage. Both classes share the
' same shape and attach to HRPerson through named associations. They are hidden from navigation
' and the New action, so they are reached through the person. The date setters keep only the date
' part, so periods compare by whole days.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports System.ComponentModel.DataAnnotations.Schema
Imports DevExpress.ExpressApp

<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class HRPersonCostHolder
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here (https://documentation.devexpress.com/eXpressAppFramework/CustomDocument2834).
    End Sub

    ''' <summary>
    ''' The association name must equal the one on the HRPerson collection side. Setting this
    ''' reference moves the record into that person's collection.
    ''' </summary>
    <Association("HRPerson-HRPersonCostHolder", GetType(HRPerson))>
    Public Property HRPerson As HRPerson
        Get
            Return _HRPerson
        End Get
        Set
            SetPropertyValue("HRPerson", _HRPerson, Value)
        End Set
    End Property
    Private _HRPerson As HRPerson

    Public Property CostHolder As CostHolder
        Get
            Return _CostHolder
        End Get
        Set
            SetPropertyValue("CostHolder", _CostHolder, Value)
        End Set
    End Property
    Private _CostHolder As CostHolder

    Public Property DateFrom As DateTime
        Get
            Return _DateFrom
        End Get
        Set
            ' Value.Date drops the time, so a value of 14:30 is stored as midnight of the same
            ' day. DateTo below is cut the same way, so it marks the start of the last day, not
            ' its end.
            SetPropertyValue("DateFrom", _DateFrom, Value.Date)
        End Set
    End Property
    Private _DateFrom As DateTime

    Public Property DateTo As DateTime
        Get
            Return _DateTo
        End Get
        Set
            SetPropertyValue("DateTo", _DateTo, Value.Date)
        End Set
    End Property
    Private _DateTo As DateTime

    Public Property WorkPercent As Double
        Get
            Return _WorkPercent
        End Get
        Set
            ' Stored as given, with no range check.
            SetPropertyValue("WorkPercent", _WorkPercent, Value)
        End Set
    End Property
    Private _WorkPercent As Double

End Class

''' <summary>
''' Mirrors HRPersonCostHolder but links a person to Customers instead. Its association name must
''' also match the HRPerson side.
''' </summary>
<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class HRPersonCustomers
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here (https://documentation.devexpress.com/eXpressAppFramework/CustomDocument2834).
    End Sub

    <Association("HRPerson-HRPersonCustomers", GetType(HRPerson))>
    Public Property HRPerson As HRPerson
        Get
            Return _HRPerson
        End Get
        Set
            SetPropertyValue("HRPerson", _HRPerson, Value)
        End Set
    End Property
    Private _HRPerson As HRPerson

    Public Property Customers As Customers
        Get
            Return _Customers
        End Get
        Set
            SetPropertyValue("Customers", _Customers, Value)
        End Set
    End Property
    Private _Customers As Customers

    Public Property DateFrom As DateTime
        Get
            Return _DateFrom
        End Get
        Set
            ' Cut to the date part, as in HRPersonCostHolder.DateFrom.
            SetPropertyValue("DateFrom", _DateFrom, Value.Date)
        End Set
    End Property
    Private _DateFrom As DateTime

    Public Property DateTo As DateTime
        Get
            Return _DateTo
        End Get
        Set
            SetPropertyValue("DateTo", _DateTo, Value.Date)
        End Set
    End Property
    Private _DateTo As DateTime

    Public Property WorkPercent As Double
        Get
            Return _WorkPercent
        End Get
        Set
            SetPropertyValue("WorkPercent", _WorkPercent, Value)
        End Set
    End Property
    Private _WorkPercent As Double

End Class

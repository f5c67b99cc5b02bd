' Persisted rate record that pairs a numeric KeyValue with a short name, a description, an active
' flag and a DateFrom–DateTo period, listed under FinancialStock. Every property is a stored field
' written through SetPropertyValue. The class has no computed members and no validation rules.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl


<DefaultClassOptions> _
<NavigationItem("FinancialStock")> _
Public Class MoneyRate
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    ''' <summary>
    ''' Held as a Double, so fractional values are kept as entered; nothing in this class scales or
    ''' rounds it.
    ''' </summary>
    Private _KeyValue As Double
    Public Property KeyValue() As Double
        Get
            Return _KeyValue
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("KeyValue", _KeyValue, value)
        End Set
    End Property


    ''' <summary>
    ''' DateFrom and DateTo are saved exactly as set, with no ordering or overlap check here. Code
    ''' that reads the period cannot assume DateFrom comes before DateTo.
    ''' </summary>
    Private _DateFrom As Date
    Public Property DateFrom() As Date
        Get
            Return _DateFrom
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateFrom", _DateFrom, value)
        End Set
    End Property

    Private _DateTo As Date
    Public Property DateTo() As Date
        Get
            Return _DateTo
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateTo", _DateTo, value)
        End Set
    End Property

    Private _Active As Boolean
    Public Property Active() As Boolean
        Get
            Return _Active
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Active", _Active, value)
        End Set
    End Property
End Class

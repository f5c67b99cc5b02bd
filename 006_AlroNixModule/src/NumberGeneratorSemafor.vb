' Persistent counter row used by NumberGenerator.GetNewNumber. Each row belongs to one generator
' and one period, identified by YearString and, for monthly counters, MonthString with the
' NewNumberPerMonth flag. GetNewNumber finds the row for the requested period, creates it when
' missing and raises SerialNumber on every call.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions(), NavigationItem("GeneralStock")> _
Public Class NumberGeneratorSemafor
    Inherits BaseObject


    Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub


    Private _NumberGenerator As NumberGenerator
    Public Property NumberGenerator() As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property

    ''' <summary>
    ''' Compared as text in the lookups, so it must match the digits produced by Year(...).ToString
    ''' or Integer.ToString in GetNewNumber.
    ''' </summary>
    Private _YearString As String
    Public Property YearString() As String
        Get
            Return _YearString
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("YearString", _YearString, value)
        End Set
    End Property

    Private _MonthString As String
    Public Property MonthString() As String
        Get
            Return _MonthString
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("MonthString", _MonthString, value)
        End Set
    End Property

    ''' <summary>
    ''' Last number issued for this period; the next call adds one before formatting.
    ''' </summary>
    Private _SerialNumber As Long
    Public Property SerialNumber() As Long
        Get
            Return _SerialNumber
        End Get
        Set(value As Long)
            SetPropertyValue(Of Long)("SerialNumber", _SerialNumber, value)
        End Set
    End Property


    ''' <summary>
    ''' Keeps monthly and yearly rows apart when both exist for the same generator and year.
    ''' </summary>
    Private _NewNumberPerMonth As Boolean
    Public Property NewNumberPerMonth() As Boolean
        Get
            Return _NewNumberPerMonth
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("NewNumberPerMonth", _NewNumberPerMonth, value)
        End Set
    End Property

End Class

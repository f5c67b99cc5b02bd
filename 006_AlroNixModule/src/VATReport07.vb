' Persistent line of a VATReport that records, for one customer, an execution date, a customs
' tariff, a weight and an output base amount. It belongs to the report through the
' VATReport-VATReport07 association, so assigning VATReport puts the line in that report's
' collection. DeferredDeletion(False) makes deletion physical. The only derived value is the base
' amount in whole thousands.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports DevExpress.Xpo.DB
Imports DevExpress.Xpo.Metadata
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Security
Imports DevExpress.Data.Filtering

<DefaultClassOptions()> _
<CreatableItem(False)> _
<NavigationItem(False)> _
<DeferredDeletion(False)> _
Public Class VATReport07
    Inherits BaseObject

    Private _VATReport As VATReport
    Private _Customers As Customers
    Private _DateExecution As Date
    ''' <summary>
    ''' CustomsTariffs is a plain reference with no back collection.
    ''' </summary>
    Private _CustomsTariffs As CustomsTariffs
    Private _Weight As Double
    Private _AmountVATOutBase As Double

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    <Association("VATReport-VATReport07", GetType(VATReport))> _
    Public Property VATReport() As VATReport
        Get
            Return _VATReport
        End Get
        Set(ByVal value As VATReport)
            SetPropertyValue(Of VATReport)("VATReport", _VATReport, value)
        End Set
    End Property

    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property

    Public Property CustomsTariffs() As CustomsTariffs
        Get
            Return _CustomsTariffs
        End Get
        Set(ByVal value As CustomsTariffs)
            SetPropertyValue(Of CustomsTariffs)("CustomsTariffs", _CustomsTariffs, value)
        End Set
    End Property

    ''' <summary>
    ''' Weight is stored as given, with no unit conversion or rounding applied here.
    ''' </summary>
    Public Property Weight() As Double
        Get
            Return _Weight
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("Weight", _Weight, value)
        End Set
    End Property

    Public Property AmountVATOutBase() As Double
        Get
            Return _AmountVATOutBase
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountVATOutBase", _AmountVATOutBase, value)
        End Set
    End Property

    ''' <summary>
    ''' Divides by 1000 and rounds with AwayFromZero, so halves go outward: 12,500 gives 13 where
    ''' the default banker's rounding would give 12, 12,499 gives 12, and -12,500 gives -13. The
    ''' value is not stored and is recomputed on each read.
    ''' </summary>
    Public ReadOnly Property AmountVATOutBaseThousand() As Double
        Get
            Return Math.Round(AmountVATOutBase / 1000, 0, MidpointRounding.AwayFromZero)
        End Get
    End Property
End Class

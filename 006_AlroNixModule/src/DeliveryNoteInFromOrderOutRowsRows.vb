' Persistent child row linking a DeliveryNoteInFromOrderOutRowsHeader to one OrderOutRows line,
' with a stored quantity in QTT_Process. QTT_DeliveryNoteIn is not stored: each read runs a query
' over DeliveryNoteInRows and adds up the QTT of those pointing at the same OrderOutRows. A caller
' can compare QTT_Process with this computed total for the same order-out line.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)> _
Partial Public Class DeliveryNoteInFromOrderOutRowsRows
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
#Region "Field"
    Private _DeliveryNoteInFromOrderOutRowsHeader As DeliveryNoteInFromOrderOutRowsHeader
    Private _OrderOutRows As OrderOutRows
    Private _QTT_Process As Double
#End Region
#Region "Properties"
    <Association("DeliveryNoteInFromOrderOutRowsHeader-DeliveryNoteInFromOrderOutRowsRows")> _
    Public Property DeliveryNoteInFromOrderOutRowsHeader() As DeliveryNoteInFromOrderOutRowsHeader
        Get
            Return _DeliveryNoteInFromOrderOutRowsHeader
        End Get
        Set(ByVal value As DeliveryNoteInFromOrderOutRowsHeader)
            SetPropertyValue(Of DeliveryNoteInFromOrderOutRowsHeader)("DeliveryNoteInFromOrderOutRowsHeader", _DeliveryNoteInFromOrderOutRowsHeader, value)
        End Set
    End Property
    Public Property OrderOutRows() As OrderOutRows
        Get
            Return _OrderOutRows
        End Get
        Set(ByVal value As OrderOutRows)
            SetPropertyValue(Of OrderOutRows)("OrderOutRows", _OrderOutRows, value)
        End Set
    End Property
    ''' <summary>
    ''' Stored quantity; the setter does no range check, so any Double, negative included, is kept.
    ''' </summary>
    Public Property QTT_Process() As Double
        Get
            Return _QTT_Process
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT_Process", _QTT_Process, value)
        End Set
    End Property
    ''' <summary>
    ''' Computed on every read from the session's datastore, so repeated reads repeat the query.
    ''' </summary>
    Public ReadOnly Property QTT_DeliveryNoteIn() As Double
        Get
            Dim deliveryNoteInRows As New XPQuery(Of DeliveryNoteInRows)(Me.Session)
            Dim qttSum As Double = 0
            ' All matching rows share the same OrderOutRows key, so the grouping yields at most
            ' one group; for example, rows with QTT 2, 3 and 5 give one group with QTT_Sum 10.
            Dim sums = From _DNIR In deliveryNoteInRows
                       Where _DNIR.OrderOutRows Is Me.OrderOutRows
                       Group _DNIR By _DNIR.OrderOutRows Into g = Group
                       Select New With {.QTT_Sum = g.Sum(Function(inv) inv.QTT)}
            ' The loop keeps the last group's sum, which is the single group's total; when no rows
            ' match, the loop does not run and 0 is returned.
            For Each item In sums
                qttSum = item.QTT_Sum
            Next
            Return qttSum
        End Get
    End Property
#End Region
End Class

' Persistent row belonging to a StorageInfromDeliveryNoteInRowsHeader that points at one delivery
' note row and carries a quantity to process. QTT_StorageIn is not stored; each read sums the
' stored-in quantities of every StorageInRows that references the same delivery note row. QTT_Max
' is kept only in memory, so whatever code builds the rows must set it again after they are
' reloaded. All stored setters use SetPropertyValue for XPO change tracking.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Validation
Imports System.Linq

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class StorageInfromDeliveryNoteInRowsRows    'Megrendeléshez képest szállítólevélben lefoglalt hátralévő mennyiségek sorai
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Setting this reference adds the row to the header's StorageInfromDeliveryNoteInRowsRows
    ''' collection, because both ends carry the same association name.
    ''' </summary>
    <Association("StorageInfromDeliveryNoteInRowsHeader-StorageInfromDeliveryNoteInRowsRows", GetType(StorageInfromDeliveryNoteInRowsHeader))> _
    Public Property StorageInfromDeliveryNoteInRowsHeader() As StorageInfromDeliveryNoteInRowsHeader
        Get
            Return _StorageInfromDeliveryNoteInRowsHeader
        End Get
        Set(ByVal value As StorageInfromDeliveryNoteInRowsHeader)
            SetPropertyValue("StorageInfromDeliveryNoteInRowsHeader", _StorageInfromDeliveryNoteInRowsHeader, value)
        End Set
    End Property
    Private _StorageInfromDeliveryNoteInRowsHeader As AlroNix.[Module].StorageInfromDeliveryNoteInRowsHeader
    Public Property DeliveryNoteInRows() As AlroNix.[Module].DeliveryNoteInRows
        Get
            Return _DeliveryNoteInRows
        End Get
        Set(ByVal Value As AlroNix.[Module].DeliveryNoteInRows)
            SetPropertyValue("DeliveryNoteInRows", _DeliveryNoteInRows, Value)
        End Set
    End Property
    Private _DeliveryNoteInRows As AlroNix.[Module].DeliveryNoteInRows
    Public Property QTT_Process() As Double
        Get
            Return _QTT_Process
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue("QTT_Process", _QTT_Process, Value)
        End Set
    End Property
    Private _QTT_Process As Double
    Public ReadOnly Property QTT_StorageIn() As Double
        Get
            ' The query runs through the session on every read and nothing is cached. Only rows
            ' whose DeliveryNoteInRows is this row's delivery note row pass the filter, so
            ' grouping by that reference leaves at most one group. Each group's QTT total is
            ' wrapped in DocMore, and the totals are then summed again. For example, matching rows
            ' with QTT 3 and 5 give 8, and with no matching rows the outer Sum over an empty
            ' sequence gives 0.
            Dim _QTT_StorageIn As Double = New XPQuery(Of StorageInRows)(Me.Session).Where(Function(_SIR) _SIR.DeliveryNoteInRows Is Me.DeliveryNoteInRows).GroupBy(Function(_SIR) _SIR.DeliveryNoteInRows, Function(_SIR) _SIR).Select(Function(inv) New DocMore(Of Double)(CDbl(inv.Sum(Function(_SIR) _SIR.QTT)))).Sum(Function(inv) inv.QTT_Sum)
            Return _QTT_StorageIn
        End Get
    End Property
    ''' <summary>
    ''' Because of NonPersistent, the value is lost when the object is reloaded from the database.
    ''' </summary>
    <NonPersistent()> _
    Public Property QTT_Max() As Double
        Get
            Return _QTT_Max
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue("QTT_Max", _QTT_Max, Value)
        End Set
    End Property
    Private _QTT_Max As Double

End Class

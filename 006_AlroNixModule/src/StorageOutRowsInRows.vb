' A persistent link row that ties a StorageOutRows record, through the StorageOutIn association,
' to a StorageInRows record. It carries a row index and three quantities. Before each save,
' OnSaving rounds all three quantities to four decimals.
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports System.ComponentModel

''' <summary>
''' The display text comes from a path through the linked out-row to its header's DocumentNumber, so
''' it is empty while StorageOutRows is unset.
''' </summary>
<NavigationItem(False)> _
<CreatableItem(False)> _
<DefaultProperty("StorageOutRows.StorageOutHeader.DocumentNumber")> _
<DefaultClassOptions()> _
Public Class StorageOutRowsInRows
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Dim _RowIndex As Long
    Public Property RowIndex() As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("RowIndex", _RowIndex, value)
        End Set
    End Property

    ''' <summary>
    ''' XPO pairs this reference with the collection end that StorageOutRows declares under the same
    ''' association name, so both sides must keep the name StorageOutIn.
    ''' </summary>
    <Association("StorageOutIn", GetType(StorageOutRows))> _
    Public Property StorageOutRows() As StorageOutRows
        Get
            Return _StorageOutRows
        End Get
        Set(ByVal Value As StorageOutRows)
            SetPropertyValue("StorageOutRows", _StorageOutRows, Value)
        End Set
    End Property
    Dim _StorageOutRows As StorageOutRows

    ''' <summary>
    ''' This property has no Association attribute, so it is a plain reference, and StorageInRows
    ''' gets no matching collection of these link rows.
    ''' </summary>
    Public Property StorageInRows() As StorageInRows
        Get
            Return _StorageInRows
        End Get
        Set(ByVal Value As StorageInRows)
            SetPropertyValue("StorageInRows", _StorageInRows, Value)
        End Set
    End Property
    Dim _StorageInRows As StorageInRows

    Dim _QTT As Double
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT", _QTT, value)
        End Set
    End Property

    Dim _QTT_To_DeliveryOut As Double
    Public Property QTT_To_DeliveryOut() As Double
        Get
            Return _QTT_To_DeliveryOut
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_To_DeliveryOut", _QTT_To_DeliveryOut, value)
        End Set
    End Property

    Dim _QTT_Will As Double
    Public Property QTT_Will() As Double
        Get
            Return _QTT_Will
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Will", _QTT_Will, value)
        End Set
    End Property

    ''' <summary>
    ''' The rounding runs after the base save logic, so the stored values are always the rounded
    ''' ones. For example, a QTT of 1.23456 is saved as 1.2346. Exact midpoints round away from zero
    ''' instead of to the even digit.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        QTT = Math.Round(QTT, 4, MidpointRounding.AwayFromZero)
        QTT_To_DeliveryOut = Math.Round(QTT_To_DeliveryOut, 4, MidpointRounding.AwayFromZero)
        QTT_Will = Math.Round(QTT_Will, 4, MidpointRounding.AwayFromZero)
    End Sub

End Class

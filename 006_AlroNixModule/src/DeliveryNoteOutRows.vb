' Represents one line of an outgoing delivery note: it links to its DeliveryNoteOutHeader and to
' the storage-out row it ships from, and it stores the shipped, invoiced and pending quantities.
' Before each save, OnSaving recomputes ADRNumber from the quantity and from the linked product's
' ADR packing unit and unit of measure.
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class DeliveryNoteOutRows
    Inherits BaseObject
    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        ' ADRNumber is recalculated only when the storage-out row, its StorageOutRows and the
        ' product are all set; otherwise the stored value is left as it was.
        If Not Me.StorageOutRowsInRows Is Nothing Then
            Dim adrFactor As Long = 0
            If Not Me.StorageOutRowsInRows.StorageOutRows Is Nothing Then
                If Not Me.StorageOutRowsInRows.StorageOutRows.Products Is Nothing Then
                    Select Case Me.StorageOutRowsInRows.StorageOutRows.Products.ADRPackingUnit
                        Case eADRPackingUnit.eNotSet
                            adrFactor = 0
                        Case eADRPackingUnit.eUnit_I
                            adrFactor = 50
                        Case eADRPackingUnit.eUnit_II
                            adrFactor = 3
                        Case eADRPackingUnit.eUnit_III
                            adrFactor = 1
                    End Select
                    ' When the product's unit short name is "to", the quantity is also multiplied
                    ' by 1000. Example: unit II with QTT 2.5 in "to" gives 3 × 2.5 × 1000 = 7500,
                    ' while the same factor with QTT 20 in any other unit gives 60.
                    If Me.StorageOutRowsInRows.StorageOutRows.Products.Units.ShortName = "to" Then
                        Me.ADRNumber = (adrFactor * Me.QTT) * 1000
                    Else
                        Me.ADRNumber = adrFactor * Me.QTT
                    End If
                End If
            End If
        End If
    End Sub
    Private _RowIndex As Long
    Public Property RowIndex() As Long
        Get
            Return _RowIndex
        End Get
        Set(value As Long)
            SetPropertyValue(Of Long)("RowIndex", _RowIndex, value)
        End Set
    End Property
    Private _DeliveryNoteOutHeader As DeliveryNoteOutHeader
    <Association("DeliveryNoteOutHeader-DeliveryNoteOutRows", GetType(DeliveryNoteOutHeader))> _
    Public Property DeliveryNoteOutHeader() As DeliveryNoteOutHeader
        Get
            Return _DeliveryNoteOutHeader
        End Get
        Set(value As DeliveryNoteOutHeader)
            SetPropertyValue(Of DeliveryNoteOutHeader)("DeliveryNoteOutHeader", _DeliveryNoteOutHeader, value)
        End Set
    End Property

    Private _StorageOutRowsInRows As StorageOutRowsInRows
    ''' <summary>
    ''' The lookup offers rows that still have undelivered quantity, and unlike the header's row_
    ''' lookup it ignores QTT_Will. With QTT 10, QTT_To_DeliveryOut 6 and QTT_Will 4, the row
    ''' appears here (10 − 6 &gt; 0) but not in the header list (6 + 4 is not below 10).
    ''' </summary>
    <DataSourceCriteriaAttribute("(QTT-QTT_To_DeliveryOut)>0")> _
    Public Property StorageOutRowsInRows As StorageOutRowsInRows
        Get
            Return _StorageOutRowsInRows
        End Get
        Set(value As StorageOutRowsInRows)
            SetPropertyValue(Of StorageOutRowsInRows)("StorageOutRowsInRows", _StorageOutRowsInRows, value)
        End Set
    End Property

    Private _QTT As Double
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("QTT", _QTT, value)
        End Set
    End Property

    Private _QTT_Invoiced As Double
    Public Property QTT_Invoiced() As Double
        Get
            Return _QTT_Invoiced
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("QTT_Invoiced", _QTT_Invoiced, value)
        End Set
    End Property

    Private _QTT_Will As Double
    Public Property QTT_Will() As Double
        Get
            Return _QTT_Will
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("QTT_Will", _QTT_Will, value)
        End Set
    End Property

    Private _Note As String
    <Size(-1)> _
    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("Note", _Note, value)
        End Set
    End Property

    Private _ADRNumber As Double
    Public Property ADRNumber() As Double
        Get
            Return _ADRNumber
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("ADRNumber", _ADRNumber, value)
        End Set
    End Property
  
End Class

' Persistent link that assigns a quantity from a StorageInRows record to one
' StorageComputedLocations stock entry. The reference is not unique, so several links can point at
' the same row, each with its own QTT, which splits the row across locations. It is the incoming
' counterpart of StorageOutRowsLocation.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class StorageInRowsLocation
    Inherits BaseObject
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _StorageInRows As StorageInRows
    Public Property StorageInRows() As StorageInRows
        Get
            Return _StorageInRows
        End Get
        Set(value As StorageInRows)
            SetPropertyValue(Of StorageInRows)("StorageInRows", _StorageInRows, value)
        End Set
    End Property

    Private _StorageComputedLocations As StorageComputedLocations
    ''' <summary>
    ''' Points at the stock entry rather than directly at a StorageLocation, so the location is
    ''' reached through StorageComputedLocations.StorageLocation.
    ''' </summary>
    Public Property StorageComputedLocations() As StorageComputedLocations
        Get
            Return _StorageComputedLocations
        End Get
        Set(value As StorageComputedLocations)
            SetPropertyValue(Of StorageComputedLocations)("StorageComputedLocations", _StorageComputedLocations, value)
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

End Class

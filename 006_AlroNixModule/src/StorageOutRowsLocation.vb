' Persistent link that assigns a quantity of a StorageOutRows record to one
' StorageComputedLocations stock entry, and it is the outgoing counterpart of
' StorageInRowsLocation. Each link carries its own QTT, so one out row can draw from several
' locations. The links cannot be created from the UI and have no navigation entry, so code makes
' them.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class StorageOutRowsLocation
    Inherits BaseObject
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _StorageOutRows As StorageOutRows
    Public Property StorageOutRows() As StorageOutRows
        Get
            Return _StorageOutRows
        End Get
        Set(value As StorageOutRows)
            SetPropertyValue(Of StorageOutRows)("StorageOutRows", _StorageOutRows, value)
        End Set
    End Property

    Private _StorageComputedLocations As StorageComputedLocations
    ''' <summary>
    ''' Refers to the stock entry, so the location and the packet and serial numbers are reached
    ''' through it rather than stored here.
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

' Persistent stock entry that records a quantity held at one storage location, tied to a
' StorageComputed record and identified by packet and serial numbers. It appears under the
' StorageStocks navigation group but cannot be created from the UI, so entries come from code.
' MoveProductsOtherLocation_PopUp lists these through a criteria string, and StorageInRowsLocation
' and StorageOutRowsLocation point to them with their own quantities.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions()>
<NavigationItem("StorageStocks")>
<CreatableItem(False)>
Public Class StorageComputedLocations
    Inherits BaseObject
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _StorageComputed As StorageComputed
    Public Property StorageComputed() As StorageComputed
        Get
            Return _StorageComputed
        End Get
        Set(value As StorageComputed)
            SetPropertyValue(Of StorageComputed)("StorageComputed", _StorageComputed, value)
        End Set
    End Property

    Private _QTT As Double
    ''' <summary>
    ''' QTT is a Double, so fractional quantities are kept and sums may carry floating-point
    ''' rounding.
    ''' </summary>
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("QTT", _QTT, value)
        End Set
    End Property

    Private _StorageLocation As StorageLocation
    Public Property StorageLocation() As StorageLocation
        Get
            Return _StorageLocation
        End Get
        Set(value As StorageLocation)
            SetPropertyValue(Of StorageLocation)("StorageLocation", _StorageLocation, value)
        End Set
    End Property

    Private _PacketNumber As String
    ''' <summary>
    ''' With no Size attribute these strings take XPO's default length limit, unlike the unlimited
    ''' InventoryParameters.ExcelProperty.
    ''' </summary>
    Public Property PacketNumber() As String
        Get
            Return _PacketNumber
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("PacketNumber", _PacketNumber, value)
        End Set
    End Property

    Private _SerialNumber As String
    Public Property SerialNumber() As String
        Get
            Return _SerialNumber
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("SerialNumber", _SerialNumber, value)
        End Set
    End Property

End Class

' Persistent per-date line that stores, for one StorageInRows record under one StorageByDate
' header, a quantity and two amounts worked out by different valuation methods. Deferred deletion
' is off, so deleting these lines removes their rows for good. The lines cannot be created from
' the UI and have no navigation entry, so code produces them.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<DeferredDeletion(False)>
Public Class StorageInRowsByDate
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

    ''' <summary>
    ''' This is a plain reference with no association, so StorageByDate has no collection of these
    ''' lines and they are found by querying on this property.
    ''' </summary>
    Private _StorageByDate As StorageByDate
    Public Property StorageByDate() As StorageByDate
        Get
            Return _StorageByDate
        End Get
        Set(value As StorageByDate)
            SetPropertyValue(Of StorageByDate)("StorageByDate", _StorageByDate, value)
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

    ''' <summary>
    ''' The FIFO-based amount is kept beside the average-based amount below, so both results for the
    ''' same quantity can be compared.
    ''' </summary>
    Private _AmountHUFFIFO As Double
    Public Property AmountHUFFIFO() As Double
        Get
            Return _AmountHUFFIFO
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("AmountHUFFIFO", _AmountHUFFIFO, value)
        End Set
    End Property

    Private _AmountHUFAverage As Double
    Public Property AmountHUFAverage() As Double
        Get
            Return _AmountHUFAverage
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("AmountHUFAverage", _AmountHUFAverage, value)
        End Set
    End Property


End Class

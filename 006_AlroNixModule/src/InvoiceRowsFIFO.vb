' Stores one persistent pairing between an invoice row and a storage-in row. Each record holds the
' quantity for that pair and net prices in HUF and in DEV, with an average price stored next to
' each. The class has no logic of its own: every property write goes through SetPropertyValue for
' change tracking. Neither reference carries an Association attribute, so no collection on either
' side lists these records.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model

Imports system.Data

Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' Hidden from navigation and from the New menu, so users reach these records through other views
''' or code rather than a menu entry.
''' </summary>
<DefaultClassOptions> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class InvoiceRowsFIFO
    Inherits BaseObject ' vagy XPObject, vagy XPLiteObject


    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

 
    ''' <summary>
    ''' Plain reference with no Association attribute. XPO stores the key, but InvoiceRows gets no
    ''' paired collection of these records from this declaration.
    ''' </summary>
    Private _InvoiceRows As InvoiceRows
    Public Property InvoiceRows As InvoiceRows
        Get
            Return _InvoiceRows
        End Get
        Set(ByVal value As InvoiceRows)
            SetPropertyValue("InvoiceRows", _InvoiceRows, value)
        End Set
    End Property

    Private _StorageInRows As StorageInRows
    Public Property StorageInRows As StorageInRows
        Get
            Return _StorageInRows
        End Get
        Set(ByVal value As StorageInRows)
            SetPropertyValue("StorageInRows", _StorageInRows, value)
        End Set
    End Property

    ''' <summary>
    ''' Stored as Double, so fractional quantities are allowed. No range or sign check is made here.
    ''' </summary>
    Private _QTT As Double
    Public Property QTT As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT", _QTT, value)
        End Set
    End Property

      Private _NettoPriceHUF  As Double
    Public Property NettoPriceHUF As Double
        Get
            Return _NettoPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("NettoPriceHUF", _NettoPriceHUF, value)
        End Set
    End Property

      Private _NettoPriceDEV  As Double
    Public Property NettoPriceDEV As Double
        Get
            Return _NettoPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("NettoPriceDEV", _NettoPriceDEV, value)
        End Set
    End Property

    ''' <summary>
    ''' The average prices sit next to the row's own net prices. They are only written from outside
    ''' and are never derived in this class.
    ''' </summary>
    Private _NettoPriceAverageHUF  As Double
    Public Property NettoPriceAverageHUF As Double
        Get
            Return _NettoPriceAverageHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("NettoPriceAverageHUF", _NettoPriceAverageHUF, value)
        End Set
    End Property

       Private _NettoPriceAverageDEV  As Double
    Public Property NettoPriceAverageDEV As Double
        Get
            Return _NettoPriceAverageDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("NettoPriceAverageDEV", _NettoPriceAverageDEV, value)
        End Set
    End Property

End Class

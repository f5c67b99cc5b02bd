' Stores sales statistics for one Immovables reference as a persistent XPO record: a sold count, a
' sold net area and a net price in HUF. Every setter goes through SetPropertyValue, so XPO raises
' change notifications and marks the object as modified before it is saved.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Kept out of the navigation menu and the list of creatable types, so users do not add these
''' records directly; code creates them.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class CRMEstateStatistics
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _Immovables As Immovables
    Public Property Immovables() As Immovables
        Get
            Return _Immovables
        End Get
        Set(ByVal value As Immovables)
            SetPropertyValue("Immovables", _Immovables, value)
        End Set
    End Property

    ''' <summary>
    ''' Stored as a whole-number count, while the area and price fields are Double.
    ''' </summary>
    Private _QTT_Sold As Long
    Public Property QTT_Sold() As Long
        Get
            Return _QTT_Sold
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("QTT_Sold", _QTT_Sold, value)
        End Set
    End Property

    Private _AreaNettoForSale_Sold As Double
    Public Property AreaNettoForSale_Sold() As Double
        Get
            Return _AreaNettoForSale_Sold
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AreaNettoForSale_Sold", _AreaNettoForSale_Sold, value)
        End Set
    End Property

    Private _NettoPriceHUF As Double
    Public Property NettoPriceHUF() As Double
        Get
            Return _NettoPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("NettoPriceHUF", _NettoPriceHUF, value)
        End Set
    End Property

End Class

' Stores one line captured for a StoragePDACollectionHeader: a product, the collected and
' processed quantities, the storage location, and optional packet and serial numbers. The class
' only holds data. Apart from zeroing QTT on construction, its values come from other code and are
' stored as given.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports System.ComponentModel

''' <summary>
''' Rows cannot be created from the UI on their own, and they are deleted outright rather than
''' soft-deleted, so removing a row removes its database record.
''' </summary>
<DefaultClassOptions()> _
<CreatableItem(False)> _
<DeferredDeletion(False)> _
<NavigationItem(False)> _
Public Class StoragePDACollectionRows
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Dim _StoragePDACollectionHeader As StoragePDACollectionHeader
    ''' <summary>
    ''' This is the child end of the header's aggregated association, and a row cannot be saved
    ''' without a header.
    ''' </summary>
    <Association("StoragePDACollectionHeader-StoragePDACollectionRows")> _
    <RuleRequiredField("StoragePDACollectionRows-StoragePDACollectionHeader", DefaultContexts.Save)> _
    Public Property StoragePDACollectionHeader() As StoragePDACollectionHeader
        Get
            Return _StoragePDACollectionHeader
        End Get
        Set(ByVal value As StoragePDACollectionHeader)
            SetPropertyValue("StoragePDACollectionHeader", _StoragePDACollectionHeader, value)
        End Set
    End Property
    Dim _Products As Products
    ''' <summary>
    ''' A row cannot be saved without a product either.
    ''' </summary>
    <RuleRequiredField("StoragePDACollectionRows-Products", DefaultContexts.Save)> _
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property
    Dim _QTT As Double
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT", _QTT, value)
        End Set
    End Property
    Dim _QTT_Processed As Double
    Public Property QTT_Processed() As Double
        Get
            Return _QTT_Processed
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Processed", _QTT_Processed, value)
        End Set
    End Property
    Dim _Description As String
    ''' <summary>
    ''' Size(-1) maps Description to an unlimited-length text column instead of the default fixed
    ''' length.
    ''' </summary>
    <Size(-1)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, Value)
        End Set
    End Property
    Dim _StorageLocation As StorageLocation
    Public Property StorageLocation() As StorageLocation
        Get
            Return _StorageLocation
        End Get
        Set(ByVal value As StorageLocation)
            SetPropertyValue("StorageLocation", _StorageLocation, Value)
        End Set
    End Property
    Dim _DateModified As DateTime
    ''' <summary>
    ''' This class never sets DateModified; it changes only when a caller assigns it.
    ''' </summary>
    Public Property DateModified() As DateTime
        Get
            Return _DateModified
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateModified", _DateModified, value)
        End Set
    End Property
    Dim _ConnectOid As Guid
    ''' <summary>
    ''' Browsable(False) hides this from XAF views and property editors, so only code can set it.
    ''' </summary>
    <Browsable(False)> _
    Public Property ConnectOid() As Guid
        Get
            Return _ConnectOid
        End Get
        Set(ByVal value As Guid)
            SetPropertyValue("ConnectOid", _ConnectOid, value)
        End Set
    End Property
    Dim _PacketNumber As String
    Public Property PacketNumber() As String
        Get
            Return _PacketNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("PacketNumber", _PacketNumber, value)
        End Set
    End Property
    Dim _SerialNumber As String
    Public Property SerialNumber() As String
        Get
            Return _SerialNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("SerialNumber", _SerialNumber, value)
        End Set
    End Property
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' A new row starts with QTT 0, and QTT_Processed keeps its Double default, which is also
        ' 0.
        QTT = 0
    End Sub
End Class

' Persistent header record that groups a set of StorageInfromDeliveryNoteInRowsRows objects and
' ties them to one delivery note header, a storage, a storage move type and a creation date. The
' header and its rows are linked through a one-to-many XPO association, so assigning a row's
' header reference also places the row in this header's collection. Each setter goes through
' SetPropertyValue, so XPO records the change and marks the object for saving. The object is
' hidden from navigation and cannot be created from the UI, and it can only be saved once Storage
' is filled in.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Validation

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<Appearance("Disable DeliveryNoteInHeader", AppearanceItemType.ViewItem, "1=1", Enabled:=False, TargetItems:="DeliveryNoteInHeader")> _
Public Class StorageInfromDeliveryNoteInRowsHeader  'Megrendeléshez képest szállítólevélben lefoglalt hátralévő mennyiségek
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    ''' <summary>
    ''' The association name must be identical to the one on the row's header property, or XPO
    ''' cannot pair the two ends.
    ''' </summary>
    <Association("StorageInfromDeliveryNoteInRowsHeader-StorageInfromDeliveryNoteInRowsRows", GetType(StorageInfromDeliveryNoteInRowsRows)), DevExpress.Persistent.Base.VisibleInListView(False)> _
    Public ReadOnly Property StorageInfromDeliveryNoteInRowsRows() As XPCollection(Of StorageInfromDeliveryNoteInRowsRows)
        Get
            Return GetCollection(Of StorageInfromDeliveryNoteInRowsRows)("StorageInfromDeliveryNoteInRowsRows")
        End Get
    End Property

    Public Property DeliveryNoteInHeader() As DeliveryNoteInHeader
        Get
            Return _DeliveryNoteInHeader
        End Get
        Set(ByVal Value As DeliveryNoteInHeader)
            SetPropertyValue("DeliveryNoteInHeader", _DeliveryNoteInHeader, Value)
        End Set
    End Property

    Private _DeliveryNoteInHeader As DeliveryNoteInHeader
    ''' <summary>
    ''' Validation in the Save context rejects the object while Storage is Nothing.
    ''' </summary>
    <RuleRequiredField("StorageInfromDeliveryNoteInRowsHeader.Storage", DefaultContexts.Save)> _
    Public Property Storage() As Storage
        Get
            Return _Storage
        End Get
        Set(ByVal Value As Storage)
            SetPropertyValue("Storage", _Storage, Value)
        End Set
    End Property

    Private _Storage As Storage

    Public Property StorageMoveType() As StorageMoveType
        Get
            Return _StorageMoveType
        End Get
        Set(ByVal Value As StorageMoveType)
            SetPropertyValue("StorageMoveType", _StorageMoveType, Value)
        End Set
    End Property
    Private _StorageMoveType As StorageMoveType

    Public Property DateCreation() As DateTime
        Get
            Return _DateCreation
        End Get
        Set(ByVal Value As DateTime)
            SetPropertyValue("DateCreation", _DateCreation, Value)
        End Set
    End Property
    Private _DateCreation As DateTime
End Class

' Holds a storage, a storage move type and an IsRegistry flag in a non-persistent object that is
' kept out of navigation and out of the New menu, so it exists only in memory while a view uses
' it.
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo

<DefaultClassOptions()> <NavigationItem(False)> <CreatableItem(False)> _
<NonPersistentAttribute()> Public Class DeliveryNoteInToStorageInHeader
    Inherits DevExpress.Persistent.BaseImpl.BaseObject



    Public Sub New(session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' AfterConstruction runs only when a new instance is made, so every new header starts with
        ' IsRegistry False.
        Me.IsRegistry = False
    End Sub


    Private _Storage As Storage
    Public Property Storage() As Storage
        Get
            Return _Storage
        End Get
        Set(value As Storage)
            SetPropertyValue(Of Storage)("Storage", _Storage, value)
        End Set
    End Property

    Private _StorageMoveType As StorageMoveType
    ''' <summary>
    ''' The lookup offers only move types whose Storage equals the Storage chosen here, so Storage
    ''' has to be picked first.
    ''' </summary>
    <DataSourceCriteria("Storage='@This.Storage'")>
    Public Property StorageMoveType() As StorageMoveType
        Get
            Return _StorageMoveType
        End Get
        Set(value As StorageMoveType)
            SetPropertyValue(Of StorageMoveType)("StorageMoveType", _StorageMoveType, value)
        End Set
    End Property

    Private _IsRegistry As Boolean
    Public Property IsRegistry() As Boolean
        Get
            Return _IsRegistry
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("IsRegistry", _IsRegistry, value)
        End Set
    End Property

End Class

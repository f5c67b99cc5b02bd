' Non-persistent popup object that carries a current storage location and lets the user pick a
' target location, and it is never saved to the database. StorageLocation is hidden and set by
' code before the popup is shown, and the lookup for NewStorageLocation is filtered from it.
Imports System.ComponentModel

Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
<DefaultClassOptions()>
<NonPersistent()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class MoveLocationOtherLocation_PopUp
    Inherits BaseObject
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _StorageLocation As StorageLocation
    <Browsable(False)>
    Public Property StorageLocation() As StorageLocation
        Get
            Return _StorageLocation
        End Get
        Set(value As StorageLocation)
            SetPropertyValue(Of StorageLocation)("StorageLocation", _StorageLocation, value)
        End Set
    End Property

    Private _NewStorageLocation As StorageLocation
    ''' <summary>
    ''' The lookup lists only locations whose Storage matches the current StorageLocation's Storage,
    ''' so the chosen target always stays within the same storage.
    ''' </summary>
    <DataSourceCriteriaAttribute("Storage='@This.StorageLocation.Storage'")>
    Public Property NewStorageLocation() As StorageLocation
        Get
            Return _NewStorageLocation
        End Get
        Set(value As StorageLocation)
            SetPropertyValue(Of StorageLocation)("NewStorageLocation", _NewStorageLocation, value)
        End Set
    End Property

End Class

' A non-persistent holder object that carries one selected StoragePDACollectionHeader reference.
' Because of NonPersistent it gets no database table, and its value lives only as long as the
' object itself.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Utils
Imports DevExpress.Data.Filtering

''' <summary>
''' NavigationItem(False) and CreatableItem(False) keep this type out of the navigation menu and the
''' New action, so instances exist only when code creates them.
''' </summary>
<NonPersistent> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<DefaultClassOptions> _
Public Class StorageOutRowsFromPDACollectionPopup
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Dim _StoragePDACollectionHeader As StoragePDACollectionHeader
    Public Property StoragePDACollectionHeader As StoragePDACollectionHeader
        Get
            Return _StoragePDACollectionHeader
        End Get
        Set(value As StoragePDACollectionHeader)
            ' SetPropertyValue raises the property-change notification, which lets a view bound to
            ' this object see the selected header change.
            SetPropertyValue("StoragePDACollectionHeader", _StoragePDACollectionHeader, value)
        End Set
    End Property
End Class

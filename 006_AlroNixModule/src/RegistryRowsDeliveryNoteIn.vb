' Persistent XPO object that links one registry header to one incoming delivery note row. The
' attributes keep it out of navigation and stop users creating it from the UI. Both references are
' set through SetPropertyValue. That call stores the new value and raises change notification, so
' the object space sees the edit; writing the backing field directly would skip this.
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class RegistryRowsDeliveryNoteIn
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _RegistryHeader As RegistryHeader
    Public Property RegistryHeader() As RegistryHeader
        Get
            Return _RegistryHeader
        End Get
        Set(ByVal value As RegistryHeader)
            SetPropertyValue(Of RegistryHeader)("RegistryHeader", _RegistryHeader, value)
        End Set
    End Property

    Private _DeliveryNoteInRows As DeliveryNoteInRows
    Public Property DeliveryNoteInRows() As DeliveryNoteInRows
        Get
            Return _DeliveryNoteInRows
        End Get
        Set(ByVal value As DeliveryNoteInRows)
            SetPropertyValue(Of DeliveryNoteInRows)("DeliveryNoteInRows", _DeliveryNoteInRows, value)
        End Set
    End Property
End Class

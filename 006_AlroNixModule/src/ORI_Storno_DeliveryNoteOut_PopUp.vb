' Holds one eORIStornoDeliveryNoteOutType choice made in a dialog. The object is non-persistent,
' hidden from navigation and not user-creatable, so the selected value lives only in memory and is
' never written to the database.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions, CreatableItem(False), NavigationItem(False), NonPersistent>
Public Class ORI_Storno_DeliveryNoteOut_PopUp
    Inherits BaseObject
    ' Inherits BaseObject' in v15.1.4+
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ' Fields...
    Private _ORIStornoDeliveryNoteOutType As eORIStornoDeliveryNoteOutType
    Public Property ORIStornoDeliveryNoteOutType As eORIStornoDeliveryNoteOutType
        Get
            Return _ORIStornoDeliveryNoteOutType
        End Get
        Set(value As eORIStornoDeliveryNoteOutType)
            ' AfterConstruction assigns nothing, so until the user picks a value the property
            ' holds the enum's default member.
            SetPropertyValue(Of eORIStornoDeliveryNoteOutType)("ORIStornoDeliveryNoteOutType", _ORIStornoDeliveryNoteOutType, value)
        End Set
    End Property
End Class

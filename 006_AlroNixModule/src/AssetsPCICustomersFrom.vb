' Links an AssetsPCIHeader to one CustomersFrom. It is the many side of a one-to-many association
' and is hidden from navigation and creation in the UI.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions> _
      <NavigationItem(False)> _
      <CreatableItem(False)> _
Public Class AssetsPCICustomersFrom
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _AssetsPCIHeader As AssetsPCIHeader
    ''' <summary>
    ''' The association name must match the one on AssetsPCIHeader's collection. Setting this
    ''' property also places the object in that header's collection.
    ''' </summary>
    <Association("AssetsPCIHeader-AssetsPCICustomersFrom", GetType(AssetsPCIHeader))> _
    Public Property AssetsPCIHeader As AssetsPCIHeader
        Get
            Return _AssetsPCIHeader
        End Get
        Set(value As AssetsPCIHeader)
            SetPropertyValue("AssetsPCIHeader", _AssetsPCIHeader, value)
        End Set
    End Property

    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
End Class

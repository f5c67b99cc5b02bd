' LocalityType is a persistent lookup object listed under RealEstateStocks that pairs a short name
' with an eRoomCount value. LocalityLists rows point at it through their LocalityType property.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions()> _
<NavigationItem("RealEstateStocks")> _
Public Class LocalityType
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    Dim _ShortName As String

    Public Property RoomCount() As eRoomCount
        Get
            Return _RoomCount
        End Get
        Set(value As eRoomCount)
            SetPropertyValue("RoomCount", _RoomCount, value)
        End Set
    End Property
    Dim _RoomCount As eRoomCount

End Class

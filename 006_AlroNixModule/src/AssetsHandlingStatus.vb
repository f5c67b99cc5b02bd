' Holds a status entry for assets handling, with a numeric QueueIndex and a ShortName. It is
' hidden from navigation and cannot be created from the UI, so entries come from elsewhere.
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB

<DefaultClassOptions> _
  <NavigationItem(False)> _
  <CreatableItem(False)> _
Public Class AssetsHandlingStatus
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' No uniqueness or range rule is applied to QueueIndex here.
    ''' </summary>
    Private _QueueIndex As Long
    Public Property QueueIndex As Long
        Get
            Return _QueueIndex
        End Get
        Set(value As Long)
            SetPropertyValue("QueueIndex", _QueueIndex, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
End Class

' Persistent row that holds a single text line, InfoString, for the ServiceFinder info list. That
' list is built with a never-true criteria, so rows appear in it only when they are added in
' memory.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions()>
<CreatableItem(False)>
<NavigationItem(False)>
Public Class ServiceFinderInfo
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    Private _InfoString As String
    Public Property InfoString() As String
        Get
            Return _InfoString
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("InfoString", _InfoString, value)
        End Set
    End Property
End Class

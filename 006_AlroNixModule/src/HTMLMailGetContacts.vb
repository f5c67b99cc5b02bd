' Non-persistent holder for a ContactsProperties string. As an auto-property it bypasses
' SetPropertyValue and raises no change notification when set.
Imports AlroNix.[Module]
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
<DefaultClassOptions(), NonPersistent, NavigationItem(False), CreatableItem(False)>
Public Class HTMLMailGetContacts
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Public Property ContactsProperties() As String
End Class

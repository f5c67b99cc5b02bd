' Declares an empty business class with no properties of its own. Lacking NonPersistent, it is
' stored, but it is hidden from navigation and creation.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
<DefaultClassOptions()>
 <NavigationItem(False)>
<CreatableItem(False)>
Public Class WEB
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
End Class

' Non-persistent popup object that carries only a date, DateCreated.
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions> _
<NonPersistent()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class LateChargesPopup
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' This is an auto-property rather than a SetPropertyValue property, so changing it raises no
    ''' property-change notification.
    ''' </summary>
    Public Property DateCreated As Date

End Class

' Non-persistent popup object that carries one editable date, DateTerminating; the attributes keep
' it out of navigation and stop users creating it directly.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraPivotGrid.Preview
Imports DevExpress.Persistent.Base


<DefaultClassOptions, NonPersistent, CreatableItem(False), NavigationItem(False)>
Public Class ContractDatePopup
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Public Property DateTerminating As Date

End Class

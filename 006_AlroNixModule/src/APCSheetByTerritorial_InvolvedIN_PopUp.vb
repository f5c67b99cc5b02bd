' Non-persistent popup model whose only state is one selected ProductsFunding record, set through
' SetPropertyValue so the detail view sees the change; XPO creates no table for it, and it is
' hidden from navigation and the New menu.
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions(), DevExpress.Xpo.NonPersistent()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class APCSheetByTerritorial_InvolvedIN_PopUp
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _ProductsFunding As ProductsFunding
    Public Property ProductsFunding() As ProductsFunding
        Get
            Return _ProductsFunding
        End Get
        Set(ByVal value As ProductsFunding)
            SetPropertyValue("ProductsFunding", _ProductsFunding, value)
        End Set
    End Property

End Class

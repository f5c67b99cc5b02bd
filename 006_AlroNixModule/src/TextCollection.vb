' A non-persistent business class with a single RowGroup text property; XPO creates no table for
' it, so its instances exist only in memory.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Xpo

<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
<NonPersistent>
Public Class TextCollection
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

    ''' <summary>
    ''' Plain text value; SetPropertyValue raises a change notification so that bound editors
    ''' update.
    ''' </summary>
    Private _RowGroup As String
    Public Property RowGroup() As String
        Get
            Return _RowGroup
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RowGroup", _RowGroup, value)
        End Set
    End Property

End Class

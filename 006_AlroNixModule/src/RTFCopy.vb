' Persists a copy of RTF text with the user who created it. The user is stamped once, when a new
' copy is first saved.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Security
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class RTFCopy
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' The current user is reloaded by key into this session, because XPO only accepts
        ' references to objects of the same session. Later saves skip this step and keep the first
        ' user.
        If Session.IsNewObject(Me) Then UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
    End Sub

    <NonCloneable>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set
            SetPropertyValue("UserCreated", _UserCreated, Value)
        End Set
    End Property
    Private _UserCreated As User

    <Size(-1)>
    Public Property RTFString As String
        Get
            Return _RTFString
        End Get
        Set
            SetPropertyValue("RTFString", _RTFString, Value)
        End Set
    End Property
    Private _RTFString As String

End Class

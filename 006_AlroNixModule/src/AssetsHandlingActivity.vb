' Persistent XPO business object that records one activity note against an AssetsHandling record.
' It is hidden from navigation and cannot be created directly in the UI. On its first save it
' records when it was created and by which security user.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Validation

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class AssetsHandlingActivity
    Inherits BaseObject

    Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        ' IsNewObject is true only until the first commit, so the creation stamps are written once
        ' and later saves leave them alone. The current user is fetched again by key into this
        ' object's Session because XPO references must belong to the same session. With nobody
        ' logged in, UserCreated stays Nothing. The field is assigned directly, which skips
        ' SetPropertyValue's change notification.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            If Not SecuritySystem.CurrentUser Is Nothing Then
                _UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
            End If
        End If

    End Sub

    Dim _AssetsHandling As AssetsHandling
    ''' <summary>
    ''' No Association attribute is declared, so this is a one-way reference to the parent.
    ''' </summary>
    Public Property AssetsHandling() As AssetsHandling
        Get
            Return _AssetsHandling
        End Get
        Set(ByVal value As AssetsHandling)
            SetPropertyValue(Of AssetsHandling)("AssetsHandling", _AssetsHandling, value)
        End Set
    End Property

    Dim _ObjectCreated As DateTime
    <NonCloneable()>
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Dim _UserCreated As User
    <NonCloneable()>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    Dim _Note As String
    ''' <summary>
    ''' Size(-1) maps Note to an unlimited-length text column.
    ''' </summary>
    <Size(-1)>
    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Note", _Note, value)
        End Set
    End Property

End Class

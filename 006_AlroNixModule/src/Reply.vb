' Stores one reply to a question: its text, the time it was made and the user who wrote it. The
' time and author are stamped once, when a new reply is constructed, and are not reset when a
' stored reply is loaded again. The Question property links the reply to its question.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' A reply of the question's author to the support side (QuestionVC.aCreateReply): its text,
''' when and by whom it was written. The question's event history (HTMLModule) lists it.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
Public Class Reply
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' XPO calls AfterConstruction only for newly created objects, not for ones loaded from the
    ''' database, so the stamps below are never overwritten on reload.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ObjectCreated = DateTime.Now
        ' TryCast yields Nothing when no one is signed in or the current user is not a User,
        ' leaving the author empty.
        UserCreated = TryCast(SecuritySystem.CurrentUser, User)
        ' The current user object belongs to another session, and XPO does not allow a reference
        ' to cross sessions, so the same user is fetched by its Oid within this reply's own
        ' Session.
        If UserCreated IsNot Nothing Then UserCreated = Session.GetObjectByKey(Of User)(UserCreated.Oid)
    End Sub

    Public Property Question() As Question
        Get
            Return _Question
        End Get
        Set(ByVal value As Question)
            SetPropertyValue(Of Question)("Question", _Question, value)
        End Set
    End Property
    Private _Question As Question

    <Size(SizeAttribute.Unlimited)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property
    Private _Description As String

    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Private _ObjectCreated As DateTime

    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property
    Private _UserCreated As User
End Class

Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' The chat window with the vendor's support (SISChatVC): HTMLBody is the message being typed,
''' HTMLEvents the conversation as the chat server (SISChat.ashx) returns it. Never stored.
''' </summary>
<DefaultClassOptions(), NonPersistent(), NavigationItem(False), CreatableItem(False)>
Public Class SISChat
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _User As User
    Public Property User() As User
        Get
            Return _User
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("User", _User, value)
        End Set
    End Property

    Private _HTMLBody As String
    <Size(SizeAttribute.Unlimited)>
    Public Property HTMLBody() As String
        Get
            Return _HTMLBody
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("HTMLBody", _HTMLBody, value)
        End Set
    End Property

    Private _HTMLEvents As String
    <Size(SizeAttribute.Unlimited), EditorAlias(EditorAliases.HtmlPropertyEditor)>
    Public Property HTMLEvents() As String
        Get
            Return _HTMLEvents
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("HTMLEvents", _HTMLEvents, value)
        End Set
    End Property

    ''' <summary>
    ''' The id of a chat server request: JSON naming the company, the user, the direction and the
    ''' text, escaped for the URL query. eIn posts the text as the user's new message; eOut only
    ''' asks for the conversation.
    ''' </summary>
    Public Function CreateJSONSerialize(ByVal text As String, ByVal direction As eChatDirection) As String
        Dim message As New JObject()
        message("Company") = GeneralFunction.GLOBAL_Company
        message("User") = If(User Is Nothing, "", User.UserName)
        message("FullName") = If(User Is Nothing, "", User.FullName)
        message("Direction") = direction.ToString()
        message("Text") = If(text, "")
        Return Uri.EscapeDataString(message.ToString(Formatting.None))
    End Function

    ''' <summary>The id of a request for the conversation so far (no new message).</summary>
    Public Function GetLastChat() As String
        Return CreateJSONSerialize("", eChatDirection.eOut)
    End Function
End Class

Imports Newtonsoft.Json.Linq

''' <summary>
''' The support chat stand-in (SISChat.ashx): a message sent with direction eIn joins the user's
''' conversation, a poll (eOut) only reads it, and an id that is no chat JSON is refused.
''' </summary>
Public Class ChatTests
    Private Shared Function Id(ByVal user As String, ByVal direction As String, ByVal text As String) As String
        Return New JObject From {{"Company", "TEST"}, {"User", user}, {"FullName", "Test " & user}, {"Direction", direction}, {"Text", text}}.ToString()
    End Function

    <Fact>
    Public Sub SentMessageJoinsTheConversationAndPollsOnlyReadIt()
        Dim status As Integer = 200
        Dim user As String = "chat-" & Guid.NewGuid().ToString("N")
        Dim first As String = SignInService.SISChat.Answer(Id(user, "eIn", "Hello <support> & 100%"), status)
        Assert.Equal(200, status)
        Assert.Contains("Hello &lt;support&gt; &amp; 100%", first)
        Assert.Contains("Test " & user, first)
        Dim polled As String = SignInService.SISChat.Answer(Id(user, "eOut", "draft not sent"), status)
        Assert.Equal(first, polled)
        Assert.DoesNotContain("draft", polled)
        Dim other As String = SignInService.SISChat.Answer(Id(user & "-other", "eOut", ""), status)
        Assert.DoesNotContain("Hello", other)
    End Sub

    <Fact>
    Public Sub AnIdThatIsNoChatJsonIsRefused()
        Dim status As Integer = 200
        SignInService.SISChat.Answer("not json", status)
        Assert.Equal(400, status)
    End Sub
End Class

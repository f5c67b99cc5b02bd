''' <summary>
''' MsgBox for the web parts: on a web server there is no one to answer a message box (Mono's MsgBox
''' needs a display and throws here), so the message goes to the user's next page and the answer is OK.
''' </summary>
Friend Module WebInteraction
    Friend Function MsgBox(ByVal Prompt As Object, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal Title As Object = Nothing) As MsgBoxResult
        DevExpress.ExpressApp.Web.WebApplication.ShowMessage(CStr(Prompt))
        Return MsgBoxResult.Ok
    End Function
End Module

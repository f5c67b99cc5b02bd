Imports System
Imports System.Net
Imports System.Text
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering

''' <summary>
''' The event history of a support question: the question itself, then its answers by time.
''' CreateHTMLEvents gives HTML (the question's HTMLEvents), CreateHTMLEventsMail plain text lines
''' for e-mail bodies.
''' </summary>
Public Module HTMLModule

    Private Function Answers(ByVal question As Question, ByVal session As Session) As XPCollection(Of Answer)
        Dim list As New XPCollection(Of Answer)(session, CriteriaOperator.Parse("Question.Oid=?", question.Oid))
        list.Sorting.Add(New SortProperty("ObjectCreated", DevExpress.Xpo.DB.SortingDirection.Ascending))
        Return list
    End Function

    Private Function UserName(ByVal user As DevExpress.Persistent.BaseImpl.User) As String
        If user Is Nothing Then Return ""
        Return user.FullName
    End Function

    Public Function CreateHTMLEvents(ByVal question As Question, ByVal session As Session) As String
        If question Is Nothing Then Return ""
        Dim sb As New StringBuilder()
        sb.Append("<table>")
        sb.AppendFormat("<tr><td><b>{0:yyyy.MM.dd HH:mm}</b> {1}</td></tr><tr><td><b>{2}</b><br/>{3}</td></tr>",
                        question.ObjectCreated, WebUtility.HtmlEncode(UserName(question.UserCreated)),
                        WebUtility.HtmlEncode(If(question.Subject, "")), If(question.Description, ""))
        For Each a As Answer In Answers(question, session)
            sb.AppendFormat("<tr><td><b>{0:yyyy.MM.dd HH:mm}</b> {1}</td></tr><tr><td>{2}</td></tr>",
                            a.ObjectCreated, WebUtility.HtmlEncode(UserName(a.UserCreated)), If(a.Description, ""))
        Next
        sb.Append("</table>")
        Return sb.ToString()
    End Function

    Public Function CreateHTMLEventsMail(ByVal question As Question, ByVal session As Session) As String
        If question Is Nothing Then Return ""
        Dim sb As New StringBuilder()
        sb.AppendLine(String.Format("{0:yyyy.MM.dd HH:mm} {1}: {2}", question.ObjectCreated, UserName(question.UserCreated), question.Subject))
        sb.AppendLine(If(question.Description, ""))
        For Each a As Answer In Answers(question, session)
            sb.AppendLine()
            sb.AppendLine(String.Format("{0:yyyy.MM.dd HH:mm} {1}:", a.ObjectCreated, UserName(a.UserCreated)))
            sb.AppendLine(If(a.Description, ""))
        Next
        Return sb.ToString()
    End Function
End Module

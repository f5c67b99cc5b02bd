' Builds a question's history in two forms from the same data: the question first, then its
' answers and replies merged by creation time through Answers. Both public functions query in the
' session they are given and return an empty string for a null question.
Imports System
Imports System.Net
Imports System.Text
Imports System.Linq
Imports System.Collections.Generic
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering

''' <summary>
''' The event history of a support question: the question itself, then its answers and replies
''' by time. CreateHTMLEvents gives HTML (the question's HTMLEvents), CreateHTMLEventsMail plain
''' text lines for e-mail bodies.
''' </summary>
Public Module HTMLModule

    ''' <summary>One entry of the history: an answer or a reply.</summary>
    Private Class Entry
        Public ObjectCreated As DateTime
        Public UserCreated As DevExpress.Persistent.BaseImpl.User
        Public Description As String
    End Class

    ''' <summary>The answers and the replies of a question, by time.</summary>
    Private Function Answers(ByVal question As Question, ByVal session As Session) As List(Of Entry)
        ' Entries keep only the fields that Answer and Reply share, so both kinds can be sorted in
        ' one list.
        Dim list As New List(Of Entry)
        For Each a As Answer In New XPCollection(Of Answer)(session, CriteriaOperator.Parse("Question.Oid=?", question.Oid))
            list.Add(New Entry With {.ObjectCreated = a.ObjectCreated, .UserCreated = a.UserCreated, .Description = a.Description})
        Next
        For Each r As Reply In New XPCollection(Of Reply)(session, CriteriaOperator.Parse("Question.Oid=?", question.Oid))
            list.Add(New Entry With {.ObjectCreated = r.ObjectCreated, .UserCreated = r.UserCreated, .Description = r.Description})
        Next
        ' OrderBy is stable, so when an answer and a reply have the same timestamp, the answer
        ' comes first.
        Return list.OrderBy(Function(x) x.ObjectCreated).ToList()
    End Function

    ''' <summary>
    ''' A missing creator gives an empty name instead of a null reference.
    ''' </summary>
    Private Function UserName(ByVal user As DevExpress.Persistent.BaseImpl.User) As String
        If user Is Nothing Then Return ""
        Return user.FullName
    End Function

    Public Function CreateHTMLEvents(ByVal question As Question, ByVal session As Session) As String
        If question Is Nothing Then Return ""
        Dim sb As New StringBuilder()
        sb.Append("<table>")
        ' Each entry becomes two table rows: a bold timestamp with the user name, then the text.
        ' The question's text row also carries the bold subject. The user name and the subject go
        ' through HtmlEncode.
        sb.AppendFormat("<tr><td><b>{0:yyyy.MM.dd HH:mm}</b> {1}</td></tr><tr><td><b>{2}</b><br/>{3}</td></tr>",
                        question.ObjectCreated, WebUtility.HtmlEncode(UserName(question.UserCreated)),
                        WebUtility.HtmlEncode(If(question.Subject, "")), If(question.Description, ""))
        For Each a As Entry In Answers(question, session)
            sb.AppendFormat("<tr><td><b>{0:yyyy.MM.dd HH:mm}</b> {1}</td></tr><tr><td>{2}</td></tr>",
                            a.ObjectCreated, WebUtility.HtmlEncode(UserName(a.UserCreated)), If(a.Description, ""))
        Next
        sb.Append("</table>")
        Return sb.ToString()
    End Function

    Public Function CreateHTMLEventsMail(ByVal question As Question, ByVal session As Session) As String
        If question Is Nothing Then Return ""
        Dim sb As New StringBuilder()
        ' Layout: a header line with time, user and subject, then the description, then each entry
        ' after a blank line. A null subject formats as empty.
        sb.AppendLine(String.Format("{0:yyyy.MM.dd HH:mm} {1}: {2}", question.ObjectCreated, UserName(question.UserCreated), question.Subject))
        sb.AppendLine(If(question.Description, ""))
        For Each a As Entry In Answers(question, session)
            sb.AppendLine()
            sb.AppendLine(String.Format("{0:yyyy.MM.dd HH:mm} {1}:", a.ObjectCreated, UserName(a.UserCreated)))
            sb.AppendLine(If(a.Description, ""))
        Next
        Return sb.ToString()
    End Function
End Module

' Sends mail through SmtpClient at three levels of detail: a bare send that lets exceptions
' escape, a quick send with port, SSL and credential choices, and a full send that builds a
' MailMessage from semicolon-separated recipient lists and attachments. The two richer methods
' report a failed send by showing a message box and returning False instead of throwing. The calls
' share no state, and each one creates its own client.
Imports System
Imports System.Net ' for NetworkCredential class
Imports System.Net.Mail ' for SMTPClient()
Imports System.Net.Mime

Public Class SMTP

    ''' <summary>
    ''' Uses the client's default port and no credentials, and any send failure passes up to the
    ''' caller.
    ''' </summary>
    Public Shared Sub BrainDeadSimpleEmailSend(ByVal strFrom As String, ByVal strTo As String, ByVal strSubject As String, ByVal strBody As String, ByVal smtpHost As String)
        Dim client As New SmtpClient(smtpHost)
        client.Send(strFrom, strTo, strSubject, strBody)
    End Sub

    Public Shared Function QuickiEMail(ByVal strFrom As String, ByVal strTo As String, ByVal strSubject As String, ByVal strBody As String, ByVal smtpHost As String, Optional ByVal smtpPort As Integer = 25, Optional ByVal usesSSL As Boolean = False, Optional ByVal SSLUsername As String = Nothing, Optional ByVal SSLPassword As String = Nothing, Optional ByVal SSLDomain As String = Nothing) As Boolean
        Try
            Dim client As New SmtpClient(smtpHost, smtpPort)
            client.EnableSsl = usesSSL
            ' Credentials are set only when SSL is on. Len counts both Nothing and an empty string
            ' as 0, so when the username and password are both missing the default credentials are
            ' used, and when only the username is missing the sender address takes its place.
            If usesSSL Then
                If (Len(SSLUsername) = 0 AndAlso Len(SSLPassword) = 0) Then
                    client.UseDefaultCredentials = True
                Else
                    If Len(SSLUsername) = 0 Then
                        client.Credentials = New NetworkCredential(strFrom, SSLPassword, SSLDomain)
                    Else
                        client.Credentials = New NetworkCredential(SSLUsername, SSLPassword, SSLDomain)
                    End If
                End If
            End If
            client.Send(strFrom, strTo, strSubject, strBody)
        Catch ex As Exception
            ' A failure is shown to the user and becomes a False result instead of being rethrown.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Mail Send Error")

            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' strTo, strCC, strBcc and strAttachments are semicolon-separated lists whose entries are
    ''' trimmed, with empty entries skipped, so "a@x; ;b@x;" adds two recipients. The message is
    ''' built outside the Try, so a malformed address or a missing attachment file throws to the
    ''' caller instead of showing a message box.
    ''' </summary>
    Public Shared Function SendEMail(ByVal strFrom As String, ByVal strTo As String, ByVal strSubject As String, ByVal strBody As String, ByVal IsHTML As Boolean, ByVal smtpHost As String, _
     Optional ByVal AltView As System.Net.Mail.AlternateView = Nothing, Optional ByVal strCC As String = Nothing, Optional ByVal strBcc As String = Nothing, _
     Optional ByVal strAttachments As String = Nothing, Optional ByVal smtpPort As Integer = 25, Optional ByVal usesSSL As Boolean = False, Optional ByVal SSLUsername As String = Nothing, _
     Optional ByVal SSLPassword As String = Nothing, Optional ByVal SSLDomain As String = Nothing) As Boolean


        Dim intTo As Int32
        Dim intID As Integer
        Dim strItem As String
        Dim tmp As Integer
        Dim str1 As String
        Dim intMax As Integer

        Dim objMailMsg As New MailMessage

        With objMailMsg

            .From = New MailAddress(strFrom)
            Dim strToArray() As String
            strToArray = Split(strTo, ";")
            For intTo = 0 To UBound(strToArray)
                If Len(Trim(strToArray(intTo))) <> 0 Then
                    .To.Add(Trim(strToArray(intTo)))
                End If
            Next intTo

            .Subject = strSubject
            .Body = strBody
            .IsBodyHtml = IsHTML

            If Not AltView Is Nothing Then
                .AlternateViews.Add(AltView)
            End If

            If Len(strCC) <> 0 Then
                strToArray = Split(strCC, ";")
                For intTo = 0 To UBound(strToArray)
                    If Len(Trim(strToArray(intTo))) <> 0 Then
                        .CC.Add(Trim(strToArray(intTo)))
                    End If
                Next intTo
            End If


            If Len(strBcc) <> 0 Then
                strToArray = Split(strBcc, ";")
                For intTo = 0 To UBound(strToArray)
                    If Len(Trim(strToArray(intTo))) <> 0 Then
                        .Bcc.Add(Trim(strToArray(intTo)))
                    End If
                Next intTo
            End If


            If Len(strAttachments) <> 0 Then

                strToArray = Split(strAttachments, ";")
                For intID = 0 To UBound(strToArray)
                    strItem = Trim(strToArray(intID))
                    If Len(strItem) <> 0 Then

                        ' An attachment can carry options in parentheses after its path. For
                        ' "C:\a.txt (text/plain, 7bit)", tmp is the position of "(", str1 takes
                        ' everything between it and the final character, here "text/plain, 7bit",
                        ' and the path becomes "C:\a.txt".
                        tmp = InStr(strItem, "(")
                        If tmp Then
                            str1 = Mid(strItem, tmp + 1, Len(strItem) - tmp - 1)
                            strItem = Trim(Left(strItem, tmp - 1))
                            Dim objAttachment As New Attachment(strItem)

                            Dim arrType() = Split(str1, ",")
                            intMax = UBound(arrType)
                            tmp = 0
                            Do While tmp <= intMax
                                str1 = Trim(arrType(tmp))
                                If Len(str1) = 0 Then
                                Else
                                    ' Only the first two comma fields are used: field 0 sets the
                                    ' media type and field 1 sets the transfer encoding. An empty
                                    ' field leaves that setting at its default, and any later
                                    ' fields are ignored.
                                    Select Case tmp
                                        Case 0
                                            objAttachment.ContentType.MediaType = str1
                                        Case 1
                                            Select Case LCase(str1)
                                                Case "quotedprintable", "quoted-printable"
                                                    objAttachment.TransferEncoding = TransferEncoding.QuotedPrintable
                                                Case "sevenbit", "7bit"
                                                    objAttachment.TransferEncoding = TransferEncoding.SevenBit
                                                ' Any encoding name not recognised above falls back
                                                ' to Base64.
                                                Case Else
                                                    objAttachment.TransferEncoding = TransferEncoding.Base64
                                            End Select
                                    End Select
                                End If
                                tmp = tmp + 1
                            Loop
                            .Attachments.Add(objAttachment)
                        Else
                            .Attachments.Add(New Attachment(strItem))
                        End If
                    End If
                Next intID
            End If
        End With

        Try
            Dim client As New SmtpClient(smtpHost, smtpPort)
            client.EnableSsl = usesSSL
            ' This is the same credential choice as in QuickiEMail: with no username and no
            ' password the default credentials are used, and with no username the sender address
            ' is used.
            If usesSSL Then
                If (Len(SSLUsername) = 0 AndAlso Len(SSLPassword) = 0) Then
                    client.UseDefaultCredentials = True
                Else
                    If Len(SSLUsername) = 0 Then
                        client.Credentials = New NetworkCredential(strFrom, SSLPassword, SSLDomain)
                    Else
                        client.Credentials = New NetworkCredential(SSLUsername, SSLPassword, SSLDomain)
                    End If
                End If
            End If
            client.Send(objMailMsg)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Mail Error")
            Return False
        Finally
            ' MailMessage.Dispose also disposes its alternate views, so the caller's AltView is
            ' detached first and can still be used after this call.
            If Not AltView Is Nothing Then
                objMailMsg.AlternateViews.Remove(AltView)
            End If
            objMailMsg.Dispose()
        End Try

        Return True
    End Function

End Class

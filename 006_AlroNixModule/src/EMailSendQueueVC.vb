Imports System.Net.Mail
Imports System.IO

Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base

''' <summary>
''' Sends every queued row of the selected queue headers over SMTP and records the result on each
''' row.
''' </summary>
Public Class EMailSendQueueVC
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        RegisterActions(components)

        ' Please, add any initialization code after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Perform necessary actions when the Controller is activated. 
    ''' </summary>
    ''' <remarks>
    ''' Override this method to add code which is called when
    ''' Controller becomes Active.
    ''' </remarks>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform necessary actions in an inherited Controller. 
        ' BaseController performs necessary actions when a Controller is activated. 
        ' Override this method to add code to be called when the Controller is activated. 
        ' If you override this method without calling the base code, the BaseController's actions will not be performed.
    End Sub

    ''' <summary>
    ''' Perform necessary actions when the Controller is deactivated. 
    ''' </summary>
    ''' <remarks>
    ''' Override this method to add code which is called when Controller 
    ''' becomes InActive.
    ''' </remarks>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        ' Perform necessary actions in an inherited Controller. 
        ' BaseController performs necessary actions when a Controller is deactivated. 
        ' Override this method to add code to be called when the Controller is deactivated. 
        ' If you override this method without calling the base code, the BaseController's actions will not be performed.
    End Sub

    Private Sub aEMailSendQueue_Send_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aEMailSendQueue_Send.Execute
        Try
            Dim xos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            ' Stops before any settings are read when nothing is selected; the outer Catch shows
            ' the message.
            If View.SelectedObjects.Count = 0 Then
                Throw New Exception("*Nincs kiválasztva egyetlen sor sem! A folyamat megszakadt!")
            End If

            ' Criteria 1=1 matches any record, so the first WebParameters found supplies the SMTP
            ' settings.
            Dim webParameters As WebParameters = xos.FindObject(Of WebParameters)(CriteriaOperator.Parse("1=1"))
            ' All four SMTP values must be filled; the port is checked through its string form.
            If String.IsNullOrEmpty(webParameters.SMTPHost) Or String.IsNullOrEmpty(webParameters.SMTPPassword) Or String.IsNullOrEmpty(CStr(webParameters.SMTPPort)) Or String.IsNullOrEmpty(webParameters.SMTPUserName) Then
                Throw New Exception("*Hiányosak az SMTP Server adatok! Kérem, ellenőrizze!")
            End If


            For Each currentObject As EMailSendQueueHeader In View.SelectedObjects

                ' A header without rows sends nothing but is still marked executed below.
                If currentObject.EMailSendQueueRows.Count > 0 Then
                    ' Send e-mail
                    Dim client As SmtpClient = New SmtpClient()
                    With client
                        .Credentials = New System.Net.NetworkCredential(webParameters.SMTPUserName, webParameters.SMTPPassword)
                        .Port = CInt(webParameters.SMTPPort)
                        .Host = webParameters.SMTPHost
                        .EnableSsl = webParameters.EnableSsl
                    End With

                    For Each qItem In currentObject.EMailSendQueueRows
                        ' Per-row Try: a failing row records its error and the loop moves on to
                        ' the next row.
                        Try
                            Using theMail As MailMessage = New MailMessage()
                            With theMail
                                ' MailAddress throws on an empty or malformed address, and that
                                ' error ends up in the row's ExceptionMessage.
                                .From = New MailAddress(qItem.EMailFrom)
                                ' To.Add accepts a comma-separated list, so one row can address
                                ' several recipients.
                                .To.Add(qItem.EMailTo)
                                .Subject = qItem.Subject
                                .IsBodyHtml = True
                                .Body = qItem.HTMLBody
                                If qItem.FileAttachments1 IsNot Nothing Then
                                    Dim st As MemoryStream = New MemoryStream()
                                    qItem.FileAttachments1.SaveToStream(st)
                                    ' The stream is rewound after writing; otherwise the
                                    ' attachment would be read from the end and come out empty.
                                    st.Seek(0L, SeekOrigin.Begin)
                                    ' The content type is always application/pdf here, whatever
                                    ' the file name is.
                                    .Attachments.Add(New Attachment(st, qItem.FileAttachments1.FileName, "application/pdf"))
                                End If

                                If qItem.FileAttachments2 IsNot Nothing Then
                                    Dim st As MemoryStream = New MemoryStream()
                                    qItem.FileAttachments2.SaveToStream(st)
                                    st.Seek(0L, SeekOrigin.Begin)
                                    .Attachments.Add(New Attachment(st, qItem.FileAttachments2.FileName, "application/pdf"))
                                End If

                                If qItem.FileAttachments3 IsNot Nothing Then
                                    Dim st As MemoryStream = New MemoryStream()
                                    qItem.FileAttachments3.SaveToStream(st)
                                    st.Seek(0L, SeekOrigin.Begin)
                                    .Attachments.Add(New Attachment(st, qItem.FileAttachments3.FileName, "application/pdf"))
                                End If

                                For Each attItem In qItem.EMailSendQueueRows_FileAttachment
                                    Dim st As MemoryStream = New MemoryStream()
                                    attItem.FileAttachments.SaveToStream(st)
                                    st.Seek(0L, SeekOrigin.Begin)
                                    .Attachments.Add(New Attachment(st, attItem.FileAttachments.FileName, "application/pdf"))
                                Next
                            End With

                            client.Send(theMail)
                            End Using

                            ' Clears an error left by an earlier failed attempt.
                            qItem.ExceptionMessage = ""

                        Catch ex As System.Exception
                            qItem.ExceptionMessage = ex.Message
                        End Try
                    Next
                    client.Dispose()
                End If
                ' Set even when rows failed; the per-row outcome is kept only in ExceptionMessage.
                currentObject.IsExecuted = True
            Next
            ' Single commit after all headers. If an exception escapes before this point, nothing
            ' from the run is saved, but mails already sent stay sent.
            xos.CommitChanges()
        Catch ex As Exception
            ' Errors outside a row (selection, settings, commit) are shown here with a localized
            ' caption.
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
End Class

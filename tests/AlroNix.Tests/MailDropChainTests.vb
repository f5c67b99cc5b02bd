' Drives an Outlook mail from an .eml file in the Inbox folder through the program's receive
' action into a stored attachment. The attachment is then dropped onto a customer's row by a
' simulated drag and drop, and the test checks the customer's file attachment. A second test saves
' a 24-hour reminder and reads its Outlook task back by entry id. Both tests build their objects
' in one object space and check committed results. The first test deletes its .eml whether it
' passes or fails.
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' An Outlook mail dragged onto a customer: a mail that arrives in Outlook's Inbox (an .eml in the
''' stand-in's Inbox folder) is received by the program with its attachment, and the attachment
''' dropped on a customer's row of the Outlook customer list becomes the customer's file attachment.
''' </summary>
Public Class MailDropChainTests
    <Fact>
    Public Sub AReceivedMailsAttachmentDroppedOnACustomerBecomesItsAttachment()
        ' A random subject and file name keep this run's mail, attachment and customer apart from
        ' earlier runs in the same Inbox and database.
        Dim name As String = "M" & Guid.NewGuid().ToString("N").Substring(0, 10)
        ' The Inbox is taken from ALRONIX_OUTLOOK_DIR when that variable is set, and otherwise
        ' from an AlroNixOutlook folder under the temp path.
        Dim inbox = IO.Path.Combine(If(Environment.GetEnvironmentVariable("ALRONIX_OUTLOOK_DIR"), IO.Path.Combine(IO.Path.GetTempPath(), "AlroNixOutlook")), "Inbox")
        IO.Directory.CreateDirectory(inbox)
        Dim eml = IO.Path.Combine(inbox, name & ".eml")
        ' A two-part MIME message with a plain-text body and one attachment. The attachment is the
        ' base64 of the ten ASCII bytes of "seed offer", which is why the stored file's size must
        ' be 10.
        IO.File.WriteAllText(eml, String.Join(vbCrLf, {"From: <anna@example.org>", "Subject: " & name, "Content-Type: multipart/mixed; boundary=""b1""", "",
            "--b1", "Content-Type: text/plain", "", "offer attached",
            "--b1", "Content-Disposition: attachment; filename=""" & name & ".txt""", "Content-Transfer-Encoding: base64", "", Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("seed offer")), "--b1--", ""}))
        Try
            Using app = TestDatabase.LoggedOnApplication()
                Dim os = TestDatabase.NewObjectSpace(app)
                ' The current user is reloaded into this object space so that its changed Email
                ' commits together with the person and customer.
                Dim user = os.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(os.GetKeyValue(SecuritySystem.CurrentUser))
                user.Email = "admin@alronix.test"
                ' Reuses the user's HRPerson when one exists, so repeated runs do not add a second
                ' person for the same user.
                Dim person = If(os.FindObject(Of HRPerson)(CriteriaOperator.Parse("User=?", user)), os.CreateObject(Of HRPerson)())
                person.User = user
                person.DefaultOutlookFolderEntryID = New Outlook.Application().GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).EntryID
                Dim customer = os.CreateObject(Of Customers)()
                customer.Name = name
                os.CommitChanges()
                Dim mails = app.CreateListView(os, "OutlookEMailIn_ListView_CRM_Outlook", True)
                ' Receiving runs through the mail list view's own controller, so the attachment
                ' looked up next exists only if the receive path stored it under its mail's
                ' subject.
                Run(Of AlroNix.Module.Win.OutlookEmailVC)(Show(app, mails), mails, "aRecieveEmails")
                Dim attachment = os.FindObject(Of AlroNix.Module.Win.OutlookEMailAttachments)(CriteriaOperator.Parse("OutlookEMailIn.EmailSubject=?", name))
                Dim list = app.CreateListView(os, "Customers_ListView_CRM_Outlook", True)
                ' Narrowing the customer list to the new customer's Oid makes it the only row, the
                ' one that OnFirstRow hands to the drop.
                list.CollectionSource.Criteria("test") = CriteriaOperator.Parse("Oid=?", customer.Oid)
                Show(app, list)
                TestDatabase.OnFirstRow(app, list,
                    Sub(table, onRow)
                        Dim data As New System.Windows.Forms.DataObject(New ArrayList From {attachment})
                        ' OnDragDrop is protected on Control, so it is called by reflection on the
                        ' grid control. It receives the attachment in an ArrayList, at the first
                        ' row's coordinates, with Copy allowed and chosen.
                        Dim drop = GetType(System.Windows.Forms.Control).GetMethod("OnDragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                        drop.Invoke(table, {New System.Windows.Forms.DragEventArgs(data, 0, onRow.X, onRow.Y, System.Windows.Forms.DragDropEffects.Copy, System.Windows.Forms.DragDropEffects.Copy)})
                    End Sub)
                ' A fresh object space reads what the drop committed rather than objects cached in
                ' os.
                Using check = TestDatabase.NewObjectSpace(app)
                    Dim attached = check.FindObject(Of CustomersFileAttachment)(CriteriaOperator.Parse("Customers.Oid=?", customer.Oid))
                    Assert.Equal(name & ".txt", attached.File.FileName)
                    Assert.Equal(10, attached.File.Size)
                End Using
            End Using
        Finally
            ' Runs even when an assertion fails, so no test mail stays in the Inbox for later
            ' runs.
            IO.File.Delete(eml)
        End Try
    End Sub

    ''' <summary>A reminder saved for 24:00, as its form lets the user, is written as an Outlook task due at the midnight ending its day.</summary>
    <Fact>
    Public Sub AReminderFor24HoursIsWrittenAsATaskDueAtTheEndOfItsDay()
        Using app = TestDatabase.LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim reminder = os.CreateObject(Of AlroNix.Module.Win.OutlookReminder)()
            reminder.DueDate = New DateTime(2027, 3, 1)
            reminder.Hours = 24
            Dim window = Show(app, app.CreateDetailView(os, "OutlookReminder_DetailView", True, reminder))
            ' Saving through the view's SaveAction, not a bare CommitChanges, runs the controllers
            ' that write the Outlook task and fill TaskEntryID.
            window.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.DoExecute()
            Dim task = CType(New Outlook.Application().GetNamespace("MAPI").GetItemFromID(reminder.TaskEntryID), Outlook.TaskItem)
            ' Hours 24 on the due day is not refused. It rolls over to midnight at the start of
            ' the following day.
            Assert.Equal(New DateTime(2027, 3, 2), task.DueDate)
        End Using
    End Sub
End Class

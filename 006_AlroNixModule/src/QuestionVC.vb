' Drives the screens for support questions: on each view activation it switches its own actions
' and the framework's actions on or off by view id, narrows list views to what the signed-in
' user's contact and customer may see, and sets the reply and close rights for the open question.
' Deactivation mostly reverses those switches. The close, review and resubmit handlers change a
' question's state, add an Events row, commit, and only then try to send an SMTP notification
' built from the stored WebParameters; a send failure is written to ErrorLog instead of being
' raised. Worksheet actions build a WorkSheet_Header from the selected question and popup inputs:
' the general one opens it unsaved in a new window, and the subcontractor one saves it at once
' with a PDF rendered from the worksheet type's report. The list selection is kept in _selection
' by a selection handler and frozen through _noselect while the responsible-user popup is open, so
' assignment acts on the rows chosen before the popup.
Imports System.ComponentModel
Imports System.Net.Mail
Imports System.Net
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.ConditionalAppearance

Partial Public Class QuestionVC
    Inherits ViewController
    ''' <summary>
    ''' Held so the appearance events can be subscribed to for the list views; it stays Nothing when
    ''' the frame has no AppearanceController.
    ''' </summary>
    Private _AppearanceController As AppearanceController
    ''' <summary>
    ''' Questions selected in the list view, filled by Question_ListView_SelectionChanged and read
    ''' by aSetUserResponsibleQuestion_Execute. It is replaced only when at least one row is
    ''' selected, so clearing the selection leaves the last non-empty set in place.
    ''' </summary>
    Protected _selection As New Collections.ArrayList
    ''' <summary>
    ''' While True, selection changes are ignored so that _selection keeps the rows chosen before
    ''' the responsible-user popup opened; the popup's Execute and Cancel handlers set it back to
    ''' False.
    ''' </summary>
    Protected _noselect As Boolean = False

    Public Sub New()
        InitializeComponent()
        ' RegisterActions needs the components container that InitializeComponent fills, so the
        ' two calls keep this order.
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Every toggle uses the empty key, so each later SetItemValue with that key overwrites the
        ' earlier one; an action or controller is active only while all its Active items are True.
        ' The six actions start off here and are switched back on per view id below.
        Frame.GetController(Of QuestionVC).aViewQuestionInfo.Active.SetItemValue("", False)
        Frame.GetController(Of QuestionVC).aCreateAnswer.Active.SetItemValue("", False)
        Frame.GetController(Of QuestionVC).aCloseQuestion.Active.SetItemValue("", False)
        Frame.GetController(Of QuestionVC).aCreateQuestion.Active.SetItemValue("", False)
        Frame.GetController(Of QuestionVC).aCreateWorkSheetfromQuestion.Active.SetItemValue("", False)
        Frame.GetController(Of QuestionVC).aSetUserResponsibleQuestion.Active.SetItemValue("", False)
        ' A single object space serves the criteria and lookups below; they use it to bring the
        ' current user into the view's session before comparing.
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        If View.Id = "Question_WorkSheet_Header_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
        End If
        ' Like with no wildcard characters matches only this exact id, as = does in the other
        ' checks.
        If View.Id Like "Question_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of QuestionVC).aCreateWorkSheetfromQuestion.Active.SetItemValue("", True)
            Frame.GetController(Of QuestionVC).aCreateAnswer.Active.SetItemValue("", True)
            Frame.GetController(Of QuestionVC).aViewQuestionInfo.Active.SetItemValue("", True)
            Frame.GetController(Of QuestionVC).aSetUserResponsibleQuestion.Active.SetItemValue("", True)

            ' The appearance handlers are attached for each of the three question list views;
            ' CustomApplyAppearance does nothing and AppearanceApplied only forwards disabled
            ' editors to the overridable hook.
            _AppearanceController = Frame.GetController(Of AppearanceController)()
            If _AppearanceController IsNot Nothing Then
                AddHandler _AppearanceController.CustomApplyAppearance, AddressOf _AppearanceController_CustomApplyAppearance
                AddHandler _AppearanceController.AppearanceApplied, AddressOf _AppearanceController_AppearanceApplied
            End If
            ' Only this view tracks the selection, so _selection is filled only from
            ' Question_ListView and aSetUserResponsibleQuestion acts on rows picked there.
            AddHandler View.SelectionChanged, AddressOf Question_ListView_SelectionChanged
        End If
        If View.Id = "Question_ListView_User" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", False)
            Dim obs As ListView = TryCast(View, ListView)
            ' The named criterion "ByUser" shows questions whose User or AliasUser is the current
            ' user; both parameters are the same user object from the view's session.
            obs.CollectionSource.Criteria("ByUser") = CriteriaOperator.Parse("User = ? OR AliasUser=?", os.GetObject(SecuritySystem.CurrentUser), os.GetObject(SecuritySystem.CurrentUser))
            Frame.GetController(Of QuestionVC).aViewQuestionInfo.Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)

            _AppearanceController = Frame.GetController(Of AppearanceController)()
            If _AppearanceController IsNot Nothing Then
                AddHandler _AppearanceController.CustomApplyAppearance, AddressOf _AppearanceController_CustomApplyAppearance
                AddHandler _AppearanceController.AppearanceApplied, AddressOf _AppearanceController_AppearanceApplied
            End If
        End If

        If View.Id = "Question_ListView_Customers" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of QuestionVC).aViewQuestionInfo.Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of QuestionVC).aViewQuestionInfo.Active.SetItemValue("", True)
            Frame.GetController(Of RefreshController).Active.SetItemValue("", False)

            ' The customer list is scoped through the current user's Contacts record: with a
            ' contact that has a customer, only that customer's questions show; without a contact
            ' or without a customer, the criterion "1=2" matches no row and the list is empty.
            Dim contact As Contacts = os.FindObject(Of Contacts)(CriteriaOperator.Parse("User = ?", os.GetObject(SecuritySystem.CurrentUser)))
            If contact IsNot Nothing Then
                If contact.Customers IsNot Nothing Then
                    Dim obs As ListView = TryCast(View, ListView)
                    obs.CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("Customers = ?", contact.Customers)
                Else
                    Dim obs As ListView = TryCast(View, ListView)
                    obs.CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("1=2")
                End If
            Else
                Dim obs As ListView = TryCast(View, ListView)
                obs.CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("1=2")
            End If

            _AppearanceController = Frame.GetController(Of AppearanceController)()
            If _AppearanceController IsNot Nothing Then
                AddHandler _AppearanceController.CustomApplyAppearance, AddressOf _AppearanceController_CustomApplyAppearance
                AddHandler _AppearanceController.AppearanceApplied, AddressOf _AppearanceController_AppearanceApplied
            End If
        End If
        If View.Id = "Question_WorkItem_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If
        If View.Id = "QuestionClosePopup_DetailView" Then
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
        End If
        ' The subcontractor list shows questions whose UserResponsible is any user attached to a
        ' contact of the same customer as the current user's contact.
        If View.Id = "Question_ListView_Subcontractor" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of QuestionVC).aCreateWorkSheetfromQuestion.Active.SetItemValue("", True)

            ' Partner collects an OR chain of Oid comparisons, one per contact with a user; it
            ' falls back to "1=2", matching nothing, when there is none.
            Dim Partner As String = ""
            Dim con As Contacts = os.FindObject(Of Contacts)(CriteriaOperator.Parse("User = ?", os.GetObject(SecuritySystem.CurrentUser)))
            If con IsNot Nothing Then
                Dim all As New XPCollection(Of Contacts)(os.Session, CriteriaOperator.Parse("Customers=? And IsNull(User)=False", con.Customers))
                If all.Count > 0 Then
                    For i = 0 To all.Count - 1
                        If i < all.Count - 1 Then
                            ' Every term but the last gets a trailing " Or ". For contact users
                            ' with Oids A and B the text becomes "UserResponsible.Oid = 'A' Or
                            ' UserResponsible.Oid = 'B'"; with only A it is "UserResponsible.Oid =
                            ' 'A'".
                            Partner += "UserResponsible.Oid = '" + all(i).User.Oid.ToString() & "' Or "
                        Else
                            Partner += "UserResponsible.Oid = '" + all(i).User.Oid.ToString() & "'"
                        End If
                    Next
                Else
                    Partner = "1=2"
                End If
                ' When the contact has no customer the contact query above matched customer-less
                ' contacts, but the chain it built is replaced here by "1=2", so the list stays
                ' empty.
                If con.Customers IsNot Nothing Then
                    Dim obs As ListView = TryCast(View, ListView)
                    obs.CollectionSource.Criteria("ByUserResponsible") = CriteriaOperator.Parse(Partner)
                Else
                    Dim obs As ListView = TryCast(View, ListView)
                    obs.CollectionSource.Criteria("ByUserResponsible") = CriteriaOperator.Parse("1=2")
                End If

            Else
                Dim obs As ListView = TryCast(View, ListView)
                obs.CollectionSource.Criteria("ByUserResponsible") = CriteriaOperator.Parse("1=2")
            End If
        End If

        ' Both question detail views share these switches; the two blocks that follow repeat some
        ' of them with the same empty key, so the last value set for that key is the one that
        ' counts.
        If View.Id = "Question_DetailView" Or View.Id = "Question_DetailView_Info" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
        End If
        If View.Id = "Question_DetailView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", False)
            Frame.GetController(Of QuestionVC).aCreateQuestion.Active.SetItemValue("", True)
            ' Deleting stays on only for one fixed user name; every other user loses the delete
            ' action in this view.
            If SecuritySystem.CurrentUserName <> "admin.user" Then
                Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            End If
        End If
        If View.Id = "Question_DetailView_User" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", False)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of QuestionVC).aCreateQuestion.Active.SetItemValue("", True)
            If SecuritySystem.CurrentUserName <> "admin.user" Then
                Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            End If
        End If
        ' The info view is where reply and close rights are decided per question; aCloseQuestion
        ' starts off from the top of this method and is switched back on only in the branches
        ' below.
        If View.Id = "Question_DetailView_Info" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of QuestionVC).aCreateQuestion.Active.SetItemValue("", False)
            ' Delete was already switched off a few lines above, so in this view it stays off for
            ' every user name.
            If SecuritySystem.CurrentUserName <> "admin.user" Then
                Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            End If

            ' The detail view's current object is read as SelectedObjects(0); when it is not a
            ' Question, every action keeps the state set above.
            Dim selectedObject As Question = TryCast(View.SelectedObjects(0), Question)
            If selectedObject IsNot Nothing Then
                If selectedObject.QuestionClosed = eQuestionClosed.eClosed Then
                    Frame.GetController(Of QuestionVC).aCloseQuestion.Active.SetItemValue("", False)
                End If
                Dim currentUser As User = os.GetObject(SecuritySystem.CurrentUser)


                ' The creator of the question may always reply and may close it while it is open.
                ' Anyone else gets both actions only when an AliasUser is set and its Email equals
                ' the current user's Email. For example, with creator X, alias Y and current user
                ' Y, the branch at the Else below switches reply on and close on unless the
                ' question is already closed.
                If selectedObject.UserCreated.Oid <> currentUser.Oid Then
                    If selectedObject.AliasUser IsNot Nothing Then
                        If selectedObject.AliasUser.Email <> currentUser.Email Then
                            Frame.GetController(Of QuestionVC).aCloseQuestion.Active.SetItemValue("", False)
                            Frame.GetController(Of QuestionVC).aCreateReply.Active.SetItemValue("", False)
                        Else
                            Frame.GetController(Of QuestionVC).aCreateReply.Active.SetItemValue("", True)
                            If selectedObject.QuestionClosed <> eQuestionClosed.eClosed Then
                                Frame.GetController(Of QuestionVC).aCloseQuestion.Active.SetItemValue("", True)
                            End If
                        End If
                    Else
                        Frame.GetController(Of QuestionVC).aCloseQuestion.Active.SetItemValue("", False)
                        Frame.GetController(Of QuestionVC).aCreateReply.Active.SetItemValue("", False)
                    End If

                Else
                    Frame.GetController(Of QuestionVC).aCreateReply.Active.SetItemValue("", True)
                    If selectedObject.QuestionClosed <> eQuestionClosed.eClosed Then
                        Frame.GetController(Of QuestionVC).aCloseQuestion.Active.SetItemValue("", True)
                    End If
                End If

            End If
        End If

        ' A worksheet opened from a question must not offer creating another worksheet from inside
        ' itself.
        If View.Id = "WorkSheet_Header_DetailView" Then
            Frame.GetController(Of QuestionVC).aCreateWorkSheetfromQuestion.Active.SetItemValue("", False)
        End If
        ' In a reply detail view the whole ModificationsController is switched off, not only its
        ' save actions as in the question views.
        If View.Id = "Reply_DetailView" Then
            Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            If SecuritySystem.CurrentUserName <> "admin.user" Then
                Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes the selected question with the text typed in the close popup, then mails the
    ''' question's creator. The status change and its Events row are committed before the mail is
    ''' tried, so a mail failure cannot undo the closure.
    ''' </summary>
    Protected Sub aCloseQuestion_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aCloseQuestion.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim objQuestion As Question = TryCast(View.SelectedObjects(0), Question)
        ' The popup object lives in the popup's own object space; GetObject brings it into this
        ' view's space so its Description can be read next to the question.
        Dim objQuestionClosePopup As QuestionClosePopup = os.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), QuestionClosePopup))
        Dim se As Events
        If objQuestion IsNot Nothing Then
            objQuestion.QuestionStatus = eQuestionStatus.eProcessedCustomerClosed
            objQuestion.QuestionClosed = eQuestionClosed.eClosed
            objQuestion.Save()


            ' The Events row carries the same status as the question and the popup's description,
            ' giving a history entry for the closure.
            se = os.CreateObject(Of Events)()
            se.Question = objQuestion
            se.QuestionStatus = eQuestionStatus.eProcessedCustomerClosed
            se.Description = objQuestionClosePopup.Description
            se.Save()
            ' Direction is set after Save; because Save in this object space only marks the object
            ' and CommitChanges follows, the direction is still stored with that commit.
            se.EventDirection = eEventDirection.eIn
            os.CommitChanges()
            Try
                ' The criterion "1=1" matches every row, so this returns a single WebParameters
                ' record; the checks that follow throw with a prefixed message when host, user
                ' name or port are missing, and the Catch below logs that message.
                Dim eparam As WebParameters = os.FindObject(Of WebParameters)(CriteriaOperator.Parse("1=1"))
                If eparam Is Nothing Then Throw New Exception("*Nincsnek e-mail paraméterek beállítva!")
                If eparam.SMTPHost Is Nothing Then Throw New Exception("*Nincs SMTP server beállítva!")
                If eparam.SMTPUserName = "" Then Throw New Exception("*Nincs felhasználói név beállítva!")
                If eparam.SMTPPort = 0 Then Throw New Exception("*Nincs SMTP port beállítva!")
                Dim mail As New MailMessage()
                Dim SmtpServer As New SmtpClient(eparam.SMTPHost)
                mail.From = New MailAddress(eparam.Email_SupportAdmin)
                mail.To.Add(objQuestion.UserCreated.Email)
                mail.Subject = objQuestion.DocumentNumber + " számú bejelentés"
                mail.IsBodyHtml = True
                Dim strBody As String = eparam.HTMLMailTemplate_QuestionStatusUpdate.HTMLBody
                ' The status template is filled with {0} the creator's full name, {1} the document
                ' number, {2} the localized caption of the new status followed by CR LF, and {3}
                ' the current user's full name. Names and the number are HTML-encoded; the status
                ' caption is not.
                strBody = String.Format(strBody, WebUtility.HtmlEncode(objQuestion.UserCreated.FullName),
                                         WebUtility.HtmlEncode(objQuestion.DocumentNumber),
                                         DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Enums\AlroNix.Module.eQuestionStatus", objQuestion.QuestionStatus.ToString) + Chr(13) + Chr(10),
                                         WebUtility.HtmlEncode(TryCast(SecuritySystem.CurrentUser, User).FullName))
                ' The question's HTMLEvents text is appended as it stands, after a CR LF, below
                ' the filled template.
                strBody += Chr(13) + Chr(10) + objQuestion.HTMLEvents
                mail.Body = strBody
                SmtpServer.Port = eparam.SMTPPort
                SmtpServer.Credentials = New System.Net.NetworkCredential(eparam.SMTPUserName, eparam.SMTPPassword)
                SmtpServer.EnableSsl = eparam.EnableSsl
                SmtpServer.Send(mail)
            Catch ex As Exception
                ' A failure anywhere in the mail block is stored as an ErrorLog row with the
                ' exception message and the name of the method taken from the current stack frame,
                ' then committed; the user sees no error.
                Dim st As New StackFrame()
                Dim el As ErrorLog = os.CreateObject(Of ErrorLog)()
                el.Description = ex.Message
                el.SubName = st.GetMethod().Name
                os.CommitChanges()
            End Try
            ' When the view sits in a nested frame, its object space is refreshed so the closed
            ' state shows there.
            Dim currentFrame As NestedFrame = TryCast(Frame, NestedFrame)
            If currentFrame IsNot Nothing Then
                Dim nestedView As View = currentFrame.View
                nestedView.ObjectSpace.Refresh()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Creates the empty popup object in a fresh object space; it is not saved here, and Execute
    ''' reads its CustomersFrom and WorkSheetType choices.
    ''' </summary>
    Protected Sub aCreateWorkSheetfromQuestion_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aCreateWorkSheetfromQuestion.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim objWorkSheetfromQuestion_PopUp = os.CreateObject(Of WorkSheetfromQuestion_PopUp)()
        e.View = Application.CreateDetailView(os, "WorkSheetfromQuestion_PopUp_DetailView", False, objWorkSheetfromQuestion_PopUp)
    End Sub

    ''' <summary>
    ''' Builds a new worksheet for the selected question in a fresh object space and opens it in a
    ''' separate window without committing, so nothing is stored until the user saves that window.
    ''' </summary>
    Protected Sub aCreateWorkSheetfromQuestion_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aCreateWorkSheetfromQuestion.Execute
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim objQuestion As Question = TryCast(View.SelectedObjects(0), Question)
        Dim objWorkSheet_Header As WorkSheet_Header = os.CreateObject(Of WorkSheet_Header)()
        ' Every object assigned to the header is first brought into the new object space with
        ' GetObject or GetObjectByKey, because the question and the popup object belong to other
        ' spaces.
        Dim objWorkSheetfromQuestion_PopUp As WorkSheetfromQuestion_PopUp = os.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), WorkSheetfromQuestion_PopUp))

        objWorkSheet_Header.Question = os.GetObject(Of Question)(objQuestion)
        ' The customer is fetched by its Oid, so a question without Customers raises here before
        ' any window opens.
        objWorkSheet_Header.Customers = os.GetObjectByKey(Of Customers)(objQuestion.Customers.Oid)
        objWorkSheet_Header.WorkSheetState = eWorkSheetState.eOpened
        objWorkSheet_Header.CustomersFrom = os.GetObject(objWorkSheetfromQuestion_PopUp.CustomersFrom)
        objWorkSheet_Header.WorkSheetType = os.GetObject(objWorkSheetfromQuestion_PopUp.WorkSheetType)
        ' The creation date comes from the database server's clock through
        ' GeneralFunction.GetSQLTime, not from the local machine.
        objWorkSheet_Header.DateCreated = GeneralFunction.GetSQLTime(os.Session)
        Dim svp As New ShowViewParameters
        Dim svs As New ShowViewSource(Me.Frame, Nothing)
        svp.CreatedView = Application.CreateDetailView(os, "WorkSheet_Header_DetailView", True, objWorkSheet_Header)
        ' Separate and NewWindow together open the worksheet detail view in its own window rather
        ' than inside the current frame.
        svp.NewWindowTarget = NewWindowTarget.Separate
        svp.TargetWindow = TargetWindow.NewWindow
        Application.ShowViewStrategy.ShowView(svp, svs)

    End Sub

    ''' <summary>
    ''' Undoes most of OnActivated's toggles for the view being left, using the same empty key so
    ''' each SetItemValue replaces the value set on activation.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        Frame.GetController(Of QuestionVC).aViewQuestionInfo.Active.SetItemValue("", False)
        Frame.GetController(Of QuestionVC).aCreateAnswer.Active.SetItemValue("", False)
        Frame.GetController(Of QuestionVC).aCloseQuestion.Active.SetItemValue("", False)
        Frame.GetController(Of QuestionVC).aCreateQuestion.Active.SetItemValue("", False)
        Frame.GetController(Of QuestionVC).aCreateWorkSheetfromQuestion.Active.SetItemValue("", False)
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        If View.Id Like "Question_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of QuestionVC).aCreateWorkSheetfromQuestion.Active.SetItemValue("", False)
            Frame.GetController(Of QuestionVC).aCreateAnswer.Active.SetItemValue("", False)
            Frame.GetController(Of QuestionVC).aViewQuestionInfo.Active.SetItemValue("", False)

            _AppearanceController = Frame.GetController(Of AppearanceController)()
            If _AppearanceController IsNot Nothing Then
                AddHandler _AppearanceController.CustomApplyAppearance, AddressOf _AppearanceController_CustomApplyAppearance
                AddHandler _AppearanceController.AppearanceApplied, AddressOf _AppearanceController_AppearanceApplied
            End If
        End If
        ' On leaving the user list the "ByUser" criterion is reset to the User match alone,
        ' without the AliasUser part set on activation.
        If View.Id = "Question_ListView_User" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", True)
            Dim obs As ListView = TryCast(View, ListView)
            Dim filterText As String = "User = ?"
            obs.CollectionSource.Criteria("ByUser") = CriteriaOperator.Parse(filterText, os.GetObject(SecuritySystem.CurrentUser))
            Frame.GetController(Of QuestionVC).aViewQuestionInfo.Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)

            _AppearanceController = Frame.GetController(Of AppearanceController)()
            If _AppearanceController IsNot Nothing Then
                AddHandler _AppearanceController.CustomApplyAppearance, AddressOf _AppearanceController_CustomApplyAppearance
                AddHandler _AppearanceController.AppearanceApplied, AddressOf _AppearanceController_AppearanceApplied
            End If
        End If

        ' The customer list's "ByPartner" criterion is rebuilt here with the same contact and
        ' customer rules as in OnActivated.
        If View.Id = "Question_ListView_Customers" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of QuestionVC).aViewQuestionInfo.Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of QuestionVC).aViewQuestionInfo.Active.SetItemValue("", False)
            Frame.GetController(Of RefreshController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)

            Dim contact As Contacts = os.FindObject(Of Contacts)(CriteriaOperator.Parse("User = ?", os.GetObject(SecuritySystem.CurrentUser)))
            If contact IsNot Nothing Then
                If contact.Customers IsNot Nothing Then
                    Dim obs As ListView = TryCast(View, ListView)
                    obs.CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("Customers = ?", contact.Customers)
                Else
                    Dim obs As ListView = TryCast(View, ListView)
                    obs.CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("1=2")
                End If
            Else
                Dim obs As ListView = TryCast(View, ListView)
                obs.CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("1=2")
            End If

            _AppearanceController = Frame.GetController(Of AppearanceController)()
            If _AppearanceController IsNot Nothing Then
                AddHandler _AppearanceController.CustomApplyAppearance, AddressOf _AppearanceController_CustomApplyAppearance
                AddHandler _AppearanceController.AppearanceApplied, AddressOf _AppearanceController_AppearanceApplied
            End If
        End If
        If View.Id = "Question_WorkItem_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If
        If View.Id = "QuestionClosePopup_DetailView" Then
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "Question_ListView_Subcontractor" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of QuestionVC).aCreateWorkSheetfromQuestion.Active.SetItemValue("", False)
            Frame.GetController(Of QuestionVC).aCreateAnswer.Active.SetItemValue("", False)
            Frame.GetController(Of QuestionVC).aViewQuestionInfo.Active.SetItemValue("", False)
        End If
        If View.Id = "Question_DetailView" Or View.Id = "Question_DetailView_Info" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", True)
            Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", True)
            Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "Question_DetailView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", True)
            Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", True)
            Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", True)
            Frame.GetController(Of QuestionVC).aCreateQuestion.Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "Question_DetailView_User" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", True)
            Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", True)
            Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", True)
            Frame.GetController(Of QuestionVC).aCreateQuestion.Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "Question_DetailView_Info" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", True)
            Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", True)
            Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of QuestionVC).aCreateQuestion.Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)

            ' For the info view, reply and close are switched off again when the question's
            ' creator has an Email different from the current user's.
            Dim selectedObject As Question = TryCast(View.SelectedObjects(0), Question)
            If selectedObject IsNot Nothing Then
                If selectedObject.QuestionClosed = eQuestionClosed.eClosed Then
                    Frame.GetController(Of QuestionVC).aCloseQuestion.Active.SetItemValue("", False)
                End If
                Dim currentUser As User = os.GetObject(SecuritySystem.CurrentUser)
                If currentUser IsNot Nothing Then
                    If selectedObject.UserCreated.Email <> currentUser.Email Then
                        Frame.GetController(Of QuestionVC).aCloseQuestion.Active.SetItemValue("", False)
                        Frame.GetController(Of QuestionVC).aCreateReply.Active.SetItemValue("", False)
                    End If
                End If
            End If
        End If
        If View.Id = "WorkSheet_Header_DetailView" Then
            Frame.GetController(Of QuestionVC).aCreateWorkSheetfromQuestion.Active.SetItemValue("", False)
        End If
        If View.Id = "Reply_DetailView" Then
            Frame.GetController(Of ModificationsController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If

        ' Cloning is switched back on for the frame on leaving every view, whatever the view id.
        Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)


    End Sub

#Region "Appearance - QuestionVC"
    ''' <summary>
    ''' Empty by default; a subclass can override it to restyle editors that the appearance rules
    ''' left disabled.
    ''' </summary>
    Protected Overridable Sub CustomizeDisabledEditorsAppearance(ByVal e As ApplyAppearanceEventArgs)
    End Sub
    ''' <summary>
    ''' Called after each appearance rule is applied; only disabled results are passed on to
    ''' CustomizeDisabledEditorsAppearance.
    ''' </summary>
    Private Sub _AppearanceController_AppearanceApplied(ByVal sender As Object, ByVal e As ApplyAppearanceEventArgs)
        If e.AppearanceObject.Enabled = False Then
            CustomizeDisabledEditorsAppearance(e)
        End If
    End Sub
    Private Sub _AppearanceController_CustomApplyAppearance(ByVal sender As Object, ByVal e As ApplyAppearanceEventArgs)
    End Sub
#End Region
    ''' <summary>
    ''' Copies the current selection into _selection. It returns early while the responsible-user
    ''' popup is open (_noselect) and leaves the old set when nothing is selected, so the assignment
    ''' always has the rows picked before the popup.
    ''' </summary>
    Private Sub Question_ListView_SelectionChanged(sender As Object, e As EventArgs)
        If _noselect Then Return
        If Me.View Is Nothing Then Return
        If View.SelectedObjects.Count > 0 Then
            _selection.Clear()
            ' Each selected object is treated as a Question; _selection holds the view's own
            ' objects, which the assignment later brings into its object space.
            For Each obj As Question In View.SelectedObjects
                _selection.Add(obj)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Opens a new Answer for the selected question in a fresh object space; the Answer is linked
    ''' to the question only when a question is selected, and is stored only if the user saves it.
    ''' </summary>
    Protected Sub aCreateAnswer_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCreateAnswer.Execute
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim viewObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        Dim obQuestion As Question = CType(Me.View.SelectedObjects(0), Question)
        Dim objAnswer As Answer = os.CreateObject(Of Answer)()
        If obQuestion IsNot Nothing Then

            objAnswer.Question = os.GetObject(Of Question)(obQuestion)
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "Answer_DetailView", True, objAnswer)
        End If
    End Sub
    ''' <summary>
    ''' Same pattern as aCreateAnswer for Reply objects: a fresh object space, the question brought
    ''' into it, and a detail view returned through ShowViewParameters.
    ''' </summary>
    Protected Sub aCreateReply_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCreateReply.Execute
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim viewObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        Dim obQuestion As Question = CType(Me.View.SelectedObjects(0), Question)
        If obQuestion IsNot Nothing Then
            Dim objReply As Reply = os.CreateObject(Of Reply)
            objReply.Question = os.GetObject(Of Question)(obQuestion)
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "Reply_DetailView", True, objReply)
        End If
    End Sub
    ''' <summary>
    ''' Resubmits the question being edited: it may move it to its alias user, commits it, adds an
    ''' Events row with its text and attachment, mails the question's User and the support address,
    ''' then closes this view and opens the info view.
    ''' </summary>
    Protected Sub aCreateQuestion_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCreateQuestion.Execute
        Dim osMain As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim objQuestion As Question = TryCast(View.SelectedObjects(0), Question)
        Dim objEvents As Events
        If objQuestion IsNot Nothing Then
            ' With an AliasUser set, the alias's contact is looked up; when found, that contact's
            ' customer becomes the question's customer and the alias becomes its User, so the
            ' first mail below goes to the alias.
            If objQuestion.AliasUser IsNot Nothing Then
                Dim co As Contacts
                If objQuestion.AliasUser IsNot Nothing Then
                    co = osMain.FindObject(Of Contacts)(CriteriaOperator.Parse("User.Oid=?", objQuestion.AliasUser.Oid))
                Else
                    co = osMain.FindObject(Of Contacts)(CriteriaOperator.Parse("User.Oid=?", objQuestion.User.Oid))
                End If
                If co IsNot Nothing Then
                    objQuestion.Customers = co.Customers
                    objQuestion.User = objQuestion.AliasUser
                End If

            End If
            Dim DescriptionPart1 As String = Replace(objQuestion.Description, "file:///P:/", "http://images.example/user/images/userimages/")
            Replace(DescriptionPart1, "\", "/")

            ' The question is committed in the view's own object space before the event is built
            ' in the second space, so the GetObject call below loads the saved question.
            osMain.CommitChanges()

            ' The event is created in the second object space and gets the question's Description
            ' and, when present, its Attachment brought into that space.
            objEvents = os.CreateObject(Of Events)()
            objEvents.Question = os.GetObject(Of Question)(objQuestion)
            objEvents.Description = objQuestion.Description
            If objQuestion.Attachment IsNot Nothing Then
                objEvents.Attachment = os.GetObject(Of DevExpress.Persistent.BaseImpl.FileData)(objQuestion.Attachment)
            End If
            objEvents.Save()
            objEvents.EventDirection = eEventDirection.eIn

            ' The event is committed before the mails are tried, so a mail failure leaves the
            ' event stored.
            os.CommitChanges()
            Try
                ' The same WebParameters checks as in aCloseQuestion_Execute guard the mail; here
                ' they read through the view's object space.
                Dim eparam As WebParameters = osMain.FindObject(Of WebParameters)(CriteriaOperator.Parse("1=1"))
                If eparam Is Nothing Then Throw New Exception("*Nincsnek e-mail paraméterek beállítva!")
                If eparam.SMTPHost Is Nothing Then Throw New Exception("*Nincs SMTP server beállítva!")
                If eparam.SMTPUserName = "" Then Throw New Exception("*Nincs felhasználói név beállítva!")
                If eparam.SMTPPort = 0 Then Throw New Exception("*Nincs SMTP port beállítva!")
                Dim mail As New MailMessage()
                Dim SmtpServer As New SmtpClient(eparam.SMTPHost)
                mail.From = New MailAddress(eparam.Email_SupportAdmin)
                mail.To.Add(objQuestion.User.Email)
                mail.Subject = objQuestion.DocumentNumber + " számú bejelentés"
                mail.IsBodyHtml = True
                Dim strBody As String = eparam.HTMLMailTemplate_QuestionUpdate.HTMLBody
                ' The update template gets {0} the creator's name, {1} the creation time as text,
                ' {2} the question's Description and {3} the current user's name; names and time
                ' are HTML-encoded, the description is inserted as it stands.
                strBody = String.Format(strBody, WebUtility.HtmlEncode(objQuestion.UserCreated.FullName), WebUtility.HtmlEncode(objQuestion.ObjectCreated.ToString), objQuestion.Description, WebUtility.HtmlEncode(TryCast(SecuritySystem.CurrentUser, User).FullName))
                mail.Body = strBody
                SmtpServer.Port = eparam.SMTPPort
                SmtpServer.Credentials = New System.Net.NetworkCredential(eparam.SMTPUserName, eparam.SMTPPassword)
                SmtpServer.EnableSsl = eparam.EnableSsl
                SmtpServer.Send(mail)

                ' The same message object is reused for the second mail: only recipient, subject
                ' and body change, so sender, HTML mode and SMTP settings carry over.
                mail.To.Clear()
                mail.To.Add(eparam.Email_SupportAdmin)
                mail.Subject = "Új kérdés"
                ' The support address receives a short fixed text with the question's User full
                ' name and document number, both HTML-encoded.
                mail.Body = String.Format("{0} felhasználó új kérdést rögzített {1} számmal.", WebUtility.HtmlEncode(objQuestion.User.FullName), WebUtility.HtmlEncode(objQuestion.DocumentNumber))
                SmtpServer.Send(mail)

            Catch ex As Exception
                ' Mail failures are logged and committed through the view's object space, the same
                ' space that holds the question.
                Dim st As New StackFrame()
                Dim el As ErrorLog = osMain.CreateObject(Of ErrorLog)()
                el.Description = ex.Message
                el.SubName = st.GetMethod().Name
                osMain.CommitChanges()
            End Try

            ' The info view opens on the question from the second object space, and the editing
            ' view is closed so the question is not left open in two places.
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "Question_DetailView_Info", True, os.GetObject(Of Question)(objQuestion))

            Me.View.Close()
        End If

    End Sub
    ''' <summary>
    ''' Opens the info view for the selected question. When the question is still active and the
    ''' current user has a contact with a customer and holds the Supporter role, the question is
    ''' first marked reviewed, an outgoing Events row is added and the creator is mailed.
    ''' </summary>
    Protected Sub aViewQuestionInfo_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewQuestionInfo.Execute
        Dim osMain As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim objQuestion As Question = TryCast(View.SelectedObjects(0), Question)
        Dim objEvents As Events
        ' The contact lookup runs even when the status check below fails; its result is only used
        ' inside that branch.
        Dim conAdmin As Contacts = osMain.FindObject(Of Contacts)(CriteriaOperator.Parse("User = ?", osMain.GetObject(SecuritySystem.CurrentUser)))

        If objQuestion IsNot Nothing Then
            If objQuestion.QuestionStatus = eQuestionStatus.eActive Then
                If conAdmin IsNot Nothing Then
                    If conAdmin.Customers IsNot Nothing Then
                        If SecuritySystemHelper.IsUserInRoleCurrentUser("Supporter") = True Then
                            objQuestion.QuestionStatus = eQuestionStatus.eReviewed

                            ' The event's direction is set to out here, while the close and
                            ' resubmit handlers record their events as incoming.
                            objEvents = osMain.CreateObject(Of Events)()
                            objEvents.Question = objQuestion
                            objEvents.QuestionStatus = eQuestionStatus.eReviewed
                            objEvents.Description = ""
                            objEvents.EventDirection = eEventDirection.eOut

                            ' The reviewed status and the event are committed before mailing, so a
                            ' mail failure does not undo the review.
                            osMain.CommitChanges()
                            Try
                                Dim eparam As WebParameters = osMain.FindObject(Of WebParameters)(CriteriaOperator.Parse("1=1"))
                                If eparam Is Nothing Then Throw New Exception("*Nincsnek e-mail paraméterek beállítva!")
                                If eparam.SMTPHost Is Nothing Then Throw New Exception("*Nincs SMTP server beállítva!")
                                If eparam.SMTPUserName = "" Then Throw New Exception("*Nincs felhasználói név beállítva!")
                                If eparam.SMTPPort = 0 Then Throw New Exception("*Nincs SMTP port beállítva!")
                                Dim mail As New MailMessage()
                                Dim SmtpServer As New SmtpClient(eparam.SMTPHost)
                                mail.From = New MailAddress(eparam.Email_SupportAdmin)
                                mail.To.Add(objQuestion.UserCreated.Email)
                                mail.Subject = objQuestion.DocumentNumber + " számú bejelentés"
                                mail.IsBodyHtml = True
                                Dim strBody As String = eparam.HTMLMailTemplate_QuestionStatusUpdate.HTMLBody
                                strBody = String.Format(strBody, WebUtility.HtmlEncode(objQuestion.UserCreated.FullName), WebUtility.HtmlEncode(objQuestion.DocumentNumber), DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Enums\AlroNix.Module.eQuestionStatus", objQuestion.QuestionStatus.ToString) + Chr(13) + Chr(10), WebUtility.HtmlEncode(TryCast(SecuritySystem.CurrentUser, User).FullName))
                                ' The event history appended below the template is built by
                                ' HTMLModule.CreateHTMLEventsMail from the question and the view's
                                ' session.
                                strBody = strBody + Chr(13) + Chr(10) + HTMLModule.CreateHTMLEventsMail(objQuestion, osMain.Session)
                                mail.Body = strBody

                                Dim Attach As Attachment
                                ' Two image files from the mail folder are attached with fixed
                                ' content ids c001 and c002, so the HTML body can refer to them
                                ' inline by those ids.
                                mail.Attachments.Clear()
                                Attach = New Attachment(GeneralFunction.GLOBAL_ApplicationStartupPath_Mail + "Images\iRedArrow.png")
                                Attach.ContentId = "c001"
                                mail.Attachments.Add(Attach)
                                Attach = New Attachment(GeneralFunction.GLOBAL_ApplicationStartupPath_Mail + "Images\iGreenArrow.png")
                                Attach.ContentId = "c002"
                                mail.Attachments.Add(Attach)

                                SmtpServer.Port = eparam.SMTPPort
                                SmtpServer.Credentials = New System.Net.NetworkCredential(eparam.SMTPUserName, eparam.SMTPPassword)
                                SmtpServer.EnableSsl = eparam.EnableSsl
                                SmtpServer.Send(mail)
                            Catch ex As Exception
                                Dim st As New StackFrame()
                                Dim el As ErrorLog = osMain.CreateObject(Of ErrorLog)()
                                el.Description = ex.Message
                                el.SubName = st.GetMethod().Name
                                osMain.CommitChanges()
                            End Try
                        End If
                    End If
                End If
            End If
        End If
        ' The info view opens whether or not the review branch ran, on a copy of the question in a
        ' fresh object space.
        e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "Question_DetailView_Info", True, os.GetObject(Of Question)(objQuestion))
    End Sub

    ''' <summary>
    ''' Creates the unsaved popup object that collects the closing description read by
    ''' aCloseQuestion_Execute.
    ''' </summary>
    Protected Sub aCloseQuestion_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aCloseQuestion.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim objQuestionClosePopup = os.CreateObject(Of QuestionClosePopup)()
        e.View = Application.CreateDetailView(os, "QuestionClosePopup_DetailView", False, objQuestionClosePopup)
    End Sub

    ''' <summary>
    ''' Builds the list of users a question can be assigned to: users in the Supporter role, and
    ''' users whose contact belongs to a customer that has a Subcontractor record.
    ''' </summary>
    Private Sub aSetUserResponsibleQuestion_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aSetUserResponsibleQuestion.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim coll As New CollectionSource(os, GetType(DevExpress.Persistent.BaseImpl.User))
        ' The collection source starts with a criterion that matches no row; the chosen users are
        ' then added to it one by one.
        coll.BeginUpdateCriteria()
        coll.Criteria.Clear()
        coll.Criteria("1") = CriteriaOperator.Parse("1=2")
        coll.EndUpdateCriteria()
        ' Every user is loaded ("1=1") and checked in turn; Users_Filtered starts empty through
        ' "1=2" and receives the users that pass.
        Dim Users As New XPCollection(Of DevExpress.Persistent.BaseImpl.User)(os.Session, CriteriaOperator.Parse("1=1"))
        Dim Users_Filtered As New XPCollection(Of DevExpress.Persistent.BaseImpl.User)(os.Session, CriteriaOperator.Parse("1=2"))
        Dim send As Boolean = False
        For Each ob In Users
            send = False
            ' A Supporter qualifies at once; anyone else needs a contact whose customer has a
            ' Subcontractor. A user with no contact does not qualify.
            If SecuritySystemHelper.IsUserInRole("Supporter", ob) Then
                send = True
            Else
                Dim con As Contacts = os.FindObject(Of Contacts)(CriteriaOperator.Parse("User.Oid=?", ob.Oid))
                If con IsNot Nothing Then
                    Dim obCus As Customers = con.Customers
                    Dim obSubcontractor As Subcontractor = os.FindObject(Of Subcontractor)(CriteriaOperator.Parse("Customers=?", obCus))
                    If obSubcontractor IsNot Nothing Then
                        send = True
                    End If
                End If
            End If
            If send Then
                Users_Filtered.Add(ob)
            End If
        Next
        For Each od In Users_Filtered
            coll.Add(od)
        Next
        ' _noselect is set before the popup is shown, so selection changes in the list while it is
        ' open do not alter _selection.
        _noselect = True
        e.View = Application.CreateListView("User_ListView_Find", coll, True)
    End Sub

    ''' <summary>
    ''' Assigns the user picked in the popup as UserResponsible of every question saved in
    ''' _selection and sets each to in progress, then commits once and lets selection tracking
    ''' resume.
    ''' </summary>
    Private Sub aSetUserResponsibleQuestion_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aSetUserResponsibleQuestion.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim ns As Events
        Dim obUser As User = os.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), User))
        ' The loop reads _selection, not the view's current selection, which _noselect kept fixed
        ' while the popup was open.
        For Each obj As Question In _selection
            Dim objOs As Question = os.GetObject(Of Question)(obj)
            ' An in-progress event is added only for a question that had no responsible user yet;
            ' reassigning an already assigned question changes the user and status without a new
            ' event.
            If objOs.UserResponsible Is Nothing Then
                ns = os.CreateObject(Of Events)()
                ns.QuestionStatus = eQuestionStatus.eInProgress
                ns.Question = os.GetObject(Of Question)(objOs)
                ns.Description = ""
                ns.EventDirection = eEventDirection.eOut
            End If

            objOs.QuestionStatus = eQuestionStatus.eInProgress
            objOs.UserResponsible = obUser
        Next
        os.CommitChanges()
        _noselect = False
    End Sub

    ''' <summary>
    ''' Cancelling the popup must also clear _noselect, otherwise selection tracking would stay off
    ''' for this controller.
    ''' </summary>
    Private Sub aSetUserResponsibleQuestion_Cancel(sender As Object, e As EventArgs) Handles aSetUserResponsibleQuestion.Cancel
        _noselect = False
    End Sub

    ''' <summary>
    ''' Prepares the subcontractor worksheet popup: the selected question is loaded into a fresh
    ''' object space, and the Subcontractor found for the current user's customer is preset.
    ''' </summary>
    Protected Sub aOpenWorkSheet_Subcontractor_Question_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aOpenWorkSheet_Subcontractor_Question.CustomizePopupWindowParams
        Dim osMain As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim objQuestion As Question = os.GetObject(Of Question)(TryCast(View.SelectedObjects(0), Question))
        Dim currentUser As Global.DevExpress.Persistent.BaseImpl.User
        If osMain IsNot Nothing Then
            currentUser = osMain.GetObjectByKey(Of Global.DevExpress.Persistent.BaseImpl.User)(osMain.GetKeyValue(SecuritySystem.CurrentUser))
        End If
        ' The current user's contact and its customer are read directly, so this path expects the
        ' user to have a contact with a customer.
        Dim con As Contacts = osMain.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", currentUser))
        Dim cust As Customers = con.Customers

        Dim objWorkSheetPopup = os.CreateObject(Of OpenWorkSheet_SubcontractorPopUp)()
        objWorkSheetPopup.Question = objQuestion
        Dim subcontractor As Subcontractor = os.FindObject(Of Subcontractor)(CriteriaOperator.Parse("Customers.Oid=?", cust.Oid))
        objWorkSheetPopup.Subcontractor = os.GetObject(Of Subcontractor)(subcontractor)
        e.View = Application.CreateDetailView(os, "OpenWorkSheet_SubcontractorPopUp_DetailView", False, objWorkSheetPopup)
    End Sub

    ''' <summary>
    ''' Creates and saves a subcontractor worksheet for the selected question from the popup fields;
    ''' when the worksheet type has a report, it also renders that report to a PDF, stores the PDF
    ''' on the worksheet and tries to open it.
    ''' </summary>
    Protected Sub aOpenWorkSheet_Subcontractor_Question_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aOpenWorkSheet_Subcontractor_Question.Execute
        Dim osMain As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ' The popup object and the objects it refers to are brought into the view's object space,
        ' by object or by Oid, so every reference set on the header belongs to one session.
        Dim objectWorkSheetPopup As OpenWorkSheet_SubcontractorPopUp = osMain.GetObject(Of OpenWorkSheet_SubcontractorPopUp)(TryCast(e.PopupWindow.View.SelectedObjects(0), OpenWorkSheet_SubcontractorPopUp))
        Dim osSubcontractor As Subcontractor = osMain.GetObjectByKey(Of Subcontractor)(objectWorkSheetPopup.Subcontractor.Oid)

        Dim currentUser As Global.DevExpress.Persistent.BaseImpl.User
        If osMain IsNot Nothing Then
            currentUser = osMain.GetObjectByKey(Of Global.DevExpress.Persistent.BaseImpl.User)(osMain.GetKeyValue(SecuritySystem.CurrentUser))
        End If
        Dim con As Contacts = osMain.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", currentUser))
        Dim cust As Customers = con.Customers
        Dim objQuestion As Question = TryCast(View.SelectedObjects(0), Question)
        ' The header is created in the view's own object space, so it shares the question and
        ' customer objects of the view directly.
        Dim objWorkSheet_Header As WorkSheet_Header = osMain.CreateObject(Of WorkSheet_Header)()
        objWorkSheet_Header.Customers = objQuestion.Customers
        objWorkSheet_Header.Question = objQuestion

        objWorkSheet_Header.CustomersFrom = osMain.GetObjectByKey(Of CustomersFrom)(objectWorkSheetPopup.CustomersFrom.Oid)
        objWorkSheet_Header.WorkSheetType = osMain.GetObjectByKey(Of WorkSheetType)(objectWorkSheetPopup.WorkSheetType.Oid)
        objWorkSheet_Header.DateExecution = objectWorkSheetPopup.DateCreated
        objWorkSheet_Header.DateCreated = GeneralFunction.GetSQLTime(osMain.Session)
        objWorkSheet_Header.IsSubcontractor = True
        objWorkSheet_Header.SubcontractorCustomers = cust
        objWorkSheet_Header.Description = objectWorkSheetPopup.Description
        objWorkSheet_Header.WorkPlace = osMain.GetObjectByKey(Of WorkPlace)(objectWorkSheetPopup.WorkPlace.Oid)
        objWorkSheet_Header.WorkSheetState = eWorkSheetState.eOpened
        ' The currency is always the one whose ShortName is HUF.
        objWorkSheet_Header.CurrencyName = osMain.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
        objWorkSheet_Header.WorkHour = objectWorkSheetPopup.WorkHour
        objWorkSheet_Header.WorkDescription = objectWorkSheetPopup.WorkDescription
        objWorkSheet_Header.WorkUsedMaterialDescription = objectWorkSheetPopup.WorkUsedMaterialDescription
        objWorkSheet_Header.WorkDescriptionOther = objectWorkSheetPopup.WorkDescriptionOther
        objWorkSheet_Header.WorkTravelKm = objectWorkSheetPopup.WorkTravelKm
        ' The header is committed before the report runs, so the report, filtered by the header's
        ' Oid, can find it.
        osMain.CommitChanges()
        ' The report is looked up only when the worksheet type has ReportData; the True argument
        ' lets FindObject also see objects held in the object space.
        Dim rData As ReportData = If(objWorkSheet_Header.WorkSheetType.ReportData Is Nothing, Nothing, osMain.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", objWorkSheet_Header.WorkSheetType.ReportData.Oid), True))
        If rData IsNot Nothing Then
            Dim report As DevExpress.ExpressApp.Reports.XafReport = CType(rData.LoadReport(osMain), DevExpress.ExpressApp.Reports.XafReport)
            Dim paramss = report.Parameters
            For Each p In paramss
                If p.Name = "Workplace" Then
                    ' The "Workplace" report parameter gets the ShortName of the workplace on the
                    ' SubcontractorCustomers link between this subcontractor and the question's
                    ' customer, or a fixed text when that link has no workplace.
                    Dim SC As SubcontractorCustomers = osMain.FindObject(Of SubcontractorCustomers)(CriteriaOperator.Parse("Subcontractor=? AND Customers=?", osSubcontractor, objWorkSheet_Header.Customers))
                    If SC.Workplace Is Nothing Then
                        p.Value = "Nincs megadva!"
                    Else
                        p.Value = SC.Workplace.ShortName
                    End If

                End If
            Next
            ' The filter limits the report to this one worksheet; an Oid of G gives the filter
            ' text "[Oid]='G'".
            Dim criteria As String = "[Oid]='" + objWorkSheet_Header.Oid.ToString() + "'"
            report.FilterString = criteria
            ' The PDF goes to the system temp folder under the document number plus a fixed
            ' suffix; a document number D gives the file D_Munkalap.pdf there.
            Dim pdfPath As String = System.IO.Path.GetTempPath() + objWorkSheet_Header.DocumentNumber + "_Munkalap.pdf"
            Dim f As New System.IO.FileStream(pdfPath, IO.FileMode.Create)
            report.ExportToPdf(f)
            f.Close()
            ' The file is written and closed first, then reopened for reading so its bytes can be
            ' loaded into a new FileData on the header.
            Dim fs As New System.IO.FileStream(pdfPath, IO.FileMode.Open)
            objWorkSheet_Header.WorkSheetFile_Original = New FileData(osMain.Session)
            objWorkSheet_Header.WorkSheetFile_Original.LoadFromStream(objWorkSheet_Header.DocumentNumber + "_Munkalap.pdf", fs)
            fs.Close()
            ' Where no program opens the file (a web server), the save and close below still run.
            Try
                Process.Start(pdfPath)
            Catch ex As System.ComponentModel.Win32Exception
            End Try
        End If

        ' This second commit stores the PDF FileData attached after the first commit; it also runs
        ' when no report was found, and the view is closed afterwards.
        osMain.CommitChanges()
        Me.View.Close()
    End Sub

    ''' <summary>
    ''' Opens the info view for the selected question in a fresh object space, without the review
    ''' and mail steps of aViewQuestionInfo_Execute.
    ''' </summary>
    Protected Sub aViewQuestionInfo_Subcontractor_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewQuestionInfo_Subcontractor.Execute
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim objQuestion As Question = TryCast(View.SelectedObjects(0), Question)
        e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "Question_DetailView_Info", True, os.GetObject(Of Question)(objQuestion))
    End Sub
End Class

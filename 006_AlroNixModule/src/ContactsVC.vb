' Provides the actions of a view controller for contacts. It creates a lead activity for the
' contact that is the master of a nested list. It changes fields on many selected contacts through
' a popup object, and it builds an e-mail send queue from an HTML template whose {PropertyName}
' tokens are filled from each selected contact. It also copies e-mail addresses to the Windows
' clipboard. Each popup action works in two steps: CustomizePopupWindowParams creates an unsaved
' popup object in a new object space and shows it in a detail view, then Execute reads that object
' back from the popup view. For each queued row, SaveOtherFile and LoadOtherFile copy each
' attachment through a temporary file into a new file record.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils

Partial Public Class ContactsVC
    Inherits ViewController

#Region "Progress Bar"
    ''' <summary>
    ''' Parameters give the range and step of the work; aContacts_ChangeGroup_Execute passes 1, 1
    ''' and the selected-object count, so with 5 selected contacts a listener receives minimum 1,
    ''' step 1 and maximum 5.
    ''' </summary>
    Protected Delegate Sub InitWorkEventHandler(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Protected Delegate Sub DoWorkEventHandler()
    Protected Delegate Sub FinalWorkEventHandler()
    ''' <summary>
    ''' Raised only by aContacts_ChangeGroup_Execute: InitWork once before the loop, DoWork once per
    ''' contact, and FinalWork from its Finally block, so FinalWork fires even when the loop or
    ''' commit throws, and can arrive without InitWork if reading the popup object fails first.
    ''' </summary>
    Protected Event InitWork As InitWorkEventHandler
    Protected Event DoWork As DoWorkEventHandler
    Protected Event FinalWork As FinalWorkEventHandler
#End Region

    ''' <summary>
    ''' In the template-picker list inside the e-mail queue popup, the New, Delete, Link/Unlink and
    ''' Clone controllers are switched off so the list serves only for choosing a template; each
    ''' uses the empty string as its reason key.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        If (View.Id = "Contact_EmailSendQueue_PopUp_HTMLMailTemplate_ListView") Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController)().Active.SetItemValue("", False)
        End If
    End Sub
    ''' <summary>
    ''' Undoes OnActivated with the same view id and the same empty reason key; the two must match,
    ''' because a controller stays inactive while any reason item in its Active list is False.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If (View.Id = "Contact_EmailSendQueue_PopUp_HTMLMailTemplate_ListView") Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController)().Active.SetItemValue("", True)
        End If
    End Sub
    ''' <summary>
    ''' RegisterActions needs the components created by InitializeComponent, so the order of these
    ''' two calls matters.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub


    ''' <summary>
    ''' Two object spaces are used: the view's own space gets the lead and the contact's link to it
    ''' and is committed at once, while the new activity sits in a separate space that is only
    ''' handed to the detail view, so it is saved only if the user saves that view.
    ''' </summary>
    Private Sub aCreateActivityContacts_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCreateActivityContacts.Execute
        Dim _XpOs = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _XpO = TryCast(View.ObjectSpace, XPObjectSpace)

        ' Expects a nested list whose collection source is a PropertyCollectionSource with a
        ' Contacts master; in any other view one of these casts gives Nothing and the next member
        ' access throws.
        Dim listView As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
        Dim col As PropertyCollectionSource = TryCast(listView.CollectionSource, PropertyCollectionSource)

        Dim _Contact As Contacts = TryCast(col.MasterObject, Contacts)
        Dim _CRM_Leads As CRM_Leads = _Contact.CRM_Leads
        Dim _NewCRM_Leads_Activity As CRM_Leads_Activity = _XpOs.CreateObject(Of CRM_Leads_Activity)()

        ' The current user is loaded into the view's object space by key so it can be used as a
        ' criteria parameter in that same space.
        Dim _CurrentUser = _XpO.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(_XpO.GetKeyValue(SecuritySystem.CurrentUser))
        ' Persistence validation is switched off around the commit below and switched back on once
        ' the activity is linked, so the new lead is stored without running validation rules.
        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)
        ' A contact without a lead gets a new one built from its names, the current user's
        ' HRPerson, the CRM_FirstMeet marked DefaultforBusiness and status Qualified; FindObject
        ' leaves a field Nothing when no object matches.
        If _CRM_Leads Is Nothing Then
            _CRM_Leads = _XpO.CreateObject(Of CRM_Leads)()
            _CRM_Leads.Contacts = _Contact
            _CRM_Leads.FirstName = _Contact.FirstName
            _CRM_Leads.LastName = _Contact.LastName
            _CRM_Leads.HRPerson = _XpO.FindObject(Of HRPerson)(CriteriaOperator.Parse("User=?", _CurrentUser))
            _CRM_Leads.CRM_FirstMeet = _XpO.FindObject(Of CRM_FirstMeet)(CriteriaOperator.Parse("DefaultforBusiness=True"))
            _CRM_Leads.LeadStatus = eLeadStatus.Qualified
        End If
        _Contact.CRM_Leads = _CRM_Leads
        _XpO.CommitChanges()
        ' The commit must come first, because GetObject can load the new lead into the activity's
        ' space only after it is stored; an XPO object may reference only objects of its own
        ' session.
        If _CRM_Leads IsNot Nothing Then
            _NewCRM_Leads_Activity.CRM_Leads = _XpOs.GetObject(_CRM_Leads)
            _NewCRM_Leads_Activity.HRPerson = _XpOs.GetObject(_CRM_Leads.HRPerson)
        End If
        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)

        e.ShowViewParameters.CreatedView = Application.CreateDetailView(_XpOs, "CRM_Leads_Activity_DetailView", True, _NewCRM_Leads_Activity)

    End Sub

    ''' <summary>
    ''' Errors are shown in a message box, and e.View then stays unset.
    ''' </summary>
    Private Sub aContacts_ChangeGroup_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aContacts_ChangeGroup.CustomizePopupWindowParams
        Try

            Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

            Dim _Contacts_ChangeGroup_PopUp As Contacts_ChangeGroup_PopUp = os.CreateObject(Of Contacts_ChangeGroup_PopUp)()

            e.View = Application.CreateDetailView(os, "Contacts_ChangeGroup_PopUp_DetailView", True, _Contacts_ChangeGroup_PopUp)

        Catch e2 As Exception
            MsgBox(e2.Message(), MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Works in the view's own object space; each Change flag on the popup object decides whether
    ''' its value is copied, so fields whose flag is off are left as they are.
    ''' </summary>
    Private Sub aContacts_ChangeGroup_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aContacts_ChangeGroup.Execute
        Try

            Dim _Contacts_ChangeGroup_POs As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            ' The popup's detail view shows one object, read back here as its first selected
            ' object.
            Dim _Contacts_ChangeGroup_PopUp As Contacts_ChangeGroup_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), Contacts_ChangeGroup_PopUp)
            RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
            For Each _Contact As Contacts In View.SelectedObjects
                RaiseEvent DoWork()
                If _Contacts_ChangeGroup_PopUp.ChangeIsOutlookSync Then
                    _Contact.IsOutlookSync = _Contacts_ChangeGroup_PopUp.IsOutlookSync
                End If
                If _Contacts_ChangeGroup_PopUp.ChangeIsExchangeSync Then
                    _Contact.IsExchangeSync = _Contacts_ChangeGroup_PopUp.IsExchangeSync
                End If
                ' This swap has no separate value, so running the action twice with this option
                ' restores the original order.
                If _Contacts_ChangeGroup_PopUp.ReOrderFirstNameLastName Then
                    Dim _LastName As String = _Contact.LastName
                    Dim _FirstName As String = _Contact.FirstName
                    _Contact.FirstName = _LastName
                    _Contact.LastName = _FirstName
                End If
                If _Contacts_ChangeGroup_PopUp.Change_FullNameOrder Then
                    _Contact.FullNameOrder = _Contacts_ChangeGroup_PopUp.FullNameOrder
                End If
                If _Contacts_ChangeGroup_PopUp.Change_Title Then
                    _Contact.Title = _Contacts_ChangeGroup_PopUp.Title
                End If
            Next

            ' One commit saves all contacts; if anything throws first, the commit is skipped and
            ' the edits made so far stay unsaved in the view's object space.
            _Contacts_ChangeGroup_POs.CommitChanges()

        Catch e2 As Exception
            MsgBox(e2.Message(), MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            RaiseEvent FinalWork()
        End Try
    End Sub

    Private Sub aCreateEmailSendQueue_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateEmailSendQueue.CustomizePopupWindowParams
        Dim _Contact_EmailSendQueue_PopUpOs As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _Contact_EmailSendQueue_PopUp As Contact_EmailSendQueue_PopUp = _Contact_EmailSendQueue_PopUpOs.CreateObject(Of Contact_EmailSendQueue_PopUp)()
        e.View = Application.CreateDetailView(_Contact_EmailSendQueue_PopUpOs, "Contact_EmailSendQueue_PopUp_DetailView", True, _Contact_EmailSendQueue_PopUp)
    End Sub

    ''' <summary>
    ''' Creates one EMailSendQueueHeader and one EMailSendQueueRows per selected contact in a new
    ''' object space and saves them in one commit; any exception is shown in a message box and
    ''' nothing is committed.
    ''' </summary>
    Private Sub aCreateEmailSendQueue_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateEmailSendQueue.Execute
        Try
            Dim _Contact_EmailSendQueue_PopUpOs As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim _Contact_EmailSendQueue_PopUp As Contact_EmailSendQueue_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), Contact_EmailSendQueue_PopUp)

            ' The template comes from the selection in the popup's HTMLMailTemplate list editor,
            ' not from a property of the popup object; with nothing selected an exception is
            ' thrown.
            Dim _DetailPE As ListPropertyEditor = CType(TryCast(e.PopupWindow.View, DetailView).FindItem("HTMLMailTemplate"), ListPropertyEditor)
            Dim _HTMLMailTemplate As HTMLMailTemplate = Nothing
            If _DetailPE.ListView.SelectedObjects.Count > 0 Then _HTMLMailTemplate = CType(_DetailPE.ListView.SelectedObjects(0), HTMLMailTemplate)

            If _HTMLMailTemplate Is Nothing Then
                Throw New Exception("*Nincs kiválasztva a sablon!")
            End If
            Dim _EMailSendQueueHeader As New EMailSendQueueHeader(_Contact_EmailSendQueue_PopUpOs.Session)


            With _EMailSendQueueHeader
                .ShortName = _HTMLMailTemplate.ShortName
                ' GetObject loads the popup's parameters object into the queue's object space so
                ' the header can reference it.
                .EmailSendQueueParameters = _Contact_EmailSendQueue_PopUpOs.GetObject(_Contact_EmailSendQueue_PopUp.EMailSendQueueParameters)
            End With

            Dim _ListOfKeywords As New ArrayList
            If _HTMLMailTemplate.HTMLBody Is Nothing Then
                Throw New Exception("*A HTML törzs üres!")
            End If

            ' Collects every {...} token of the body, braces included: '{' starts a token, '}'
            ' ends and stores it, and text outside braces is dropped. 'Dear {FirstName}
            ' {LastName}' yields '{FirstName}' and '{LastName}'; a '{' inside an open token is
            ' kept, so 'a{b{c}' yields '{b{c}', and repeated tokens are added again.
            Dim _StrB As New System.Text.StringBuilder
            Dim _Start As Boolean = False
            For Each _c As Char In _HTMLMailTemplate.HTMLBody
                Select Case _c
                    Case "{"c
                        _Start = True
                        _StrB.Append(_c)
                    Case "}"c
                        _Start = False
                        _StrB.Append(_c)
                        _ListOfKeywords.Add(_StrB.ToString)
                        _StrB.Clear()
                    Case Else
                        If _Start Then
                            _StrB.Append(_c)
                        End If
                End Select
            Next
            ' A trailing unclosed token such as '{Name' is discarded here.
            _StrB.Clear()

            For Each _Contact As Contacts In View.SelectedObjects
                Dim _EmailSendQueueRow As New EMailSendQueueRows(_Contact_EmailSendQueue_PopUpOs.Session)
                With _EmailSendQueueRow
                    .EMailSendQueueHeader = _EMailSendQueueHeader
                    .EMailTo = _Contact.Email
                    ' The sender address is read from the first WebParameters object matched by an
                    ' always-true criterion, looked up again for each contact; if none exists, the
                    ' exception ends up in the message box.
                    .EMailFrom = _Contact_EmailSendQueue_PopUpOs.FindObject(Of WebParameters)(CriteriaOperator.Parse("1=1")).Email_SupportAdmin
                    _EmailSendQueueRow.HTMLBody = _HTMLMailTemplate.HTMLBody
                    ' Each public property of the contact whose name occurs as a token is replaced
                    ' everywhere in the body by its value's ToString, or by one space when the
                    ' value is Nothing; with LastName 'Doe', '{LastName}' becomes 'Doe'. Tokens
                    ' that match no property stay unchanged.
                    For Each _mi As Reflection.PropertyInfo In _Contact.GetType.GetProperties()
                        If _ListOfKeywords.Contains("{" & _mi.Name & "}") Then
                            If _mi.GetValue(_Contact, Nothing) IsNot Nothing Then
                                .HTMLBody = .HTMLBody.Replace("{" & _mi.Name & "}", _mi.GetValue(_Contact, Nothing).ToString)
                            Else
                                .HTMLBody = .HTMLBody.Replace("{" & _mi.Name & "}", " ")
                            End If
                        End If
                    Next

                    .Subject = _HTMLMailTemplate.ShortName

                    ' Each attachment goes through a temporary file into a new FileData in the
                    ' queue's session, so every row gets its own copy instead of referencing the
                    ' popup's object from another object space.
                    If _Contact_EmailSendQueue_PopUp.FileAttachments1 IsNot Nothing Then
                        Dim _FileData As DevExpress.Persistent.BaseImpl.FileData = _Contact_EmailSendQueue_PopUp.FileAttachments1
                        Dim _ActFile As String = String.Empty
                        _ActFile = SaveOtherFile(_FileData)
                        .FileAttachments1 = LoadOtherFile(_ActFile, New DevExpress.Persistent.BaseImpl.FileData(_Contact_EmailSendQueue_PopUpOs.Session))
                    End If

                    If _Contact_EmailSendQueue_PopUp.FileAttachments2 IsNot Nothing Then
                        Dim _FileData As DevExpress.Persistent.BaseImpl.FileData = _Contact_EmailSendQueue_PopUp.FileAttachments2
                        Dim _ActFile As String = String.Empty
                        _ActFile = SaveOtherFile(_FileData)
                        .FileAttachments2 = LoadOtherFile(_ActFile, New DevExpress.Persistent.BaseImpl.FileData(_Contact_EmailSendQueue_PopUpOs.Session))
                    End If

                    If _Contact_EmailSendQueue_PopUp.FileAttachments3 IsNot Nothing Then
                        Dim _FileData As DevExpress.Persistent.BaseImpl.FileData = _Contact_EmailSendQueue_PopUp.FileAttachments3
                        Dim _ActFile As String = String.Empty
                        _ActFile = SaveOtherFile(_FileData)
                        .FileAttachments3 = LoadOtherFile(_ActFile, New DevExpress.Persistent.BaseImpl.FileData(_Contact_EmailSendQueue_PopUpOs.Session))
                    End If

                End With
            Next
            ' Header, rows and copied attachments are all saved by this single commit.
            _Contact_EmailSendQueue_PopUpOs.CommitChanges()

        Catch e2 As Exception
            MsgBox(e2.Message(), MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try

    End Sub

    ''' <summary>
    ''' Writes the file's content into the temporary folder under its own file name, overwriting any
    ''' file of that name, and returns the full path.
    ''' </summary>
    Private Function SaveOtherFile(ByRef _FileData As DevExpress.Persistent.BaseImpl.FileData) As String
        Dim _ActFile As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, System.IO.Path.GetTempPath, _FileData.FileName)

        Dim _ActStream As System.IO.Stream = New System.IO.FileStream(_ActFile, System.IO.FileMode.Create, System.IO.FileAccess.Write)
        _FileData.SaveToStream(_ActStream)
        _ActStream.Close()
        SaveOtherFile = _ActFile
    End Function
    ''' <summary>
    ''' Fills the FileData passed in from the file at _ActFile, names it after the file name part of
    ''' that path and returns that same FileData.
    ''' </summary>
    Private Function LoadOtherFile(ByVal _ActFile As String, ByVal _FileData As DevExpress.Persistent.BaseImpl.FileData) As DevExpress.Persistent.BaseImpl.FileData
        Dim _objFileStream As System.IO.FileStream
        Dim _objStreamReader As System.IO.StreamReader
        _objFileStream = New System.IO.FileStream(_ActFile, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        _objStreamReader = New System.IO.StreamReader(_objFileStream)

        _objFileStream.Seek(0, System.IO.SeekOrigin.Begin)
        _FileData.LoadFromStream(_ActFile, _objFileStream)

        _FileData.FileName = System.IO.Path.GetFileName(_ActFile)

        _objStreamReader.Close()
        _objFileStream.Close()
        Return _FileData
    End Function

    ''' <summary>
    ''' Appends each selected contact's e-mail to any text already on the clipboard, separated by
    ''' semicolons, and writes the result back; a clipboard holding A plus contacts with B and C
    ''' gives A;B;C.
    ''' </summary>
    Private Sub aContactEmailToClipboard_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aContactEmailToClipboard.Execute
        Dim _Str As String = ""
        If System.Windows.Forms.Clipboard.ContainsText(System.Windows.Forms.TextDataFormat.Text) Then
            _Str = System.Windows.Forms.Clipboard.GetText(System.Windows.Forms.TextDataFormat.Text)
        End If

        For Each _ActContact As Contacts In View.SelectedObjects
            ' The separator is left out only while the text is still empty, so an empty clipboard
            ' gives no leading semicolon, but an empty e-mail after other text gives a double one,
            ' as in A;;C.
            If _Str = "" Then
                _Str += _ActContact.Email
            Else
                _Str += ";" & _ActContact.Email
            End If
        Next
        System.Windows.Forms.Clipboard.SetText(_Str, System.Windows.Forms.TextDataFormat.UnicodeText)
    End Sub

    ''' <summary>
    ''' Clearing the clipboard lets the next copy action start a fresh list instead of appending to
    ''' the old one.
    ''' </summary>
    Private Sub aClearClipboard_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aClearClipboard.Execute
        System.Windows.Forms.Clipboard.Clear()
    End Sub

End Class

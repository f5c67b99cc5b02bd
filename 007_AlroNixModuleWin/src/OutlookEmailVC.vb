' Connects the application's e-mail records with Outlook through its interop library, inside an
' XAF view controller. It sends an outgoing OutlookEMail record and logs CRM activities for it,
' copies mail items from the user's configured Outlook folder into OutlookEMailIn records, turns
' selected incoming mails into lead, estate-lead or registry records through a popup, and adds or
' opens file attachments. OnActivated and OnDeactivated switch this controller's actions and
' several standard controllers on and off by view Id. In the incoming list, view_SelectionChanged
' copies the selected mails into the shared selection list, which the popup Execute handler later
' walks, and the noselect flag freezes that list while the popup is open.
Imports System
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.BaseImpl
Imports AlroNix.Module
Imports DevExpress.ExpressApp.Win
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.IO

''' <summary>
''' E-mail üzenet küldése outlook -al
''' </summary>
''' <remarks></remarks>
Public Class OutlookEmailVC
    Inherits ViewController


    ''' <summary>
    ''' Progress display shared by the receive and convert handlers: each run calls Initwork with
    ''' the item count, calls DoWork once per processed item and calls FinalWork at the end.
    ''' </summary>
    Dim _WaitFormClass As New WaitFormClass

    ''' <summary>
    ''' Incoming mails picked in the list view. view_SelectionChanged fills this list so the popup
    ''' Execute handler can still process them after the popup window has taken focus.
    ''' </summary>
    Protected selection As ArrayList
    ''' <summary>
    ''' While True, view_SelectionChanged leaves selection untouched. It is set when the popup opens
    ''' and cleared on cancel and after Execute.
    ''' </summary>
    Protected noselect As Boolean = False


#Region " Constructors "

    ''' <summary>
    ''' Runs the normal setup, then adds the controller to the container so that the container
    ''' disposes it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As IContainer)
        Me.New()
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Builds the actions in InitializeComponent and registers them with the toolbar and menu
    ''' before the selection list is created.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        ' This call is required by the Component Designer.
        InitializeComponent()
        ' Register the actions provided by this controller in the correspondent tool bar and menu.
        MyBase.RegisterActions(Me.components)
        selection = New ArrayList
    End Sub

#End Region

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aSendOutlookEmail = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aRecieveEmails = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aEmailIn_To_CRMLeads = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aAttachFile = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewAttachedFile = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aEmailIn_To_CRMEstateLeads = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aSendOutlookEmail
        '
        Me.aSendOutlookEmail.Caption = "Send email via outlook"
        Me.aSendOutlookEmail.ConfirmationMessage = Nothing
        Me.aSendOutlookEmail.Id = "aSendOutlookEmail"
        Me.aSendOutlookEmail.ImageName = "mail2"
        Me.aSendOutlookEmail.Shortcut = Nothing
        Me.aSendOutlookEmail.Tag = Nothing
        Me.aSendOutlookEmail.TargetObjectsCriteria = Nothing
        Me.aSendOutlookEmail.TargetViewId = "OutlookEMail_DetailView"
        Me.aSendOutlookEmail.ToolTip = Nothing
        Me.aSendOutlookEmail.TypeOfView = Nothing
        '
        'aRecieveEmails
        '
        Me.aRecieveEmails.Caption = "Recive Emails"
        Me.aRecieveEmails.ConfirmationMessage = "Do you want to execute command ?"
        Me.aRecieveEmails.Id = "aRecieveEmails"
        Me.aRecieveEmails.ImageName = "server_mail_download"
        Me.aRecieveEmails.Shortcut = Nothing
        Me.aRecieveEmails.Tag = Nothing
        Me.aRecieveEmails.TargetObjectsCriteria = Nothing
        Me.aRecieveEmails.TargetObjectType = GetType(OutlookEMailIn)
        Me.aRecieveEmails.TargetViewId = ""
        Me.aRecieveEmails.ToolTip = Nothing
        Me.aRecieveEmails.TypeOfView = Nothing
        '
        'aEmailIn_To_CRMLeads
        '
        Me.aEmailIn_To_CRMLeads.AcceptButtonCaption = Nothing
        Me.aEmailIn_To_CRMLeads.CancelButtonCaption = Nothing
        Me.aEmailIn_To_CRMLeads.Caption = "aEmailIn_To_CRMLeads"
        Me.aEmailIn_To_CRMLeads.ConfirmationMessage = Nothing
        Me.aEmailIn_To_CRMLeads.Id = "aEmailIn_To_CRMLeads"
        Me.aEmailIn_To_CRMLeads.ImageName = "BO_Opportunity"
        Me.aEmailIn_To_CRMLeads.Shortcut = Nothing
        Me.aEmailIn_To_CRMLeads.Tag = Nothing
        Me.aEmailIn_To_CRMLeads.TargetObjectsCriteria = Nothing
        Me.aEmailIn_To_CRMLeads.TargetViewId = "OutlookEMailIn_ListView"
        Me.aEmailIn_To_CRMLeads.ToolTip = Nothing
        Me.aEmailIn_To_CRMLeads.TypeOfView = Nothing
        '
        'aAttachFile
        '
        Me.aAttachFile.Caption = "Attach file"
        Me.aAttachFile.ConfirmationMessage = Nothing
        Me.aAttachFile.Id = "aAttachFile"
        Me.aAttachFile.ImageName = "Action_FileAttachment_Attach"
        Me.aAttachFile.Shortcut = Nothing
        Me.aAttachFile.Tag = Nothing
        Me.aAttachFile.TargetObjectsCriteria = Nothing
        Me.aAttachFile.TargetViewId = Nothing
        Me.aAttachFile.ToolTip = Nothing
        Me.aAttachFile.TypeOfView = Nothing
        '
        'aViewAttachedFile
        '
        Me.aViewAttachedFile.Caption = "View attached File"
        Me.aViewAttachedFile.ConfirmationMessage = Nothing
        Me.aViewAttachedFile.Id = "aViewAttachedFile"
        Me.aViewAttachedFile.ImageName = "BO_Folder"
        Me.aViewAttachedFile.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewAttachedFile.Shortcut = Nothing
        Me.aViewAttachedFile.Tag = Nothing
        Me.aViewAttachedFile.TargetObjectsCriteria = Nothing
        Me.aViewAttachedFile.TargetViewId = Nothing
        Me.aViewAttachedFile.ToolTip = Nothing
        Me.aViewAttachedFile.TypeOfView = Nothing
        '
        'aEmailIn_To_CRMEstateLeads
        '
        Me.aEmailIn_To_CRMEstateLeads.AcceptButtonCaption = Nothing
        Me.aEmailIn_To_CRMEstateLeads.CancelButtonCaption = Nothing
        Me.aEmailIn_To_CRMEstateLeads.Caption = "aEmailIn_To_CRMEstateLeads"
        Me.aEmailIn_To_CRMEstateLeads.ConfirmationMessage = Nothing
        Me.aEmailIn_To_CRMEstateLeads.Id = "aEmailIn_To_CRMEstateLeads"
        Me.aEmailIn_To_CRMEstateLeads.ImageName = "BO_Opportunity"
        Me.aEmailIn_To_CRMEstateLeads.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aEmailIn_To_CRMEstateLeads.Shortcut = Nothing
        Me.aEmailIn_To_CRMEstateLeads.Tag = Nothing
        Me.aEmailIn_To_CRMEstateLeads.TargetObjectsCriteria = Nothing
        Me.aEmailIn_To_CRMEstateLeads.TargetViewId = "OutlookEMailIn_ListView"
        Me.aEmailIn_To_CRMEstateLeads.ToolTip = Nothing
        Me.aEmailIn_To_CRMEstateLeads.TypeOfView = Nothing

    End Sub

    ''' <summary>
    ''' The actions are declared WithEvents so that the Handles clauses below can bind their
    ''' Execute, Cancel and CustomizePopupWindowParams events.
    ''' </summary>
    Friend WithEvents aSendOutlookEmail As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aRecieveEmails As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aEmailIn_To_CRMLeads As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aAttachFile As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewAttachedFile As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aEmailIn_To_CRMEstateLeads As DevExpress.ExpressApp.Actions.PopupWindowShowAction

    ''' <summary>
    ''' Raises the Activated event.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Hides the estate-lead popup action in every view. No later step sets this action's
        ' empty-key item back to True, so it stays hidden.
        Frame.GetController(Of OutlookEmailVC)().aEmailIn_To_CRMEstateLeads.Active.SetItemValue("", False)


        If View IsNot Nothing Then
            If View.Id = "OutlookEMailIn_ListView" Then
                Dim viewListview = TryCast(View, DevExpress.ExpressApp.ListView)
                Dim os = TryCast(View.ObjectSpace, XPObjectSpace)
                ' Loads the logged-on user by key into the view's own session so that its Email
                ' can be used in the criteria.
                Dim currentUser = os.Session.GetObjectByKey(Of User)(os.Session.GetKeyValue(SecuritySystem.CurrentUser))
                ' Shows only mails whose receiver address matches the user. aRecieveEmails stores
                ' currentUser.Email in ReceiverEmailAdress, so each user sees the mails that were
                ' retrieved under their own address.
                viewListview.CollectionSource.Criteria.Add("Criteria1", CriteriaOperator.Parse("ReceiverEmailAdress=?", currentUser.Email))
            End If
        End If



        Frame.GetController(Of OutlookEmailVC)().aAttachFile.Active.SetItemValue("", False)
        Frame.GetController(Of OutlookEmailVC)().aViewAttachedFile.Active.SetItemValue("", False)



        ' In the incoming list, the new-object and object-view commands are turned off and
        ' selection tracking for the popup starts.
        If View.Id = "OutlookEMailIn_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ObjectViewController).Active.SetItemValue("", False)


            ' The handler is subscribed here and removed in OnDeactivated for the same view Id, so
            ' it is attached only while this list is shown.
            AddHandler View.SelectionChanged, AddressOf view_SelectionChanged

        End If


        ' An incoming mail's detail view is view-only: the creation, deletion, navigation,
        ' modification and cloning commands are switched off.
        If View.Id = "OutlookEMailIn_DetailView" Then

            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If


        ' In the outgoing attachments list, linking, cloning and processing of the current object
        ' are turned off, which leaves aAttachFile as the way to add files.
        If View.Id = "OutlookEMail_OutlookEMailAttachments_ListView" Then

            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If


        ' Sending is hidden once the shown record carries an Outlook EntryID. Item(0) requires a
        ' selected object. When that object is not an OutlookEMail, the OutlookEMailIn cast is
        ' used instead.
        If View.Id = "OutlookEMail_DetailView" Then

            Dim ItemSelected = TryCast(View.SelectedObjects.Item(0), OutlookEMail)
            Dim ItemSelectedIn = TryCast(View.SelectedObjects.Item(0), OutlookEMailIn)
            If ItemSelected IsNot Nothing Then
                If ItemSelected.EntryID <> "" Then
                    Frame.GetController(Of OutlookEmailVC)().aSendOutlookEmail.Active.SetItemValue("", False)
                End If
            Else
                If ItemSelectedIn.EntryID <> "" Then
                    Frame.GetController(Of OutlookEmailVC)().aSendOutlookEmail.Active.SetItemValue("", False)
                End If
            End If
        End If

        ' Both attachment lists turn off New and Open and turn the two attachment actions back on,
        ' which overrides the hiding done above.
        If View.Id = "OutlookEMail_OutlookEMailAttachments_ListView" Or View.Id = "OutlookEMailIn_OutlookEMailAttachments_ListView" Then


            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).Active.SetItemValue("", False)


            Frame.GetController(Of OutlookEmailVC)().aAttachFile.Active.SetItemValue("", True)
            Frame.GetController(Of OutlookEmailVC)().aViewAttachedFile.Active.SetItemValue("", True)
        End If


    End Sub

    ''' <summary>
    ''' Raises the Deactivated event.
    ''' </summary>

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        ' Unsubscribe from previously subscribed events and release other references and resources.
        If View.Id = "OutlookEMailIn_ListView" Then
            ' Mirrors OnActivated for the incoming list: the standard commands are restored and
            ' the selection tracking is detached.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ObjectViewController).Active.SetItemValue("", True)
            RemoveHandler View.SelectionChanged, AddressOf view_SelectionChanged
        End If

        If View.Id = "OutlookEMail_OutlookEMailAttachments_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If

        If View.Id = "OutlookEMail_DetailView" Then

            ' Uses the same check as OnActivated, so the send action gets its item back only under
            ' the same EntryID condition that removed it.
            Dim ItemSelected = TryCast(View.SelectedObjects.Item(0), OutlookEMail)
            Dim ItemSelectedIn = TryCast(View.SelectedObjects.Item(0), OutlookEMailIn)
            If ItemSelected IsNot Nothing Then
                If ItemSelected.EntryID <> "" Then
                    Frame.GetController(Of OutlookEmailVC)().aSendOutlookEmail.Active.SetItemValue("", True)
                End If
            Else
                If ItemSelectedIn.EntryID <> "" Then
                    Frame.GetController(Of OutlookEmailVC)().aSendOutlookEmail.Active.SetItemValue("", True)
                End If
            End If
        End If

        If View.Id = "OutlookEMail_OutlookEMailAttachments_ListView" Or View.Id = "OutlookEMailIn_OutlookEMailAttachments_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).Active.SetItemValue("", True)
        End If

    End Sub

#Region " Events when view controls created "

    ''' <summary>
    ''' Raises the ViewControlsCreated event.
    ''' </summary>
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.
        If View.Id = "OutlookEMailIn_DetailView" Then
            ' Rewrites inline images in the mail's HTML so that they load from local files. Each
            ' attachment whose file name appears in the body is written to the temp folder, and
            ' its cid reference is replaced with that path.
            Dim oemailin = CType(View.SelectedObjects.Item(0), OutlookEMailIn)
            For Each ch In oemailin.OutlookEMailAttachments
                If oemailin.EmailBody.Contains(ch.DocumentFileData.File.FileName) Then
                    Dim _attachfile As String = "cid:"
                    ' Takes the body text from the first occurrence of the file name up to the
                    ' next double quote (Chr(34)), which ends the attribute value. Example: for
                    ' the body text src="cid:logo.png@x1" and the file name logo.png, _find
                    ' becomes logo.png@x1 and _attachfile becomes cid:logo.png@x1.
                    Dim _find As String = oemailin.EmailBody.Substring(oemailin.EmailBody.IndexOf(ch.DocumentFileData.File.FileName))
                    _find = _find.Remove(_find.IndexOf(Chr(34)), _find.Length - _find.IndexOf(Chr(34)))
                    _attachfile += _find
                    Dim _tempFile As String = System.IO.Path.GetTempPath & System.IO.Path.GetFileName(ch.DocumentFileData.File.FileName)
                    ' FileMode.Create overwrites any earlier copy, so the temp file is rewritten
                    ' each time the view's controls are created.
                    Dim fstream As New FileStream(_tempFile, IO.FileMode.Create)
                    ch.DocumentFileData.File.SaveToStream(fstream)
                    fstream.Close()
                    ' Replace swaps every occurrence of that cid string. If the body names the
                    ' file without the cid prefix, the body is left unchanged.
                    oemailin.EmailBody = oemailin.EmailBody.Replace(_attachfile, _tempFile)

                End If

            Next

        End If

    End Sub
#End Region


#Region "E-mail küldése outlook-on keresztül"

    Private Sub aSendOutlookEmail_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aSendOutlookEmail.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim currentEmail = TryCast(View.SelectedObjects.Item(0), OutlookEMail)
        ' SendMail receives the record, the view's object space and True. After it returns,
        ' activities are logged against the CRM records that the email is linked to.
        currentEmail.SendMail(currentEmail, os, True)
        Dim _leadScheduler = currentEmail.CRM_Leads
        Dim _OpportunitiesScheduler = currentEmail.CRM_Opportunities
        Dim _EstateLeadsScheduler = currentEmail.CRMEstate_Leads

        ' A linked lead gets an outgoing-email activity that points back to the email through its
        ' Oid string. The opportunity is set on the same activity only when one is linked as well.
        If Not _leadScheduler Is Nothing Then
            Dim _LeadsSchedulerActivity = os.CreateObject(Of CRM_Leads_Activity)()
            _LeadsSchedulerActivity.CRM_Leads = _leadScheduler
            _LeadsSchedulerActivity.Subject = currentEmail.Subject
            _LeadsSchedulerActivity.Email_Oid = currentEmail.Oid.ToString
            _LeadsSchedulerActivity.EventType = eEventType.eEmailOut
            If Not _OpportunitiesScheduler Is Nothing Then
                _LeadsSchedulerActivity.CRM_Opportunities = _OpportunitiesScheduler
            End If

        End If

        ' A linked estate lead gets its own activity, independent of the lead branch, with the
        ' person copied from the estate lead.
        If Not _EstateLeadsScheduler Is Nothing Then
            Dim _CreateCRMEstate_Leads_Scheduler = os.CreateObject(Of CRMEstate_Leads_Activity)()
            _CreateCRMEstate_Leads_Scheduler.CRMEstate_Leads = _EstateLeadsScheduler
            _CreateCRMEstate_Leads_Scheduler.Email_Oid = currentEmail.Oid.ToString
            _CreateCRMEstate_Leads_Scheduler.Subject = currentEmail.Subject
            _CreateCRMEstate_Leads_Scheduler.EventType = eEventType.eEmailOut
            _CreateCRMEstate_Leads_Scheduler.HRPerson = _EstateLeadsScheduler.HRPerson
        End If


        ' A single commit saves all the activities together, and then the detail view is closed.
        os.CommitChanges()
        View.Close(False)
    End Sub

    ''' <summary>
    ''' Imports mail from Outlook into OutlookEMailIn records in this order: find the user and their
    ''' HRPerson (error if missing), require the user's e-mail address, log on to MAPI, open the
    ''' folder whose EntryID is stored on the HRPerson, then copy each mail item not yet imported.
    ''' Existing records are read through the view's object space, while new ones are written
    ''' through a separate UnitOfWork on the same data layer.
    ''' </summary>
    Private Sub aRecieveEmails_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aRecieveEmails.Execute

        Dim os As XPObjectSpace
        os = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim outlookApp As New Outlook.Application
        Dim ns As Outlook.NameSpace
        Dim inboxFolder As Outlook.MAPIFolder
        Dim objMsg As Outlook.MailItem
        Dim objOutlookEMailIn As OutlookEMailIn
        Dim Is_Exist As Boolean = False
        Dim elist As XPCollection

        ' Holds all stored incoming records for the duplicate check by EntryID. Records created
        ' during this run live in uok and are not in this collection.
        elist = CType(os.CreateCollection(GetType(OutlookEMailIn)), XPCollection)
        Dim _CurrentMail As OutlookEMailIn

        Dim _Attachfile As String
        Dim fstream As FileStream

        Dim _Counter As Long = 0
        ' The new records and their attachments are created in this unit of work, which is
        ' disposed when the handler ends.
        Using uok As UnitOfWork = New UnitOfWork(os.Session.DataLayer)


        Dim currentUser = os.Session.GetObjectByKey(Of User)(os.Session.GetKeyValue(SecuritySystem.CurrentUser))
        Dim currentHRPerson As HRPerson = os.FindObject(Of HRPerson)(CriteriaOperator.Parse("User=?", currentUser))
        If currentHRPerson Is Nothing Then
            Throw New Exception("Nincs a felhasználó a személyzeti törzsben !")

        End If


        If currentUser.Email <> "" Then
            ns = outlookApp.GetNamespace("MAPI")
            ' Passes the arguments in the interop order profile, password, showDialog, newSession:
            ' the profile and password are left empty, no dialog is shown and a new session is
            ' requested.
            ns.Logon(, , False, True)

            inboxFolder = ns.GetFolderFromID(currentHRPerson.DefaultOutlookFolderEntryID)
            If inboxFolder Is Nothing Then
                Throw New Exception("Nem találom a megadott outlook könyvtárat ! ")
            End If
            ' The progress count covers every folder item, but DoWork runs only for mail items, so
            ' non-mail items leave the count short of its total.
            _WaitFormClass.Initwork(1, 1, inboxFolder.Items.Count)

            For Each emailItem In inboxFolder.Items

                ' Folder items that are not MailItem objects, such as meeting requests, give
                ' Nothing here and are skipped.
                objMsg = TryCast(emailItem, Outlook.MailItem)

                If Not objMsg Is Nothing Then
                    Is_Exist = False

                    _WaitFormClass.DoWork()

                    _Counter += 1
                    ' A linear scan over all stored records runs for each message. A match on
                    ' EntryID marks the message as already imported.
                    For Each item In elist
                        _CurrentMail = CType(item, OutlookEMailIn)
                        If objMsg.EntryID = _CurrentMail.EntryID Then
                            Is_Exist = True
                            Exit For
                        End If
                    Next

                    If Not Is_Exist Then
                        objOutlookEMailIn = New OutlookEMailIn(uok)
                        ' GetSmtpAddress makes sure Exchange senders are stored by their SMTP
                        ' address.
                        objOutlookEMailIn.SenderEmailAddress = GetSmtpAddress(objMsg)
                        objOutlookEMailIn.ReceivedTime = objMsg.ReceivedTime
                        objOutlookEMailIn.SenderName = objMsg.SenderName
                        objOutlookEMailIn.EmailSubject = objMsg.Subject
                        objOutlookEMailIn.EmailBody = objMsg.HTMLBody
                        objOutlookEMailIn.EntryID = objMsg.EntryID
                        ' Stores the user's address so that the incoming-list filter in
                        ' OnActivated matches this record.
                        objOutlookEMailIn.ReceiverEmailAdress = currentUser.Email

                        If objMsg.Attachments.Count > 0 Then
                            For Each ch As Outlook.Attachment In objMsg.Attachments
                                ' Each attachment is saved under its own name in the temp folder,
                                ' read into a new FileData, linked to the mail through
                                ' DocumentFileData and OutlookEMailAttachments, and then the temp
                                ' file is deleted.
                                _Attachfile = IO.Path.GetTempPath & IO.Path.GetFileName(ch.FileName)
                                ch.SaveAsFile(_Attachfile)
                                Dim objOutlookEMailAttachments As OutlookEMailAttachments
                                Dim objDocumentFileData As DocumentFileData
                                objDocumentFileData = New DocumentFileData(uok)
                                fstream = New FileStream(_Attachfile, IO.FileMode.Open)
                                objDocumentFileData.File = New FileData(uok)
                                objDocumentFileData.File.LoadFromStream(IO.Path.GetFileName(ch.FileName), fstream)
                                objOutlookEMailAttachments = New OutlookEMailAttachments(uok)
                                objOutlookEMailAttachments.DocumentFileData = objDocumentFileData
                                objOutlookEMailIn.OutlookEMailAttachments.Add(objOutlookEMailAttachments)
                                fstream.Close()
                                If IO.File.Exists(_Attachfile) Then IO.File.Delete(_Attachfile)
                            Next
                        End If
                        ' Commits after each imported message except when the running counter,
                        ' which also counts already-imported mails, is a multiple of 100. Example:
                        ' if messages 99 and 100 are both new, 99 is committed here and 100 waits
                        ' for the next commit or the final one.
                        If _Counter Mod 100 <> 0 Then
                            uok.CommitChanges()
                        End If

                    End If

                End If

            Next
            ' The final commit covers anything still pending, including a last message passed over
            ' by the modulo check.
            uok.CommitChanges()
            _WaitFormClass.FinalWork()
            ' Refreshes when the action is enabled, so that the view re-reads the records written
            ' through the separate unit of work.
            If CBool(Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.Enabled) Then Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
        Else
            ' Without an address nothing is imported, and pending changes in the view's object
            ' space are rolled back before the error is raised.
            os.Rollback()

            Throw New Exception("Nincs beállítva e-mail cím a bejelentkezett felhasználónak!")

        End If
        End Using

    End Sub

    ''' <summary>
    ''' Returns the sender's SMTP address. Senders of type EX (compared case-insensitively) are
    ''' resolved through a recipient's address entry to the Exchange user's primary SMTP address,
    ''' and any other type returns SenderEmailAddress as it is. With On Error Resume Next, a failing
    ''' step is skipped and the function returns whatever was assigned so far, possibly Nothing.
    ''' </summary>
    Private Function GetSmtpAddress(ByVal item As Outlook.MailItem) As String


        On Error Resume Next
        ' Each call obtains its own Outlook application object and MAPI namespace, separate from
        ' the caller's.
        Dim _objApp As New Outlook.Application
        Dim _objNS As Outlook.NameSpace
        _objNS = _objApp.GetNamespace("MAPI")
        Dim _objRecip As Outlook.Recipient
        Dim _objUser As Outlook.ExchangeUser

        If UCase(item.SenderEmailType) = "EX" Then
            _objRecip = _objNS.CreateRecipient(item.SenderEmailAddress)
            _objUser = _objRecip.AddressEntry.GetExchangeUser()
            GetSmtpAddress = _objUser.PrimarySmtpAddress
        Else

            GetSmtpAddress = item.SenderEmailAddress
        End If
        _objNS = Nothing
        _objApp = Nothing


    End Function

    Private Sub aEmailIn_To_CRMLeads_Cancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles aEmailIn_To_CRMLeads.Cancel

        ' Cancelling the popup lets selection tracking resume.
        noselect = False

    End Sub

    Private Sub aEmailIn_To_CRMLeads_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) _
         Handles aEmailIn_To_CRMLeads.CustomizePopupWindowParams
        ' Runs only when at least one mail is selected. The popup object lives in a new object
        ' space of its own, so Execute must fetch anything chosen in it by key into the view's
        ' space.
        If View.SelectedObjects.Count > 0 Then
            Dim NestedObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            ' Freezes the selection, so any selection change raised while the popup is open,
            ' including one from the refresh below, leaves the stored mails as they are.
            noselect = True
            Dim _newObject = NestedObjectSpace.CreateObject(Of OutlookEmailIn_To_CRMLeads)()

            Dim _CurrentOutLookIn As Outlook.MailItem = TryCast(View.SelectedObjects(0), Outlook.MailItem)
            Dim _OutLookMail = TryCast(View.SelectedObjects(0), OutlookEMailIn)

            ' Prefills the target address with the first selected mail's sender. Execute uses this
            ' address to decide which mails get lead activities.
            _newObject.EMail = _OutLookMail.SenderEmailAddress


            e.View = Application.CreateDetailView(NestedObjectSpace, "OutlookEmailIn_To_CRMLeads_DetailView", False, _newObject)
            View.Refresh()
        End If

    End Sub

    Private Sub aEmailIn_To_CRMLeads_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) _
        Handles aEmailIn_To_CRMLeads.Execute

        Try


            Dim os As XPObjectSpace
            os = TryCast(View.ObjectSpace, XPObjectSpace)
            ' The popup object holds the user's choices: the target kind (EmailTo) and the chosen
            ' lead, opportunity, estate lead, registry type and source.
            Dim objOutlookEmailIn_To_CRMLeads = TryCast(e.PopupWindow.View.SelectedObjects.Item(0), OutlookEmailIn_To_CRMLeads)
            Dim _CurrentOutLook As OutlookEMailIn


            Dim _leads As CRM_Leads
            Dim _opportunities As CRM_Opportunities

            noselect = True

            ' Each branch walks the frozen selection list, marks every mail as read and qualified,
            ' and adds one record per mail of the chosen kind to the view's object space.
            ' Everything is committed once, after the Select.
            Select Case objOutlookEmailIn_To_CRMLeads.EmailTo

                Case eEmailTo.eCRM
                    ' The lead and opportunity come from the popup's object space, so they are
                    ' fetched by Oid into os before new activities refer to them.
                    If objOutlookEmailIn_To_CRMLeads.CRM_Leads IsNot Nothing Then
                        _leads = os.GetObjectByKey(Of CRM_Leads)(objOutlookEmailIn_To_CRMLeads.CRM_Leads.Oid)
                    End If

                    If objOutlookEmailIn_To_CRMLeads.CRM_Opportunities IsNot Nothing Then
                        _opportunities = os.GetObjectByKey(Of CRM_Opportunities)(objOutlookEmailIn_To_CRMLeads.CRM_Opportunities.Oid)
                        ' An opportunity alone is enough, because its own lead is used when no
                        ' lead was picked.
                        If _leads Is Nothing Then
                            _leads = _opportunities.CRM_Leads
                        End If

                    End If
                    _WaitFormClass.Initwork(1, 1, selection.Count)
                    For Each _CurrentOutLook In selection
                        _WaitFormClass.DoWork()


                        _CurrentOutLook.IsReaded = True
                        _CurrentOutLook.Qualified = True
                        ' Only mails from the popup's address get an activity. Example: if three
                        ' mails are selected and two are from that address, all three are marked
                        ' read and qualified but only two activities are created.
                        If _CurrentOutLook.SenderEmailAddress = objOutlookEmailIn_To_CRMLeads.EMail Then
                            If Not _leads Is Nothing Then

                                Dim _CreateCRM_Leads_Scheduler = os.CreateObject(Of CRM_Leads_Activity)()

                                ' Both branches fill the same fields and differ only in whether
                                ' the opportunity is set or cleared.
                                If Not _opportunities Is Nothing Then

                                    _CreateCRM_Leads_Scheduler.CRM_Leads = _leads
                                    _CreateCRM_Leads_Scheduler.CRM_Opportunities = _opportunities
                                    _CreateCRM_Leads_Scheduler.Email_Oid = _CurrentOutLook.Oid.ToString

                                    _CreateCRM_Leads_Scheduler.Subject = _CurrentOutLook.EmailSubject
                                    _CreateCRM_Leads_Scheduler.EventType = eEventType.eEMailIn

                                Else
                                    _CreateCRM_Leads_Scheduler.CRM_Leads = _leads
                                    _CreateCRM_Leads_Scheduler.CRM_Opportunities = Nothing
                                    _CreateCRM_Leads_Scheduler.Email_Oid = _CurrentOutLook.Oid.ToString

                                    _CreateCRM_Leads_Scheduler.Subject = _CurrentOutLook.EmailSubject
                                    _CreateCRM_Leads_Scheduler.EventType = eEventType.eEMailIn
                                End If

                            End If
                        End If
                    Next
                Case eEmailTo.eRegistry
                    _WaitFormClass.Initwork(1, 1, selection.Count)
                    ' In the registry branch, each mail is fetched back from Outlook by its
                    ' EntryID, saved as a .msg file and stored in the document file of a new
                    ' registry header.
                    Dim _objApp As New Outlook.Application
                    Dim _objNS As Outlook.NameSpace
                    _objNS = _objApp.GetNamespace("MAPI")
                    _objNS.Logon(, , False, True)
                    For Each _CurrentOutLook In selection

                        _WaitFormClass.DoWork()
                        _CurrentOutLook.IsReaded = True
                        _CurrentOutLook.Qualified = True
                        Dim _Header = os.CreateObject(Of RegistryHeader)()


                        ' The registry type and source are read through .Oid, so the popup must
                        ' have both filled in. They are fetched again by key into os.
                        _Header.RegistryType = os.GetObjectByKey(Of RegistryType)(objOutlookEmailIn_To_CRMLeads.RegistryType.Oid)

                        _Header.DeliveryType = eDeliveryType.eMail
                        _Header.CustomersFrom = os.GetObjectByKey(Of CustomersFrom)(objOutlookEmailIn_To_CRMLeads.CustomersFrom.Oid)
                        Dim _CurrentMessage As Outlook.MailItem = TryCast(_objNS.GetItemFromID(_CurrentOutLook.EntryID), Outlook.MailItem)
                        ' Every mail reuses the same temp file name. The file is read into
                        ' FileData, the stream is closed and the file is deleted before the next
                        ' mail writes it again.
                        _CurrentMessage.SaveAs(System.IO.Path.GetTempPath + "EmailMessage.msg")
                        Dim _ObjStream = New FileStream(System.IO.Path.GetTempPath + "EmailMessage.msg", IO.FileMode.Open)
                        ' The FileData is created in os.Session so that it is committed together
                        ' with the header.
                        _Header.DocumentFile = New DevExpress.Persistent.BaseImpl.FileData(os.Session)
                        _Header.DocumentFile.LoadFromStream("EmailMessage.msg", _ObjStream)
                        _ObjStream.Close()
                        If IO.File.Exists(System.IO.Path.GetTempPath + "EmailMessage.msg") Then IO.File.Delete(System.IO.Path.GetTempPath + "EmailMessage.msg")

                    Next

                Case eEmailTo.eCRMEstate

                    _WaitFormClass.Initwork(1, 1, selection.Count)
                    For Each _CurrentOutLook In selection

                        _WaitFormClass.DoWork()
                        _CurrentOutLook.IsReaded = True
                        _CurrentOutLook.Qualified = True
                        ' An empty estate-lead choice raises an exception. The Catch below turns
                        ' it into a rollback and a message, so no mail in this run keeps its
                        ' changes.
                        Dim _Est_osLead = If(objOutlookEmailIn_To_CRMLeads.CRMEstate_Leads Is Nothing, Nothing, os.GetObjectByKey(Of CRMEstate_Leads)(objOutlookEmailIn_To_CRMLeads.CRMEstate_Leads.Oid))
                        If _Est_osLead Is Nothing Then
                            Throw New Exception("Nem lett kiválasztva a felugró ablakban egyetlen ingatlan ügy sem!" + vbCrLf + "A folyamat megszakadt!")

                        End If
                        Dim _CreateCRMEstate_Leads_Scheduler = os.CreateObject(Of CRMEstate_Leads_Activity)()
                        _CreateCRMEstate_Leads_Scheduler.EventType = eEventType.eEMailIn
                        _CreateCRMEstate_Leads_Scheduler.CRMEstate_Leads = _Est_osLead
                        _CreateCRMEstate_Leads_Scheduler.Email_Oid = _CurrentOutLook.Oid.ToString
                        _CreateCRMEstate_Leads_Scheduler.HRPerson = _Est_osLead.HRPerson
                        _CreateCRMEstate_Leads_Scheduler.Subject = _CurrentOutLook.EmailSubject
                    Next

            End Select

            noselect = False
            ' A single commit saves the whole branch. An exception before this point rolls back
            ' the view's object space instead.
            os.CommitChanges()
        Catch ex As Exception
            View.ObjectSpace.Rollback()
            MsgBox(ex.Message)
        Finally
            ' Runs on success and on failure, so selection tracking resumes and the progress
            ' display ends.
            noselect = False
            _WaitFormClass.FinalWork()
        End Try
    End Sub




#End Region

#Region " Események "


    Private Sub view_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If View Is Nothing Then
            Return
        End If
        Dim current As OutlookEMailIn
        ' Rebuilds selection from the view's current selection unless noselect has frozen it. The
        ' loop variable is typed OutlookEMailIn, so each selected object is cast to that type.
        If noselect = False Then
            selection.Clear()
            For Each current In View.SelectedObjects


                selection.Add(current)
            Next
        End If

    End Sub


#End Region


    Private Sub aViewAttachedFile_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewAttachedFile.Execute
        Try
            Dim _viewListview = TryCast(View, DevExpress.ExpressApp.ListView)
            ' The action is configured as RequireSingleObject, so Item(0) is the one selected
            ' attachment. Its file is written under its own name to the temp folder, replacing any
            ' older copy, and opened with the program registered for its file type. Any failure
            ' becomes a user-facing message.
            Dim _CurentAttachremeny = TryCast(View.SelectedObjects.Item(0), OutlookEMailAttachments)
            Dim FilePath As String
            Dim Fstream As System.IO.Stream
            FilePath = Path.Combine(System.IO.Path.GetTempPath(), Path.GetFileName(_CurentAttachremeny.DocumentFileData.File.FileName))
            Fstream = New FileStream(FilePath, FileMode.Create)
            _CurentAttachremeny.DocumentFileData.File.SaveToStream(Fstream)
            Fstream.Close()
            System.Diagnostics.Process.Start(FilePath)
        Catch
            Throw New UserFriendlyException("Nem tudom megnyitni a file-t!")
        End Try

    End Sub

    Private Sub aAttachFile_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aAttachFile.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _viewListview = TryCast(View, DevExpress.ExpressApp.ListView)
        Dim _CollectionSource = TryCast(_viewListview.CollectionSource, PropertyCollectionSource)
        ' The list shows an outgoing mail's nested attachments collection, so the master object of
        ' the PropertyCollectionSource is the mail that gets the file.
        Dim _MasterObj = TryCast(_CollectionSource.MasterObject, OutlookEMail)
        Dim myStream As System.IO.Stream = Nothing
        Dim openFileDialog1 As New OpenFileDialog()

        ' The dialog starts at the root of drive C and restores the current directory after it
        ' closes.
        openFileDialog1.InitialDirectory = "c:\"
        openFileDialog1.RestoreDirectory = True


        If openFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim _AttachmentFile As DocumentFileData = Nothing
            Dim _OutlookEMailAttachments As OutlookEMailAttachments = Nothing
            Try
                myStream = openFileDialog1.OpenFile()

                If (myStream IsNot Nothing) Then
                    _AttachmentFile = os.CreateObject(Of DocumentFileData)()

                    _AttachmentFile.File = os.CreateObject(Of FileData)()

                    ' Only the file name, not the full path, is stored with the data.
                    _AttachmentFile.File.LoadFromStream(System.IO.Path.GetFileName(openFileDialog1.FileName), myStream)
                    _OutlookEMailAttachments = os.CreateObject(Of OutlookEMailAttachments)()

                    _OutlookEMailAttachments.DocumentFileData = _AttachmentFile
                    ' GetObject returns the attachment as it belongs to os before it is added to
                    ' the master's collection. Saving and committing then persist the attachment,
                    ' the document and the file together.
                    _MasterObj.OutlookEMailAttachments.Add(os.GetObject(Of OutlookEMailAttachments)(_OutlookEMailAttachments))
                    _MasterObj.Save()
                    os.CommitChanges()
                    View.Refresh()
                End If
            Catch
                ' On failure, the objects created so far are deleted from os so that the
                ' uncommitted changes are discarded. The stream is closed in Finally whether or
                ' not an exception occurred.
                If _OutlookEMailAttachments IsNot Nothing Then os.Delete(_OutlookEMailAttachments)
                If _AttachmentFile IsNot Nothing Then
                    If _AttachmentFile.File IsNot Nothing Then os.Delete(_AttachmentFile.File)
                    os.Delete(_AttachmentFile)
                End If
                System.Windows.Forms.MessageBox.Show("Nem tudtam csatolni a file-t!")
            Finally
                ' Check this again, since we need to make sure we didn't throw an exception on open.
                If (myStream IsNot Nothing) Then
                    myStream.Close()
                End If
            End Try
        End If

    End Sub

    ''' <summary>
    ''' OutlooAction ingatlan ügyeknél
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub aEmailIn_To_CRMEstateLeads_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aEmailIn_To_CRMEstateLeads.CustomizePopupWindowParams
        ' Holds only an exception guard that reports errors under a localized caption. The action
        ' is always hidden by OnActivated.
        Try

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    Private Sub aEmailIn_To_CRMEstateLeads_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aEmailIn_To_CRMEstateLeads.Execute
        ' Uses the same guard as the popup customization handler above.
        Try


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try

    End Sub
End Class

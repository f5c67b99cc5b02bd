' Windows-side controller extending the module's CRMEstateVC that changes frame behaviour for
' specific views, turns reservation reminders into Outlook tasks and opens e-mail detail views for
' leads and opportunities. OnActivated switches other frame controllers on or off by View.Id, and
' OnDeactivated undoes each switch for the same Id, so the two blocks must stay paired. The
' inherited CreateReservationReminder event is wired to a handler that writes a task through
' Outlook COM interop. Three action handlers each build or locate an OutlookEMail in a freshly
' created object space and show it in a detail view. On the lead detail view, clicking the name
' fields selects their whole text.
Imports System.ComponentModel
Imports System.Linq
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Win
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Win.SystemModule
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils

Partial Public Class CRMEstateVC
    Inherits AlroNix.Module.CRMEstateVC
    Private _GridListEditor As GridListEditor

    Public Sub New()
        ' The InitializeComponent() call is required for compatibility with the Visual Form Designer.
        InitializeComponent()
        ' RegisterActions runs after InitializeComponent because the actions it registers from
        ' components, which the Handles clauses below bind to, are created there.
        RegisterActions(components)
    End Sub


    ''' <summary>
    ''' Only forwards to the base class.
    ''' </summary>
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Subscribed on every activation and removed in OnDeactivated, so repeated
        ' activate/deactivate cycles keep one subscription rather than stacking handlers.
        AddHandler Me.CreateReservationReminder, AddressOf _CreateReservationReminder

        ' On the two nested immovables list views, edits are committed automatically instead of
        ' being held for an explicit save; deactivation sets the mode to Disabled rather than
        ' restoring whatever value was there before.
        If View.Id = "CRMEstate_Leads_CRMEstate_Leads_Immovables_ListView" Or View.Id = "CRMEstate_Opportunity_CRMEstate_Opportunity_Immovables_ListView" Then
            Frame.GetController(Of WinModificationsController).ModificationsHandlingMode = ModificationsHandlingMode.AutoCommit
        End If

        If View.Id = "CRMEstate_Leads_CRMEstate_Leads_Activity_ListView" Then
            ' Each controller is switched off under the empty-string reason key; OnDeactivated
            ' sets the same key back to True, and the two keys must match or the controllers stay
            ' off.
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active(String.Empty) = False
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active(String.Empty) = False
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active(String.Empty) = False
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active(String.Empty) = False
        End If

        ' The detail view opened by aViewEMail_CRMEstate uses this Id, so its save and cancel
        ' handling from ModificationsController is switched off while it is shown.
        If View.Id = "OutlookEMail_DetailView_View" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active(String.Empty) = False
        End If

        ' Editor controls may not exist yet during activation, so handlers go on ControlCreated,
        ' and the Click hook is attached only once the control is built.
        If View.Id = "CRMEstate_Leads_DetailView" Then
            For Each editor As PropertyEditor In CType(View, DetailView).GetItems(Of PropertyEditor)()
                If editor.PropertyName = "FirstName" Then
                    AddHandler editor.ControlCreated, AddressOf editor_FirstName
                End If
                If editor.PropertyName = "LastName" Then
                    AddHandler editor.ControlCreated, AddressOf editor_LastName
                End If
            Next
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        RemoveHandler Me.CreateReservationReminder, AddressOf _CreateReservationReminder

        ' Mirrors the activation branches one for one, so every switch made there is undone here.
        If View.Id = "CRMEstate_Leads_CRMEstate_Leads_Immovables_ListView" Or View.Id = "CRMEstate_Opportunity_CRMEstate_Opportunity_Immovables_ListView" Then
            Frame.GetController(Of WinModificationsController).ModificationsHandlingMode = ModificationsHandlingMode.Disabled
        End If

        If View.Id = "CRMEstate_Leads_CRMEstate_Leads_Activity_ListView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active(String.Empty) = True
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active(String.Empty) = True
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active(String.Empty) = True
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active(String.Empty) = True
        End If

        If View.Id = "OutlookEMail_DetailView_View" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active(String.Empty) = True
        End If

    End Sub

    ''' <summary>
    ''' Builds both times from the date part of DateTo: a DateTo on day D at 15:30 gives a reminder
    ''' at 09:00 and a due date at 12:00 on D.
    ''' </summary>
    Public Sub _CreateReservationReminder(_CRMEstate_Leads_Immovables_Reservation As CRMEstate_Leads_Immovables_Reservation)
        Dim _Microsoft_Office_Interop_Outlook_Application As Microsoft.Office.Interop.Outlook.Application = New Microsoft.Office.Interop.Outlook.Application()
        Dim _Microsoft_Office_Interop_Outlook_NameSpace As Microsoft.Office.Interop.Outlook.NameSpace = _Microsoft_Office_Interop_Outlook_Application.GetNamespace("MAPI")
        Dim _Microsoft_Office_Interop_Outlook_TaskItem As Microsoft.Office.Interop.Outlook.TaskItem = _Microsoft_Office_Interop_Outlook_Application.CreateItem(Microsoft.Office.Interop.Outlook.OlItemType.olTaskItem)
        Dim _System_DateTime_ReminderTime As New DateTime(_CRMEstate_Leads_Immovables_Reservation.DateTo.Year, _CRMEstate_Leads_Immovables_Reservation.DateTo.Month, _CRMEstate_Leads_Immovables_Reservation.DateTo.Day, 9, 0, 0)
        Dim _System_DateTime_DueDate As New DateTime(_CRMEstate_Leads_Immovables_Reservation.DateTo.Year, _CRMEstate_Leads_Immovables_Reservation.DateTo.Month, _CRMEstate_Leads_Immovables_Reservation.DateTo.Day, 12, 0, 0)

        ' Logon passes Missing for profile and password, with ShowDialog and NewSession both True.
        _Microsoft_Office_Interop_Outlook_NameSpace.Logon(System.Reflection.Missing.Value, System.Reflection.Missing.Value, True, True)

        _Microsoft_Office_Interop_Outlook_TaskItem.ReminderSet = True 'reminder beállítása true-ra
        _Microsoft_Office_Interop_Outlook_TaskItem.Body = "Lejáró opcionális foglalás!" 'Üzenet törzse
        _Microsoft_Office_Interop_Outlook_TaskItem.DueDate = _System_DateTime_DueDate  'emlékeztető dátuma
        _Microsoft_Office_Interop_Outlook_TaskItem.ReminderTime = _System_DateTime_ReminderTime  'emlékeztető idôpontja
        ' The subject walks reservation, lead immovable and immovable to its DisplayName; a
        ' Nothing link anywhere in that chain throws here before the task is saved.
        _Microsoft_Office_Interop_Outlook_TaskItem.Subject = _CRMEstate_Leads_Immovables_Reservation.CRMEstate_Leads_Immovables.Immovables.DisplayName 'emlékeztetô tárgya -ingatlan megnevezése
        _Microsoft_Office_Interop_Outlook_TaskItem.UnRead = True
        ' Nothing is persisted until Save, so an exception in any earlier step leaves no task
        ' behind.
        _Microsoft_Office_Interop_Outlook_TaskItem.Save() 'mentés
    End Sub


    ''' <summary>
    ''' Shows the e-mail linked to the selected activity. Email_Oid may point to an outgoing
    ''' OutlookEMail or to an incoming OutlookEMailIn; when only the incoming one exists, an
    ''' OutlookEMail is built from it in the new object space, is not committed here, and is shown
    ''' in the view whose modifications are switched off.
    ''' </summary>
    Private Sub aViewEMail_CRMEstate_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewEMail_CRMEstate.Execute
        Try
            Dim _DevExpress_ExpressApp_Xpo_XPObjectSpace_Base As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            ' A separate object space keeps the built e-mail apart from the list view's own space;
            ' the detail view is given this space.
            Dim _DevExpress_ExpressApp_Xpo_XPObjectSpace_Target As XPObjectSpace = TryCast(Application.CreateObjectSpace(), XPObjectSpace)

            ' Index 0 on an empty selection raises an exception that the Catch turns into a
            ' message box; the Nothing check covers a selected object that is not an activity.
            Dim _CRMEstate_Leads_Activity As CRMEstate_Leads_Activity = TryCast(View.SelectedObjects(0), CRMEstate_Leads_Activity)
            If _CRMEstate_Leads_Activity Is Nothing Then
                _DevExpress_ExpressApp_Xpo_XPObjectSpace_Target.Dispose()
                Throw New Exception("*Nincs kijelölve egyetlen sor sem!")
            End If

            ' Both types are searched with the same Oid; the outgoing match wins, because the
            ' build below runs only when it is missing.
            Dim _OutlookEMail As OutlookEMail = _DevExpress_ExpressApp_Xpo_XPObjectSpace_Target.FindObject(Of OutlookEMail)(CriteriaOperator.Parse("Oid=?", _CRMEstate_Leads_Activity.Email_Oid))
            Dim _OutlookEMailIn As OutlookEMailIn = _DevExpress_ExpressApp_Xpo_XPObjectSpace_Target.FindObject(Of OutlookEMailIn)(CriteriaOperator.Parse("Oid=?", _CRMEstate_Leads_Activity.Email_Oid))

            If _OutlookEMail Is Nothing And _OutlookEMailIn Is Nothing Then
                _DevExpress_ExpressApp_Xpo_XPObjectSpace_Target.Dispose()
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            If _OutlookEMail Is Nothing Then
                _OutlookEMail = _DevExpress_ExpressApp_Xpo_XPObjectSpace_Target.CreateObject(Of OutlookEMail)()
                _OutlookEMail.eCRMEstate_Leads = eCRMEstate_Leads.eCRMEstate
                _OutlookEMail.HTMLBody = _OutlookEMailIn.EmailBody
                _OutlookEMail.Subject = _OutlookEMailIn.EmailSubject

                Dim _OutlookEMailAttachments As OutlookEMailAttachments
                ' The incoming mail's attachment objects are added into the new e-mail's
                ' attachment collection.
                For Each _OutlookEMailAttachments In _OutlookEMailIn.OutlookEMailAttachments
                    _OutlookEMail.OutlookEMailAttachments.Add(_OutlookEMailAttachments)
                Next

                _OutlookEMail.Recipients = _OutlookEMailIn.ReceiverEmailAdress
                ' Storing the incoming Oid lets aReplyEmail_CRMEstate find the original incoming
                ' mail again from this e-mail.
                _OutlookEMail.OutlookEMailIn_Oid = _OutlookEMailIn.Oid.ToString
                _OutlookEMail.eCRMEstate_Leads = eCRMEstate_Leads.eCRMEstate

                ' The nested list's master is either a lead, used directly, or taken as an
                ' opportunity whose lead is used; each is reloaded by Oid so the reference belongs
                ' to the target object space. A master of any other type makes the cast yield
                ' Nothing and the member access throw.
                If TypeOf TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject Is CRMEstate_Leads Then
                    _OutlookEMail.CRMEstate_Leads = _DevExpress_ExpressApp_Xpo_XPObjectSpace_Target.GetObjectByKey(Of CRMEstate_Leads)(TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, CRMEstate_Leads).Oid)
                Else
                    _OutlookEMail.CRMEstate_Leads = _DevExpress_ExpressApp_Xpo_XPObjectSpace_Target.GetObjectByKey(Of CRMEstate_Leads)(TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, CRMEstate_Opportunity).CRMEstate_Leads.Oid)
                End If
            End If

            ' The third argument is the isRoot flag, False here and in the send handler, True in
            ' the reply handler.
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(_DevExpress_ExpressApp_Xpo_XPObjectSpace_Target, "OutlookEMail_DetailView_View" _
                                                                            , False, _OutlookEMail)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Composes a blank e-mail to the lead that owns the nested list, either the master lead itself
    ''' or the lead of the master opportunity, and opens it for editing.
    ''' </summary>
    Private Sub aSendEMail_CRMEstate_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aSendEMail_CRMEstate.Execute
        Try
            Dim _DevExpress_ExpressApp_Xpo_XPObjectSpace_Base As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim _DevExpress_ExpressApp_Xpo_XPObjectSpace_Target As XPObjectSpace = TryCast(Application.CreateObjectSpace(), XPObjectSpace)

            ' Without a property collection source there is no master object to address, so the
            ' action stops with a message.
            Dim _DevExpress_ExpressApp_PropertyCollectionSource As PropertyCollectionSource = TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource)
            If _DevExpress_ExpressApp_PropertyCollectionSource Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            Dim _OutlookEMail As OutlookEMail = _DevExpress_ExpressApp_Xpo_XPObjectSpace_Target.CreateObject(Of OutlookEMail)()

            If TypeOf _DevExpress_ExpressApp_PropertyCollectionSource.MasterObject Is CRMEstate_Leads Then
                Dim _CRMEstate_Leads As CRMEstate_Leads = CType(_DevExpress_ExpressApp_PropertyCollectionSource.MasterObject, CRMEstate_Leads)
                _OutlookEMail.Subject = "< Nincs beállítva >"
                ' In VB, comparing Nothing with "" by = gives True, so a Nothing address already
                ' matches the first test and Or evaluating both sides raises no error.
                If _CRMEstate_Leads.EMail = "" Or _CRMEstate_Leads.EMail Is Nothing Then
                    _OutlookEMail.Recipients = "< Nincs beállítva >"
                Else
                    _OutlookEMail.Recipients = _CRMEstate_Leads.EMail
                End If
                _OutlookEMail.eCRMEstate_Leads = eCRMEstate_Leads.eCRMEstate
                ' Body is a greeting with last name then first name, three empty paragraphs and a
                ' closing signed with HRPerson.FullName; a lead without HRPerson throws and the
                ' Catch shows the message.
                _OutlookEMail.HTMLBody = "Tisztelt " & _CRMEstate_Leads.LastName & " " & _CRMEstate_Leads.FirstName & "!<P>&nbsp;</P><P>&nbsp;</P><P>&nbsp;</P>Üdvözlettel: " & _CRMEstate_Leads.HRPerson.FullName
                _OutlookEMail.CRMEstate_Leads = _DevExpress_ExpressApp_Xpo_XPObjectSpace_Target.GetObjectByKey(Of CRMEstate_Leads)(_CRMEstate_Leads.Oid)
            End If

            ' A separate If rather than ElseIf; when the master is neither type, the e-mail keeps
            ' its defaults and the detail view still opens.
            If TypeOf _DevExpress_ExpressApp_PropertyCollectionSource.MasterObject Is CRMEstate_Opportunity Then
                Dim _CRMEstate_Opportunity As CRMEstate_Opportunity = CType(_DevExpress_ExpressApp_PropertyCollectionSource.MasterObject, CRMEstate_Opportunity)
                _OutlookEMail.Subject = "< Nincs beállítva >"
                If _CRMEstate_Opportunity.CRMEstate_Leads.EMail = "" Or _CRMEstate_Opportunity.CRMEstate_Leads.EMail Is Nothing Then
                    _OutlookEMail.Recipients = "< Nincs beállítva >"
                Else : _OutlookEMail.Recipients = _CRMEstate_Opportunity.CRMEstate_Leads.EMail
                End If
                _OutlookEMail.eCRMEstate_Leads = eCRMEstate_Leads.eCRMEstate
                _OutlookEMail.HTMLBody = "Tisztelt " & _CRMEstate_Opportunity.CRMEstate_Leads.LastName & " " & _CRMEstate_Opportunity.CRMEstate_Leads.FirstName & "!<P>&nbsp;</P><P>&nbsp;</P><P>&nbsp;</P>Üdvözlettel: " & _CRMEstate_Opportunity.CRMEstate_Leads.HRPerson.FullName
                _OutlookEMail.CRMEstate_Leads = _DevExpress_ExpressApp_Xpo_XPObjectSpace_Target.GetObjectByKey(Of CRMEstate_Leads)(_CRMEstate_Opportunity.CRMEstate_Leads.Oid)
            End If

            e.ShowViewParameters.CreatedView = Application.CreateDetailView(_DevExpress_ExpressApp_Xpo_XPObjectSpace_Target, "OutlookEMail_DetailView", False, _OutlookEMail)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Replies to an incoming mail: the selected OutlookEMail must carry an OutlookEMailIn_Oid that
    ''' matches an incoming record, as set when aViewEMail_CRMEstate built it; e-mails without that
    ''' link raise the shown message.
    ''' </summary>
    Private Sub aReplyEmail_CRMEstate_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aReplyEmail_CRMEstate.Execute
        Try
            Dim _DevExpress_ExpressApp_Xpo_XPObjectSpace_Target As XPObjectSpace = TryCast(Application.CreateObjectSpace(), XPObjectSpace)

            Dim _OutlookEMail As OutlookEMail = TryCast(View.SelectedObjects(0), OutlookEMail)
            If _OutlookEMail Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            Dim _OutlookEMailIn As OutlookEMailIn = _DevExpress_ExpressApp_Xpo_XPObjectSpace_Target.FindObject(Of OutlookEMailIn)(CriteriaOperator.Parse("Oid=?", _OutlookEMail.OutlookEMailIn_Oid))
            If _OutlookEMailIn Is Nothing Then
                Throw New Exception("*Kimenõ e-mail-re nem lehet válaszolni!")
            End If

            Dim _OutlookEMailOut As OutlookEMail = _DevExpress_ExpressApp_Xpo_XPObjectSpace_Target.CreateObject(Of OutlookEMail)()
            ' The reply goes to the original sender, and the subject gains one more prefix per
            ' reply, so replying to "RE: X" gives "RE: RE: X".
            _OutlookEMailOut.Recipients = _OutlookEMailIn.SenderEmailAddress
            _OutlookEMailOut.Subject = "RE: " & _OutlookEMailIn.EmailSubject

            Dim _String_EmailBeadL As String = ""
            ' Quoted header in Outlook-style HTML: blank lines, a top-bordered block listing From,
            ' Sent, To and Subject of the incoming mail, and then the original body appended after
            ' it.
            _String_EmailBeadL = "<br><br><p class=""MsoNormal""><span style=""COLOR: #1f497d""><o:p>&nbsp;</o:p></span></p>"
            _String_EmailBeadL = _String_EmailBeadL & "<div><div style=""BORDER-BOTTOM: medium none; BORDER-LEFT:" & _
            "medium none; PADDING-BOTTOM: 0cm; PADDING-LEFT: 0cm; PADDING-RIGHT: 0cm; BORDER-TOP: #b5c4df 1pt solid; BORDER-RIGHT: " & _
            "medium none; PADDING-TOP: 3pt""><p class=""MsoNormal"" > " & _
            "<br><b><span style=""FONT-FAMILY: 'Tahoma','sans-serif'; FONT-SIZE: 10pt"" lang=""HU"">From:</span></b>" & _OutlookEMailIn.SenderName & "<span " & _
            "style=""FONT-FAMILY: 'Tahoma','sans-serif'; FONT-SIZE: 10pt"" " & _
            "lang=""HU""> " & _OutlookEMailIn.SenderEmailAddress & _
            "<br><b>Sent:</b>" & _OutlookEMailIn.ReceivedTime.ToString & "<br><b>To:</b>" & _OutlookEMailIn.ReceiverEmailAdress & _
            "<br><b>Subject:</b>" & _OutlookEMailIn.EmailSubject & _
            "<br><br>"
            _String_EmailBeadL = _String_EmailBeadL & _OutlookEMailIn.EmailBody
            _OutlookEMailOut.HTMLBody = _String_EmailBeadL
            ' The lead is reloaded by Oid from the selected e-mail into the new object space; an
            ' e-mail without a lead throws here.
            _OutlookEMailOut.CRMEstate_Leads = _DevExpress_ExpressApp_Xpo_XPObjectSpace_Target.GetObjectByKey(Of CRMEstate_Leads)(_OutlookEMail.CRMEstate_Leads.Oid)
            _OutlookEMailOut.eCRMEstate_Leads = eCRMEstate_Leads.eCRMEstate

            e.ShowViewParameters.CreatedView = Application.CreateDetailView(_DevExpress_ExpressApp_Xpo_XPObjectSpace_Target, "OutlookEMail_DetailView", True, _OutlookEMailOut)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs once the last-name editor's control exists, which is the first point where its Click
    ''' can be hooked.
    ''' </summary>
    Private Sub editor_LastName(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim _lastname As StringPropertyEditor = TryCast(sender, StringPropertyEditor)
        AddHandler _lastname.Control.Click, AddressOf StringPropertyEditor_Click
    End Sub


    ''' <summary>
    ''' Same hook as for the last name, applied to the first-name editor.
    ''' </summary>
    Private Sub editor_FirstName(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim _firstname As StringPropertyEditor = TryCast(sender, StringPropertyEditor)
        AddHandler _firstname.Control.Click, AddressOf StringPropertyEditor_Click
    End Sub

    Private Sub StringPropertyEditor_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Late-bound call on Object, so it resolves at run time and works for any control exposing
        ' SelectAll; a control without that member raises a MissingMemberException.
        sender.SelectAll()
    End Sub
End Class

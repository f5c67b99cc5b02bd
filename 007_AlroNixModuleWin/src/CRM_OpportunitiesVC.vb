' Adds mail actions to opportunity views. Each action either creates an OutlookEMail prefilled
' from an opportunity or its selected contact roles, or opens the e-mail linked to an activity. On
' activation and deactivation the controller shows or hides its own contact-role mail action and
' the offer send-mail action of OffersOutPrintVC, depending on the view id. Every Execute handler
' works in the current view's object space and shows its result through
' ShowViewParameters.CreatedView, so the new detail view edits objects from that same space.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Xpo


Partial Public Class CRM_OpportunitiesVC
    Inherits ViewController
    Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' The contact-role action is first switched off for every view, and the same item key is
        ' set again below, so it stays visible only in the contacts-roles list.
        Frame.GetController(Of CRM_OpportunitiesVC).aCRM_Opportunities_Contact_Role_CreateMail.Active.SetItemValue("", False)
        If View.Id = "CRM_Opportunities_OfferOutHeader_ListView" Then
            Frame.GetController(Of OffersOutPrintVC).aOfferOutSendMailDeatil.Active.SetItemValue("", True)

        End If

        If View.Id = "CRM_Opportunities_CRM_Opportunities_Contacts_Roles_ListView" Then
            Frame.GetController(Of CRM_OpportunitiesVC).aCRM_Opportunities_Contact_Role_CreateMail.Active.SetItemValue("", True)

        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "CRM_Opportunities_OfferOutHeader_ListView" Then
            ' Undoes the enabling done in OnActivated, so the offer send-mail action does not stay
            ' visible after leaving this list.
            Frame.GetController(Of OffersOutPrintVC).aOfferOutSendMailDeatil.Active.SetItemValue("", False)

        End If

        If View.Id = "CRM_Opportunities_CRM_Opportunities_Contacts_Roles_ListView" Then
            Frame.GetController(Of CRM_OpportunitiesVC).aCRM_Opportunities_Contact_Role_CreateMail.Active.SetItemValue("", False)

        End If

    End Sub

    ''' <summary>
    ''' Builds a draft e-mail addressed to the opportunity's single contact. A missing contact, or
    ''' an e-mail address that is Nothing or empty, throws before any object is created. The catch
    ''' below shows the message in a MsgBox, so no draft is left behind.
    ''' </summary>
    Private Sub aCRM_Opportunities_CreateMail_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCRM_Opportunities_CreateMail.Execute

        Try
            Dim CRM_Opportunities As CRM_Opportunities = TryCast(e.CurrentObject, CRM_Opportunities)
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)


            If CRM_Opportunities.Contacts Is Nothing Then Throw New Exception("*Nincs kapcsolat ehhez az ügyfélhez!")
            If CRM_Opportunities.Contacts.Email Is Nothing Then Throw New UserFriendlyException("Nincs beállítva e-mail cím!")
            If CRM_Opportunities.Contacts.Email = "" Then Throw New UserFriendlyException("Nincs beállítva e-mail cím!")

            Dim EMail As OutlookEMail = os.CreateObject(Of OutlookEMail)()
            EMail.CRM_Leads = CRM_Opportunities.CRM_Leads

            EMail.CRM_Opportunities = CRM_Opportunities
            EMail.Recipients = CRM_Opportunities.Contacts.Email
            EMail.OwnerUser = CRM_Opportunities.UserCreated
            EMail.eCRMEstate_Leads = eCRMEstate_Leads.eCRM
            EMail.Subject = CRM_Opportunities.ShortName
            ' This handler calls Save before opening the detail view, unlike the contact-role
            ' handler, which leaves its new object unsaved.
            EMail.Save()
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "OutlookEMail_DetailView", False, EMail)

            View.Refresh()


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the e-mail linked to the first selected activity. One Oid is looked up as both an
    ''' outgoing and an incoming mail. The outgoing one wins if both exist. There is no Try here, so
    ''' the UserFriendlyException reaches the framework's own error handling.
    ''' </summary>
    Private Sub aCRM_Opportunities_ReadMail_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCRM_Opportunities_ReadMail.Execute

        Dim CRM_Leads_Activity As CRM_Leads_Activity = TryCast(e.SelectedObjects(0), CRM_Leads_Activity)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        If CRM_Leads_Activity IsNot Nothing Then
            If CRM_Leads_Activity.Email_Oid = "" Then Throw New UserFriendlyException("Nincs kapcsolódó e-mail üzenet!")
            Dim OutlookEMail As OutlookEMail = os.FindObject(Of OutlookEMail)(CriteriaOperator.Parse("Oid=?", CRM_Leads_Activity.Email_Oid))
            Dim OutlookEMailIn As OutlookEMailIn = os.FindObject(Of OutlookEMailIn)(CriteriaOperator.Parse("Oid=?", CRM_Leads_Activity.Email_Oid))
            If OutlookEMail Is Nothing AndAlso OutlookEMailIn Is Nothing Then Throw New UserFriendlyException("Nincs kapcsolódó e-mail üzenet!")
            If OutlookEMail IsNot Nothing Then
                e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "OutlookEMail_DetailView", False, OutlookEMail)
            Else
                e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "OutlookEMailIn_DetailView", False, OutlookEMailIn)
            End If
            View.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Writes one draft to all selected contact roles. First, every selected contact without an
    ''' e-mail address is collected. If any are found, the thrown message lists each of them as
    ''' first and last name on its own line, and nothing is created. For example, with two of three
    ''' selected contacts lacking an address, both names appear and the draft is not made.
    ''' </summary>
    Private Sub aCRM_Opportunities_Contact_Role_CreateMail_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCRM_Opportunities_Contact_Role_CreateMail.Execute
        Try
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim Contact As Contacts = (TryCast(View.SelectedObjects(0), CRM_Opportunities_Contacts_Roles)).Contacts
            ' The opportunity comes from the master object of the nested list's
            ' PropertyCollectionSource. OnActivated enables this action only in that nested
            ' contacts-roles list.
            Dim CRM_Opportunities As CRM_Opportunities = ((TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource)).MasterObject)
            Dim Err As New ArrayList
            For Each item As CRM_Opportunities_Contacts_Roles In View.SelectedObjects
                If String.IsNullOrEmpty(item.Contacts.Email) Then
                    Err.Add(item.Contacts)
                End If
            Next
            If Err.Count > 0 Then
                Dim strErr As String = "A következõ kapcsolatoknak nincs e-mail cím beállítva:" + vbNewLine
                For Each Con As Contacts In Err
                    strErr += Con.FirstName + " " + Con.LastName + vbNewLine
                Next
                strErr += "Kérem, ellenõrizze!"


                Throw New Exception(strErr)
            End If
            Dim EMail As OutlookEMail = os.CreateObject(Of OutlookEMail)()
            EMail.CRM_Leads = CRM_Opportunities.CRM_Leads
            EMail.CRM_Opportunities = CRM_Opportunities

            EMail.Recipients = ""
            ' Each address gets "; " appended, so two contacts give "first; second; " with a
            ' trailing separator.
            For Each item As CRM_Opportunities_Contacts_Roles In View.SelectedObjects
                EMail.Recipients += item.Contacts.Email + "; "
            Next
            EMail.OwnerUser = CRM_Opportunities.UserCreated
            EMail.eCRMEstate_Leads = eCRMEstate_Leads.eCRM
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "OutlookEMail_DetailView", False, EMail)
            View.Refresh()
        Catch ex As Exception
            ' Errors, including the list of contacts without addresses, are shown with critical
            ' style under a localized caption.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
End Class

' Drives the outgoing-offer screens. On each activation it switches its own actions, and the
' standard delete, link, clone, new and open controllers, on or off by view id, and it reverses
' those switches on deactivation. Its action handlers work on OfferOutHeader and OfferOutRows:
' finalizing and numbering an offer with a CRM follow-up and an e-mail notice, cloning, moving and
' deleting rows, bulk row edits, importing rows from several sources, building incoming orders and
' cost rows, and currency recalculation. Popup actions run in two steps:
' CustomizePopupWindowParams builds a helper object in a fresh object space, and Execute reads it
' back and writes into the view's object space. Bulk row edits and state changes act on
' _selection, which the SelectionChanged handler keeps filled while the matching list views are
' shown.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports System.ComponentModel
Imports System.Net.Mail

Partial Public Class OffersOutVC
  Inherits DevExpress.ExpressApp.ViewController
  ''' <summary>
  ''' Holds the objects from the last non-empty selection in the rows list or the header lists.
  ''' aOffersOut_ChangeRows_Execute treats the entries as OfferOutRows, and
  ''' aOfferOut_ChangeState_Execute treats them as OfferOutHeader, so each is only valid while its
  ''' own view is active.
  ''' </summary>
  Protected _selection As New ArrayList
  ''' <summary>
  ''' Set to True when the ChangeRows or ChangeState popup opens, and set back to False after the
  ''' Execute that commits it.
  ''' </summary>
  Protected _noselect As Boolean = False
  ''' <summary>
  ''' The designer part creates the actions. RegisterActions(components) then attaches them to this
  ''' controller, so it has to run after InitializeComponent.
  ''' </summary>
  Sub New()
    InitializeComponent()
    RegisterActions(components)
  End Sub
  ''' <summary>
  ''' Every activation starts by switching all of this controller's own actions off under the ""
  ''' key. The blocks below then switch on only those that belong to the current view id. Each block
  ''' writes under the same key, so a later write replaces an earlier one for that action.
  ''' </summary>
  Protected Overrides Sub OnActivated()
    MyBase.OnActivated()

    ' Resetting everything first means a view id that matches no block below shows none of the
    ' offer actions.
    Frame.GetController(Of OffersOutVC).aOffersOutFinalWidthVersion.Active.SetItemValue("", False)
    Frame.GetController(Of OffersOutVC).aOffersOut_ChangeRows.Active.SetItemValue("", False)
    Frame.GetController(Of OffersOutVC).aOffersOutFinal.Active.SetItemValue("", False)
    Frame.GetController(Of OffersOutVC).aTotable_OfferOut.Active.SetItemValue("", False)
    Frame.GetController(Of OffersOutVC).aTotableD_OfferOut.Active.SetItemValue("", False)
    Frame.GetController(Of OffersOutVC).aOrderOfferedRows.Active.SetItemValue("", False)
    Frame.GetController(Of OffersOutVC).aUp_OfferOut.Active.SetItemValue("", False)
    Frame.GetController(Of OffersOutVC).aDown_OfferOut.Active.SetItemValue("", False)
    Frame.GetController(Of OffersOutVC).aCloneOfferOut.Active.SetItemValue("", False)
    Frame.GetController(Of OffersOutVC).aCreateOrderIn_From_OfferOut.Active.SetItemValue("", False)
    Frame.GetController(Of OffersOutVC).aCloneOfferOut_CRM.Active.SetItemValue("", False)
    Frame.GetController(Of OffersOutVC).aImportRecipe.Active.SetItemValue("", False)
    Frame.GetController(Of OffersOutVC).aInsert_Discount_RowOther.Active.SetItemValue("", False)
    Frame.GetController(Of OffersOutVC).aInsertServicesToOfferOut.Active.SetItemValue("", False)
    Frame.GetController(Of OffersOutVC).aBackToRowEdit_OfferOut.Active.SetItemValue("", False)
    Frame.GetController(Of OffersOutVC).aOfferOut_ChangeState.Active.SetItemValue("", False)

    ' The cost-rows list is filled only by aGenerateOfferOutCost, so manual create, delete, link
    ' and clone are hidden here. OnDeactivated turns them back on.
    If View.Id = "OfferOutHeader_OfferOutCostRows_ListView" Then
      Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
      Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
      Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
    End If
    ' For the editable header list, this controller's own clone actions replace the standard clone
    ' controller.
    If View.Id = "OfferOutHeader_ListView_Editable" Then
      Frame.GetController(Of OffersOutVC).aCloneOfferOut.Active.SetItemValue("", True)
      Frame.GetController(Of OffersOutVC).aCloneOfferOut_CRM.Active.SetItemValue("", True)

      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
    End If
    ' The CRM opportunity list matches both this block and the one at the CRM-only check below.
    ' The handler registered here keeps _selection current for aOfferOut_ChangeState_Execute. It
    ' is removed again in OnDeactivated so that handlers do not pile up across activations.
    If View.Id = "OfferOutHeader_ListView_NotEditable" Or View.Id = "CRM_Opportunities_OfferOutHeader_ListView" Then

      Frame.GetController(Of OffersOutVC).aCloneOfferOut.Active.SetItemValue("", True)
      Frame.GetController(Of OffersOutVC).aCreateOrderIn_From_OfferOut.Active.SetItemValue("", True)
      Frame.GetController(Of OffersOutVC).aCloneOfferOut_CRM.Active.SetItemValue("", True)

      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)

      Frame.GetController(Of OffersOutVC).aOfferOut_ChangeState.Active.SetItemValue("", True)
      AddHandler View.SelectionChanged, AddressOf OfferOutHeader_OfferOutRows_ListView_SelectionChanged
      End If
    ' The rows list gets the bulk-edit action, and the same selection handler feeds _selection,
    ' which aOffersOut_ChangeRows_Execute loops over.
    If View.Id = "OfferOutHeader_OfferOutRows_ListView" Then
      Frame.GetController(Of OffersOutVC).aOffersOut_ChangeRows.Active.SetItemValue("", True)
      AddHandler View.SelectionChanged, AddressOf OfferOutHeader_OfferOutRows_ListView_SelectionChanged
    End If
    If View.Id = "CRM_Opportunities_OfferOutHeader_ListView" Then
      Frame.GetController(Of OffersOutVC).aCloneOfferOut.Active.SetItemValue("", True)
      Frame.GetController(Of OffersOutVC).aCloneOfferOut_CRM.Active.SetItemValue("", True)
    End If

    ' On the rows list, RowIndex is maintained through the up and down actions, the recipe import
    ' and the service insert. Creating, deleting, linking and cloning rows through the standard
    ' controllers is therefore switched off.
    If View.Id = "OfferOutHeader_OfferOutRows_ListView" Then
      Frame.GetController(Of OffersOutVC).aUp_OfferOut.Active.SetItemValue("", True)
      Frame.GetController(Of OffersOutVC).aDown_OfferOut.Active.SetItemValue("", True)

      Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
      Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
      Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
      Frame.GetController(Of OffersOutVC).aImportRecipe.Active.SetItemValue("", True)
      Frame.GetController(Of OffersOutVC).aInsertServicesToOfferOut.Active.SetItemValue("", True)

    End If

    ' The pattern holds no wildcard characters, so Like matches only this one view id, just as =
    ' would.
    If View.Id Like "OrderInHeaderFromOfferOutRowsHeader_OrderInHeaderFromOfferOutRowsRows_ListView" Then
      Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
      Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
      Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
      Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
    End If
    If View.Id = "ProductFinderVariable_ProductSelectOriginal_ListView" Then
      Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
      Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
      Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
      Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
    End If
    If View.Id = "ProductFinderVariable_ProductSelectVariables_ListView" Then
      Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
      Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
      Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
      Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
    End If
    ' The support list is a read-only view for customers, so the reopen-for-editing action is
    ' hidden there. The customer filter for the same view is applied further down.
    If View.Id = "OfferOutHeader_ListView_Support" Then
      Frame.GetController(Of OffersOutVC).aBackToEditOfferOut.Active.SetItemValue("", False)


    End If
    If View.Id = "OfferOutHeader_OfferInHeader_ListView" Then
      Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
      Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
      Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
    End If

    ' The detail view decides its actions from the header's IsEditable flag. A finalized offer
    ' hides both finalize actions. An editable one gets finalize, row add, row delete, discount
    ' insert and row reload, and it keeps aOffersOutFinalWidthVersion active from the line below.
    If View.Id = "OfferOutHeader_DetailView" Then
      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
      Frame.GetController(Of OffersOutVC).aOffersOutFinalWidthVersion.Active.SetItemValue("", True)


      Dim rr As OfferOutHeader
      ' A detail view has one object, so SelectedObjects(0) is the displayed header. TryCast
      ' yields Nothing for any other type, and then no extra action is enabled.
      rr = TryCast(View.SelectedObjects(0), OfferOutHeader)
      If Not rr Is Nothing Then
        If rr.IsEditable = False Then
          Frame.GetController(Of OffersOutVC).aOffersOutFinal.Active.SetItemValue("", False)
          Frame.GetController(Of OffersOutVC).aOffersOutFinalWidthVersion.Active.SetItemValue("", False)


        Else

          Frame.GetController(Of OffersOutVC).aOffersOutFinal.Active.SetItemValue("", True)

          Frame.GetController(Of OffersOutVC).aTotable_OfferOut.Active.SetItemValue("", True)
          Frame.GetController(Of OffersOutVC).aTotableD_OfferOut.Active.SetItemValue("", True)
          Frame.GetController(Of OffersOutVC).aInsert_Discount_RowOther.Active.SetItemValue("", True)
          Frame.GetController(Of OffersOutVC).aBackToRowEdit_OfferOut.Active.SetItemValue("", True)


        End If
      End If
  End If
    ' For the two popup detail views, validation is hooked onto the dialog's accept.
    ' AcceptAction_Executing runs before the matching popup Execute handler.
    If View.Id = "OrderInHeaderFromOfferOutRowsHeader_DetailView" Or View.Id = "OffersOutCloneForCRM_DetailView" Then
      AddHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf AcceptAction_Executing
    End If
    If View.Id = "ProductFinderVariable_DetailView" Then
      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
    End If
    ' The support list is limited to the customer of the Contacts record linked to the current
    ' user. The criterion is stored under the fixed key "ByCustomers", so each activation replaces
    ' it instead of adding another.
    If View.Id = "OfferOutHeader_ListView_Support" Then
      '''''''''''list view
      Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
      ' os.GetObject brings the security user into this object space so the criterion compares
      ' objects from the same session.
      Dim its As Contacts = os.FindObject(Of Contacts)(CriteriaOperator.Parse("User = ?", os.GetObject(SecuritySystem.CurrentUser)))
      If Not its Is Nothing Then
        If Not its.Customers Is Nothing Then
          TryCast(View, ListView).CollectionSource.Criteria("ByCustomers") = CriteriaOperator.Parse("Customers = ?", its.Customers)
        Else
          ' "1=2" is always false, so a user whose contact has no customer sees an empty list
          ' instead of every offer.
          TryCast(View, ListView).CollectionSource.Criteria("ByCustomers") = CriteriaOperator.Parse("1=2")
        End If
      Else
        ' A user with no linked Contacts record also gets the always-false criterion and an empty
        ' list.
        TryCast(View, ListView).CollectionSource.Criteria("ByCustomers") = CriteriaOperator.Parse("1=2")
      End If
    End If
    If View.Id = "OfferInHeader_ListView_OfferOutHeaderInHeader" Then
      Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
      Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
      Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
    End If
  End Sub

  ''' <summary>
  ''' Mirrors OnActivated view by view: the standard controllers switched off there are switched
  ''' back on under the same "" key, and the selection and dialog handlers added there are removed.
  ''' </summary>
  Protected Overrides Sub OnDeactivated()
    MyBase.OnDeactivated()

    If View.Id = "OfferOutHeader_OfferOutCostRows_ListView" Then
      Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
      Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
      Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
    End If
    If View.Id = "OfferOutHeader_OfferOutRows_ListView" Then
      Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
      Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
      Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
    End If

    If View.Id = "OfferOutHeader_ListView_Editable" Then
        Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
      End If

    If View.Id = "OfferOutHeader_ListView_NotEditable" Or View.Id = "CRM_Opportunities_OfferOutHeader_ListView" Then
      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
      ' The state-change action is hidden again, and the handler is detached so the next
      ' activation of this view does not attach a second copy.
      Frame.GetController(Of OffersOutVC).aOfferOut_ChangeState.Active.SetItemValue("", False)
      RemoveHandler View.SelectionChanged, AddressOf OfferOutHeader_OfferOutRows_ListView_SelectionChanged
    End If
    If View.Id = "OfferOutHeader_OfferOutRows_ListView" Then
      Frame.GetController(Of OffersOutVC).aOffersOut_ChangeRows.Active.SetItemValue("", False)
      Frame.GetController(Of OffersOutVC).aImportRecipe.Active.SetItemValue("", False)
      RemoveHandler View.SelectionChanged, AddressOf OfferOutHeader_OfferOutRows_ListView_SelectionChanged
    End If
    If View.Id Like "OrderInHeaderFromOfferOutRowsHeader_OrderInHeaderFromOfferOutRowsRows_ListView" Then
      Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
      Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
      Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
      Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
    End If
    If View.Id = "ProductFinderVariable_ProductSelectOriginal_ListView" Then
      Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
      Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
      Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
      Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
    End If
    If View.Id = "ProductFinderVariable_ProductSelectVariables_ListView" Then
      Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
      Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
      Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
      Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
    End If
    If View.Id = "OfferOutHeader_ListView_Support" Then
      Frame.GetController(Of OffersOutVC).aBackToEditOfferOut.Active.SetItemValue("", True)
    End If
    If View.Id = "OfferOutHeader_OfferInHeader_ListView" Then
      Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
      Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
      Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
    End If
    ' The four writes switch off the finalize and row-editing actions. Of the two writes to
    ' aOffersOutFinalWidthVersion, the later True replaces the earlier False, so that action stays
    ' active after the detail view closes.
    If View.Id = "OfferOutHeader_DetailView" Then
      Frame.GetController(Of OffersOutVC).aOffersOutFinal.Active.SetItemValue("", False)
      Frame.GetController(Of OffersOutVC).aOffersOutFinalWidthVersion.Active.SetItemValue("", False)

      Frame.GetController(Of OffersOutVC).aTotable_OfferOut.Active.SetItemValue("", False)
      Frame.GetController(Of OffersOutVC).aTotableD_OfferOut.Active.SetItemValue("", False)
      Frame.GetController(Of OffersOutVC).aBackToRowEdit_OfferOut.Active.SetItemValue("", False)

      Frame.GetController(Of OffersOutVC).aOffersOutFinalWidthVersion.Active.SetItemValue("", True)
      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)

    End If
    If View.Id = "OrderInHeaderFromOfferOutRowsHeader_DetailView" Or View.Id = "OffersOutCloneForCRM_DetailView" Then
      ' Detaches the validation hook added in OnActivated, so the dialog controller does not
      ' validate later, unrelated popups.
      RemoveHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf AcceptAction_Executing
    End If
    If View.Id = "OfferInHeader_ListView_OfferOutHeaderInHeader" Then
      Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
      Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
      Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
      Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
    End If
  End Sub
  ''' <summary>
  ''' Runs the Save-context rules over the popup's selected objects. A broken rule makes ValidateAll
  ''' raise a validation exception, so the accept never reaches the popup's Execute handler with
  ''' invalid data.
  ''' </summary>
  Private Sub AcceptAction_Executing(sender As Object, e As CancelEventArgs)
    Validator.RuleSet.ValidateAll(View.ObjectSpace, View.SelectedObjects, DefaultContexts.Save)
  End Sub
  ''' <summary>
  ''' Used for both the rows list and the header lists. The names mention rows, but the handler only
  ''' copies whatever objects are selected.
  ''' </summary>
  Private Sub OfferOutHeader_OfferOutRows_ListView_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    If View Is Nothing Then
      Return
    End If
    ' An empty selection leaves _selection as it was. Clearing the grid selection therefore does
    ' not clear the objects that a following bulk action will change.
    If View.SelectedObjects.Count > 0

      ' The list is rebuilt from scratch on each change, so it never keeps objects that are no
      ' longer selected.
      _selection.Clear()
      For Each obj In View.SelectedObjects
        _selection.Add(obj)
      Next
    End If
  End Sub
  ''' <summary>
  ''' Finalizes the displayed offer. It recalculates, numbers and locks the header, then completes
  ''' the open CRM follow-up tasks and creates a new one, then tries to send the e-mail notices, and
  ''' finally commits and closes the view. The e-mail step has its own Try block that only logs
  ''' failures, so a mail problem never stops the commit.
  ''' </summary>
  Private Sub aOffersOutFinal_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aOffersOutFinal.Execute
    Dim os As XPObjectSpace = View.ObjectSpace
    Dim offerout As OfferOutHeader = TryCast(e.SelectedObjects(0), OfferOutHeader)

    ' An offer with no rows is refused before anything is changed, through the exception in the
    ' Else branch.
    If offerout.OfferOutRows.Count > 0 Then
      ''''recalculate
      offerout.RecalculateOfferOut(offerout, os)

      ' A number is drawn only when none is set yet. A reopened offer that is finalized again
      ' keeps its earlier number.
      If offerout.DocumentNumber = "" Then
        offerout.DocumentNumber = offerout.OfferOutParameters.NumberGenerator.GetNewNumber(offerout.OfferOutParameters.NumberGenerator, "", "")
      End If
      offerout.IsEditable = False

      offerout.Save()

      ''''''crm lépés azzal hogy ajánlatot adtunk ki'''''

      If Not offerout.CRM_Opportunities Is Nothing Then
        Dim la As CRM_Leads_Activity
        Dim lat As CRM_Leads_Activity_Task

        ' Finds earlier follow-up activities with this fixed subject for the same lead and
        ' opportunity. The collection is enumerated before the new activity below is created, so
        ' only older activities get their tasks completed.
        Dim ll As XPCollection(Of CRM_Leads_Activity) = New XPCollection(Of CRM_Leads_Activity)(os.Session, CriteriaOperator.Parse("Subject='Érdeklődés a kiadott ajánlatról' and CRM_Leads=? and CRM_Opportunities=?", offerout.CRM_Opportunities.CRM_Leads, offerout.CRM_Opportunities))
        For Each la In ll
          For Each lat In la.CRM_Leads_Activity_Task
            lat.Status = DevExpress.Persistent.Base.General.TaskStatus.Completed
            lat.Results = "Új ajánlat kiadva"
          Next
        Next

        la = os.CreateObject(Of CRM_Leads_Activity)
        la.CRM_Leads = offerout.CRM_Opportunities.CRM_Leads
        la.CRM_Opportunities = offerout.CRM_Opportunities
        la.EventType = eEventType.eAlert

        la.HRPerson = offerout.CRM_Opportunities.HRPerson

        ' The follow-up is dated from the database server's time, not the client clock. For a
        ' server time of day D 10:00, StartOn is D+3 10:00, EndOn is D+3 11:00, and the task below
        ' is due at D+3 10:00.
        la.StartOn = DateAdd(DateInterval.Day, 3, GeneralFunction.GetSQLTime(os.Session))
        la.EndOn = DateAdd(DateInterval.Hour, 1, la.StartOn)
        la.Subject = "Érdeklődés a kiadott ajánlatról"


        lat = os.CreateObject(Of CRM_Leads_Activity_Task)
        lat.CRM_Leads_Activity = la
        lat.HRPerson = offerout.CRM_Opportunities.HRPerson

        lat.DueDate = DateAdd(DateInterval.Day, 3, GeneralFunction.GetSQLTime(os.Session))
        lat.Status = DevExpress.Persistent.Base.General.TaskStatus.NotStarted

        lat.Subject = "Érdeklődés a kiadott ajánlatról"
        lat.Description = "-"

        ' The reminder period comes from the offer's parameters. The new activity and task are
        ' only saved by the os.CommitChanges after the mail block.
        lat.AlertPeriod = offerout.OfferOutParameters.AlertPeriod

      End If


      ''''''''WEBALKALMAZÁS E-MAIL KÜLDÉS HTML KÜLDÉS''''''''''''''''

      Try
        ' The mail settings are read through a separate object space. "1=1" matches every row, so
        ' the first WebParameters record found is used.
        Dim parametersSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim wp As WebParameters = parametersSpace.FindObject(Of WebParameters)(CriteriaOperator.Parse("1=1"))


        ' Each missing setting raises an exception with a leading "*". Inside this Try block, that
        ' exception is only logged to ErrorLog and no mail is sent.
        If wp Is Nothing Then
          Throw New Exception("*Nincsnek e-mail paraméterek beállítva!")
        End If

        If wp.SMTPHost Is Nothing Then
          Throw New Exception("*Nincs SMTP server beállítva!")
        End If

        If wp.SMTPUserName = "" Then
          Throw New Exception("*Nincs felhasználói név beállítva!")
        End If

        If wp.SMTPPort = 0 Then
          Throw New Exception("*Nincs SMTP port beállítva!")
        End If


        Using msg As MailMessage = New MailMessage()
        Using smtp As SmtpClient = New SmtpClient(wp.SMTPHost)

        msg.From = New MailAddress(wp.Email_SupportAdmin)
      ' The contact's e-mail is preferred, and the customer's e-mail is the fallback. Without
      ' either, the exception skips both sends and is logged.
      If Not String.IsNullOrEmpty(offerout.Contact.Email) Then
        msg.To.Add(offerout.Contact.Email)
      ElseIf Not String.IsNullOrEmpty(offerout.Customers.Email) Then
        msg.To.Add(offerout.Customers.Email)
      Else
        Throw New Exception("*Nincs email cím beállítva!")
      End If

      msg.Subject = "Új ajánlat érkezett"
        msg.IsBodyHtml = True
      msg.Body = String.Format("{0} számmal új ajánlat készült az Ön(ök) részére.", offerout.DocumentNumber)

      smtp.Port = wp.SMTPPort
        smtp.Credentials = New System.Net.NetworkCredential(wp.SMTPUserName, wp.SMTPPassword)

        smtp.EnableSsl = wp.EnableSsl

        smtp.Send(msg)
      ' The same MailMessage is reused for the creator's copy. Clearing To first ensures the
      ' customer does not receive the internal text as a second message.
      If Not offerout.UserCreated Is Nothing Then
        If Not String.IsNullOrEmpty(offerout.UserCreated.Email) Then

          msg.To.Clear()
          msg.To.Add(offerout.UserCreated.Email)
          msg.Body = String.Format("Ön {0} számmal új ajánlatot véglegesített a(z) {1} ügyfél részére {2} kapcsolattartónak.", offerout.DocumentNumber, offerout.Customers.FullName, offerout.Contact.FullName)
          smtp.Send(msg)
        End If
      End If
        End Using
        End Using
      Catch ex As Exception
          ' A StackFrame created with no arguments describes the current method, so SubName
          ' records this handler's name. The log goes through its own UnitOfWork on the same data
          ' layer and is committed at once, separately from os.
          Dim st As New StackFrame()
          Dim uow As New UnitOfWork(os.Session.DataLayer)
          Dim logEntry As New ErrorLog(uow)
          logEntry.Description = ex.Message
          logEntry.SubName = st.GetMethod.Name
          uow.CommitTransaction()
      End Try

      ' Reached whether or not the e-mail succeeded. It stores the number, the lock and the CRM
      ' changes together, then closes the detail view.
      os.CommitChanges()
      View.Close()
      Else
        Throw New Exception("*Nincs egy sora sem a kimenő ajánlatnak, így nem lehet véglegesíteni!")
      End If
    End Sub
  ''' <summary>
  ''' Adds one row from the header's row_ entry fields. A new OfferOutRows is attached to the
  ''' header, row.AddRows(header) receives the header, the change is committed, and the entry fields
  ''' are then blanked for the next row.
  ''' </summary>
  Private Sub aTotable_OfferOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aTotable_OfferOut.Execute
    Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim header As OfferOutHeader = CType(e.SelectedObjects(0), OfferOutHeader)


    Dim row As New OfferOutRows(os.Session)
    row.OfferOutHeader = header

    ' If the product editor exists, focus is moved to its control through a late-bound Focus call,
    ' so the next row can be typed straight away.
    Dim vi As ViewItem = TryCast(View, DetailView).FindItem("row_Products")
    If Not vi Is Nothing Then
      Dim control As Object = vi.Control
      control.Focus()
    End If

    row.AddRows(header)
    os.CommitChanges()

    ' The entry fields are reset to Nothing, "" and 0 after the commit. These resets stay pending
    ' in the object space until the next commit.
    header.row_Installation = Nothing
    header.row_Products = Nothing
    header.row_ShortName = ""
    header.row_QTT = 0
    header.row_ListPriceHUF = 0
    header.row_ListPriceDEV = 0
    header.row_DiscountPercent = 0

    View.Refresh()

  End Sub
  ''' <summary>
  ''' Deletes the rows selected in the nested OfferOutRows list and closes the gaps in RowIndex.
  ''' </summary>
  Private Sub aTotableD_OfferOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aTotableD_OfferOut.Execute
    Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim header As OfferOutHeader = TryCast(e.SelectedObjects(0), OfferOutHeader)

    Dim insts As New ArrayList

    Dim ds As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("OfferOutRows"), ListPropertyEditor)

    ' For each deleted row, every row with a higher index moves up by one. The deleted row's
    ' current index is read each time, so earlier shifts are taken into account. For rows 0 to 4
    ' with 1 and 3 selected, the survivors become 0, 1 and 2 in either selection order.
    For Each row As OfferOutRows In ds.ListView.SelectedObjects()
      Dim objdelind As OfferOutRows = row
      For Each a In header.OfferOutRows
        If a.RowIndex > objdelind.RowIndex Then a.RowIndex -= 1
      Next
    Next

    ' The selection is copied into an ArrayList first, and then the whole list is deleted in one
    ' call and committed.
    For Each row As OfferOutRows In ds.ListView.SelectedObjects()
      insts.Add(row)
    Next
    os.Delete(insts)
    os.CommitChanges()

    View.Refresh()
  End Sub

  Private Sub aOrderOfferedRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aOrderOfferedRows.Execute

  End Sub
  ''' <summary>
  ''' Swaps the first selected row with the row whose RowIndex is one lower. With x at 3 and y at 2,
  ''' x becomes 2 and y becomes 3. A row already at 0 is left alone. If no row holds the lower
  ''' index, only x is saved, and it is unchanged.
  ''' </summary>
  Private Sub aUp_OfferOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aUp_OfferOut.Execute
    Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim header As OfferOutHeader = TryCast(View.SelectedObjects(0), OfferOutRows).OfferOutHeader
    Dim x As OfferOutRows
    Dim y As OfferOutRows


    Try
      x = TryCast(View.SelectedObjects(0), OfferOutRows)
    Catch
      Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
    End Try

    If x.RowIndex > 0 Then

      For Each row In header.OfferOutRows
        If row.RowIndex = x.RowIndex - 1 Then
          y = row
          Exit For
        End If
      Next

      If Not y Is Nothing Then
        x.RowIndex -= 1
        y.RowIndex += 1
      End If

      If Not y Is Nothing Then y.Save()
      x.Save()
      os.CommitChanges()

      View.Refresh()
    End If
  End Sub

  ''' <summary>
  ''' Like aUp_OfferOut_Execute, but toward the end of the list. The header comes from
  ''' CurrentObject. The last allowed start index is Count - 1, so with 5 rows a row at 4 stays put,
  ''' and a row at 2 swaps with the row at 3.
  ''' </summary>
  Private Sub aDown_OfferOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aDown_OfferOut.Execute
    Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim header As OfferOutHeader = TryCast(View.CurrentObject, OfferOutRows).OfferOutHeader
    Dim x As OfferOutRows
    Dim y As OfferOutRows
    Try
      x = TryCast(View.SelectedObjects(0), OfferOutRows)
    Catch
      Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
    End Try

    If x.RowIndex < header.OfferOutRows.Count - 1 Then

      For Each row In header.OfferOutRows
        If row.RowIndex = x.RowIndex + 1 Then
          y = row
          Exit For
        End If
      Next


      If Not y Is Nothing Then
        x.RowIndex += 1
        y.RowIndex -= 1
      End If

      If Not y Is Nothing Then y.Save()
      x.Save()


      os.CommitChanges()

      View.Refresh()
    End If


  End Sub
  ''' <summary>
  ''' Copies the selected header and all of its rows into a new offer that opens in its own object
  ''' space. The copy is editable and not cancelled. Its number is built from the source number plus
  ''' " -&gt; " and a count of the numbers that share the same base.
  ''' </summary>
  Private Sub aCloneOfferOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCloneOfferOut.Execute
    Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
    Dim offerout As OfferOutHeader = os.GetObject(TryCast(e.SelectedObjects(0), OfferOutHeader))
    Dim offeroutclone As OfferOutHeader = os.CreateObject(Of OfferOutHeader)
    Dim row As OfferOutRows
    Dim baseNumber As String

    ' Removes a " -> n" suffix to get the base number. InStr is 1-based, so InStr(...) - 2 is the
    ' 0-based position of the space before "->". For "A100 -> 2", InStr gives 6, Remove(4, 5)
    ' drops " -> 2", and the base is "A100".
    If Not String.IsNullOrEmpty(offerout.DocumentNumber) AndAlso offerout.DocumentNumber.Contains(" -> ") Then

      baseNumber = offerout.DocumentNumber.Remove(InStr(offerout.DocumentNumber, "->") - 2, offerout.DocumentNumber.Length - InStr(offerout.DocumentNumber, "->") + 2)

    Else
      baseNumber = offerout.DocumentNumber
    End If

    ' Counts every header whose number starts with the base, including the source itself and
    ' earlier clones.
    Dim offeroutnumbers As XPCollection(Of OfferOutHeader) = New XPCollection(Of OfferOutHeader)(os.Session, CriteriaOperator.Parse("DocumentNumber like ?", baseNumber + "%"))

    offeroutclone.Contact = offerout.Contact
    offeroutclone.CRM_Opportunities = offerout.CRM_Opportunities
    offeroutclone.CurrencyName = offerout.CurrencyName
    offeroutclone.Customers = offerout.Customers
    offeroutclone.CustomersFrom = offerout.CustomersFrom
    offeroutclone.DateCreated = offerout.DateCreated
    offeroutclone.DateExecution = offerout.DateExecution
    offeroutclone.DatePayment = offerout.DatePayment
    offeroutclone.Description = offerout.Description
    offeroutclone.DateDue = offerout.DateDue
    offeroutclone.ObjectCreated = offerout.ObjectCreated
    offeroutclone.OfferLOSTReason = offerout.OfferLOSTReason
    offeroutclone.OfferLOSTReasonDescription = offerout.OfferLOSTReasonDescription
    offeroutclone.OfferOutParameters = offerout.OfferOutParameters
    offeroutclone.OfferOutState = offerout.OfferOutState
    offeroutclone.PaymentOption = offerout.PaymentOption
    offeroutclone.QualityOption = offerout.QualityOption
    offeroutclone.ShipmentOption = offerout.ShipmentOption

    ' With only the source matching, the clone gets source number + " -> 1". Otherwise it gets
    ' base + " -> " + count. For example, with "A100" and "A100 -> 1" present, the count is 2 and
    ' the clone becomes "A100 -> 2". An empty base gives the clone no number.
    If baseNumber <> "" AndAlso offeroutnumbers.Count > 0 Then
      If offeroutnumbers.Count = 1 Then
        offeroutclone.DocumentNumber = offerout.DocumentNumber + " -> " + offeroutnumbers.Count.ToString
      Else
        offeroutclone.DocumentNumber = baseNumber + " -> " + offeroutnumbers.Count.ToString
      End If

    End If


    offeroutclone.IsEditable = True
    offeroutclone.IsStorno = False


    offeroutclone.DocumentBody = offerout.DocumentBody
    offeroutclone.ExcelFile = offerout.ExcelFile
    offeroutclone.ExcelProperty = offerout.ExcelProperty
    offeroutclone.OtherCostPercent = offerout.OtherCostPercent

    offeroutclone.Save()

    ' Each row is copied field by field, including RowIndex, so the clone keeps the source's row
    ' order. The copied references come from the same object space because offerout was loaded
    ' there.
    For Each row In offerout.OfferOutRows
      Dim oir As OfferOutRows = os.CreateObject(Of OfferOutRows)
      oir.OfferOutHeader = offeroutclone
      oir.CustomsTariffs = row.CustomsTariffs
      oir.Description = row.Description
      oir.DescriptionPrivate = row.DescriptionPrivate
      oir.DiscountPercent = row.DiscountPercent
      oir.Installation = row.Installation
      oir.ListPriceDEV = row.ListPriceDEV
      oir.ListPriceHUF = row.ListPriceHUF
      oir.FinalPriceDEV = row.FinalPriceDEV
      oir.FinalPriceHUF = row.FinalPriceHUF
      oir.Product = row.Product
      oir.QTT = row.QTT
      oir.QualityOption = row.QualityOption
      oir.RowIndex = row.RowIndex
      oir.RowType = row.RowType
      oir.ShortName = row.ShortName
      oir.VAT = row.VAT
      oir.RowGroup1 = row.RowGroup1
      oir.RowGroup2 = row.RowGroup2
      oir.CanChangeProperty = row.CanChangeProperty
      oir.DiscountPriceDEV = row.DiscountPriceDEV
      oir.DiscountPriceHUF = row.DiscountPriceHUF
      oir.OfferInRows = row.OfferInRows
      oir.Recipe = row.Recipe
      oir.SumPriceDEV = row.SumPriceDEV
      oir.SumPriceHUF = row.SumPriceHUF
      oir.Units = row.Units
      oir.Save()
    Next

    os.CommitChanges()
    ' The clone is committed before it is shown, so the new detail view opens an already saved
    ' offer.
    e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, offeroutclone)
  End Sub


  ''' <summary>
  ''' Prepares the incoming-order popup. In a fresh object space it creates one helper header, plus
  ''' one helper row per offer row that points to that row. QTT_Process defaults to the full offered
  ''' quantity, and the user can lower it in the popup.
  ''' </summary>
  Private Sub aCreateOrderIn_From_OfferOut_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateOrderIn_From_OfferOut.CustomizePopupWindowParams
    Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
    Dim osoi As OrderInHeaderFromOfferOutRowsHeader = os.CreateObject(Of OrderInHeaderFromOfferOutRowsHeader)
    Dim osoi2 As OrderInHeaderFromOfferOutRowsRows
    Dim offerout As OfferOutHeader = TryCast(View.SelectedObjects(0), OfferOutHeader)
    osoi.CustomersFrom = os.GetObject(offerout.CustomersFrom)
    osoi.CurrencyName = os.GetObject(offerout.CurrencyName)

    For Each row As OfferOutRows In offerout.OfferOutRows
      osoi2 = os.CreateObject(Of OrderInHeaderFromOfferOutRowsRows)
      osoi2.OrderInHeaderFromOfferOutRowsHeader = osoi
      osoi2.OfferOutRows = os.GetObject(row)
      osoi2.QTT_Process = row.QTT
    Next
    e.View = Application.CreateDetailView(os, "OrderInHeaderFromOfferOutRowsHeader_DetailView", False, osoi)

  End Sub

  ''' <summary>
  ''' Creates an OrderInHeader from the offer and the popup. Only the helper rows selected in the
  ''' popup's nested list become order rows, and each one's quantity is checked against its offer
  ''' row. The rows are committed, numbered from 1 by RowIndex order, and committed again.
  ''' </summary>
  Private Sub aCreateOrderIn_From_OfferOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateOrderIn_From_OfferOut.Execute

    Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

    Dim offerout As OfferOutHeader = os.GetObject(TryCast(e.SelectedObjects(0), OfferOutHeader))
    Dim osoi As OrderInHeaderFromOfferOutRowsHeader = os.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), OrderInHeaderFromOfferOutRowsHeader))

    Dim ds As ListPropertyEditor = CType(TryCast(e.PopupWindow.View, DetailView).FindItem("OrderInHeaderFromOfferOutRowsRows"), ListPropertyEditor)

    Dim osoi2 As OrderInRows
    Dim osoi2_other As OrderInRowsOther
    Dim offeroutrawrow As OfferOutRows
    Dim qttprocess As Double = 0

    Dim orderin As OrderInHeader = os.CreateObject(Of OrderInHeader)
    With orderin
      .Contacts = offerout.Contact
      .CRM_Opportunities = offerout.CRM_Opportunities
      .Customers = offerout.Customers
      .CustomersFrom = offerout.CustomersFrom
      ' Both creation dates come from the database server's time, not from the offer.
      .DateCreated = GeneralFunction.GetSQLTime(os.Session)
      .DateExecution = offerout.DateExecution
      .ObjectCreated = GeneralFunction.GetSQLTime(os.Session)
      ' The order parameters the user picked in the popup are moved into the view's object space.
      .OrderInParameters = os.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), OrderInHeaderFromOfferOutRowsHeader).OrderInParameters)
      .ShipmentOption = offerout.ShipmentOption
      .PaymentOption = offerout.PaymentOption
      .OfferOutHeader = offerout
    End With

    For x = 0 To ds.ListView.SelectedObjects.Count - 1
      offeroutrawrow = os.GetObject(TryCast(ds.ListView.SelectedObjects(x), OrderInHeaderFromOfferOutRowsRows).OfferOutRows)
      qttprocess = TryCast(ds.ListView.SelectedObjects(x), OrderInHeaderFromOfferOutRowsRows).QTT_Process

      ' Product rows become OrderInRows and other rows become OrderInRowsOther. A row of any other
      ' RowType is skipped.
      If offeroutrawrow.RowType = eRowType.IsProduct Then
        osoi2 = os.CreateObject(Of OrderInRows)
        With osoi2
          .OrderInHeader = orderin
          .Products = offeroutrawrow.Product
          .ListPriceDEV = offeroutrawrow.ListPriceDEV
          .ListPriceHUF = offeroutrawrow.ListPriceHUF
          .RowGroup1 = offeroutrawrow.RowGroup1
          .RowGroup2 = offeroutrawrow.RowGroup2
          .Description = offeroutrawrow.Description
          .DescriptionPrivate = offeroutrawrow.DescriptionPrivate
          .OfferOutRows = offeroutrawrow
          .VAT = offeroutrawrow.VAT

          ' The quantity must satisfy 0 < q ≤ offered QTT. With 10 offered, 10 and 4 pass, while 0
          ' and 12 raise the exception. The throw comes before any commit, so the objects created
          ' so far remain pending in the view's object space.
          If (qttprocess <= offeroutrawrow.QTT And qttprocess > 0) Then
            .QTT = qttprocess
          Else
            Throw New Exception("*Az egyik megadott mennyiségi szándék értéke nagyobb mint az eredeti mennyiség, vagy kevesebb mint 0!")
          End If
          .DiscountPriceDEV = offeroutrawrow.DiscountPriceDEV
          .DiscountPriceHUF = offeroutrawrow.DiscountPriceHUF
          .RowIndex = orderin.OrderInRows.Count
        End With
      End If

      If offeroutrawrow.RowType = eRowType.IsOther Then
        osoi2_other = os.CreateObject(Of OrderInRowsOther)
        With osoi2_other
          .OrderInHeader = orderin
          .OfferOutRows = offeroutrawrow
          .Description = offeroutrawrow.Description

          If (qttprocess <= offeroutrawrow.QTT And qttprocess > 0) Then
            .QTT = qttprocess
          Else
            Throw New Exception("*Az egyik megadott mennyiségi szándék értéke nagyobb mint az eredeti mennyiség, vagy kevesebb mint 0!")
          End If

          .ShortName = offeroutrawrow.ShortName
          .Units = offeroutrawrow.Units

          .VAT = offeroutrawrow.VAT
          .Description = offeroutrawrow.Description

          .DiscountPriceDEV = offeroutrawrow.DiscountPriceDEV
          .DiscountPriceHUF = offeroutrawrow.DiscountPriceHUF
          .ListPriceDEV = offeroutrawrow.ListPriceDEV
          .ListPriceHUF = offeroutrawrow.ListPriceHUF


          .QualityOption = offeroutrawrow.QualityOption

          .RowGroup1 = offeroutrawrow.RowGroup1
          .RowGroup2 = offeroutrawrow.RowGroup2
          ' Other rows take the offer row's RowIndex as a provisional value. Both kinds are
          ' renumbered after the first commit.
          .RowIndex = offeroutrawrow.RowIndex

          .OfferOutRows = offeroutrawrow

        End With
      End If
    Next

    ' The first commit stores the new order rows, so the criteria-based XPCollections below, which
    ' query by the order's Oid, find them.
    os.CommitChanges()
    Dim sorting As SortingCollection = New SortingCollection()
    sorting.Add(New SortProperty("RowIndex", SortingDirection.Ascending))

    Dim orderinrows As XPCollection(Of OrderInRows) = New XPCollection(Of OrderInRows)(os.Session, CriteriaOperator.Parse("OrderInHeader.Oid=?", orderin.Oid))
    orderinrows.Sorting = sorting
    Dim orderinrowsother As XPCollection(Of OrderInRowsOther) = New XPCollection(Of OrderInRowsOther)(os.Session, CriteriaOperator.Parse("OrderInHeader.Oid=?", orderin.Oid))
    orderinrowsother.Sorting = sorting

    ' Product rows and other rows are numbered separately, each from 1 in ascending order of their
    ' provisional RowIndex. For example, provisional values 5, 2 and 9 become 2, 1 and 3.
    Dim li As Long = 1
    For Each orderinrow In orderinrows
      orderinrow.RowIndex = li
      li += 1
    Next

    li = 1
    For Each orderinrowother As OrderInRowsOther In orderinrowsother
      orderinrowother.RowIndex = li
      li += 1
      orderinrowother.Save()
    Next

    os.CommitChanges()
  End Sub

  ''' <summary>
  ''' Opens the CRM clone popup. The helper object holds the source header, and the user picks the
  ''' target opportunity in the popup.
  ''' </summary>
  Private Sub aCloneOfferOut_CRM_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCloneOfferOut_CRM.CustomizePopupWindowParams
    Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
    Dim offerout As OfferOutHeader = os.GetObject(TryCast(View.SelectedObjects(0), OfferOutHeader))
    Dim osoi As OffersOutCloneForCRM = os.CreateObject(Of OffersOutCloneForCRM)
    osoi.OfferOutHeader = offerout
    e.View = Application.CreateDetailView(os, "OffersOutCloneForCRM_DetailView", False, osoi)
  End Sub

  ''' <summary>
  ''' Copies the source offer into a new editable offer under the opportunity chosen in the popup.
  ''' Contact, customers, number and creation dates are not copied, and the rows are copied with
  ''' their RowIndex. Nothing is committed here: the copy opens as a root detail view in a new modal
  ''' window and is saved from there.
  ''' </summary>
  Private Sub aCloneOfferOut_CRM_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCloneOfferOut_CRM.Execute
    Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
    Dim offerout As OfferOutHeader = os.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), OffersOutCloneForCRM).OfferOutHeader)

    Dim offeroutclone As OfferOutHeader = os.CreateObject(Of OfferOutHeader)
    offeroutclone.CRM_Opportunities = os.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), OffersOutCloneForCRM).CRM_Opportunities)

    offeroutclone.CurrencyName = offerout.CurrencyName

    offeroutclone.DatePayment = offerout.DatePayment
    offeroutclone.DateDue = offerout.DateDue
    offeroutclone.Description = offerout.Description

    offeroutclone.OfferOutState = offerout.OfferOutState
    offeroutclone.PaymentOption = offerout.PaymentOption
    offeroutclone.QualityOption = offerout.QualityOption
    offeroutclone.ShipmentOption = offerout.ShipmentOption

    offeroutclone.IsEditable = True
    offeroutclone.IsStorno = False


    offeroutclone.DocumentBody = offerout.DocumentBody
    offeroutclone.ExcelFile = offerout.ExcelFile
    offeroutclone.ExcelProperty = offerout.ExcelProperty
    offeroutclone.OtherCostPercent = offerout.OtherCostPercent

    For Each row In offerout.OfferOutRows
      Dim oir As OfferOutRows = os.CreateObject(Of OfferOutRows)
      oir.OfferOutHeader = offeroutclone
      oir.CustomsTariffs = row.CustomsTariffs
      oir.Description = row.Description
      oir.DescriptionPrivate = row.DescriptionPrivate
      oir.DiscountPercent = row.DiscountPercent
      oir.Installation = row.Installation
      oir.FinalPriceDEV = row.FinalPriceDEV
      oir.FinalPriceHUF = row.FinalPriceHUF
      oir.QTT = row.QTT
      oir.ListPriceDEV = row.ListPriceDEV
      oir.ListPriceHUF = row.ListPriceHUF
      oir.Product = row.Product
      oir.QualityOption = row.QualityOption
      oir.RowIndex = row.RowIndex
      oir.RowType = row.RowType
      oir.ShortName = row.ShortName
      oir.VAT = row.VAT
      oir.RowGroup1 = row.RowGroup1
      oir.RowGroup2 = row.RowGroup2
      oir.CanChangeProperty = row.CanChangeProperty
      oir.DiscountPriceDEV = row.DiscountPriceDEV
      oir.DiscountPriceHUF = row.DiscountPriceHUF
      oir.OfferInRows = row.OfferInRows
      oir.Recipe = row.Recipe
      oir.SumPriceDEV = row.SumPriceDEV
      oir.SumPriceHUF = row.SumPriceHUF
      oir.Units = row.Units
    Next

    e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "OfferOutHeader_DetailView", True, offeroutclone)
    e.ShowViewParameters.TargetWindow = TargetWindow.NewModalWindow

  End Sub
  ''' <summary>
  ''' Prefills the bulk-edit popup from the first selected row. FinalPricePercent starts at 0. The
  ''' Change_ flags the user ticks decide which of these values aOffersOut_ChangeRows_Execute
  ''' writes.
  ''' </summary>
  Private Sub aOffersOut_ChangeRows_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aOffersOut_ChangeRows.CustomizePopupWindowParams
    _noselect = True
    Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
    Dim osoi As OfferOutRows_ChangeGroup = os.CreateObject(Of OfferOutRows_ChangeGroup)

    ' Throws a UserFriendlyException when nothing is selected, so the popup does not open.
    If View.SelectedObjects.Count > 0 Then
      Dim r As OfferOutRows = TryCast(View.SelectedObjects(0), OfferOutRows)

      osoi.VAT = os.GetObject(r.VAT)
      osoi.Units = os.GetObject(r.Units)
      osoi.RowGroup1 = os.GetObject(r.RowGroup1)
      osoi.RowGroup2 = os.GetObject(r.RowGroup2)
      osoi.QualityOption = os.GetObject(r.QualityOption)
      osoi.FinalPricePercent = 0

      osoi.ShortName = os.GetObject(r.ShortName)
      osoi.Description = os.GetObject(r.Description)
      e.View = Application.CreateDetailView(os, "OfferOutRows_ChangeGroup_DetailView", False, osoi)
    Else
      Throw New UserFriendlyException("Nincs kijelölt elem!")
    End If

  End Sub
  ''' <summary>
  ''' Each ticked Change_ flag writes its popup value to every row in _selection, which is the last
  ''' non-empty selection in the rows list, then saves the rows. All changes are committed together
  ''' at the end.
  ''' </summary>
  Private Sub aOffersOut_ChangeRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aOffersOut_ChangeRows.Execute
    Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim osoi As OfferOutRows_ChangeGroup = TryCast(e.PopupWindow.View.SelectedObjects(0), OfferOutRows_ChangeGroup)
    Dim b As OfferOutRows

    If osoi.Change_Description Then
      For Each b In _selection
        b.Description = osoi.Description
        b.Save()
      Next
    End If

    ' Sets the discount percent, lets RecalculateRow derive the discount, and then writes the
    ' final price for the header's currency only. For example, a list price of 1000 HUF with a
    ' derived discount of 100 HUF gives a final price of 900 HUF. CanChangeProperty is False
    ' during the write and True again afterwards.
    If osoi.Change_FinalPricePercent Then
      For Each b In _selection
        b.DiscountPercent = osoi.FinalPricePercent
        b.RecalculateRow()

        b.CanChangeProperty = False

        If b.OfferOutHeader.CurrencyName.ShortName = "HUF" Then
          b.FinalPriceHUF = b.ListPriceHUF - b.DiscountPriceHUF
        Else
          b.FinalPriceDEV = b.ListPriceDEV - b.DiscountPriceDEV
        End If


        b.CanChangeProperty = True

        b.Save()
      Next
    End If
    If osoi.Change_QualityOption Then
      For Each b In _selection
        ' Lookup values are fetched again by Oid in the view's object space, because the popup
        ' object was created in a different object space.
        b.QualityOption = os.GetObjectByKey(Of QualityOption)(osoi.QualityOption.Oid)
        b.Save()
      Next
    End If
    If osoi.Change_RowGroup1 Then
      For Each b In _selection
        b.RowGroup1 = osoi.RowGroup1
        b.Save()
      Next
    End If
    If osoi.Change_RowGroup2 Then
      For Each b In _selection
        b.RowGroup2 = osoi.RowGroup2
        b.Save()
      Next
    End If
    If osoi.Change_ShortName Then
      For Each b In _selection
        b.ShortName = osoi.ShortName
        b.Save()
      Next
    End If
    If osoi.Change_Units Then
      For Each b In _selection
        b.Units = os.GetObjectByKey(Of Units)(osoi.Units.Oid)
        b.Save()
      Next
    End If
    If osoi.Change_VAT Then
      For Each b In _selection
        b.VAT = os.GetObjectByKey(Of VAT)(osoi.VAT.Oid)
        b.Save()
      Next
    End If

    If osoi.Change_OfferInRows Then
      For Each b In _selection
        b.OfferInRows = os.GetObjectByKey(Of OfferInRows)(osoi.OfferInRows.Oid)
        b.Save()
      Next
    End If

    os.CommitChanges()
    _noselect = False
  End Sub
  ''' <summary>
  ''' Lists the offers of the same CRM opportunity whose IsEditable is the opposite of the current
  ''' offer's. From an editable offer, the user therefore picks among finalized ones. The criteria
  ''' keys "1" and "2" only keep the two filters apart.
  ''' </summary>
  Private Sub aOffersOutFinalWidthVersion_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aOffersOutFinalWidthVersion.CustomizePopupWindowParams
    Dim offeroutto As OfferOutHeader = TryCast(View.SelectedObjects(0), OfferOutHeader)
    Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
    Dim cs As New CollectionSource(os, GetType(OfferOutHeader))
    With cs
      .BeginUpdateCriteria()
      .Criteria("1") = CriteriaOperator.Parse("CRM_Opportunities.Oid=?", offeroutto.CRM_Opportunities.Oid)
      .Criteria("2") = CriteriaOperator.Parse("IsEditable=?", Not offeroutto.IsEditable)
      .EndUpdateCriteria()
    End With

    e.View = Application.CreateListView("OfferOutHeader_ListView_Clone_CRM", cs, True)

  End Sub
  ''' <summary>
  ''' Finalizes the offer shown in the detail view using a version number taken from the offer
  ''' picked in the popup: that offer's base number plus "-&gt;" plus a count. The picked offer is
  ''' only read.
  ''' </summary>
  Private Sub aOffersOutFinalWidthVersion_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aOffersOutFinalWidthVersion.Execute

    Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim orig As OfferOutHeader = os.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), OfferOutHeader))


    Dim offerout As OfferOutHeader = TryCast(View.SelectedObjects(0), OfferOutHeader)
    Dim number As String
    Dim looksimilarnumber As String

    ' Unlike the clone action, this cuts at "->" itself, with no space offset. For "A100->2",
    ' InStr gives 5, Remove(4, 3) leaves "A100". A number without "->" is used as is.
    If InStr(orig.DocumentNumber, "->") = 0 Then
      looksimilarnumber = orig.DocumentNumber
    Else
      looksimilarnumber = orig.DocumentNumber.Remove(InStr(orig.DocumentNumber, "->") - 1, orig.DocumentNumber.Length - InStr(orig.DocumentNumber, "->") + 1)
    End If

    Dim offeroutnumbers As XPCollection(Of OfferOutHeader) = New XPCollection(Of OfferOutHeader)(os.Session, CriteriaOperator.Parse("DocumentNumber like ?", looksimilarnumber + "%"))

    ' For example, if "A100" and "A100->1" exist, the count is 2 and the number becomes "A100->2".
    ' A single match gives "->1".
    If offeroutnumbers.Count = 1 Then
      number = looksimilarnumber + "->1"
    Else
      number = looksimilarnumber + "->" + offeroutnumbers.Count.ToString
    End If

    ' The number and the lock are committed before RecalculateOfferOut runs, and its results are
    ' committed separately. With no rows, pending changes are rolled back and the finalize is
    ' refused.
    If offerout.OfferOutRows.Count > 0 Then
      offerout.DocumentNumber = number
      offerout.IsEditable = False
      os.CommitChanges()

      offerout.RecalculateOfferOut(offerout, os)
      os.CommitChanges()
      View.Refresh()
    Else
      os.Rollback()
      Throw New Exception("*Nincs egy sora sem a kimenő ajánlatnak, így nem lehet véglegesíteni!")
    End If
  End Sub

  ''' <summary>
  ''' Rebuilds the cost rows of the master offer in a separate UnitOfWork. The old cost rows are
  ''' deleted, then one cost row is built per offer row with a purchase (In) price, a sale (Out)
  ''' price, line sums and a margin. Afterwards, the nested view's object space is refreshed so the
  ''' list shows the rows written outside it.
  ''' </summary>
  Private Sub aGenerateOfferOutCost_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGenerateOfferOutCost.Execute
    Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim uw As UnitOfWork = New UnitOfWork(os.Session.DataLayer)

    Dim row As OfferOutRows
    Dim rowinsert As OfferOutCostRows

    Dim lv As ListView = TryCast(View, ListView)
    Dim cs As PropertyCollectionSource = TryCast(lv.CollectionSource, PropertyCollectionSource)

    ' A header that was never saved does not exist in the database yet. It is committed first, so
    ' the UnitOfWork below can load it by Oid.
    If os.Session.IsNewObject(cs.MasterObject) Then
      os.CommitChanges()
    End If

    Dim offerout As OfferOutHeader = uw.GetObjectByKey(Of OfferOutHeader)(TryCast(cs.MasterObject, OfferOutHeader).Oid)
    Dim cop As CustomersOrderPriority
    Dim mypricing As Pricing = Nothing

    ' All existing cost rows of the header are marked for deletion. The delete and the new rows
    ' are stored together by the single uw.CommitChanges.
    Dim costrow As XPCollection(Of OfferOutCostRows) = New XPCollection(Of OfferOutCostRows)(uw, CriteriaOperator.Parse("OfferOutHeader=?", offerout))
    uw.Delete(costrow)

    '''''''kitöltés'''''''

        For Each row In offerout.OfferOutRows

          rowinsert = New OfferOutCostRows(uw)


          rowinsert.OfferOutHeader = offerout
          rowinsert.RowGroup1 = row.RowGroup1
          rowinsert.RowGroup2 = row.RowGroup2

      mypricing = Nothing

      If row.RowType = eRowType.IsProduct Then
        If Not row.Product Is Nothing Then
          ' The purchase pricing comes from the product's CustomersOrderPriority entry with
          ' RowIndex 1, and only if that entry's order has a PricingIn. Without one, the product's
          ' own list purchase prices are used.
          For Each cop In row.Product.CustomersOrderPriority
            If cop.RowIndex = 1 Then
              If Not cop.CustomersOrder.PricingIn Is Nothing Then
                mypricing = cop.CustomersOrder.PricingIn
                Exit For
              End If
            End If
          Next

          If Not mypricing Is Nothing Then
            ' The pricing is asked for net prices for this product, quantity and opportunity. A
            ' product row with no product keeps the new cost row's default In prices.
            rowinsert.FinalPriceHUF_In = mypricing.GetCurrentPriceNettoHUF(row.Product, row.QTT, rowinsert.OfferOutHeader.CRM_Opportunities)
            rowinsert.FinalPriceDEV_In = mypricing.GetCurrentPriceNettoDEV(row.Product, row.QTT, rowinsert.OfferOutHeader.CRM_Opportunities)
          Else
            rowinsert.FinalPriceHUF_In = row.Product.ListPriceInHUF
            rowinsert.FinalPriceDEV_In = row.Product.ListPriceInDEV
          End If
        End If


      ElseIf row.RowType = eRowType.IsOther Then
        ' Other rows with a positive final price take their In price from the linked
        ' incoming-offer row. Without a link, they use OtherCostPercent of the sale price: 200 HUF
        ' at 30% gives 60 HUF, and a percent of 0 gives 0. Rows priced at 0 or less keep the
        ' default In prices.
        If row.FinalPriceHUF > 0 Or row.FinalPriceDEV > 0 Then
          If Not row.OfferInRows Is Nothing Then
            rowinsert.FinalPriceHUF_In = row.OfferInRows.FinalPriceHUF
            rowinsert.FinalPriceDEV_In = row.OfferInRows.FinalPriceDEV

          Else
            If offerout.OtherCostPercent <> 0 Then 'százalék összeg
              rowinsert.FinalPriceDEV_In = row.FinalPriceDEV * (offerout.OtherCostPercent / 100)
              rowinsert.FinalPriceHUF_In = row.FinalPriceHUF * (offerout.OtherCostPercent / 100)
            Else
              rowinsert.FinalPriceDEV_In = 0
              rowinsert.FinalPriceHUF_In = 0
            End If
          End If
        Else

        End If

      ElseIf row.RowType = eRowType.IsInstallation Then
            rowinsert.FinalPriceDEV_In = 0
            rowinsert.FinalPriceHUF_In = 0


      End If

      ' Line sums are unit price times QTT. For example, an In price of 60 with QTT 5 gives 300.
      rowinsert.SumPriceDEV_In = rowinsert.FinalPriceDEV_In * row.QTT
      rowinsert.SumPriceHUF_In = rowinsert.FinalPriceHUF_In * row.QTT

      rowinsert.FinalPriceDEV_Out = row.FinalPriceDEV
      rowinsert.SumPriceDEV_Out = row.FinalPriceDEV * row.QTT

      rowinsert.FinalPriceHUF_Out = row.FinalPriceHUF
      rowinsert.SumPriceHUF_Out = row.FinalPriceHUF * row.QTT


      ' The margin amount is filled only for the header's currency. For example, Out 200, In 60
      ' and QTT 5 give (200 - 60) × 5 = 700.
      If rowinsert.OfferOutHeader.CurrencyName.ShortName = "HUF" Then
        rowinsert.DifferentHUF = (rowinsert.FinalPriceHUF_Out - rowinsert.FinalPriceHUF_In) * row.QTT
      Else
        rowinsert.DifferentDEV = (rowinsert.FinalPriceDEV_Out - rowinsert.FinalPriceDEV_In) * row.QTT
      End If

      ' The percent always uses HUF prices, whatever the header's currency: 1 - 60/200 = 0.7,
      ' which is 70.00 after rounding to 2 places. A zero HUF sale price gives 0 and avoids
      ' dividing by zero.
      If rowinsert.FinalPriceHUF_Out <> 0 Then
        rowinsert.DifferentPercent = Math.Round(((1 - (rowinsert.FinalPriceHUF_In / rowinsert.FinalPriceHUF_Out)) * 100), 2, MidpointRounding.AwayFromZero)
      Else
        rowinsert.DifferentPercent = 0
      End If

      rowinsert.Description = row.Description
      rowinsert.ShortName = row.ShortName
      rowinsert.QTT = row.QTT

      rowinsert.Units = row.Units
      rowinsert.OfferOutHeader = offerout
      rowinsert.OfferOutRows = row
      rowinsert.Save()
        Next


    uw.CommitChanges()

    ' Only when the controller runs in a nested frame does that view's object space reload, so the
    ' list shows what uw committed.
    Dim mynestedframe As NestedFrame = TryCast(Frame, NestedFrame)
    If mynestedframe IsNot Nothing Then
      Dim mylistview As View = mynestedframe.View
      mylistview.ObjectSpace.Refresh()
    End If
  End Sub

  ''' <summary>
  ''' Opens the recipe picker only for an editable master offer. A finalized or cancelled offer
  ''' raises an exception instead.
  ''' </summary>
  Private Sub aImportRecipe_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aImportRecipe.CustomizePopupWindowParams
    Dim lv As ListView = TryCast(View, ListView)
    Dim cs As PropertyCollectionSource = TryCast(lv.CollectionSource, PropertyCollectionSource)
    Dim offerout As OfferOutHeader = TryCast(cs.MasterObject, OfferOutHeader)

    If offerout.IsEditable Then
      Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
      Dim popupobj As ImportRecipePopUp = os.CreateObject(Of ImportRecipePopUp)
      e.View = Application.CreateDetailView(os, "ImportRecipePopUp_DetailView", False, popupobj)
    Else
      Throw New Exception("*A kimenő ajánlat végleges vagy stornó!")
    End If
  End Sub

  ''' <summary>
  ''' Adds one product row for each RecipeFrom line and one other row for each RecipeFromOther line
  ''' of the chosen recipe, then commits. Every row created is tracked in the created list, so a
  ''' failure can mark them for deletion and report the error in a message box.
  ''' </summary>
  Private Sub aImportRecipe_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aImportRecipe.Execute
    Dim created As New ArrayList
    Try
      Dim popup As ImportRecipePopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), ImportRecipePopUp)
      Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
      Dim lv As ListView = TryCast(View, ListView)
      Dim cs As PropertyCollectionSource = TryCast(lv.CollectionSource, PropertyCollectionSource)
      Dim offerout As OfferOutHeader = TryCast(cs.MasterObject, OfferOutHeader)
      ' The recipe picked in the popup is loaded again by Oid in the view's object space.
      Dim recipe As Recipe = os.GetObjectByKey(Of Recipe)(popup.Recipe.Oid)

      If Not offerout Is Nothing And Not recipe Is Nothing Then
        For Each rf As RecipeFrom In recipe.RecipeFrom
          Dim offeroutsub As OfferOutRows
          offeroutsub = os.CreateObject(Of OfferOutRows)

          offeroutsub.OfferOutHeader = offerout
          offeroutsub.CanChangeProperty = False
          offeroutsub.RowType = eRowType.IsProduct
          created.Add(offeroutsub)
          offeroutsub.RowGroup1 = rf.RowGroup1
          offeroutsub.RowGroup2 = rf.RowGroup2
          offeroutsub.Product = rf.Products
          offeroutsub.QTT = rf.QTT
          offeroutsub.Units = rf.Products.Units
          ' The final price is quantity times the recipe's list price. For example, QTT 3 at 100
          ' gives 300.
          offeroutsub.FinalPriceDEV = rf.QTT * rf.ListPriceDEV
          offeroutsub.FinalPriceHUF = rf.QTT * rf.ListPriceHUF
          offeroutsub.VAT = rf.Products.VAT
          ' An offer with no rows gives RowIndex 0. Otherwise the index is the rows collection's
          ' current count minus one.
          If offerout.OfferOutRows.Count = 0 Then
            offeroutsub.RowIndex = 0
          Else
            offeroutsub.RowIndex = offerout.OfferOutRows.Count - 1
          End If
        Next

        For Each ro As RecipeFromOther In recipe.RecipeFromOther
          Dim offeroutsub As OfferOutRows
          offeroutsub = os.CreateObject(Of OfferOutRows)

          offeroutsub.OfferOutHeader = offerout
          offeroutsub.CanChangeProperty = False
          offeroutsub.RowType = eRowType.IsOther
          created.Add(offeroutsub)
          offeroutsub.RowGroup1 = ro.RowGroup1
          offeroutsub.RowGroup2 = ro.RowGroup2
          offeroutsub.ShortName = ro.ShortName
          offeroutsub.Description = ro.Description
          offeroutsub.QTT = ro.QTT
          offeroutsub.Units = ro.Units
          ' Other rows get the VAT record flagged DefaultForBusinnes, instead of a VAT taken from
          ' the recipe line.
          offeroutsub.VAT = os.FindObject(Of VAT)(DevExpress.Data.Filtering.CriteriaOperator.Parse("DefaultForBusinnes='True'"))
          offeroutsub.ListPriceHUF = ro.ListPriceHUF
          offeroutsub.ListPriceDEV = ro.ListPriceDEV
          offeroutsub.FinalPriceHUF = ro.QTT * ro.ListPriceHUF
          offeroutsub.FinalPriceDEV = ro.QTT * ro.ListPriceDEV

          If offerout.OfferOutRows.Count = 0 Then
            offeroutsub.RowIndex = 0
          Else
            offeroutsub.RowIndex = offerout.OfferOutRows.Count - 1
          End If
        Next
      End If
      os.CommitChanges()

    Catch ex As Exception
      ' The created rows are deleted in the view's object space, and no commit follows here.
      If created.Count > 0 Then View.ObjectSpace.Delete(created)
      MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
    End Try
  End Sub

  ''' <summary>
  ''' Prepares the discount popup with the sum of the offer's row sums in the header's currency. For
  ''' example, HUF rows of 1000 and 500 give SUMFinalPrice = 1500.
  ''' </summary>
  Private Sub aInsert_Discount_RowOther_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aInsert_Discount_RowOther.CustomizePopupWindowParams
    Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
    Dim discountpopup As InsertDiscountRowPopup = os.CreateObject(Of InsertDiscountRowPopup)()
    Dim offerout As OfferOutHeader = os.GetObject(TryCast(View.SelectedObjects(0), OfferOutHeader))
    discountpopup.OfferOutHeader = offerout

    If discountpopup.OfferOutHeader.CurrencyName.ShortName = "HUF" Then
      For Each row As OfferOutRows In discountpopup.OfferOutHeader.OfferOutRows
        discountpopup.SUMFinalPrice += row.SumPriceHUF
      Next
    Else
      For Each row As OfferOutRows In discountpopup.OfferOutHeader.OfferOutRows
        discountpopup.SUMFinalPrice += row.SumPriceDEV
      Next
    End If
    e.View = Application.CreateDetailView(os, "InsertDiscountRowPopup_DetailView", False, discountpopup)

  End Sub

  ''' <summary>
  ''' Adds one discount row of type other with QTT 1 and a price that is the new row's initial sum
  ''' reduced by the discount. A negative fixed discount is refused. The percent must be between 0
  ''' and 99, and a short name is required.
  ''' </summary>
  Private Sub aInsert_Discount_RowOther_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aInsert_Discount_RowOther.Execute
    Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim popup As InsertDiscountRowPopup = TryCast(e.PopupWindow.View.SelectedObjects(0), InsertDiscountRowPopup)
    Dim offeroutinsert As OfferOutRows = os.CreateObject(Of OfferOutRows)

    If popup.DiscountPriceHUF < 0 Or popup.DiscountPriceDEV < 0 Then
      Throw New Exception("*A fix kedvezmény értéke nem lehet negatív szám!")
    End If

    If popup.DiscountPercent >= 0 And popup.DiscountPercent <= 99 And popup.ShortName <> "" Then
      If popup.OfferOutHeader.CurrencyName.ShortName = "HUF" Then
        ' A positive percent replaces any fixed amount. HUF is rounded to whole units and other
        ' currencies to 2 places. For example, 10% of 1500 HUF gives 150.
        If popup.DiscountPercent > 0 Then
          popup.DiscountPriceHUF = Math.Round(popup.SUMFinalPrice * (popup.DiscountPercent / 100), 0, MidpointRounding.AwayFromZero)
        End If
      Else
        If popup.DiscountPercent > 0 Then
          popup.DiscountPriceDEV = Math.Round(popup.SUMFinalPrice * (popup.DiscountPercent / 100), 2, MidpointRounding.AwayFromZero)
        End If
      End If

      Dim mybusinnesvat As VAT
      ' The first VAT record flagged DefaultForBusinnes is used. If none is flagged, the row's VAT
      ' is left unset.
      Dim myvats As XPCollection(Of VAT) = New XPCollection(Of VAT)(os.Session)
      For Each myvat As VAT In myvats
        If myvat.DefaultForBusinnes Then
          mybusinnesvat = myvat
          Exit For
        End If
      Next
      If Not mybusinnesvat Is Nothing Then
        offeroutinsert.VAT = mybusinnesvat
      End If

      offeroutinsert.CanChangeProperty = False
      offeroutinsert.OfferOutHeader = os.GetObjectByKey(Of OfferOutHeader)(popup.OfferOutHeader.Oid)
      offeroutinsert.RowType = eRowType.IsOther
      offeroutinsert.QTT = 1
      offeroutinsert.Description = popup.Description
      offeroutinsert.RowGroup1 = popup.Row_Group1
      offeroutinsert.RowGroup2 = popup.Row_Group2
      offeroutinsert.Units = os.FindObject(Of Units)(CriteriaOperator.Parse("ShortName='DB'"))
      ' The discount row goes after the existing rows, at an index equal to the popup header's row
      ' count.
      offeroutinsert.RowIndex = popup.OfferOutHeader.OfferOutRows.Count

      ' Both currency discounts are subtracted, and list and final prices copy the result. For
      ' example, a 150 HUF discount lowers the HUF sum by 150, and ListPriceHUF and FinalPriceHUF
      ' take that same value.
      offeroutinsert.SumPriceHUF -= popup.DiscountPriceHUF
      offeroutinsert.SumPriceDEV -= popup.DiscountPriceDEV

      offeroutinsert.ListPriceHUF = offeroutinsert.SumPriceHUF
      offeroutinsert.ListPriceDEV = offeroutinsert.SumPriceDEV

      offeroutinsert.FinalPriceHUF = offeroutinsert.SumPriceHUF
      offeroutinsert.FinalPriceDEV = offeroutinsert.SumPriceDEV
      ' A percent discount shows its rate in the name. "Kedvezmény" with 10 becomes "Kedvezmény
      ' 10%".
      If popup.DiscountPercent > 0 Then
        offeroutinsert.ShortName = popup.ShortName + " " + popup.DiscountPercent.ToString + "%"
      Else
        offeroutinsert.ShortName = popup.ShortName
      End If


      offeroutinsert.Save()
      os.CommitChanges()
    Else
      Throw New UserFriendlyException("A kedvezmény % értéke nem lehet kisebb mint 0 (nulla), vagy nagyobb mint 99 és a megnevezés mező kitöltés kötelező!")
    End If
  End Sub
  ''' <summary>
  ''' Opens a browse list of all Services, but only when the master offer is editable.
  ''' </summary>
  Private Sub aInsertServicesToOfferOut_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aInsertServicesToOfferOut.CustomizePopupWindowParams
    Dim lv As ListView = TryCast(View, ListView)
    Dim cs As PropertyCollectionSource = TryCast(lv.CollectionSource, PropertyCollectionSource)
    Dim offerout As OfferOutHeader = TryCast(cs.MasterObject, OfferOutHeader)

    If offerout.IsEditable Then
      Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)

      Dim collectionSource1 As CollectionSource = New CollectionSource(os, GetType(Services))
      e.View = Application.CreateListView("Services_ListView_Browse", collectionSource1, False)

    Else
      Throw New Exception("*A kimenő ajánlat végleges vagy stornó!")
    End If
  End Sub

  ''' <summary>
  ''' Each selected service becomes an other row with QTT 1 and its list prices as final prices.
  ''' References are moved into the view's object space with os.GetObject, and all the rows are
  ''' committed at the end.
  ''' </summary>
  Private Sub aInsertServicesToOfferOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aInsertServicesToOfferOut.Execute

    Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim lvmaster As ListView = TryCast(View, ListView)
    Dim csmaster As PropertyCollectionSource = TryCast(lvmaster.CollectionSource, PropertyCollectionSource)
    Dim offerout As OfferOutHeader = TryCast(csmaster.MasterObject, OfferOutHeader)

    Dim offeroutrow As OfferOutRows
    For Each row As Services In e.PopupWindow.View.SelectedObjects
      offeroutrow = os.CreateObject(Of OfferOutRows)
      offeroutrow.RowType = eRowType.IsOther
      offeroutrow.OfferOutHeader = offerout
      offeroutrow.ShortName = row.ShortName
      offeroutrow.CustomsTariffs = os.GetObject(row.CustomsTariffs)
      offeroutrow.Description = row.Description
      offeroutrow.ListPriceDEV = row.ListPriceDEV
      offeroutrow.ListPriceHUF = row.ListPriceHUF
      offeroutrow.Units = os.GetObject(row.Units)
      offeroutrow.FinalPriceDEV = row.ListPriceDEV
      offeroutrow.FinalPriceHUF = row.ListPriceHUF
      offeroutrow.VAT = os.GetObject(row.VAT)
      offeroutrow.Recipe = os.GetObject(row.Recipe)
      offeroutrow.QTT = 1
      offeroutrow.RowGroup1 = row.RowGroup1
      offeroutrow.RowGroup2 = row.RowGroup2

      ' The index rule is the same as in the recipe import: 0 for an empty offer, otherwise the
      ' rows collection's count minus one.
      If offerout.OfferOutRows.Count = 0 Then
        offeroutrow.RowIndex = 0
      Else
        offeroutrow.RowIndex = offerout.OfferOutRows.Count - 1
      End If
      offeroutrow.Save()
    Next

    os.CommitChanges()
  End Sub
  Private Sub aOfferOut_ChangeState_Cancel(ByVal sender As Object, ByVal e As System.EventArgs)
    _noselect = False
  End Sub

  ''' <summary>
  ''' Opens an empty state popup. The chosen state is later applied to every header in _selection.
  ''' </summary>
  Private Sub aOfferOut_ChangeState_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aOfferOut_ChangeState.CustomizePopupWindowParams
    _noselect = True
    Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
    Dim osoi As OfferOut_ChangeState_PopUp = os.CreateObject(Of OfferOut_ChangeState_PopUp)
    e.View = Application.CreateDetailView(os, "OfferOut_ChangeState_PopUp_DetailView", False, osoi)

  End Sub

  ''' <summary>
  ''' Sets the chosen state on every header in _selection, which is the last non-empty selection in
  ''' the header list. The lost reason and its description are copied only when the new state is
  ''' eClosedLOST.
  ''' </summary>
  Private Sub aOfferOut_ChangeState_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aOfferOut_ChangeState.Execute
    Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim ss As OfferOut_ChangeState_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), OfferOut_ChangeState_PopUp)
    For Each offer As OfferOutHeader In _selection
      offer.OfferOutState = os.GetObject(ss.OfferOutState)
      If ss.OfferOutState = eOfferOutState.eClosedLOST Then
        offer.OfferLOSTReason = os.GetObject(ss.OfferLOSTReason)
        offer.OfferLOSTReasonDescription = ss.OfferLOSTReasonDescription
      End If
    Next
    os.CommitChanges()
    _noselect = False
  End Sub

  ''' <summary>
  ''' Reopens a finalized offer for editing. An offer that is already editable is refused, and any
  ''' error is shown in a message box instead of being raised.
  ''' </summary>
  Private Sub aBackToEditOfferOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBackToEditOfferOut.Execute

    Try
      Dim os As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
      Dim selectedoffer As OfferOutHeader = TryCast(View.SelectedObjects(0), OfferOutHeader)

      If selectedoffer Is Nothing Then
        Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
      End If
      If selectedoffer.IsEditable Then
        Throw New Exception("*Az ajánlat már szerkeszthető státuszban van!")
      End If

      selectedoffer.IsEditable = True
      os.CommitChanges()
    Catch ex As Exception
      MsgBox(ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Works only on a product row. It creates a ProductFinderVariable in a fresh object space,
  ''' seeded with the row's product and a new MasterKey, and opens it. Errors are shown in a message
  ''' box, and the popup view is then left unset.
  ''' </summary>
  Private Sub aProductVariableFinder_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aProductVariableFinder.CustomizePopupWindowParams
    Try
      Dim os As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
      Dim row As OfferOutRows = TryCast(View.SelectedObjects(0), OfferOutRows)
      Dim ds As ProductFinderVariable
      If row.RowType <> eRowType.IsProduct Then Throw New Exception("*A kiválsztott sor nem tartalmaz terméket!")

      Dim os1 As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)

      ds = os1.CreateObject(Of ProductFinderVariable)()

      ds.Products = os1.GetObject(row.Product)
      ds.MasterKey = Guid.NewGuid

      e.View = Application.CreateDetailView(os1, "ProductFinderVariable_DetailView", False, ds)
    Catch ex As Exception
      MsgBox(ex.Message)
    End Try

  End Sub

  ''' <summary>
  ''' Replaces the selected row's product with the variant chosen in the popup's nested
  ''' ProductSelectVariables list. List and final prices are both set to the variant's sale list
  ''' prices, so the discount no longer affects them. Errors are shown in a message box.
  ''' </summary>
  Private Sub aProductVariableFinder_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aProductVariableFinder.Execute
    Try
      Dim os As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
      Dim find As ProductFinderVariable = TryCast(e.PopupWindow.View.SelectedObjects(0), ProductFinderVariable)

      Dim ds As ListPropertyEditor = CType(TryCast(e.PopupWindow.View, DetailView).FindItem("ProductSelectVariables"), ListPropertyEditor)
      Dim [variant] As Products = TryCast(ds.ListView.SelectedObjects(0), ProductSelect).Products

      If [variant] Is Nothing Then
        Throw New Exception("*Nincs kiválasztva az alternatíva!")
      End If

      Dim row As OfferOutRows = TryCast(View.SelectedObjects(0), OfferOutRows)


      row.Product = os.GetObject([variant])
      row.ListPriceHUF = [variant].ListPriceOutHUF
      row.ListPriceDEV = [variant].ListPriceOutDEV

      row.FinalPriceHUF = [variant].ListPriceOutHUF
      row.FinalPriceDEV = [variant].ListPriceOutDEV

      os.CommitChanges()



    Catch ex As Exception
      MsgBox(ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Copies the selected row's values into the header's row_ entry fields, so the row can be edited
  ''' and added again through aTotable_OfferOut. The row itself is neither removed nor committed,
  ''' and the discount field is reset to 0.
  ''' </summary>
  Private Sub aBackToRowEdit_OfferOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBackToRowEdit_OfferOut.Execute
    Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim offers As OfferOutHeader = TryCast(e.SelectedObjects(0), OfferOutHeader)
    Dim objitem As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("OfferOutRows"), ListPropertyEditor)
    If Not objitem Is Nothing Then
      Dim objrow As OfferOutRows = CType(objitem.ListView.SelectedObjects(0), OfferOutRows)
      If Not objrow Is Nothing Then

        offers.row_RowGroup1 = objrow.RowGroup1
        offers.row_RowGroup2 = objrow.RowGroup2
        offers.row_DiscountPercent = 0
        offers.row_Installation = Nothing
        offers.row_ListPriceDEV = objrow.ListPriceDEV
        offers.row_ListPriceHUF = objrow.ListPriceHUF
        offers.row_QTT = objrow.QTT
        offers.row_RowType = objrow.RowType
        offers.row_ShortName = objrow.ShortName
        offers.row_Units = objrow.Units
        offers.row_VAT = objrow.VAT
        offers.row_Description = objrow.Description
        ' This second assignment replaces the Nothing set a few lines above, so the installation
        ' ends up copied from the row.
        offers.row_Installation = objrow.Installation
        offers.row_Products = objrow.Product

      End If
    End If
  End Sub

  ''' <summary>
  ''' The order picker is limited to the master offer's CRM opportunity through the popup object's
  ''' CRM_Opportunities.
  ''' </summary>
  Private Sub aImportOrderInRows_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aImportOrderInRows.CustomizePopupWindowParams

    Try
      Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
      Dim pop As ImportOrderInRowsPopUp = os.CreateObject(Of ImportOrderInRowsPopUp)()
      Dim ooiheader As OfferOutHeader = TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, OfferOutHeader)
      pop.CRM_Opportunities = os.GetObject(ooiheader.CRM_Opportunities)
      e.View = Application.CreateDetailView(os, "ImportOrderInRowsPopUp_DetailView", False, pop)
    Catch ex As Exception
      MsgBox(ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Copies every row of the incoming order chosen in the popup into the master offer. Product rows
  ''' and other rows become rows of the matching type, and all of them are committed together. An
  ''' order with no rows of either kind is refused, and errors go to a message box.
  ''' </summary>
  Private Sub aImportOrderInRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aImportOrderInRows.Execute
    Try
      Dim os As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
      Dim ooiheader As OfferOutHeader = TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, OfferOutHeader)
      Dim source As ImportOrderInRowsPopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), ImportOrderInRowsPopUp)
      Dim objitem As ListPropertyEditor = CType(TryCast(e.PopupWindow.View, DetailView).FindItem("OrderInHeader"), ListPropertyEditor)
      Dim ooih As OrderInHeader = TryCast(objitem.ListView.SelectedObjects(0), OrderInHeader)
      If ooih Is Nothing Then
        Throw New Exception("*Nincs kiválasztott bejövő megrendelés!")
      End If

      If ooih.OrderInRows.Count = 0 And ooih.OrderInRowsOther.Count = 0 Then
        Throw New Exception("*A kiválasztott megrendelésnek nincsenek sorai!")
      End If

      Dim ooir As OrderInRows
      Dim ooiro As OrderInRowsOther

      For Each ooir In ooih.OrderInRows
        Dim target As OfferOutRows = os.CreateObject(Of OfferOutRows)()

        target.OfferOutHeader = ooiheader
        target.RowType = eRowType.IsProduct
        target.RowGroup1 = ooir.RowGroup1
        target.RowGroup2 = ooir.RowGroup2
        target.Product = os.GetObject(ooir.Products)
        target.ShortName = os.GetObject(ooir.Products).ShortName
        target.Description = ooir.Description
        target.DescriptionPrivate = ooir.DescriptionPrivate
        target.ListPriceHUF = ooir.ListPriceHUF
        target.ListPriceDEV = ooir.ListPriceDEV
        target.DiscountPriceHUF = ooir.DiscountPriceHUF
        target.DiscountPriceDEV = ooir.DiscountPriceDEV
        target.QTT = ooir.QTT
        target.Units = os.GetObject(ooir.Products.Units)
        target.QualityOption = ooir.QualityOption
        target.VAT = os.GetObject(ooir.Products.VAT)
        target.FinalPriceHUF = ooir.FinalPriceHUF
        target.FinalPriceDEV = ooir.FinalPriceDEV
      Next

      ' Other rows copy list and discount prices but no final price. Neither loop sets RowIndex.
      For Each ooiro In ooih.OrderInRowsOther
        Dim target As OfferOutRows = os.CreateObject(Of OfferOutRows)()

        target.OfferOutHeader = ooiheader
        target.RowType = eRowType.IsOther
        target.RowGroup1 = ooiro.RowGroup1
        target.RowGroup2 = ooiro.RowGroup2
        target.ShortName = ooiro.ShortName
        target.Description = ooiro.Description
        target.ListPriceHUF = ooiro.ListPriceHUF
        target.ListPriceDEV = ooiro.ListPriceDEV
        target.DiscountPriceHUF = ooiro.DiscountPriceHUF
        target.DiscountPriceDEV = ooiro.DiscountPriceDEV
        target.QTT = ooiro.QTT
        target.Units = os.GetObject(ooiro.Units)
        target.QualityOption = os.GetObject(ooiro.QualityOption)
        target.VAT = os.GetObject(ooiro.VAT)
      Next
      os.CommitChanges()
    Catch ex As Exception

      MsgBox(ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Prefills the currency-recalculation popup with the average rate of the newest record matching
  ''' the criteria. It selects rates for the offer's currency that are flagged IsMNB and valid on or
  ''' before today. If there is none, the rate field stays at its default.
  ''' </summary>
  Private Sub aOfferOut_RecalculateDEV_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aOfferOut_RecalculateDEV.CustomizePopupWindowParams
    Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
    '''open popup window
    Dim selectedOffer As OfferOutHeader = TryCast(View.SelectedObjects(0), OfferOutHeader)
    Dim obj As RecalcDEV = os.CreateObject(Of RecalcDEV)
    Dim crcs As XPCollection(Of CurrencyRate) = New XPCollection(Of CurrencyRate)(os.Session, CriteriaOperator.Parse("CurrencyName.ShortName=? and IsMNB=True and GetDate(DateValid)<=?", selectedOffer.CurrencyName.ShortName, Now.Date))
    crcs.Sorting.Add(New SortProperty("DateValid", SortingDirection.Descending))
    If crcs.Count > 0 Then
      For Each crc As CurrencyRate In crcs
        ' The rates are sorted newest first and the loop always stops at the first one. The rate
        ' is prefilled with that newest MNB rate dated today or earlier.
        If crc.DateValid.Date <= Now.Date Then
          obj.CurrencyRate = crc.RateAverage
          Exit For
        Else
          Exit For
        End If
      Next
    End If
    e.View = Application.CreateDetailView(os, "RecalcDEV_DetailView", True, obj)
  End Sub

  ''' <summary>
  ''' Recalculates every row from one currency into the other using the popup's rate. From HUF: 4000
  ''' at a rate of 400 gives 10.00, a 5% discount gives 0.50, and the final price is 9.50. To HUF:
  ''' 10 × 400 gives 4000.00, 5% gives 200.00, and the final price is 3800.00. Rounding is to 2
  ''' places, halves away from zero. RecalculateRow and RecalculateRow2 then run on each row.
  ''' </summary>
  Private Sub aOfferOut_RecalculateDEV_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aOfferOut_RecalculateDEV.Execute
    Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim sd As OfferOutHeader = TryCast(View.SelectedObjects(0), OfferOutHeader)
    Dim pms As RecalcDEV = TryCast(e.PopupWindow.View.SelectedObjects(0), RecalcDEV)
    For Each row As OfferOutRows In sd.OfferOutRows
      If pms.PriceMode = ePriceMode.eHUFToDEV Then
        row.ListPriceDEV = Math.Round((row.ListPriceHUF / pms.CurrencyRate), 2, MidpointRounding.AwayFromZero)
        row.DiscountPriceDEV = Math.Round((row.ListPriceDEV * (row.DiscountPercent / 100)), 2, MidpointRounding.AwayFromZero)
        row.FinalPriceDEV = row.ListPriceDEV - row.DiscountPriceDEV
        row.RecalculateRow()
        row.RecalculateRow2()
      End If

      If pms.PriceMode = ePriceMode.eDEVToHUF Then
        row.ListPriceHUF = Math.Round((row.ListPriceDEV * pms.CurrencyRate), 2, MidpointRounding.AwayFromZero)
        row.DiscountPriceHUF = Math.Round((row.ListPriceHUF * (row.DiscountPercent / 100)), 2, MidpointRounding.AwayFromZero)
        row.FinalPriceHUF = row.ListPriceHUF - row.DiscountPriceHUF
        row.RecalculateRow()
        row.RecalculateRow2()

      End If
    Next
    os.CommitChanges()
  End Sub

  ''' <summary>
  ''' Lists the incoming offers of the master offer's CRM opportunity, so that they can be linked to
  ''' it.
  ''' </summary>
  Private Sub aOfferOutHeader_AddOfferInHeader_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aOfferOutHeader_AddOfferInHeader.CustomizePopupWindowParams
    Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
    Dim offerouttothis As OfferOutHeader = TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, OfferOutHeader)
    Dim coll As CollectionSource = New CollectionSource(os, GetType(OfferInHeader))
    With coll
      .BeginUpdateCriteria()
      .Criteria.Add("CRM", CriteriaOperator.Parse("CRM_Opportunities=?", os.GetObject(offerouttothis.CRM_Opportunities)))
      .EndUpdateCriteria()
    End With
    e.View = Application.CreateListView("OfferInHeader_ListView_OfferOutHeaderInHeader", coll, False)
  End Sub

  ''' <summary>
  ''' Creates one OfferOutHeaderInHeader link per selected incoming offer, with no check for an
  ''' existing link, and commits them together.
  ''' </summary>
  Private Sub aOfferOutHeader_AddOfferInHeader_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aOfferOutHeader_AddOfferInHeader.Execute
    Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim offerouttothis As OfferOutHeader = TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, OfferOutHeader)
    For Each offerin As OfferInHeader In e.PopupWindow.View.SelectedObjects
      Dim offerinheader As OfferOutHeaderInHeader = New OfferOutHeaderInHeader(os.Session)
      With offerinheader
        .OfferInHeader = os.GetObject(offerin)
        .OfferOutHeader = offerouttothis
      End With
    Next
    os.CommitChanges()
  End Sub

  ''' <summary>
  ''' Offers every incoming-offer row without a filter, so the user can pick rows from any incoming
  ''' offer.
  ''' </summary>
  Private Sub aOfferOutHeader_ImportOfferInRows_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aOfferOutHeader_ImportOfferInRows.CustomizePopupWindowParams
    Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)

    Dim coll As CollectionSource = New CollectionSource(os, GetType(OfferInRows))

    e.View = Application.CreateListView("OfferInRows_ListView", coll, False)
  End Sub

  ''' <summary>
  ''' Copies each selected incoming-offer row into a new outgoing row on the master offer: type,
  ''' groups, product, texts, quantity, lookups, sums and final prices. List prices and RowIndex are
  ''' not set. Nothing is done when there is no master offer.
  ''' </summary>
  Private Sub aOfferOutHeader_ImportOfferInRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aOfferOutHeader_ImportOfferInRows.Execute
    Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim offerouttothis As OfferOutHeader = TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, OfferOutHeader)
    If Not offerouttothis Is Nothing Then
      If e.PopupWindow.View.SelectedObjects.Count > 0 Then
        For Each offerinrow As OfferInRows In e.PopupWindow.View.SelectedObjects
          Dim offeroutrow As OfferOutRows = New OfferOutRows(os.Session)
            With offeroutrow
            .OfferOutHeader = offerouttothis

            .RowType = offerinrow.RowType
            .RowGroup1 = offerinrow.RowGroup1
            .RowGroup2 = offerinrow.RowGroup2

            .Product = os.GetObject(offerinrow.Product)
            .Installation = os.GetObject(offerinrow.Installation)
            .ShortName = offerinrow.ShortName
            .Description = offerinrow.Description
            .DescriptionPrivate = offerinrow.DescriptionPrivate
            .QTT = offerinrow.QTT
            .QualityOption = os.GetObject(offerinrow.QualityOption)
            .Units = os.GetObject(offerinrow.Units)
            .VAT = os.GetObject(offerinrow.VAT)

            .SumPriceHUF = offerinrow.SumPriceHUF
            .SumPriceDEV = offerinrow.SumPriceDEV

            .FinalPriceHUF = offerinrow.FinalPriceHUF
            .FinalPriceDEV = offerinrow.FinalPriceDEV
          End With

          Next
      End If
      os.CommitChanges()
    End If
  End Sub

End Class

' Drives the lead, opportunity, activity, task and documentation views: it decides per view which
' actions are usable, and it implements the actions that qualify or disqualify a lead, create and
' complete activities and tasks, open related records, edit documentation in bulk and open a
' stored file. OnActivated first switches this controller's four view-specific actions off, then
' turns some back on and disables built-in new, delete, link or clone controllers for specific
' view IDs. OnDeactivated turns those built-in controllers back on for the same IDs, so the
' frame's shared controllers do not keep the restrictions. Popup actions work in pairs:
' CustomizePopupWindowParams builds a parameter object in a fresh object space, and Execute reads
' it back from e.PopupWindow.View and writes into the current view's object space. Actions that
' open an editor for a new or existing record give it its own object space, so it is saved apart
' from the calling view.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Xpo
Imports System.IO

Partial Public Class CRM_LeadsVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' The action fields handled below (aQualifiedLeads, aCRMTaskCompleted and the others) are set
    ''' up by InitializeComponent in the designer part of this partial class, so it must run before
    ''' RegisterActions adds them to the controller.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        ' Register your components here.
        Me.RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        ' Every Active.SetItemValue call here uses the empty key, so a later True for the same
        ' controller or action overwrites the earlier False instead of adding a second entry.
        ' Frame.GetController(Of CRM_LeadsVC) resolves to this controller's instance in the
        ' current frame.
        MyBase.OnActivated()
        'Tiltások alapból
        Frame.GetController(Of CRM_LeadsVC).aCRMTaskCompleted.Active.SetItemValue("", False)
        Frame.GetController(Of CRM_LeadsVC).aCRMCreateTaskwithActivity.Active.SetItemValue("", False)
        Frame.GetController(Of CRM_LeadsVC).aEdit_CRM_Leads_Activity.Active.SetItemValue("", False)
        Frame.GetController(Of CRM_LeadsVC).aOpenCRM_Opportunities.Active.SetItemValue("", False)
        ' Deleting leads from the root list is switched off; OnDeactivated switches the delete
        ' controller back on for the same view ID.
        If View.Id = "CRM_Leads_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
        End If
        If View.Id = "CRM_Leads_DetailView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            ' This is the only view ID where the task-with-activity popup is enabled. Because the
            ' defaults above reset it to False on every activation, it does not stay on when the
            ' controller later activates for another view.
            Frame.GetController(Of CRM_LeadsVC).aCRMCreateTaskwithActivity.Active.SetItemValue("", True)
        End If

        ' Pre-fills the opportunity's CustomersFrom only when exactly one CustomersFrom record
        ' exists ("1=1" matches every record). With zero or several records the field is left
        ' unchanged. Assigning it changes the view's object space, so the opportunity shows as
        ' modified.
        If View.Id = "CRM_Opportunities_DetailView" Then
            Dim ObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            Dim CustoemrsFrom = ObjectSpace.CreateCollection(GetType(CustomersFrom), CriteriaOperator.Parse("1=1"))
            If CustoemrsFrom.Count = 1 Then
                ' In a detail view, SelectedObjects(0) is the object being displayed.
                Dim CRM_Opportunities = TryCast(View.SelectedObjects(0), CRM_Opportunities)
                CRM_Opportunities.CustomersFrom = TryCast(CustoemrsFrom(0), CustomersFrom)
            End If
        End If
        ' In the task list the built-in Task.MarkCompleted action is replaced by
        ' aCRMTaskCompleted, which also records results and a follow-up activity. Opening the
        ' related opportunity or lead is enabled here as well.
        If View.Id = "CRM_Leads_Activity_Task_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ObjectMethodActionsViewController).Actions("Task.MarkCompleted").Active.SetItemValue("", False)
            Frame.GetController(Of CRM_LeadsVC).aCRMTaskCompleted.Active.SetItemValue("", True)
            Frame.GetController(Of CRM_LeadsVC).aOpenCRM_Opportunities.Active.SetItemValue("", True)
        End If
        ' Activities nested under a lead cannot be created, linked or deleted through the built-in
        ' controllers here; editing goes through aEdit_CRM_Leads_Activity, which refuses email
        ' activities.
        If View.Id = "CRM_Leads_CRM_Leads_Activity_ListView" Then
            Frame.GetController(Of CRM_LeadsVC).aEdit_CRM_Leads_Activity.Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
        End If
        ' Opportunities nested under a lead are shown read-only with respect to creating, linking
        ' and deleting.
        If View.Id = "CRM_Leads_CRM_Opportunity_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
        End If
        ' Tasks nested under an activity follow the same replacement as the task list: built-in
        ' MarkCompleted off, aCRMTaskCompleted on.
        If View.Id = "CRM_Leads_Activity_CRM_Leads_Activity_Task_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ObjectMethodActionsViewController).Actions("Task.MarkCompleted").Active.SetItemValue("", False)
            Frame.GetController(Of CRM_LeadsVC).aCRMTaskCompleted.Active.SetItemValue("", True)
        End If
        If View.Id = "CRM_Leads_CRMNote_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
        End If
        ' Documentation nested under a lead cannot be linked, cloned or deleted with the built-in
        ' actions.
        If View.Id = "CRM_Leads_CRM_LeadsDocumentation_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
        End If
    End Sub
    ''' <summary>
    ''' Restores the built-in controllers disabled in OnActivated, keyed on the same view IDs and
    ''' the same empty key. For this controller's own actions the False values written here are
    ''' reset anyway, because OnActivated always starts from all four switched off.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "CRM_Leads_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "CRM_Leads_DetailView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "CRM_Leads_CRM_Leads_Activity_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "CRM_Leads_CRM_Opportunity_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "CRM_Leads_Activity_CRM_Leads_Activity_Task_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ObjectMethodActionsViewController).Actions("Task.MarkCompleted").Active.SetItemValue("", True)
            Frame.GetController(Of CRM_LeadsVC).aCRMTaskCompleted.Active.SetItemValue("", False)
        End If
        If View.Id = "CRM_Leads_Activity_Task_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ObjectMethodActionsViewController).Actions("Task.MarkCompleted").Active.SetItemValue("", True)
            Frame.GetController(Of CRM_LeadsVC).aCRMTaskCompleted.Active.SetItemValue("", False)
            Frame.GetController(Of CRM_LeadsVC).aOpenCRM_Opportunities.Active.SetItemValue("", False)
        End If
        If View.Id = "CRM_Leads_CRMNote_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
        End If
        If View.Id = "CRM_Leads_CRM_LeadsDocumentation_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
        End If
    End Sub

    ''' <summary>
    ''' The popup edits a new CRM_Leads_Qualification held in its own object space. Its Customers,
    ''' Contact and CreateOpportunities flags are what aQualifiedLeads_Execute reads to decide which
    ''' records to build.
    ''' </summary>
    Private Sub aQualifiedLeads_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aQualifiedLeads.CustomizePopupWindowParams
        Dim os = Application.CreateObjectSpace
        Dim CRM_Leads_Qualification = os.CreateObject(Of CRM_Leads_Qualification)()
        e.View = Application.CreateDetailView(os, "CRM_Leads_Qualification_DetailView", False, CRM_Leads_Qualification)
    End Sub

    ''' <summary>
    ''' Converts the selected lead into a customer, a contact and optionally an opportunity inside
    ''' the lead view's object space, then commits once and closes the view. The lookups run first,
    ''' and both required master records are checked before anything is changed.
    ''' </summary>
    Private Sub aQualifiedLeads_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aQualifiedLeads.Execute
        Dim CRM_Leads_Qualification = TryCast(e.PopupWindow.View.SelectedObjects(0), CRM_Leads_Qualification)
        Dim ObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim CRM_Leads = TryCast(Me.View.SelectedObjects(0), CRM_Leads)
        ' FindObject returns a single match, so if several GL parameters are flagged
        ' DefaultforBusiness this criterion does not say which one is used.
        Dim GL_Parameter = ObjectSpace.FindObject(Of CustomersGLParameters)(CriteriaOperator.Parse("DefaultforBusiness=True"))
        Dim CRM_Opportunity As CRM_Opportunities = Nothing
        ' An existing customer is reused only when ZIP, city and street all equal the lead's
        ' values. A lead that differs in any one of the three produces a new customer when the
        ' Customers option is set.
        Dim Customer = ObjectSpace.FindObject(Of Customers)(CriteriaOperator.Parse("Address1.ZipPostal=? AND Address1.City=? AND Address1.Street=?", CRM_Leads.ZIP, CRM_Leads.City, CRM_Leads.Street1))
        ' An existing contact is reused by exact email match, and its names are then overwritten
        ' with the lead's.
        Dim Contact = ObjectSpace.FindObject(Of Contacts)(CriteriaOperator.Parse("Email=?", CRM_Leads.EMail))
        Dim Address As DevExpress.Persistent.BaseImpl.Address
        Dim PhoneNumber As DevExpress.Persistent.BaseImpl.PhoneNumber
        ' Picks a low-probability master record in the range above 0 up to 30: a record with
        ' Probability 30 qualifies, while 0 or 31 does not.
        Dim CRM_Opportunities_Probability = ObjectSpace.FindObject(Of CRM_Opportunities_Probability)(CriteriaOperator.Parse("Probability<=30 and Probability>0"))
        ' Rollback discards all pending changes in the lead view's object space, including unsaved
        ' edits to the lead, before the error is raised.
        If GL_Parameter Is Nothing Then
            ObjectSpace.Rollback()
            Throw New Exception("*Nincs beállítva főkönyvi kategória !")
        End If
        If CRM_Opportunities_Probability Is Nothing Then
            ObjectSpace.Rollback()
            Throw New Exception("*Nincs beállítva CRM valószínűség törzs !")
        End If
        ' Opportunity creation is nested inside this branch. If CreateOpportunities is ticked
        ' without Customers, no opportunity is made and no view opens after the commit.
        If CRM_Leads_Qualification.Customers Then
            If Customer Is Nothing Then
                Customer = ObjectSpace.CreateObject(Of Customers)()
                Address = ObjectSpace.CreateObject(Of DevExpress.Persistent.BaseImpl.Address)()
                Address.ZipPostal = CRM_Leads.ZIP
                Address.Country = CRM_Leads.Country
                Address.City = CRM_Leads.City
                Address.Street = CRM_Leads.Street1
                Customer.Address1 = Address
            Else
                ' The match above already required equal ZIP, city and street, so the main new
                ' value written to a reused customer's address is Country.
                Customer.Address1.ZipPostal = CRM_Leads.ZIP
                Customer.Address1.Country = CRM_Leads.Country
                Customer.Address1.City = CRM_Leads.City
                Customer.Address1.Street = CRM_Leads.Street1
            End If

            ' Name, full name and GL category are overwritten on reused customers as well as new
            ' ones.
            Customer.Name = CRM_Leads.CompanyName
            Customer.FullName = CRM_Leads.CompanyName
            Customer.CustomersGLParameters = GL_Parameter
            Customer.CRM_Leads = CRM_Leads
            CRM_Leads.LeadStatus = eLeadStatus.Qualified
            If CRM_Leads_Qualification.CreateOpportunities Then
                CRM_Opportunity = ObjectSpace.CreateObject(Of CRM_Opportunities)()
                CRM_Opportunity.Customers = Customer
                CRM_Opportunity.CRM_Leads = CRM_Leads
                CRM_Opportunity.CRM_Opportunities_Probability = CRM_Opportunities_Probability
                ' The percentage is copied as a value next to the probability reference, so the
                ' opportunity holds both.
                CRM_Opportunity.Probability = CRM_Opportunities_Probability.Probability
            End If
        End If

        If CRM_Leads_Qualification.Contact Then
            If Contact Is Nothing Then
                Contact = ObjectSpace.CreateObject(Of Contacts)()
            End If
            Contact.FirstName = CRM_Leads.FirstName
            Contact.LastName = CRM_Leads.LastName
            Contact.Email = CRM_Leads.EMail
            ' In Visual Basic a Nothing string compares equal to "", so a missing phone is skipped
            ' like an empty one. Each non-empty phone adds a new PhoneNumber, even when a reused
            ' contact already has the same number.
            If CRM_Leads.OfficePhone <> "" Then
                PhoneNumber = ObjectSpace.CreateObject(Of DevExpress.Persistent.BaseImpl.PhoneNumber)()
                PhoneNumber.PhoneType = "OfficePhone"
                PhoneNumber.Number = CRM_Leads.OfficePhone
                Contact.PhoneNumbers.Add(PhoneNumber)
            End If
            If CRM_Leads.Fax <> "" Then
                PhoneNumber = ObjectSpace.CreateObject(Of DevExpress.Persistent.BaseImpl.PhoneNumber)()
                PhoneNumber.PhoneType = "Fax"
                PhoneNumber.Number = CRM_Leads.Fax
                Contact.PhoneNumbers.Add(PhoneNumber)
            End If
            If CRM_Leads.MobilePhone <> "" Then
                PhoneNumber = ObjectSpace.CreateObject(Of DevExpress.Persistent.BaseImpl.PhoneNumber)()
                PhoneNumber.PhoneType = "MobilePhone"
                PhoneNumber.Number = CRM_Leads.MobilePhone
                Contact.PhoneNumbers.Add(PhoneNumber)
            End If
            If CRM_Leads.HomePhone <> "" Then
                PhoneNumber = ObjectSpace.CreateObject(Of DevExpress.Persistent.BaseImpl.PhoneNumber)()
                PhoneNumber.PhoneType = "HomePhone"
                PhoneNumber.Number = CRM_Leads.HomePhone
                Contact.PhoneNumbers.Add(PhoneNumber)
            End If
            If CRM_Leads.OtherPhone <> "" Then
                PhoneNumber = ObjectSpace.CreateObject(Of DevExpress.Persistent.BaseImpl.PhoneNumber)()
                PhoneNumber.PhoneType = "OtherPhone"
                PhoneNumber.Number = CRM_Leads.OtherPhone
                Contact.PhoneNumbers.Add(PhoneNumber)
            End If
            Contact.CRM_Leads = CRM_Leads
            CRM_Leads.LeadStatus = eLeadStatus.Qualified
            ' A contact is linked to the opportunity only when the Customers branch above has
            ' created one.
            If Not CRM_Opportunity Is Nothing Then
                CRM_Opportunity.Contacts = Contact
            End If
        End If
        ' One commit saves the customer, address, contact, phone numbers, opportunity and lead
        ' status together.
        ObjectSpace.CommitChanges()
        If CRM_Leads_Qualification.CreateOpportunities AndAlso Not CRM_Opportunity Is Nothing Then
            Dim xos = DirectCast(Application.CreateObjectSpace, XPObjectSpace)
            ' The opportunity opens in its own object space, so edits there are saved apart from
            ' the lead view. It opens only when the Customers branch has created CRM_Opportunity.
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(xos, "CRM_Opportunities_DetailView", True, xos.GetObject(Of CRM_Opportunities)(CRM_Opportunity))
        End If
        ' The lead view is closed after the commit, including when an opportunity editor is opened
        ' in its place.
        Me.View.Close()

    End Sub

    ''' <summary>
    ''' Disqualification is offered only for leads with no opportunities. Otherwise the
    ''' UserFriendlyException is caught at once and shown in a message box, together with any other
    ''' failure such as an empty selection, and e.View is then left unassigned.
    ''' </summary>
    Private Sub aDisQualifiedLeads_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aDisQualifiedLeads.CustomizePopupWindowParams
        Try
            Dim CRM_Leads = TryCast(Me.View.SelectedObjects(0), CRM_Leads)
            If CRM_Leads.CRM_Opportunity.Count = 0 Then
                Dim os = DirectCast(Application.CreateObjectSpace, XPObjectSpace)
                Dim CRM_Leads_DisQualification = os.CreateObject(Of CRM_Leads_DisQualification)()
                e.View = Application.CreateDetailView(os, "CRM_Leads_DisQualification_DetailView", False, CRM_Leads_DisQualification)
            Else
                Throw New DevExpress.ExpressApp.UserFriendlyException("Nem lehet visszaminõsíteni a regisztrációt, mert létezik CRM ügye!")
            End If


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Only the lead's status is changed here, in the lead view's object space. Nothing is
    ''' committed in this handler, so the change stays pending in that view.
    ''' </summary>
    Private Sub aDisQualifiedLeads_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aDisQualifiedLeads.Execute
        Dim CRM_Leads_DisQualification = TryCast(e.PopupWindow.View.SelectedObjects(0), CRM_Leads_DisQualification)
        Dim ObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim CRM_Leads = TryCast(Me.View.SelectedObjects(0), CRM_Leads)
        ' CType converts by underlying numeric value, so DisQualificationLeadStatus values must
        ' line up with the matching eLeadStatus members.
        CRM_Leads.LeadStatus = CType(CRM_Leads_DisQualification.DisQualificationLeadStatus, eLeadStatus)
    End Sub

    ''' <summary>
    ''' Creates an activity for the master object of a nested list, which may be a lead or an
    ''' opportunity. For an opportunity, the lead is taken from the opportunity. Under any other
    ''' master, or with no master, the activity opens without links. Any failure, including a view
    ''' without a property collection source, ends in the message box.
    ''' </summary>
    Private Sub aCreate_CRM_Leads_Activity_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCreate_CRM_Leads_Activity.Execute

        Try
            ' A separate object space lets the new activity open as a root detail view that is
            ' saved on its own, apart from the list it was started from.
            Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim lv As ListView = TryCast(Me.View, ListView)
            Dim pcs As PropertyCollectionSource = TryCast(lv.CollectionSource, PropertyCollectionSource)
            Dim opportunity = TryCast(pcs.MasterObject, CRM_Opportunities)
            Dim lead = TryCast(pcs.MasterObject, CRM_Leads)

            Dim activ As CRM_Leads_Activity = os.CreateObject(Of CRM_Leads_Activity)()
            If Not lead Is Nothing Then
                ' GetObject brings the master objects into the new object space; references must
                ' belong to the same object space as the activity.
                activ.CRM_Leads = os.GetObject(Of CRM_Leads)(lead)
                activ.HRPerson = os.GetObject(Of HRPerson)(lead.HRPerson)
            ElseIf Not opportunity Is Nothing Then
                activ.CRM_Leads = os.GetObject(Of CRM_Leads)(opportunity.CRM_Leads)
                activ.HRPerson = os.GetObject(Of HRPerson)(opportunity.HRPerson)
                activ.CRM_Opportunities = os.GetObject(Of CRM_Opportunities)(opportunity)
            End If

            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "CRM_Leads_Activity_DetailView", True, activ)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try

    End Sub

    ''' <summary>
    ''' Requires an activity as the master of the nested list. The new task is linked to that
    ''' activity's copy in a fresh object space and opened for editing. Without an activity master
    ''' the exception is raised to the caller, not caught here.
    ''' </summary>
    Private Sub aCreate_CRM_Leads_Activity_Task_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCreate_CRM_Leads_Activity_Task.Execute

        Dim lv As ListView = TryCast(Me.View, ListView)
        Dim pcs As PropertyCollectionSource = TryCast(lv.CollectionSource, PropertyCollectionSource)
        Dim Activity = TryCast(pcs.MasterObject, CRM_Leads_Activity)
        If Not Activity Is Nothing Then

            Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim activ As CRM_Leads_Activity_Task = os.CreateObject(Of CRM_Leads_Activity_Task)()
            activ.CRM_Leads_Activity = os.GetObject(Of CRM_Leads_Activity)(Activity)

            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "CRM_Leads_Activity_Task_DetailView", True, activ)
        Else
            Throw New Exception("*Nincs kiválasztott aktivitás !")
        End If
    End Sub

    ''' <summary>
    ''' Offers the completion popup only for a selected task that is not yet Completed. The popup's
    ''' object space is rolled back before each refusal is thrown. A selected object that is not a
    ''' CRM_Leads_Activity_Task leaves e.View unassigned.
    ''' </summary>
    Private Sub aCRMTaskCompleted_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCRMTaskCompleted.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim oos = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        If Me.View.SelectedObjects.Count > 0 Then
            Dim task = TryCast(Me.View.SelectedObjects(0), CRM_Leads_Activity_Task)
            If Not task Is Nothing Then
                If task.Status <> DevExpress.Persistent.Base.General.TaskStatus.Completed Then
                    Dim aktivPanel = os.CreateObject(Of CRM_Leads_Actvity_Completed_Popup)()
                    e.View = Application.CreateDetailView(os, "CRM_Leads_Actvity_Completed_Popup_DetailView", False, aktivPanel)
                Else
                    os.Rollback()
                    Throw New Exception("*A feladat már befejezett státuszban van!")
                End If
            End If
        Else
            os.Rollback()
            Throw New Exception("*Nincs kiválasztott sor!")
        End If
    End Sub

    ''' <summary>
    ''' Completing a task writes a follow-up activity in the task's own object space. Its data comes
    ''' from the task's parent activity if there is one, otherwise from the task itself and its
    ''' opportunity. The popup text is then stored as the task's results, and a single commit saves
    ''' both records.
    ''' </summary>
    Private Sub aCRMTaskCompleted_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCRMTaskCompleted.Execute

        Dim oos = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim Task_Actvity_Completed_Popup = TryCast(e.PopupWindow.View.SelectedObjects(0), CRM_Leads_Actvity_Completed_Popup)
        Dim CRM_Leads_Activity_Task = TryCast(Me.View.SelectedObjects(0), CRM_Leads_Activity_Task)
        Dim activ As CRM_Leads_Activity = oos.CreateObject(Of CRM_Leads_Activity)()


        If Not CRM_Leads_Activity_Task.CRM_Leads_Activity Is Nothing Then
            activ.CRM_Leads = CRM_Leads_Activity_Task.CRM_Leads_Activity.CRM_Leads
            activ.CRM_Opportunities = CRM_Leads_Activity_Task.CRM_Leads_Activity.CRM_Opportunities
            ' The popup text goes first, then the earlier description: for example, "Called back"
            ' and "First call" become "Called back", a line break, then "First call".
            activ.Description = Task_Actvity_Completed_Popup.Description + vbNewLine + CRM_Leads_Activity_Task.CRM_Leads_Activity.Description
            activ.EventType = CRM_Leads_Activity_Task.CRM_Leads_Activity.EventType
            activ.Status = CRM_Leads_Activity_Task.CRM_Leads_Activity.Status
            activ.Subject = CRM_Leads_Activity_Task.CRM_Leads_Activity.Subject
        Else
            ' This branch takes the lead from the task's opportunity, so a task without a parent
            ' activity must have CRM_Opportunities set.
            activ.CRM_Leads = CRM_Leads_Activity_Task.CRM_Opportunities.CRM_Leads
            activ.CRM_Opportunities = CRM_Leads_Activity_Task.CRM_Opportunities
            activ.Description = Task_Actvity_Completed_Popup.Description + vbNewLine + CRM_Leads_Activity_Task.Description
            activ.EventType = eEventType.eBusinessDirectory
            ' The task's status is stored as its integer value. Because the task is marked
            ' Completed only further down, this copies the status it had before completion.
            activ.Status = CInt(CRM_Leads_Activity_Task.Status)
            activ.Subject = CRM_Leads_Activity_Task.Subject
        End If

        ' The current user is reloaded by key through this object space's session, so the
        ' reference belongs to the same session as the new activity.
        activ.UserCreated = oos.Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(oos.Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))

        CRM_Leads_Activity_Task.Results = Task_Actvity_Completed_Popup.Description
        CRM_Leads_Activity_Task.Status = DevExpress.Persistent.Base.General.TaskStatus.Completed
        oos.CommitChanges()
        ' Refresh reloads the list so the completed status and the new activity show after the
        ' commit.
        Me.View.Refresh()

    End Sub

    ''' <summary>
    ''' The popup collects the subject, description, event type, responsible person and due date
    ''' used to create an activity and its first task together.
    ''' </summary>
    Private Sub aCRMCreateTaskwithActivity_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCRMCreateTaskwithActivity.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim Task_task_activ = os.CreateObject(Of CRM_Leads_Activity_Task_Popup)()
        e.View = Application.CreateDetailView(os, "CRM_Leads_Activity_Task_Popup_DetailView", False, Task_task_activ)
    End Sub

    ''' <summary>
    ''' Builds an activity and a task, linked in both directions, in the current view's object
    ''' space, then commits and refreshes. The current object may be a lead or an opportunity. The
    ''' popup must have an HRPerson, because its Oid is read unconditionally.
    ''' </summary>
    Private Sub aCRMCreateTaskwithActivity_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCRMCreateTaskwithActivity.Execute

        Dim os = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim task_task_activ = TryCast(e.PopupWindow.View.SelectedObjects(0), CRM_Leads_Activity_Task_Popup)
        Dim CRM_Leads = TryCast(Me.View.SelectedObjects(0), CRM_Leads)
        ' Both casts use the same object, so at most one is non-null. In the lead branch
        ' CRM_Opportunity is therefore Nothing, and the activity gets no opportunity.
        Dim CRM_Opportunity = TryCast(Me.View.SelectedObjects(0), CRM_Opportunities)

        If CRM_Leads IsNot Nothing Then
            Dim activ As CRM_Leads_Activity = os.CreateObject(Of CRM_Leads_Activity)()
            Dim Task As CRM_Leads_Activity_Task = os.CreateObject(Of CRM_Leads_Activity_Task)()
            activ.CRM_Leads = CRM_Leads
            activ.CRM_Opportunities = CRM_Opportunity
            activ.CRM_Leads_Activity_Task.Add(Task)
            activ.Description = task_task_activ.Description
            activ.EventType = task_task_activ.EventType
            ' The popup's HRPerson belongs to the popup's object space, so it is looked up again
            ' by Oid to get the instance in this one.
            activ.HRPerson = os.FindObject(Of HRPerson)(CriteriaOperator.Parse("Oid=?", task_task_activ.HRPerson.Oid))
            activ.Subject = task_task_activ.Subject
            Task.CRM_Leads_Activity = activ
            Task.Description = task_task_activ.Description
            Task.DueDate = task_task_activ.DueDate
            Task.HRPerson = os.FindObject(Of HRPerson)(CriteriaOperator.Parse("Oid=?", task_task_activ.HRPerson.Oid))
            Task.Subject = task_task_activ.Subject
            ' The start date comes from GeneralFunction.GetSQLTime for this session, while the due
            ' date comes from the popup.
            Task.StartDate = GeneralFunction.GetSQLTime(os.Session)
            os.CommitChanges()
        ElseIf CRM_Opportunity IsNot Nothing Then
            Dim activ As CRM_Leads_Activity = os.CreateObject(Of CRM_Leads_Activity)()
            Dim Task As CRM_Leads_Activity_Task = os.CreateObject(Of CRM_Leads_Activity_Task)()
            ' An opportunity without a lead gets a new lead marked Qualified, built from the
            ' opportunity's customer, which therefore must be set. Its text fields are filled with
            ' "-" so they are not left empty. The new lead is linked from the customer, the
            ' opportunity and the activity.
            If CRM_Opportunity.CRM_Leads Is Nothing Then
                Dim CRMLead As CRM_Leads = os.CreateObject(Of CRM_Leads)()
                CRMLead.LeadStatus = eLeadStatus.Qualified
                CRMLead.Customers = os.GetObject(Of Customers)(CRM_Opportunity.Customers)
                CRM_Opportunity.Customers.CRM_Leads = CRMLead
                CRMLead.CompanyName = CRMLead.Customers.FullName
                CRMLead.Topic = CRMLead.Customers.FullName
                CRMLead.EMail = "-"
                CRMLead.MobilePhone = "-"
                CRMLead.LastName = "-"
                CRMLead.FirstName = "-"
                ' The first-meet source is the record flagged DefaultforBusiness; it stays Nothing
                ' if none is flagged.
                CRMLead.CRM_FirstMeet = os.FindObject(Of CRM_FirstMeet)(CriteriaOperator.Parse("DefaultforBusiness=True"))
                activ.CRM_Leads = CRMLead
                CRM_Opportunity.CRM_Leads = CRMLead
            Else
                activ.CRM_Leads = CRM_Opportunity.CRM_Leads
            End If
            activ.CRM_Opportunities = CRM_Opportunity
            activ.Description = task_task_activ.Description
            activ.EventType = task_task_activ.EventType
            activ.HRPerson = os.FindObject(Of HRPerson)(CriteriaOperator.Parse("Oid=?", task_task_activ.HRPerson.Oid))
            activ.Subject = task_task_activ.Subject
            activ.CRM_Leads_Activity_Task.Add(Task)
            Task.CRM_Leads_Activity = activ
            Task.Description = task_task_activ.Description
            Task.DueDate = task_task_activ.DueDate
            Task.HRPerson = os.FindObject(Of HRPerson)(CriteriaOperator.Parse("Oid=?", task_task_activ.HRPerson.Oid))
            Task.Subject = task_task_activ.Subject
            Task.StartDate = GeneralFunction.GetSQLTime(os.Session)
            os.CommitChanges()
        End If
        Me.View.Refresh()
    End Sub

    ''' <summary>
    ''' Opens the selected activity for editing in a separate object space, except for incoming or
    ''' outgoing email activities, which throw instead. At least one row must be selected, because
    ''' SelectedObjects(0) is read first.
    ''' </summary>
    Private Sub aEdit_CRM_Leads_Activity_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aEdit_CRM_Leads_Activity.Execute
        Dim os = DirectCast(Application.CreateObjectSpace, XPObjectSpace)
        Dim activ = TryCast(Me.View.SelectedObjects(0), CRM_Leads_Activity)
        If Not activ Is Nothing Then
            ' With Boolean operands, And evaluates both comparisons; the editor opens only when
            ' the event type is neither eEMailIn nor eEmailOut.
            If Not activ.EventType = eEventType.eEMailIn And Not activ.EventType = eEventType.eEmailOut Then
                e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "CRM_Leads_Activity_DetailView", True, os.GetObject(Of CRM_Leads_Activity)(activ))
            Else
                Throw New Exception("*Email-el kapcsolatos aktivitást nem lehet szerkeszteni!")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the record related to the selected task, in this order: the parent activity's
    ''' opportunity; otherwise the activity's lead, but only while that lead is not Qualified;
    ''' otherwise, when the task has no activity, the task's own opportunity. When none of these
    ''' applies, no view is opened.
    ''' </summary>
    Private Sub aOpenCRM_Opportunities_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aOpenCRM_Opportunities.Execute
        Dim oos = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim os = DirectCast(Application.CreateObjectSpace, XPObjectSpace)
        Dim task = TryCast(Me.View.SelectedObjects(0), CRM_Leads_Activity_Task)
        If Not task Is Nothing Then
            If Not task.CRM_Leads_Activity Is Nothing Then
                If Not task.CRM_Leads_Activity.CRM_Opportunities Is Nothing Then
                    e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "CRM_Opportunities_DetailView", True, os.GetObject(Of CRM_Opportunities)(task.CRM_Leads_Activity.CRM_Opportunities))
                ElseIf Not task.CRM_Leads_Activity.CRM_Leads Is Nothing Then
                    If task.CRM_Leads_Activity.CRM_Leads.LeadStatus <> eLeadStatus.Qualified Then
                        e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "CRM_Leads_DetailView", True, os.GetObject(Of CRM_Leads)(task.CRM_Leads_Activity.CRM_Leads))
                    End If
                End If
            Else
                If Not task.CRM_Opportunities Is Nothing Then
                    e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "CRM_Opportunities_DetailView", True, os.GetObject(Of CRM_Opportunities)(task.CRM_Opportunities))
                End If
            End If
        End If
    End Sub

    Public Sub aCRM_LeadsDocumentation_ChangeGroup_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCRM_LeadsDocumentation_ChangeGroup.CustomizePopupWindowParams
        Try

            Dim os = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
            Dim ChangeFileAttachment_PopUp = os.CreateObject(Of ChangeFileAttachment_PopUp)()
            e.View = Application.CreateDetailView(os, "ChangeFileAttachment_PopUp_DetailView", True, ChangeFileAttachment_PopUp)
            e.View.Tag = e.Action.Id

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Hiba")
        End Try
    End Sub

    ''' <summary>
    ''' Applies the popup's values to every selected documentation row, but only for fields whose
    ''' Change flag is ticked. For example, with only ChangeStatus set, each row gets the new Status
    ''' and keeps its row groups. All rows are saved with one commit. An error anywhere is shown in
    ''' a message box, and any assignments already made stay uncommitted in the view's object space.
    ''' </summary>
    Public Sub aCRM_LeadsDocumentation_ChangeGroup_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCRM_LeadsDocumentation_ChangeGroup.Execute
        Try
            Dim os = DirectCast(Me.View.ObjectSpace, XPObjectSpace)
            Dim changedFileAttachment_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), ChangeFileAttachment_PopUp)
            For Each CRM_LeadsDocumentation As CRM_LeadsDocumentation In Me.View.SelectedObjects
                If changedFileAttachment_PopUp.ChangeStatus Then
                    CRM_LeadsDocumentation.Status = changedFileAttachment_PopUp.Status
                End If
                If changedFileAttachment_PopUp.ChangeRowGroup1 Then
                    CRM_LeadsDocumentation.RowGroup1 = changedFileAttachment_PopUp.RowGroup1
                End If
                If changedFileAttachment_PopUp.ChangeRowGroup2 Then
                    CRM_LeadsDocumentation.RowGroup2 = changedFileAttachment_PopUp.RowGroup2
                End If
            Next
            os.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Hiba")
        End Try
    End Sub

    ''' <summary>
    ''' Takes the selected documents out of the documentation collection of the lead behind the
    ''' master opportunity, by calling Remove on the collection rather than Delete, then commits.
    ''' Under a master that is not an opportunity nothing is removed, but the commit still runs. The
    ''' opportunity's CRM_Leads must be set.
    ''' </summary>
    Private Sub aCRM_LeadsDocumentation_Remove_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCRM_LeadsDocumentation_Remove.Execute
        Try
            Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            Dim lv As ListView = TryCast(Me.View, ListView)
            Dim pcs As PropertyCollectionSource = TryCast(lv.CollectionSource, PropertyCollectionSource)
            Dim oppoturnity = TryCast(pcs.MasterObject, CRM_Opportunities)
            For Each activ As CRM_LeadsDocumentation In e.SelectedObjects
                If Not oppoturnity Is Nothing Then
                    oppoturnity.CRM_Leads.CRM_LeadsDocumentation.Remove(activ)
                End If
            Next
            os.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Treats the selected task's MasterKey as the Oid of a BusinessDirectory entry. If that entry
    ''' exists and is not a folder, its stored file is written to the temp directory and opened with
    ''' the program associated with its type.
    ''' </summary>
    Private Sub aCRM_Leads_Activity_Task_OpenBusinessDirectory_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCRM_Leads_Activity_Task_OpenBusinessDirectory.Execute
        Dim os = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim task = TryCast(Me.View.SelectedObjects(0), CRM_Leads_Activity_Task)
        Dim bd As BusinessDirectory = os.FindObject(Of BusinessDirectory)(CriteriaOperator.Parse("Oid=?", task.MasterKey))
        If Not bd Is Nothing Then
            If Not bd.IsFolder Then
                ' Path.GetFileName keeps only the name part of the stored file name, so the copy
                ' always lands directly in the temp directory.
                Dim FilePath As String = Path.Combine(Path.GetTempPath(), Path.GetTempPath(), Path.GetFileName(bd.FileData.FileName))
                ' FileMode.Create overwrites an existing temp file of the same name, so reopening
                ' a document replaces the earlier copy.
                Dim fileStream As Stream = New FileStream(FilePath, FileMode.Create)
                bd.FileData.SaveToStream(fileStream)
                ' The stream is closed before Process.Start, so the opening program finds the file
                ' complete and not held open by this one.
                fileStream.Close()
                System.Diagnostics.Process.Start(FilePath)
            End If
        End If
    End Sub

End Class

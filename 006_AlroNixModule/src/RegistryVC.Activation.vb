' Sets up the registry screens each time a view opens: actions are shown or hidden, dialog and
' list events are wired, and new rows are filled with defaults. OnActivated first switches off
' several RegistryVC actions, then runs a series of checks on View.Id, so one view can match more
' than one block. Task-row lists under a task's form store the task Oid per object space in
' GLOBAL_RegistryTask_Current_Oid. The RegistryRowsFinancialControlling, RegistryBankTransfer and
' RegistryRowsFinancial detail views opened later in that object space read it back to find the
' task's RegistryHeader.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.Security
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.Persistent.Validation
Imports System.Linq
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Model.Core
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Validation.AllContextsView

Partial Public Class RegistryVC
    Inherits ViewController

    ''' <summary>
    ''' Every Active.SetItemValue call here uses the same key, so a later call for an action
    ''' replaces an earlier one. That is how a view-specific True turns back on an action that the
    ''' resets near the top switched off.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        If selection_RegistryVC.Count = 0 Then

        End If

        ' Only this popup's dialog gets the handler, which runs before its Accept action executes.
        If View.Id = "RegistryTaskGoToNewtStepWithGLAccount_DetailView" Then
            AddHandler Frame.GetController(Of DialogController)().AcceptAction.Executing, AddressOf RegistryTaskGoToNewtStepWithGLAccount_PopUp_AcceptAction_Executing
        End If

        ' The group next-step action stays hidden unless one of the two not-completed task lists
        ' turns it back on further down.
        Frame.GetController(Of RegistryVC)().aRegistryTaskGroupGotoNextStep.Active.SetItemValue("", False)

        ' From here on, a runtime error in any statement makes execution continue with the next
        ' statement, so a missing master object or controller doesn't stop the rest of activation.
        On Error Resume Next
        If View.Id <> "CRM_Opportunities_RegistryTask_ListView_Set" And View.Id <> "RegistryTask_DetailView" Then
        End If

        ' Sent-back is hidden by default and turned on again only for a saved RegistryHeader
        ' detail view at workflow step index 1.
        Frame.GetController(Of RegistryVC)().aDocumentSentBack.Active.SetItemValue("", False)

        ' Divide and merge stay off except in the two bank-transfer lists, which turn them back on
        ' below.
        Frame.GetController(Of RegistryVC)().aBankDivideRegistry.Active.SetItemValue("", False)
        Frame.GetController(Of RegistryVC)().aBankMergeRegistry.Active.SetItemValue("", False)
        Frame.GetController(Of RegistryVC)().aRegistrySetVATandNextStep.Active.SetItemValue("", False)

        If View.Id = "RegistryHeader_RegistryBankTransfer_ListView" Then

            ' In the bank-transfer list under a header, deletes go through
            ' RegistryBankTransfer_DeleteAction_Executing, which runs before the standard delete
            ' executes.
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of RegistryVC)().aBankDivideRegistry.Active.SetItemValue("", True)
            Frame.GetController(Of RegistryVC)().aBankMergeRegistry.Active.SetItemValue("", True)

            AddHandler Frame.GetController(Of DeleteObjectsViewController)().DeleteAction.Executing, AddressOf RegistryBankTransfer_DeleteAction_Executing

        End If

        ' This view Id is matched again further down, where the MasterObjectChanged handler is
        ' wired, so both blocks run for it.
        If View.Id = "RegistryRowsFinancialControlling_RegistryBankTransfer_ListView" Then
            Frame.GetController(Of RegistryVC)().aBankDivideRegistry.Active.SetItemValue("", True)
            Frame.GetController(Of RegistryVC)().aBankMergeRegistry.Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController)().DeleteAction.Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController)().NewObjectAction.Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
        End If

        If View.Id = "RegistryHeader_ListView" Then
            ' The role check uses the current user cast to IUserWithRoles, and only users in the
            ' Administrators role keep delete in the header list.
            If Not SecuritySystemHelper.IsUserInRole(TryCast(SecuritySystem.CurrentUser, IUserWithRoles), "Administrators") Then
                Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            End If
        End If

        If View.Id = "RegistryHeader_WorkFlowCollection_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
        End If
        If View.Id = "RegistryHeader_RegistryRowsFinancial_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
        End If

        If View.Id = "RegistryTasks_RegistryRowsFinancial_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)

            ' The list's collection source is a property collection, and its master object is the
            ' RegistryTasks row that owns the listed financial rows.
            Dim lv As ListView = TryCast(View, ListView)
            Dim cs As PropertyCollectionSource = TryCast(lv.CollectionSource, PropertyCollectionSource)

            Dim currentTaskRow As RegistryTasks = TryCast(cs.MasterObject, RegistryTasks)
            ' The task Oid is kept in a GeneralFunction member under this view's object space. The
            ' RegistryRowsFinancialControlling, RegistryBankTransfer and RegistryRowsFinancial
            ' detail views opened from the task's form share that object space and read it to
            ' default new rows, so one of the two task-row lists must have opened there first.
            GLOBAL_RegistryTask_Current_Oid(View.ObjectSpace) = currentTaskRow.Oid

            ' Or evaluates both sides. New and delete are offered only while the task is at an
            ' eCheckVAT step and the header still has a gross amount remaining. For example, with
            ' eCheckVAT and 150 remaining both are enabled, while with eCheckVAT and 0 remaining,
            ' or any other step type, both are hidden.
            If currentTaskRow.CurrentWorkflowSystemSteps.StepFinancialType <> eStepFinancialType.eCheckVAT Or currentTaskRow.RegistryHeader.BruttoAmountRemaining = 0 Then
                Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
                Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Else
                Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
                Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
            End If

        End If

        ' Records the task Oid just as the financial-row list does, so controlling rows opened
        ' from this list also pick up the task's header.
        If View.Id = "RegistryTasks_RegistryRowsFinancialControlling_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)

            Dim lv As ListView = TryCast(View, ListView)
            Dim cs As PropertyCollectionSource = TryCast(lv.CollectionSource, PropertyCollectionSource)

            Dim currentTaskRow As RegistryTasks = TryCast(cs.MasterObject, RegistryTasks)
            GLOBAL_RegistryTask_Current_Oid(View.ObjectSpace) = currentTaskRow.Oid
        End If
        If View.Id = "RegistryHeader_RegistryTasks_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
        End If
        If View.Id = "RegistryHeader_RegistryRowsFinancialControlling_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
        End If

        If View.Id = "RegistryHeader_RegistryFileData_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
        End If

        ' Same view Id as the block at 59. Here it subscribes to MasterObjectChanged, so
        ' MasterObject2_Changed runs whenever the list's owning object is replaced.
        If View.Id = "RegistryRowsFinancialControlling_RegistryBankTransfer_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)

            Dim lv As ListView = DirectCast(View, ListView)
            Dim cs As PropertyCollectionSource = TryCast(lv.CollectionSource, PropertyCollectionSource)
            AddHandler cs.MasterObjectChanged, AddressOf MasterObject2_Changed

        End If

        ' All four task lists are read-only for create, delete and clone, whether completed or
        ' not, full or filtered.
        If View.Id = "RegistryTasks_ListView_Completed_Full" Or View.Id = "RegistryTasks_ListView_Completed" Or View.Id = "RegistryTasks_ListView_Not_Completed_Full" Or View.Id = "RegistryTasks_ListView_Not_Completed" Then
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
        End If
        ' Only the not-completed lists offer moving a group of tasks to the next step, which
        ' undoes the reset at the top.
        If View.Id = "RegistryTasks_ListView_Not_Completed" Or View.Id = "RegistryTasks_ListView_Not_Completed_Full" Then
            Frame.GetController(Of RegistryVC)().aRegistryTaskGroupGotoNextStep.Active.SetItemValue("", True)
        End If

        If (View.Id = "RegistryHeader_ListView_Subcontractor") Then
            Frame.GetController(Of RegistryVC)().aPCICheck_RegistryHeader.Active.SetItemValue("", False)
            Frame.GetController(Of RegistryVC)().aRegistrySetTemplate.Active.SetItemValue("", False)
        End If

        If (View.Id = "RegistryRowsFinancialControllingTemplatePopup_RegistryHeader_ListView") Then
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)

            ' In the template popup list, actions from RegistryRowsFinancialControllingVC and
            ' record navigation are switched off along with the standard ones.
            Frame.GetController(Of RegistryRowsFinancialControllingVC)().aViewRegistryNoTask.Active.SetItemValue("", False)
            Frame.GetController(Of RegistryVC)().aPCICheck_RegistryHeader.Active.SetItemValue("", False)
            Frame.GetController(Of RegistryVC)().aRegistrySetTemplate.Active.SetItemValue("", False)
            Frame.GetController(Of RecordsNavigationController)().Active.SetItemValue("", False)
        End If

        ' This popup and DocumentSentBackView_DetailView share AcceptAction_Executing as their
        ' accept handler.
        If (View.Id = "RegistryRowsFinancialControlling_ReInvoicePopupWindow_DetailView") Then
            AddHandler Frame.GetController(Of DialogController)().AcceptAction.Executing, AddressOf AcceptAction_Executing
        End If

        If View.Id = "RegistryHeader_DetailView" Then
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of RegistryVC)().aRegistryStorno.Active.SetItemValue("", True)


            ' The detail view's first selected object is taken as the header whose editability and
            ' workflow step decide the actions.
            Dim currentHeader As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)
            Dim currentObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            ' A header that is not editable loses next-step, new and delete, and all three save
            ' actions, so it cannot be changed from this form.
            If Not currentHeader.IsEditable Then
                Frame.GetController(Of RegistryVC)().aRegistryGotoNextStep.Active.SetItemValue("", False)
                Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
                Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)

                Frame.GetController(Of ModificationsController)().SaveAction.Active.SetItemValue("", False)
                Frame.GetController(Of ModificationsController)().SaveAndCloseAction.Active.SetItemValue("", False)
                Frame.GetController(Of ModificationsController)().SaveAndNewAction.Active.SetItemValue("", False)

            Else
                Frame.GetController(Of RegistryVC)().aRegistryGotoNextStep.Active.SetItemValue("", True)
            End If
            ' Sent-back is offered only for a header already stored in the database whose current
            ' workflow step has StepIndex 1, and not for one still being created.
            If Not currentObjectSpace.IsNewObject(currentHeader) Then

                If currentHeader.CurrentWorkflowSystemSteps IsNot Nothing AndAlso currentHeader.CurrentWorkflowSystemSteps.StepIndex = 1 Then
                    Frame.GetController(Of RegistryVC)().aDocumentSentBack.Active.SetItemValue("", True)
                End If

            End If

        End If

        If View.Id = "RegistryTasks_DetailView" Then
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of RegistryVC)().aRegistryTaskGotoNextStep.Active.SetItemValue("", True)

            ' A completed task keeps delete hidden and also loses next-step, which was switched on
            ' just above.
            Dim currentTask As RegistryTasks = TryCast(View.SelectedObjects(0), RegistryTasks)

            If currentTask.Status = DevExpress.Persistent.Base.General.TaskStatus.Completed Then
                Frame.GetController(Of RegistryVC)().aRegistryTaskGotoNextStep.Active.SetItemValue("", False)
            End If
        Else

        End If

        If View.Id = "RegistryRows_Financial_RegistryRows_FinancialControlling" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
        End If

        ' Like with asterisks on both sides matches any Id that contains RegistryTask, which also
        ' covers the RegistryTasks lists and the RegistryTaskGoToNewtStep popup, so
        ' Task.MarkCompleted is hidden in all of them.
        If View.Id Like "*RegistryTask*" Then
            Dim aExpression As ObjectMethodActionsViewController = Frame.GetController(Of ObjectMethodActionsViewController)()

            Dim aMarkCompleted As ActionBase = aExpression.Actions("Task.MarkCompleted")

            aMarkCompleted.Active.SetItemValue("", False)
            If View.Id = "RegistryTasks_ListView_Not_Completed" Then
                ' The "ByUser" criterion limits the list to tasks assigned to the signed-in user's
                ' HRPerson, and the two lists split them by status. Assigning under the same key
                ' replaces the filter each time the view activates.
                DirectCast(View, ListView).CollectionSource.Criteria("ByUser") = CriteriaOperator.Parse("Status<>4 and HRPerson.User.UserName=?", SecuritySystem.CurrentUserName)
            End If
            If View.Id = "RegistryTasks_ListView_Completed" Then
                DirectCast(View, ListView).CollectionSource.Criteria("ByUser") = CriteriaOperator.Parse("Status=4 and HRPerson.User.UserName=?", SecuritySystem.CurrentUserName)
            End If
        End If

        If View.Id = "RegistryRowsFinancialControlling_DetailView" Then
            ' The COC action starts on and is turned off below only for rows whose ChoiceRowMode
            ' is eFromCertificate.
            Frame.GetController(Of RegistryVC)().aGenerateCOC.Active.SetItemValue("", True)
            Frame.GetController(Of ShowAllContextsController)().Action.Active.SetItemValue("", True)

            ' This applies only where a task-row list has recorded a task for this object space
            ' (the row is opened from a task's form). Otherwise the new row gets no header defaults.
            If GLOBAL_RegistryTask_Current_Oid.ContainsKey(View.ObjectSpace) Then

                Dim currentObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
                Dim currentRegistryRowsFinancialControlling As RegistryRowsFinancialControlling = TryCast(View.SelectedObjects(0), RegistryRowsFinancialControlling)
                ' The stored Oid is converted to a string and matched as a criteria parameter to
                ' load the task in this view's own object space.
                Dim currentRegistryTasks As RegistryTasks = currentObjectSpace.FindObject(Of RegistryTasks)(CriteriaOperator.Parse("Oid=?", GeneralFunction.GLOBAL_RegistryTask_Current_Oid(View.ObjectSpace).ToString))
                Dim currentRegistryHeader As RegistryHeader = currentRegistryTasks.RegistryHeader
                ' And evaluates both sides. Defaults are applied only to a row not yet saved, so
                ' opening an existing row never overwrites its header or amount.
                If Not currentRegistryHeader Is Nothing And currentObjectSpace.Session.IsNewObject(currentRegistryRowsFinancialControlling) Then
                    currentRegistryRowsFinancialControlling.RegistryHeader = currentRegistryHeader
                    ' The new row's amount starts at what is still unallocated on the header. For
                    ' example, a header with 1000 net remaining gives a new row Amount 1000.
                    currentRegistryRowsFinancialControlling.Amount = currentRegistryHeader.NettoAmountRemaining
                    ' UniqueObjects is copied only when the header has one, so a new row never
                    ' gets a header value of Nothing.
                    If Not currentRegistryHeader.UniqueObjects Is Nothing Then
                        currentRegistryRowsFinancialControlling.UniqueObjects = currentRegistryHeader.UniqueObjects
                    End If
                End If
                ' This check runs for both new and existing rows, so switching to eFromCertificate
                ' and reopening the row hides COC generation.
                If currentRegistryRowsFinancialControlling.ChoiceRowMode = eChoiceRowMode.eFromCertificate Then
                    Frame.GetController(Of RegistryVC)().aGenerateCOC.Active.SetItemValue("", False)
                Else
                    Frame.GetController(Of RegistryVC)().aGenerateCOC.Active.SetItemValue("", True)
                End If



                Dim detailView As DetailView = CType(View, DetailView)

                Dim viewItem1 As ViewItem = detailView.FindItem("ChoiceRowMode")



            End If
        End If

        If View.Id = "RegistryBankTransfer_DetailView" Then
            ' A new bank transfer opened from a task's form is linked to that task's header and
            ' gets no other defaults.
            If GLOBAL_RegistryTask_Current_Oid.ContainsKey(Me.View.ObjectSpace) And Me.View.ObjectSpace.IsNewObject(Me.View.SelectedObjects(0)) Then
                Dim currentObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
                Dim currentRegistryBankTransfer As RegistryBankTransfer = TryCast(Me.View.SelectedObjects(0), RegistryBankTransfer)
                Dim currentRegistryTasks As RegistryTasks = currentObjectSpace.FindObject(Of RegistryTasks)(CriteriaOperator.Parse("Oid=?", GLOBAL_RegistryTask_Current_Oid(Me.View.ObjectSpace)))
                currentRegistryBankTransfer.RegistryHeader = currentRegistryTasks.RegistryHeader
            End If
        End If
        ' Unlike the controlling row, this default reads the stored task Oid directly for the
        ' object space.
        If View.Id = "RegistryRowsFinancial_DetailView" Then

            Dim currentObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim currentRegistryRowsFinancial As RegistryRowsFinancial = TryCast(View.SelectedObjects(0), RegistryRowsFinancial)
            Dim currentRegistryTasks As RegistryTasks = currentObjectSpace.FindObject(Of RegistryTasks)(CriteriaOperator.Parse("Oid=?", GeneralFunction.GLOBAL_RegistryTask_Current_Oid(View.ObjectSpace).ToString))
            Dim currentRegistryHeader As RegistryHeader = currentRegistryTasks.RegistryHeader

            ' Only a new financial row is defaulted. It takes the header's remaining gross amount
            ' and its F_DateVAT date, and existing rows keep their saved values.
            If Not currentRegistryHeader Is Nothing And currentObjectSpace.Session.IsNewObject(currentRegistryRowsFinancial) Then
                currentRegistryRowsFinancial.RegistryHeader = currentRegistryHeader
                currentRegistryRowsFinancial.BruttoAmount = currentRegistryHeader.BruttoAmountRemaining
                currentRegistryRowsFinancial.DateVAT = currentRegistryHeader.F_DateVAT
            End If
        End If
        If View.Id = "DocumentSentBackView_DetailView" Then
            AddHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DialogController).AcceptAction.Executing, AddressOf AcceptAction_Executing
        End If

        ' The financial-row popup has its own accept handler, separate from the shared
        ' AcceptAction_Executing.
        If View.Id = "RegistryRowsFinancialPopup_DetailView" Then
            AddHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DialogController).AcceptAction.Executing, AddressOf RegistryRowsFinancialPopup_DetailView_AcceptAction_Executing
        End If
        ' Every view gets a SelectionChanged handler, whatever its Id, and it is added again on
        ' each activation.
        AddHandler Me.View.SelectionChanged, AddressOf view_SelectionChanged

    End Sub


End Class

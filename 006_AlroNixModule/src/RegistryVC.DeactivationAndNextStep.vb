' Manages registry headers and their workflow tasks: it restores standard actions when a view is
' left, mirrors list selections, prefills new rows and advances a registry to its next workflow
' step. Advancing is a two-phase popup: the CustomizePopupWindowParams handler builds a
' RegistryChoiceNextStep proposing the step after the current one and sets noselect_RegistryVC,
' then an Execute handler applies the choice, creates the follow-up RegistryTasks and commits,
' while either Cancel handler only clears the flag. The flag gates view_SelectionChanged, which
' otherwise rewrites selection_RegistryVC, and GLOBAL_RegistryTask_Current_Oid is keyed by object
' space and cleared when task views close.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base.General
Imports System.ServiceModel

Partial Public Class RegistryVC
    Inherits ViewController

#Region " Override Form and Unform"
    ''' <summary>
    ''' Undoes the per-view switches on standard and custom actions so the next view in the same
    ''' frame starts from a known state; each branch is matched by exact View.Id string, so a
    ''' renamed view silently skips its reset.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Active is a keyed list that is true only while every item is true, so writing True under
        ' the same "" key lifts the veto stored under that key rather than adding a new one.
        Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", True)
        If View.Id = "RegistryHeader_DetailView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            ' Unlike the other resets this writes False, leaving the storno action hidden after
            ' the header detail view is closed.
            Frame.GetController(Of RegistryVC).aRegistryStorno.Active.SetItemValue("", False)
        End If
        If View.Id = "RegistryHeader_ListView" Or View.Id = "RegistryTasks_ListView_Completed" Or View.Id = "RegistryTasks_ListView_Not_Completed_Full" Or View.Id = "RegistryTasks_ListView_Not_Completed" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "RegistryTasks_DetailView" Or View.Id = "RegistryTasks_RegistryRowsFinancialControlling_ListView" Then
            ' The task recorded for this view's object space is cleared whenever a task view is left.
            GLOBAL_RegistryTask_Current_Oid.TryRemove(View.ObjectSpace, Nothing)
        End If
        If View.Id = "RegistryTasks_DetailView" Then
            GLOBAL_RegistryTask_Current_Oid.TryRemove(View.ObjectSpace, Nothing)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If
        ' Detaches the handler that mirrors selections, so a deactivated controller no longer
        ' writes into selection_RegistryVC.
        RemoveHandler View.SelectionChanged, AddressOf view_SelectionChanged

        ' The bank-transfer list hides the divide and merge actions again and re-enables the
        ' standard new, delete, link and clone actions.
        If View.Id = "RegistryRowsFinancialControlling_RegistryBankTransfer_ListView" Then
            Frame.GetController(Of RegistryVC).aBankDivideRegistry.Active.SetItemValue("", False)
            Frame.GetController(Of RegistryVC).aBankMergeRegistry.Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).NewObjectAction.Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        If View.Id = "RegistryTasks_RegistryRowsFinancial_ListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "RegistryHeader_RegistryRowsFinancialControlling_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)

        End If

        If View.Id = "RegistryHeader_RegistryRowsFinancial_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
        ' Subcontractor header lists re-enable the PCI check and set-template actions on their way
        ' out.
        If View.Id = "RegistryHeader_ListView_Subcontractor" Then
            Frame.GetController(Of RegistryVC).aPCICheck_RegistryHeader.Active.SetItemValue("", True)
            Frame.GetController(Of RegistryVC).aRegistrySetTemplate.Active.SetItemValue("", True)
        End If
        If View.Id = "RegistryRowsFinancialControllingTemplatePopup_RegistryHeader_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            ' The no-task view action of the controlling controller is switched off here, while
            ' every other action in this branch is switched back on.
            Frame.GetController(Of RegistryRowsFinancialControllingVC).aViewRegistryNoTask.Active.SetItemValue("", False)
            Frame.GetController(Of RegistryVC).aPCICheck_RegistryHeader.Active.SetItemValue("", True)
            Frame.GetController(Of RegistryVC).aRegistrySetTemplate.Active.SetItemValue("", True)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", True)
        End If

    End Sub
#End Region
    ''' <summary>
    ''' ValidateAll checks the selected objects against the rules of the named context and raises a
    ''' validation error when one fails, which aborts the action being executed.
    ''' </summary>
    Private Sub AcceptAction_Executing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Validator.RuleSet.ValidateAll(View.ObjectSpace, View.SelectedObjects, "DocumentSendBack_Context")
    End Sub
    ''' <summary>
    ''' Cancels the whole delete when any selected transfer already has a bank file name; VB's ""
    ''' comparison also treats Nothing as empty, so only transfers without a saved file can be
    ''' deleted.
    ''' </summary>
    Private Sub RegistryBankTransfer_DeleteAction_Executing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim p As RegistryBankTransfer
        For Each p In View.SelectedObjects
            If p.BankSavedFileName = "" Then

            Else
                e.Cancel = True
            End If
        Next
    End Sub
    ''' <summary>
    ''' Parameterless overload that validates the current selection against the "Reinvoice_ok"
    ''' context.
    ''' </summary>
    Public Sub AcceptAction_Executing()
        Validator.RuleSet.ValidateAll(View.ObjectSpace, View.SelectedObjects, "Reinvoice_ok")
    End Sub
    ''' <summary>
    ''' Popup confirmation guard for the "DialogOk_Contexts" rule set.
    ''' </summary>
    Public Sub RegistryRowsFinancialPopup_DetailView_AcceptAction_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Validator.RuleSet.ValidateAll(View.ObjectSpace, View.SelectedObjects, "DialogOk_Contexts")
    End Sub



    ''' <summary>
    ''' Copies the current selection into selection_RegistryVC for the listed task, header,
    ''' reinvoice and bank-transfer list views, replacing the previous contents each time; while
    ''' noselect_RegistryVC is True the stored selection is left untouched so a popup can work on
    ''' it.
    ''' </summary>
    Private Sub view_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If (View Is Nothing) Then
            Return
        End If
        If View.Id = "RegistryTasks_ListView_Not_Completed" And noselect_RegistryVC = False Then
            selection_RegistryVC.Clear()
            Dim currentTask As RegistryTasks
            For Each currentTask In View.SelectedObjects
                selection_RegistryVC.Add(currentTask)
            Next
        End If
        If View.Id = "RegistryTasks_ListView_Not_Completed_Full" And noselect_RegistryVC = False Then
            selection_RegistryVC.Clear()
            Dim currentTask As RegistryTasks
            For Each currentTask In View.SelectedObjects
                selection_RegistryVC.Add(currentTask)
            Next
        End If
        If View.Id = "RegistryHeader_ListView" And noselect_RegistryVC = False Then
            selection_RegistryVC.Clear()
            Dim currentTask As RegistryHeader
            For Each currentTask In View.SelectedObjects
                selection_RegistryVC.Add(currentTask)
            Next
        End If
        ' Both reinvoice variants share one branch because they hold the same controlling row
        ' type.
        If (View.Id = "RegistryRowsFinancialControlling_ListView_Reinvoice_InGeneral" Or View.Id = "RegistryRowsFinancialControlling_ListView_Reinvoice_InDetail") And noselect_RegistryVC = False Then
            selection_RegistryVC.Clear()
            Dim currentTask As RegistryRowsFinancialControlling
            For Each currentTask In View.SelectedObjects
                selection_RegistryVC.Add(currentTask)
            Next
        End If
        If View.Id = "RegistryRowsFinancialControlling_RegistryBankTransfer_ListView" And noselect_RegistryVC = False Then
            selection_RegistryVC.Clear()
            Dim currentTask As RegistryBankTransfer
            For Each currentTask In View.SelectedObjects
                selection_RegistryVC.Add(currentTask)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Subscribes once per frame to the standard NewObjectViewController so objects it creates can
    ''' be prefilled below.
    ''' </summary>
    Protected Overrides Sub OnFrameAssigned()
        MyBase.OnFrameAssigned()
        ' Acquire a reference to the specific Controller.
        ' Subscribe to the Controller's events 
        Dim cnewObj As NewObjectViewController = Frame.GetController(Of NewObjectViewController)
        AddHandler cnewObj.ObjectCreated, AddressOf standardController_ObjectCreated
    End Sub
    ''' <summary>
    ''' Runs for every object the new-object action creates in this frame, but only the two nested
    ''' list views below alter the new object.
    ''' </summary>
    Private Sub standardController_ObjectCreated(ByVal sender As Object, ByVal e As ObjectCreatedEventArgs)
        'Prefill the amount of the newly created object from its registry header
        If View.Id = "RegistryHeader_RegistryRowsFinancial_ListView" Then

            ' A new financial row starts with whatever gross amount its header still has open,
            ' e.g. a header with 10000 remaining yields a row of 10000.
            CType(e.CreatedObject, RegistryRowsFinancial).BruttoAmount = CType(e.CreatedObject, RegistryRowsFinancial).RegistryHeader.BruttoAmountRemaining
        End If
        If View.Id = "RegistryRowsFinancial_RegistryRowsFinancialControlling_ListView" Then

            ' The new controlling row takes the net remaining amount of the header it is linked
            ' to.
            CType(e.CreatedObject, RegistryRowsFinancialControlling).Amount = CType(e.CreatedObject, RegistryRowsFinancialControlling).RegistryHeader.NettoAmountRemaining
        End If

    End Sub
    ''' <summary>
    ''' Enables creating bank transfers only while the master controlling row's header still has a
    ''' gross bank amount left; at exactly 0 the new-object action is vetoed.
    ''' </summary>
    Private Sub MasterObject2_Changed(ByVal sender As Object, ByVal e As EventArgs)
        Dim obj As RegistryRowsFinancialControlling
        obj = TryCast(CType(sender, PropertyCollectionSource).MasterObject, RegistryRowsFinancialControlling)
        If obj.RegistryHeader.BruttoAmountRemainingBank = 0 Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
        Else
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
        End If
    End Sub
    'Goto next step From Registry (Folyóiratszám->Teljesítés->Kiállítás) ONLY -> Ostatable
    Private Sub aRegistryGotoNextStep_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aRegistryGotoNextStep.Execute
        ' Resumes selection tracking that the popup paused, whatever the outcome of this step.
        noselect_RegistryVC = False
        Dim objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = CType(objectSpace.Session, UnitOfWork)
        Dim currentRegistry As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)
        Dim currentChoice As RegistryChoiceNextStep = TryCast(e.PopupWindow.View.SelectedObjects(0), RegistryChoiceNextStep)
        Dim isValid As Boolean = False

        ' Looks for another open header (RegistryAcceptState 0) with the same issuer, customer and
        ' document number; passing True makes the search include unsaved objects of this session.
        Dim checkRegistry As RegistryHeader = objectSpace.FindObject(Of RegistryHeader)(CriteriaOperator.Parse("CustomersFrom=? AND Customers=? AND DocumentNumber=? AND RegistryAcceptState=0", currentRegistry.CustomersFrom, currentRegistry.Customers, currentRegistry.DocumentNumber), True)

        If currentRegistry Is Nothing Then
            Return
        End If
        ' A match counts as a duplicate only when it is a different record, so the header finding
        ' itself passes.
        If checkRegistry IsNot Nothing Then
            If checkRegistry.Oid <> currentRegistry.Oid Then
                Throw New Exception("*Létezik már a rendszerben számla a megadott azonosítóval!")
            End If
        End If

        ' CheckNextStep decides whether the chosen step may follow; when it returns False nothing
        ' below changes and the popup just closes.
        If CheckNextStep(uow, currentRegistry, currentChoice.WorkflowSystemSteps) Then
            isValid = True
        End If
        ' Leaving the first step closes every open task of that step before the header moves on.
        If currentRegistry.CurrentWorkflowSystemSteps.StepIndex = 1 And currentRegistry.IsEditable = True And isValid = True Then 'Close Registry Task 
            CloseRegistryTask(uow, currentRegistry)
        End If

        ' Only an editable header can be advanced from here; the header is locked and reopened
        ' only when the chosen step is again step 1.
        If currentRegistry.IsEditable = True And isValid = True Then
            currentRegistry.IsEditable = False
            ' The chosen step is re-read through this session so the header references an object
            ' of its own unit of work.
            currentRegistry.CurrentWorkflowSystemSteps = uow.GetObjectByKey(Of WorkflowSystemSteps)(currentChoice.WorkflowSystemSteps.Oid)
            If currentRegistry.CurrentWorkflowSystemSteps.StepIndex = 1 Then
                currentRegistry.IsEditable = True
            End If

            'ÁFA-s Kimutatás Mérlegszámla bankcsomag Lista létrehozása

            If (currentRegistry.RegistryType.RegistryMainType = eRegistryMainType.eAccount Or currentRegistry.RegistryType.RegistryMainType = eRegistryMainType.eInvoiceAdvanceAsk Or currentRegistry.RegistryType.RegistryMainType = eRegistryMainType.eInvoiceFinal) And currentRegistry.RegistryBankTransfer.Count = 0 Then
                ' A single bank transfer covering the full gross amount is created only for
                ' transfer payments on account, advance-request or final invoice types that have
                ' no transfers yet; a final invoice with a gross HUF amount of zero or less gets
                ' none.
                If currentRegistry.F_PayMode = ePayMode.InTransfer Then
                    If (currentRegistry.RegistryType.RegistryMainType = eRegistryMainType.eInvoiceFinal And currentRegistry.F_AmountBruttoHUF <= 0) Then
                    Else
                        Dim registryBank As New RegistryBankTransfer(uow)
                        registryBank.RegistryHeader = currentRegistry
                        registryBank.DatePayment = currentRegistry.F_DatePayment
                        registryBank.AmountDEV = currentRegistry.F_AmountBruttoDEV
                        registryBank.AmountHUF = currentRegistry.F_AmountBruttoHUF
                    End If
                End If
            End If

            ' Ellenőrzés arra, hogy az összeg összegek erkeznek-e be a bank csomagra.
            If currentRegistry.RegistryType.RegistryMainType = eRegistryMainType.eAccount Then
                If currentRegistry.F_PayMode = ePayMode.InTransfer Then
                    If currentRegistry.RegistryBankTransfer.Count <> 0 Then
                        Dim bankTransferSum As Double = 0
                        For Each bp As RegistryBankTransfer In currentRegistry.RegistryBankTransfer
                            bankTransferSum += bp.AmountHUF
                        Next
                        ' Transfers may differ from the invoice gross total by up to 5, e.g. 10003
                        ' against 10000 passes while 10006 throws, before anything is committed.
                        If Math.Abs(bankTransferSum - currentRegistry.F_AmountBruttoHUF) > 5 Then
                            Throw New Exception("*A banki csomagok összege nem egyezik meg a számla végösszegével!")
                        End If
                    End If
                Else

                End If


            End If

            'Create feladatütemezés...
            Dim newTask = New RegistryTasks(uow)
            newTask.RegistryHeader = currentRegistry
            newTask.CurrentWorkflowSystemSteps = currentRegistry.CurrentWorkflowSystemSteps
            ' The start date is read from the database server clock rather than the local machine.
            newTask.StartDate = GetSQLTime(objectSpace.Session)
            newTask.Status = TaskStatus.NotStarted
            newTask.HRPerson = uow.GetObjectByKey(Of HRPerson)(currentChoice.HRPerson.Oid)
            newTask.Description = currentChoice.Description
            newTask.Subject = currentRegistry.ShortName
            ' Due date is now plus the chosen step's ExpirationDayofFailure days, e.g. 3 gives
            ' three days from the moment of execution.
            newTask.DueDate = DateAdd(DateInterval.Day, currentChoice.WorkflowSystemSteps.ExpirationDayofFailure, Now)
            ' The choice object is only a carrier for the popup and is deleted once its values are
            ' copied.
            currentChoice.Delete()
            ' uow is the view's own session, so both commits persist the same changes to the
            ' header, its new task and any bank transfer.
            uow.CommitChanges()
            objectSpace.CommitChanges()
            ' For account registries the partner connection info is reconfigured in a separate
            ' unit of work on the same data layer, after the changes above are committed.
            If currentRegistry.RegistryType.RegistryMainType = eRegistryMainType.eAccount Then
                Using nUOW As New UnitOfWork(objectSpace.Session.DataLayer)
                    GLFunctions.ReconfigurePCI(nUOW, currentRegistry.CustomersFrom, currentRegistry.Customers, ePartnerType.ePayabels, currentRegistry.F_ConnectInfo)
                End Using
            End If
            ' The view closes without asking to save, since everything is already committed.
            View.Close(False)
        End If

    End Sub
    ''' <summary>
    ''' Both Cancel handlers only resume selection tracking; the choice created for the popup is
    ''' left to its own object space.
    ''' </summary>
    Private Sub aRegistryGotoNextStep_Cancel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles aRegistryGotoNextStep.Cancel
        noselect_RegistryVC = False
    End Sub
    Private Sub aRegistryTaskGotoNextStep_Cancel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles aRegistryTaskGotoNextStep.Cancel
        noselect_RegistryVC = False
    End Sub
    'Goto next step From RegistryHeaderTasks (Folyóiratszám->Teljesítés->Kiállítás) ONLY -> Ostatable
    Private Sub aRegistryTaskGotoNextStep_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aRegistryTaskGotoNextStep.Execute
        ' Resumes selection tracking paused while the popup was open.
        noselect_RegistryVC = False
        Dim objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' Works in a private unit of work on the shared data layer, so the task and header are
        ' reloaded by Oid and the view's own object space is not committed here.
        Using uow As New UnitOfWork(objectSpace.Session.DataLayer)
        Dim currentRegistryTask As RegistryTasks = uow.GetObjectByKey(Of RegistryTasks)(TryCast(View.SelectedObjects(0), RegistryTasks).Oid)
        Dim nextRegistryTaks As RegistryTasks
        Dim currentRegistry As RegistryHeader = currentRegistryTask.RegistryHeader
        Dim currentChoice As RegistryChoiceNextStep = TryCast(e.PopupWindow.View.SelectedObjects(0), RegistryChoiceNextStep)
        Dim isValid As Boolean = False

        If currentRegistry Is Nothing Then
            Return
        End If
        ' Unlike the header path, validity here only decides whether a follow-up task is created;
        ' the step change below happens either way.
        If CheckNextStep(uow, currentRegistry, currentChoice.WorkflowSystemSteps) Then
            isValid = True
        End If
        ' When leaving a step that checks scanned certificates, the first file found on any
        ' controlling row is copied to every row that has none, so all rows share one scan.
        If currentRegistry.CurrentWorkflowSystemSteps.StepFinancialType = eStepFinancialType.eCheckCOCScanned Then
            Dim mfile As FileData = Nothing
            For Each FinancialControlling As RegistryRowsFinancialControlling In currentRegistry.RegistryRowsFinancialControlling
                If FinancialControlling.File IsNot Nothing Then
                    mfile = FinancialControlling.File
                    Exit For
                End If
            Next
            If mfile IsNot Nothing Then
                For Each FinancialControlling As RegistryRowsFinancialControlling In currentRegistry.RegistryRowsFinancialControlling
                    If FinancialControlling.File Is Nothing Then
                        FinancialControlling.File = mfile
                    End If
                Next
            End If
        End If
        ' The header always moves to the chosen step, and it is editable only when that step is
        ' step 1.
        currentRegistry.CurrentWorkflowSystemSteps = uow.GetObjectByKey(Of WorkflowSystemSteps)(currentChoice.WorkflowSystemSteps.Oid)
        If currentRegistry.CurrentWorkflowSystemSteps.StepIndex = 1 Then
            currentRegistry.IsEditable = True
        Else
            currentRegistry.IsEditable = False
        End If
        ' A last step ends the chain: the current task is completed and no new task is created.
        If Not currentRegistry.CurrentWorkflowSystemSteps.IsLastStep Then
            ' A valid move completes the current task and opens the next one assigned to the
            ' chosen person, with the same due-date rule as the header path.
            If isValid Then
                currentRegistryTask.Status = TaskStatus.Completed
                nextRegistryTaks = New RegistryTasks(uow)
                nextRegistryTaks.RegistryHeader = currentRegistry
                nextRegistryTaks.CurrentWorkflowSystemSteps = currentRegistry.CurrentWorkflowSystemSteps
                nextRegistryTaks.StartDate = GetSQLTime(objectSpace.Session)
                nextRegistryTaks.Status = TaskStatus.NotStarted
                nextRegistryTaks.HRPerson = uow.GetObjectByKey(Of HRPerson)(currentChoice.HRPerson.Oid)
                nextRegistryTaks.Description = currentChoice.Description
                nextRegistryTaks.Subject = currentRegistry.ShortName
                nextRegistryTaks.DueDate = DateAdd(DateInterval.Day, currentChoice.WorkflowSystemSteps.ExpirationDayofFailure, Now)
                currentChoice.Delete()
            Else
                ' An invalid move still completes the current task but creates no successor.
                currentRegistryTask.Status = TaskStatus.Completed
                currentChoice.Delete()
            End If
        Else
            currentRegistryTask.Status = TaskStatus.Completed
            currentChoice.Delete()
            ' On the last step the choice's description becomes the workflow message of every
            ' controlling row of the header.
            For Each financial As RegistryRowsFinancialControlling In currentRegistry.RegistryRowsFinancialControlling
                financial.WorkflowMessage = currentChoice.Description
            Next
        End If
        ' A single commit saves the step change, task statuses, copied files and any new task
        ' together.
        uow.CommitChanges()
        ' Only a detail view is closed; a list view stays open after the step.
        If TypeOf View Is DetailView Then View.Close(False)
        End Using
    End Sub
    ''' <summary>
    ''' Marks every task of the header at its current step as completed; the caller commits.
    ''' </summary>
    Private Sub CloseRegistryTask(ByVal _uow As UnitOfWork, ByVal _RegistryHeader As RegistryHeader)
        ' InTransaction evaluation also matches tasks created or changed in this unit of work but
        ' not yet saved.
        Dim registryTaskq = New XPCollection(Of RegistryTasks)(PersistentCriteriaEvaluationBehavior.InTransaction, _uow, CriteriaOperator.Parse("CurrentWorkflowSystemSteps=? AND RegistryHeader=?", _RegistryHeader.CurrentWorkflowSystemSteps, _RegistryHeader))
        For Each regiTasks In registryTaskq
            regiTasks.Status = TaskStatus.Completed

        Next
    End Sub
    ''' <summary>
    ''' Shared by the header action and both task actions; builds the popup's detail view around a
    ''' new RegistryChoiceNextStep in a fresh object space, so cancelling discards it without
    ''' touching the view.
    ''' </summary>
    Private Sub aRegistryGotoNextStep_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aRegistryGotoNextStep.CustomizePopupWindowParams, aRegistryTaskGotoNextStep.CustomizePopupWindowParams, aRegistryTaskGroupGotoNextStep.CustomizePopupWindowParams
        Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim newChoice = objectSpace.CreateObject(Of RegistryChoiceNextStep)()
        Dim newStep As WorkflowSystemSteps
        Dim currentWorkflow As WorkflowSystem
        Dim nextStepIndex As Long
        Dim isTask As Boolean = False
        Dim tmpRegistry As RegistryHeader = Nothing
        ' With nothing selected, or a view that is not one of those listed below, no popup view is
        ' assigned.
        If View.SelectedObjects.Count = 0 Then
            Return
        End If
        If View.Id = "RegistryHeader_DetailView" Then
            tmpRegistry = TryCast(View.SelectedObjects(0), RegistryHeader)
        End If
        ' From task views the header is taken from the selected task.
        If View.Id = "RegistryTasks_DetailView" Or View.Id = "RegistryTasks_ListView_Not_Completed" Or View.Id = "CRM_Opportunities_RegistryTask_ListView_Set" Or View.Id = "RegistryTasks_ListView_Not_Completed_Full" Then
            tmpRegistry = TryCast(View.SelectedObjects(0), RegistryTasks).RegistryHeader
        End If

        If tmpRegistry Is Nothing Then
            Return
        End If
        ' The header is brought into the popup's object space so the choice can reference it.
        newChoice.RegistryHeader = objectSpace.GetObject(tmpRegistry)
        currentWorkflow = newChoice.RegistryHeader.CurrentWorkflowSystemSteps.WorkflowSystem
        ' The proposed step is the one with the next StepIndex in the same workflow, e.g. step 2
        ' proposes step 3; when none exists the proposal stays empty.
        nextStepIndex = (newChoice.RegistryHeader.CurrentWorkflowSystemSteps.StepIndex + 1)
        newStep = objectSpace.FindObject(Of WorkflowSystemSteps)(CriteriaOperator.Parse("WorkflowSystem=? and StepIndex=?", currentWorkflow, nextStepIndex), True)

        ' The header's responsible person is offered as the default assignee of the next task.
        newChoice.HRPerson = newChoice.RegistryHeader.HRResponsible
        newChoice.WorkflowSystemSteps = newStep
        ' Selection tracking is paused while the popup is open. The Cancel and Execute handlers
        ' switch it back on.
        noselect_RegistryVC = True
        ' Tracking is paused just before the popup view is assigned, so the selection the Execute
        ' handler reads from View.SelectedObjects(0) is not overwritten in the meantime.
        e.View = Application.CreateDetailView(objectSpace, "RegistryChoiceNextStep_DetailView", False, newChoice)
    End Sub
End Class

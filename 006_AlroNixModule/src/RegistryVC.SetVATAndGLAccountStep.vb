' These handlers drive a list of registry tasks and registry headers through workflow steps from
' popup and simple actions. The VAT step popup pre-fills a parameter object with the next step,
' the default VAT and that step's responsible person. Its Execute then adds one financial row per
' header in its own UnitOfWork and advances the task when CheckNextStep allows. The GL-account
' popup collects controlling dimensions and checks them against the technical contract template's
' rules before acceptance. Its Execute then builds contract and controlling rows, jumps each
' header to its last step and books it. Popup handlers set noselect_RegistryVC to True when the
' popup opens, and Execute, Cancel or a failed check sets it back to False.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Validation
Imports System.Drawing
Imports System.Reflection
Imports DevExpress.Data.Filtering
Imports DevExpress.Data
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports System.Collections.Generic
Partial Public Class RegistryVC
    Inherits ViewController

#Region "Variables"

    Public Delegate Sub DoWorkEventHandler()
    Public Delegate Sub FinalWorkEventHandler()
    ''' <summary>
    ''' Each progress run is raised as InitWork(1, 1, count), then one DoWork per processed item,
    ''' then a single FinalWork, so a listener can step a bar from 1 to the item count.
    ''' </summary>
    Public Delegate Sub InitWorkEventHandler(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)

#End Region

#Region "Functions"
    ''' <summary>
    ''' Builds the popup only when the first selected task's header is at an eCheckVAT step.
    ''' Otherwise e.View stays unset. The parameter object and everything it references live in the
    ''' new object space os1, so popup edits stay out of the list view's space until Execute copies
    ''' them.
    ''' </summary>
    Private Sub aRegistrySetVATandNextStep_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aRegistrySetVATandNextStep.CustomizePopupWindowParams
        Dim os1 As XPObjectSpace = Application.CreateObjectSpace
        Dim vos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim xpParams As RegistryRowsFinancialPopup = os1.CreateObject(Of RegistryRowsFinancialPopup)()
        Dim ss As WorkflowSystemSteps
        Dim ev As VAT
        Dim currentTask As RegistryTasks = TryCast(View.SelectedObjects(0), RegistryTasks)
        If currentTask.RegistryHeader.CurrentWorkflowSystemSteps.StepFinancialType = eStepFinancialType.eCheckVAT Then
            xpParams.RegistryHeader = os1.GetObject(currentTask.RegistryHeader)
            ' The next step is the one whose StepIndex is one higher within the same workflow
            ' system. For example, a current StepIndex of 3 looks up step 4. It is read from the
            ' view's space and then reloaded into os1 by Oid.
            ss = vos.FindObject(Of WorkflowSystemSteps)(CriteriaOperator.Parse("StepIndex=? and WorkflowSystem.Oid=?", currentTask.RegistryHeader.CurrentWorkflowSystemSteps.StepIndex + 1, currentTask.RegistryHeader.CurrentWorkflowSystemSteps.WorkflowSystem.Oid))
            ' Pre-selects the VAT rate flagged DefaultForBusinnes. The user can change it in the
            ' popup before accepting.
            ev = os1.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes=True"))
            xpParams.VAT = ev
            xpParams.WorkflowSystemSteps = os1.FindObject(Of WorkflowSystemSteps)(CriteriaOperator.Parse("Oid=?", ss.Oid))
            ' The HR person is copied only when the next step names a responsible person.
            ' Otherwise the popup's HRPerson stays empty for the user to fill.
            If Not ss.HRResponsible Is Nothing Then
                xpParams.HRPerson = os1.FindObject(Of HRPerson)(CriteriaOperator.Parse("Oid=?", ss.HRResponsible.Oid))
            End If
            ' Keeps noselect_RegistryVC True while the popup is open. Execute clears it after
            ' processing.
            noselect_RegistryVC = True
            e.View = Application.CreateDetailView(os1, "RegistryRowsFinancialPopup_DetailView", False, xpParams)
        End If
    End Sub

    ''' <summary>
    ''' Works in its own UnitOfWork on the view's data layer and commits each new financial row
    ''' before its step check and once after the loop. Popup values are reloaded in this session by
    ''' Oid so new rows reference objects of the same session.
    ''' </summary>
    Private Sub aRegistrySetVATandNextStep_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aRegistrySetVATandNextStep.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As New UnitOfWork(os.Session.DataLayer)
        Dim task As RegistryTasks
        Dim newtask As RegistryTasks
        Dim item As RegistryHeader
        Dim rrf As RegistryRowsFinancial
        Dim CookieReadOnly As Boolean = False
        Dim currentXPSelectObject As RegistryRowsFinancialPopup = TryCast(e.PopupWindow.View.SelectedObjects(0), RegistryRowsFinancialPopup)

        ' The person, VAT and step chosen in the popup are reloaded into this UnitOfWork by Oid,
        ' because rows created in uow must reference objects of the same session.
        Dim hrpeson As HRPerson = uow.FindObject(Of HRPerson)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("Oid=?", currentXPSelectObject.HRPerson.Oid))

        Dim vat As VAT = uow.FindObject(Of VAT)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("Oid=?", currentXPSelectObject.VAT.Oid))
        Dim workflowsystemsteps As WorkflowSystemSteps = uow.FindObject(Of WorkflowSystemSteps)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("Oid=?", currentXPSelectObject.WorkflowSystemSteps.Oid))

        ' Works on selection_RegistryVC, the stored task selection, not on View.SelectedObjects.
        ' When that list is Nothing, nothing is committed and the flag and view are left as they
        ' are.
        If Not selection_RegistryVC Is Nothing Then
            RaiseEvent InitWork(1, 1, selection_RegistryVC.Count)
            For Each task In selection_RegistryVC
                RaiseEvent DoWork()
                ' Completed tasks are skipped, so running the action twice does not advance a task
                ' twice.
                If Not (task.Status = DevExpress.Persistent.Base.General.TaskStatus.Completed) Then
                    item = uow.GetObjectByKey(Of RegistryHeader)(task.RegistryHeader.Oid)
                    CookieReadOnly = False
                    ' A header is handled only while it still sits at an eCheckVAT step and its
                    ' registry type is an account (eAccount). Other headers in the selection pass
                    ' through unchanged.
                    If item.CurrentWorkflowSystemSteps.StepFinancialType = eStepFinancialType.eCheckVAT Then
                        If item.RegistryType.RegistryMainType = eRegistryMainType.eAccount Then
                            ' The loop body only sets the flag, so CookieReadOnly ends True
                            ' exactly when the header already has at least one financial row. A
                            ' new row is then created only for headers with none. Zero existing
                            ' rows leads to exactly one new row.
                            For Each rrf In item.RegistryRowsFinancial
                                CookieReadOnly = True
                            Next
                            If Not CookieReadOnly Then
                                rrf = New RegistryRowsFinancial(uow)
                                rrf.RegistryHeader = item
                                rrf.VAT = vat
                                ' The new row carries the header's full HUF gross amount and VAT
                                ' date, with the VAT chosen in the popup.
                                rrf.BruttoAmount = item.F_AmountBruttoHUF
                                rrf.DateVAT = item.F_DateVAT

                                ' The financial row is saved before CheckNextStep is asked, as the
                                ' remaining gross it checks counts saved rows only. It stays saved
                                ' even when the step does not advance.
                                uow.CommitChanges()
                                If CheckNextStep(uow, item, workflowsystemsteps) Then
                                    ' The task is reloaded into uow by key, so its status change
                                    ' is saved by this UnitOfWork's final commit.
                                    Dim uowTask As RegistryTasks = uow.GetObjectByKey(Of RegistryTasks)(task.Oid)
                                    uowTask.Status = DevExpress.Persistent.Base.General.TaskStatus.Completed
                                    ' The successor task starts NotStarted at the popup's step and
                                    ' is assigned to the popup's person, and the header's current
                                    ' step moves to the same step. Header, old task and new task
                                    ' then agree on the step.
                                    newtask = New RegistryTasks(uow)
                                    newtask.Status = DevExpress.Persistent.Base.General.TaskStatus.NotStarted
                                    newtask.Subject = item.ShortName
                                    newtask.RegistryHeader = item
                                    newtask.CurrentWorkflowSystemSteps = workflowsystemsteps
                                    newtask.HRPerson = hrpeson
                                    item.CurrentWorkflowSystemSteps = workflowsystemsteps
                                End If
                            End If
                        End If
                    End If
                End If
            Next task
            ' Saves the task completions, new tasks and header step moves made after the last
            ' in-loop commit.
            uow.CommitChanges()
            noselect_RegistryVC = False
            RaiseEvent FinalWork()
            ' Refresh reloads the list so completed tasks and moved headers show their new state.
            View.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Cancelling this action runs no extra logic.
    ''' </summary>
    Private Sub aCreateContractsRowsfromControllingRows_ExecuteCanceled(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.ActionBaseEventArgs) Handles aCreateContractsRowsfromControllingRows.ExecuteCanceled
    End Sub

    ''' <summary>
    ''' Reconfigures partner connection info per selected header as a payables (ePayabels) relation
    ''' between its CustomersFrom and Customers partners. It passes the header's F_ConnectInfo and a
    ''' separate UnitOfWork on the view's data layer. Nothing-valued entries in the selection are
    ''' skipped.
    ''' </summary>
    Private Sub aPCICheck_RegistryHeader_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aPCICheck_RegistryHeader.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As New UnitOfWork(os.Session.DataLayer)
        Dim currentObject As RegistryHeader
        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        For Each currentObject In View.SelectedObjects
            RaiseEvent DoWork()
            If Not currentObject Is Nothing Then
                GLFunctions.ReconfigurePCI(uow, currentObject.CustomersFrom, currentObject.Customers, ePartnerType.ePayabels, currentObject.F_ConnectInfo)
            End If
        Next currentObject
        os.CommitChanges()
        RaiseEvent FinalWork()
    End Sub

    ''' <summary>
    ''' Toggles the template flag of the first selected header, so a second run turns it back off.
    ''' Only account-type headers that already have controlling rows qualify. Any exception,
    ''' including an empty selection or one of the three guard messages, ends in a message box
    ''' before CommitChanges, so nothing is saved.
    ''' </summary>
    Private Sub aRegistrySetTemplate_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aRegistrySetTemplate.Execute
        Try
            Dim os As XPObjectSpace = View.ObjectSpace
            Dim currentObject As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)
            If currentObject Is Nothing Then
                Throw New Exception("*Nincs kiválasztva egyetlen sor sem!")
            ElseIf Not currentObject.RegistryType.RegistryMainType = eRegistryMainType.eAccount Then
                Throw New Exception("*A kiválasztott iktatás nem számla típus!")
            ElseIf currentObject.RegistryRowsFinancialControlling.Count = 0 Then
                Throw New Exception("*Nem lehet sablonként használni olyan iktatást, melyenek számaligazolás része üres!")
            End If
            currentObject.IsTemplate = Not currentObject.IsTemplate
            os.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Clears a returned or refused state on every selected header in the view's object space and
    ''' commits once after the loop. DateTime.MinValue serves as the empty return date. The header
    ''' becomes editable, accepted and non-storno again.
    ''' </summary>
    Private Sub aDocumentReturnfromSendBack_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aDocumentReturnfromSendBack.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim item As RegistryHeader
        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        For Each item In View.SelectedObjects
            RaiseEvent DoWork()
            item.CauseOfRefuse = Nothing
            item.ReturnType = eDeliveryType.eNotSet
            item.RegistryAcceptState = eRegistryAcceptState.eAccept
            item.DateReturn = DateTime.MinValue
            item.IsEditable = True
            item.IsStorno = False
        Next item
        os.CommitChanges()
        RaiseEvent FinalWork()
    End Sub

    ''' <summary>
    ''' Copies the stored selection into the parameter object's SelectedTasks. The accept-time check
    ''' walks that copy, one item per selected task. The issuer partner is taken from the first
    ''' selected task only and reloaded into os1. The popup's detail view is created as a root view.
    ''' </summary>
    Private Sub aRegistryTaskGroupGotoNextStepWithGLAccount_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aRegistryTaskGroupGotoNextStepWithGLAccount.CustomizePopupWindowParams
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim os1 As XPObjectSpace = Application.CreateObjectSpace
        Dim xpParams As RegistryTaskGoToNewtStepWithGLAccount = os1.CreateObject(Of RegistryTaskGoToNewtStepWithGLAccount)()
        xpParams.SelectedTasks = New ArrayList()
        xpParams.SelectedTasks.AddRange(selection_RegistryVC)
        Dim task As RegistryTasks = TryCast(View.SelectedObjects(0), RegistryTasks)
        xpParams.CustomersFrom = os1.GetObject(task.RegistryHeader.CustomersFrom)
        noselect_RegistryVC = True
        e.View = Application.CreateDetailView(os1, "RegistryTaskGoToNewtStepWithGLAccount_DetailView", True, xpParams)
    End Sub

    Private Sub aRegistryTaskGroupGotoNextStepWithGLAccount_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aRegistryTaskGroupGotoNextStepWithGLAccount.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim currentXPObject As RegistryTaskGoToNewtStepWithGLAccount = TryCast(e.PopupWindow.View.SelectedObjects(0), RegistryTaskGoToNewtStepWithGLAccount)
        Dim currentdetailviewController As PersistenceValidationController = Frame.GetController(Of PersistenceValidationController)()
        If Not currentdetailviewController Is Nothing Then
            ' Removing before adding leaves NeedToValidateObject attached at most once, however
            ' often the action runs. VB treats two delegates to the same method on the same
            ' instance as equal.
            RemoveHandler currentdetailviewController.NeedToValidateObject, New EventHandler(Of NeedToValidateObjectEventArgs)(AddressOf NeedToValidateObject)
            AddHandler currentdetailviewController.NeedToValidateObject, New EventHandler(Of NeedToValidateObjectEventArgs)(AddressOf NeedToValidateObject)
        End If
        Dim task As RegistryTasks
        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        For Each task In View.SelectedObjects
            RaiseEvent DoWork()
            ' Looks for the issuer's technical contract template, then for a contract of the same
            ' issuer, customer and template. If no template exists, ctr is Nothing and the
            ' contract lookup matches a contract with no template.
            Dim ctr As ContractTemplate = os.FindObject(Of ContractTemplate)(CriteriaOperator.Parse("CustomersFrom=? And IsTechnical=True", task.RegistryHeader.CustomersFrom))
            Dim cs As Contracts = os.FindObject(Of Contracts)(CriteriaOperator.Parse("CustomersFrom=? AND Customers=? AND ContractTemplate=?", task.RegistryHeader.CustomersFrom, task.RegistryHeader.Customers, ctr))
            Dim crs As ContractRows
            ' A missing contract is created as signed, with the header's creation and execution
            ' dates. It gets a document number only when a template was found, drawn from that
            ' template's number generator.
            If cs Is Nothing Then
                cs = os.CreateObject(Of Contracts)()
                cs.CustomersFrom = task.RegistryHeader.CustomersFrom
                cs.Customers = task.RegistryHeader.Customers
                cs.ContractTemplate = ctr
                cs.DateCreated = task.RegistryHeader.F_DateCreated
                cs.DateExecution = task.RegistryHeader.F_DateExecution
                If Not cs.ContractTemplate Is Nothing Then
                    cs.DocumentNumber = cs.ContractTemplate.NumberGenerator.GetNewNumber(cs.ContractTemplate.NumberGenerator, "", "")
                End If
                cs.State = State.Signed
                cs.ShortName = "TECHNIKAI SZRERZŐDÉS"
            End If
            crs = os.CreateObject(Of ContractRows)()
            crs.Contracts = cs
            crs.CurrencyName = task.RegistryHeader.F_CurrencyName
            crs.ContractRowsType = eContractRowsType.eFix
            crs.DateExecution = task.RegistryHeader.F_DateExecution
            crs.Controlling = os.GetObject(currentXPObject.Controlling)
            ' The row's net price is the header's remaining net amount. For non-HUF currencies the
            ' foreign-currency price is that amount divided by the rate. For example, 10000
            ' remaining at rate 400 gives 25. A zero rate gives 0 instead of a division error.
            ' NettoPriceHUF always receives the remaining amount.
            If task.RegistryHeader.F_CurrencyName.ShortName = "HUF" Then
                crs.NettoPriceHUF = task.RegistryHeader.NettoAmountRemaining
            Else
                If Not task.RegistryHeader.F_CurrencyRate = 0 Then
                    crs.NettoPriceDEV = task.RegistryHeader.NettoAmountRemaining / task.RegistryHeader.F_CurrencyRate
                Else
                    crs.NettoPriceDEV = 0
                End If
                crs.NettoPriceHUF = task.RegistryHeader.NettoAmountRemaining
            End If
            crs.ShortName = task.RegistryHeader.ShortName
            Dim RegRowFin As RegistryRowsFinancial
            ' Every existing financial row of the header is flagged ready for book entry.
            For Each RegRowFin In task.RegistryHeader.RegistryRowsFinancial
                RegRowFin.F_ReadyforBookEntryRows = True
            Next
            ' Only the first financial row's VAT is copied to the contract row. With no financial
            ' rows, the contract row's VAT is not set here.
            For Each RegRowFin In task.RegistryHeader.RegistryRowsFinancial
                crs.VAT = RegRowFin.VAT
                Exit For
            Next
            ' The header's own unique object wins. The popup value is used only when the header
            ' has none.
            If Not task.RegistryHeader.UniqueObjects Is Nothing Then
                crs.UniqueObjects = os.GetObject(task.RegistryHeader.UniqueObjects)
            Else
                crs.UniqueObjects = os.GetObject(currentXPObject.UniqueObjects)
            End If

            crs.CostHolder = os.GetObject(currentXPObject.CostHolder)
            crs.CostPlace = os.GetObject(currentXPObject.CostPlace)
            crs.Controlling = os.GetObject(currentXPObject.Controlling)
            crs.JobNumberObjects = os.GetObject(currentXPObject.JobNumberObjects)
            ' One controlling row per task links the header to the new contract row for the full
            ' remaining net amount. It carries the dimensions chosen in the popup. Re-invoice data
            ' is set only when the popup's IsReinvoice is True, and then always in eGeneral mode.
            Dim RRFC As RegistryRowsFinancialControlling = os.CreateObject(Of RegistryRowsFinancialControlling)()
            RRFC.RegistryHeader = task.RegistryHeader
            RRFC.ContractRows = crs
            RRFC.Amount = task.RegistryHeader.NettoAmountRemaining
            RRFC.Controlling = os.GetObject(currentXPObject.Controlling)
            RRFC.CostHolder = os.GetObject(currentXPObject.CostHolder)
            RRFC.CostPlace = os.GetObject(currentXPObject.CostPlace)
            RRFC.Note = task.RegistryHeader.ShortName
            RRFC.JobNumberObjects = os.GetObject(currentXPObject.JobNumberObjects)
            RRFC.UniqueObjects = os.GetObject(currentXPObject.UniqueObjects)
            If currentXPObject.IsReinvoice = True Then
                RRFC.IsReInvoice = currentXPObject.IsReinvoice
                RRFC.ReInvoiceMode = eReinvoiceMode.eGeneral
            End If
            RRFC.F_ReadyforBookEntryRows = True
            crs.RegistryRowsFinancialControlling = RRFC
            task.RegistryHeader.F_ReadyforBookEntry = True
            ' Jumps straight to the first step flagged IsLastStep in the workflow system's step
            ' collection, for both header and task. If no step carries the flag, both keep their
            ' current step.
            For Each workflowsystemsteps As WorkflowSystemSteps In task.RegistryHeader.RegistryType.WorkflowSystem.WorkflowSystemSteps
                If workflowsystemsteps.IsLastStep Then
                    task.RegistryHeader.CurrentWorkflowSystemSteps = workflowsystemsteps
                    task.CurrentWorkflowSystemSteps = workflowsystemsteps
                    Exit For
                End If
            Next
            task.Status = DevExpress.Persistent.Base.General.TaskStatus.Completed
            ' Each task is committed on its own inside the loop. Work already done for earlier
            ' tasks stays saved if a later task throws.
            os.CommitChanges()
            ' BookEntry runs only when BookEntryCheck returns True, both against the view's
            ' session with the header as argument. A header that fails the check stays marked
            ' ready for book entry but is not booked.
            If task.RegistryHeader.BookEntryCheck(0, task.RegistryHeader, os.Session, False) = True Then
                task.RegistryHeader.BookEntry(0, task.RegistryHeader, os.Session, True)
            End If

        Next
        RaiseEvent FinalWork()
        noselect_RegistryVC = False
    End Sub

    ''' <summary>
    ''' Handler attached to PersistenceValidationController.NeedToValidateObject by the GL-account
    ''' Execute. It does not change the event arguments.
    ''' </summary>
    Private Sub NeedToValidateObject(sender As Object, e As NeedToValidateObjectEventArgs)
    End Sub

    ''' <summary>
    ''' Checks the popup's parameters once for each task in SelectedTasks. The task issuer's
    ''' technical contract template decides through its Rule5DMatrix which of unique object,
    ''' controlling, cost holder, cost place and project must be filled. The first missing value
    ''' shows a message, cancels acceptance, clears noselect_RegistryVC and stops the loop. Tasks
    ''' whose issuer has no technical template or no matrix skip the matrix checks.
    ''' </summary>
    Private Sub RegistryTaskGoToNewtStepWithGLAccount_PopUp_AcceptAction_Executing(sender As Object, e As CancelEventArgs)
        Dim os As XPObjectSpace = Application.CreateObjectSpace
        Dim params As RegistryTaskGoToNewtStepWithGLAccount = TryCast(View.SelectedObjects(0), RegistryTaskGoToNewtStepWithGLAccount)
        For Each tas As RegistryTasks In params.SelectedTasks
            ' The lookup uses a temporary object space that is disposed at the end, so the check
            ' leaves no objects behind.
            Dim ctr As ContractTemplate = os.FindObject(Of ContractTemplate)(CriteriaOperator.Parse("CustomersFrom=? And IsTechnical=True", os.GetObject(tas.RegistryHeader.CustomersFrom)))
            If Not ctr Is Nothing AndAlso Not ctr.Rule5DMatrix Is Nothing Then
                If ctr.Rule5DMatrix.RequireUniqueObjects Then
                    If params.UniqueObjects Is Nothing Then
                        MsgBox("Az Egyedi azonosító paramétert kötelező megadni!", MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                        e.Cancel = True
                        noselect_RegistryVC = False
                        Exit For
                    End If
                End If
                If ctr.Rule5DMatrix.RequireControlling Then
                    If params.Controlling Is Nothing Then
                        MsgBox("A controllszám paramétert kötelező megadni!", MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                        e.Cancel = True
                        noselect_RegistryVC = False
                        Exit For
                    End If
                End If
                If ctr.Rule5DMatrix.RequireCostHolder Then
                    If params.CostHolder Is Nothing Then
                        MsgBox("A költségviselő paramétert kötelező megadni!", MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                        e.Cancel = True
                        noselect_RegistryVC = False
                        Exit For
                    End If
                End If
                If ctr.Rule5DMatrix.RequireCostPlace Then
                    If params.CostPlace Is Nothing Then
                        MsgBox("A költséghely paramétert kötelező megadni!", MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                        e.Cancel = True
                        noselect_RegistryVC = False
                        Exit For
                    End If
                End If
                If ctr.Rule5DMatrix.RequireJobNumberObjects Then
                    If params.JobNumberObjects Is Nothing Then
                        MsgBox("A projekt paramétert kötelező megadni!", MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                        e.Cancel = True
                        noselect_RegistryVC = False
                        Exit For
                    End If
                End If
            End If

            ' A re-invoice needs a controlling value regardless of the template's rules.
            If params.IsReinvoice = True And params.Controlling Is Nothing Then
                MsgBox("A t.sz.-hoz a controllszám paramétert kötelező megadni!", MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                e.Cancel = True
                noselect_RegistryVC = False
                Exit For
            End If
        Next
        os.Dispose()
    End Sub

    ''' <summary>
    ''' Closing the popup without accepting only releases the selection flag.
    ''' </summary>
    Private Sub aRegistryTaskGroupGotoNextStepWithGLAccount_Cancel(sender As Object, e As EventArgs) Handles aRegistryTaskGroupGotoNextStepWithGLAccount.Cancel
        noselect_RegistryVC = False
    End Sub

    ''' <summary>
    ''' Opens the partner-connection detail for the first selected header as a payables relation
    ''' between its partners, keyed by its document number, in a new object space. Nothing happens
    ''' when the first selected object is not a RegistryHeader.
    ''' </summary>
    Private Sub aViewPCIDW_RegistryHeader_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewPCIDW_RegistryHeader.Execute
        Dim os As XPObjectSpace = Application.CreateObjectSpace
        Dim vos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim currentRegistryHeader As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)
        If Not currentRegistryHeader Is Nothing Then
            ViewPDCI.ViewPDCIDetail(os, Application, e, currentRegistryHeader.CustomersFrom, currentRegistryHeader.Customers, ePartnerType.ePayabels, currentRegistryHeader.DocumentNumber)
        End If
    End Sub


#End Region

End Class

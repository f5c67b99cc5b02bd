' Drives the task workflow of registry headers, together with certificate-of-completion printing
' and generation, storno and contract rows built from controlling rows. Stepping runs from the
' popup choice through CheckNextStep, which throws on the first financial rule that fails. The
' header's current step then moves, the task is completed and a follow-up task is created, all in
' one separate UnitOfWork that is committed once. The class-level selection_RegistryVC list
' supplies the tasks, and the noselect_RegistryVC flag is reset on both execute and cancel.
' aGenerateCOC commits first and then runs aPrintCOC, so the preview can find the certificate it
' just made.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports System.IO
Imports DevExpress.Persistent.Base.General
Imports System.ComponentModel
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Xpo

Partial Public Class RegistryVC
    Inherits ViewController

    ''' <summary>
    ''' Steps every selected task to the step picked in the popup. The step of the first selected
    ''' task is the reference: tasks whose header is on another step are left alone, and the user is
    ''' told about them only after the others are committed.
    ''' </summary>
    Private Sub aRegistryTaskGroupGotoNextStep_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aRegistryTaskGroupGotoNextStep.Execute
        Dim l_currentOS As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
        ' A fresh UnitOfWork on the view's data layer keeps these changes apart from the view's
        ' object space. Every persistent object used below is therefore re-fetched by Oid into
        ' uow, because XPO objects from two sessions cannot be mixed.
        Dim uow As UnitOfWork = New UnitOfWork(l_currentOS.Session.DataLayer)
        Dim l_FirstTask As RegistryTasks = uow.GetObjectByKey(Of RegistryTasks)(TryCast(selection_RegistryVC(0), RegistryTasks).Oid)
        Dim l_CurrentStep As WorkflowSystemSteps = uow.GetObjectByKey(Of WorkflowSystemSteps)(l_FirstTask.RegistryHeader.CurrentWorkflowSystemSteps.Oid)
        Dim l_RegistryHeader As RegistryHeader = l_FirstTask.RegistryHeader
        Dim l_NewTask As RegistryTasks
        ' The popup's first selected choice carries the target step, the person to assign and the
        ' description for the new task.
        Dim l_Choice As RegistryChoiceNextStep = TryCast(e.PopupWindow.View.SelectedObjects(0), RegistryChoiceNextStep)
        Dim l_Task As RegistryTasks
        Dim l_IsWrongStep As Boolean = False
        Dim l_CanStep As Boolean = False

        If Not selection_RegistryVC Is Nothing Then
            For Each tsk As RegistryTasks In selection_RegistryVC
                l_Task = uow.GetObjectByKey(Of RegistryTasks)(tsk.Oid)
                ' CheckNextStep either returns True or throws. A failed check for any task ends
                ' the action before CommitChanges, so in that case no task moves at all.
                If CheckNextStep(uow, l_Task.RegistryHeader, l_Choice.WorkflowSystemSteps) Then
                    l_CanStep = True
                End If
                ' Steps are compared by ShortName, not by object identity, because the two step
                ' objects come from different lookups.
                If l_Task.RegistryHeader.CurrentWorkflowSystemSteps.ShortName = l_CurrentStep.ShortName Then
                    l_Task.RegistryHeader.CurrentWorkflowSystemSteps = uow.GetObjectByKey(Of WorkflowSystemSteps)(l_Choice.WorkflowSystemSteps.Oid)
                    ' Moving to the step with StepIndex 1 reopens the header for editing.
                    If l_Task.RegistryHeader.CurrentWorkflowSystemSteps.StepIndex = 1 Then
                        l_Task.RegistryHeader.IsEditable = True
                    End If
                    l_Task.Status = TaskStatus.Completed
                    If Not l_Choice.WorkflowSystemSteps.IsLastStep Then
                        If l_CanStep Then
                            l_NewTask = New RegistryTasks(uow)
                            l_NewTask.RegistryHeader = l_Task.RegistryHeader
                            l_NewTask.CurrentWorkflowSystemSteps = l_Task.RegistryHeader.CurrentWorkflowSystemSteps
                            l_NewTask.StartDate = GeneralFunction.GetSQLTime(l_currentOS.Session)
                            l_NewTask.Status = TaskStatus.NotStarted
                            l_NewTask.HRPerson = uow.GetObjectByKey(Of HRPerson)(l_Choice.HRPerson.Oid)
                            l_NewTask.Description = l_Choice.Description
                            l_NewTask.Subject = l_Task.RegistryHeader.ShortName
                            ' The due date counts from the local clock, while StartDate uses the
                            ' server time. For example, ExpirationDayofFailure = 5 puts the
                            ' deadline five days from now.
                            l_NewTask.DueDate = DateAdd(DateInterval.Day, l_Choice.WorkflowSystemSteps.ExpirationDayofFailure, Now)
                        End If
                    Else
                        ' On the last step no new task is made. Instead the choice description is
                        ' written onto the controlling rows of each moved task's header.
                        For Each rr As RegistryRowsFinancialControlling In l_Task.RegistryHeader.RegistryRowsFinancialControlling
                            rr.WorkflowMessage = l_Choice.Description
                        Next rr
                    End If
                Else
                    ' A task on the wrong step keeps its state; the flag only raises the message
                    ' after the commit.
                    l_IsWrongStep = True
                End If
            Next tsk
        End If

        noselect_RegistryVC = False
        ' The commit comes before the wrong-step exception, so the tasks that did move stay saved
        ' when the message is shown.
        uow.CommitChanges()
        If l_IsWrongStep Then
            e.PopupWindow.Close()
            noselect_RegistryVC = False
            Throw New Exception("*A kijelölt elemek között volt nem megfelelő lépésen álló feladat, ami nem került léptetésre!")
        End If
        ' The list is refreshed only when the refresh action is enabled in this frame, so the
        ' moved tasks and new tasks appear.
        If Frame.GetController(Of RefreshController).RefreshAction.Enabled = True Then
            Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If
    End Sub

    ''' <summary>
    ''' Checks every step from the header's current step up to the one just before the target,
    ''' applying the financial rule of each step's StepFinancialType. It throws on the first rule
    ''' that fails, otherwise it returns True; with no declared return type the result is an Object.
    ''' StepIndex is 1-based and the sorted collection is 0-based. For example, current StepIndex 2
    ''' and target 5 give s = 1 to 3, which checks StepIndex 2, 3 and 4. A target at or before the
    ''' current step gives an empty range, so no check runs.
    ''' </summary>
    Public Function CheckNextStep(ByVal p_uow As UnitOfWork, ByVal p_RegistryHeader As RegistryHeader, ByVal p_StepToJump As WorkflowSystemSteps)

        ' The workflow is looked up by ShortName inside the same UnitOfWork. InTransaction makes
        ' the search include objects changed in it but not yet committed.
        Dim l_WorkflowSystem As WorkflowSystem = p_uow.FindObject(Of WorkflowSystem)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("ShortName=?", p_RegistryHeader.RegistryType.WorkflowSystem.ShortName))


        Dim l_CurrentStepIndex As Long = p_RegistryHeader.CurrentWorkflowSystemSteps.StepIndex - 1
        Dim l_NextStepIndex As Long = p_StepToJump.StepIndex - 2
        Dim srtc As New SortingCollection
        ' Sorting by StepIndex makes the position in the collection equal StepIndex - 1. The index
        ' arithmetic above depends on the step indexes being consecutive from 1.
        srtc.Add(New SortProperty("StepIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
        l_WorkflowSystem.WorkflowSystemSteps.Sorting = srtc

        For s As Long = l_CurrentStepIndex To l_NextStepIndex
            If l_WorkflowSystem.WorkflowSystemSteps(s).StepFinancialType = eStepFinancialType.eCheckVAT Or l_WorkflowSystem.WorkflowSystemSteps(s).StepFinancialType = eStepFinancialType.eCheckVATPlusControlling Then
                'Figyelem csak akkor lehet léptetni ha csak van áfa sor
                If Not p_RegistryHeader.BruttoAmountRemaining = 0 Then
                    Throw New Exception("*Nincs Áfára teljesen lebontva, nem lehet tovább léptetni")
                End If
            End If

            ' Controlling checks: the net remainder must be zero, and for eAccount and
            ' eInvoiceAdvanceAsk headers the bank remainder must be zero too. No controlling row
            ' may use a parent controlling.
            If l_WorkflowSystem.WorkflowSystemSteps(s).StepFinancialType = eStepFinancialType.eCheckControlling Or l_WorkflowSystem.WorkflowSystemSteps(s).StepFinancialType = eStepFinancialType.eCheckVATPlusControlling Then
                Dim l_controllingood As String = ""
                If p_RegistryHeader.NettoAmountRemaining <> 0 Then
                    'ha van egyenleg a számlán, akkor nem léptethető tovább
                    Throw New Exception("*Nincs a számla teljesen leigazolva, nem lehet tovább léptetni")
                End If
                If p_RegistryHeader.BruttoAmountRemainingBank <> 0 And (p_RegistryHeader.RegistryType.RegistryMainType = eRegistryMainType.eAccount Or p_RegistryHeader.RegistryType.RegistryMainType = eRegistryMainType.eInvoiceAdvanceAsk) Then
                    'üres app csomag nem lehet léptetni
                    Throw New Exception("*Nincs a teljes összeg lebontva a banki csomagokra")
                End If
                'megnézzük hogy van e f+csoport a controllingok között
                For Each rr As RegistryRowsFinancialControlling In p_RegistryHeader.RegistryRowsFinancialControlling
                    If rr.Controlling.IsParent Then
                        ' Builds a comma-separated list such as "A, B, " of every parent
                        ' controlling used, so the message names all of them at once.
                        l_controllingood += rr.Controlling.Name & ", "
                    End If
                Next rr
                If l_controllingood <> "" Then
                    Throw New Exception("*Figyelem a felhasznált CM számok focsoportok: " & l_controllingood & "! Kérem válasszon egy nem főcsoport CM számot")
                End If
            End If
            ' Rows are sorted by controlling name so rows with the same controlling are adjacent.
            ' Each such run is summed in order, and once the running sum passes COCAboveAmount for
            ' a controlling with IsCOCRequired, the row that pushed it over must have a File.
            ' Example with a limit of 100: rows of 60 (with file) and 50 (no file) give 60 and
            ' then 110, so the second row throws. If only the first row lacked the file, the check
            ' would pass.
            If l_WorkflowSystem.WorkflowSystemSteps(s).StepFinancialType = eStepFinancialType.eCheckCOCScanned Then
                Dim rfcc As XPCollection(Of RegistryRowsFinancialControlling) = New XPCollection(Of RegistryRowsFinancialControlling)(PersistentCriteriaEvaluationBehavior.InTransaction, p_uow, CriteriaOperator.Parse("RegistryHeader=?", p_RegistryHeader))
                Dim srtcc As New SortingCollection
                Dim l_AccumControlling As Double = 0
                Dim lt As Long = 0
                srtcc.Add(New SortProperty("Controlling.Name", DevExpress.Xpo.DB.SortingDirection.Ascending))
                rfcc.Sorting = srtcc
                ' With no controlling rows the loop is skipped entirely.
                Dim bokeep As Boolean = rfcc.Count > 0
                While bokeep
                    ' The sum is reset at the start of each group of same-named controllings.
                    l_AccumControlling = 0
                    Do
                        l_AccumControlling = l_AccumControlling + rfcc(lt).Amount
                        If rfcc(lt).Controlling.IsCOCRequired And l_AccumControlling > rfcc(lt).Controlling.COCAboveAmount And rfcc(lt).File Is Nothing Then
                            Throw New Exception("*Nincs feltöltve a beszkennelt aláírt teljesítési igazolás!")
                        End If
                        ' On the last row both loops end here, before lt is increased, so the Loop
                        ' While test never reads past the end.
                        If lt = rfcc.Count - 1 Then
                            bokeep = False
                            Exit Do
                        End If
                        ' When the next row has a different controlling name, the inner loop stops
                        ' with lt already on that row, and the outer loop starts a new sum from
                        ' it.
                        lt = lt + 1
                    Loop While rfcc(lt - 1).Controlling.Name = rfcc(lt).Controlling.Name
                End While
            End If


        Next
        Return True
    End Function

    ''' <summary>
    ''' Opens the selected task's registry header in its own detail view. GetObject re-fetches the
    ''' header into the new object space, so edits there do not touch the list's object space.
    ''' </summary>
    Private Sub aOpenRegistryFromTask_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aOpenRegistryFromTask.Execute
        Try
            Dim newos As XPObjectSpace = Application.CreateObjectSpace
            Dim rh As RegistryHeader = TryCast(e.SelectedObjects(0), RegistryTasks).RegistryHeader
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(newos, "RegistryHeader_DetailView", True, newos.GetObject(rh))
        Catch
            'az esetek 99%-ban az, hogy nincs kiválasztva egyfeladat, és nem a numerikus sorra duplaclikkeltek akkor ne csináljon semmit
        End Try
    End Sub

    ''' <summary>
    ''' Shows the certificate-of-completion report for the selected controlling row. It goes from
    ''' the row's contract row to the certificate row, then to its header and the report template of
    ''' the contract's template. If any link in that chain is missing, nothing is shown.
    ''' </summary>
    Private Sub aPrintCOC_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPrintCOC.Execute
        Dim l_currentOS As XPObjectSpace
        l_currentOS = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim l_selectObj As RegistryRowsFinancialControlling = TryCast(View.SelectedObjects(0), RegistryRowsFinancialControlling)

        If Not l_selectObj Is Nothing Then
            If Not l_selectObj.ContractRows Is Nothing Then
                ' The True argument includes objects not yet committed in this object space in the
                ' search.
                Dim l_COCRows As CertificateofContractRows = l_currentOS.FindObject(Of CertificateofContractRows)(CriteriaOperator.Parse("ContractRows.Oid=?", l_selectObj.ContractRows.Oid), True)
                Dim l_COCHeader As CertificateofContractHeader
                If Not l_COCRows Is Nothing Then
                    l_COCHeader = l_COCRows.CertificateofContractHeader
                    Dim l_ReportData As DevExpress.Persistent.BaseImpl.ReportData = Nothing
                    If Not l_COCHeader Is Nothing AndAlso Not l_COCHeader.Contracts.ContractTemplate.COC_ReportData Is Nothing Then
                        l_ReportData = l_currentOS.FindObject(Of DevExpress.Persistent.BaseImpl.ReportData)(CriteriaOperator.Parse("Oid=?", l_COCHeader.Contracts.ContractTemplate.COC_ReportData.Oid), True)
                    End If
                    If l_ReportData Is Nothing Or l_COCHeader Is Nothing Then
                        'hiányzó paraméterek
                    Else
                        Dim l_rs As DevExpress.ExpressApp.Reports.ReportServiceController = Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController)()
                        ' The preview is filtered to the rows of this certificate by its document
                        ' number.
                        l_rs.ShowPreview(l_ReportData, CriteriaOperator.Parse("CertificateofContractHeader.DocumentNumber =?", l_COCHeader.DocumentNumber), True)
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Creates a certificate of completion with a single row for the selected controlling row's
    ''' contract row, then prints it. It refuses technical contracts and contract rows that already
    ''' have a certificate. Rollback before each throw discards pending edits in the view's object
    ''' space.
    ''' </summary>
    Private Sub aGenerateCOC_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGenerateCOC.Execute
        Dim l_currentOS As XPObjectSpace
        l_currentOS = CType(View.ObjectSpace, XPObjectSpace)

        Dim l_selectObj As RegistryRowsFinancialControlling = TryCast(e.SelectedObjects(0), RegistryRowsFinancialControlling)

        If Not l_selectObj.ContractRows Is Nothing Then
            If l_selectObj.ContractRows.CertificateofContractRows Is Nothing Then
                If l_selectObj.ContractRows.Contracts.ContractTemplate.IsTechnical Then
                    l_currentOS.Rollback()
                    Throw New Exception("*Technikai szerződéshez nem lehet teljesítési igazolást készíteni !")
                End If
                ' Besides the navigation link tested above, the database is also queried for an
                ' existing certificate row on the same contract row.
                Dim l_COCRows As CertificateofContractRows = l_currentOS.FindObject(Of CertificateofContractRows)(CriteriaOperator.Parse("ContractRows.Oid=?", l_selectObj.ContractRows.Oid))

                If Not l_COCRows Is Nothing Then
                    l_currentOS.Rollback()
                    Throw New Exception("*Ehhez a szerződési sorhoz már készült teljesítési igazolás !")

                Else
                    ' The header copies its execution date, contract and report header/footer from
                    ' the contract row and its template, and starts as not editable and not
                    ' storno.
                    Dim l_COC As CertificateofContractHeader = l_currentOS.CreateObject(Of CertificateofContractHeader)()
                    l_COC.DateExecution = l_selectObj.ContractRows.DateExecution
                    l_COC.Contracts = l_selectObj.ContractRows.Contracts
                    l_COC.ReportHeader = l_selectObj.ContractRows.Contracts.ContractTemplate.COC_ReportHeader
                    l_COC.ReportFooter = l_selectObj.ContractRows.Contracts.ContractTemplate.COC_ReportFooter
                    l_COC.IsEditable = False
                    l_COC.IsStorno = False


                    Dim l_COCRow As CertificateofContractRows = l_currentOS.CreateObject(Of CertificateofContractRows)
                    l_COCRow.CertificateofContractHeader = l_COC
                    l_COCRow.ContractRows = l_selectObj.ContractRows
                    ' The back-link makes CertificateofContractRows non-null on the contract row,
                    ' so a second run stops at the first check.
                    l_COCRow.ContractRows.CertificateofContractRows = l_COCRow

                    l_currentOS.CommitChanges()


                    ' Printing runs only after the commit, so aPrintCOC finds the new certificate
                    ' for the same selected row.
                    Frame.GetController(Of RegistryVC)().aPrintCOC.DoExecute()

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Cancels the selected registry header. Open tasks are marked completed, and if no controlling
    ''' row is tied to a contract row or a re-invoice, and no bank transfer has a saved bank file,
    ''' the header is flagged storno. The related tasks, bank transfers, financial and controlling
    ''' rows are then deleted in one commit. Otherwise every pending change, including the task
    ''' statuses, is rolled back and the first blocking reason is thrown.
    ''' </summary>
    Private Sub aRegistryStorno_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aRegistryStorno.Execute
        Dim l_currentOS As XPObjectSpace
        l_currentOS = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim l_selectObj As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)

        'BankTransfer XPCollection
        Dim l_BankTransferCollection As XPCollection = l_currentOS.CreateCollection(GetType(RegistryBankTransfer), CriteriaOperator.Parse("RegistryHeader=?", l_selectObj))
        'FinancialControlling XPCollection
        Dim l_FinancialControlling As XPCollection = l_currentOS.CreateCollection(GetType(RegistryRowsFinancialControlling), CriteriaOperator.Parse("RegistryHeader=?", l_selectObj))
        'Financial XPCollection
        Dim l_FinancialCollection As XPCollection = l_currentOS.CreateCollection(GetType(RegistryRowsFinancial), CriteriaOperator.Parse("RegistryHeader=?", l_selectObj))

        Dim l_Task As XPCollection = l_currentOS.CreateCollection(GetType(RegistryTasks), CriteriaOperator.Parse("RegistryHeader = ? AND Status='0'", l_selectObj))

        Dim l_IsBankTransfer As Boolean = False
        Dim l_IsInvoiceConnected As Boolean = False
        Dim l_IsReInvoiceContractrow As Boolean = False
        Dim l_IsControllingView As Boolean = False

        For Each rf As RegistryRowsFinancialControlling In l_FinancialControlling
            If Not rf.ContractRows Is Nothing Then
                l_IsInvoiceConnected = True
            End If
            If Not rf.ReInvoice_ContractRows Is Nothing Then
                l_IsReInvoiceContractrow = True
            End If


        Next

        For Each rc As RegistryBankTransfer In l_BankTransferCollection
            If Not rc.BankSavedFileName = "" Then
                l_IsBankTransfer = True
            End If
        Next

        For Each ro As RegistryRowsFinancial In l_FinancialCollection
            l_IsControllingView = True
        Next

        ' The statuses are set before the decision; the Rollback in the blocked branch undoes
        ' them.
        For Each tsk As RegistryTasks In l_Task
            tsk.Status = TaskStatus.Completed
        Next


        If l_IsInvoiceConnected = False And l_IsReInvoiceContractrow = False And l_IsBankTransfer = False Then
            ' The header itself is kept, flagged as storno and locked; only its dependent rows are
            ' deleted.
            l_selectObj.IsStorno = True
            l_selectObj.IsEditable = False
            l_currentOS.Delete(l_Task)
            l_currentOS.Delete(l_BankTransferCollection)
            l_currentOS.Delete(l_FinancialCollection)
            l_currentOS.Delete(l_FinancialControlling)
            l_currentOS.CommitChanges()

            ' For eAccount headers the partner connection data is reconfigured as payables in a
            ' new UnitOfWork, after the storno is committed.
            If l_selectObj.RegistryType.RegistryMainType = eRegistryMainType.eAccount Then
                Dim uowNor As UnitOfWork = New UnitOfWork(l_currentOS.Session.DataLayer)
                GLFunctions.ReconfigurePCI(uowNor, l_selectObj.CustomersFrom, l_selectObj.Customers, ePartnerType.ePayabels, l_selectObj.F_ConnectInfo)
                GLFunctions.ReconfigurePCI(uowNor, l_selectObj.CustomersFrom, l_selectObj.Customers, ePartnerType.ePayabels, l_selectObj.F_ConnectInfo)
            End If

        Else
            l_currentOS.Rollback()
            If l_IsInvoiceConnected Then
                Throw New Exception("*Nem lehet stornozni, mert van számla igazolási sor ! Előbb törölje számla igazolást.")
            ElseIf l_IsReInvoiceContractrow Then
                Throw New Exception("*Nem lehet stornózni, tovább lett számlázva a tétel !")
            ElseIf l_IsBankTransfer Then
                Throw New Exception("*Nem lehet stornózni, történt pénzügyi kiegyenlítés ! Előbb vegye le a pénzügyi kiegyenlítés pontozását.")
            ElseIf l_IsControllingView Then
                Throw New Exception("*Nem lehet stornózni, áfa sor van rögzítve a számlához ! Előbb törölje az áfa sort. Felhívjuk a figyelmet, hogy az áfa sor az áfa analitikából is törlődik. Amennyiben bevallással lezárt időszakról van szó, revízió beadására lehet szükség!")

            End If
        End If

    End Sub

    ''' <summary>
    ''' Persistence validation is switched off so the new contract and row can be saved from this
    ''' cost row. It is switched back on after each successful commit, and when the action fails.
    ''' </summary>
    Private Sub aCreateTechnicalContractFromRegistry_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCreateTechnicalContractFromRegistry.Execute
        ' The empty key is the same key that every later SetItemValue("", True) uses, so each of
        ' those calls undoes exactly this deactivation.
        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", False)
        Try
        Dim l_currentOS As XPObjectSpace
        l_currentOS = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim l_rowfincontr As RegistryRowsFinancialControlling = TryCast(View.SelectedObjects(0), RegistryRowsFinancialControlling)

        Dim l_Registry As RegistryHeader = l_rowfincontr.RegistryHeader
        ' Finds the technical contract template of the issuing customer, then any existing
        ' contract between the same two customers on that template, so the new row can be attached
        ' to it.
        Dim l_ContractTemplate As ContractTemplate = l_currentOS.FindObject(Of ContractTemplate)(CriteriaOperator.Parse("CustomersFrom=? And IsTechnical=True", l_Registry.CustomersFrom))
        Dim l_ExistingContract As Contracts = l_currentOS.FindObject(Of Contracts)(CriteriaOperator.Parse("CustomersFrom=? AND Customers=? AND ContractTemplate=?", l_Registry.CustomersFrom, l_Registry.Customers, l_ContractTemplate))
        ' The limit comes from the row's controlling, with 0 meaning 200000. For example, with 0
        ' set, an amount of 150000 passes and 250000 is refused; an amount equal to the limit
        ' passes because the test is <=.
        Dim lmaxvalue As Double = l_rowfincontr.Controlling.TechnicalContractLimit
        If lmaxvalue = 0 Then
            lmaxvalue = 200000
        End If

        If l_rowfincontr.Amount <= lmaxvalue Then

            If l_ExistingContract Is Nothing Then

                Dim l_Contract As Contracts = l_currentOS.CreateObject(Of Contracts)
                Dim l_ContractRow As ContractRows = l_currentOS.CreateObject(Of ContractRows)

                l_Contract.CustomersFrom = l_Registry.CustomersFrom
                l_Contract.Customers = l_Registry.Customers
                l_Contract.ContractTemplate = l_ContractTemplate
                l_Contract.DateCreated = l_Registry.F_DateCreated
                l_Contract.DateExecution = l_Registry.F_DateExecution
                ' The contract number is taken from the template's number generator.
                l_Contract.DocumentNumber = l_Contract.ContractTemplate.NumberGenerator.GetNewNumber(l_Contract.ContractTemplate.NumberGenerator, "", "")
                l_Contract.State = State.Signed

                If Not l_Contract Is Nothing Then
                    l_ContractRow.Contracts = l_Contract


                    l_ContractRow.CurrencyName = l_rowfincontr.RegistryHeader.F_CurrencyName


                    l_ContractRow.ContractRowsType = eContractRowsType.eFix
                    l_ContractRow.DateExecution = l_rowfincontr.RegistryHeader.F_DateExecution
                    l_ContractRow.Controlling = l_rowfincontr.Controlling
                    ' In HUF the amount is the net price. For another currency the foreign price
                    ' is the amount divided by the header's rate, for example 40000 / 400 = 100; a
                    ' zero rate stores 0 instead of dividing. NettoPriceHUF keeps the original
                    ' amount in both cases.
                    If l_rowfincontr.RegistryHeader.F_CurrencyName.ShortName = "HUF" Then
                        l_ContractRow.NettoPriceHUF = l_rowfincontr.Amount
                    Else
                        If l_rowfincontr.RegistryHeader.F_CurrencyRate <> 0 Then
                            l_ContractRow.NettoPriceDEV = l_rowfincontr.Amount / l_rowfincontr.RegistryHeader.F_CurrencyRate
                        Else
                            l_ContractRow.NettoPriceDEV = 0
                        End If

                        l_ContractRow.NettoPriceHUF = l_rowfincontr.Amount
                    End If

                    l_ContractRow.ShortName = l_rowfincontr.Note
                    l_ContractRow.PaymentOption = l_rowfincontr.PaymentOption
                    l_ContractRow.UniqueObjects = l_rowfincontr.UniqueObjects
                    ' Only the first financial row's VAT is used; a header without financial rows
                    ' leaves VAT unset.
                    For Each rr As RegistryRowsFinancial In l_rowfincontr.RegistryHeader.RegistryRowsFinancial
                        l_ContractRow.VAT = rr.VAT
                        Exit For
                    Next rr


                    l_ContractRow.CostHolder = l_rowfincontr.CostHolder
                    l_ContractRow.CostPlace = l_rowfincontr.CostPlace
                    l_ContractRow.Controlling = l_rowfincontr.Controlling
                    l_ContractRow.JobNumberObjects = l_rowfincontr.JobNumberObjects
                    ' Linking the controlling row to the new contract row lets the COC actions
                    ' above find its contract.
                    l_rowfincontr.ContractRows = l_ContractRow

                End If

                l_currentOS.CommitChanges()

                ' After a successful commit the action is deactivated under the same empty key,
                ' and validation is switched back on.
                Frame.GetController(Of RegistryVC)().aCreateTechnicalContractFromRegistry.Active.SetItemValue("", False)
                Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", True)


                ' A detail view is closed once it has done its job; a list view stays open.
                If TypeOf (View) Is DetailView Then
                    View.Close()
                End If
            Else
                ' With an existing contract only a new row is added to it, filled from the
                ' controlling row in the same way as in the new-contract branch, plus a
                ' Description.
                Dim l_ContractRow As ContractRows = l_currentOS.CreateObject(Of ContractRows)
                l_ContractRow.Contracts = l_ExistingContract


                l_ContractRow.CurrencyName = l_rowfincontr.RegistryHeader.F_CurrencyName


                l_ContractRow.ContractRowsType = eContractRowsType.eFix
                l_ContractRow.DateExecution = l_rowfincontr.RegistryHeader.F_DateExecution
                l_ContractRow.Controlling = l_rowfincontr.Controlling
                If l_rowfincontr.RegistryHeader.F_CurrencyName.ShortName = "HUF" Then
                    l_ContractRow.NettoPriceHUF = l_rowfincontr.Amount
                Else
                    If l_rowfincontr.RegistryHeader.F_CurrencyRate <> 0 Then
                        l_ContractRow.NettoPriceDEV = l_rowfincontr.Amount / l_rowfincontr.RegistryHeader.F_CurrencyRate
                    Else
                        l_ContractRow.NettoPriceDEV = 0
                    End If

                    l_ContractRow.NettoPriceHUF = l_rowfincontr.Amount
                End If

                l_ContractRow.ShortName = l_rowfincontr.Note
                l_ContractRow.PaymentOption = l_rowfincontr.PaymentOption
                l_ContractRow.UniqueObjects = l_rowfincontr.UniqueObjects
                For Each rr As RegistryRowsFinancial In l_rowfincontr.RegistryHeader.RegistryRowsFinancial
                    l_ContractRow.VAT = rr.VAT
                    Exit For
                Next rr


                l_ContractRow.CostHolder = l_rowfincontr.CostHolder
                l_ContractRow.CostPlace = l_rowfincontr.CostPlace
                l_ContractRow.Controlling = l_rowfincontr.Controlling
                l_ContractRow.JobNumberObjects = l_rowfincontr.JobNumberObjects
                l_ContractRow.Description = l_rowfincontr.Note
                l_rowfincontr.ContractRows = l_ContractRow

                l_currentOS.CommitChanges()
                Frame.GetController(Of RegistryVC)().aCreateTechnicalContractFromRegistry.Active.SetItemValue("", False)
                Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", True)

                Frame.GetController(Of RegistryVC)().aCreateTechnicalContractFromRegistry.Active.SetItemValue("", False)
                Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", True)

                If TypeOf (View) Is DetailView Then
                    View.Close()
                    ' Exit Sub skips the shared reactivation below, which this branch has already
                    ' done.
                    Exit Sub
                End If
            End If
            Frame.GetController(Of RegistryVC)().aCreateTechnicalContractFromRegistry.Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", True)
        Else
            ' Over the limit nothing is created. Validation is switched back on before the
            ' message, which shows the limit in force.
            Dim l_mess As String = String.Format("Technikai limit van beállítva ! {0}", lmaxvalue)
            Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", True)
            Throw New Exception(l_mess)

        End If
        Catch
            ' Any failure restores persistence validation before the exception goes on to the
            ' caller unchanged.
            Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", True)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Adds a fixed contract row for the selected controlling row to the contract already linked to
    ''' it, then links the two. Without a linked contract it returns silently.
    ''' </summary>
    Private Sub aCreateContractsRowsfromControllingRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCreateContractsRowsfromControllingRows.Execute
        Dim l_currentOS As XPObjectSpace
        l_currentOS = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim l_rowfincontr As RegistryRowsFinancialControlling = TryCast(View.SelectedObjects(0), RegistryRowsFinancialControlling)

        Dim l_ExistingContract As Contracts = l_rowfincontr.Contracts

        If l_ExistingContract Is Nothing Then
            'uzenet nem csinal adatot
            Exit Sub
        End If

        If Not l_rowfincontr Is Nothing And Not l_ExistingContract Is Nothing Then
            Dim l_ContractRow As ContractRows = l_currentOS.CreateObject(Of ContractRows)
            l_ContractRow.Contracts = l_ExistingContract
            l_ContractRow.ContractRowsType = eContractRowsType.eFix
            l_ContractRow.DateExecution = l_rowfincontr.RegistryHeader.F_DateExecution
            l_ContractRow.Controlling = l_rowfincontr.Controlling
            l_ContractRow.CurrencyName = l_rowfincontr.RegistryHeader.F_CurrencyName
            ' NettoPriceHUF holds the amount. For other currencies the foreign price is rounded to
            ' 2 decimals with halves away from zero, for example 1000 / 3 = 333.33 and a result of
            ' 0.125 becomes 0.13. With a zero rate the foreign price is left unset.
            l_ContractRow.NettoPriceHUF = l_rowfincontr.Amount
            If l_ContractRow.CurrencyName.ShortName <> "HUF" Then
                If l_rowfincontr.RegistryHeader.F_CurrencyRate <> 0 Then
                    l_ContractRow.NettoPriceDEV = Math.Round(l_rowfincontr.Amount / l_rowfincontr.RegistryHeader.F_CurrencyRate, 2, MidpointRounding.AwayFromZero)
                End If
            End If
            l_ContractRow.ShortName = l_rowfincontr.Note
            l_ContractRow.Description = l_rowfincontr.Note
            l_ContractRow.PaymentOption = l_rowfincontr.PaymentOption

            l_ContractRow.UniqueObjects = l_rowfincontr.UniqueObjects
            ' VAT is copied from the first financial row only when there is one.
            If l_rowfincontr.RegistryHeader.RegistryRowsFinancial.Count > 0 Then
                l_ContractRow.VAT = l_rowfincontr.RegistryHeader.RegistryRowsFinancial(0).VAT
            End If

            l_ContractRow.CostHolder = l_rowfincontr.CostHolder
            l_ContractRow.CostPlace = l_rowfincontr.CostPlace
            l_ContractRow.Controlling = l_rowfincontr.Controlling
            l_ContractRow.JobNumberObjects = l_rowfincontr.JobNumberObjects
            l_ContractRow.QTT = 1
            ' The unit is the first one found with DefaultForBusinnes set; if none exists, Units
            ' stays Nothing.
            l_ContractRow.Units = l_currentOS.FindObject(Of Units)(CriteriaOperator.Parse("DefaultForBusinnes=True"))

            l_rowfincontr.ContractRows = l_ContractRow
            l_currentOS.CommitChanges()

            ' A detail view is closed and the refresh below is skipped; a list view is refreshed
            ' instead.
            If TypeOf (View) Is DetailView Then
                View.Close()
                Exit Sub
            End If
        End If
        If Frame.GetController(Of RefreshController).RefreshAction.Enabled = True Then
            Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If


    End Sub

    ''' <summary>
    ''' Supplies the popup list of invoice headers in a new object space, filtered to finalized
    ''' invoices: not editable, not proforma, not storno and not imported.
    ''' </summary>
    Private Sub aReInvoice_InvoiceHeaderConnection_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs)
        Dim newos As XPObjectSpace = Application.CreateObjectSpace
        Dim lvi As DevExpress.ExpressApp.ListView = Application.CreateListView(newos, GetType(InvoiceHeader), False)
        lvi.CollectionSource.Criteria.Add("Criteria1", CriteriaOperator.Parse("IsEditable=False AND IsProforma=False AND IsStorno=False AND IsImported=False"))
        e.View = lvi
    End Sub

    ''' <summary>
    ''' Cancelling the step popup clears the same noselect_RegistryVC flag that a completed step run
    ''' clears.
    ''' </summary>
    Private Sub aRegistryTaskGroupGotoNextStep_Cancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles aRegistryTaskGroupGotoNextStep.Cancel
        noselect_RegistryVC = False
    End Sub
End Class

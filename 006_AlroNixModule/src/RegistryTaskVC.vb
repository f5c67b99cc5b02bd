' Drives the registry task screens: it switches actions and standard controllers on or off per
' view, and turns the staged row_RRFC_* values on a RegistryTasks object into financial
' controlling rows, contract rows and delivery-note certificates. Most handlers read the first
' selected object of the current view, create objects in an object space, commit, then refresh.
' Popup actions build their popup view in a separate object space in CustomizePopupWindowParams.
' The matching Execute brings the chosen objects back into the working space with GetObject or
' GetObjectByKey before linking them. Technical-contract paths reuse the contract found for the
' header's CustomersFrom/Customers pair or create a signed one, cap amounts by the controlling's
' limit, and switch PersistenceValidationController off around the commit.
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports System.Math
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Editors

Partial Public Class RegistryTaskVC
    Inherits ViewController

    ''' <summary>
    ''' Raised only by the payment certificate import: once before its row loop with 1, 1 and the
    ''' popup's row count, so listeners can size a progress range.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    ''' <summary>
    ''' Raised once for each popup row, including rows that are skipped because their QTT_Process is
    ''' out of range.
    ''' </summary>
    Public Event DoWork()
    ''' <summary>
    ''' Raised only after the certificate rows have been committed, so it does not fire when the
    ''' import throws.
    ''' </summary>
    Public Event FinalWork()

    Public Sub New()
        InitializeComponent()
        'Target required Views (via the TargetXXX properties) and create their Actions.
        Me.RegisterActions(components)
    End Sub
    ''' <summary>
    ''' Both reset and e-mail actions start hidden on every activation and are then shown only for
    ''' matching view ids, so a view that is not listed never keeps them from an earlier view.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        Me.Frame.GetController(Of RegistryTaskVC).aRegistryTaskStateReset.Active.SetItemValue("", False)
        Me.Frame.GetController(Of RegistryTaskVC).aRegistryEmailToResponsible.Active.SetItemValue("", False)

        ' Like with a trailing * matches any id that starts with the given prefix, so variants of
        ' the two list views also get the e-mail action.
        If Me.View.Id Like "RegistryTasks_ListView*" Or Me.View.Id Like "RegistryHeader_ListView*" Then
            Me.Frame.GetController(Of RegistryTaskVC).aRegistryEmailToResponsible.Active.SetItemValue("", True)
        End If

        ' Creating and cloning are turned off on the task detail view; OnDeactivated turns them
        ' back on for the same view id.
        If Me.View.Id = "RegistryTasks_DetailView" Then
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Dim os As RegistryTasks = TryCast(MyBase.View.SelectedObjects(0), RegistryTasks)
            If os IsNot Nothing Then
                ' A completed task also loses the modifications controller, so its save and cancel
                ' actions are gone until the view is deactivated.
                If os.Status = DevExpress.Persistent.Base.General.TaskStatus.Completed Then
                    Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active.SetItemValue("", False)
                End If
            End If
        End If

        ' The reset action is offered only in this nested list and only to the user named
        ' SysAdmin.
        If Me.View.Id = "RegistryHeader_RegistryTasks_ListView" Then
            Dim user As DevExpress.Persistent.BaseImpl.User = TryCast(SecuritySystem.CurrentUser, DevExpress.Persistent.BaseImpl.User)
            If user.UserName = "SysAdmin" Then
                Me.Frame.GetController(Of RegistryTaskVC).aRegistryTaskStateReset.Active.SetItemValue("", True)
            End If
        End If

        ' These two ids are the popup lists built by
        ' aPaymentCertificates_CustomizePopupWindowParams; cloning is blocked there and restored
        ' on deactivation.
        If Me.View.Id = "DeliveryNoteInRows_ListView_Certificate_HUF" Or Me.View.Id = "DeliveryNoteInRows_ListView_Certificate_DEV" Then
            Me.Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
        End If

    End Sub
    ''' <summary>
    ''' Undoes what OnActivated switched off, keyed on the same view ids; the modifications
    ''' controller is switched on again whether or not the task was completed.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        If Me.View.Id = "RegistryTasks_DetailView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If

        If Me.View.Id = "DeliveryNoteInRows_ListView_Certificate_HUF" Or Me.View.Id = "DeliveryNoteInRows_ListView_Certificate_DEV" Then
            Me.Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If

    End Sub
    ''' <summary>
    ''' Toggles the first selected task between Completed and NotStarted and saves at once. Any
    ''' other status, such as InProgress, also becomes Completed.
    ''' </summary>
    Private Sub aRegistryTaskStateReset_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aRegistryTaskStateReset.Execute
        Dim objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim os As RegistryTasks = TryCast(MyBase.View.SelectedObjects(0), RegistryTasks)
        If os IsNot Nothing Then
            'When completed task status, change statusu to New/0
            If os.Status = DevExpress.Persistent.Base.General.TaskStatus.Completed Then
                os.Status = DevExpress.Persistent.Base.General.TaskStatus.NotStarted
            Else
                os.Status = DevExpress.Persistent.Base.General.TaskStatus.Completed
            End If
            objectSpace.CommitChanges()
        End If
    End Sub
    ''' <summary>
    ''' Books the task's staged row_RRFC_* values as one new RegistryRowsFinancialControlling under
    ''' the task's header and commits. Nothing happens without a selected task or a header.
    ''' </summary>
    Private Sub aToTable_RRFC_RegistryTask_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTable_RRFC_RegistryTask.Execute
        Dim objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim os As RegistryTasks = TryCast(MyBase.View.SelectedObjects(0), RegistryTasks)
        If os IsNot Nothing Then
            If os.RegistryHeader Is Nothing Then Exit Sub

            Dim newRRFC As RegistryRowsFinancialControlling
            newRRFC = objectSpace.CreateObject(Of RegistryRowsFinancialControlling)
            newRRFC.RegistryHeader = os.RegistryHeader
            ' row_RRFC_ContractRows is filled by aImport_RRFC_Execute only when the template's
            ' contract row is not yet linked to a controlling row, so a booked contract row is not
            ' linked a second time from here.
            newRRFC.ContractRows = objectSpace.GetObject(Of ContractRows)(os.row_RRFC_ContractRows)
            ' When a contract row is staged, the link is set both ways, so the contract row points
            ' back to the controlling row that books it.
            If newRRFC.ContractRows IsNot Nothing Then newRRFC.ContractRows.RegistryRowsFinancialControlling = newRRFC
            newRRFC.Amount = os.row_RRFC_Amount
            newRRFC.Controlling = os.row_RRFC_Controlling
            newRRFC.CostHolder = os.row_RRFC_CostHolder
            newRRFC.CostPlace = os.row_RRFC_CostPlace
            newRRFC.Note = os.row_RRFC_Note
            newRRFC.JobNumberObjects = os.row_RRFC_JobNumberObjects
            newRRFC.UniqueObjects = os.row_RRFC_UniqueObjects
            newRRFC.File = os.row_RRFC_File

            ' Re-invoice fields are copied only when the flag is set; otherwise the new row keeps
            ' its default values for them.
            If os.row_RRFC_IsReInvoice Then
                newRRFC.IsReInvoice = os.row_RRFC_IsReInvoice
                newRRFC.ReInvoice_Customers = os.row_RRFC_ReInvoice_Customers
                newRRFC.ReInvoiceMode = os.row_RRFC_ReInvoiceMode
                newRRFC.ReInvoiceReason = os.row_RRFC_ReInvoiceReason
            End If

            objectSpace.CommitChanges()
            Me.View.Refresh()
            ' Done after the commit and refresh, so the next staged amount starts from the
            ' header's NettoAmountRemaining. This change to the task is left unsaved.
            os.row_RRFC_Amount = os.RegistryHeader.NettoAmountRemaining
        End If

    End Sub

    ''' <summary>
    ''' Books the staged amount against the technical contract of the header's
    ''' CustomersFrom/Customers pair. A contract row and a controlling row are created and linked
    ''' both ways. Validation is off until the Finally block.
    ''' </summary>
    Private Sub aToTable_RRFC_With_TContract_RegistryTask_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTable_RRFC_With_TContract_RegistryTask.Execute
        Me.Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)
        Try

        Dim objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim os As RegistryTasks = TryCast(MyBase.View.SelectedObjects(0), RegistryTasks)

        ' The technical template is looked up by CustomersFrom alone; the contract is then matched
        ' on both parties plus that template.
        Dim ct As ContractTemplate = objectSpace.FindObject(Of ContractTemplate)(CriteriaOperator.Parse("CustomersFrom=? And IsTechnical=True", os.RegistryHeader.CustomersFrom))
        Dim con As Contracts = objectSpace.FindObject(Of Contracts)(CriteriaOperator.Parse("CustomersFrom=? AND Customers=? AND ContractTemplate=?", os.RegistryHeader.CustomersFrom, os.RegistryHeader.Customers, ct))

        Dim technicalLimit As Double = os.row_RRFC_Controlling.TechnicalContractLimit
        ' A limit of zero on the controlling means none was set, so 200000 is used instead.
        If technicalLimit = 0 Then technicalLimit = 200000

        ' The check covers this single amount only. For example, with no limit set, 150000 is
        ' booked while 250000 throws. The exception leaves the handler after Finally has switched
        ' validation back on.
        If os.row_RRFC_Amount <= technicalLimit Then

            ' When no technical contract exists yet, a signed one is created with dates from the
            ' header and a number from the template's generator.
            If con Is Nothing Then
                con = objectSpace.CreateObject(Of Contracts)()
                con.CustomersFrom = os.RegistryHeader.CustomersFrom
                con.Customers = os.RegistryHeader.Customers
                con.ContractTemplate = ct
                con.DateCreated = os.RegistryHeader.F_DateCreated
                con.DateExecution = os.RegistryHeader.F_DateExecution
                con.DocumentNumber = con.ContractTemplate.NumberGenerator.GetNewNumber(con.ContractTemplate.NumberGenerator, "", "")
                con.State = State.Signed
            End If

            Dim cr As ContractRows = objectSpace.CreateObject(Of ContractRows)()
            cr.Contracts = con
            cr.CurrencyName = os.RegistryHeader.F_CurrencyName
            cr.ContractRowsType = eContractRowsType.eFix
            cr.DateExecution = os.RegistryHeader.F_DateExecution
            cr.Controlling = os.row_RRFC_Controlling

            ' For HUF only NettoPriceHUF is set. Otherwise the amount is kept as HUF and divided
            ' by the rate for DEV; for example, 4000 at rate 400 gives DEV 10, and a zero rate
            ' gives DEV 0.
            If os.RegistryHeader.F_CurrencyName.ShortName = "HUF" Then
                cr.NettoPriceHUF = os.row_RRFC_Amount
            Else
                If os.RegistryHeader.F_CurrencyRate <> 0 Then
                    cr.NettoPriceDEV = os.row_RRFC_Amount / os.RegistryHeader.F_CurrencyRate
                Else
                    cr.NettoPriceDEV = 0
                End If
                cr.NettoPriceHUF = os.row_RRFC_Amount
            End If
            cr.ShortName = os.row_RRFC_Note

            ' Takes the VAT of the first financial row only, then stops. With no financial rows
            ' the contract row keeps its default VAT.
            For Each item As RegistryRowsFinancial In os.RegistryHeader.RegistryRowsFinancial
                cr.VAT = item.VAT
                Exit For
            Next
            cr.UniqueObjects = os.row_RRFC_UniqueObjects
            cr.CostHolder = os.row_RRFC_CostHolder
            cr.CostPlace = os.row_RRFC_CostPlace
            cr.Controlling = os.row_RRFC_Controlling
            cr.JobNumberObjects = os.row_RRFC_JobNumberObjects

            Dim newRRFC As RegistryRowsFinancialControlling
            newRRFC = objectSpace.CreateObject(Of RegistryRowsFinancialControlling)()
            newRRFC.RegistryHeader = os.RegistryHeader
            newRRFC.ContractRows = cr
            newRRFC.Amount = os.row_RRFC_Amount
            newRRFC.Controlling = os.row_RRFC_Controlling
            newRRFC.CostHolder = os.row_RRFC_CostHolder
            newRRFC.CostPlace = os.row_RRFC_CostPlace
            newRRFC.Note = os.row_RRFC_Note
            newRRFC.JobNumberObjects = os.row_RRFC_JobNumberObjects
            newRRFC.UniqueObjects = os.row_RRFC_UniqueObjects
            If os.row_RRFC_IsReInvoice Then
                newRRFC.IsReInvoice = os.row_RRFC_IsReInvoice
                newRRFC.ReInvoice_Customers = os.row_RRFC_ReInvoice_Customers
                newRRFC.ReInvoiceMode = os.row_RRFC_ReInvoiceMode
                newRRFC.ReInvoiceReason = os.row_RRFC_ReInvoiceReason
            End If
            ' Sets the back link from the contract row to the controlling row, so the two stay
            ' paired when committed together.
            cr.RegistryRowsFinancialControlling = newRRFC

            objectSpace.CommitChanges()
            Me.View.Refresh()
            os.row_RRFC_Amount = os.RegistryHeader.NettoAmountRemaining

        Else
            Throw New Exception(String.Format("Technikai limit van beállítva ! {0}", technicalLimit))
        End If

        Finally
            Me.Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
        End Try

    End Sub
    ''' <summary>
    ''' Deletes the controlling rows selected in the detail view's nested
    ''' RegistryRowsFinancialControlling list. It also deletes their contract rows, but only rows
    ''' whose contract uses a technical template. Contract rows under ordinary contracts are kept.
    ''' </summary>
    Private Sub aToTableD_RRFC_RegistryTask_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTableD_RRFC_RegistryTask.Execute
        Dim objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim os As RegistryTasks = TryCast(MyBase.View.SelectedObjects(0), RegistryTasks)

        Dim _crList As ArrayList
        _crList = New ArrayList()
        If os IsNot Nothing Then
            Dim propertyEditor As DevExpress.ExpressApp.Editors.ListPropertyEditor = CType(TryCast(MyBase.View, DevExpress.ExpressApp.DetailView).FindItem("RegistryRowsFinancialControlling"), DevExpress.ExpressApp.Editors.ListPropertyEditor)
            If propertyEditor IsNot Nothing Then
                ' Contract rows are gathered before either Delete call, while each controlling row
                ' still shows its links. A row with no contract row or no contract is skipped.
                For Each itemRRFC As RegistryRowsFinancialControlling In propertyEditor.ListView.SelectedObjects
                    If itemRRFC.ContractRows IsNot Nothing Then
                        If itemRRFC.ContractRows.Contracts IsNot Nothing Then
                            If itemRRFC.ContractRows.Contracts.ContractTemplate.IsTechnical Then
                                _crList.Add(itemRRFC.ContractRows)
                            End If
                        End If
                    End If
                Next itemRRFC
                objectSpace.Delete(propertyEditor.ListView.SelectedObjects)
                objectSpace.Delete(_crList)
                ' Both deletions go out in one commit, then the view is refreshed to drop the
                ' removed rows.
                objectSpace.CommitChanges()
                MyBase.View.Refresh()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds the contract picker in its own object space. Only contracts between the header's two
    ''' parties are listed whose template has PartnerType 1 and is not technical, and whose State is
    ''' 1 or 2.
    ''' </summary>
    Private Sub aToTable_RRFC_With_RContract_RegistryTask_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aToTable_RRFC_With_RContract_RegistryTask.CustomizePopupWindowParams
        Dim popupObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim ObjectSpace As XPObjectSpace = TryCast(MyBase.View.ObjectSpace, XPObjectSpace)
        Dim os As RegistryTasks = TryCast(Me.View.SelectedObjects(0), RegistryTasks)

        Dim cs As New CollectionSource(popupObjectSpace, GetType(Contracts))
        cs.BeginUpdateCriteria()
        cs.Criteria.Add("Filter1", CriteriaOperator.Parse("CustomersFrom.Oid=? and Customers.Oid=? and ContractTemplate.PartnerType=1 and ContractTemplate.IsTechnical=False and (State = 1 OR State = 2)", os.RegistryHeader.CustomersFrom.Oid, os.RegistryHeader.Customers.Oid))
        cs.EndUpdateCriteria()
        e.View = Application.CreateListView("Contracts_Finder_Payables", cs, False)
    End Sub
    ''' <summary>
    ''' Books the staged amount against the contract picked in the popup. GetObject first moves that
    ''' contract from the popup's object space into this view's space so the new rows can point to
    ''' it.
    ''' </summary>
    Private Sub aToTable_RRFC_With_RContract_RegistryTask_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aToTable_RRFC_With_RContract_RegistryTask.Execute
        Dim objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim os As RegistryTasks = TryCast(Me.View.SelectedObjects(0), RegistryTasks)

        Dim _con As Contracts = objectSpace.GetObject(Of Contracts)(TryCast(e.PopupWindow.View.SelectedObjects(0), Contracts))
        If _con Is Nothing Then Exit Sub

        If os IsNot Nothing And _con IsNot Nothing Then

            Dim cr As ContractRows = objectSpace.CreateObject(Of ContractRows)()
            cr.Contracts = _con
            cr.ContractRowsType = eContractRowsType.eFix
            cr.DateExecution = os.RegistryHeader.F_DateExecution
            cr.Controlling = os.row_RRFC_Controlling
            cr.CurrencyName = os.RegistryHeader.F_CurrencyName

            ' NettoPriceHUF always takes the staged amount. DEV is set only for a non-HUF currency
            ' with a non-zero rate, rounded to two decimals away from zero: 25 at rate 200 gives
            ' 0.125, stored as 0.13.
            cr.NettoPriceHUF = os.row_RRFC_Amount
            If cr.CurrencyName.ShortName <> "HUF" Then
                If os.RegistryHeader.F_CurrencyRate <> 0 Then
                    cr.NettoPriceDEV = Round(os.row_RRFC_Amount / os.RegistryHeader.F_CurrencyRate, 2, MidpointRounding.AwayFromZero)
                End If
            End If
            cr.ShortName = os.row_RRFC_Note

            ' The VAT comes from the first financial row of the header, if it has any.
            If os.RegistryHeader.RegistryRowsFinancial.Count > 0 Then
                cr.VAT = os.RegistryHeader.RegistryRowsFinancial(0).VAT
            End If

            cr.CostHolder = os.row_RRFC_CostHolder
            cr.CostPlace = os.row_RRFC_CostPlace
            cr.Controlling = os.row_RRFC_Controlling
            cr.JobNumberObjects = os.row_RRFC_JobNumberObjects
            cr.UniqueObjects = os.row_RRFC_UniqueObjects

            ' Quantity is fixed at one, and the unit is the first one found with
            ' DefaultForBusinnes set.
            cr.QTT = 1
            cr.Units = objectSpace.FindObject(Of Units)(CriteriaOperator.Parse("DefaultForBusinnes=True"))

            Dim newRRFC As RegistryRowsFinancialControlling
            newRRFC = objectSpace.CreateObject(Of RegistryRowsFinancialControlling)()
            newRRFC.RegistryHeader = os.RegistryHeader
            newRRFC.ContractRows = cr
            newRRFC.Amount = os.row_RRFC_Amount
            newRRFC.Controlling = os.row_RRFC_Controlling
            newRRFC.CostHolder = os.row_RRFC_CostHolder
            newRRFC.CostPlace = os.row_RRFC_CostPlace
            newRRFC.Note = os.row_RRFC_Note
            newRRFC.JobNumberObjects = os.row_RRFC_JobNumberObjects
            newRRFC.UniqueObjects = os.row_RRFC_UniqueObjects

            If os.row_RRFC_IsReInvoice Then
                newRRFC.IsReInvoice = os.row_RRFC_IsReInvoice
                newRRFC.ReInvoice_Customers = os.row_RRFC_ReInvoice_Customers
                newRRFC.ReInvoiceMode = os.row_RRFC_ReInvoiceMode
                newRRFC.ReInvoiceReason = os.row_RRFC_ReInvoiceReason
            End If
            cr.RegistryRowsFinancialControlling = newRRFC

            objectSpace.CommitChanges()
        End If

        ' The refresh runs whenever the refresh action is enabled, even if no task was selected
        ' and nothing was created.
        If Me.Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
            Me.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If

    End Sub
    ''' <summary>
    ''' Opens a popup detail view on a new RegistryRowsFinancialControllingTemplatePopup in a fresh
    ''' object space. It gets a new MasterKey and the task's two parties, moved into that space. Any
    ''' error is shown in a message box, and no popup view is set then.
    ''' </summary>
    Private Sub aImport_RRFC_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aImport_RRFC.CustomizePopupWindowParams
        Try
            Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim registryTask As RegistryTasks = TryCast(Me.View.SelectedObjects(0), RegistryTasks)
            If registryTask Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")

            Dim newItem As RegistryRowsFinancialControllingTemplatePopup = objectSpace.CreateObject(Of RegistryRowsFinancialControllingTemplatePopup)()
            newItem.MasterKey = Guid.NewGuid
            newItem.CustomersFrom = objectSpace.GetObject(Of CustomersFrom)(registryTask.CustomersFrom)
            newItem.Customers = objectSpace.GetObject(Of Customers)(registryTask.Customers)
            e.View = Application.CreateDetailView(objectSpace, "RegistryRowsFinancialControllingTemplatePopup_DetailView", False, newItem)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Copies the single template row chosen in the popup into the task's row_RRFC_* staging
    ''' fields. Each reference is moved into the view's object space. Nothing is committed here, so
    ''' the values stay pending until the task is saved.
    ''' </summary>
    Private Sub aImport_RRFC_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aImport_RRFC.Execute
        Try
            Dim objectSpace As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)
            Dim registryTask As RegistryTasks = TryCast(Me.View.SelectedObjects(0), RegistryTasks)
            Dim selectedTemplate As RegistryRowsFinancialControllingTemplatePopup = TryCast(e.PopupWindow.View.SelectedObjects(0), RegistryRowsFinancialControllingTemplatePopup)
            Dim propertyEditor As DevExpress.ExpressApp.Editors.ListPropertyEditor = CType(TryCast(e.PopupWindow.View, DevExpress.ExpressApp.DetailView).FindItem("RegistryRowsFinancialControlling"), DevExpress.ExpressApp.Editors.ListPropertyEditor)
            If propertyEditor Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            Dim selectedItem As RegistryRowsFinancialControlling = TryCast(propertyEditor.ListView.SelectedObjects(0), RegistryRowsFinancialControlling)
            ' A selection that is not a controlling row is rejected here; more than one selection
            ' is rejected next because the template would then be ambiguous.
            If selectedItem Is Nothing Then Throw New Exception("*Nem lett kijelölve egy igazolási sablon sem!")
            If propertyEditor.ListView.SelectedObjects.Count > 1 Then Throw New Exception("*Egynél több igazolási sablon lett kijelölve, nem lehet egyértelműen meghatározni az igazolási sablont!")

            registryTask.row_RRFC_Amount = selectedItem.Amount
            registryTask.row_RRFC_Contracts = objectSpace.GetObject(Of Contracts)(selectedItem.ContractRows.Contracts)
            ' The contract row is staged only when no controlling row owns it yet. Otherwise
            ' Nothing is staged, so booking from the template does not link an owned row again.
            If selectedItem.ContractRows.RegistryRowsFinancialControlling Is Nothing Then
                registryTask.row_RRFC_ContractRows = objectSpace.GetObject(Of ContractRows)(selectedItem.ContractRows)
            Else
                registryTask.row_RRFC_ContractRows = Nothing
            End If
            registryTask.row_RRFC_Controlling = objectSpace.GetObject(Of Controlling)(selectedItem.Controlling)
            registryTask.row_RRFC_CostHolder = objectSpace.GetObject(Of CostHolder)(selectedItem.CostHolder)
            registryTask.row_RRFC_CostPlace = objectSpace.GetObject(Of CostPlace)(selectedItem.CostPlace)
            registryTask.row_RRFC_JobNumberObjects = objectSpace.GetObject(Of JobNumberObjects)(selectedItem.JobNumberObjects)
            registryTask.row_RRFC_UniqueObjects = objectSpace.GetObject(Of UniqueObjects)(selectedItem.UniqueObjects)
            registryTask.row_RRFC_Note = selectedItem.Note

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Sends one mail to the header's HRResponsible for each selected object. The current user's
    ''' HRPerson is the sender. The type of the first selected object decides whether the selection
    ''' is read as headers or as tasks.
    ''' </summary>
    Private Sub aRegistryEmailToResponsible_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aRegistryEmailToResponsible.Execute
        Dim objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim currentUser As DevExpress.Persistent.BaseImpl.User = TryCast(SecuritySystem.CurrentUser, DevExpress.Persistent.BaseImpl.User)
        Dim currentPerson As HRPerson = objectSpace.FindObject(Of HRPerson)(CriteriaOperator.Parse("User.Oid=?", currentUser.Oid))

        If Not MyBase.View.SelectedObjects.Count > 0 Then Exit Sub

        If TypeOf MyBase.View.SelectedObjects(0) Is RegistryHeader Then
            For Each os As RegistryHeader In MyBase.View.SelectedObjects
                Dim _HRResponsible As HRPerson = os.HRResponsible
                Dim _Subject As String = "SIS Business tájékoztatás"
                ' The body lines are the company, partner, registry type, registry number and
                ' topic, joined with CR/LF, with a blank line before the topic.
                Dim _Body As String = "Cég : " & os.CustomersFrom.FullName
                _Body += vbCrLf & "Partner : " & os.Customers.FullName
                _Body += vbCrLf & "Iktatás tipusa : " & os.RegistryType.ShortName
                _Body += vbCrLf & "Iktatószám : " & os.RegistryNumber
                _Body += vbCrLf & vbCrLf & "Téma : " & os.ShortName

                MailSender.SendSMTPMail(objectSpace, currentPerson, _HRResponsible.Email, _Subject, _Body)
            Next
        End If

        ' For tasks the same fields are read through each task's RegistryHeader.
        If TypeOf MyBase.View.SelectedObjects(0) Is RegistryTasks Then
            For Each os As RegistryTasks In MyBase.View.SelectedObjects
                Dim _HRResponsible As HRPerson = os.RegistryHeader.HRResponsible
                Dim _Subject As String = "SIS Business tájékoztatás"
                Dim _Body As String = "Cég : " & os.RegistryHeader.CustomersFrom.FullName
                _Body += vbCrLf & "Partner : " & os.RegistryHeader.Customers.FullName
                _Body += vbCrLf & "Iktatás tipusa : " & os.RegistryHeader.RegistryType.ShortName
                _Body += vbCrLf & "Iktatószám : " & os.RegistryHeader.RegistryNumber
                _Body += vbCrLf & vbCrLf & "Téma : " & os.RegistryHeader.ShortName

                MailSender.SendSMTPMail(objectSpace, currentPerson, _HRResponsible.Email, _Subject, _Body)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Builds the certificate popup over the DeliveryNoteInRows of the task's customer in the
    ''' header's currency. The rows are prepared in a separate object space that is never committed
    ''' here.
    ''' </summary>
    Private Sub aPaymentCertificates_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aPaymentCertificates.CustomizePopupWindowParams
        Try
            Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim rt = objectSpace.GetObjectByKey(Of RegistryTasks)(TryCast(Me.View.SelectedObjects(0), RegistryTasks).Oid)
            Dim cs As New CollectionSource(objectSpace, GetType(DeliveryNoteInRows))
            cs.BeginUpdateCriteria()
            ' Filtering on Oid values works because rt was reloaded by key into this popup space.
            cs.Criteria.Add("1", CriteriaOperator.Parse("DeliveryNoteInHeader.Customers.Oid=? AND DeliveryNoteInHeader.CurrencyName.Oid=?", rt.Customers.Oid, rt.RegistryHeader.F_CurrencyName.Oid))
            cs.EndUpdateCriteria()

            ' Each row starts with QTT_Process 0 and a discount percent worked out from list and
            ' discount price in the header's currency. For example, list 2000 and discount 300
            ' give 15. A zero list price leaves the percent unchanged.
            For Each itemRow As DeliveryNoteInRows In cs.Collection
                itemRow.QTT_Process = 0
                If rt.RegistryHeader.F_CurrencyName.ShortName = "HUF" Then
                    itemRow.controlled_ListPrice = itemRow.ListPriceHUF
                    If itemRow.ListPriceHUF <> 0 Then
                        itemRow.controlled_DiscountPercent = itemRow.DiscountPriceHUF / itemRow.ListPriceHUF * 100
                    End If
                Else
                    itemRow.controlled_ListPrice = itemRow.ListPriceDEV
                    If itemRow.ListPriceDEV <> 0 Then
                        itemRow.controlled_DiscountPercent = itemRow.DiscountPriceDEV / itemRow.ListPriceDEV * 100
                    End If
                End If
            Next

            ' The view id follows the currency, and OnActivated blocks cloning on both ids.
            If rt.RegistryHeader.F_CurrencyName.ShortName = "HUF" Then
                e.View = Application.CreateListView("DeliveryNoteInRows_ListView_Certificate_HUF", cs, False)
            Else
                e.View = Application.CreateListView("DeliveryNoteInRows_ListView_Certificate_DEV", cs, False)
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Turns the processed popup rows into certificate bookings: for each row, a contract row under
    ''' the technical contract, a controlling row and a DeliveryNoteInRRFC link. All of them are
    ''' built in a separate object space and committed together, so a failure saves none.
    ''' </summary>
    Private Sub aPaymentCertificates_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aPaymentCertificates.Execute
        Try
            Dim objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            Using nestedObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

            Dim _RegistryTask As RegistryTasks = TryCast(Me.View.SelectedObjects(0), RegistryTasks)
            ' A controlling is required, because its TechnicalContractLimit caps the booked total.
            If _RegistryTask.row_RRFC_Controlling Is Nothing Then Throw New Exception("*Nincs beállítva kontrolszám!")

            ' Validation stays off until the commit. The Finally block switches it back on even
            ' when the limit check throws.
            Me.Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)

            'Get Contract TemplateTECHNIC
            Dim _CT As ContractTemplate = nestedObjectSpace.FindObject(Of ContractTemplate)(CriteriaOperator.Parse("CustomersFrom=? And IsTechnical=True", nestedObjectSpace.GetObject(Of CustomersFrom)(_RegistryTask.RegistryHeader.CustomersFrom)))
            Dim _contractLimit As Double = _RegistryTask.row_RRFC_Controlling.TechnicalContractLimit
            If _contractLimit = 0 Then _contractLimit = 200000

            '------------------------------------------------------------------------------

            Dim _Contract As Contracts = nestedObjectSpace.FindObject(Of Contracts)(CriteriaOperator.Parse("CustomersFrom=? AND Customers=? AND ContractTemplate=?", nestedObjectSpace.GetObject(Of CustomersFrom)(_RegistryTask.RegistryHeader.CustomersFrom), nestedObjectSpace.GetObject(Of Customers)(_RegistryTask.RegistryHeader.Customers), _CT))
            ' Same find-or-create of the technical contract as the technical-contract action, but
            ' inside the separate object space so it commits together with the rows.
            If _Contract Is Nothing Then
                _Contract = nestedObjectSpace.CreateObject(Of Contracts)()

                With _Contract
                    .CustomersFrom = nestedObjectSpace.GetObject(Of CustomersFrom)(_RegistryTask.RegistryHeader.CustomersFrom)
                    .Customers = nestedObjectSpace.GetObject(Of Customers)(_RegistryTask.RegistryHeader.Customers)
                    .ContractTemplate = _CT

                    .DateCreated = nestedObjectSpace.GetObject(Of Date)(_RegistryTask.RegistryHeader.F_DateCreated)
                    .DateExecution = nestedObjectSpace.GetObject(Of Date)(_RegistryTask.RegistryHeader.F_DateExecution)
                    .DocumentNumber = _Contract.ContractTemplate.NumberGenerator.GetNewNumber(_Contract.ContractTemplate.NumberGenerator, "", "")
                    .State = State.Signed
                End With
            End If

            '------------------------------------------------------------------------------

            Dim _sum As Double = 0
            RaiseEvent InitWork(1, 1, TryCast(e.PopupWindow.View, ListView).CollectionSource.List.Count)
            For Each _Row As DeliveryNoteInRows In TryCast(e.PopupWindow.View, ListView).CollectionSource.Collection
                RaiseEvent DoWork()

                ' Only rows with 0 < QTT_Process <= QTT are booked. With QTT 5, a QTT_Process of 5
                ' is booked, while 0 or 6 is skipped.
                If _Row.QTT_Process > 0 And _Row.QTT_Process <= _Row.QTT Then
                    'Contract Rows
                    Dim _CR As New ContractRows(nestedObjectSpace.Session)
                    With _CR
                        .Contracts = _Contract
                        .CurrencyName = nestedObjectSpace.GetObject(Of CurrencyName)(_RegistryTask.RegistryHeader.F_CurrencyName)
                        .ContractRowsType = eContractRowsType.eFix

                        .DateExecution = _RegistryTask.RegistryHeader.F_DateExecution
                        .Controlling = nestedObjectSpace.GetObject(Of Controlling)(_RegistryTask.row_RRFC_Controlling)
                        ' Here controlled_SumPrice is taken as the currency amount: for HUF it is
                        ' NettoPriceHUF; otherwise it is DEV and HUF is that amount times the
                        ' rate, so 10 at rate 400 gives 4000.
                        If _RegistryTask.RegistryHeader.F_CurrencyName.ShortName = "HUF" Then
                            .NettoPriceHUF = _Row.controlled_SumPrice
                        Else

                            If _RegistryTask.RegistryHeader.F_CurrencyRate <> 0 Then
                                .NettoPriceDEV = _Row.controlled_SumPrice
                            Else
                                .NettoPriceDEV = 0
                            End If
                            .NettoPriceHUF = _Row.controlled_SumPrice * _RegistryTask.RegistryHeader.F_CurrencyRate
                        End If
                        .ShortName = _Row.Products.ShortName
                        .VAT = nestedObjectSpace.GetObject(Of VAT)(_Row.VAT)
                        .UniqueObjects = nestedObjectSpace.GetObject(Of UniqueObjects)(_RegistryTask.row_RRFC_UniqueObjects)
                        .CostHolder = nestedObjectSpace.GetObject(Of CostHolder)(_RegistryTask.row_RRFC_CostHolder)
                        .CostPlace = nestedObjectSpace.GetObject(Of CostPlace)(_RegistryTask.row_RRFC_CostPlace)
                        .Controlling = nestedObjectSpace.GetObject(Of Controlling)(_RegistryTask.row_RRFC_Controlling)
                        .JobNumberObjects = nestedObjectSpace.GetObject(Of JobNumberObjects)(_RegistryTask.row_RRFC_JobNumberObjects)
                    End With

                    'RRFC
                    Dim _RRFC As New RegistryRowsFinancialControlling(nestedObjectSpace.Session)
                    With _RRFC
                        .RegistryHeader = nestedObjectSpace.GetObject(Of RegistryHeader)(_RegistryTask.RegistryHeader)
                        .ContractRows = _CR
                        ' The controlling amount is always the HUF price of its contract row, so
                        ' the limit below is compared in HUF.
                        .Amount = .ContractRows.NettoPriceHUF
                        .Controlling = nestedObjectSpace.GetObject(Of Controlling)(_RegistryTask.row_RRFC_Controlling)
                        .CostHolder = nestedObjectSpace.GetObject(Of CostHolder)(_RegistryTask.row_RRFC_CostHolder)
                        .CostPlace = nestedObjectSpace.GetObject(Of CostPlace)(_RegistryTask.row_RRFC_CostPlace)
                        .Note = _RegistryTask.row_RRFC_Note
                        .JobNumberObjects = nestedObjectSpace.GetObject(Of JobNumberObjects)(_RegistryTask.row_RRFC_JobNumberObjects)
                        .UniqueObjects = nestedObjectSpace.GetObject(Of UniqueObjects)(_RegistryTask.row_RRFC_UniqueObjects)

                        If _RegistryTask.row_RRFC_IsReInvoice Then
                            .IsReInvoice = _RegistryTask.row_RRFC_IsReInvoice
                            .ReInvoice_Customers = nestedObjectSpace.GetObject(Of Customers)(_RegistryTask.row_RRFC_ReInvoice_Customers)
                            .ReInvoiceMode = _RegistryTask.row_RRFC_ReInvoiceMode
                            .ReInvoiceReason = _RegistryTask.row_RRFC_ReInvoiceReason
                        End If
                    End With
                    _CR.RegistryRowsFinancialControlling = _RRFC
                    _sum += _RRFC.Amount
                    ' The limit applies to the running total of all booked rows. With the default
                    ' 200000, rows of 120000 and 90000 reach 210000, and the second row throws
                    ' before anything is committed.
                    If _sum > _contractLimit Then Throw New Exception(String.Format("Technikai limit van beállítva ! {0}", _contractLimit))

                    'Certificate
                    Dim _DNIRRFC As New DeliveryNoteInRRFC(nestedObjectSpace.Session)
                    With _DNIRRFC
                        ' The delivery row is reloaded by Oid because the popup rows belong to
                        ' another object space.
                        .DeliveryNoteInRows = nestedObjectSpace.GetObjectByKey(Of DeliveryNoteInRows)(_Row.Oid)
                        .RegistryRowsFinancialControlling = _RRFC
                        .QTT_Controlled = _Row.QTT_Process
                    End With
                End If
            Next

            ' One commit for all rows; FinalWork follows only when it succeeds.
            nestedObjectSpace.CommitChanges()
            RaiseEvent FinalWork()
            Me.Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)

            ' The refresh reloads this view so it shows rows committed through the other object
            ' space.
            If Me.Frame.GetController(Of RefreshController) Is Nothing Then
            ElseIf Me.Frame.GetController(Of RefreshController).RefreshAction Is Nothing Then
            ElseIf Me.Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
                Me.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
            End If
            End Using

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            Me.Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
        End Try
    End Sub

End Class

' Adds data-wipe actions to XAF detail views in a Windows application. InitializeComponent builds
' three SimpleActions, each of which asks for confirmation, and the constructor registers them.
' The first deletes every object of a long fixed list of business types and sets every
' NumberGeneratorSemafor counter to zero. The second deletes all objects of the type that the
' selected ResetObjects record names. The third deletes the stock-movement tables through its own
' UnitOfWork. The two reset actions go ahead only for the user name "SysAdmin"; on activation the
' storage action is switched off, and on the GLReset detail view the standard editing and
' navigation controllers are disabled.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports AlroNix.Module
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Win
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports Gnostice.PDFOne


''' <summary>
''' View controller limited to detail views. Its Execute handlers do bulk deletes and then commit,
''' so anything they remove is gone once the commit succeeds.
''' </summary>
Public Class GLResetVC
    Inherits DevExpress.ExpressApp.ViewController

    'Required by the Controller Designer
    Private components As System.ComponentModel.IContainer

    Private _WaitFormClass As New WaitFormClass

    ''' <summary>
    ''' Designer constructor: runs the parameterless constructor first, so the actions exist and are
    ''' registered, then adds itself to the given container so that container disposes it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    'Controller overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The components container owns the three actions created in InitializeComponent, so
        ' disposing it disposes them too.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' NOTE: The following procedure is required by the Controller Designer
    ' It can be modified using the Controller Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aResetStorageTransactions = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aResetAll = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aResetObject = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aResetStorageTransactions
        '
        Me.aResetStorageTransactions.Caption = "Reset Storage Transactions"
        Me.aResetStorageTransactions.ConfirmationMessage = "Do you want to execute command ?"
        Me.aResetStorageTransactions.Id = "aResetStorageTransactions"
        Me.aResetStorageTransactions.ImageName = "data_delete"
        Me.aResetStorageTransactions.Shortcut = Nothing
        Me.aResetStorageTransactions.Tag = Nothing
        Me.aResetStorageTransactions.TargetObjectsCriteria = Nothing
        Me.aResetStorageTransactions.TargetViewId = ""
        Me.aResetStorageTransactions.ToolTip = Nothing
        Me.aResetStorageTransactions.TypeOfView = Nothing
        '
        'aResetAll
        '
        Me.aResetAll.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        Me.aResetAll.Caption = "aReset All"
        Me.aResetAll.Category = "Edit"
        Me.aResetAll.ConfirmationMessage = "Do you want to execute command ?"
        Me.aResetAll.Id = "aResetAll"
        Me.aResetAll.ImageName = Nothing
        Me.aResetAll.Shortcut = Nothing
        Me.aResetAll.Tag = Nothing
        Me.aResetAll.TargetObjectsCriteria = Nothing
        Me.aResetAll.TargetObjectType = GetType(ResetObjects)
        Me.aResetAll.TargetViewId = Nothing
        Me.aResetAll.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aResetAll.ToolTip = Nothing
        Me.aResetAll.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aResetObject
        '
        Me.aResetObject.Caption = "aReset Object"
        Me.aResetObject.Category = "RecordEdit"
        Me.aResetObject.ConfirmationMessage = "Do you want to execute command ?"
        Me.aResetObject.Id = "aResetObject"
        Me.aResetObject.ImageName = Nothing
        Me.aResetObject.Shortcut = Nothing
        Me.aResetObject.Tag = Nothing
        Me.aResetObject.TargetObjectsCriteria = Nothing
        Me.aResetObject.TargetObjectType = GetType(ResetObjects)
        Me.aResetObject.TargetViewId = ""
        Me.aResetObject.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aResetObject.ToolTip = Nothing
        Me.aResetObject.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'GLResetVC
        '
        Me.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)

    End Sub
    ''' <summary>
    ''' WithEvents is needed for the Handles clauses below, which attach each Execute handler.
    ''' aResetAll and aResetObject only appear on detail views of ResetObjects, while
    ''' aResetStorageTransactions has no target object type.
    ''' </summary>
    Friend WithEvents aResetAll As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aResetObject As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aResetStorageTransactions As DevExpress.ExpressApp.Actions.SimpleAction

    ''' <summary>
    ''' InitializeComponent must run first: it creates the components container and the actions that
    ''' RegisterActions then hands to the controller.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)


        ' Target required Views (via the TargetXXX properties) and create their Actions.
    End Sub
    ''' <summary>
    ''' Runs each time the controller is activated for a detail view.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' VCtrl is the GLResetVC instance that the frame holds, and only its storage action is
        ' switched off here.
        Dim VCtrl As GLResetVC
        ' Perform various tasks depending on the target View.
        VCtrl = Frame.GetController(Of GLResetVC)
        ' Adds a False item to the storage action's Active list. The action stays hidden while any
        ' item in that list is False, so its handler cannot be started from the UI unless this
        ' item is later set to True.
        VCtrl.aResetStorageTransactions.Active.SetItemValue("", False)
        ' Only the view with this exact Id loses the standard controllers. Other detail views that
        ' this controller targets keep save, new, delete, refresh and record navigation.
        If Me.View.Id = "GLReset_DetailView" Then
            ' Each Active("") = False adds a deactivating item under the same key, turning off
            ' that system controller and its actions for this frame.
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RecordsNavigationController).Active("") = False
        End If

    End Sub

    ''' <summary>
    ''' Wipes the fixed list of types in ResetAll. Any user whose name is not exactly "SysAdmin"
    ''' returns at once, and nothing is loaded or deleted.
    ''' </summary>
    Private Sub aResetAll_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aResetAll.Execute
        If SecuritySystem.CurrentUserName <> "SysAdmin" Then Exit Sub
        ' Uses the view's own object space, so the delete and commit in ResetAll apply to the
        ' space the view is showing. ResetAll needs this cast to yield an XPObjectSpace rather
        ' than Nothing.
        Dim objspaceTrans As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ResetAll(objspaceTrans)
    End Sub

    ''' <summary>
    ''' Deletes every persisted object of one type, chosen by the first selected ResetObjects
    ''' record. Needs at least one selected object, because SelectedObjects(0) is read without a
    ''' count check.
    ''' </summary>
    Private Sub aResetObject_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aResetObject.Execute
        Dim SelectedObjects As ResetObjects = TryCast(e.SelectedObjects(0), ResetObjects)


        ' A separate object space does the deletion, so unsaved changes in the current view are
        ' neither committed nor discarded by this commit.
        Using os As XPObjectSpace = Application.CreateObjectSpace
        Dim AR As New System.Collections.ArrayList
        ' ObjectType on the selected record decides which table is emptied. For example, if it
        ' holds GetType(InvoiceRows), every InvoiceRows object is loaded and deleted.
        Dim type As Type = SelectedObjects.ObjectType
        Dim DB_Name As String = Application.ConnectionString.ToUpper

        ' The user check comes after the object space is opened. Exit Sub still leaves through End
        ' Using, so os is disposed, but the Refresh below is skipped.
        If SecuritySystem.CurrentUserName <> "SysAdmin" Then Exit Sub

        ' GetObjects with only a type and no criteria returns all objects of that type. They are
        ' copied into the ArrayList so that the whole set can be passed to one Delete call.
        AR.AddRange(os.GetObjects(type))
        os.Delete(AR)
        os.CommitChanges()
        End Using
        ' After the separate space has committed, the view's object space reloads so it stops
        ' showing the deleted objects.
        ObjectSpace.Refresh()
    End Sub

    ''' <summary>
    ''' Clears the storage tables. This handler checks no user name, and it is reachable only if the
    ''' Active item set in OnActivated is cleared.
    ''' </summary>
    Private Sub aResetStorageTransactions_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aResetStorageTransactions.Execute
        Dim objspaceTrans As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ' The UnitOfWork shares the view session's data layer, so it writes to the same database
        ' but commits on its own, apart from the view's object space.
        Using objectsession2 As New UnitOfWork(objspaceTrans.Session.DataLayer)


        Dim xpcoll As XPCollection

        ' The criterion "1=1" matches every record, and New SortProperty(-1) {} is a zero-length
        ' array, meaning no sorting. Out rows are deleted before out headers.
        xpcoll = New XPCollection(objectsession2, GetType(StorageOutRows), CriteriaOperator.Parse("1=1"), New SortProperty(-1) {})
        objectsession2.Delete(xpcoll)
        xpcoll = New XPCollection(objectsession2, GetType(StorageOutHeader), CriteriaOperator.Parse("1=1"), New SortProperty(-1) {})
        objectsession2.Delete(xpcoll)

        ' The same pattern is applied to the in side: rows first, then headers.
        xpcoll = New XPCollection(objectsession2, GetType(StorageInRows), CriteriaOperator.Parse("1=1"), New SortProperty(-1) {})
        objectsession2.Delete(xpcoll)
        xpcoll = New XPCollection(objectsession2, GetType(StorageInHeader), CriteriaOperator.Parse("1=1"), New SortProperty(-1) {})
        objectsession2.Delete(xpcoll)

        ' Link rows and computed records come last. Every delete is sent in the single
        ' CommitChanges below, so an error there rolls back the whole UnitOfWork commit rather
        ' than leaving part of it applied.
        xpcoll = New XPCollection(objectsession2, GetType(StorageOutRowsInRows), CriteriaOperator.Parse("1=1"), New SortProperty(-1) {})
        objectsession2.Delete(xpcoll)

        xpcoll = New XPCollection(objectsession2, GetType(StorageComputed), CriteriaOperator.Parse("1=1"), New SortProperty(-1) {})
        objectsession2.Delete(xpcoll)

        objectsession2.CommitChanges()
        End Using
        ' Reloads the view's object space, which did not take part in the UnitOfWork's commit.
        ObjectSpace.Refresh()

    End Sub
    ''' <summary>
    ''' Collects every object of each listed type into one list, zeroes the number-generator
    ''' counters, then deletes the list and commits once. _ocur must not be Nothing. The counter
    ''' objects are only updated, not deleted, and ResetObjects is not in the list.
    ''' </summary>
    Public Sub ResetAll(ByVal _ocur As XPObjectSpace)
        ' The ArrayList grows with each AddRange. With 2 InvoiceHeader and 5 InvoiceRows objects,
        ' for example, those two calls add 7 entries, and they are deleted together with all the
        ' others.
        Dim AR As New System.Collections.ArrayList
        AR.AddRange(_ocur.GetObjects(GetType(ABRQueryCustomersFrom)))
        AR.AddRange(_ocur.GetObjects(GetType(ABRQueryHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(ABRQueryRows)))
        AR.AddRange(_ocur.GetObjects(GetType(ABRQueryRowsDetail)))
        AR.AddRange(_ocur.GetObjects(GetType(Answer)))
        AR.AddRange(_ocur.GetObjects(GetType(AssetsHandling)))
        AR.AddRange(_ocur.GetObjects(GetType(AssetsHandlingActivity)))
        AR.AddRange(_ocur.GetObjects(GetType(AssetsHandlingPCI)))
        AR.AddRange(_ocur.GetObjects(GetType(AssetsPCIHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(AssetsPCIRows)))
        AR.AddRange(_ocur.GetObjects(GetType(BallanceHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(BallanceRows)))
        AR.AddRange(_ocur.GetObjects(GetType(BankImportHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(BankImportHeaderSum)))
        AR.AddRange(_ocur.GetObjects(GetType(BankImportHeaderSumDetail)))
        AR.AddRange(_ocur.GetObjects(GetType(BankInformation)))
        AR.AddRange(_ocur.GetObjects(GetType(BankParameterDEV)))
        AR.AddRange(_ocur.GetObjects(GetType(BookEntryCheck)))
        AR.AddRange(_ocur.GetObjects(GetType(SOLLADORGeneratedInvoice)))
        AR.AddRange(_ocur.GetObjects(GetType(SOLLADORGeneratedInvoiceDocuments)))
        AR.AddRange(_ocur.GetObjects(GetType(SOLLADORImportHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(SOLLADORImportRows)))
        AR.AddRange(_ocur.GetObjects(GetType(SOLLADORTelecomInvoiceType)))
        AR.AddRange(_ocur.GetObjects(GetType(CertificateofContractHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(CertificateofContractRows)))
        AR.AddRange(_ocur.GetObjects(GetType(ContractMileStone)))
        AR.AddRange(_ocur.GetObjects(GetType(ContractProductHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(ContractProductLINQ)))
        AR.AddRange(_ocur.GetObjects(GetType(ContractProductRows)))
        AR.AddRange(_ocur.GetObjects(GetType(ContractProductRowsEvent)))
        AR.AddRange(_ocur.GetObjects(GetType(ContractProductRowsInOut)))
        AR.AddRange(_ocur.GetObjects(GetType(ContractRows)))
        AR.AddRange(_ocur.GetObjects(GetType(ContractRowsCloneView)))
        AR.AddRange(_ocur.GetObjects(GetType(ContractRowsDividePopup)))
        AR.AddRange(_ocur.GetObjects(GetType(ContractRowsToFinalInvoice)))
        AR.AddRange(_ocur.GetObjects(GetType(Contracts)))
        AR.AddRange(_ocur.GetObjects(GetType(ContractsCloneView)))


        AR.AddRange(_ocur.GetObjects(GetType(ContractsFromAcknowledgement_PopUp)))
        AR.AddRange(_ocur.GetObjects(GetType(ContractsRowsToInvoice)))
        AR.AddRange(_ocur.GetObjects(GetType(Corner)))
        AR.AddRange(_ocur.GetObjects(GetType(CRM_Leads)))
        AR.AddRange(_ocur.GetObjects(GetType(CRM_Leads_Activity)))
        AR.AddRange(_ocur.GetObjects(GetType(CRM_Leads_Activity_Task)))
        AR.AddRange(_ocur.GetObjects(GetType(CRM_Leads_Actvity_Completed_Popup)))


        AR.AddRange(_ocur.GetObjects(GetType(CRM_Leads_Qualification)))
        AR.AddRange(_ocur.GetObjects(GetType(CRM_Opportunities)))
        AR.AddRange(_ocur.GetObjects(GetType(CRMEstate_Leads)))
        AR.AddRange(_ocur.GetObjects(GetType(CRMEstate_Leads_Activity)))
        AR.AddRange(_ocur.GetObjects(GetType(CRMEstate_Leads_Immovables)))
        AR.AddRange(_ocur.GetObjects(GetType(CRMEstate_Leads_Immovables_Reservation)))
        AR.AddRange(_ocur.GetObjects(GetType(CRMEstate_Leads_Immovables_Reservation_Popup)))
        AR.AddRange(_ocur.GetObjects(GetType(CRMEstate_Opportunity)))
        AR.AddRange(_ocur.GetObjects(GetType(CRMEstate_Opportunity_AdvanceMoney)))
        AR.AddRange(_ocur.GetObjects(GetType(CRMEstate_Opportunity_Customers)))
        AR.AddRange(_ocur.GetObjects(GetType(CRMEstate_Opportunity_Immovables)))


        AR.AddRange(_ocur.GetObjects(GetType(CRMEstate_Opportunity_Payment_Forecast)))
        AR.AddRange(_ocur.GetObjects(GetType(CRMEstate_Opportunity_Rent)))
        AR.AddRange(_ocur.GetObjects(GetType(CRMNote)))
        AR.AddRange(_ocur.GetObjects(GetType(CRMTask)))
        AR.AddRange(_ocur.GetObjects(GetType(DeliveryNoteInFromOrderOutRowsHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(DeliveryNoteInFromOrderOutRowsRows)))
        AR.AddRange(_ocur.GetObjects(GetType(DeliveryNoteInHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(DeliveryNoteInRows)))
        AR.AddRange(_ocur.GetObjects(GetType(DeliveryNoteInToStorageInHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(DeliveryNoteOutHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(DeliveryNoteOutRows)))
        AR.AddRange(_ocur.GetObjects(GetType(Events)))
        AR.AddRange(_ocur.GetObjects(GetType(GLAccounts)))
        AR.AddRange(_ocur.GetObjects(GetType(GLBank)))
        AR.AddRange(_ocur.GetObjects(GetType(GLBankDivide)))
        AR.AddRange(_ocur.GetObjects(GetType(GLCardsHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(GLCardsRows)))
        AR.AddRange(_ocur.GetObjects(GetType(GLCassa)))
        AR.AddRange(_ocur.GetObjects(GetType(GLCassaOpenClose)))
        AR.AddRange(_ocur.GetObjects(GetType(GLClosingRecord)))
        AR.AddRange(_ocur.GetObjects(GetType(GLClosingTime)))
        AR.AddRange(_ocur.GetObjects(GetType(GLCompensation)))


        AR.AddRange(_ocur.GetObjects(GetType(GLDetails)))
        AR.AddRange(_ocur.GetObjects(GetType(GLFileData)))
        AR.AddRange(_ocur.GetObjects(GetType(GLHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(GLMixed)))
        AR.AddRange(_ocur.GetObjects(GetType(GLRegister)))
        AR.AddRange(_ocur.GetObjects(GetType(GLReport)))
        AR.AddRange(_ocur.GetObjects(GetType(GLReportRows)))
        ' GLResetAll is one of the deleted types, so its records are removed along with the
        ' business data.
        AR.AddRange(_ocur.GetObjects(GetType(GLResetAll)))
        AR.AddRange(_ocur.GetObjects(GetType(GLRows)))
        AR.AddRange(_ocur.GetObjects(GetType(GLRowsCheck)))
        AR.AddRange(_ocur.GetObjects(GetType(GLRowsDivide)))
        AR.AddRange(_ocur.GetObjects(GetType(GLRowsDivideH)))
        AR.AddRange(_ocur.GetObjects(GetType(GLRowsDivideR)))
        AR.AddRange(_ocur.GetObjects(GetType(ImmovablesCostRecord)))
        AR.AddRange(_ocur.GetObjects(GetType(ImmovablesCostRecordEvents)))
        AR.AddRange(_ocur.GetObjects(GetType(ImmovablesCostRecordExcel)))


        AR.AddRange(_ocur.GetObjects(GetType(ImmovablesCostRecordGroup)))
        AR.AddRange(_ocur.GetObjects(GetType(ImmovablesPriceListHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(ImmovablesPriceListRowsA)))
        AR.AddRange(_ocur.GetObjects(GetType(ImmovablesPriceListRowsC)))
        AR.AddRange(_ocur.GetObjects(GetType(ImmovablesPriceListRowsG)))
        AR.AddRange(_ocur.GetObjects(GetType(ImmovablesPriceListRowsO)))
        AR.AddRange(_ocur.GetObjects(GetType(ImmovableStatus)))
        AR.AddRange(_ocur.GetObjects(GetType(InstallmentPayment)))
        AR.AddRange(_ocur.GetObjects(GetType(InventoryDifferent)))
        AR.AddRange(_ocur.GetObjects(GetType(InventoryHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(InventoryPDA)))


        AR.AddRange(_ocur.GetObjects(GetType(InventorySC)))
        AR.AddRange(_ocur.GetObjects(GetType(InventorySIR)))
        AR.AddRange(_ocur.GetObjects(GetType(InvoiceChoiceNextStep)))

        AR.AddRange(_ocur.GetObjects(GetType(InvoiceHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(InvoiceNameParameters)))
        AR.AddRange(_ocur.GetObjects(GetType(InvoiceRows)))
        AR.AddRange(_ocur.GetObjects(GetType(InvoiceRowsFIFO)))
        AR.AddRange(_ocur.GetObjects(GetType(InvoiceVATRows)))
        AR.AddRange(_ocur.GetObjects(GetType(LateCharges)))
        AR.AddRange(_ocur.GetObjects(GetType(LiquidAssetsBallanceHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(LiquidAssetsBallanceRows)))
        AR.AddRange(_ocur.GetObjects(GetType(LiquidAssetsReturnDenomination)))
        AR.AddRange(_ocur.GetObjects(GetType(LiquidAssetsReturnHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(LiquidAssetsReturnRows)))
        AR.AddRange(_ocur.GetObjects(GetType(ModifyProductsParameters)))
        AR.AddRange(_ocur.GetObjects(GetType(MySceduleFileData)))
        AR.AddRange(_ocur.GetObjects(GetType(MySchedule)))
        AR.AddRange(_ocur.GetObjects(GetType(MyTasks)))
        AR.AddRange(_ocur.GetObjects(GetType(OfferInHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(OfferInheaderFileAttachment)))
        AR.AddRange(_ocur.GetObjects(GetType(OfferInRows)))
        AR.AddRange(_ocur.GetObjects(GetType(OfferOutCostRows)))
        AR.AddRange(_ocur.GetObjects(GetType(OfferOutHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(OfferOutRows)))
        AR.AddRange(_ocur.GetObjects(GetType(OfferOutVATRows)))
        AR.AddRange(_ocur.GetObjects(GetType(Offices)))
        AR.AddRange(_ocur.GetObjects(GetType(OrderInAcknowledgementHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(OrderInAcknowledgementRows)))
        AR.AddRange(_ocur.GetObjects(GetType(OrderInAcknowledgementVAT)))
        AR.AddRange(_ocur.GetObjects(GetType(OrderInHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(OrderInHeaderFromOfferOutRowsHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(OrderInHeaderFromOfferOutRowsRows)))
        AR.AddRange(_ocur.GetObjects(GetType(OrderInHeaderVAT)))
        AR.AddRange(_ocur.GetObjects(GetType(OrderInRows)))
        AR.AddRange(_ocur.GetObjects(GetType(OrderInRowsOther)))
        AR.AddRange(_ocur.GetObjects(GetType(OrderInTo)))
        AR.AddRange(_ocur.GetObjects(GetType(OrderInToDispose)))
        AR.AddRange(_ocur.GetObjects(GetType(OrderOutHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(OrderOutRows)))
        AR.AddRange(_ocur.GetObjects(GetType(OutlookEMail)))
        AR.AddRange(_ocur.GetObjects(GetType(OutlookEMailAttachments)))
        AR.AddRange(_ocur.GetObjects(GetType(OutlookEMailIn)))
        AR.AddRange(_ocur.GetObjects(GetType(OutlookReminder)))


        AR.AddRange(_ocur.GetObjects(GetType(PartnerAccountConnectionInfoQueryHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(PartnerAccountConnectionInfoQueryPartner)))
        AR.AddRange(_ocur.GetObjects(GetType(PartnerAccountConnectionInfoQueryRows)))
        AR.AddRange(_ocur.GetObjects(GetType(PartnerAccountConnectionInfoQuerySelectedCustomers)))
        AR.AddRange(_ocur.GetObjects(GetType(PartnerAccountConnectionInfoQuerySelectedCustomersFrom)))
        AR.AddRange(_ocur.GetObjects(GetType(PartnerConnectionInfoCleanUp_PopupWindow)))
        AR.AddRange(_ocur.GetObjects(GetType(PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem)))
        AR.AddRange(_ocur.GetObjects(GetType(PartnerConnectionInfoDetailView)))
        AR.AddRange(_ocur.GetObjects(GetType(PartnerConnectionInfoSpecTran_PopupWindow)))
        AR.AddRange(_ocur.GetObjects(GetType(PCIDetail)))


        AR.AddRange(_ocur.GetObjects(GetType(PCIGroup)))
        AR.AddRange(_ocur.GetObjects(GetType(PermissionMatrix)))
        AR.AddRange(_ocur.GetObjects(GetType(ProjectPlan)))
        AR.AddRange(_ocur.GetObjects(GetType(ProjectPlanRows)))
        AR.AddRange(_ocur.GetObjects(GetType(Question)))
        AR.AddRange(_ocur.GetObjects(GetType(RegistryBankTransfer)))
        AR.AddRange(_ocur.GetObjects(GetType(RegistryChoiceNextStep)))

        AR.AddRange(_ocur.GetObjects(GetType(RegistryFileData)))
        AR.AddRange(_ocur.GetObjects(GetType(RegistryHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(RegistryRows)))
        AR.AddRange(_ocur.GetObjects(GetType(RegistryRowsDeliveryNoteIn)))
        AR.AddRange(_ocur.GetObjects(GetType(RegistryRowsFinancial)))
        AR.AddRange(_ocur.GetObjects(GetType(RegistryRowsFinancialControlling)))
        AR.AddRange(_ocur.GetObjects(GetType(RegistryRowsFinancialControlling_ReInvoicePopupWindow)))
        AR.AddRange(_ocur.GetObjects(GetType(RegistryRowsFinancialControllingPopupWindow)))
        AR.AddRange(_ocur.GetObjects(GetType(RegistryTasks)))
        AR.AddRange(_ocur.GetObjects(GetType(Reply)))


        AR.AddRange(_ocur.GetObjects(GetType(RRFCQueryHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(RRFCQueryRows)))
        AR.AddRange(_ocur.GetObjects(GetType(VELTEVIK_Top10_Customers)))
        AR.AddRange(_ocur.GetObjects(GetType(SpecTranRevaluation)))
        AR.AddRange(_ocur.GetObjects(GetType(SpecTranRevaluationRowsAccounts)))
        ' The storage tables cleared by aResetStorageTransactions are also in this list, so
        ' ResetAll clears them too.
        AR.AddRange(_ocur.GetObjects(GetType(StorageComputed)))
        AR.AddRange(_ocur.GetObjects(GetType(StorageInfromDeliveryNoteInRowsHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(StorageInfromDeliveryNoteInRowsRows)))
        AR.AddRange(_ocur.GetObjects(GetType(StorageInHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(StorageInRows)))
        AR.AddRange(_ocur.GetObjects(GetType(StorageMoveEvents)))
        AR.AddRange(_ocur.GetObjects(GetType(StorageOutCirculation)))
        AR.AddRange(_ocur.GetObjects(GetType(StorageOutHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(StorageOutRows)))
        AR.AddRange(_ocur.GetObjects(GetType(StorageOutRowsInRows)))
        AR.AddRange(_ocur.GetObjects(GetType(StoragePDACollectionHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(StoragePDACollectionRows)))
        AR.AddRange(_ocur.GetObjects(GetType(TakeoverProtocolHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(TakeoverProtocolRows)))
        AR.AddRange(_ocur.GetObjects(GetType(TrialBalance)))
        AR.AddRange(_ocur.GetObjects(GetType(TrialBalanceHeader)))
        AR.AddRange(_ocur.GetObjects(GetType(TrialBalanceOpenClose)))


        AR.AddRange(_ocur.GetObjects(GetType(TrialBalanceSum)))
        AR.AddRange(_ocur.GetObjects(GetType(VATReport)))
        AR.AddRange(_ocur.GetObjects(GetType(VATReportDetail)))
        AR.AddRange(_ocur.GetObjects(GetType(VATReportFileAttachment)))
        AR.AddRange(_ocur.GetObjects(GetType(VATReportGroup)))
        AR.AddRange(_ocur.GetObjects(GetType(VATReportNoPayDetail)))
        AR.AddRange(_ocur.GetObjects(GetType(Daltenia)))
        AR.AddRange(_ocur.GetObjects(GetType(Worksheet_CostRows)))
        AR.AddRange(_ocur.GetObjects(GetType(Worksheet_Documets)))
        AR.AddRange(_ocur.GetObjects(GetType(WorkSheet_Header)))
        AR.AddRange(_ocur.GetObjects(GetType(WorkSheet_Rows)))
        AR.AddRange(_ocur.GetObjects(GetType(XLSImports)))
        ' The collection is built on the same session as _ocur, so the counter changes are saved
        ' by the same CommitChanges as the deletions. The criterion "Oid=Oid" matches each record
        ' whose Oid is not null.
        Dim _XPCNG As New XPCollection(Of NumberGeneratorSemafor)(_ocur.Session, CriteriaOperator.Parse("Oid=Oid"), New SortProperty(-1) {})
        For Each _NG As NumberGeneratorSemafor In _XPCNG
            ' Setting SerialNumber to 0 means later number generation starts again from the reset
            ' value instead of continuing after the deleted documents.
            _NG.SerialNumber = 0
        Next
        ' Marks everything gathered above for deletion in one call. Nothing reaches the database
        ' until the commit that follows.
        _ocur.Delete(AR)

        ' A single commit saves both the deletions and the zeroed counters. If it throws, the
        ' changes stay pending in _ocur rather than being partly saved.
        _ocur.CommitChanges()


    End Sub
End Class

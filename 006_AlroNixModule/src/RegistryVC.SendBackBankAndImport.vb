' Handles the registry controller's popup and simple actions: sending a registry document back,
' building one re-invoice contract row from several controlling rows, splitting and merging bank
' transfer packages, and importing invoice data into a registry header. Each popup action works in
' two steps. CustomizePopupWindowParams builds a helper object or list in a new object space and
' shows it. Execute then reads the popup's selected object and applies the changes in the view's
' own object space. The re-invoice and merge actions read the class-level selection_RegistryVC
' list, and the re-invoice popup sets noselect_RegistryVC on opening and clears it on execute or
' cancel.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.ReportsV2
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports AlroNix.[Module].BusinessObjects

Partial Public Class RegistryVC
    Inherits ViewController

    ''' <summary>
    ''' Prepares the send-back popup with a DocumentSentBackView whose defaults are an empty cause
    ''' and the letter return type. It uses a new object space, so edits made in the popup stay
    ''' apart from the registry view's pending changes until Execute copies them over.
    ''' </summary>
    Private Sub aDocumentSentBack_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aDocumentSentBack.CustomizePopupWindowParams
        Dim _currentObjectSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
        Dim _lastobjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

        Dim DSB As DocumentSentBackView
        DSB = _lastobjectSpace.CreateObject(Of DocumentSentBackView)()
        DSB.CauseOfRefuse = ""
        DSB.ReturnType = eDeliveryType.eLetter

        DSB.Save()
        ' The record is created in the popup's own object space, so nothing is committed
        ' before the user accepts. The popup edits this instance directly.
        Dim FilteredPCI As DocumentSentBackView = _lastobjectSpace.GetObject(DSB)

        e.View = Application.CreateDetailView(_lastobjectSpace, "DocumentSentBackView_DetailView", False, FilteredPCI)
    End Sub

    ''' <summary>
    ''' Declines the selected registry header, but only if nothing downstream depends on it. It
    ''' loads the header's bank transfers, financial rows, controlling rows and open tasks, and sets
    ''' three flags from them. If all three are false it resets the header and deletes its rows;
    ''' otherwise it throws a message for the first blocking reason.
    ''' </summary>
    Private Sub aDocumentSentBack_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aDocumentSentBack.Execute
        Dim _currentObjectSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
        Dim _lastobjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _currObj As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)
        Dim _lastObj As DocumentSentBackView = TryCast(e.PopupWindow.View.SelectedObjects(0), DocumentSentBackView)

        Dim PCICollection As XPCollection
        PCICollection = _currentObjectSpace.CreateCollection(GetType(RegistryBankTransfer), CriteriaOperator.Parse("RegistryHeader=?", _currObj))

        Dim REFGLCollection As XPCollection
        REFGLCollection = _currentObjectSpace.CreateCollection(GetType(RegistryRowsFinancial), CriteriaOperator.Parse("RegistryHeader=?", _currObj))

        Dim GLCollection As XPCollection
        GLCollection = _currentObjectSpace.CreateCollection(GetType(RegistryRowsFinancialControlling), CriteriaOperator.Parse("RegistryHeader=?", _currObj))

        Dim TaskCollection As XPCollection
        ' Only tasks whose Status is '0' are loaded, so tasks already in another state are left as
        ' they are when the header is declined.
        TaskCollection = View.ObjectSpace.CreateCollection(GetType(RegistryTasks), CriteriaOperator.Parse("RegistryHeader = ? AND Status='0'", _currObj))

        Dim IsBankTransfer As Boolean = False
        Dim IsTD As Boolean = False
        Dim IsCont_ReInv As Boolean = False

        Dim Item_REFGLC As RegistryRowsFinancialControlling
        For Each Item_REFGLC In GLCollection
            ' A controlling row linked to ContractRows marks invoice certification (IsTD). A row
            ' with ReInvoice_ContractRows, which aCreateReInvoiceContractRow_Execute sets, marks
            ' that the row was re-invoiced.
            If Not Item_REFGLC.ContractRows Is Nothing Then
                IsTD = True
            End If
            If Not Item_REFGLC.ReInvoice_ContractRows Is Nothing Then
                IsCont_ReInv = True
            End If
        Next

        Dim Item_PCI As RegistryBankTransfer
        For Each Item_PCI In PCICollection
            ' A non-empty BankSavedFileName means the transfer is already in a bank file. VB
            ' string equality treats Nothing as "", so transfers with no file name do not block
            ' the send-back.
            If Not Item_PCI.BankSavedFileName = "" Then
                IsBankTransfer = True
            End If
        Next

        ' Proceeds only when all three flags are false. For example, one controlling row with
        ' ContractRows set makes IsTD true, so the Else branch throws the certification message
        ' and nothing is changed.
        If Not IsTD And Not IsCont_ReInv And Not IsBankTransfer Then
            ' The popup object lives in another object space, so its values are brought into the
            ' view's space with GetObject before they are assigned.
            _currObj.CauseOfRefuse = _currentObjectSpace.GetObject(_lastObj.CauseOfRefuse)
            _currObj.ReturnType = _currentObjectSpace.GetObject(_lastObj.ReturnType)
            _currObj.RegistryAcceptState = eRegistryAcceptState.eDecline
            _currObj.DateReturn = GeneralFunction.GetSQLTime(_currentObjectSpace.Session)
            _currObj.IsEditable = False
            _currObj.IsStorno = True
            ' Deletes the header's bank transfers, controlling rows and financial rows, and moves
            ' its open tasks to Deferred, all before one commit. The decline and the deletions
            ' therefore reach the database together.
            _currentObjectSpace.Delete(PCICollection)
            _currentObjectSpace.Delete(GLCollection)
            _currentObjectSpace.Delete(REFGLCollection)
            For Each TParam As RegistryTasks In TaskCollection
                TParam.Status = DevExpress.Persistent.Base.General.TaskStatus.Deferred
                TParam.Save()
            Next
            _currObj.Save()
            ' The commit must come before the UnitOfWork block. A separate UnitOfWork on the same
            ' data layer would not see changes still pending in the object space.
            _currentObjectSpace.CommitChanges()
            ' The partner reconfiguration runs only for account-type registries. It runs twice
            ' with the same partners, once keyed by F_ConnectInfo and once by DocumentNumber.
            If _currObj.RegistryType.RegistryMainType = eRegistryMainType.eAccount Then
                Using UOW As New UnitOfWork(_currentObjectSpace.Session.DataLayer)
                    Call GLFunctions.ReconfigurePCI(UOW, _currObj.CustomersFrom, _currObj.Customers, ePartnerType.ePayabels, _currObj.F_ConnectInfo)
                    Call GLFunctions.ReconfigurePCI(UOW, _currObj.CustomersFrom, _currObj.Customers, ePartnerType.ePayabels, _currObj.DocumentNumber)
                End Using
            End If
            View.Close(False)
        Else
            ' The order of the checks decides which message appears when several blockers exist:
            ' certification first, then bank transfer, then re-invoicing.
            If IsTD Then Throw New UserFriendlyException("Nem lehet visszaküldeni, mert történt számla igazolás! Előbb ezt vissza kell vonni!")
            If IsBankTransfer Then Throw New UserFriendlyException("Nem lehet visszaküldeni, mert történt banki utalás!")
            If IsCont_ReInv Then Throw New UserFriendlyException("Nem lehet visszaküldeni, mert történt továbbszámlázás erről a számláról!")
        End If
    End Sub

    ''' <summary>
    ''' Creates one ContractRows from the popup values and points every selected controlling row at
    ''' it. Before doing that, it checks that all selected rows share one re-invoice reason and that
    ''' none has a later execution date than the new invoice.
    ''' </summary>
    Private Sub aCreateReInvoiceContractRow_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aCreateReInvoiceContractRow.Execute
        Dim _currentObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _PopupObject As RegistryRowsFinancialControlling_ReInvoicePopupWindow = TryCast(e.PopupWindow.View.SelectedObjects(0), RegistryRowsFinancialControlling_ReInvoicePopupWindow)

        ' Compares each row from index 1 onward with row 0 by reference. With reasons A, A, B the
        ' check fails at I = 2, pending edits are rolled back, and the method throws.
        For I As Integer = 1 To (selection_RegistryVC.Count - 1)
            If Not TryCast(selection_RegistryVC(I), RegistryRowsFinancialControlling).ReInvoiceReason Is TryCast(selection_RegistryVC(0), RegistryRowsFinancialControlling).ReInvoiceReason Then
                _currentObjectSpace.Rollback()
                Throw New Exception("*A kijelölt továbbszámlázandó tételek jogcímei nem egyeznek meg!")
            End If
        Next I

        Dim _currObject As RegistryRowsFinancialControlling
        For Each _currObject In selection_RegistryVC
            ' Each selected row's header execution date must not be after the popup's
            ' DateExecution. For example, a header dated the 20th fails against a popup dated the
            ' 15th.
            If _currObject.RegistryHeader.F_DateExecution > _PopupObject.DateExecution Then
                _currentObjectSpace.Rollback()
                Throw New Exception("*A továbbszámlázandó tétel (" & _currObject.RegistryHeader.ShortName & ") teljesítési dátuma későbbi mint a most készülő számla teljesítési dátuma!")
            End If
        Next

        ' The contract row is created in the view's object space. Popup values come in through
        ' GetObject so that references belong to that space and are committed with the linked
        ' rows.
        Dim okContractrow As ContractRows = _currentObjectSpace.CreateObject(Of ContractRows)()
        okContractrow.ContractRowsType = eContractRowsType.eFix
        okContractrow.Contracts = _currentObjectSpace.GetObject(_PopupObject.Contracts)
        okContractrow.DateExecution = _currentObjectSpace.GetObject(_PopupObject.DateExecution)
        okContractrow.NettoPriceHUF = _currentObjectSpace.GetObject(_PopupObject.FinalAmount)
        okContractrow.Description = _currentObjectSpace.GetObject(_PopupObject.Description)
        okContractrow.VAT = _currentObjectSpace.GetObject(_PopupObject.VAT)
        okContractrow.UniqueObjects = _currentObjectSpace.GetObject(_PopupObject.UniqueObjects)
        okContractrow.PaymentOption = _currentObjectSpace.GetObject(_PopupObject.PaymentOption)
        ' The short name defaults to the reason's description. It is replaced below only when the
        ' popup's ShortName is not empty.
        okContractrow.ShortName = _currentObjectSpace.GetObject(_PopupObject.ReInvoiceReason.ReInvoiceDescription)
        okContractrow.Controlling = _currentObjectSpace.GetObject(_PopupObject.ReInvoiceReason)
        okContractrow.CostHolder = _currentObjectSpace.GetObject(_PopupObject.CostHolder)
        okContractrow.CostPlace = _currentObjectSpace.GetObject(_PopupObject.CostPlace)
        okContractrow.JobNumberObjects = _currentObjectSpace.GetObject(_PopupObject.JobNumberObjects)
        okContractrow.UniqueObjects = _currentObjectSpace.GetObject(_PopupObject.UniqueObjects)
        If Not _currentObjectSpace.GetObject(_PopupObject.ShortName) = "" Then
            okContractrow.ShortName = _currentObjectSpace.GetObject(_PopupObject.ShortName)
        End If
        ' The quantity is fixed at 1, and the popup's FinalAmount, by default the sum of the
        ' selected amounts, becomes the net price.
        okContractrow.QTT = 1
        ' Uses the first Units record whose ShortName contains "DB". FindObject yields Nothing if
        ' there is none, which leaves the unit empty.
        okContractrow.Units = _currentObjectSpace.FindObject(Of Units)(CriteriaOperator.Parse("ShortName LIKE '%DB%'"))

        For Each _currObject In selection_RegistryVC
            ' Every selected row now references the same contract row. From then on,
            ' aDocumentSentBack_Execute refuses to send back their headers.
            _currObject.ReInvoice_ContractRows = okContractrow
        Next

        _currentObjectSpace.CommitChanges()
        ' Clears the flag raised when the popup opened. The Cancel handler clears it on the other
        ' exit path.
        noselect_RegistryVC = False
    End Sub

    ''' <summary>
    ''' Fills the re-invoice popup object in a new object space. Amounts are summed over
    ''' selection_RegistryVC, and cost holder, cost place, job number and unique object come from
    ''' the first item of that selection. For example, amounts 1000 and 2500 give 3500 as both
    ''' SumAmountOfSelectedItems and the starting FinalAmount, which the user can then change.
    ''' </summary>
    Private Sub aCreateReInvoiceContractRow_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aCreateReInvoiceContractRow.CustomizePopupWindowParams
        Dim _currentObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _lastobjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _sumAmount As Double = 0

        Dim ICInvoice As RegistryRowsFinancialControlling_ReInvoicePopupWindow = _lastobjectSpace.CreateObject(Of RegistryRowsFinancialControlling_ReInvoicePopupWindow)()

        ' Raised before the popup shows. It stays true until either Execute or Cancel runs.
        noselect_RegistryVC = True

        Dim _currObj As RegistryRowsFinancialControlling
        Dim _currentObject As RegistryRowsFinancialControlling

        For Each _currObj In selection_RegistryVC
            _sumAmount += _currObj.Amount
        Next

        ' The reason text and the linked row come from View.SelectedObjects(0), while the cost
        ' fields come from selection_RegistryVC(0). These two sources are read separately.
        _currentObject = TryCast(View.SelectedObjects(0), RegistryRowsFinancialControlling)

        ICInvoice.SumAmountOfSelectedItems = _sumAmount
        ICInvoice.RegistryRowsFinancialControlling = _lastobjectSpace.GetObject(_currentObject)
        ICInvoice.ShortName = _currentObject.ReInvoiceReason.ReInvoiceDescription
        ICInvoice.FinalAmount = _sumAmount
        ICInvoice.Description = "A számla közvetített szolgáltatást tartalmaz."
        ICInvoice.CostHolder = _lastobjectSpace.GetObject(TryCast(selection_RegistryVC(0), RegistryRowsFinancialControlling).CostHolder)
        ICInvoice.CostPlace = _lastobjectSpace.GetObject(TryCast(selection_RegistryVC(0), RegistryRowsFinancialControlling).CostPlace)
        ICInvoice.JobNumberObjects = _lastobjectSpace.GetObject(TryCast(selection_RegistryVC(0), RegistryRowsFinancialControlling).JobNumberObjects)
        ICInvoice.UniqueObjects = _lastobjectSpace.GetObject(TryCast(selection_RegistryVC(0), RegistryRowsFinancialControlling).UniqueObjects)
        ' Uses the first VAT record whose DefaultForBusinnes flag is true as the starting rate.
        ICInvoice.VAT = _lastobjectSpace.FindObject(Of VAT)(_lastobjectSpace.ParseCriteria("DefaultForBusinnes=True"))

        e.View = Application.CreateDetailView(_lastobjectSpace, "RegistryRowsFinancialControlling_ReInvoicePopupWindow_DetailView", False, _lastobjectSpace.GetObject(ICInvoice))
    End Sub

    Private Sub aCreateReInvoiceContractRow_Cancel(sender As Object, e As EventArgs) Handles aCreateReInvoiceContractRow.Cancel
        noselect_RegistryVC = False
    End Sub


    Private Sub aGoToNextStepGroup_Execute(sender As Object, e As SimpleActionExecuteEventArgs)

    End Sub

    ''' <summary>
    ''' Splits part of the selected bank transfer into a new transfer on the same header and reduces
    ''' the original by the same amount, so the header's total across its transfers stays the same.
    ''' </summary>
    Private Sub aBankDivide_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aBankDivideRegistry.Execute
        Dim _currentObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim BD As GLBankDivide = TryCast(e.PopupWindow.View.SelectedObjects(0), GLBankDivide)
        Dim CE As RegistryBankTransfer = CType(View.SelectedObjects(0), RegistryBankTransfer)

        ' The guards run in this order. The transfer must not be in a bank file yet. At least one
        ' of percent, HUF amount or foreign amount must be non-zero. The header's transfers must
        ' fully cover it, with a remaining amount of 0. Neither requested amount may exceed the
        ' transfer's own amount.
        If CE.BankSavedFileName <> "" Then Throw New Exception("*A tétel már csomaghoz van rendelve, nem lehet szétbontani!")
        If BD.AmountHUF = 0 And BD.AmountDEV = 0 And BD.AmountPercent = 0 Then Throw New Exception("*Kérem adjon meg legalább egy a bontáshoz szükséges paramétert!")
        If CE.RegistryHeader.BruttoAmountRemainingBank <> 0 Then Throw New Exception("*A számla banki csomagjai nem fedik a számla teljes összegét, kérem ellenőrizze!")
        If BD.AmountDEV > CE.AmountDEV Or BD.AmountHUF > CE.AmountHUF Then Throw New Exception("*A megadott adatok meghaladják a csomag értékét!")

        ' A percent takes precedence over fixed amounts. For example, HUF 100000 at 30% gives a
        ' new transfer of 30000.00 and leaves 70000. For a foreign currency, DEV 500 at rate 380
        ' and 30% gives 150 DEV, and the HUF amount is then recomputed as 150 × 380 = 57000,
        ' replacing 30% of the old HUF.
        If BD.AmountPercent > 0 Then
            Dim NewPT As RegistryBankTransfer = _currentObjectSpace.CreateObject(Of RegistryBankTransfer)()
            NewPT.RegistryHeader = _currentObjectSpace.GetObject(CE.RegistryHeader)
            NewPT.AmountHUF = Math.Round(CE.AmountHUF * (BD.AmountPercent / 100), 2, MidpointRounding.AwayFromZero)
            If CE.RegistryHeader.F_CurrencyName.ShortName <> "HUF" Then
                NewPT.AmountDEV = Math.Round(CE.AmountDEV * (BD.AmountPercent / 100), 2, MidpointRounding.AwayFromZero)
                NewPT.AmountHUF = Math.Round(NewPT.AmountDEV * (CE.RegistryHeader.F_CurrencyRate), 2, MidpointRounding.AwayFromZero)
            End If
            NewPT.DatePayment = BD.DatePayment
            NewPT.Note = BD.Note

            CE.AmountHUF -= NewPT.AmountHUF
            If CE.RegistryHeader.F_CurrencyName.ShortName <> "HUF" Then
                CE.AmountDEV -= NewPT.AmountDEV
            End If

        ElseIf CE.RegistryHeader.F_CurrencyName.ShortName = "HUF" And BD.AmountHUF > 0 Then
            Dim NewPT As RegistryBankTransfer = _currentObjectSpace.CreateObject(Of RegistryBankTransfer)()
            NewPT.RegistryHeader = _currentObjectSpace.GetObject(CE.RegistryHeader)
            NewPT.AmountHUF = BD.AmountHUF
            NewPT.DatePayment = BD.DatePayment
            NewPT.Note = BD.Note

            CE.AmountHUF -= NewPT.AmountHUF

        Else
            Dim NewPT As RegistryBankTransfer = _currentObjectSpace.CreateObject(Of RegistryBankTransfer)()
            NewPT.RegistryHeader = _currentObjectSpace.GetObject(CE.RegistryHeader)
            NewPT.AmountDEV = BD.AmountDEV
            NewPT.AmountHUF = NewPT.AmountDEV * CE.RegistryHeader.F_CurrencyRate
            NewPT.DatePayment = BD.DatePayment
            NewPT.Note = BD.Note

            CE.AmountHUF -= NewPT.AmountHUF
            CE.AmountDEV -= NewPT.AmountDEV

        End If

        ' After committing, a root view is refreshed through the RefreshController. A nested list
        ' view is refreshed through its frame's ViewItem, so the new transfer appears either way.
        _currentObjectSpace.CommitChanges()

        If View.IsRoot Then
            Frame.GetController(Of RefreshController)().RefreshAction.DoExecute()
        Else
            Dim NestedFrame As NestedFrame = TryCast(Frame, NestedFrame)
            If Not NestedFrame Is Nothing Then
                Dim NestedListView As View = NestedFrame.ViewItem.View
                NestedListView.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prefills a GLBankDivide in a new object space with the selected transfer's amounts, currency
    ''' short name and note, so the popup can show the limits that Execute checks against.
    ''' </summary>
    Private Sub aBankDivide_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aBankDivideRegistry.CustomizePopupWindowParams
        Dim _currentObjectSpace As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim BankDivide As GLBankDivide = _currentObjectSpace.CreateObject(Of GLBankDivide)()
        Dim CurrentTransfer As RegistryBankTransfer

        ' The selection is read as a transfer only when the view id is one of these two nested
        ' list views.
        If View.Id = "RegistryRowsFinancialControlling_RegistryBankTransfer_ListView" Then CurrentTransfer = CType(View.SelectedObjects(0), RegistryBankTransfer)
        If View.Id = "RegistryHeader_RegistryBankTransfer_ListView" Then CurrentTransfer = CType(View.SelectedObjects(0), RegistryBankTransfer)

        BankDivide.RegistryBankTransfer_AmountDEV = CurrentTransfer.AmountDEV
        BankDivide.RegistryBankTransfer_AmountHUF = CurrentTransfer.AmountHUF
        BankDivide.RegistryBankTransfer_RegistryHeader_CurrencyName = CurrentTransfer.RegistryHeader.F_CurrencyName.ShortName
        BankDivide.Note = CurrentTransfer.Note

        e.View = Application.CreateDetailView(_currentObjectSpace, "GLBankDivide_DetailView", False, BankDivide)

    End Sub

    ''' <summary>
    ''' Merges the selected transfers into the first selected one. Only transfers on the same
    ''' header, compared by Oid, are summed in and deleted; the rest are left untouched. For
    ''' example, A (header 1, 100), B (header 1, 50) and C (header 2, 30) leave A at 150, delete B
    ''' and keep C.
    ''' </summary>
    Private Sub aBankMergeRegistry_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aBankMergeRegistry.Execute
        Dim _currentObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim CurrentObject, MainTransfer As RegistryBankTransfer
        Dim DocumentLst As New ArrayList
        Dim SumAmountHUF As Double = 0
        Dim SumAmountDEV As Double = 0

        DocumentLst.Clear()
        If selection_RegistryVC Is Nothing OrElse selection_RegistryVC.Count <= 0 Then Exit Sub

        For i As Integer = 0 To (selection_RegistryVC.Count - 1)
            ' The bank file check throws inside the loop, before MainTransfer is changed, so a
            ' rejected merge leaves every amount as it was.
            If TryCast(selection_RegistryVC(i), RegistryBankTransfer).BankSavedFileName <> "" Then Throw New Exception("*A tétel már csomaghoz van rendelve, nem lehet összevonni!")

            If i = 0 Then
                MainTransfer = TryCast(selection_RegistryVC(i), RegistryBankTransfer)
            Else
                CurrentObject = TryCast(selection_RegistryVC(i), RegistryBankTransfer)

                If CurrentObject.RegistryHeader.Oid = MainTransfer.RegistryHeader.Oid Then
                    SumAmountDEV += CurrentObject.AmountDEV
                    SumAmountHUF += CurrentObject.AmountHUF
                    DocumentLst.Add(CurrentObject)
                End If
            End If
        Next i

        MainTransfer.AmountHUF += SumAmountHUF
        MainTransfer.AmountDEV += SumAmountDEV
        MainTransfer.Save()

        For i As Integer = 0 To DocumentLst.Count - 1
            _currentObjectSpace.Delete(DocumentLst(i))
        Next i

        _currentObjectSpace.CommitChanges()

        ' Refreshes only when the refresh action is enabled, so the merged and deleted transfers
        ' show without a manual refresh.
        If Frame.GetController(Of RefreshController)().RefreshAction.Enabled Then Frame.GetController(Of RefreshController)().RefreshAction.DoExecute()


    End Sub

    ''' <summary>
    ''' Lists registry headers in a new object space, limited to main type "2" and to the same
    ''' CustomersFrom and Customers as the selected header. Each condition has its own named key, so
    ''' all three apply together.
    ''' </summary>
    Private Sub aImportInvoiceAdvances_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aImportInvoiceAdvances.CustomizePopupWindowParams
        Dim _currentobjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

        e.View = Application.CreateListView(_currentobjectSpace, GetType(RegistryHeader), False)
        TryCast(e.View, ListView).CollectionSource.Criteria("Filter1") = New BinaryOperator("RegistryType.RegistryMainType", "2", BinaryOperatorType.Equal)
        TryCast(e.View, ListView).CollectionSource.Criteria("Filter2") = New BinaryOperator("CustomersFrom", TryCast(_currentobjectSpace.GetObject(View.SelectedObjects(0)), RegistryHeader).CustomersFrom, BinaryOperatorType.Equal)
        TryCast(e.View, ListView).CollectionSource.Criteria("Filter3") = New BinaryOperator("Customers", TryCast(_currentobjectSpace.GetObject(View.SelectedObjects(0)), RegistryHeader).Customers, BinaryOperatorType.Equal)
    End Sub

    ''' <summary>
    ''' Offers finalized, non-proforma invoices whose Customers equals the current header's
    ''' CustomersFrom. It skips any invoice whose DocumentNumber already appears on a registry
    ''' header of that CustomersFrom with a main type other than 1.
    ''' </summary>
    Private Sub aImportICInvoice_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aImportICInvoice.CustomizePopupWindowParams
        Dim _currObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _currRegistryHeader As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)

        Dim Registrys As XPCollection
        Dim Invoices As XPCollection
        Dim InvoiceListView As CollectionSource
        Dim IsFind As Boolean

        Registrys = _currObjectSpace.CreateCollection(GetType(RegistryHeader), CriteriaOperator.Parse("CustomersFrom=? AND NOT RegistryType.RegistryMainType=1", _currObjectSpace.GetObject(_currRegistryHeader.CustomersFrom)))
        Invoices = _currObjectSpace.CreateCollection(GetType(InvoiceHeader), CriteriaOperator.Parse("Customers=? AND IsEditable=False AND IsProforma=False", _currObjectSpace.GetObject(_currRegistryHeader.CustomersFrom)))
        InvoiceListView = New CollectionSource(_currObjectSpace, GetType(InvoiceHeader))
        InvoiceListView.BeginUpdateCriteria()
        ' The always-false criterion 1=2 keeps the source from loading invoices by itself. The
        ' loop below adds the candidates one by one.
        InvoiceListView.Criteria.Add("Filter1", CriteriaOperator.Parse("1=2"))
        InvoiceListView.EndUpdateCriteria()

        ' Compares every invoice against every registry. For example, invoice number 123 is hidden
        ' if any such registry also carries 123.
        For Each _currInvoice As InvoiceHeader In Invoices
            IsFind = True
            For Each _currRegistry As RegistryHeader In Registrys
                If _currInvoice.DocumentNumber = _currRegistry.DocumentNumber Then IsFind = False
            Next _currRegistry
            If IsFind Then InvoiceListView.Add(_currInvoice)
        Next _currInvoice

        e.View = Application.CreateListView("InvoiceHeader_ListView_PopUp", InvoiceListView, False)

    End Sub

    ''' <summary>
    ''' Copies the chosen invoice's partner, number, currency, amounts and dates into the selected
    ''' registry header. The invoice's CustomersFrom becomes the header's Customers. When no invoice
    ''' is selected, nothing happens.
    ''' </summary>
    Private Sub aImportICInvoice_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aImportICInvoice.Execute
        Dim _currInvoice As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)
        Dim _cIvoiceDoc As InvoiceHeader = TryCast(e.PopupWindow.View.SelectedObjects(0), InvoiceHeader)
        Dim _currObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _currCustBA As CustomerBankAccounts

        If Not _cIvoiceDoc Is Nothing Then

            _currInvoice.Customers = _currObjectSpace.GetObject(_cIvoiceDoc.CustomersFrom)
            _currInvoice.DocumentNumber = _currObjectSpace.GetObject(_cIvoiceDoc.DocumentNumber)
            _currInvoice.F_CurrencyRate = _currObjectSpace.GetObject(_cIvoiceDoc.CurrencyRate)
            _currInvoice.F_AmountBruttoDEV = _currObjectSpace.GetObject(_cIvoiceDoc.TotalBruttoDEV)
            _currInvoice.F_AmountBruttoHUF = _currObjectSpace.GetObject(_cIvoiceDoc.TotalBruttoHUF)
            _currInvoice.F_CurrencyName = _currObjectSpace.GetObject(_cIvoiceDoc.CurrencyName)
            _currInvoice.F_DateCreated = _currObjectSpace.GetObject(_cIvoiceDoc.DateCreated)
            _currInvoice.F_DateExecution = _currObjectSpace.GetObject(_cIvoiceDoc.DateExecution)
            _currInvoice.F_DatePayment = _currObjectSpace.GetObject(_cIvoiceDoc.DatePayment)
            ' Looks for a bank account of the header's new Customers with the invoice's account
            ' number. If none is found, the header keeps its existing bank account.
            _currCustBA = _currObjectSpace.FindObject(Of CustomerBankAccounts)(CriteriaOperator.Parse("AccountNumber=? AND Customers=?", _currObjectSpace.GetObject(_cIvoiceDoc.BankInformation.AccountNumber), _currInvoice.Customers))
            If Not _currCustBA Is Nothing Then
                _currInvoice.F_CustomerBankAccounts = _currCustBA
            End If

            ' The header is saved in the view's object space but is not committed here.
            _currInvoice.Save()

        End If
    End Sub

End Class

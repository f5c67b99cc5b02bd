' Switches actions and standard XAF controllers on or off according to the active view's Id, and
' wires event handlers that keep doing so while the view is open. OnActivated first turns every
' custom contract action off under the "" key, then runs a sequence of view-Id checks that
' re-enable or disable actions; a later check overrides an earlier one for the same item. It
' subscribes to delete, dialog-accept, selection and master-object events. OnDeactivated turns
' back on much of what activation switched off and unsubscribes some of those handlers. Toggles on
' other controllers act on the shared frame, so they carry over into the next view unless
' restored.
Imports VELTEVIK.ContractTemplates
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.XtraPrinting
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.Data.Helpers
Imports DevExpress.ExpressApp.Enums

Partial Public Class ContractsVC
    Inherits ViewController

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        Dim savc As ContractsVC = Frame.GetController(Of ContractsVC)
        ' All custom actions start disabled under the "" key so each view enables only what it
        ' needs. An XAF action or controller is active only while every key in its Active list is
        ' True, so the same "" key must be set back to True to re-enable it.
        savc.aMarkAsReady.Active("") = False
        savc.aSendBackToEdit.Active("") = False
        savc.aMarkAsSigned.Active("") = False
        savc.aMarkAsClosed.Active("") = False
        savc.aMarkAsTerminating_Old.Active("") = False
        savc.aMarkAsWaiting.Active("") = False
        savc.aCloneContractsRows.Active("") = False
        savc.aGenerateInvoicefromContractsRows.Active("") = False
        savc.aCloneSelectedContracts.Active("") = False
        savc.aGenerateInvoicefromContractsRowsCustomRate.Active("") = False
        savc.aCreateFinalInvoiceFromContract.Active("") = False
        savc.aNewContractRows.Active("") = False
        savc.aMergeContractRows.Active("") = False
        savc.aDivideContractRows.Active("") = False

        ' VB Like treats * as any run of characters, including none. This pattern matches
        ' "Contracts_ListView" itself, while the check further down with "Contracts_ListView_*"
        ' does not.
        If View.Id Like "Contracts_ListView*" Then
            Frame.GetController(Of CloneObjectViewController).Active("") = False
        End If
        If View.Id = "ContractRows_ListView_Invoice_Advance" Then
            ' Only the Advance invoice view gets this extra delete hook. Its Id also matches
            ' "*ContractRows_ListView*" below, so both delete handlers are attached there.
            AddHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf ContractRows_ListView_Invoice_Advance_DeleteAction_Executing
        End If

        If View.Id Like "Contracts_ListView_*" Then
            savc.aCloneSelectedContracts.Active("") = True
            AddHandler View.SelectionChanged, AddressOf view_SelectionChanged2
            ' Delete is allowed only when the selected objects have no certificate, registry or
            ' invoice rows and Contracts.State equals 0. TrueForAll applies this check to every
            ' selected object, so a single non-matching object disables delete for the whole
            ' selection.
            Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteria = "isnull(CertificateofContractRows)=True and isnull(RegistryRowsFinancialControlling)=True and isnull(InvoiceRows)=True and Contracts.State = 0"
            ' RequireMultipleObjects keeps delete available for one or more selected objects.
            Frame.GetController(Of DeleteObjectsViewController).DeleteAction.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
            Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteriaMode = DevExpress.ExpressApp.Actions.TargetObjectsCriteriaMode.TrueForAll
        End If

        If View.Id Like "*ContractRows_ListView*" Then
            ' Matches any Id containing ContractRows_ListView. For example,
            ' "Contracts_ContractRows_ListView" and "ContractRows_ListView_Invoiced" both get the
            ' handler, and OnDeactivated removes it with the same pattern.
            AddHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf DeleteAction_Executing
        End If

        ' Rows shown under registry financial controlling are read-only: delete, save/cancel,
        ' link/unlink and new are all switched off.
        If View.Id = "ContractRows_RegistryRowsFinancialControlling_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of ModificationsController).Active("") = False
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
        End If
        ' On the Advance view, only the custom-rate invoice generation stays available; normal
        ' invoice generation, final invoice, split, merge, new and clone are off.
        If View.Id = "ContractRows_ListView_Invoice_Advance" Then
            Frame.GetController(Of NewObjectViewController).Active("") = False
            savc.aDivideContractRows.Active("") = False
            savc.aMergeContractRows.Active("") = False
            Frame.GetController(Of CloneObjectViewController).Active("") = False
            savc.aGenerateInvoicefromContractsRows.Active("") = False
            savc.aCreateFinalInvoiceFromContract.Active("") = False
            savc.aGenerateInvoicefromContractsRowsCustomRate.Active("") = True
        End If
        If View.Id = "ContractRows_ListView_Invoice_CustomRate" Then
            Frame.GetController(Of CloneObjectViewController).Active("") = False
            savc.aGenerateInvoicefromContractsRows.Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            savc.aDivideContractRows.Active("") = False
            savc.aMergeContractRows.Active("") = False
            savc.aGenerateInvoicefromContractsRowsCustomRate.Active("") = True
        End If
        ' Milestone and non-milestone invoice lists are the views where both regular invoice
        ' generation and final-invoice creation are offered.
        If View.Id = "ContractRows_ListView_Invoice_Not_MileStone" Or View.Id = "ContractRows_ListView_Invoice_MileStone" Then
            savc.aGenerateInvoicefromContractsRows.Active("") = True
            Frame.GetController(Of NewObjectViewController).Active("") = False
            savc.aCreateFinalInvoiceFromContract.Active("") = True
        End If
        ' Invoiced, proforma and finalized row lists block delete and modifications. OnDeactivated
        ' restores both for these three Ids.
        If View.Id = "ContractRows_ListView_Invoiced" Then
            savc.aGenerateInvoicefromContractsRows.Active("") = False
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of ModificationsController).Active("") = False
        End If
        If View.Id = "ContractRows_ListView_Invoice_IsProforma" Then
            savc.aGenerateInvoicefromContractsRows.Active("") = False
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of ModificationsController).Active("") = False
        End If
        If View.Id = "ContractRows_ListView_Invoice_Finalized" Then
            savc.aGenerateInvoicefromContractsRows.Active("") = False
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of ModificationsController).Active("") = False
        End If
        If View.Id = "Contracts_ListView_Signed" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
        End If
        ' Row list nested inside a contract: the custom new-row and clone-rows actions replace the
        ' built-in New and Clone, and link/unlink is hidden.
        If View.Id = "Contracts_ContractRows_ListView" Then
            savc.aNewContractRows.Active("") = True
            savc.aMergeContractRows.Active("") = False
            savc.aDivideContractRows.Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of CloneObjectViewController).Active("") = False
            Frame.GetController(Of ModificationsController).Active("") = False
            savc.aCloneContractsRows.Active("") = True
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Dim lv As ListView
            lv = CType(View, ListView)
            Dim cs As PropertyCollectionSource
            cs = CType(lv.CollectionSource, PropertyCollectionSource)
            ' The master object is the contract that owns the nested rows. The TryCast chain
            ' yields Nothing when there is no Contracts master, and the technical-template checks
            ' are then skipped.
            Dim csChangE As Contracts = TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, Contracts)
            If csChangE IsNot Nothing Then
                If csChangE.ContractTemplate IsNot Nothing Then
                    ' Rows of a contract with a technical template cannot be edited, deleted,
                    ' opened, created or cloned from this list.
                    If csChangE.ContractTemplate.IsTechnical Then
                        Frame.GetController(Of ModificationsController).Active("") = False
                        Frame.GetController(Of DeleteObjectsViewController).Active("") = False
                        Frame.GetController(Of ListViewProcessCurrentObjectController).Active("") = False
                        Frame.GetController(Of NewObjectViewController).Active("") = False
                        Frame.GetController(Of CloneObjectViewController).Active("") = False
                    End If
                End If
            End If
            ' A later change of master contract is handled by cs_MasterObjectChanged, which can
            ' additionally hide link/unlink for Ready or Signed contracts.
            AddHandler cs.MasterObjectChanged, AddressOf cs_MasterObjectChanged

            ' Each selection change re-evaluates the "InvoiceRowsSelected" key on delete. That key
            ' is separate from "", so the two switches combine rather than overwrite each other.
            AddHandler View.SelectionChanged, AddressOf ContractRowsListView_selection_changed
        End If
        If View.Id = "ContractProductRows_ListView_Invoice" Then
            savc.aGenerateInvoicefromContractsRows.Active("") = True
        End If
        If View.Id = "Contracts_ListView_Technical" Then
            savc.aCloneSelectedContracts.Active("") = False
        End If
        If View.Id = "InvoiceHeader_DescriptionChanger_PopUp_ListView" Then
            Frame.GetController(Of CloneObjectViewController).Active("") = False
        End If
        ' Subcontractor and Support contract lists hide cloning and contract-data modification.
        ' OnDeactivated restores aModifyContractData for both.
        If View.Id = "Contracts_ListView_Subcontractor" Then
            savc.aCloneSelectedContracts.Active("") = False
            savc.aModifyContractData.Active("") = False
        End If


        If View.Id = "Contracts_ListView_Support" Then
            savc.aCloneSelectedContracts.Active("") = False
            savc.aModifyContractData.Active("") = False
        End If

        If View.Id = "ContractRows_DetailView" Then
            ' SelectedObjects(0) is the row shown in the detail view. Once the row is linked to
            ' invoice rows, it can no longer be deleted or modified.
            If TryCast(View.SelectedObjects(0), ContractRows).InvoiceRows IsNot Nothing Then
                Frame.GetController(Of DeleteObjectsViewController).Active("") = False
                Frame.GetController(Of ModificationsController).Active("") = False
            End If
        End If

        If View.Id = "Contracts_DetailView" Then

            Frame.GetController(Of CloneObjectViewController).Active("") = False
            ' Delete is first forced on, because an earlier view may have left it off under this
            ' key, and is then narrowed by the contract state just below.
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
            Dim cd As Contracts = TryCast(View.SelectedObjects(0), Contracts)
            If cd IsNot Nothing Then

                ' A contract that is Ready or Signed cannot be deleted from its detail view.
                If cd.State = State.Ready Or cd.State = State.Signed Then
                    Frame.GetController(Of DeleteObjectsViewController).Active("") = False

                End If

            End If
            ' The state decides which workflow step is offered: Preparation offers Ready; Ready
            ' offers Signed or back to edit; Signed offers Closed, Terminating or Waiting. Any
            ' other state keeps the all-off reset from the top.
            If cd.State = State.Preparation Then
                savc.aMarkAsReady.Active("") = True
                savc.aSendBackToEdit.Active("") = False
                savc.aMarkAsSigned.Active("") = False
            End If
            If cd.State = State.Ready Then
                savc.aMarkAsSigned.Active("") = True
                savc.aSendBackToEdit.Active("") = True
                savc.aMarkAsReady.Active("") = False
            End If

            If cd.State = State.Signed Then

                savc.aMarkAsReady.Active("") = False
                savc.aSendBackToEdit.Active("") = False
                savc.aMarkAsSigned.Active("") = False
                savc.aMarkAsClosed.Active("") = True
                savc.aMarkAsTerminating_Old.Active("") = True
                savc.aMarkAsWaiting.Active("") = True
            End If
            If cd IsNot Nothing Then
                If cd.ContractTemplate IsNot Nothing Then
                    ' A technical template overrides the state-based choices above, switching off
                    ' editing, delete, clone and the workflow actions that the state blocks could
                    ' have enabled.
                    If cd.ContractTemplate.IsTechnical Then
                        Frame.GetController(Of ModificationsController).Active("") = False
                        Frame.GetController(Of DeleteObjectsViewController).Active("") = False
                        Frame.GetController(Of CloneObjectViewController).Active("") = False
                        savc.aMarkAsClosed.Active("") = False
                        savc.aMarkAsReady.Active("") = False
                        savc.aMarkAsSigned.Active("") = False
                        savc.aMarkAsTerminating_Old.Active("") = False
                        savc.aMarkAsWaiting.Active("") = False
                    End If
                End If
            End If
        End If
        If View.Id = "ContractRowsToFinalInvoice_DetailView" Then
            ' The handler sets _noselect when the dialog's Accept starts executing. It is detached
            ' in OnDeactivated for the same Id.
            AddHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf ContractRowsToFinalInvoice_AcceptAction_Executing
        End If
        If View.Id = "ContractRows_LookupListView" Then
            Frame.GetController(Of NewObjectViewController).Active("") = False
        End If
        ' Every view, whatever its Id, gets this selection handler.
        AddHandler View.SelectionChanged, AddressOf view_SelectionChanged

    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        ' Clone is re-enabled for every view, because several activation branches turn it off
        ' under the "" key.
        Frame.GetController(Of CloneObjectViewController).Active("") = True

        If View.Id = "ContractRows_RegistryRowsFinancialControlling_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of ModificationsController).Active("") = True
            Frame.GetController(Of LinkUnlinkController).Active("") = True
            Frame.GetController(Of NewObjectViewController).Active("") = True
        End If
        ' Modifications, delete and clone are restored here.
        If View.Id = "Contracts_DetailView" Then
            Frame.GetController(Of ModificationsController).Active("") = True
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of CloneObjectViewController).Active("") = True
        End If
        If View.Id = "ContractRows_ListView_Invoiced" Or View.Id = "ContractRows_ListView_Invoice_IsProforma" Or View.Id = "ContractRows_ListView_Invoice_Finalized" Or View.Id = "Contracts_ListView_Signed" Or View.Id = "ContractRows_DetailView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of ModificationsController).Active("") = True
        End If
        If View.Id = "ContractRows_ListView_Invoice_Not_MileStone" Or View.Id = "ContractRows_ListView_Invoice_MileStone" Then
            Frame.GetController(Of NewObjectViewController).Active("") = True
        End If
        ' Restores what the Advance view disabled. Within this block the last assignment wins:
        ' aCreateFinalInvoiceFromContract is set to False and then to True, so it ends active.
        If View.Id = "ContractRows_ListView_Invoice_Advance" Then
            ' aGenerateInvoicefromContractsRowsCustomRate ends this block inactive, because no
            ' later line here sets it back to True.
            Frame.GetController(Of ContractsVC).aGenerateInvoicefromContractsRowsCustomRate.Active("") = False
            Frame.GetController(Of ContractsVC).aCreateFinalInvoiceFromContract.Active("") = False
            Frame.GetController(Of CloneObjectViewController).Active("") = True
            Frame.GetController(Of ContractsVC).aGenerateInvoicefromContractsRows.Active("") = True
            Frame.GetController(Of ContractsVC).aCreateFinalInvoiceFromContract.Active("") = True
            Frame.GetController(Of ContractsVC).aDivideContractRows.Active("") = True
            Frame.GetController(Of ContractsVC).aMergeContractRows.Active("") = True
            Frame.GetController(Of NewObjectViewController).Active("") = True

            Frame.GetController(Of CloneObjectViewController).Active("") = True
            Frame.GetController(Of ContractsVC).aGenerateInvoicefromContractsRows.Active("") = True
            Frame.GetController(Of ContractsVC).aCreateFinalInvoiceFromContract.Active("") = True
        End If

        ' Leaving the custom-rate view keeps its custom-rate action active under "" and restores
        ' clone, new, split and merge.
        If View.Id = "ContractRows_ListView_Invoice_CustomRate" Then
            Frame.GetController(Of CloneObjectViewController).Active("") = True
            Frame.GetController(Of ContractsVC).aGenerateInvoicefromContractsRowsCustomRate.Active("") = True
            Frame.GetController(Of NewObjectViewController).Active("") = True
            Frame.GetController(Of ContractsVC).aDivideContractRows.Active("") = True
            Frame.GetController(Of ContractsVC).aMergeContractRows.Active("") = True
        End If
        If View.Id = "ContractRowsToFinalInvoice_DetailView" Then
            RemoveHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf ContractRowsToFinalInvoice_AcceptAction_Executing
        End If

        If View.Id = "ContractRows_ListView_Invoice_Advance" Then
            RemoveHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf ContractRows_ListView_Invoice_Advance_DeleteAction_Executing
        End If
        ' Same Like pattern as in activation, so the handler attached there is removed for exactly
        ' the same set of Ids.
        If View.Id Like "*ContractRows_ListView*" Then
            RemoveHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf DeleteAction_Executing
        End If
        If View.Id = "Contracts_ListView_Subcontractor" Or View.Id = "Contracts_ListView_Support" Then
            Frame.GetController(Of ContractsVC).aModifyContractData.Active("") = True
        End If
        If View.Id = "Contracts_ContractRows_ListView" Then
            ' Clears the key set by the selection handler, so a selection that contained invoiced
            ' rows does not leave delete disabled in the next view.
            Frame.GetController(Of DeleteObjectsViewController).Active("InvoiceRowsSelected") = True
        End If
    End Sub

    Public Sub ContractRowsToFinalInvoice_AcceptAction_Executing(sender As Object, e As CancelEventArgs)
        ' Only raises the _noselect flag; the Accept action is not cancelled, so it goes on
        ' executing.
        _noselect = True
    End Sub
    Public Sub ContractRowsListView_selection_changed(sender As Object, e As System.EventArgs)
        ' Delete is switched off while one selected row with invoice rows is enough, and back on
        ' otherwise.
        Dim hasInvoiceRows As Boolean = False
        ' Every selected object is treated as ContractRows. A single selected row with InvoiceRows
        ' is enough to set the flag: selecting row A without invoice rows and row B with them
        ' gives True.
        For Each ch As ContractRows In View.SelectedObjects
            If ch.InvoiceRows IsNot Nothing Then
                hasInvoiceRows = True
            End If
        Next
        ' An empty selection leaves the flag False, so the key becomes True and delete depends
        ' only on its other keys.
        Frame.GetController(Of DeleteObjectsViewController).Active("InvoiceRowsSelected") = Not hasInvoiceRows

    End Sub
    Private Sub cs_MasterObjectChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The sender is the nested list's PropertyCollectionSource. A master that is not a
        ' Contracts gives Nothing, and the handler then does nothing.
        Dim a As Contracts = TryCast(DirectCast(sender, PropertyCollectionSource).MasterObject, Contracts)
        If a Is Nothing Then Return
        ' Ready or Signed contracts hide link/unlink. Other states leave it as it was, because
        ' this handler never sets it back to True.
        If a.State = State.Signed Or a.State = State.Ready Then
            Frame.GetController(Of LinkUnlinkController).Active("") = False
        End If
    End Sub
End Class

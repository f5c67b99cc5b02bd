' Decides which invoice actions and which built-in framework commands are available each time the
' controller is activated for a view. The controller first switches off its own actions under a
' shared empty-string key. Blocks keyed on View.Id then switch selected actions back on and switch
' off the stock New, Delete, Clone, Link/Unlink, Save and process-current-object controllers where
' they do not apply. Several blocks also attach handlers to Delete, Save and dialog Accept
' actions, so invoice-specific logic runs before those commands. Every call writes the same ""
' item of an action's Active list, so the last write in this method wins, and the action shows
' only if all other items of that list are also true.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base.General
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.CloneObject
Imports System.Threading
Partial Public Class InvoiceVC
    Inherits ViewController

    'Required by the Component Designer

    Public Sub New()
        InitializeComponent()

        ' This call is required by ApplicationBuilder, do not remove it.
        Me.RegisterActions(Me.components)
    End Sub
    ''' <summary>
    ''' Base activation runs first, so the view and frame are fully set up before the availability
    ''' flags below change.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Turns off each of these InvoiceVC actions under the "" key, so a view exposes only the
        ' ones its own block below turns back on. aPrintSelectedInvoices and
        ' aCreateInvoiceCreditNote are not in this list; their "" item is written only inside the
        ' view blocks.
        Me.Frame.GetController(Of InvoiceVC).aInvoiceFromContractsRows.Active.SetItemValue("", False)
        Me.Frame.GetController(Of InvoiceVC).aFinalizeInvoice.Active.SetItemValue("", False)
        Me.Frame.GetController(Of InvoiceVC).aFinalizeInvoicewithPopup.Active.SetItemValue("", False)
        Me.Frame.GetController(Of InvoiceVC).aCreateProforma.Active.SetItemValue("", False)
        Me.Frame.GetController(Of InvoiceVC).aStornoInvoice.Active.SetItemValue("", False)
        Me.Frame.GetController(Of InvoiceVC).aMakeEditableProforma.Active.SetItemValue("", False)
        Me.Frame.GetController(Of InvoiceVC).aCreateInvoice_Final_Proforma.Active.SetItemValue("", False)
        Me.Frame.GetController(Of InvoiceVC).aDeleteSelectedInvoiceRows.Active.SetItemValue("", False)
        Me.Frame.GetController(Of InvoiceVC).aViewGLAccounts.Active.SetItemValue("", False)

        Me.Frame.GetController(Of InvoiceVC).aDescriptionChanger.Active.SetItemValue("", False)
        Me.Frame.GetController(Of InvoiceVC).aDescriptionChangerHeader.Active.SetItemValue("", False)
        Me.Frame.GetController(Of InvoiceVC).aInvoiceRowCloner.Active.SetItemValue("", False)
        Me.Frame.GetController(Of InvoiceVC).aInvoiceHeaderClone.Active.SetItemValue("", False)
        Me.Frame.GetController(Of InvoiceVC).aGenerateInvoiceToPdfFiles.Active.SetItemValue("", False)
        Me.Frame.GetController(Of InvoiceVC).aCloneFullInvoice.Active.SetItemValue("", False)
        Me.Frame.GetController(Of InvoiceVC).aOpenInvoicePdf.Active.SetItemValue("", False)
        Me.Frame.GetController(Of InvoiceVC).aPCICheckInvoice.Active.SetItemValue("", False)
        Me.Frame.GetController(Of InvoiceVC).aViewPCIDInvoice.Active.SetItemValue("", False)
        'Invoice_ListView_Proforma
        '-------------------------------------------------
        If View.Id = "InvoiceHeader_ListView_Proforma" Then
            ' Attaching to Executing lets the handler run before the stock delete goes ahead in
            ' this list. The same handler is attached for the advanced and custom-rate proforma
            ' lists.
            AddHandler Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf InvoiceHeader_ListView_Proforma_DeleteAction_Executing
            Me.Frame.GetController(Of InvoiceVC).aFinalizeInvoice.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aFinalizeInvoicewithPopup.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aMakeEditableProforma.Active.SetItemValue("", True)
            ' Neither the stock clone nor New is allowed here; copies are made through
            ' aInvoiceHeaderClone or aCloneFullInvoice instead.
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of InvoiceVC).aInvoiceHeaderClone.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aCloneFullInvoice.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aCreateInvoiceCreditNote.Active.SetItemValue("", False)
        End If
        ' Perform various tasks depending on the target View.
        '-------------------------------------------------
        If View.Id = "InvoiceHeader_InvoiceRows_ListView" Then

            ' In this nested rows list, stock link, delete and clone are always off, while New
            ' depends on the owning header below.
            Me.Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)

            Dim listView As ListView = CType(Me.View, ListView)
            ' In a nested list view the collection source is a property collection source, and its
            ' MasterObject is the object that owns the listed rows.
            Dim source = CType(listView.CollectionSource, PropertyCollectionSource)

            ' New stays available only when the master is an InvoiceHeader whose IsEditable is
            ' True. A master of any other type, or a header that is not editable, disables it.
            If TypeOf (source.MasterObject) Is InvoiceHeader Then
                Dim invoice As InvoiceHeader = TryCast(source.MasterObject, InvoiceHeader)
                If invoice.IsEditable <> True Then

                    Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)

                End If
            Else
                Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            End If
        End If
        '-------------------------------------------------
        If View.Id = "InvoiceHeader_ListView" Then
            ' Stock delete, clone and New are off here, while storno, printing, PDF generation and
            ' opening, header and full cloning, and the two PCI actions are on.
            Me.Frame.GetController(Of InvoiceVC).aStornoInvoice.Active.SetItemValue("", True)
            Me.Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of InvoiceVC).aPrintSelectedInvoices.Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)

            Me.Frame.GetController(Of InvoiceVC).aInvoiceHeaderClone.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aGenerateInvoiceToPdfFiles.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aCloneFullInvoice.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aOpenInvoicePdf.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aPCICheckInvoice.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aViewPCIDInvoice.Active.SetItemValue("", True)
        End If
        '-------------------------------------------------
        If View.Id = "InvoiceHeader_ListView_Editable" Then

            ' This block turns off neither the stock New nor the stock Delete, but the delete
            ' passes through the handler attached below.
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)

            Me.Frame.GetController(Of InvoiceVC).aInvoiceHeaderClone.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aCloneFullInvoice.Active.SetItemValue("", True)
            AddHandler Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf InvoiceHeader_ListView_Editable_DeleteAction_Executing
            Me.Frame.GetController(Of InvoiceVC).aCreateInvoiceCreditNote.Active.SetItemValue("", False)
        End If
        '-------------------------------------------------
        If View.Id = "InvoiceHeader_LookupListView" Then
            ' New is off in this list.
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of InvoiceVC).aFinalizeInvoice.Active.SetItemValue("", False)
            Me.Frame.GetController(Of InvoiceVC).aFinalizeInvoicewithPopup.Active.SetItemValue("", False)
        End If
        '-------------------------------------------------
        If View.Id = "InvoiceRows_ListView_Advanced" Then
            ' The two PCI actions are the only InvoiceVC actions this block turns on; New, stock
            ' clone and credit note creation are off.
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of InvoiceVC).aPCICheckInvoice.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aViewPCIDInvoice.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aCreateInvoiceCreditNote.Active.SetItemValue("", False)
        End If
        '-------------------------------------------------

        If View.Id = "InvoiceHeader_ListView_Proforma_Advanced" Then
            ' Attaches the same delete handler as the plain proforma list and adds printing and
            ' full cloning.
            AddHandler Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf InvoiceHeader_ListView_Proforma_DeleteAction_Executing
            Me.Frame.GetController(Of InvoiceVC).aPrintSelectedInvoices.Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of InvoiceVC).aCloneFullInvoice.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aCreateInvoiceCreditNote.Active.SetItemValue("", False)
        End If
        '-----------------------------------------------------------------
        If View.Id = "InvoiceHeader_InvoiceRows_ListView_Corrigendum" Then
            ' New, delete, link, clone and the process-current-object controller, which opens the
            ' current list record, are all off, so the rows can only be viewed in this list.
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
        End If
        '-------------------------------------------
        If View.Id = "GLAccounts_DetailView_InvoiceHeader" Then
            ' GLAccountsVC's editing, table and finalizing actions are off, as are stock save,
            ' delete, link and clone. This leaves the account detail read-only in this view.
            Me.Frame.GetController(Of GLAccountsVC).aMakeEditable_GLAccounts.Active.SetItemValue("", False)
            Me.Frame.GetController(Of GLAccountsVC).aToTable_GLAccounts.Active.SetItemValue("", False)
            Me.Frame.GetController(Of GLAccountsVC).aToTableD_GLAccounts.Active.SetItemValue("", False)
            Me.Frame.GetController(Of GLAccountsVC).aBackToRowEdit_GLAccounts.Active.SetItemValue("", False)
            Me.Frame.GetController(Of GLAccountsVC).aFinal_GLAccounts.Active.SetItemValue("", False)
            Me.Frame.GetController(Of GLAccountsVC).aFinalAndNew_GLAccounts.Active.SetItemValue("", False)
            Me.Frame.GetController(Of ModificationsController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
        End If
        '-------------------------------------------
        If View.Id = "InvoiceHeader_ListView_Proforma_CustomRate" Then
            ' Two handlers are attached to the same DeleteAction.Executing here, the shared
            ' proforma one and a custom-rate one, and they run in the order they are attached.
            AddHandler Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf InvoiceHeader_ListView_Proforma_DeleteAction_Executing
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of InvoiceVC).aPrintSelectedInvoices.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aFinalizeInvoice.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aFinalizeInvoicewithPopup.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aCloneFullInvoice.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aCreateInvoiceCreditNote.Active.SetItemValue("", False)
            AddHandler Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf InvoiceHeader_ListView_Proforma_CustomRate_DeleteAction_Executing
        End If

        'InvoiceHeader_DetailView
        '----------------------------


        If View.Id = "InvoiceHeader_DetailView" Then
            ' One handler is attached to Save, Save and Close, and Save and New, so the same logic
            ' runs before any of the three save paths.
            AddHandler Me.Frame.GetController(Of ModificationsController).SaveAction.Executing, AddressOf InvoiceHeader_DetailView_SaveActionExecuting
            AddHandler Me.Frame.GetController(Of ModificationsController).SaveAndCloseAction.Executing, AddressOf InvoiceHeader_DetailView_SaveActionExecuting
            AddHandler Me.Frame.GetController(Of ModificationsController).SaveAndNewAction.Executing, AddressOf InvoiceHeader_DetailView_SaveActionExecuting


            ' A detail view's selection holds its current object; when there is no object, the
            ' else branch below applies.
            If Me.View.SelectedObjects.Count > 0 Then

                Dim io As InvoiceHeader = TryCast(Me.View.SelectedObjects(0), InvoiceHeader)
                Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
                ' Both finalize actions are offered when the header is editable or a proforma. For
                ' example, with IsEditable False and IsProforma True, both finalize actions are
                ' on, while the next test turns off Delete, New and Modifications. The proforma
                ' can then be finalized but not edited or saved.
                If io.IsEditable = True Or io.IsProforma = True Then
                    Me.Frame.GetController(Of InvoiceVC).aFinalizeInvoice.Active.SetItemValue("", True)
                    Me.Frame.GetController(Of InvoiceVC).aFinalizeInvoicewithPopup.Active.SetItemValue("", True)
                End If
                ' When the header is not editable, stock delete, New and the modifications
                ' controller (its save and cancel actions) are turned off.
                If io.IsEditable <> True Then

                    Me.Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
                    Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
                    Me.Frame.GetController(Of ModificationsController)().Active.SetItemValue("", False)

                Else

                    ' For editable headers, Delete is explicitly set back to True under the ""
                    ' key, and proforma creation becomes available.
                    Me.Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)

                    Me.Frame.GetController(Of InvoiceVC).aCreateProforma.Active.SetItemValue("", True)
                End If

                ' Final/proforma creation, description changing and row cloning are offered only
                ' while the header is editable.
                If io.IsEditable = True Then

                    Me.Frame.GetController(Of InvoiceVC).aCreateInvoice_Final_Proforma.Active.SetItemValue("", True)

                    Me.Frame.GetController(Of InvoiceVC).aDescriptionChanger.Active.SetItemValue("", True)
                    Me.Frame.GetController(Of InvoiceVC).aDescriptionChangerHeader.Active.SetItemValue("", True)
                    Me.Frame.GetController(Of InvoiceVC).aInvoiceRowCloner.Active.SetItemValue("", True)
                End If
            Else

                ' With no object, the editing actions are offered as for an editable header and
                ' plain finalize is on. Finalize with popup keeps its reset value of off.
                Me.Frame.GetController(Of InvoiceVC).aCreateInvoice_Final_Proforma.Active.SetItemValue("", True)

                Me.Frame.GetController(Of InvoiceVC).aDescriptionChanger.Active.SetItemValue("", True)
                Me.Frame.GetController(Of InvoiceVC).aDescriptionChangerHeader.Active.SetItemValue("", True)
                Me.Frame.GetController(Of InvoiceVC).aInvoiceRowCloner.Active.SetItemValue("", True)


                Me.Frame.GetController(Of InvoiceVC).aFinalizeInvoice.Active.SetItemValue("", True)
            End If

        End If

        '-------------------------------------------
        If View.Id = "InvoiceHeader_DetailView_Corrigendum" Then
            ' Turns on InvoiceRowVC's table and row navigation actions and both finalize actions,
            ' while stock New and Clone are off.
            Me.Frame.GetController(Of InvoiceRowVC).aToTable_Invoice.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceRowVC).aBackToRowEdit_Invoice.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceRowVC).aToTableD_Invoice.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aFinalizeInvoice.Active.SetItemValue("", True)
            Me.Frame.GetController(Of InvoiceVC).aFinalizeInvoicewithPopup.Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
        End If
        '-------------------------------------------
        If View.Id = "InvoiceAdvancePopup_DetailView" Then
            ' The handler runs before the popup's Accept completes.
            AddHandler Me.Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf AcceptAction_Executing
        End If
        '----------------------------------------------------
        If View.Id = "EMailSendQueueParameters_ListView_PopUp" Then
            ' In this popup, records are chosen rather than created or cloned, and the Accept
            ' handler runs before the dialog accepts.
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            AddHandler Me.Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf EMailSendQueueParameters_ListView_PopUp_AcceptAction_Executing
        End If
    End Sub

End Class

' Drives the contract-product screens: it shows or hides actions per view, and it turns header
' entry fields into product rows with quantity bookkeeping. OnActivated switches actions on or off
' according to View.Id, and OnDeactivated undoes the same switches when the view closes, so the
' two methods must stay in step. On a header detail view, the header's row_ fields act as an entry
' line. The add actions copy that line into ContractProductRows together with
' ContractProductRowsEvent records, and for receivables also ContractProductRowsInOut links. The
' edit-back actions copy a row's values into the entry line, and the delete actions reverse the
' quantities. Other actions create headers from a chosen template, move rows up or down, finalize
' or reopen a header, and print it through the template's report.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports System.Linq
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.ExpressApp.Utils


Partial Public Class ContractProduct_VC
    Inherits ViewController

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    ''' <summary>
    ''' Every switch uses the same empty key, so a later SetItemValue call on the same list replaces
    ''' an earlier one. The unconditional lines below therefore set a baseline, and the View.Id
    ''' blocks that follow override it.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' This controller's own row-ordering, new-header and state actions start hidden on every
        ' view; only the matching View.Id blocks below bring them back.
        Frame.GetController(Of ContractProduct_VC).aDown_ContractProductRows.Active.SetItemValue("", False)
        Frame.GetController(Of ContractProduct_VC).aUp_ContractProductRows.Active.SetItemValue("", False)
        Frame.GetController(Of ContractProduct_VC).aNewContractProductHeader.Active.SetItemValue("", False)
        Frame.GetController(Of ContractProduct_VC).aFinalizeContractProduct.Active.SetItemValue("", False)
        Frame.GetController(Of ContractProduct_VC).aSendBackToEditContractProduct.Active.SetItemValue("", False)

        ' Like with a trailing asterisk matches every header list-view variant, such as the
        ' receivables and payables lists.
        If View.Id Like "ContractProductHeader_ListView*" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ContractProduct_VC).aNewContractProductHeader.Active.SetItemValue("", True)
            Frame.GetController(Of ContractProduct_VC).aFinalizeContractProduct.Active.SetItemValue("", True)
            ' Delete is offered only for headers that match this criteria: State 0 and a document
            ' number that is empty or null. On the other views the delete criteria is left
            ' unchanged.
            Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteria = "State=0 AND (DocumentNumber = '' OR IsNull(DocumentNumber)=True)"
            Frame.GetController(Of ContractProduct_VC).aSendBackToEditContractProduct.Active.SetItemValue("", True)
        End If
        If View.Id Like "ContractProductHeader_DetailView*" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ContractProduct_VC).aFinalizeContractProduct.Active.SetItemValue("", True)
            Frame.GetController(Of ContractProduct_VC).aSendBackToEditContractProduct.Active.SetItemValue("", True)
        End If

        ' In the nested rows list of a header, standard editing is hidden, so rows change only
        ' through this controller's actions; only up and down reordering is offered here.
        If View.Id = "ContractProductHeader_ContractProductRows_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ContractProduct_VC).aDown_ContractProductRows.Active.SetItemValue("", True)
            Frame.GetController(Of ContractProduct_VC).aUp_ContractProductRows.Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If
        If View.Id = "ContractTemplate_ListView_PopUp" Then
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
        End If
        If View.Id = "ContractProductRowsInOut_ListView" Then
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
        End If
        If View.Id = "ContractProductLINQ_ListView_ContractProductsRowsCustomersGroup_Linq" Then
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
        End If
        If View.Id = "ContractProductLINQ_ListView_ContractProductsRowsGroup_Linq" Then
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
        End If
        ' The invoice list and its proforma variant below differ in which ContractsVC action they
        ' expose: generate-invoice here, open-invoice there.
        If View.Id = "ContractProductRows_ListView_Invoice" Then
            Frame.GetController(Of ContractsVC).aGenerateInvoicefromContractsRows.Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ContractsVC).aMergeContractRows.Active.SetItemValue("", False)
            Frame.GetController(Of ContractsVC).aOpenRegistryInvoiceFromContractRows.Active.SetItemValue("", False)
            Frame.GetController(Of ContractsVC).aOpenCOCFromContractRows.Active.SetItemValue("", False)
            Frame.GetController(Of ContractsVC).aDivideContractRows.Active.SetItemValue("", False)
        End If
        If View.Id = "ContractProductRows_ListView_Invoice_IsProforma" Then
            Frame.GetController(Of ContractsVC).aGenerateInvoicefromContractsRows.Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ContractsVC).aMergeContractRows.Active.SetItemValue("", False)
            Frame.GetController(Of ContractsVC).aOpenRegistryInvoiceFromContractRows.Active.SetItemValue("", False)
            Frame.GetController(Of ContractsVC).aOpenInvoiceFromContractRows.Active.SetItemValue("", True)
            Frame.GetController(Of ContractsVC).aOpenCOCFromContractRows.Active.SetItemValue("", False)
            Frame.GetController(Of ContractsVC).aDivideContractRows.Active.SetItemValue("", False)
        End If
    End Sub
    ''' <summary>
    ''' This method mirrors OnActivated view by view and restores the frame-wide controllers the
    ''' view had hidden. Any switch added to OnActivated needs its opposite here, or later views in
    ''' the same frame keep the changed state.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "ContractProductHeader_ContractProductRows_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ContractProduct_VC).aDown_ContractProductRows.Active.SetItemValue("", False)
            Frame.GetController(Of ContractProduct_VC).aUp_ContractProductRows.Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If

        If View.Id Like "ContractProductHeader_ListView*" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ContractProduct_VC).aNewContractProductHeader.Active.SetItemValue("", False)
            Frame.GetController(Of ContractProduct_VC).aSendBackToEditContractProduct.Active.SetItemValue("", False)
            ' Clearing the criteria here is required because the DeleteObjectsViewController
            ' belongs to the frame and would otherwise keep filtering deletions on later views.
            Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteria = Nothing
        End If

        If View.Id Like "ContractProductHeader_DetailView*" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ContractProduct_VC).aSendBackToEditContractProduct.Active.SetItemValue("", False)
        End If

        If View.Id = "ContractTemplate_ListView_PopUp" Then
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
        End If

        If View.Id = "ContractProductRowsInOut_ListView" Then
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If

        If View.Id = "ContractProductLINQ_ListView_ContractProductsRowsCustomersGroup_Linq" Then
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "ContractProductLINQ_ListView_ContractProductsRowsGroup_Linq" Then
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If

        If View.Id = "ContractProductRows_ListView_Invoice" Then
            Frame.GetController(Of ContractsVC).aGenerateInvoicefromContractsRows.Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)

            Frame.GetController(Of ContractsVC).aMergeContractRows.Active.SetItemValue("", True)
            Frame.GetController(Of ContractsVC).aOpenRegistryInvoiceFromContractRows.Active.SetItemValue("", True)
            Frame.GetController(Of ContractsVC).aOpenCOCFromContractRows.Active.SetItemValue("", True)
            Frame.GetController(Of ContractsVC).aDivideContractRows.Active.SetItemValue("", True)
        End If
        If View.Id = "ContractProductRows_ListView_Invoice_IsProforma" Then
            Frame.GetController(Of ContractsVC).aGenerateInvoicefromContractsRows.Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)

            Frame.GetController(Of ContractsVC).aMergeContractRows.Active.SetItemValue("", True)
            Frame.GetController(Of ContractsVC).aOpenRegistryInvoiceFromContractRows.Active.SetItemValue("", True)
            Frame.GetController(Of ContractsVC).aOpenInvoiceFromContractRows.Active.SetItemValue("", False)
            Frame.GetController(Of ContractsVC).aOpenCOCFromContractRows.Active.SetItemValue("", True)
            Frame.GetController(Of ContractsVC).aDivideContractRows.Active.SetItemValue("", True)
        End If
    End Sub
#Region "OnApp"
    ''' <summary>
    ''' Builds a new header in its own object space. It picks the receivables or payables detail
    ''' view by the current list's Id, and it looks up the default CustomersFrom and a product
    ''' template with the matching partner type. On any other view it rolls back the new object and
    ''' throws.
    ''' </summary>
    Private Sub aContractProductHeaderNew_Execute(sender As Object, e As SimpleActionExecuteEventArgs)
        ' A separate object space keeps the unsaved header out of the list's object space until
        ' the detail view saves it.
        Dim os As XPObjectSpace = Application.CreateObjectSpace
        Dim DetainView As String = ""
        Dim _obj As ContractProductHeader = os.CreateObject(Of ContractProductHeader)()
        _obj.CustomersFrom = os.FindObject(Of CustomersFrom)(CriteriaOperator.Parse  _
                        ("IsDefault=?", True))
        If View.Id = "ContractProductHeader_ListView_Receivables" Then
            DetainView = "ContractProductHeader_DetailView_Receivables"
            _obj.ContractTemplate = os.FindObject(Of ContractTemplate)( _
                        CriteriaOperator.Parse("CustomersFrom=? AND PartnerType=? AND IsProducts=True", _
                        _obj.CustomersFrom, ePartnerType.eReceivables))
        End If

        If View.Id = "ContractProductHeader_ListView_Payabels" Then
            DetainView = "ContractProductHeader_DetailView_Payables"
            _obj.ContractTemplate = os.FindObject(Of ContractTemplate)( _
                        CriteriaOperator.Parse("CustomersFrom=? AND PartnerType=?  AND IsProducts=True", _
                        _obj.CustomersFrom, ePartnerType.ePayabels))
        End If

        ' An empty DetainView means the current view is neither known list, so no detail view can
        ' be chosen.
        If DetainView <> "" Then
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, DetainView, True, _obj)
        Else
            os.Rollback()
            Throw New Exception("*Az eladni kívánt mennyiség meghaladja maximálisan eladható mennyiséget!")
        End If
    End Sub
    ''' <summary>
    ''' Adds the header's entry line as a new payables row and records it as an incoming quantity
    ''' event. Persistence validation is switched off only for the duration of the commit, and the
    ''' Finally block switches it back on even when something fails.
    ''' </summary>
    Private Sub aTotable_ConProd_Payabels_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aTotable_ConProd_Payabels.Execute
        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)
        Try
        Dim os As XPObjectSpace = View.ObjectSpace
        ' The header is expected to be the first selected object of a detail view.
        Dim obj_CurObj As ContractProductHeader = View.SelectedObjects(0)

        Dim obj_ConProdRows As ContractProductRows = os.CreateObject(Of ContractProductRows)()
        Dim obj_ConProdRowsEvent As ContractProductRowsEvent = os.CreateObject(Of ContractProductRowsEvent)()

        obj_ConProdRows.ContractProductHeader = obj_CurObj
        ' Focus goes back to the product editor, ready for the next entry line, when the view has
        ' one and it has a control.
        Dim row_Products As ViewItem = TryCast(View, DetailView).FindItem("row_Products")
        If row_Products IsNot Nothing Then
            Dim _focus = row_Products.Control
            _focus.Focus()
        End If

        ' AddRows is expected to copy the entry fields into the new row. It runs before the event
        ' reads row_QTT and DateExecution, and before those fields are cleared below.
        obj_ConProdRows.AddRows(obj_CurObj)

        obj_ConProdRowsEvent.ContractProductRowsIn = obj_ConProdRows
        ' The event stores the added quantity as positive QTT_In, for example 5 when row_QTT is 5.
        obj_ConProdRowsEvent.QTT_In = obj_CurObj.row_QTT
        obj_ConProdRowsEvent.DateExecution = obj_ConProdRows.DateExecution

        ' The commit happens before the entry fields are reset, so the resets below stay as
        ' pending changes in the object space and are not saved here.
        os.CommitChanges()

        obj_CurObj.row_ContractProductRows = Nothing

        obj_CurObj.row_NettoPriceDEV = 0.0
        obj_CurObj.row_NettoPriceHUF = 0.0
        obj_CurObj.row_Products = Nothing
        obj_CurObj.row_QTT = 0.0
        obj_CurObj.row_RowGroup1 = ""
        obj_CurObj.row_RowGroup2 = ""
        ' Units and VAT fall back to the records flagged as business defaults rather than to
        ' Nothing, unlike the receivables reset further down.
        obj_CurObj.row_Units = os.FindObject(Of Units)(CriteriaOperator.Parse("DefaultForBusinnes='True'"))
        obj_CurObj.row_VAT = os.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes='True'"))

        ' Refresh runs only when the refresh action is enabled, because DoExecute on a disabled
        ' action would not reload the rows.
        If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
            Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If

        Finally
        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the selected payables rows from the header's nested list. Before each row's
    ''' RemoveRows call, it writes a negative event so that the history keeps the removed quantity.
    ''' </summary>
    Private Sub aTotableD_ConProd_Payabels_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aTotableD_ConProd_Payabels.Execute
        Dim os As XPObjectSpace = View.ObjectSpace
        Dim obj_CurObj As ContractProductHeader = View.SelectedObjects(0)
        Dim obj_ListPropertyEditor As ListPropertyEditor = TryCast(View, DetailView).FindItem("ContractProductRows")
        ' The rows are taken from the nested list editor's selection, not from
        ' View.SelectedObjects, which holds the header.
        For Each obj_SelectedObj As ContractProductRows In obj_ListPropertyEditor.ListView.SelectedObjects
            Dim obj_ConProdRowsEvent As ContractProductRowsEvent = os.CreateObject(Of ContractProductRowsEvent)()
            obj_ConProdRowsEvent.ContractProductRowsIn = obj_SelectedObj
            ' The quantity is negated: a row with QTT 5 yields an event with QTT_In of -5, the
            ' reverse of the +5 written when the row was added.
            obj_ConProdRowsEvent.QTT_In = obj_SelectedObj.QTT * -1.0
            obj_ConProdRowsEvent.DateExecution = obj_SelectedObj.DateExecution
            obj_SelectedObj.RemoveRows()
        Next
        os.CommitChanges()
        View.Refresh()
    End Sub
    ''' <summary>
    ''' Copies the first selected payables row back into the header's entry fields for editing. The
    ''' row itself is not removed, and nothing is committed.
    ''' </summary>
    Private Sub aBackToRowEdit_ConProd_Payabels_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aBackToRowEdit_ConProd_Payabels.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim obj_CurObj As ContractProductHeader = View.SelectedObjects(0)
        Dim obj_ListPropertyEditor As ListPropertyEditor = TryCast(View, DetailView).FindItem("ContractProductRows")
        If obj_ListPropertyEditor.ListView.SelectedObjects.Count > 0 Then
            Dim obj_SelectedRow As ContractProductRows = obj_ListPropertyEditor.ListView.SelectedObjects(0)
            obj_CurObj.row_Products = obj_SelectedRow.Products
            obj_CurObj.row_NettoPriceDEV = obj_SelectedRow.NettoPriceDEV
            obj_CurObj.row_NettoPriceHUF = obj_SelectedRow.NettoPriceHUF
            obj_CurObj.row_QTT = obj_SelectedRow.QTT
            obj_CurObj.row_RowGroup1 = obj_SelectedRow.RowGroup1
            obj_CurObj.row_RowGroup2 = obj_SelectedRow.RowGroup2
            obj_CurObj.row_Units = obj_SelectedRow.Units
            obj_CurObj.row_VAT = obj_SelectedRow.VAT
            obj_CurObj.row_APCSheetByProducts = obj_SelectedRow.APCSheetByProducts
        End If
    End Sub
    ''' <summary>
    ''' Adds the entry line as a receivables row that draws quantity from a source row,
    ''' row_ContractProductRows. It checks the quantity still available on the source, and either
    ''' adds to a matching existing row or creates a new one. Then it links the source and
    ''' destination rows and logs an outgoing event.
    ''' </summary>
    Private Sub aTotable_ConProd_Receivables_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aTotable_ConProd_Receivables.Execute
        Dim os As XPObjectSpace = View.ObjectSpace
        Dim obj_CurObj As ContractProductHeader = View.SelectedObjects(0)

        ' The source row is looked up again by Oid in the view's object space, so that its QTT_Out
        ' is changed in the same space that is committed below.
        Dim obj_Contracts As ContractProductRows = os.FindObject(Of ContractProductRows)(CriteriaOperator.Parse("Oid=?", obj_CurObj.row_ContractProductRows.Oid))
        Dim obj_ListPropertyEditor As ListPropertyEditor = TryCast(View, DetailView).FindItem("ContractProductRows")

        Dim obj_ConProdRowsCollection As XPCollection = obj_ListPropertyEditor.ListView.ObjectSpace.CreateCollection(GetType(ContractProductRows), CriteriaOperator.Parse("ContractProductHeader=?", obj_CurObj))
        Dim obj_SelectedRow As ContractProductRows

        ' The available quantity is QTT minus QTT_Out. For example, with a source QTT of 10 and a
        ' QTT_Out of 7, 3 is left: a row_QTT of 3 passes, while 4 goes to the Else branch.
        If obj_CurObj.row_QTT <= obj_Contracts.QTT - obj_Contracts.QTT_Out Then
            Dim lookProdHaveSameNetto As Boolean = False

            ' This loop looks for an existing row of this header with the same product and the
            ' same net price. The price is compared in the header's currency: NettoPriceHUF when
            ' the currency short name is HUF, NettoPriceDEV otherwise.
            For Each obj_ConProdRows As ContractProductRows In obj_ConProdRowsCollection
                If obj_ConProdRows.Products.Oid = obj_CurObj.row_ContractProductRows.Products.Oid Then
                    If obj_CurObj.CurrencyName.ShortName = "HUF" Then
                        If obj_ConProdRows.NettoPriceHUF = obj_CurObj.row_NettoPriceHUF Then
                            lookProdHaveSameNetto = True
                        End If
                    Else
                        If obj_ConProdRows.NettoPriceDEV = obj_CurObj.row_NettoPriceDEV Then
                            lookProdHaveSameNetto = True
                        End If
                    End If
                End If
            Next

            ' On a match, the quantity is merged into that row instead of adding a duplicate line.
            ' For example, an existing row with QTT 4 plus a row_QTT of 3 becomes 7, and the
            ' source's QTT_Out grows by 3.
            If lookProdHaveSameNetto Then
                If obj_CurObj.CurrencyName.ShortName = "HUF" Then
                    obj_SelectedRow = os.FindObject(Of ContractProductRows)( _
                    CriteriaOperator.Parse("ContractProductHeader=? AND Products=? AND NettoPriceHUF=?", _
                                     obj_CurObj, obj_CurObj.row_ContractProductRows.Products, obj_CurObj.row_NettoPriceHUF))
                Else
                    obj_SelectedRow = os.FindObject(Of ContractProductRows)( _
                    CriteriaOperator.Parse("ContractProductHeader=? AND Products=? AND NettoPriceDEV=?", _
                                     obj_CurObj, obj_CurObj.row_ContractProductRows.Products, obj_CurObj.row_NettoPriceDEV))
                End If
                obj_SelectedRow.QTT += obj_CurObj.row_QTT
                obj_Contracts.QTT_Out += obj_CurObj.row_QTT
            Else
                ' Without a match, a new row is built from the entry fields, and the source's
                ' QTT_Out grows by the new row's QTT as set by AddRows.
                obj_SelectedRow = os.CreateObject(Of ContractProductRows)()
                obj_SelectedRow.ContractProductHeader = obj_CurObj
                obj_SelectedRow.AddRows(obj_CurObj)
                obj_Contracts.QTT_Out += obj_SelectedRow.QTT
            End If


            ' The InOut link records how much quantity moved from which source row to which
            ' destination row. The receivables delete action reads these links to reverse the
            ' move.
            Dim obj_ConProdRowsInOut As ContractProductRowsInOut = os.CreateObject(Of ContractProductRowsInOut)()
            Dim obj_ConProdRowsEvent As ContractProductRowsEvent = os.CreateObject(Of ContractProductRowsEvent)()

            Dim row_Products As ViewItem = TryCast(View, DetailView).FindItem("row_Products")
            If row_Products IsNot Nothing Then
                Dim _focus = row_Products.Control
                If _focus IsNot Nothing Then
                    _focus.Focus()
                End If
            End If

            obj_ConProdRowsInOut.QTT = obj_CurObj.row_QTT
            obj_ConProdRowsInOut.ContractProductRowsIn = obj_Contracts
            obj_ConProdRowsInOut.ContractProductRowsOut = obj_SelectedRow
            obj_ConProdRowsEvent.ContractProductRowsOut = obj_SelectedRow
            obj_ConProdRowsEvent.ContractProductRowsIn = obj_CurObj.row_ContractProductRows
            ' The event stores the moved quantity as QTT_Out, with QTT_In at zero, for this
            ' outgoing transfer.
            obj_ConProdRowsEvent.QTT_Out = obj_CurObj.row_QTT
            obj_ConProdRowsEvent.QTT_In = 0.0
            obj_ConProdRowsEvent.DateExecution = obj_SelectedRow.DateExecution

            ' Unlike the payables add, the entry fields here are cleared before the commit, so the
            ' cleared state is saved together with the new row. Units and VAT become Nothing
            ' instead of defaults.
            obj_CurObj.row_ContractProductRows = Nothing

            obj_CurObj.row_NettoPriceDEV = 0.0
            obj_CurObj.row_NettoPriceHUF = 0.0
            obj_CurObj.row_Products = Nothing
            obj_CurObj.row_QTT = 0.0
            obj_CurObj.row_RowGroup1 = ""
            obj_CurObj.row_RowGroup2 = ""
            obj_CurObj.row_Units = Nothing
            obj_CurObj.row_VAT = Nothing

            os.CommitChanges()

            If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
                Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
            End If
        Else
            ' When the request is too large, row_QTT is set to the quantity still available before
            ' the throw. For example, with QTT 10 and QTT_Out 7 it becomes 3, so the user sees the
            ' maximum that can be taken.
            obj_CurObj.row_QTT = obj_CurObj.row_ContractProductRows.QTT - obj_CurObj.row_ContractProductRows.QTT_Out
            Throw New Exception("*Az eladni kívánt mennyiség meghaladja maximálisan eladható mennyiséget!")
        End If
    End Sub
    ''' <summary>
    ''' Copies the first selected receivables row into the entry fields. The source row is restored
    ''' through the InOut link whose ContractProductRowsOut is that row, so such a link must exist.
    ''' Nothing is committed; the view is only refreshed.
    ''' </summary>
    Private Sub aBackToRowEdit_ConProd_Receivables_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aBackToRowEdit_ConProd_Receivables.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim obj_CurObj As ContractProductHeader = View.SelectedObjects(0)
        Dim obj_ListPropertyEditor As ListPropertyEditor = TryCast(View, DetailView).FindItem("ContractProductRows")
        If obj_ListPropertyEditor.ListView.SelectedObjects.Count > 0 Then
            Dim obj_SelectedRow As ContractProductRows = obj_ListPropertyEditor.ListView.SelectedObjects(0)
            obj_CurObj.row_Products = obj_SelectedRow.Products
            obj_CurObj.row_ContractProductRows = os.FindObject(Of ContractProductRowsInOut)(CriteriaOperator.Parse("ContractProductRowsOut=?", obj_SelectedRow)).ContractProductRowsIn
            obj_CurObj.row_NettoPriceDEV = obj_SelectedRow.NettoPriceDEV
            obj_CurObj.row_NettoPriceHUF = obj_SelectedRow.NettoPriceHUF
            obj_CurObj.row_QTT = obj_SelectedRow.QTT
            obj_CurObj.row_RowGroup1 = obj_SelectedRow.RowGroup1
            obj_CurObj.row_RowGroup2 = obj_SelectedRow.RowGroup2
            obj_CurObj.row_Units = obj_SelectedRow.Units
            obj_CurObj.row_VAT = obj_SelectedRow.VAT
            View.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Moves the selected row one place down by swapping its RowIndex with the row holding the next
    ''' index. This relies on RowIndex values running from 0 to Count - 1 without gaps.
    ''' </summary>
    Private Sub aDown_ContractProductRows_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aDown_ContractProductRows.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim obj_CurObj As ContractProductHeader = (TryCast(View.CurrentObject, ContractProductRows)).ContractProductHeader
        Dim obj_CurObjRow As ContractProductRows = Nothing
        Dim obj_NextRow As ContractProductRows = Nothing
        Dim o As ContractProductRows = Nothing

        ' A missing selection fails inside SelectedObjects(0), and the failure is turned into a
        ' user-facing exception.
        Try
            obj_CurObjRow = TryCast(View.SelectedObjects(0), ContractProductRows)
        Catch
            Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
        End Try

        ' The last row cannot move down. For example, with 5 rows, indexes 0 to 3 qualify: row 2
        ' finds row 3, and the two become 3 and 2.
        If obj_CurObjRow.RowIndex < obj_CurObj.ContractProductRows.Count - 1 Then
            For Each o In obj_CurObj.ContractProductRows
                If o.RowIndex = obj_CurObjRow.RowIndex + 1 Then
                    obj_NextRow = o
                    Exit For
                End If
            Next

            If obj_NextRow IsNot Nothing Then
                obj_CurObjRow.RowIndex += 1
                obj_NextRow.RowIndex -= 1
            End If

            ' The commit also runs when no neighbour was found, in which case nothing has changed.
            os.CommitChanges()
            View.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Moves the selected row one place up by swapping its RowIndex with the row holding the
    ''' previous index. Index 0 is left where it is.
    ''' </summary>
    Private Sub aUp_ContractProductRows_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aUp_ContractProductRows.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim obj_CurObj As ContractProductHeader = (TryCast(View.SelectedObjects(0), ContractProductRows)).ContractProductHeader
        Dim obj_CurObjRow As ContractProductRows = Nothing
        Dim obj_NextRow As ContractProductRows = Nothing
        Dim o As ContractProductRows = Nothing

        Try
            obj_CurObjRow = TryCast(View.SelectedObjects(0), ContractProductRows)
        Catch
            Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
        End Try

        ' For example, row 3 looks for row 2, and after the swap they hold 2 and 3.
        If obj_CurObjRow.RowIndex > 0 Then
            For Each o In obj_CurObj.ContractProductRows
                If o.RowIndex = obj_CurObjRow.RowIndex - 1 Then
                    obj_NextRow = o
                    Exit For
                End If
            Next

            If obj_NextRow IsNot Nothing Then
                obj_CurObjRow.RowIndex -= 1
                obj_NextRow.RowIndex += 1
            End If

            os.CommitChanges()
            View.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Fills the popup with product templates only. The list source's criteria are rebuilt inside a
    ''' Begin/EndUpdateCriteria pair, so the data is reloaded once. The popup list view's Id is one
    ''' for which OnActivated hides New and Clone.
    ''' </summary>
    Private Sub aNewContractProductHeader_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aNewContractProductHeader.CustomizePopupWindowParams
        Dim os As XPObjectSpace = Application.CreateObjectSpace
        Dim objectSpaceForDialog As New CollectionSource(os, GetType(ContractTemplate))
        objectSpaceForDialog.BeginUpdateCriteria()
        objectSpaceForDialog.Criteria.Clear()
        objectSpaceForDialog.Criteria("First") = CriteriaOperator.Parse("IsProducts=True")
        objectSpaceForDialog.EndUpdateCriteria()
        e.View = Application.CreateListView("ContractTemplate_ListView_PopUp", objectSpaceForDialog, True)
    End Sub
    ''' <summary>
    ''' Creates a header from the single template chosen in the popup and opens the receivables or
    ''' payables detail view in a new window, according to the template's partner type. Zero or
    ''' several selections, or an unknown partner type, roll back the new object space and throw.
    ''' </summary>
    Private Sub aNewContractProductHeader_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aNewContractProductHeader.Execute
        Dim os As XPObjectSpace = Application.CreateObjectSpace
        If e.PopupWindow.View.SelectedObjects.Count > 0 Then
            Dim obj_CT As ContractTemplate = TryCast(e.PopupWindow.View.SelectedObjects(0), ContractTemplate)
            Dim DetailView As String = ""
            If obj_CT IsNot Nothing AndAlso (e.PopupWindow.View.SelectedObjects.Count = 1) Then
                Dim newRecord As ContractProductHeader = os.CreateObject(Of ContractProductHeader)()
                newRecord.CustomersFrom = os.FindObject(Of CustomersFrom)(CriteriaOperator.Parse("IsDefault=?", True))
                ' The template comes from the popup's object space, so it is fetched again by key
                ' into the new object space before it is assigned; a reference must belong to the
                ' same space as the object it is set on.
                newRecord.ContractTemplate = os.GetObjectByKey(Of ContractTemplate)(obj_CT.Oid)

                If obj_CT.PartnerType = ePartnerType.eReceivables Then DetailView = "ContractProductHeader_DetailView_Receivables"
                If obj_CT.PartnerType = ePartnerType.ePayabels Then DetailView = "ContractProductHeader_DetailView_Payables"

                If DetailView <> "" Then
                    e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, DetailView, True, newRecord)
                    e.ShowViewParameters.TargetWindow = TargetWindow.NewWindow
                Else
                    os.Rollback()
                    Throw New Exception("*Váratlan hiba történt! A művelet megszakadt! " & vbCrLf & "Valószínüleg hibásan került be a rendszerbe egy vagy több szerződési sablon!" & vbCrLf & "Kérem ellenőrizze a szerződési sablonokat!")
                End If
            Else
                os.Rollback()
                Throw New Exception("*Egynél több sor van kiválasztva!")
            End If
        Else
            os.Rollback()
            Throw New Exception("*Nincs sor kiválasztva!")
        End If
    End Sub
    ''' <summary>
    ''' Marks the selected header Ready and gives it a document number if it has none. Persistence
    ''' validation is switched off only for the duration of this commit, and the Finally block
    ''' restores it.
    ''' </summary>
    Private Sub aFinalizeContractProduct_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aFinalizeContractProduct.Execute
        Dim os As XPObjectSpace = View.ObjectSpace
        Dim selObject As ContractProductHeader = TryCast(View.SelectedObjects(0), ContractProductHeader)
        If selObject IsNot Nothing Then
            Dim newCustomFromCollectionOfTemplate As CustomersNGCollection = Nothing
            Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)
            Try
            ' Only receivables headers look for a numbering collection specific to the header's
            ' customer and template; payables always use the template's generator.
            If selObject.ContractTemplate.PartnerType = ePartnerType.eReceivables Then newCustomFromCollectionOfTemplate = os.FindObject(Of CustomersNGCollection)(CriteriaOperator.Parse("Customers=? AND ContractTemplate=?", selObject.Customers, selObject.ContractTemplate))
            selObject.State = State.Ready
            ' In Visual Basic, the = comparison treats Nothing as equal to an empty string, so a
            ' null document number also gets a new one. An existing number is never replaced,
            ' which keeps a header's number through reopen-and-finalize cycles.
            If selObject.DocumentNumber = "" Then
                ' The customer-specific generator takes precedence when it was found; otherwise
                ' the template's own generator supplies the number.
                If newCustomFromCollectionOfTemplate IsNot Nothing Then
                    selObject.DocumentNumber = newCustomFromCollectionOfTemplate.NumberGenerator.GetNewNumber(newCustomFromCollectionOfTemplate.NumberGenerator, "", "")
                Else
                    selObject.DocumentNumber = selObject.ContractTemplate.NumberGenerator.GetNewNumber(selObject.ContractTemplate.NumberGenerator, "", "")
                End If
            End If

            os.CommitChanges()
            Finally
            Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Returns the selected header to the Preparation state and commits. Its document number is
    ''' left untouched.
    ''' </summary>
    Private Sub aSendBackToEditContractProduct_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aSendBackToEditContractProduct.Execute
        Dim os As XPObjectSpace = View.ObjectSpace
        Dim selObject As ContractProductHeader = TryCast(View.SelectedObjects(0), ContractProductHeader)
        If selObject IsNot Nothing Then
            selObject.State = State.Preparation
            os.CommitChanges()
        End If
    End Sub
    ''' <summary>
    ''' Builds the popup that lists the InOut links whose destination is the first selected
    ''' receivables row, so the user can pick which transfers to undo. If no row is selected, it
    ''' throws instead of opening the popup.
    ''' </summary>
    Private Sub aTotableD_ConProd_Receivables_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aTotableD_ConProd_Receivables.CustomizePopupWindowParams
        Dim obj_ListPropertyEditor As ListPropertyEditor = TryCast(View, DetailView).FindItem("ContractProductRows")

        If obj_ListPropertyEditor.ListView.SelectedObjects.Count > 0 Then
            Dim os2 As XPObjectSpace = Application.CreateObjectSpace
            Dim objSourceChilds As New CollectionSource(os2, GetType(ContractProductRowsInOut))
            objSourceChilds.BeginUpdateCriteria()
            objSourceChilds.Criteria.Clear()
            ' The always-false 1=2 criteria keeps the collection source from loading anything
            ' itself, so it holds only the links added by hand below.
            objSourceChilds.Criteria("First") = CriteriaOperator.Parse("1=2")
            objSourceChilds.EndUpdateCriteria()
            Dim obj_CurObj As ContractProductRows = obj_ListPropertyEditor.ListView.SelectedObjects(0)

            ' The selected row comes from the view's object space, so it is brought into os2 with
            ' GetObject before being used as a criteria parameter there.
            Dim Coll_Hours As XPCollection = os2.CreateCollection(GetType(ContractProductRowsInOut), CriteriaOperator.Parse("ContractProductRowsOut=?", os2.GetObject(Of ContractProductRows)(obj_CurObj)))

            For Each row As ContractProductRowsInOut In Coll_Hours
                'Formális elődkészítés magához a listához
                objSourceChilds.Add(row)
            Next
            e.View = Application.CreateListView("ContractProductRowsInOut_ListView", objSourceChilds, True)
        Else
            Throw New Exception("*Nincs kiválasztva egy sor sem!")
        End If

    End Sub
    ''' <summary>
    ''' Reverses each InOut link picked in the popup. It returns the link's quantity to its source
    ''' row, takes the quantity off the destination row, logs a negative outgoing event and removes
    ''' the link. A destination row whose quantity reaches zero is removed too.
    ''' </summary>
    Private Sub aTotableD_ConProd_Receivables_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aTotableD_ConProd_Receivables.Execute
        If e.PopupWindow.View.SelectedObjects.Count > 0 Then
            Dim os As XPObjectSpace = View.ObjectSpace
            Dim obj_CurObj As ContractProductHeader = TryCast(View.SelectedObjects(0), ContractProductHeader)
            Dim obj_ListPropertyEditor As ListPropertyEditor = TryCast(View, DetailView).FindItem("ContractProductRows")

            Dim obj_SelectedRow As ContractProductRows = obj_ListPropertyEditor.ListView.SelectedObjects(0)

            For Each obj_SelectedObj As Object In e.PopupWindow.View.SelectedObjects
                Dim obj_ConProdRowsEvent As ContractProductRowsEvent = os.CreateObject(Of ContractProductRowsEvent)()
                ' The popup objects live in another object space, so each link is fetched again by
                ' Oid into the view's space before it is changed and deleted.
                Dim dbSelectedObj As ContractProductRowsInOut = os.GetObjectByKey(Of ContractProductRowsInOut)((TryCast(obj_SelectedObj, ContractProductRowsInOut)).Oid)
                ' For example, a link of 3 on a source with QTT_Out 7 leaves QTT_Out at 4, freeing
                ' 3 units for future receivables rows.
                dbSelectedObj.ContractProductRowsIn.QTT_Out -= dbSelectedObj.QTT
                obj_SelectedRow.QTT -= dbSelectedObj.QTT

                obj_ConProdRowsEvent.ContractProductRowsIn = dbSelectedObj.ContractProductRowsIn
                obj_ConProdRowsEvent.ContractProductRowsOut = obj_SelectedRow
                obj_ConProdRowsEvent.QTT_In = 0.0
                ' This records the deleted amount, negated like the payables row delete.
                obj_ConProdRowsEvent.QTT_Out = dbSelectedObj.QTT * -1.0

                dbSelectedObj.RemoveRows()
                ' For example, a destination row with QTT 5 fed by links of 3 and 2 drops to 2 and
                ' then to 0, and it is removed on the second pass.
                If obj_SelectedRow.QTT = 0 Then obj_SelectedRow.RemoveRows()
            Next
            os.CommitChanges()
        Else
            Throw New Exception("*Nincs kiválasztva egy sor sem! A törlés nem hajtahtó végre!")
        End If
        ' The refresh is reached only after a successful commit; when nothing is selected, the
        ' exception above skips it.
        View.Refresh()
    End Sub
    ''' <summary>
    ''' Previews the template's report, filtered to records whose ContractProductHeader has this
    ''' header's Oid. A missing report and any other failure are shown in a message box with a
    ''' localized caption instead of being passed on.
    ''' </summary>
    Private Sub aPrintContractProduct_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aPrintContractProduct.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim obj_CurObj As ContractProductHeader = TryCast(View.SelectedObjects(0), ContractProductHeader)
        Try
            If obj_CurObj IsNot Nothing Then
                Dim dbReportString As ReportData = obj_CurObj.ContractTemplate.ReportData
                If dbReportString IsNot Nothing Then
                    ' The criteria compare by Oid through the ContractProductHeader path, so the
                    ' report's data type must have that reference.
                    Dim criteris As CriteriaOperator = CriteriaOperator.Parse("ContractProductHeader.Oid=?", obj_CurObj.Oid)
                    Dim reportData = dbReportString
                    Frame.GetController(Of ReportServiceController).ShowPreview(reportData, criteris, True)
                Else
                    Throw New Exception("*Nincs beállítva nyomtatvány!")
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

#End Region
End Class

' An XAF view controller that manages invoice rows. It switches its own actions and the standard
' list commands on or off depending on the active view. On the header it moves the row_* staging
' fields into new InvoiceRows records and back, reorders rows by swapping RowIndex, deletes rows,
' and prints. aBackToRowEdit, aChoiceProducts and aChoiceService fill the staging fields;
' aToTable_Invoice turns them into a row and then clears them. The bulk changer records the
' table's selection in _selection and freezes it while its popup is open. It then applies the
' popup values to each row and to its GL row, raising InitWork, DoWork and FinalWork so a host can
' show progress.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports System.Windows.Forms
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.ExpressApp.Utils

Partial Public Class InvoiceRowVC
    Inherits ViewController


#Region "Events"

    ''' <summary>
    ''' Raised once before a bulk change with a minimum, a step and a maximum equal to the number of
    ''' recorded rows; for example, five selected rows give (1, 1, 5).
    ''' </summary>
    Public Event InitWork(_Minimum As Long, _Step As Long, _Maximum As Long)
    ''' <summary>
    '''  Feldolgozás indítása, 
    ''' </summary>
    ''' <remarks>
    '''''' Ez az EXE-hez kell 
    ''' </remarks>
    Public Event DoWork()
    ''' <summary>
    '''  Feldolgozás vége, 
    ''' </summary>
    ''' <remarks>
    '''''' Ez az EXE-hez kell 
    ''' </remarks>
    Public Event FinalWork()
#End Region

    ''' <summary>
    ''' True while the changer popup is open, so that view_SelectionChanged leaves _selection
    ''' untouched. It is reset in the changer's Finally block and in Cancel.
    ''' </summary>
    Protected _noselect As Boolean = False
    ''' <summary>
    ''' Snapshot of the InvoiceRows selected in InvoiceRows_ListView_Table, rebuilt on every
    ''' selection change unless _noselect is set.
    ''' </summary>
    Protected _selection As ArrayList
    ''' <summary>
    ''' The row being corrected. It is set by aBackToRowEdit in the corrigendum detail view or taken
    ''' from the nested list in aToTable_Invoice, and it is cleared by aToTable_Invoice after its
    ''' commit.
    ''' </summary>
    Private _InvoiceRows_Corr As InvoiceRows

    Public Sub New()
        MyBase.New()
        'This call is required by the Visual Component Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        Me.RegisterActions(Me.components)
        ' The list is created here, so view_SelectionChanged and the changer can use it without a
        ' null check.
        _selection = New ArrayList
    End Sub

    Protected Overrides Sub OnActivated()
        ' All five row-editing actions are first switched off on every view. They come back on
        ' only in the branch below, for an editable header in InvoiceHeader_DetailView.
        MyBase.OnActivated()

        ' Perform various tasks depending on the target ObjectView.


        Frame.GetController(Of InvoiceRowVC).aToTable_Invoice.Active.SetItemValue("", False)
        Frame.GetController(Of InvoiceRowVC).aBackToRowEdit_Invoice.Active.SetItemValue("", False)
        Frame.GetController(Of InvoiceRowVC).aToTableD_Invoice.Active.SetItemValue("", False)
        Frame.GetController(Of InvoiceRowVC).aChoiceProducts.Active.SetItemValue("", False)
        Frame.GetController(Of InvoiceRowVC).aChoiceService.Active.SetItemValue("", False)

        If View.Id = "InvoiceHeader_DetailView" Then
            Dim _InvoiceHeader As InvoiceHeader = Nothing
            ' SelectedObjects can be empty, and TryCast yields Nothing for a non-header object, so
            ' both cases simply leave the actions off.
            If View.SelectedObjects.Count > 0 Then _InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)

            If _InvoiceHeader IsNot Nothing Then
                If _InvoiceHeader.IsEditable Then
                    Frame.GetController(Of InvoiceRowVC).aToTable_Invoice.Active.SetItemValue("", True)
                    Frame.GetController(Of InvoiceRowVC).aBackToRowEdit_Invoice.Active.SetItemValue("", True)
                    Frame.GetController(Of InvoiceRowVC).aToTableD_Invoice.Active.SetItemValue("", True)
                    Frame.GetController(Of InvoiceRowVC).aChoiceProducts.Active.SetItemValue("", True)
                    Frame.GetController(Of InvoiceRowVC).aChoiceService.Active.SetItemValue("", True)
                End If
            End If
        End If

        ' In the header's nested row list, link/unlink, delete, clone, new, InvoiceVC's bulk
        ' delete and the process-current-object command are turned off. Rows are therefore not
        ' created, removed or opened from that list directly.
        If View.Id = "InvoiceHeader_InvoiceRows_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of InvoiceVC).aDeleteSelectedInvoiceRows.Active.SetItemValue("", False)

            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If

        ' The header's VAT row list gets the same standard commands switched off, except that
        ' InvoiceVC's bulk delete is not touched here.
        If View.Id = "InvoiceHeader_InvoiceVATRows_ListView" Then

            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If

        ' The selection handler is attached only for the table list view. OnDeactivated detaches
        ' it under the same Id check.
        If View.Id = "InvoiceRows_ListView_Table" Then
            AddHandler View.SelectionChanged, AddressOf view_SelectionChanged
        End If
        ' Row printing is hidden inside the two nested row lists. Or evaluates both comparisons,
        ' which makes no difference here.
        If View.Id = "OrderInHeader_InvoiceRows_ListView" Or View.Id = "InvoiceHeader_InvoiceRows_ListView" Then
            Frame.GetController(Of InvoiceRowVC).aInvoiceRowPrint.Active.SetItemValue("", False)
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Deactivation mirrors activation and switches each controller and action back on under
        ' the same view Id. The five row-editing actions need no restore here, because OnActivated
        ' resets them every time.
        MyBase.OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.

        If View.Id = "InvoiceHeader_InvoiceRows_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of InvoiceVC).aDeleteSelectedInvoiceRows.Active.SetItemValue("", True)

            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If

        If View.Id = "InvoiceHeader_InvoiceVATRows_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If
        If View.Id = "InvoiceRows_ListView_Table" Then
            RemoveHandler View.SelectionChanged, AddressOf view_SelectionChanged
        End If
        If View.Id = "OrderInHeader_InvoiceRows_ListView" Or View.Id = "InvoiceHeader_InvoiceRows_ListView" Then
            Frame.GetController(Of InvoiceRowVC).aInvoiceRowPrint.Active.SetItemValue("", True)
        End If
    End Sub
#Region "Invoice events"


    Private Sub aToTable_Invoice_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTable_Invoice.Execute
        ' CType throws if the first selected object is not an InvoiceHeader. This action is only
        ' switched on in the header detail view.
        Dim _InvoiceHeader As InvoiceHeader = CType(e.SelectedObjects(0), InvoiceHeader)

        ' For a corrigendum header, the row selected in the nested "@InvoiceHeader.InvoiceRows"
        ' list becomes the correction source. It replaces any row set earlier by aBackToRowEdit.
        If _InvoiceHeader.IsCorrigendum Then
            Dim _ListPropertyEditor As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("@InvoiceHeader.InvoiceRows"), ListPropertyEditor)
            If _ListPropertyEditor IsNot Nothing AndAlso _ListPropertyEditor.ListView.SelectedObjects.Count > 0 Then _InvoiceRows_Corr = TryCast(_ListPropertyEditor.ListView.SelectedObjects(0), InvoiceRows)
        End If

        ' While a correction source is set, persistence validation is suspended for the commit
        ' below. It is switched back on right after that commit.
        If _InvoiceRows_Corr IsNot Nothing Then Frame.GetController(Of Validation.PersistenceValidationController).Active.SetItemValue("", False)

        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _Existing As InvoiceRows = Nothing


        ' Looks for a type-1 row that already points at the same corrected row. For example, the
        ' first time row A is corrected nothing is found and a row is created. A second attempt
        ' finds that type-1 row and ends in the exception below.
        If Not _InvoiceRows_Corr Is Nothing Then _Existing = os.FindObject(Of InvoiceRows)( _
          CriteriaOperator.Parse("InvoiceRowCorrigendumType=1 AND InvoiceRows.Oid=?", _InvoiceRows_Corr.Oid))

        If _Existing Is Nothing Then
            ' The new row lives in the view's object space. AddRows receives the header, the
            ' correction source (which may be Nothing) and that object space.
            Dim invoicerow As InvoiceRows = os.CreateObject(Of InvoiceRows)()
            invoicerow.AddRows(_InvoiceHeader, _InvoiceRows_Corr, os)

            Dim _tpv As ViewItem

            ' Focus returns to the row_Products editor so the next row can be entered. The control
            ' is held as Object, so Focus is a late-bound call.
            _tpv = TryCast(View, DetailView).FindItem("row_Products")
            If _tpv IsNot Nothing Then
                Dim c As Object = _tpv.Control
                If Not IsNothing(c) Then
                    c.Focus()
                End If
            End If

            ' The commit happens before the staging fields are reset, so the reset values below
            ' stay as pending changes on the header.
            os.CommitChanges()

            If Not _InvoiceRows_Corr Is Nothing Then Frame.GetController(Of Validation.PersistenceValidationController).Active.SetItemValue("", True)
            ' Clearing the source here means a later add uses no correction source until one is
            ' set again.
            _InvoiceRows_Corr = Nothing

            If Not _InvoiceRows_Corr Is Nothing Then
                _InvoiceHeader.row_QTT = 0
            Else
                _InvoiceHeader.row_QTT = 1
            End If

            ' Only these staging fields are cleared. row_Units, row_VAT, row_InvoicePeriod,
            ' row_CustomsTariffs, row_Products and row_Services keep their values and carry over
            ' to the next entry.
            _InvoiceHeader.row_ShortName = ""
            _InvoiceHeader.row_Description = ""
            _InvoiceHeader.row_ListPriceHUF = 0
            _InvoiceHeader.row_ListPriceDEV = 0
            _InvoiceHeader.row_DiscountPercent = 0

            _InvoiceHeader.row_QualityOption = Nothing
            _InvoiceHeader.row_Controlling = Nothing
            _InvoiceHeader.row_UniqueObjects = Nothing
            _InvoiceHeader.row_CostHolder = Nothing
            _InvoiceHeader.row_CostPlace = Nothing
            _InvoiceHeader.row_JobNumberObjects = Nothing

        Else
            ' Reached when a type-1 correction already exists for the selected row; the message
            ' says the row has already been modified.
            Throw New Exception("*Ez a sor már módosítva lett!")
        End If


        ' Refresh redraws the nested list with the new row and the cleared staging fields.
        View.Refresh()

    End Sub


    ''' <summary>
    ''' Deletes the rows selected in the nested list. For a correction row (type not 0), the row
    ''' that references the same corrected row is also deleted: type 1 for eNew, type 2 for
    ''' eOriginalMinus.
    ''' </summary>
    Private Sub aToTableD_Invoice_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTableD_Invoice.Execute

        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        ' The header comes from the detail view, and the rows to delete come from its
        ' "InvoiceRows" list editor.
        Dim rObj As InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)
        Dim rowObj As InvoiceRows

        Dim opv As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("InvoiceRows"), ListPropertyEditor)
        ' Each selected object is cast to InvoiceRows as the loop assigns it to rowObj.
        For Each rowObj In opv.ListView.SelectedObjects
            If rowObj.InvoiceRowCorrigendumType <> eInvoiceRowCorrigendumType.eNormal Then
                Dim _InvoiceRowBase As InvoiceRows = Nothing
                If rowObj.InvoiceRowCorrigendumType = eInvoiceRowCorrigendumType.eNew Then
                    ' The partner row is found with the same criteria shape as in
                    ' aToTable_Invoice, matching on the Oid of the row both entries point to.
                    _InvoiceRowBase = os.FindObject(Of InvoiceRows)( _
                      CriteriaOperator.Parse("InvoiceRowCorrigendumType=1 AND InvoiceRows.Oid=?", rowObj.InvoiceRows.Oid))
                End If
                If rowObj.InvoiceRowCorrigendumType = eInvoiceRowCorrigendumType.eOriginalMinus Then
                    _InvoiceRowBase = os.FindObject(Of InvoiceRows)( _
                      CriteriaOperator.Parse("InvoiceRowCorrigendumType=2 AND InvoiceRows.Oid=?", rowObj.InvoiceRows.Oid))
                End If
                _InvoiceRowBase.Delete()

            End If
            ' RemoveRows runs for every selected row, normal or correction, after any partner row
            ' has been deleted.
            rowObj.RemoveRows(rObj)
        Next

        ' The header is saved, but no CommitChanges is called here, unlike aToTable_Invoice and
        ' the reordering actions.
        rObj.Save()

        View.Refresh()

    End Sub


    Private Sub aBackToRowEdit_Invoice_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBackToRowEdit_Invoice.Execute

        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim _InvoiceHeader As InvoiceHeader = CType(View.SelectedObjects(0), InvoiceHeader)
        Dim _ListPropertyEditor As ListPropertyEditor
        ' Corrigendum headers show their rows in the "@InvoiceHeader.InvoiceRows" item and other
        ' headers in "InvoiceRows". Looking up the other Id would return Nothing.
        If _InvoiceHeader.IsCorrigendum Then
            _ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("@InvoiceHeader.InvoiceRows"), ListPropertyEditor)
        Else
            _ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("InvoiceRows"), ListPropertyEditor)
        End If

        ' With nothing selected in the list, the staging fields stay as they are.
        If _ListPropertyEditor.ListView.SelectedObjects.Count > 0 Then
            Dim itrow As InvoiceRows = CType(_ListPropertyEditor.ListView.SelectedObjects(0), InvoiceRows)

            ' Copies every editable row field into the header's staging fields. This covers more
            ' fields than aToTable_Invoice clears afterwards.
            _InvoiceHeader.row_Controlling = itrow.Controlling
            _InvoiceHeader.row_CostHolder = itrow.CostHolder
            _InvoiceHeader.row_CostPlace = itrow.CostPlace
            _InvoiceHeader.row_Description = itrow.Description
            _InvoiceHeader.row_DiscountPercent = itrow.DiscountPercent
            _InvoiceHeader.row_JobNumberObjects = itrow.JobNumberObjects
            _InvoiceHeader.row_ListPriceDEV = itrow.ListPriceDEV
            _InvoiceHeader.row_ListPriceHUF = itrow.ListPriceHUF
            _InvoiceHeader.row_QTT = itrow.QTT
            _InvoiceHeader.row_QualityOption = itrow.QualityOption
            _InvoiceHeader.row_ShortName = itrow.ShortName
            _InvoiceHeader.row_UniqueObjects = itrow.UniqueObjects
            _InvoiceHeader.row_Units = itrow.Units
            _InvoiceHeader.row_VAT = itrow.VAT
            _InvoiceHeader.row_InvoicePeriod = itrow.InvoicePeriod
            _InvoiceHeader.row_CustomsTariffs = itrow.CustomsTariffs

            ' Only in the corrigendum detail view does the loaded row become the correction
            ' source. The next aToTable_Invoice then passes it to AddRows and checks for an
            ' existing type-1 correction.
            If View.Id = "InvoiceHeader_DetailView_Corrigendum" Then
                _InvoiceRows_Corr = itrow
            End If
        End If

    End Sub

    Private Sub aUp_InvoiceRow_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aUp_InvoiceRow.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _InvoiceHeader As InvoiceHeader
        ' Ordering uses RowIndex values counted from zero within the header. Moving up swaps with
        ' the row holding RowIndex - 1; for example, the row at 3 becomes 2 and the row at 2
        ' becomes 3.
        _InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceRows).InvoiceHeader

        Dim _rowCurr As InvoiceRows
        Dim _rowDecr As InvoiceRows = Nothing
        Try
            _rowCurr = TryCast(View.SelectedObjects(0), InvoiceRows)
        Catch
            Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
        End Try
        ' A row at index 0 is already first, so nothing is saved or refreshed.
        If _rowCurr.RowIndex > 0 Then
            For Each _row As InvoiceRows In _InvoiceHeader.InvoiceRows
                If _row.RowIndex = _rowCurr.RowIndex - 1 Then
                    _rowDecr = _row
                    Exit For
                End If
            Next
            ' If no row holds the expected neighbouring index, the current row keeps its index but
            ' is still saved and committed.
            If _rowDecr IsNot Nothing Then
                _rowCurr.RowIndex -= 1
                _rowDecr.RowIndex += 1
                _rowDecr.Save()
            End If
            _rowCurr.Save()
            ' Unlike the header actions, reordering is committed at once.
            os.CommitChanges()
            View.Refresh()
        End If
    End Sub

    Private Sub aDown_InvoiceRow_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aDown_InvoiceRow.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _InvoiceHeader As InvoiceHeader
        ' The header is taken from CurrentObject, while the row to move comes from SelectedObjects
        ' below.
        _InvoiceHeader = TryCast(View.CurrentObject, InvoiceRows).InvoiceHeader

        Dim _rowCurr As InvoiceRows
        Dim _rowIncr As InvoiceRows = Nothing
        Try
            _rowCurr = TryCast(View.SelectedObjects(0), InvoiceRows)
        Catch
            Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
        End Try


        ' The last row cannot move down. For example, with five rows, a row at index 2 swaps with
        ' the one at 3, while a row at index 4 is left alone.
        If _rowCurr.RowIndex < _InvoiceHeader.InvoiceRows.Count - 1 Then
            For Each _row As InvoiceRows In _InvoiceHeader.InvoiceRows
                If _row.RowIndex = _rowCurr.RowIndex + 1 Then
                    _rowIncr = _row
                    Exit For
                End If
            Next
            If _rowIncr IsNot Nothing Then
                _rowCurr.RowIndex += 1
                _rowIncr.RowIndex -= 1
                _rowIncr.Save()
            End If
            _rowCurr.Save()
            os.CommitChanges()
            View.Refresh()
        End If
    End Sub

    Private Sub aPrintInvoiceByRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPrintInvoiceByRows.Execute
        If e.SelectedObjects.Count > 0 Then

            ' The header is taken from the first selected row, and the report filter uses the
            ' header Oid, so the whole invoice is previewed rather than a single row.
            Dim _invObj As InvoiceHeader = TryCast(e.SelectedObjects(0), InvoiceRows).InvoiceHeader
            Dim mypar As CurrencyName = _invObj.CurrencyName
            If _invObj IsNot Nothing Then
                Dim rep As DevExpress.Persistent.BaseImpl.ReportData = _invObj.InvoiceType.ReportData
                Dim rep_Dev As DevExpress.Persistent.BaseImpl.ReportData = _invObj.InvoiceType.ReportData_DEV
                Dim rep_Dev_EU As DevExpress.Persistent.BaseImpl.ReportData = _invObj.InvoiceType.ReportData_DEV_EU

                If rep IsNot Nothing Or _invObj Is Nothing Then

                    ' An invoice in HUF uses the base report. Any other currency uses
                    ' ReportData_DEV when it is set; otherwise no preview opens.
                    If mypar.ShortName = "HUF" Then
                        Frame.GetController(Of ReportServiceController).ShowPreview(CType(rep, DevExpress.Persistent.Base.General.IReportData), _
                                                                                    CriteriaOperator.Parse("InvoiceHeader.Oid=?", _invObj.Oid), True)
                    ElseIf rep_Dev IsNot Nothing Then
                        Frame.GetController(Of ReportServiceController).ShowPreview(CType(rep_Dev, DevExpress.Persistent.Base.General.IReportData), _
                                                                                    CriteriaOperator.Parse("InvoiceHeader.Oid=?", _invObj.Oid), True)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub aChangeInvoiceByRows_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aChangeInvoiceByRows.CustomizePopupWindowParams
        Dim os As XPObjectSpace
        ' The popup object lives in its own object space, so it is not committed together with the
        ' invoice rows. Execute only reads its values.
        os = CType(Application.CreateObjectSpace, XPObjectSpace)

        Dim _nobject As InvoiceRows_Changer_Popup = os.CreateObject(Of InvoiceRows_Changer_Popup)()
        ' From here on, selection changes no longer touch _selection, so the rows chosen before
        ' opening the popup are the ones that get changed.
        _noselect = True
        e.View = Me.Application.CreateDetailView(os, "InvoiceRows_Changer_Popup_DetailView", False, _nobject)


    End Sub

    Private Sub aChangeInvoiceByRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aChangeInvoiceByRows.Execute


        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim _InvoiceRows As InvoiceRows
        Dim _InvoiceRows_Old As InvoiceRows
        Dim _InvoiceRows_Changer_Popup As InvoiceRows_Changer_Popup = TryCast(e.PopupWindow.View.SelectedObjects(0), InvoiceRows_Changer_Popup)
        Dim _GLRows As GLRows = Nothing
        Try
        ' Progress is reported from 1 to the number of recorded rows, with one DoWork per row.
        RaiseEvent InitWork(1, 1, _selection.Count)
        For Each _InvoiceRows_Old In _selection
            RaiseEvent DoWork()
            ' GetObject brings each recorded row into this view's object space before it is
            ' edited.
            _InvoiceRows = os.GetObject(Of InvoiceRows)(_InvoiceRows_Old)
            _InvoiceRows.DateExecution = _InvoiceRows_Changer_Popup.DateExecution
            ' A GL row is looked up only when the header has GLAccounts. It is matched by its
            ' reference to the invoice row.
            If _InvoiceRows.InvoiceHeader.GLAccounts IsNot Nothing Then
                _GLRows = os.FindObject(Of GLRows)(CriteriaOperator.Parse("InvoiceRows=?", _InvoiceRows))
                If _GLRows IsNot Nothing Then _GLRows.DateExecution = _InvoiceRows.DateExecution
            End If

            ' Each popup reference is applied only when it is filled, so empty popup fields keep
            ' the existing values. DateExecution, above, is always copied.
            If _InvoiceRows_Changer_Popup.Controlling IsNot Nothing Then
                _InvoiceRows.Controlling = os.GetObject(Of Controlling)(_InvoiceRows_Changer_Popup.Controlling)
                If _GLRows IsNot Nothing Then _GLRows.Controlling = os.GetObject(Of Controlling)(_InvoiceRows_Changer_Popup.Controlling)
            End If
            If _InvoiceRows_Changer_Popup.CostHolder IsNot Nothing Then
                _InvoiceRows.CostHolder = os.GetObject(Of CostHolder)(_InvoiceRows_Changer_Popup.CostHolder)
                If _GLRows IsNot Nothing Then _GLRows.CostHolder = os.GetObject(Of CostHolder)(_InvoiceRows_Changer_Popup.CostHolder)
            End If
            If _InvoiceRows_Changer_Popup.CostPlace IsNot Nothing Then
                _InvoiceRows.CostPlace = os.GetObject(Of CostPlace)(_InvoiceRows_Changer_Popup.CostPlace)
                If _GLRows IsNot Nothing Then _GLRows.CostPlace = os.GetObject(Of CostPlace)(_InvoiceRows_Changer_Popup.CostPlace)
            End If
            If _InvoiceRows_Changer_Popup.UniqueObjects IsNot Nothing Then
                _InvoiceRows.UniqueObjects = os.GetObject(Of UniqueObjects)(_InvoiceRows_Changer_Popup.UniqueObjects)
                If _GLRows IsNot Nothing Then _GLRows.UniqueObjects = os.GetObject(Of UniqueObjects)(_InvoiceRows_Changer_Popup.UniqueObjects)
            End If
            If _InvoiceRows_Changer_Popup.JobNumberObjects IsNot Nothing Then
                _InvoiceRows.JobNumberObjects = os.GetObject(Of JobNumberObjects)(_InvoiceRows_Changer_Popup.JobNumberObjects)
                If _GLRows IsNot Nothing Then _GLRows.JobNumberObjects = os.GetObject(Of JobNumberObjects)(_InvoiceRows_Changer_Popup.JobNumberObjects)
            End If
            ' Each row is committed separately. If a later row fails, earlier rows stay saved,
            ' Finally still clears _noselect, and FinalWork is not raised.
            os.CommitChanges()
        Next
        RaiseEvent FinalWork()
        Finally
            _noselect = False
        End Try

    End Sub


    Private Sub aChangeInvoiceByRows_Cancel(sender As Object, e As System.EventArgs) Handles aChangeInvoiceByRows.Cancel
        ' Cancelling the popup resumes selection tracking without changing any row.
        _noselect = False
    End Sub

#End Region

    Private Sub view_SelectionChanged(sender As Object, e As System.EventArgs)
        Dim _step As Long = 0
        ' The handler may fire when no view is present, so it returns early.
        If View Is Nothing Then Exit Sub
        If View.Id = "InvoiceRows_ListView_Table" Then
            ' The snapshot is rebuilt from scratch, with each selected object cast to InvoiceRows.
            If Not _noselect Then
                _selection.Clear()
                For Each item As InvoiceRows In View.SelectedObjects
                    _selection.Add(item)
                Next
            End If
        End If

    End Sub

    Private Sub aInvoiceRowPrint_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aInvoiceRowPrint.Execute
        ' Each check throws into the Catch, which shows the message in a critical message box with
        ' a localized caption instead of passing the error on. The checks run in order: a
        ' selection exists, it is an InvoiceRows, a report is set, and the invoice is not
        ' editable.
        Try
            If View.SelectedObjects.Count = 0 Then Throw New Exception("*Nincs kiválasztva egyetlen sor sem!")
            Dim _InvoiceRows As InvoiceRows = TryCast(View.SelectedObjects(0), InvoiceRows)
            If _InvoiceRows Is Nothing Then Throw New Exception("*Váratlan hiba történt a folyamat megszakadt!")
            Dim _ReportData As DevExpress.Persistent.BaseImpl.ReportData = _InvoiceRows.InvoiceHeader.InvoiceType.ReportData
            If _ReportData Is Nothing Then Throw New Exception("*Nincs beállítva nyomtatvány!")
            ' Editable invoices are refused before any preview opens.
            If _InvoiceRows.InvoiceHeader.IsEditable Then Throw New Exception("*Szerkeszthető számlát nem lehet nyomtatni!")
            ' This preview filters by DocumentNumber, whereas aPrintInvoiceByRows filters by
            ' header Oid.
            Me.Frame.GetController(Of ReportServiceController).ShowPreview(_ReportData, CriteriaOperator.Parse("InvoiceHeader.DocumentNumber =?", _InvoiceRows.InvoiceHeader.DocumentNumber), True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    Private Sub aChoiceProducts_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aChoiceProducts.CustomizePopupWindowParams
        Dim os As XPObjectSpace
        ' The pick list gets its own object space. Execute pulls the chosen product into the
        ' view's object space with GetObject before linking it.
        os = CType(Application.CreateObjectSpace, XPObjectSpace)

        Dim _collsource As New CollectionSource(os, GetType(Products))
        e.View = Application.CreateListView("Products_ListView_Choice", _collsource, False)
    End Sub

    Private Sub aChoiceProducts_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aChoiceProducts.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _InvoiceHeader As InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)
        ' The first selected object in the popup is taken. A non-product or missing item gives
        ' Nothing, and then nothing is copied.
        Dim _Products As Products = os.GetObject(Of Products)(TryCast(e.PopupWindow.View.SelectedObjects(0), Products))
        If _InvoiceHeader IsNot Nothing Then
            If _Products IsNot Nothing Then
                ' Product data fills the staging fields, with ListPriceOutHUF becoming the HUF
                ' list price, and the product itself is kept in row_Products.
                _InvoiceHeader.row_ShortName = _Products.ShortName
                _InvoiceHeader.row_CustomsTariffs = _Products.CustomsTariff
                _InvoiceHeader.row_Description = _Products.Description
                _InvoiceHeader.row_ListPriceHUF = _Products.ListPriceOutHUF
                _InvoiceHeader.row_VAT = _Products.VAT
                _InvoiceHeader.row_Units = _Products.Units
                _InvoiceHeader.row_Products = _Products
            End If
        End If

    End Sub

    Private Sub aChoiceService_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aChoiceService.CustomizePopupWindowParams
        Dim os As XPObjectSpace
        ' Same arrangement as the product picker: a separate object space for the list, and
        ' GetObject on execute.
        os = CType(Application.CreateObjectSpace, XPObjectSpace)

        Dim _collsource As New CollectionSource(os, GetType(Services))
        e.View = Application.CreateListView("Services_ListView_Choice", _collsource, False)
    End Sub

    Private Sub aChoiceService_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aChoiceService.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _InvoiceHeader As InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)
        Dim _Services As Services = os.GetObject(Of Services)(TryCast(e.PopupWindow.View.SelectedObjects(0), Services))
        If _InvoiceHeader IsNot Nothing Then
            If _Services IsNot Nothing Then
                ' Service data fills the staging fields, with ListPriceHUF copied directly, and
                ' the service itself is kept in row_Services.
                _InvoiceHeader.row_ShortName = _Services.ShortName
                _InvoiceHeader.row_CustomsTariffs = _Services.CustomsTariffs
                _InvoiceHeader.row_Description = _Services.Description
                _InvoiceHeader.row_ListPriceHUF = _Services.ListPriceHUF
                _InvoiceHeader.row_VAT = _Services.VAT
                _InvoiceHeader.row_Units = _Services.Units
                _InvoiceHeader.row_Services = _Services
            End If
        End If

    End Sub
End Class

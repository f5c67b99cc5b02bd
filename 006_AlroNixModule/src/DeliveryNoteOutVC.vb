' Drives the outgoing delivery note screens: it decides which actions each view shows, and it runs
' those actions against the view's XPO object space. OnActivated first switches off every action
' of this controller under the empty key, then switches on the ones that the current view Id
' needs; OnDeactivated undoes them with the same key. Adding rows, deleting rows, cancelling and
' creating notes from storage lines all move the same three quantities together:
' QTT_To_DeliveryOut on StorageOutRowsInRows, QTT_To_DeliveryOut on StorageOutRows, and
' QTT_DeliveryNoted on the order row. The two popup actions build their dialog object in a fresh
' object space, then copy the user's choices back by Oid.
Imports System.ComponentModel

Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.CloneObject

''' <summary>
''' The action fields used below, such as aUp_DeliveryNoteOut and aCreate_InvoiceFromStorageORIR,
''' are wired to their handlers through Handles clauses, so each action runs the method named after
''' it.
''' </summary>
Public Class DeliveryNoteOutVC
    Inherits DevExpress.ExpressApp.ViewController

    Public Sub New()
        InitializeComponent()
        ' RegisterActions hands the actions held in the components container to the framework so
        ' that frames can show and toggle them.
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Each action gets a single Active item under the key "". A later SetItemValue with the
        ' same key overwrites that item, so the value written last in this method decides
        ' visibility.
        Frame.GetController(Of DeliveryNoteOutVC).aUp_DeliveryNoteOut.Active.SetItemValue("", False)
        Frame.GetController(Of DeliveryNoteOutVC).aDown_DeliveryNoteOut.Active.SetItemValue("", False)
        Frame.GetController(Of DeliveryNoteOutVC).aTotable_DeliveryNoteOut.Active.SetItemValue("", False)
        Frame.GetController(Of DeliveryNoteOutVC).aTotableD_DeliveryNoteOut.Active.SetItemValue("", False)
        Frame.GetController(Of DeliveryNoteOutVC).aFinalize_DeliveryNoteOut.Active.SetItemValue("", False)
        Frame.GetController(Of DeliveryNoteOutVC).aStorno_DeliveryNoteOut.Active.SetItemValue("", False)
        Frame.GetController(Of DeliveryNoteOutVC).aBackToEdit_DeliveryNoteOut.Active.SetItemValue("", False)
        Frame.GetController(Of DeliveryNoteOutVC).aDeliveryNoteOutPrint.Active.SetItemValue("", False)
        Frame.GetController(Of DeliveryNoteOutVC).aDown_DeliveryNoteOut.Active.SetItemValue("", False)
        Frame.GetController(Of DeliveryNoteOutVC).aUp_DeliveryNoteOut.Active.SetItemValue("", False)
        Frame.GetController(Of DeliveryNoteOutVC).aFinalizeAndNew_DeliveryNoteOut.Active.SetItemValue("", False)
        Frame.GetController(Of DeliveryNoteOutVC).aCreate_DeliveryNoteOutFromStorageORIR.Active.SetItemValue("", False)
        Frame.GetController(Of DeliveryNoteOutVC).aCreate_InvoiceFromStorageORIR.Active.SetItemValue("", False)


        ' In the editable header list, finalising stays hidden. The lines below repeat the state
        ' that the reset above already set.
        If View.Id = "DeliveryNoteOutHeader_ListView_Editable" Then
            Frame.GetController(Of DeliveryNoteOutVC).aFinalize_DeliveryNoteOut.Active.SetItemValue("", False)
            Frame.GetController(Of DeliveryNoteOutVC).aFinalizeAndNew_DeliveryNoteOut.Active.SetItemValue("", False)
        End If

        ' In the invoice-building rows list, standard New, Delete and Clone are hidden, and the
        ' create-invoice popup is offered instead. The selection handler then enables it only for
        ' a valid selection.
        If View.Id = "DeliveryNoteOutRows_ListView_Invoice" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)

            Frame.GetController(Of DeliveryNoteOutVC).aCreate_InvoiceFromStorageORIR.Active.SetItemValue("", True)
            ' This handler is attached for the view's lifetime and is detached in OnDeactivated
            ' under the same view Id, so it never runs for another view.
            AddHandler View.SelectionChanged, AddressOf DeliveryNoteOutRows_ListView_Invoice_ViewSelectionChanged
        End If

        ' The OrderIn list shares the Transfer list's selection handler. Both lists show
        ' StorageOutRowsInRows and need the same quantity and customer checks.
        If View.Id = "StorageOutRowsInRows_ListView_DeliveryNote_OrderIn" Then
            ' Hiding ListViewProcessCurrentObjectController stops a double-click from opening a
            ' storage line, so these rows are only selected for the popup.
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)

            Frame.GetController(Of DeliveryNoteOutVC).aCreate_DeliveryNoteOutFromStorageORIR.Active.SetItemValue("", True)
            AddHandler View.SelectionChanged, AddressOf StorageOutRowsInRows_ListView_DeliveryNote_Transfer_ViewSelectionChanged
        End If

        If View.Id = "StorageOutRowsInRows_ListView_DeliveryNote_Transfer" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)

            Frame.GetController(Of DeliveryNoteOutVC).aCreate_DeliveryNoteOutFromStorageORIR.Active.SetItemValue("", True)
            AddHandler View.SelectionChanged, AddressOf StorageOutRowsInRows_ListView_DeliveryNote_Transfer_ViewSelectionChanged
        End If

        ' In the storage line lookup, only cloning and creating new lines are turned off.
        If View.Id = "StorageOutRowsInRows_LookupListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
        End If

        ' The non-editable header list is where finished notes are handled: it offers cancel,
        ' reopen and print, and it hides creating, deleting and cloning.
        If View.Id = "DeliveryNoteOutHeader_ListView_NonEditable" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeliveryNoteOutVC).aStorno_DeliveryNoteOut.Active.SetItemValue("", True)
            Frame.GetController(Of DeliveryNoteOutVC).aBackToEdit_DeliveryNoteOut.Active.SetItemValue("", True)
            Frame.GetController(Of DeliveryNoteOutVC).aDeliveryNoteOutPrint.Active.SetItemValue("", True)
        End If

        ' The rows list nested in the header detail only allows reordering. Rows get in and out
        ' through aTotable and aTotableD on the header, which keep the quantity counters in step.
        If View.Id = "DeliveryNoteOutHeader_DeliveryNoteOutRows_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of DeliveryNoteOutVC).aUp_DeliveryNoteOut.Active.SetItemValue("", True)
            Frame.GetController(Of DeliveryNoteOutVC).aDown_DeliveryNoteOut.Active.SetItemValue("", True)
        End If

        ' Validation of the Save context runs on the dialog object before the accept goes ahead.
        ' ValidateAll raises an exception when a rule fails, and that stops the accept.
        If View.Id = "DeliveryNoteView_DetailView" Then
            AddHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf AcceptAction_Executing
        End If

        ' SelectedObjects(0) is the header shown in the detail. The branch follows its IsEditable
        ' flag: a closed note loses every save path, while an open one gains row add/remove and
        ' finalise.
        If View.Id = "DeliveryNoteOutHeader_DetailView" Then
            Dim obj As DeliveryNoteOutHeader = TryCast(View.SelectedObjects(0), DeliveryNoteOutHeader)
            If obj IsNot Nothing Then
                If obj.IsEditable = False Then
                    Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
                    Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
                    Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
                    Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", False)
                    Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", False)
                    Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", False)
                Else
                    Frame.GetController(Of DeliveryNoteOutVC).aTotable_DeliveryNoteOut.Active.SetItemValue("", True)
                    Frame.GetController(Of DeliveryNoteOutVC).aTotableD_DeliveryNoteOut.Active.SetItemValue("", True)
                    Frame.GetController(Of DeliveryNoteOutVC).aFinalize_DeliveryNoteOut.Active.SetItemValue("", True)
                    Frame.GetController(Of DeliveryNoteOutVC).aFinalizeAndNew_DeliveryNoteOut.Active.SetItemValue("", True)
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Mirrors OnActivated view by view, writing the opposite values under the same "" key, so the
    ''' standard controllers come back for the next view in the frame.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "DeliveryNoteOutHeader_ListView_Editable" Then
            Frame.GetController(Of DeliveryNoteOutVC).aFinalize_DeliveryNoteOut.Active.SetItemValue("", False)
            Frame.GetController(Of DeliveryNoteOutVC).aFinalizeAndNew_DeliveryNoteOut.Active.SetItemValue("", False)
        End If
        If View.Id = "DeliveryNoteOutRows_ListView_Invoice" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            ' The handler is removed by the same delegate it was added with, so it is not attached
            ' again on the next activation.
            RemoveHandler View.SelectionChanged, AddressOf DeliveryNoteOutRows_ListView_Invoice_ViewSelectionChanged
        End If
        If View.Id = "StorageOutRowsInRows_ListView_DeliveryNote_OrderIn" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)

            Frame.GetController(Of DeliveryNoteOutVC).aCreate_DeliveryNoteOutFromStorageORIR.Active.SetItemValue("", False)
            RemoveHandler View.SelectionChanged, AddressOf StorageOutRowsInRows_ListView_DeliveryNote_Transfer_ViewSelectionChanged
        End If

        If View.Id = "StorageOutRowsInRows_ListView_DeliveryNote_Transfer" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeliveryNoteOutVC).aCreate_DeliveryNoteOutFromStorageORIR.Active.SetItemValue("", True)
            RemoveHandler View.SelectionChanged, AddressOf StorageOutRowsInRows_ListView_DeliveryNote_Transfer_ViewSelectionChanged
        End If
        If View.Id = "StorageOutRowsInRows_LookupListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "DeliveryNoteOutHeader_ListView_NonEditable" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeliveryNoteOutVC).aStorno_DeliveryNoteOut.Active.SetItemValue("", False)
            Frame.GetController(Of DeliveryNoteOutVC).aBackToEdit_DeliveryNoteOut.Active.SetItemValue("", False)
            Frame.GetController(Of DeliveryNoteOutVC).aDeliveryNoteOutPrint.Active.SetItemValue("", False)
        End If
        If View.Id = "DeliveryNoteOutHeader_DeliveryNoteOutRows_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of DeliveryNoteOutVC).aUp_DeliveryNoteOut.Active.SetItemValue("", False)
            Frame.GetController(Of DeliveryNoteOutVC).aDown_DeliveryNoteOut.Active.SetItemValue("", False)
        End If

        If View.Id = "DeliveryNoteView_DetailView" Then
            RemoveHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf AcceptAction_Executing
        End If

        ' The branch is chosen from IsEditable as it is at deactivation, which can differ from the
        ' value seen at activation after Finalize, Storno or BackToEdit ran in this view.
        If View.Id = "DeliveryNoteOutHeader_DetailView" Then
            Dim obj As DeliveryNoteOutHeader = TryCast(View.SelectedObjects(0), DeliveryNoteOutHeader)
            If obj IsNot Nothing Then
                If obj.IsEditable = False Then
                    Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
                    Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
                    Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
                    Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", True)
                    Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", True)
                    Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", True)
                Else
                    Frame.GetController(Of DeliveryNoteOutVC).aTotable_DeliveryNoteOut.Active.SetItemValue("", False)
                    Frame.GetController(Of DeliveryNoteOutVC).aTotableD_DeliveryNoteOut.Active.SetItemValue("", False)
                    Frame.GetController(Of DeliveryNoteOutVC).aFinalize_DeliveryNoteOut.Active.SetItemValue("", False)
                    Frame.GetController(Of DeliveryNoteOutVC).aFinalizeAndNew_DeliveryNoteOut.Active.SetItemValue("", False)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Hooked only for DeliveryNoteView_DetailView. It validates every selected object against the
    ''' Save context before the dialog accepts.
    ''' </summary>
    Private Sub AcceptAction_Executing(sender As Object, e As CancelEventArgs)
        Validator.RuleSet.ValidateAll(View.ObjectSpace, View.SelectedObjects, DefaultContexts.Save)
    End Sub

    ''' <summary>
    ''' Swaps the selected row with the row before it in RowIndex order. For example, with rows at
    ''' 1, 2 and 3 and row 2 selected, the selected row becomes 1 and the former first row becomes
    ''' 2.
    ''' </summary>
    Private Sub aUp_DeliveryNoteOut_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aUp_DeliveryNoteOut.Execute
        If View.SelectedObjects(0) IsNot Nothing Then
            Dim os = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim selrow As DeliveryNoteOutRows = TryCast(View.SelectedObjects(0), DeliveryNoteOutRows)
            ' The header is looked up by Oid in this object space, so the row changes below are
            ' tracked and committed by os.
            Dim header As DeliveryNoteOutHeader = os.GetObjectByKey(Of DeliveryNoteOutHeader)(CType(View.SelectedObjects(0), DeliveryNoteOutRows).DeliveryNoteOutHeader.Oid)

            ' Sorting the association collection by RowIndex makes both the For Each order and
            ' Object(0) follow the displayed order.
            header.DeliveryNoteOutRows.Sorting.Add(New SortProperty("RowIndex", SortingDirection.Ascending))

            Dim prev_row As DeliveryNoteOutRows = Nothing
            Dim current_row As DeliveryNoteOutRows = Nothing

            Dim markfugg As Boolean = False
            ' prev_row always holds the row visited just before current_row. When the loop exits
            ' on the selected row, it is the neighbour to swap with.
            For Each current_row In header.DeliveryNoteOutRows
                If current_row.Oid = selrow.Oid Then
                    ' The first row cannot move up. The loop then goes on without setting
                    ' markfugg, and no index changes.
                    If Not current_row.Oid = header.DeliveryNoteOutRows.Object(0).Oid Then
                        current_row.RowIndex -= 1
                        markfugg = True
                        Exit For
                    End If
                End If
                prev_row = current_row
            Next
            ' The swap assumes neighbouring RowIndex values differ by one, as they do when rows
            ' are numbered by collection count on creation.
            If (Not prev_row Is Nothing And markfugg = True) Then
                prev_row.RowIndex += 1
            End If
            os.CommitChanges()
            ' When the rows list sits inside the header detail, its frame is a NestedFrame.
            ' Refreshing the object space makes the list re-read the new order.
            Dim fra As NestedFrame = TryCast(Frame, NestedFrame)
            If fra IsNot Nothing Then
                fra.View.ObjectSpace.Refresh()
            End If
        Else
            Throw New Exception("***Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
        End If
    End Sub

    ''' <summary>
    ''' Swaps the selected row with the next one. For example, with rows 1, 2 and 3 and row 2
    ''' selected, the selected row becomes 3 and the old row 3 becomes 2; the last row does not
    ''' move.
    ''' </summary>
    Private Sub aDown_DeliveryNoteOut_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aDown_DeliveryNoteOut.Execute
        If View.SelectedObjects(0) IsNot Nothing Then
            Dim os = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim selrow As DeliveryNoteOutRows = TryCast(View.SelectedObjects(0), DeliveryNoteOutRows)
            Dim header As DeliveryNoteOutHeader = os.GetObjectByKey(Of DeliveryNoteOutHeader)(CType(View.SelectedObjects(0), DeliveryNoteOutRows).DeliveryNoteOutHeader.Oid)

            header.DeliveryNoteOutRows.Sorting.Add(New SortProperty("RowIndex", SortingDirection.Ascending))

            Dim next_row As DeliveryNoteOutRows = Nothing
            Dim current_row As DeliveryNoteOutRows = Nothing

            Dim markfugg As Boolean = False
            For Each current_row In header.DeliveryNoteOutRows
                If current_row.Oid = selrow.Oid Then
                    If Not current_row.Oid = header.DeliveryNoteOutRows.Object(header.DeliveryNoteOutRows.Count - 1).Oid Then
                        ' The neighbour is found by query for RowIndex + 1 within the same header.
                        ' This runs before the increment below; otherwise the query could return
                        ' the selected row itself.
                        next_row = os.FindObject(Of DeliveryNoteOutRows)(CriteriaOperator.Parse("RowIndex=? AND DeliveryNoteOutHeader=?", current_row.RowIndex + 1, header))
                        current_row.RowIndex += 1
                        markfugg = True
                        Exit For
                    End If
                End If
            Next
            If Not next_row Is Nothing And markfugg = True Then
                next_row.RowIndex -= 1
            End If
            os.CommitChanges()
            Dim fra As NestedFrame = TryCast(Frame, NestedFrame)
            If fra IsNot Nothing Then
                fra.View.ObjectSpace.Refresh()
            End If
        Else
            Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
        End If
    End Sub
    ''' <summary>
    ''' Prints the selected header with the report set on its DeliveryNoteOutType. The criteria
    ''' limits the report's records to those whose DeliveryNoteOutHeader has this DocumentNumber.
    ''' </summary>
    Private Sub aDeliveryNoteOutPrint_Execute(sender As Object, e As SimpleActionExecuteEventArgs) _
        Handles aDeliveryNoteOutPrint.Execute
        Dim delivNoteHeader As DeliveryNoteOutHeader = TryCast(View.SelectedObjects(0), DeliveryNoteOutHeader)
        If delivNoteHeader IsNot Nothing Then
            Dim rd As ReportData = delivNoteHeader.DeliveryNoteOutType.ReportData
            If rd IsNot Nothing Then
                ' The final True is passed on to ShowPreview together with the report and the
                ' criteria.
                Frame.GetController(Of ReportServiceController).ShowPreview(rd, CriteriaOperator.Parse("DeliveryNoteOutHeader.DocumentNumber = ?", delivNoteHeader.DocumentNumber), True)
            Else
                Throw New Exception("*Nincs beállítva nyomtatvány!")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Adds the quantity typed into the header's row_ fields as a note row. If a row for the same
    ''' storage line already exists, its quantity grows; otherwise a new row is appended. Example:
    ''' existing QTT 5 plus entered 3 gives 8, and both QTT_To_DeliveryOut counters rise by 3, as
    ''' does the QTT_DeliveryNoted of the line's order row when it has one.
    ''' </summary>
    Private Sub aTotable_DeliveryNoteOut_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aTotable_DeliveryNoteOut.Execute
        ' The header is re-read in this object space by the Oid of the object on screen. The input
        ' fields row_StorageOutRowsInRows, row_QTT and row_NoteRows are read from the object on
        ' screen.
        Dim os = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim delivNoteHeader As DeliveryNoteOutHeader = os.GetObjectByKey(Of DeliveryNoteOutHeader)(TryCast(View.SelectedObjects(0), DeliveryNoteOutHeader).Oid)
        Dim delivNoteRow As DeliveryNoteOutRows = Nothing
        If Not delivNoteHeader Is Nothing Then
            ' row_StorageOutRowsInRows acts as a pick field on the header that names the storage
            ' line to deliver from. It must be set, or reading its Oid fails.
            Dim outRowInRows As StorageOutRowsInRows = os.GetObjectByKey(Of StorageOutRowsInRows)(TryCast(View.SelectedObjects(0), DeliveryNoteOutHeader).row_StorageOutRowsInRows.Oid)
            Dim selected_qtt As Double = TryCast(View.SelectedObjects(0), DeliveryNoteOutHeader).row_QTT
            Dim selected_note As String = TryCast(View.SelectedObjects(0), DeliveryNoteOutHeader).row_NoteRows

            ' The entered quantity may not exceed the storage line's QTT minus what the line
            ' already has on delivery notes. Example: QTT 10 with 7 already
            ' delivered accepts at most 3.
            If selected_qtt <= (outRowInRows.QTT - outRowInRows.QTT_To_DeliveryOut) Then
                'output rows
                For Each dRowI As DeliveryNoteOutRows In delivNoteHeader.DeliveryNoteOutRows
                    ' A storage line appears at most once on a note, because a second entry for
                    ' the same line is merged into the existing row here.
                    If dRowI.StorageOutRowsInRows.Oid = outRowInRows.Oid Then
                        delivNoteRow = dRowI
                        Exit For
                    End If
                Next
                ' A new row takes the header's current row count as its RowIndex, which keeps
                ' indexes running up by one for the Up and Down actions.
                If delivNoteRow Is Nothing Then
                    delivNoteRow = New DeliveryNoteOutRows(os.Session)
                    delivNoteRow.DeliveryNoteOutHeader = delivNoteHeader
                    delivNoteRow.StorageOutRowsInRows = outRowInRows
                    delivNoteRow.RowIndex = delivNoteHeader.DeliveryNoteOutRows.Count
                End If
                delivNoteRow.QTT += selected_qtt
                ' The note text replaces any earlier note on the row; it is not appended.
                delivNoteRow.Note = selected_note
                ' Both counters and the order row's delivered quantity rise by the same amount.
                ' Row deletion subtracts the same quantity from them.
                delivNoteRow.StorageOutRowsInRows.QTT_To_DeliveryOut += selected_qtt
                outRowInRows.StorageOutRows.QTT_To_DeliveryOut += selected_qtt
                ' Transfer lines have no order row, so only the two storage counters change for
                ' them.
                If outRowInRows.StorageOutRows.OrderInRows IsNot Nothing Then outRowInRows.StorageOutRows.OrderInRows.QTT_DeliveryNoted += selected_qtt
                os.CommitChanges()
            Else
                Throw New Exception("*A kiszállítani kívánt mennyiség meghaladja kitárolt mennyiséget!" & vbCrLf & vbCrLf & "Kérem ellenőrizze a beírt mennyiséget!")
            End If
            ' The input fields are cleared only after a successful commit. When the quantity check
            ' throws, they stay as typed so the user can correct them.
            delivNoteHeader.row_NoteRows = ""
            delivNoteHeader.row_QTT = 0
            delivNoteHeader.row_StorageOutRowsInRows = Nothing

        End If
        ' Refreshing only when RefreshAction is enabled redraws the nested rows and the changed
        ' counters.
        If Frame.GetController(Of RefreshController).RefreshAction.Enabled = True Then
            Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the rows selected in the nested rows list. For each row, its quantity is first
    ''' subtracted from both QTT_To_DeliveryOut counters and from the order row's QTT_DeliveryNoted
    ''' (when the line has an order row), undoing what adding it had added.
    ''' </summary>
    Private Sub aTotableD_DeliveryNoteOut_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aTotableD_DeliveryNoteOut.Execute
        Dim os = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim delivNoteHeader As DeliveryNoteOutHeader = os.GetObjectByKey(Of DeliveryNoteOutHeader)(TryCast(View.SelectedObjects(0), DeliveryNoteOutHeader).Oid)
        Dim delivNoteRow As DeliveryNoteOutRows = Nothing

        Dim deleted_delivNoteROW As New ArrayList
        ' The rows to delete come from the selection in the nested DeliveryNoteOutRows list of the
        ' header detail, not from the header view itself. When that item is missing, nothing
        ' happens.
        Dim leDl As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("DeliveryNoteOutRows"), ListPropertyEditor)
        If leDl IsNot Nothing Then
            For Each o As Object In leDl.ListView.SelectedObjects
                Dim obI As DeliveryNoteOutRows = CType(o, DeliveryNoteOutRows)
                Dim outRowInRows As StorageOutRowsInRows
                ' Each selected row is re-read by Oid in the header's object space, so the counter
                ' changes and the deletion are committed together.
                delivNoteRow = os.GetObjectByKey(Of DeliveryNoteOutRows)(obI.Oid)
                outRowInRows = delivNoteRow.StorageOutRowsInRows
                ' Example: a row with QTT 4 lowers the line's and the StorageOutRows'
                ' QTT_To_DeliveryOut by 4 each, giving the quantity back for later notes.
                outRowInRows.StorageOutRows.QTT_To_DeliveryOut -= delivNoteRow.QTT
                delivNoteRow.StorageOutRowsInRows.QTT_To_DeliveryOut -= delivNoteRow.QTT
                If outRowInRows.StorageOutRows.OrderInRows IsNot Nothing Then outRowInRows.StorageOutRows.OrderInRows.QTT_DeliveryNoted -= delivNoteRow.QTT


                ' Rows are collected first and deleted in one call after the loop, so the
                ' selection being enumerated is not changed while the loop runs.
                deleted_delivNoteROW.Add(delivNoteRow)
            Next
            os.Delete(deleted_delivNoteROW)
            os.CommitChanges()
            If Frame.GetController(Of RefreshController).RefreshAction.Enabled = True Then
                Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
            End If
        End If
    End Sub

    ''' <summary>
    ''' One handler serves both Finalize and FinalizeAndNew, and it tells them apart by e.Action.Id.
    ''' Finalising only locks the note and prints it; quantities are not touched.
    ''' </summary>
    Private Sub aFinalize_DeliveryNoteOut_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aFinalize_DeliveryNoteOut.Execute, aFinalizeAndNew_DeliveryNoteOut.Execute
        Dim os = CType(View.ObjectSpace, XPObjectSpace)
        Dim delivNoteOut As DeliveryNoteOutHeader = TryCast(View.SelectedObjects(0), DeliveryNoteOutHeader)
        ' A note can be finalised only when its type has a report and the note has at least one
        ' row. Otherwise the exception leaves IsEditable unchanged.
        If Not delivNoteOut.DeliveryNoteOutType.ReportData Is Nothing And delivNoteOut.DeliveryNoteOutRows.Count > 0 Then
            delivNoteOut.IsEditable = False
            ' The lock is committed before the preview, so the printed note is the stored,
            ' read-only one.
            os.CommitChanges()
            ' The report is looked up by Oid with the in-transaction flag set, so the search also
            ' covers objects of this object space that are not yet saved.
            Dim obrD As ReportData = os.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", delivNoteOut.DeliveryNoteOutType.ReportData.Oid), True)
            Frame.GetController(Of ReportServiceController).ShowPreview(obrD, CriteriaOperator.Parse("DeliveryNoteOutHeader.DocumentNumber =?", delivNoteOut.DocumentNumber), True)
            If e.Action.Id = "aFinalizeAndNew_DeliveryNoteOut" Then
                ' FinalizeAndNew then starts a new object through the first entry of the New
                ' action's item list.
                Frame.GetController(Of NewObjectViewController).NewObjectAction.DoExecute(Frame.GetController(Of NewObjectViewController).NewObjectAction.Items(0))
            End If
        Else
            Throw New Exception("*Nincs beállítva nyomtatvány vagy nincs egy sora sem a kimenő szállítólevélnek!")
        End If
    End Sub

    ''' <summary>
    ''' Cancels a note: each row's quantity is subtracted from the QTT_To_DeliveryOut of its storage
    ''' line and of that line's StorageOutRows, and from the QTT_DeliveryNoted of the line's order
    ''' row when it has one. The note becomes read-only and IsStorno. A note already
    ''' cancelled is refused. Errors are shown in a message box, not rethrown. Any exception before
    ''' CommitChanges leaves the changes uncommitted.
    ''' </summary>
    Private Sub aStorno_DeliveryNoteOut_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aStorno_DeliveryNoteOut.Execute
        Try
            Dim os = CType(View.ObjectSpace, XPObjectSpace)
            Dim deliveryNOHdr As DeliveryNoteOutHeader = TryCast(View.SelectedObjects(0), DeliveryNoteOutHeader)
            ' Any exception in this block, including these checks, is caught below and shown as a
            ' message box.
            If deliveryNOHdr Is Nothing Then Throw New Exception("*Nincs kiválasztva egyetlen sor sem!")
            If deliveryNOHdr.IsStorno = True Then Throw New Exception("*A szállítólevél már stornózva lett!")

            For Each delOutRow As DeliveryNoteOutRows In deliveryNOHdr.DeliveryNoteOutRows
                delOutRow.StorageOutRowsInRows.StorageOutRows.QTT_To_DeliveryOut -= delOutRow.QTT
                delOutRow.StorageOutRowsInRows.QTT_To_DeliveryOut -= delOutRow.QTT
                If delOutRow.StorageOutRowsInRows.StorageOutRows.OrderInRows IsNot Nothing Then delOutRow.StorageOutRowsInRows.StorageOutRows.OrderInRows.QTT_DeliveryNoted -= delOutRow.QTT
            Next
            ' Setting both flags is what later blocks BackToEdit and a second cancellation of this
            ' note.
            deliveryNOHdr.IsEditable = False
            deliveryNOHdr.IsStorno = True
            os.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Reopens a finished note for editing. Its rows and quantity counters stay as they are,
    ''' because finalising never changed them. Cancelled notes are refused.
    ''' </summary>
    Private Sub aBackToEdit_DeliveryNoteOut_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aBackToEdit_DeliveryNoteOut.Execute
        Try
            Dim os = CType(View.ObjectSpace, XPObjectSpace)
            Dim delivNoteOut As DeliveryNoteOutHeader = TryCast(View.SelectedObjects(0), DeliveryNoteOutHeader)
            If delivNoteOut Is Nothing Then Throw New Exception("*Nincs kiválasztva egyetlen sor sem!")
            If delivNoteOut.IsStorno = True Then Throw New Exception("*Stornózott szállítólevelet nem lehet újra szerkeszteni!")

            ' Only the flag changes and is committed; the open-note actions appear when the detail
            ' is next activated.
            delivNoteOut.IsEditable = True
            os.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    Private Sub aCreate_DeliveryNoteOutFromStorageORIR_Cancel(sender As Object, e As EventArgs) Handles aCreate_DeliveryNoteOutFromStorageORIR.Cancel

    End Sub
    ''' <summary>
    ''' The popup object lives in a new object space of its own; Execute copies each choice into the
    ''' view's object space by Oid. Defaults come from the first selected row. The type is
    ''' preselected only when exactly one type exists. Shipment and quality come from the order
    ''' header, or else from the storage out's customer when it has one. The transport address is set
    ''' only when the order's customer has Address2. A transfer line has no order row (and its storage
    ''' out no customer), so what is not set here is picked in the popup.
    ''' </summary>
    Private Sub aCreate_DeliveryNoteOutFromStorageORIR_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aCreate_DeliveryNoteOutFromStorageORIR.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        ' Defaults come only from the first selected line. The other selected lines are processed
        ' in Execute without affecting these defaults.
        Dim selSTOrows As StorageOutRowsInRows = os.GetObjectByKey(Of StorageOutRowsInRows)(CType(View.SelectedObjects(0), StorageOutRowsInRows).Oid)
        Dim dnOutVie As DeliveryNoteOutfromStorageOutrowsInRowsPopup = os.CreateObject(Of DeliveryNoteOutfromStorageOutrowsInRowsPopup)()
        ' An XPCollection with no criteria loads every DeliveryNoteOutType, so Count tells whether
        ' a single type exists.
        Dim collDNotypes As XPCollection(Of DeliveryNoteOutType) = New XPCollection(Of DeliveryNoteOutType)(os.Session)
        If collDNotypes.Count = 1 Then
            dnOutVie.DeliveryNoteOutType = os.GetObject(collDNotypes.Object(0))
        End If
        ' Both customer references are taken from the storage out header. They belong to this
        ' popup's object space because selSTOrows was read from it.
        dnOutVie.CustomersFrom = selSTOrows.StorageOutRows.StorageOutHeader.CustomersFrom
        dnOutVie.Customers = selSTOrows.StorageOutRows.StorageOutHeader.Customers
        If Not selSTOrows.StorageOutRows.OrderInRows Is Nothing AndAlso Not selSTOrows.StorageOutRows.OrderInRows.OrderInHeader.ShipmentOption Is Nothing Then
            dnOutVie.ShipmentOption = os.GetObject(selSTOrows.StorageOutRows.OrderInRows.OrderInHeader.ShipmentOption)
        ElseIf Not selSTOrows.StorageOutRows.StorageOutHeader.Customers Is Nothing Then
            dnOutVie.ShipmentOption = os.GetObject(selSTOrows.StorageOutRows.StorageOutHeader.Customers.ShipmentOption)
        End If

        If Not selSTOrows.StorageOutRows.OrderInRows Is Nothing AndAlso Not selSTOrows.StorageOutRows.OrderInRows.OrderInHeader.QualityOption Is Nothing Then
            dnOutVie.QualityOption = os.GetObject(selSTOrows.StorageOutRows.OrderInRows.OrderInHeader.QualityOption)
        ElseIf Not selSTOrows.StorageOutRows.StorageOutHeader.Customers Is Nothing Then
            dnOutVie.QualityOption = os.GetObject(selSTOrows.StorageOutRows.StorageOutHeader.Customers.QualityOption)
        End If
        ' The order header's Customers must be set when the line has an order row, because
        ' Address2 is read from it without a check.
        If Not selSTOrows.StorageOutRows.OrderInRows Is Nothing AndAlso Not selSTOrows.StorageOutRows.OrderInRows.OrderInHeader.Customers.Address2 Is Nothing Then
            dnOutVie.TransportAddress = os.GetObject(selSTOrows.StorageOutRows.OrderInRows.OrderInHeader.Customers.Address2)
        End If

        ' The popup view is built on the new object space. The view's own object space is not
        ' changed until Execute copies the choices across.
        e.View = Application.CreateDetailView(os, "DeliveryNoteOutfromStorageOutrowsInRowsPopup_DetailView", False, dnOutVie)
    End Sub
    ''' <summary>
    ''' Builds one new note from all selected storage lines and fills its header from the popup
    ''' choices.
    ''' </summary>
    Private Sub aCreate_DeliveryNoteOutFromStorageORIR_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aCreate_DeliveryNoteOutFromStorageORIR.Execute
        Dim os = TryCast(View.ObjectSpace, XPObjectSpace)

        ' The popup object belongs to the popup's object space, so each reference below is re-read
        ' by Oid into this view's space before it is assigned.
        Dim vie_DNOut As DeliveryNoteOutfromStorageOutrowsInRowsPopup = TryCast(e.PopupWindow.View.SelectedObjects(0), DeliveryNoteOutfromStorageOutrowsInRowsPopup)
        Dim spolS_ATD_HIV As StorageOutRowsInRows
        Dim wrk_ATD_HIV As StorageOutRowsInRows

        Try
            ' Each of these seven references must be filled in the popup. An empty one throws when
            ' its Oid is read, the catch shows the message, and nothing is created.
            Dim wrk_DeliveryNoteOutType As DeliveryNoteOutType = os.GetObjectByKey(Of DeliveryNoteOutType)(vie_DNOut.DeliveryNoteOutType.Oid)
            Dim wrk_Customers As Customers = os.GetObjectByKey(Of Customers)(vie_DNOut.Customers.Oid)
            Dim wrk_CustomersFrom As CustomersFrom = os.GetObjectByKey(Of CustomersFrom)(vie_DNOut.CustomersFrom.Oid)
            Dim wrk_ShipmentOption As ShipmentOption = os.GetObjectByKey(Of ShipmentOption)(vie_DNOut.ShipmentOption.Oid)
            Dim wrk_QualityOption As QualityOption = os.GetObjectByKey(Of QualityOption)(vie_DNOut.QualityOption.Oid)
            Dim wrk_CurrencyName As CurrencyName = os.GetObjectByKey(Of CurrencyName)(vie_DNOut.CurrencyName.Oid)
            Dim wrk_Transportaddress As Address = os.GetObjectByKey(Of Address)(vie_DNOut.TransportAddress.Oid)
            Dim wrk_description As String = vie_DNOut.Note
            spolS_ATD_HIV = Nothing
            wrk_ATD_HIV = Nothing

            Dim wrk_DeliveryNOHEAD As New DeliveryNoteOutHeader(os.Session)
            wrk_DeliveryNOHEAD.DeliveryNoteOutType = wrk_DeliveryNoteOutType
            wrk_DeliveryNOHEAD.Customers = wrk_Customers
            wrk_DeliveryNOHEAD.CustomersFrom = wrk_CustomersFrom
            wrk_DeliveryNOHEAD.ShipmentOption = wrk_ShipmentOption
            wrk_DeliveryNOHEAD.QualityOption = wrk_QualityOption
            wrk_DeliveryNOHEAD.CurrencyName = wrk_CurrencyName
            wrk_DeliveryNOHEAD.TransportAddress = wrk_Transportaddress
            wrk_DeliveryNOHEAD.Note = wrk_description
            ' Notes created here start as finished (IsEditable False). Editing them needs
            ' BackToEdit.
            wrk_DeliveryNOHEAD.IsEditable = False
            wrk_DeliveryNOHEAD.DateCreated = GeneralFunction.GetSQLTime(os.Session)
            wrk_DeliveryNOHEAD.DateExecution = GeneralFunction.GetSQLTime(os.Session)

            Dim wrk_DeliveryNORow As DeliveryNoteOutRows = Nothing
            ' Each selected line is handled on its own, and lines that fail the quantity check are
            ' skipped without a message.
            For Each STOrwiRows As StorageOutRowsInRows In View.SelectedObjects
                wrk_ATD_HIV = os.GetObjectByKey(Of StorageOutRowsInRows)(STOrwiRows.Oid)
                ' The line's QTT_Will is the quantity to deliver now. It must be positive and fit
                ' in what is left: QTT 10 with 6 already on notes accepts 4, while 5 is skipped.
                If STOrwiRows.QTT_Will > 0 And STOrwiRows.QTT_Will <= (STOrwiRows.QTT - STOrwiRows.QTT_To_DeliveryOut) Then

                    wrk_DeliveryNORow = New DeliveryNoteOutRows(os.Session)
                    ' Only the OrderIn list updates the order row's QTT_DeliveryNoted. On the
                    ' Transfer list the order row is not read.
                    If View.Id = "StorageOutRowsInRows_ListView_DeliveryNote_OrderIn" Then
                        wrk_ATD_HIV.StorageOutRows.OrderInRows.QTT_DeliveryNoted += STOrwiRows.QTT_Will
                    End If

                    wrk_DeliveryNORow.DeliveryNoteOutHeader = wrk_DeliveryNOHEAD
                    wrk_DeliveryNORow.StorageOutRowsInRows = wrk_ATD_HIV
                    wrk_DeliveryNORow.QTT = STOrwiRows.QTT_Will
                    ' The row number is the header's row count, the same numbering rule as
                    ' aTotable.
                    wrk_DeliveryNORow.RowIndex = wrk_DeliveryNOHEAD.DeliveryNoteOutRows.Count
                    wrk_ATD_HIV.QTT_To_DeliveryOut += STOrwiRows.QTT_Will
                    wrk_ATD_HIV.StorageOutRows.QTT_To_DeliveryOut += STOrwiRows.QTT_Will
                    ' QTT_Will is set back to zero so the same quantity cannot be taken onto a
                    ' second note.
                    STOrwiRows.QTT_Will = 0
                End If
            Next
            ' When no line qualified, the empty header is deleted and the exception reports it.
            ' Because nothing was committed, the data stays unchanged.
            If wrk_DeliveryNOHEAD.DeliveryNoteOutRows.Count = 0 Then
                os.Delete(wrk_DeliveryNOHEAD)
                Throw New Exception("*Nincs egy olyan sor sem, amin lenne legalább 1db kiszállítandó mennyiség!" &
                                    vbCrLf & vbCrLf & "Üres szállítólevél nem hozható létre!")
            End If
            ' The header and every row are committed together. The preview and the refresh follow
            ' only when the chosen type has a report.
            os.CommitChanges()
            If Not wrk_DeliveryNoteOutType.ReportData Is Nothing Then
                ' The report is looked up by Oid with the in-transaction flag set, so the search
                ' also covers objects of this object space that are not yet saved.
                Dim obrDeliv As ReportData = os.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", wrk_DeliveryNoteOutType.ReportData.Oid), True)
                If Not obrDeliv Is Nothing Then
                    Frame.GetController(Of ReportServiceController).ShowPreview(obrDeliv, CriteriaOperator.Parse("DeliveryNoteOutHeader.DocumentNumber =?", wrk_DeliveryNOHEAD.DocumentNumber), True)
                End If
                If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
                    Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
                End If
            End If

        Catch ex As Exception
            ' Errors become an OK-only message box titled by the literal string; they are not
            ' rethrown, so the popup closes.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Hiba!")
        End Try
    End Sub
    Private Sub aCreate_InvoiceFromStorageORIR_Cancel(sender As Object, e As EventArgs) Handles aCreate_InvoiceFromStorageORIR.Cancel

    End Sub
    ''' <summary>
    ''' Builds the invoice dialog from the first selected delivery row. That row's storage line must
    ''' have an order row with an order header, because the customer data is read from it without
    ''' checks.
    ''' </summary>
    Private Sub aCreate_InvoiceFromStorageORIR_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aCreate_InvoiceFromStorageORIR.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim selDeliveryNRows As DeliveryNoteOutRows = CType(View.SelectedObjects(0), DeliveryNoteOutRows)

        Dim invoPO As ORI_Invoice_Popup = os.CreateObject(Of ORI_Invoice_Popup)()
        ' Only invoice types whose CustomersFrom matches the order's and whose InvoiceTypeBase is
        ' 2 are offered, and a type is preselected only when exactly one matches.
        Dim col_InvoiceTypes As XPCollection(Of InvoiceType) = New XPCollection(Of InvoiceType)(os.Session, CriteriaOperator.Parse("CustomersFrom=? AND InvoiceTypeBase=2", os.GetObject(selDeliveryNRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.OrderInHeader.CustomersFrom)))
        If col_InvoiceTypes.Count = 1 Then
            invoPO.InvoiceType = os.GetObject(col_InvoiceTypes(0))
        End If
        invoPO.CustomersFrom = os.GetObject(selDeliveryNRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.OrderInHeader.CustomersFrom)
        invoPO.Customers = os.GetObject(selDeliveryNRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.OrderInHeader.Customers)
        ' The currency follows the delivery note, while shipment and payment terms come from the
        ' order's customer.
        invoPO.CurrencyName = os.GetObject(selDeliveryNRows.DeliveryNoteOutHeader.CurrencyName)
        invoPO.ShipmentOption = os.GetObject(selDeliveryNRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.OrderInHeader.Customers.ShipmentOption)
        invoPO.PaymentOption = os.GetObject(selDeliveryNRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.OrderInHeader.Customers.PaymentOption)
        invoPO.DateExecution = GeneralFunction.GetSQLTime(os.Session)
        e.View = Application.CreateDetailView(os, "ORI_Invoice_Popup_DetailView", False, invoPO)
    End Sub
    ''' <summary>
    ''' Builds one proforma invoice, with one invoice row for each selected delivery row, all
    ''' committed together.
    ''' </summary>
    Private Sub aCreate_InvoiceFromStorageORIR_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aCreate_InvoiceFromStorageORIR.Execute
        Dim os = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim vie_ORIInvoice As ORI_Invoice_Popup = TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup)

        Try
            ' Every reference in the popup must be filled; an empty one throws on reading Oid
            ' before any invoice object exists.
            Dim wrk_InvoiceType As InvoiceType = os.GetObjectByKey(Of InvoiceType)(vie_ORIInvoice.InvoiceType.Oid)
            Dim wrk_CustomersFrom As CustomersFrom = os.GetObjectByKey(Of CustomersFrom)(vie_ORIInvoice.CustomersFrom.Oid)
            Dim wrk_Customers As Customers = os.GetObjectByKey(Of Customers)(vie_ORIInvoice.Customers.Oid)
            Dim wrk_DateCreated As Date = vie_ORIInvoice.DateCreated
            Dim wrk_DateExecution As Date = vie_ORIInvoice.DateExecution
            Dim wrk_DatePayment As Date = vie_ORIInvoice.DatePayment
            Dim wrk_PaymantOption As PaymentOption = os.GetObjectByKey(Of PaymentOption)(vie_ORIInvoice.PaymentOption.Oid)
            Dim wrk_ShipmentOption As ShipmentOption = os.GetObjectByKey(Of ShipmentOption)(vie_ORIInvoice.ShipmentOption.Oid)
            Dim wrk_CurrencyName As CurrencyName = os.GetObjectByKey(Of CurrencyName)(vie_ORIInvoice.CurrencyName.Oid)
            Dim wrk_BankInformation As BankInformation = os.GetObjectByKey(Of BankInformation)(vie_ORIInvoice.BankInformation.Oid)
            Dim wrk_Description As String = vie_ORIInvoice.Description

            Dim wrk_DeliveryNORow As DeliveryNoteOutRows = Nothing

            Dim wrk_InvoiceHdr As New InvoiceHeader(os.Session)
            wrk_InvoiceHdr.InvoiceType = wrk_InvoiceType
            wrk_InvoiceHdr.CustomersFrom = wrk_CustomersFrom
            wrk_InvoiceHdr.Customers = wrk_Customers
            wrk_InvoiceHdr.DateCreated = wrk_DateCreated
            wrk_InvoiceHdr.DateExecution = wrk_DateExecution
            wrk_InvoiceHdr.DatePayment = wrk_DatePayment
            wrk_InvoiceHdr.PaymentOption = wrk_PaymantOption
            wrk_InvoiceHdr.ShipmentOption = wrk_ShipmentOption
            wrk_InvoiceHdr.CurrencyName = wrk_CurrencyName
            wrk_InvoiceHdr.BankInformation = wrk_BankInformation
            wrk_InvoiceHdr.Description = wrk_Description
            ' The invoice starts as a locked, non-cancelled proforma.
            wrk_InvoiceHdr.IsEditable = False
            wrk_InvoiceHdr.IsProforma = True
            wrk_InvoiceHdr.IsStorno = False
            ' DatePayment from the popup is always recomputed here. For a continuous mode it
            ' equals DateExecution; otherwise PayDay days are added to DateCreated or
            ' DateExecution, so DateExecution of the 10th with PayDay 8 gives the 18th.
            If wrk_InvoiceHdr.PaymentOption.PayMode = ePayMode.InContinuous Then
                wrk_InvoiceHdr.DatePayment = wrk_InvoiceHdr.DateExecution
            Else
                If wrk_InvoiceHdr.PaymentOption.DatePaymentMode = eDatePaymentMode.eDateCreated Then
                    wrk_InvoiceHdr.DatePayment = wrk_InvoiceHdr.DateCreated.AddDays(wrk_InvoiceHdr.PaymentOption.PayDay)
                Else
                    wrk_InvoiceHdr.DatePayment = wrk_InvoiceHdr.DateExecution.AddDays(wrk_InvoiceHdr.PaymentOption.PayDay)
                End If
            End If
            ' The proforma number is drawn only when the invoice type has a proforma number
            ' generator; otherwise it stays unset.
            If Not wrk_InvoiceHdr.InvoiceType.NumberGeneratorProforma Is Nothing Then wrk_InvoiceHdr.DocumentNumberProforma = wrk_InvoiceHdr.InvoiceType.NumberGeneratorProforma.GetNewNumber(wrk_InvoiceHdr.InvoiceType.NumberGeneratorProforma, "", "")

            For Each STOutRows As DeliveryNoteOutRows In View.SelectedObjects
                wrk_DeliveryNORow = os.GetObjectByKey(Of DeliveryNoteOutRows)(STOutRows.Oid)

                Dim wrk_InvoiceROW As New InvoiceRows(os.Session)
                wrk_InvoiceROW.InvoiceHeader = wrk_InvoiceHdr
                ' Every selected delivery row must come from an order row, because prices,
                ' quality, product data and description are copied from that order row.
                wrk_InvoiceROW.OrderInRows = wrk_DeliveryNORow.StorageOutRowsInRows.StorageOutRows.OrderInRows
                wrk_InvoiceROW.InvoiceRowtype = eInvoiceRowType.FromOrder
                wrk_InvoiceROW.DiscountPriceDEV = wrk_DeliveryNORow.StorageOutRowsInRows.StorageOutRows.OrderInRows.DiscountPriceDEV
                wrk_InvoiceROW.DiscountPriceHUF = wrk_DeliveryNORow.StorageOutRowsInRows.StorageOutRows.OrderInRows.DiscountPriceHUF
                wrk_InvoiceROW.ListPriceDEV = wrk_DeliveryNORow.StorageOutRowsInRows.StorageOutRows.OrderInRows.ListPriceDEV
                wrk_InvoiceROW.ListPriceHUF = wrk_DeliveryNORow.StorageOutRowsInRows.StorageOutRows.OrderInRows.ListPriceHUF
                ' The invoiced quantity is the delivery row's QTT_Will, not its delivered QTT,
                ' which lets part of a row be invoiced.
                wrk_InvoiceROW.QTT = wrk_DeliveryNORow.QTT_Will
                wrk_InvoiceROW.QualityOption = wrk_DeliveryNORow.StorageOutRowsInRows.StorageOutRows.OrderInRows.QualityOption
                ' Rows are numbered by the invoice's current row count, in selection order.
                wrk_InvoiceROW.RowIndex = wrk_InvoiceHdr.InvoiceRows.Count

                ' The short name joins the product number and the product's short name with a line
                ' break.
                wrk_InvoiceROW.ShortName = wrk_DeliveryNORow.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.ProductNumber & vbNewLine & wrk_DeliveryNORow.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.ShortName
                wrk_InvoiceROW.Units = wrk_DeliveryNORow.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.Units
                wrk_InvoiceROW.VAT = wrk_DeliveryNORow.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.VAT
                wrk_InvoiceROW.Description = wrk_DeliveryNORow.StorageOutRowsInRows.StorageOutRows.OrderInRows.Description
                wrk_InvoiceROW.CustomsTariffs = wrk_DeliveryNORow.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.CustomsTariff

            Next
            os.CommitChanges()

        Catch ex As Exception
            ' Errors are rethrown as a new plain Exception that carries only the original message.
            Throw New Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Enables the create-note action only for a valid selection. An empty selection returns at
    ''' once and leaves the last state in place.
    ''' </summary>
    Private Sub StorageOutRowsInRows_ListView_DeliveryNote_Transfer_ViewSelectionChanged(sender As Object, e As EventArgs)
        If View.SelectedObjects.Count = 0 Then Return
        Dim enab As Boolean = True
        ' A single line is rejected only when QTT_Will is greater than QTT. For example, QTT 5
        ' with QTT_Will 6 disables the action.
        If View.SelectedObjects.Count = 1 Then
            If TryCast(View.SelectedObjects(0), StorageOutRowsInRows).QTT < TryCast(View.SelectedObjects(0), StorageOutRowsInRows).QTT_Will Then
                enab = False
            End If
        Else
            ' With several lines, every line must share the first line's CustomersFrom and satisfy
            ' the same quantity rule, so one note never mixes CustomersFrom values.
            Dim Cus As CustomersFrom = TryCast(View.SelectedObjects(0), StorageOutRowsInRows).StorageOutRows.StorageOutHeader.CustomersFrom
            ' When the first line has no CustomersFrom, the loop is skipped and the action stays
            ' enabled.
            If Not Cus Is Nothing Then
                For Each oINI As StorageOutRowsInRows In View.SelectedObjects
                    ' The Or evaluates both sides, so each line's own
                    ' StorageOutHeader.CustomersFrom must be set, or reading its Oid throws.
                    If Not oINI.StorageOutRows.StorageOutHeader.CustomersFrom.Oid = Cus.Oid Or oINI.QTT < oINI.QTT_Will Then
                        enab = False
                        Exit For
                    End If
                Next
            End If
        End If
        Frame.GetController(Of DeliveryNoteOutVC).aCreate_DeliveryNoteOutFromStorageORIR.Enabled.SetItemValue("", enab)
    End Sub

    ''' <summary>
    ''' Same rules as the storage line handler, applied to delivery rows and keyed by their note
    ''' header's CustomersFrom, for the invoice popup.
    ''' </summary>
    Private Sub DeliveryNoteOutRows_ListView_Invoice_ViewSelectionChanged(sender As Object, e As EventArgs)
        If View.SelectedObjects.Count = 0 Then Return
        Dim enab As Boolean = True
        If View.SelectedObjects.Count = 1 Then
            If TryCast(View.SelectedObjects(0), DeliveryNoteOutRows).QTT < TryCast(View.SelectedObjects(0), DeliveryNoteOutRows).QTT_Will Then
                enab = False
            End If
        Else
            Dim Cus As CustomersFrom = TryCast(View.SelectedObjects(0), DeliveryNoteOutRows).DeliveryNoteOutHeader.CustomersFrom
            If Not Cus Is Nothing Then
                For Each oINI As DeliveryNoteOutRows In View.SelectedObjects
                    ' The Or evaluates both sides, so each row's own
                    ' DeliveryNoteOutHeader.CustomersFrom must be set, or reading its Oid throws.
                    If Not oINI.DeliveryNoteOutHeader.CustomersFrom.Oid = Cus.Oid Or oINI.QTT < oINI.QTT_Will Then
                        enab = False
                        Exit For
                    End If
                Next
            End If
        End If
        Frame.GetController(Of DeliveryNoteOutVC).aCreate_InvoiceFromStorageORIR.Enabled.SetItemValue("", enab)
    End Sub

    ''' <summary>
    ''' Prints the whole note that the first selected row belongs to, using the note type's report.
    ''' Every failure is shown as a message box instead of being thrown.
    ''' </summary>
    Private Sub aDeliveryNoteOutRowsPrint_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aDeliveryNoteOutRowsPrint.Execute
        Try
            If View.SelectedObjects.Count = 0 Then Throw New Exception("*Nincs kiválasztva egyetlen sor sem!")
            Dim delivNoteHeader As DeliveryNoteOutHeader = TryCast(View.SelectedObjects(0), DeliveryNoteOutRows).DeliveryNoteOutHeader
            If delivNoteHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt a folyamat megszakadt!")

            Dim rd As ReportData = delivNoteHeader.DeliveryNoteOutType.ReportData
            If rd Is Nothing Then
                Throw New Exception("*Nincs beállítva nyomtatvány!")
            Else
                Frame.GetController(Of ReportServiceController).ShowPreview(rd, CriteriaOperator.Parse("DeliveryNoteOutHeader.DocumentNumber =?", delivNoteHeader.DocumentNumber), True)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' For every row of each selected note, Weight and WeightMode are copied from the linked
    ''' incoming delivery row onto the storage-in record. Rows without an incoming delivery row are
    ''' left as they are.
    ''' </summary>
    Private Sub aCheckDeliveryNoteOutWeight_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCheckDeliveryNoteOutWeight.Execute
        Dim os = TryCast(View.ObjectSpace, XPObjectSpace)
        For Each deliveryNote As DeliveryNoteOutHeader In View.SelectedObjects
            For Each row As DeliveryNoteOutRows In deliveryNote.DeliveryNoteOutRows
                If Not row.StorageOutRowsInRows.StorageInRows.DeliveryNoteInRows Is Nothing Then
                    row.StorageOutRowsInRows.StorageInRows.Weight = row.StorageOutRowsInRows.StorageInRows.DeliveryNoteInRows.Weight
                    row.StorageOutRowsInRows.StorageInRows.WeightMode = row.StorageOutRowsInRows.StorageInRows.DeliveryNoteInRows.WeightMode
                    ' Save marks each record as changed; the single CommitChanges after both loops
                    ' writes all of them at once.
                    row.StorageOutRowsInRows.StorageInRows.Save()
                End If
            Next
        Next
        os.CommitChanges()

    End Sub
End Class

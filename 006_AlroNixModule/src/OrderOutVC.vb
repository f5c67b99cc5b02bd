' Controls what users can do with outgoing order headers and their rows, and carries out those
' actions. On activation it switches off all of its own actions, then switches on, per view id,
' the actions that fit that view, and also switches some built-in XAF controllers on or off. On
' deactivation it turns those built-in controllers back on. The action handlers finalize, cancel,
' correct, clone, reorder and print orders, and add or remove rows. Rows are added from the
' header's row_ input fields. In corrigendum views, aBackToRowEdit_OrderOut must run before
' aToTable_OrderOut: it fills those fields and sets _OrderOutRows_Corr, which aToTable_OrderOut
' then uses and clears. Incoming delivery notes are built in two steps. A popup-customize handler
' commits helper objects in its own object space, and the matching Execute handler loads them back
' into the view's object space.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo

Partial Public Class OrderOutVC
    Inherits ViewController

    ''' <summary>
    ''' Order row being corrected, shared between action runs on the same controller.
    ''' aBackToRowEdit_OrderOut sets it, and so does aToTable_OrderOut from the grid selection in
    ''' the corrigendum detail view. aToTable_OrderOut passes it to AddRows and resets it to Nothing
    ''' only after a successful commit.
    ''' </summary>
    Private _OrderOutRows_Corr As OrderOutRows

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Actions built by the designer in InitializeComponent sit in the components container.
        ' Registering that container makes them this controller's actions, so the Handles clauses
        ' and Active switches below act on them.
        Me.RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Every Active.SetItemValue call uses the same key, so each call replaces the previous state
    ''' for that key. All own actions are set to False first, and later blocks for the current
    ''' View.Id turn single ones back on; the last call for a controller wins.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        'Perform various tasks depending on the target View.
        Me.Frame.GetController(Of OrderOutVC).aUp_OrderOut.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderOutVC).aDown_OrderOut.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderOutVC).aFinalizeOrderOut.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderOutVC).aStornoOrderOut.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderOutVC).aToTable_OrderOut.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderOutVC).aToTableD_OrderOut.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderOutVC).aGenerateDeliveryNoteIn_From_OrderOut.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderOutVC).aGenerateDeliveryNoteIn_From_OrderOutForControlListView.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderOutVC).aBackToRowEdit_OrderOut.Active.SetItemValue("", False)

        ' In the nested rows list of a header, the standard delete, link/unlink and new buttons
        ' are hidden, and only the Up/Down reordering actions are offered.
        If View.Id = "OrderOutHeader_OrderOutRows_ListView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)

            Me.Frame.GetController(Of OrderOutVC).aUp_OrderOut.Active.SetItemValue("", True)
            Me.Frame.GetController(Of OrderOutVC).aDown_OrderOut.Active.SetItemValue("", True)
        End If

        ' The editable header list keeps delete and new but loses cloning; OnDeactivated turns
        ' cloning back on for every view.
        If View.Id = "OrderOutHeader_ListView_Editable" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ' In the plain header list, the delivery-note popup can start from a selected header;
        ' cloning and deleting headers are switched off here.
        If View.Id = "OrderOutHeader_ListView" Then
            Me.Frame.GetController(Of OrderOutVC).aGenerateDeliveryNoteIn_From_OrderOut.Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
        End If

        ' The row table view also offers the delivery-note popup; the popup handler then finds the
        ' header through the selected row's OrderOutHeader.
        If View.Id = "OrderOutRows_ListView_Table" Then
            Me.Frame.GetController(Of OrderOutVC).aGenerateDeliveryNoteIn_From_OrderOut.Active.SetItemValue("", True)
        End If

        ' Rows shown inside a corrigendum are read-only through the standard actions; rows change
        ' only through the corrigendum detail view's own actions.
        If View.Id = "OrderOutHeader_OrderOutRows_ListView_Corrigendum" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ' This related-orders list is made fully passive: no delete, link, new, clone, and no
        ' opening of the current object by double-click.
        If View.Id = "OrderOutHeader_OrderInTo_ListView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If

        ' Header detail view. The header flags pick the actions. Editable and not cancelled:
        ' finalize on. Not editable: delete, finalize and both row actions off. Not editable and
        ' not cancelled: cancel (storno) on. Editable and cancelled: only the two row actions stay
        ' on.
        If View.Id = "OrderOutHeader_DetailView" Then
            Me.Frame.GetController(Of OrderOutVC).aToTable_OrderOut.Active.SetItemValue("", True)
            Me.Frame.GetController(Of OrderOutVC).aToTableD_OrderOut.Active.SetItemValue("", True)

            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)

            ' The detail view's current object must be an OrderOutHeader; if it is not, TryCast
            ' yields Nothing and the flag checks below raise NullReferenceException.
            Dim currentHeader As OrderOutHeader = TryCast(View.SelectedObjects(0), OrderOutHeader)

            ' And evaluates both sides, which is harmless here because both are plain flag reads.
            If currentHeader.IsEditable = True And currentHeader.IsStorno = False Then
                Me.Frame.GetController(Of OrderOutVC).aFinalizeOrderOut.Active.SetItemValue("", True)
                Me.Frame.GetController(Of OrderOutVC).aStornoOrderOut.Active.SetItemValue("", False)
            End If

            If currentHeader.IsEditable = False Then
                Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
                Me.Frame.GetController(Of OrderOutVC).aFinalizeOrderOut.Active.SetItemValue("", False)
                Me.Frame.GetController(Of OrderOutVC).aToTable_OrderOut.Active.SetItemValue("", False)
                Me.Frame.GetController(Of OrderOutVC).aToTableD_OrderOut.Active.SetItemValue("", False)
            End If

            ' This block comes after the IsEditable = False block. For a finalized, non-cancelled
            ' header, it ends with storno on and finalize off.
            If currentHeader.IsStorno = False AndAlso currentHeader.IsEditable = False Then
                Me.Frame.GetController(Of OrderOutVC).aStornoOrderOut.Active.SetItemValue("", True)
                Me.Frame.GetController(Of OrderOutVC).aFinalizeOrderOut.Active.SetItemValue("", False)
            End If
        End If

        ' The corrigendum detail view enables adding, removing, back-to-edit and finalize without
        ' looking at the header flags, because the corrigendum header is new and still being
        ' filled.
        If View.Id = "OrderOutHeader_DetailView_Corrigendum" Then
            Me.Frame.GetController(Of OrderOutVC).aToTable_OrderOut.Active.SetItemValue("", True)
            Me.Frame.GetController(Of OrderOutVC).aToTableD_OrderOut.Active.SetItemValue("", True)
            Me.Frame.GetController(Of OrderOutVC).aBackToRowEdit_OrderOut.Active.SetItemValue("", True)
            Me.Frame.GetController(Of OrderOutVC).aFinalizeOrderOut.Active.SetItemValue("", True)
        End If

        ' Makes the list show soft-deleted records. The path is ListView, then CollectionSource,
        ' then ProxyCollection, then the underlying XPCollection. SelectDeleted is set on that
        ' XPCollection. Each cast and null check stops quietly if the collection has a different
        ' shape, and the list then shows only live records.
        If View.Id = "OrderOutHeader_ListView_Deleted" Then
            Dim lv As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
            If lv IsNot Nothing Then
                If lv.CollectionSource IsNot Nothing Then
                    If lv.CollectionSource.Collection IsNot Nothing Then
                        Dim pc As ProxyCollection = TryCast(lv.CollectionSource.Collection, ProxyCollection)
                        If pc IsNot Nothing Then
                            If pc.OriginalCollection IsNot Nothing Then
                                Dim pcXPCollection As DevExpress.Xpo.XPCollection = TryCast(pc.OriginalCollection, DevExpress.Xpo.XPCollection)
                                If pcXPCollection IsNot Nothing Then
                                    pcXPCollection.SelectDeleted = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' The control list of rows gets its own delivery-note popup action, separate from the one
        ' used in the header and table views.
        If View.Id = "OrderOutRows_ListView_Control" Then
            Me.Frame.GetController(Of OrderOutVC).aGenerateDeliveryNoteIn_From_OrderOutForControlListView.Active.SetItemValue("", True)
        End If
    End Sub

    ''' <summary>
    ''' Restores the built-in controllers that OnActivated switched off for the same view ids. Own
    ''' actions need no full reset here, because OnActivated switches them all off first on the next
    ''' activation.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Cloning is turned back on unconditionally, whatever view was active, which covers every
        ' view where activation turned it off.
        Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)

        If View.Id = "OrderOutHeader_DetailView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If

        ' Up/Down are not reset here; the reset at the top of OnActivated covers them on the next
        ' activation.
        If View.Id = "OrderOutHeader_OrderOutRows_ListView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)

        End If

        ' Turns the delivery-note popup back off and restores clone and delete for the header
        ' list.
        If View.Id = "OrderOutHeader_ListView" Then
            Me.Frame.GetController(Of OrderOutVC).aGenerateDeliveryNoteIn_From_OrderOut.Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
        End If

        ' Two blocks test the same view id. The first switches the corrigendum row actions off;
        ' the second restores the built-in list controllers.
        If View.Id = "OrderOutHeader_OrderOutRows_ListView_Corrigendum" Then
            Me.Frame.GetController(Of OrderOutVC).aToTable_OrderOut.Active.SetItemValue("", False)
            Me.Frame.GetController(Of OrderOutVC).aToTableD_OrderOut.Active.SetItemValue("", False)
            Me.Frame.GetController(Of OrderOutVC).aBackToRowEdit_OrderOut.Active.SetItemValue("", False)
            Me.Frame.GetController(Of OrderOutVC).aFinalizeOrderOut.Active.SetItemValue("", False)
        End If
        If View.Id = "OrderOutHeader_OrderOutRows_ListView_Corrigendum" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If

        If View.Id = "OrderOutHeader_ListView_Editable" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If

        ' Restores the five controllers that were disabled for the related-orders list, including
        ' opening by double-click.
        If View.Id = "OrderOutHeader_OrderInTo_ListView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If
    End Sub

    ''' <summary>
    ''' Removes the rows selected in the nested grid. Each selected row calls RemoveRows with the
    ''' header, and the header is then saved. Nothing is committed here: the changes stay pending in
    ''' the view's object space until the user saves.
    ''' </summary>
    Private Sub aToTableD_OrderOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTableD_OrderOut.Execute
        Dim currentHeader As OrderOutHeader = TryCast(View.SelectedObjects(0), OrderOutHeader)

        Dim GridPropertyEditor As DevExpress.ExpressApp.Editors.ListPropertyEditor
        GridPropertyEditor = CType(CType(Me.View, DevExpress.ExpressApp.DetailView).FindItem("OrderOutRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor)

        Dim selectedRow As OrderOutRows
        ' The view must be a DetailView with a view item "OrderOutRows" that is a
        ' ListPropertyEditor; otherwise a CType above fails. Each selected object is implicitly
        ' cast to OrderOutRows by the typed loop variable.
        For Each selectedRow In GridPropertyEditor.ListView.SelectedObjects
            selectedRow.RemoveRows(currentHeader)
        Next
        currentHeader.Save()
        ' Refresh redraws the detail view so the removed rows disappear from the grid.
        Me.View.Refresh()
    End Sub

    ''' <summary>
    ''' Adds one row to the header from the values typed into the header's row_ fields, then
    ''' commits. In the corrigendum detail view, a row to correct must be known first. It comes from
    ''' the grid selection or from an earlier aBackToRowEdit_OrderOut.
    ''' </summary>
    Private Sub aToTable_OrderOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTable_OrderOut.Execute
        Dim osp As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim Header As OrderOutHeader = e.SelectedObjects(0)

        ' The new row is created in the view's own object space before any check, so the refusal
        ' path below must delete it again.
        Dim Rows As OrderOutRows = osp.CreateObject(Of OrderOutRows)()
        Dim GridPropertyEditor As DevExpress.ExpressApp.Editors.ViewItem
        ' The grid is looked up by the item id "@OrderOutHeader.OrderOutRows". The result is typed
        ' as a ViewItem, so its type is tested before the ListPropertyEditor cast.
        GridPropertyEditor = CType(Me.View, DevExpress.ExpressApp.DetailView).FindItem("@OrderOutHeader.OrderOutRows")


        If View.Id = "OrderOutHeader_DetailView_Corrigendum" Then
            If GridPropertyEditor IsNot Nothing Then
                If TypeOf GridPropertyEditor Is DevExpress.ExpressApp.Editors.ListPropertyEditor Then
                    If CType(GridPropertyEditor, DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView.SelectedObjects.Count > 0 Then
                        ' The grid's first selected row replaces any row remembered by
                        ' aBackToRowEdit_OrderOut. With no grid selection, the earlier remembered
                        ' row is kept.
                        _OrderOutRows_Corr = CType(CType(GridPropertyEditor, DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView.SelectedObjects(0), OrderOutRows)
                    End If
                End If
            End If
            ' In the corrigendum view, no row can be added without a row to correct. Exit Sub
            ' stops AddRows from running if control comes back from
            ' GeneralFunction.ThrowNewException.
            If _OrderOutRows_Corr Is Nothing Then
                GeneralFunction.ThrowNewException("Nincs kiválasztva a helyesbítendő sor !")
                Exit Sub
            End If
        End If

        ' AddRows receives the header, which holds the row_ input values, and the row to correct,
        ' which is Nothing outside the corrigendum flow.
        Rows.AddRows(Header, _OrderOutRows_Corr)

        ' The quantity check runs after AddRows. It refuses only when aax is Nothing and row_QTT
        ' is zero or negative. Rows with aax set pass with any quantity. A refused row is deleted
        ' again, so it does not stay in the object space and fail the next add's commit.
        If Rows.OrderOutRows Is Nothing And Header.row_QTT <= 0 Then
            osp.Delete(Rows)
            GeneralFunction.ThrowNewException("A mennyiség értéke nem lehet nulla!")
        Else
            ' Puts keyboard focus on the product editor so the next row can be typed at once. The
            ' call is late-bound on Object, so it only works when the editor's control has a Focus
            ' method.
            Dim ViewItem As DevExpress.ExpressApp.Editors.ViewItem
            ViewItem = CType(Me.View, DevExpress.ExpressApp.DetailView).FindItem("row_Products")
            If ViewItem IsNot Nothing Then
                Dim obj As Object = ViewItem.Control
                Call obj.Focus()
            End If

            ' The commit stores the new row together with any other pending changes in this object
            ' space, including the header.
            osp.CommitChanges()
            ' The input fields are cleared after the commit. The header is therefore left with
            ' uncommitted changes again, and the next add or save stores the cleared values.
            _OrderOutRows_Corr = Nothing
            Header.row_DiscountPercent = 0
            Header.row_ListPriceDEV = 0
            Header.row_ListPriceHUF = 0
            Header.row_Products = Nothing
            Header.row_QTT = 0
        End If
        Me.View.Refresh()
    End Sub

    ''' <summary>
    ''' Moves the selected row one place down by swapping RowIndex with the row that has the next
    ''' index. If the selected row is not numbered yet (RowIndex 0), the rows are first renumbered
    ''' 1..n and nothing is swapped on this click. Errors are shown in a message box rather than
    ''' thrown.
    ''' </summary>
    Private Sub aDown_OrderOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aDown_OrderOut.Execute
        Try
            Dim osp As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            Dim rOut As OrderOutRows = TryCast(View.SelectedObjects(0), OrderOutRows)
            If rOut Is Nothing Then
                Throw New Exception("*Nem lett kiválasztva egyetlen sor sem!")
            End If
            Dim hOut As OrderOutHeader = rOut.OrderOutHeader
            If hOut Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            ' Two numbering cases. If all rows are 0, they are numbered in the collection's
            ' current order. If some are numbered, the collection is first sorted by RowIndex, so
            ' unnumbered rows (0) come first. For example, indexes 2, 0, 5 become 0, 2, 5 after
            ' sorting and are renumbered 1, 2, 3.
            If rOut.RowIndex = 0 Then
                Dim allUnnumbered As Boolean = True
                For Each orderRow As OrderOutRows In hOut.OrderOutRows
                    If orderRow.RowIndex <> 0 Then allUnnumbered = False : Exit For
                Next
                If allUnnumbered = True Then
                    Dim ix As Long = 1
                    For Each orderRow As OrderOutRows In hOut.OrderOutRows
                        orderRow.RowIndex = ix
                        ix += 1
                    Next
                Else
                    ' The sort added to the header's row collection stays on that collection
                    ' object, so later enumerations of hOut.OrderOutRows also follow RowIndex
                    ' order.
                    hOut.OrderOutRows.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                    Dim ix As Long = 1
                    For Each orderRow As OrderOutRows In hOut.OrderOutRows
                        orderRow.RowIndex = ix
                        ix += 1
                    Next
                End If
            Else
                ' The last place is taken to be the row count. With rows 1..3, a selected row with
                ' index 3 is refused, while index 2 looks up index 3 and swaps them to 3 and 2.
                If rOut.RowIndex <> hOut.OrderOutRows.Count Then
                    ' The neighbour is found by header and index in the object space. With gaps in
                    ' the numbering, for example 1, 3, 4 with index 1 selected, no row has index
                    ' 2, nothing moves, and the commit stores nothing new.
                    Dim nextRow As OrderOutRows = osp.FindObject(Of OrderOutRows)(CriteriaOperator.Parse("OrderOutHeader=? AND RowIndex=?", hOut, rOut.RowIndex + 1))
                    If nextRow IsNot Nothing Then rOut.RowIndex += 1 : nextRow.RowIndex -= 1
                Else
                    ' Messages starting with "*" are the ones this controller raises itself; the
                    ' catch below shows them just like any other exception text.
                    Throw New Exception("*A kiválasztott sor a legutolsó helyen van!")
                End If
            End If
            ' The commit is inside the Try, so a failed commit is also shown in the message box
            ' instead of leaving the handler.
            osp.CommitChanges()
        Catch ex As Exception
            ' The caption comes from the localization node "Exceptions\AlroNixExceptions" with the
            ' key "MsgBoxCheckItAgain"; String.Format with no arguments passes it through.
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of the Down action. The boundary is index 1, and the swap is with the row at RowIndex
    ''' - 1. For example, with rows 1..3, selecting 3 swaps it with 2.
    ''' </summary>
    Private Sub aUp_OrderOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aUp_OrderOut.Execute
        Try
            Dim osp As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            Dim rOut As OrderOutRows = TryCast(View.SelectedObjects(0), OrderOutRows)
            If rOut Is Nothing Then
                Throw New Exception("*Nem lett kiválasztva egyetlen sor sem!")
            End If
            Dim hOut As OrderOutHeader = rOut.OrderOutHeader
            If hOut Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            If rOut.RowIndex = 0 Then
                Dim allUnnumbered As Boolean = True
                For Each orderRow As OrderOutRows In hOut.OrderOutRows
                    If orderRow.RowIndex <> 0 Then allUnnumbered = False : Exit For
                Next
                If allUnnumbered = True Then
                    Dim ix As Long = 1
                    For Each orderRow As OrderOutRows In hOut.OrderOutRows
                        orderRow.RowIndex = ix
                        ix += 1
                    Next
                Else
                    hOut.OrderOutRows.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                    Dim ix As Long = 1
                    For Each orderRow As OrderOutRows In hOut.OrderOutRows
                        orderRow.RowIndex = ix
                        ix += 1
                    Next
                End If
            Else
                ' Index 1 is treated as first. A row with a larger index whose predecessor index
                ' is missing, for example 3 when 2 does not exist, stays where it is.
                If rOut.RowIndex <> 1 Then
                    Dim previousRow As OrderOutRows = osp.FindObject(Of OrderOutRows)(CriteriaOperator.Parse("OrderOutHeader=? AND RowIndex=?", hOut, rOut.RowIndex - 1))
                    If previousRow IsNot Nothing Then rOut.RowIndex -= 1 : previousRow.RowIndex += 1
                Else
                    Throw New Exception("*A kiválasztott sor a legelső helyen van!")
                End If
            End If
            osp.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Finalizes the header. It locks it against editing, gives it a document number if it has
    ''' none, recomputes the net total in the header's currency, commits, and closes the view. When
    ''' the view opens again, OnActivated sees IsEditable = False and offers storno instead of
    ''' finalize.
    ''' </summary>
    Private Sub aFinalizeOrderOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFinalizeOrderOut.Execute
        Dim osp As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim currentHeader As OrderOutHeader = TryCast(View.SelectedObjects(0), OrderOutHeader)
        currentHeader.IsEditable = False

        ' In VB, comparing with "" through = also matches Nothing, so a header with no number at
        ' all gets one too. The header's CustomersOrderDocuments must then have a NumberGenerator.
        If currentHeader.DocumentNumber = "" Then
            currentHeader.DocumentNumber = currentHeader.CustomersOrderDocuments.NumberGenerator.GetNewNumber(currentHeader.CustomersOrderDocuments.NumberGenerator, "", "")
        End If

        ' CurrencyName must be set, because its ShortName picks the branch. HUF totals use
        ' ListPriceHUF, and every other currency uses ListPriceDEV. Only the total of the chosen
        ' currency is reset and rebuilt; the other total keeps its stored value.
        If currentHeader.CurrencyName.ShortName = "HUF" Then
            currentHeader.TotalNettoHUF = 0
            For Each orderRow As OrderOutRows In currentHeader.OrderOutRows
                Dim rowNetto As Double = 0
                rowNetto = orderRow.ListPriceHUF * orderRow.QTT
                ' A row's net is list price times quantity, minus the discount percentage when
                ' that is above 0; zero or negative discounts leave the row at full price. For
                ' example, with ListPriceHUF 1000, QTT 3 and DiscountPercent 10, the row net is
                ' 3000 - 300 = 2700.
                If orderRow.DiscountPercent > 0 Then
                    rowNetto = rowNetto - (rowNetto) * (orderRow.DiscountPercent / 100)
                End If
                currentHeader.TotalNettoHUF = currentHeader.TotalNettoHUF + rowNetto
            Next
        Else
            currentHeader.TotalNettoDEV = 0
            For Each orderRow As OrderOutRows In currentHeader.OrderOutRows
                Dim rowNetto As Double = 0
                rowNetto = orderRow.ListPriceDEV * orderRow.QTT
                If orderRow.DiscountPercent > 0 Then
                    rowNetto = rowNetto - (rowNetto) * (orderRow.DiscountPercent / 100)
                End If
                currentHeader.TotalNettoDEV = currentHeader.TotalNettoDEV + rowNetto
            Next
        End If

        ' Save marks the header for storing in its session; CommitChanges then writes it and every
        ' other pending change in the view's object space.
        currentHeader.Save()
        osp.CommitChanges()
        Me.View.Refresh()
        ' The view closes right after the commit, so the finalized header is not left open for
        ' editing.
        Me.View.Close()
    End Sub

    ''' <summary>
    ''' Marks the header as cancelled (storno) and commits at once. No totals or rows are changed.
    ''' </summary>
    Private Sub aStornoOrderOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aStornoOrderOut.Execute
        Dim osp As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim currentHeader As OrderOutHeader = TryCast(View.SelectedObjects(0), OrderOutHeader)
        currentHeader.IsStorno = True
        osp.CommitChanges()
        Me.View.Refresh()
    End Sub

    ''' <summary>
    ''' Creates a correction (corrigendum) header in a fresh object space. It is linked to the
    ''' source header through OrderOutHeader and copies the customer references. It is opened in the
    ''' corrigendum detail view, where activation enables the row editing actions. Nothing is
    ''' committed here; the new header is stored only if it is saved from that view.
    ''' </summary>
    Private Sub aCorrOrderOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCorrOrderOut.Execute
        Dim osp As DevExpress.ExpressApp.Xpo.XPObjectSpace
        osp = Application.CreateObjectSpace

        Dim oHead As OrderOutHeader

        Dim sourceHeader As OrderOutHeader = TryCast(View.SelectedObjects(0), OrderOutHeader)
        If sourceHeader IsNot Nothing Then
            oHead = osp.CreateObject(Of OrderOutHeader)()
            ' Every reference is brought into the new object space with GetObject, because objects
            ' from the view's space cannot be assigned to an object in another space.
            oHead.OrderOutHeader = osp.GetObject(Of OrderOutHeader)(sourceHeader)

            oHead.CustomersFrom = osp.GetObject(Of CustomersFrom)(sourceHeader.CustomersFrom)
            oHead.CustomersOrder = osp.GetObject(Of CustomersOrder)(sourceHeader.CustomersOrder)
            oHead.CustomersOrderDocuments = osp.GetObject(Of CustomersOrderDocuments)(sourceHeader.CustomersOrderDocuments)
            oHead.Contacts = osp.GetObject(Of Contacts)(sourceHeader.Contacts)

            ' Numbering rule. A first correction appends "->1" to the source number. Correcting a
            ' correction raises the number after "->" by one. This relies on the suffix after the
            ' first "->" being a whole number; if it is not, Convert.ToInt32 throws.
            If sourceHeader.OrderOutHeader IsNot Nothing Then
                Dim idx As Integer
                ' InStr is 1-based and finds the "-" of the first "->". For "ABC->1", InStr gives
                ' 4, and Remove(0, 5) drops "ABC->", leaving "1".
                idx = Convert.ToInt32(sourceHeader.DocumentNumber.Remove(0, InStr(sourceHeader.DocumentNumber, "->") + 1))
                ' Remove(4, 6 - 4) drops the ">1" at 0-based index 4, leaving "ABC-". Appending
                ' ">" and idx + 1 gives "ABC->2".
                oHead.DocumentNumber = sourceHeader.DocumentNumber.Remove(InStr(sourceHeader.DocumentNumber, "->"), sourceHeader.DocumentNumber.Length - InStr(sourceHeader.DocumentNumber, "->")) & ">" & CStr(idx + 1)
            Else
                oHead.DocumentNumber = sourceHeader.DocumentNumber & "->1"
            End If

            ' Showing the view through ShowViewParameters lets the action open it. The view id
            ' must match "OrderOutHeader_DetailView_Corrigendum" for OnActivated to enable the
            ' corrigendum actions.
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(osp, "OrderOutHeader_DetailView_Corrigendum", True, oHead)
        End If
    End Sub

    ''' <summary>
    ''' Previews the document form stored on the first selected header's CustomersOrderDocuments,
    ''' filtered to that header. Only the first selected header is printed, even when several are
    ''' selected.
    ''' </summary>
    Private Sub aOrderOutPrint_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aOrderOutPrint.Execute
        If e.SelectedObjects.Count > 0 Then
            Dim selectedHeader As OrderOutHeader = TryCast(e.SelectedObjects(0), OrderOutHeader)
            If selectedHeader IsNot Nothing Then
                Dim CustomersOrderDocumentsReportData As DevExpress.Persistent.BaseImpl.ReportData = selectedHeader.CustomersOrderDocuments.ReportData
                ' Inside this block, selectedHeader is already known to be non-null, so the branch
                ' depends on whether report data exists; without it, the user is told the form is
                ' missing.
                If CustomersOrderDocumentsReportData IsNot Nothing Or selectedHeader Is Nothing Then
                    Dim crit As New DevExpress.Data.Filtering.InOperator("OrderOutHeader", e.SelectedObjects)
                    ' The criteria limits the report to records whose OrderOutHeader is the
                    ' selected header; the last argument asks the report service to filter by that
                    ' criteria.
                    Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController).ShowPreview(CustomersOrderDocumentsReportData, CriteriaOperator.Parse("OrderOutHeader=?", selectedHeader), True)
                Else
                    GeneralFunction.ThrowNewException("Nincs meg a nyomtatvány!")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' First step of generating an incoming delivery note. In a fresh object space, it builds a
    ''' helper header with one helper row for each order row that still has undelivered quantity,
    ''' commits them, and shows them as the popup. Any error is shown in a message box.
    ''' </summary>
    Private Sub aGenerateDeliveryNoteIn_From_OrderOut_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aGenerateDeliveryNoteIn_From_OrderOut.CustomizePopupWindowParams
        Try
            Dim osp As DevExpress.ExpressApp.Xpo.XPObjectSpace
            osp = Application.CreateObjectSpace
            Dim OrderOutHeaderLoc As OrderOutHeader = osp.GetObject(Of OrderOutHeader)(TryCast(View.SelectedObjects(0), OrderOutHeader))
            ' The fallback covers row views such as "OrderOutRows_ListView_Table", where the
            ' selected object is an order row and the header is reached through it.
            If OrderOutHeaderLoc Is Nothing Then OrderOutHeaderLoc = osp.GetObject(Of OrderOutHeader)(TryCast(View.SelectedObjects(0), OrderOutRows).OrderOutHeader)
            If OrderOutHeaderLoc Is Nothing Then
                Throw New Exception("*Nem lehet azonosítani a kimenő megrendelés fejlécet!")
            End If
            Dim DeliveryNoteInFromOrderOutRowsHeaderLoc As New DeliveryNoteInFromOrderOutRowsHeader(osp.Session)
            Dim QTT_SumLoc As Double = 0

            DeliveryNoteInFromOrderOutRowsHeaderLoc.OrderOutHeader = OrderOutHeaderLoc
            DeliveryNoteInFromOrderOutRowsHeaderLoc.DateCreated = GeneralFunction.GetSQLTime(osp.Session)
            ' Sums the quantities already on incoming delivery note rows, grouped by order row,
            ' for the rows of this header. The query is deferred, so it runs again each time the
            ' inner loop below enumerates it.
            Dim Res = From _DNIR In New XPQuery(Of DeliveryNoteInRows)(osp.Session) _
                      Where _DNIR.OrderOutRows.OrderOutHeader Is OrderOutHeaderLoc _
                      Group By _DNIR.OrderOutRows Into g = Group _
                      Select OrderOutRows, QTT_Sum = g.Sum(Function(inv) inv.QTT)

            ' For each order row, the matching group is found by Oid; with no delivery rows yet,
            ' the delivered sum stays 0.
            For Each OrderOutRowsLoc As OrderOutRows In OrderOutHeaderLoc.OrderOutRows
                QTT_SumLoc = 0
                For Each a In Res
                    If a.OrderOutRows.Oid = OrderOutRowsLoc.Oid Then
                        QTT_SumLoc = a.QTT_Sum
                    End If
                Next
                ' Only rows with quantity left get a helper row. For example, ordered 10 and
                ' delivered 4 gives QTT_Process 6. Ordered 10 and delivered 10, or delivered more
                ' than ordered, produces no helper row.
                If OrderOutRowsLoc.QTT > QTT_SumLoc Then
                    Dim DeliveryNoteInFromOrderOutRowsRows As New DeliveryNoteInFromOrderOutRowsRows(osp.Session)
                    DeliveryNoteInFromOrderOutRowsRows.OrderOutRows = OrderOutRowsLoc
                    DeliveryNoteInFromOrderOutRowsRows.DeliveryNoteInFromOrderOutRowsHeader = DeliveryNoteInFromOrderOutRowsHeaderLoc
                    DeliveryNoteInFromOrderOutRowsRows.QTT_Process = OrderOutRowsLoc.QTT - QTT_SumLoc
                    DeliveryNoteInFromOrderOutRowsRows.Save()
                End If
            Next

            DeliveryNoteInFromOrderOutRowsHeaderLoc.Save()
            ' The helper objects are committed so the Execute handler can load them by key into
            ' the view's object space through GetObject.
            osp.CommitChanges()

            ' The popup shows the helper header's default detail view; the user picks the note
            ' type, selects rows and may change QTT_Process there.
            e.View = Application.CreateDetailView(osp, DeliveryNoteInFromOrderOutRowsHeaderLoc, False)

        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Second step. It builds a DeliveryNoteInHeader in the current view's object space and copies
    ''' currency, customer, payment and quality from the order header. It creates one note row per
    ''' helper row selected in the popup, commits, and opens the new note in a separate window.
    ''' </summary>
    Private Sub aGenerateDeliveryNoteIn_From_OrderOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aGenerateDeliveryNoteIn_From_OrderOut.Execute
        Dim activeWindowObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim DeliveryNoteInHeaderLoc As New DeliveryNoteInHeader(activeWindowObjectSpace.Session)

        Dim PopupWindowObject As DeliveryNoteInFromOrderOutRowsHeader
        ' Loading the popup's helper header into this object space makes its OrderOutHeader
        ' references belong to the same space as the new note.
        PopupWindowObject = activeWindowObjectSpace.GetObject(Of DeliveryNoteInFromOrderOutRowsHeader)(TryCast(e.PopupWindow.View.SelectedObjects(0), DeliveryNoteInFromOrderOutRowsHeader))

        Dim GridPropertyEditor As DevExpress.ExpressApp.Editors.ListPropertyEditor
        ' The popup's view must be a DetailView containing the list item
        ' "DeliveryNoteInFromOrderOutRowsRows"; its selection decides which rows become note rows.
        GridPropertyEditor = CType(CType(e.PopupWindow.View, DevExpress.ExpressApp.DetailView).FindItem("DeliveryNoteInFromOrderOutRowsRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor)

        ' The note type is taken from the popup's own object, because the user picks it in the
        ' popup. It is then loaded by its key into this object space. A type must be chosen before
        ' the popup is confirmed.
        Dim oIn As DeliveryNoteInType = activeWindowObjectSpace.GetObjectByKey(Of DeliveryNoteInType)(TryCast(e.PopupWindow.View.SelectedObjects(0), DeliveryNoteInFromOrderOutRowsHeader).DeliveryNoteInType.Oid)

        DeliveryNoteInHeaderLoc.CurrencyName = PopupWindowObject.OrderOutHeader.CurrencyName
        DeliveryNoteInHeaderLoc.CustomersFrom = PopupWindowObject.OrderOutHeader.CustomersFrom
        DeliveryNoteInHeaderLoc.PaymentOption = PopupWindowObject.OrderOutHeader.PaymentOption
        DeliveryNoteInHeaderLoc.QualityOption = PopupWindowObject.OrderOutHeader.QualityOption
        DeliveryNoteInHeaderLoc.Customers = PopupWindowObject.OrderOutHeader.CustomersOrder
        DeliveryNoteInHeaderLoc.DeliveryNoteInType = oIn

        Try
            ' Rows follow the order of the popup grid's selection. An empty selection creates a
            ' note header with no rows.
            For ix = 0 To GridPropertyEditor.ListView.SelectedObjects.Count - 1
                Dim DeliveryNoteInRowsLoc As DeliveryNoteInRows = activeWindowObjectSpace.CreateObject(Of DeliveryNoteInRows)()
                Dim QTT As Double = 0
                Dim selectedRow As DeliveryNoteInFromOrderOutRowsRows = activeWindowObjectSpace.GetObject(Of DeliveryNoteInFromOrderOutRowsRows)(TryCast(GridPropertyEditor.ListView.SelectedObjects(ix), DeliveryNoteInFromOrderOutRowsRows))

                ' QTT is read from the popup's own object, not from selectedRow. The user's edits to
                ' QTT_Process exist only in the popup object space, which is not committed. selectedRow is
                ' loaded into this object space and carries the stored value instead.
                QTT = TryCast(GridPropertyEditor.ListView.SelectedObjects(ix), DeliveryNoteInFromOrderOutRowsRows).QTT_Process

                DeliveryNoteInRowsLoc.DeliveryNoteInHeader = DeliveryNoteInHeaderLoc
                DeliveryNoteInRowsLoc.OrderOutRows = selectedRow.OrderOutRows
                DeliveryNoteInRowsLoc.Products = selectedRow.OrderOutRows.Products
                ' The quantity may not exceed the ordered quantity minus the helper row's
                ' QTT_DeliveryNoteIn. For example, with 10 ordered and 4 already delivered, 6 is
                ' accepted and 7 is refused with a message.
                If QTT > selectedRow.OrderOutRows.QTT - selectedRow.QTT_DeliveryNoteIn Then Throw New Exception("*Nem volt ennyi megrendelve a tételből !")
                DeliveryNoteInRowsLoc.QTT = QTT
                ' The order row's running delivered total is raised immediately, so a later run
                ' sees the smaller remainder; aCheckOrderOutRows recomputes this total from the
                ' stored note rows.
                DeliveryNoteInRowsLoc.OrderOutRows.QTT_DeliveryNoteIn += QTT
                DeliveryNoteInRowsLoc.controlled_DiscountPercent = selectedRow.OrderOutRows.DiscountPercent
                DeliveryNoteInRowsLoc.NoteRows = selectedRow.OrderOutRows.NoteRows
                DeliveryNoteInRowsLoc.VAT = selectedRow.OrderOutRows.Products.VAT
                DeliveryNoteInRowsLoc.Units = selectedRow.OrderOutRows.Products.Units
                DeliveryNoteInRowsLoc.ListPriceHUF = selectedRow.OrderOutRows.ListPriceHUF
                DeliveryNoteInRowsLoc.ListPriceDEV = selectedRow.OrderOutRows.ListPriceDEV
                ' The discount is stored as a per-unit amount, rounded to 4 decimals with halves
                ' rounded away from zero. For example, DiscountPercent 12.5 on ListPriceHUF 100
                ' gives DiscountPriceHUF 12.5.
                DeliveryNoteInRowsLoc.DiscountPriceHUF = Math.Round(selectedRow.OrderOutRows.DiscountPercent / 100 * selectedRow.OrderOutRows.ListPriceHUF, 4, MidpointRounding.AwayFromZero)
                DeliveryNoteInRowsLoc.DiscountPriceDEV = Math.Round(selectedRow.OrderOutRows.DiscountPercent / 100 * selectedRow.OrderOutRows.ListPriceDEV, 4, MidpointRounding.AwayFromZero)
                ' Note rows are numbered from 0 in the order of the popup selection.
                DeliveryNoteInRowsLoc.RowIndex = ix
                ' For note types with IsPrice set, the list price is stored already net of the
                ' discount. In the example above, 100 - 12.5 gives ListPriceHUF 87.5.
                If DeliveryNoteInHeaderLoc.DeliveryNoteInType.IsPrice = True Then
                    DeliveryNoteInRowsLoc.ListPriceHUF = selectedRow.OrderOutRows.ListPriceHUF - DeliveryNoteInRowsLoc.DiscountPriceHUF
                    DeliveryNoteInRowsLoc.ListPriceDEV = selectedRow.OrderOutRows.ListPriceDEV - DeliveryNoteInRowsLoc.DiscountPriceDEV
                End If
                DeliveryNoteInRowsLoc.Save()
            Next

            ' Note rows, note header and the raised order-row totals are written together in one
            ' commit of the view's object space.
            DeliveryNoteInHeaderLoc.Save()
            activeWindowObjectSpace.CommitChanges()

            ' The saved note is opened in a new object space and a separate window, so editing it
            ' does not share pending changes with the order view.
            Dim osp2 As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Application.CreateObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            Dim sp2 As New DevExpress.ExpressApp.ShowViewParameters
            Dim svs2 As New DevExpress.ExpressApp.ShowViewSource(Me.Frame, Nothing)
            sp2.CreatedView = Application.CreateDetailView(osp2, "DeliveryNoteInHeader_DetailView", True, osp2.GetObject(Of DeliveryNoteInHeader)(DeliveryNoteInHeaderLoc))
            sp2.NewWindowTarget = DevExpress.ExpressApp.NewWindowTarget.Separate
            sp2.TargetWindow = DevExpress.ExpressApp.TargetWindow.NewWindow
            Application.ShowViewStrategy.ShowView(sp2, svs2)

        Catch ex As Exception
            ' The note and rows made before the refusal are dropped again, so the next run's commit
            ' does not carry them half-filled.
            activeWindowObjectSpace.Rollback()
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try

    End Sub

    ''' <summary>
    ''' Copies a header's CustomersFrom and all its rows into new objects in a fresh object space.
    ''' It then opens the copy uncommitted in its default detail view. The copy starts editable and
    ''' not cancelled.
    ''' </summary>
    Private Sub aCloneOrderOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs)
        Dim osp As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)

        Dim osp2 As DevExpress.ExpressApp.Xpo.XPObjectSpace = Application.CreateObjectSpace

        ' The source header is loaded into the new object space, so the references read from it
        ' and its rows can be assigned to the copies.
        Dim headermaster As OrderOutHeader = osp2.GetObject(Of OrderOutHeader)(TryCast(e.SelectedObjects(0), OrderOutHeader))

        Dim HeaderNewObject As OrderOutHeader = osp2.CreateObject(Of OrderOutHeader)()
        HeaderNewObject.CustomersFrom = headermaster.CustomersFrom

        HeaderNewObject.IsEditable = True
        HeaderNewObject.IsStorno = False
        HeaderNewObject.Save()

        For Each s As OrderOutRows In headermaster.OrderOutRows
            Dim r As OrderOutRows = osp2.CreateObject(Of OrderOutRows)()
            r.OrderOutHeader = HeaderNewObject
            r.RowIndex = s.RowIndex
            r.ShipmentOption = s.ShipmentOption
            r.QualityOption = s.QualityOption
            r.UrgentOption = s.UrgentOption
            r.Products = s.Products
            r.QTT = s.QTT
            r.ListPriceHUF = s.ListPriceHUF
            r.ListPriceDEV = s.ListPriceDEV
            r.DiscountPercent = s.DiscountPercent
            r.NoteRows = s.NoteRows
            r.NoteRowsPrivate = s.NoteRowsPrivate
            ' The copy keeps the source row's link to the row it corrects, so copied correction
            ' rows still point to the same original row.
            r.OrderOutRows = s.OrderOutRows
            r.Save()
        Next

        ' Nothing is committed; the copy is stored only if the user saves it from the opened view.
        e.ShowViewParameters.CreatedView = Application.CreateDetailView(osp2, HeaderNewObject)

    End Sub

    ''' <summary>
    ''' First step of the popup clone. It creates an OrderOutHeader_Clone_View object in a fresh
    ''' object space, keeps the source's CustomersFrom, and clears the customer order, document type
    ''' and contact so the user chooses them in the popup.
    ''' </summary>
    Private Sub aCloneOrderOutNEW_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCloneOrderOutNEW.CustomizePopupWindowParams
        Dim osp As DevExpress.ExpressApp.Xpo.XPObjectSpace = Application.CreateObjectSpace()
        Dim oldHeader As OrderOutHeader = osp.GetObject(Of OrderOutHeader)(TryCast(Me.View.SelectedObjects(0), OrderOutHeader))

        Dim NewHeader As OrderOutHeader_Clone_View = osp.CreateObject(Of OrderOutHeader_Clone_View)()

        NewHeader.CustomersFrom = oldHeader.CustomersFrom
        NewHeader.CustomersOrder = Nothing
        NewHeader.CustomersOrderDocuments = Nothing
        NewHeader.Contacts = Nothing

        ' The popup uses the view "OrderOutHeader_Clone_View_DetailView" and is not a root view,
        ' so it edits the object inside the popup's own object space.
        e.View = Application.CreateDetailView(osp, "OrderOutHeader_Clone_View_DetailView", False, NewHeader)
    End Sub

    ''' <summary>
    ''' Second step of the popup clone. If the chosen document type has the same currency as the
    ''' source, it creates a new header from the popup choices in the current view's object space.
    ''' It copies every row of the source and commits.
    ''' </summary>
    Private Sub aCloneOrderOutNEW_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCloneOrderOutNEW.Execute
        Dim osp As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim oldHeader As OrderOutHeader = TryCast(View.SelectedObjects(0), OrderOutHeader)

        Dim NewHeader As OrderOutHeader_Clone_View = osp.GetObject(Of OrderOutHeader_Clone_View)(TryCast(e.PopupWindow.View.SelectedObjects(0), OrderOutHeader_Clone_View))
        ' The popup must have a document type with a currency. The comparison uses ShortName, so
        ' two document types with the same currency short name count as matching.
        If NewHeader.CustomersOrderDocuments.CurrencyName.ShortName = oldHeader.CustomersOrderDocuments.CurrencyName.ShortName Then
            Dim headermaster As OrderOutHeader = osp.CreateObject(Of OrderOutHeader)()
            headermaster.CustomersFrom = osp.GetObject(Of CustomersFrom)(NewHeader.CustomersFrom)
            headermaster.CustomersOrder = osp.GetObject(Of CustomersOrder)(NewHeader.CustomersOrder)
            headermaster.CustomersOrderDocuments = osp.GetObject(Of CustomersOrderDocuments)(NewHeader.CustomersOrderDocuments)
            headermaster.Contacts = osp.GetObject(Of Contacts)(NewHeader.Contacts)
            ' The currency comes from the source header, not from the chosen document type; the
            ' check above makes them match by short name.
            headermaster.CurrencyName = osp.GetObject(Of CurrencyName)(oldHeader.CurrencyName)

            ' Unlike aCloneOrderOut_Execute, the rows copied here do not keep the link to a
            ' corrected row; the clone starts as an ordinary order.
            For Each orderRow As OrderOutRows In oldHeader.OrderOutRows
                Dim s As OrderOutRows = osp.CreateObject(Of OrderOutRows)()
                s.OrderOutHeader = headermaster
                s.RowIndex = orderRow.RowIndex
                s.ShipmentOption = orderRow.ShipmentOption
                s.QualityOption = orderRow.QualityOption
                s.UrgentOption = orderRow.UrgentOption
                s.Products = orderRow.Products
                s.QTT = orderRow.QTT
                s.ListPriceHUF = orderRow.ListPriceHUF
                s.ListPriceDEV = orderRow.ListPriceDEV
                s.DiscountPercent = orderRow.DiscountPercent
                s.NoteRows = orderRow.NoteRows
                s.NoteRowsPrivate = orderRow.NoteRowsPrivate
                s.Save()
            Next
            headermaster.Save()
            ' This commit stores the clone together with any other pending changes in the current
            ' view's object space.
            osp.CommitChanges()
        Else
            GeneralFunction.ThrowNewException("Nem azonosak a valuta nemek, nem klónozható a kiválasztott sor a jelenlegi beállításokkal!")
        End If

    End Sub

    ''' <summary>
    ''' Prepares a row for correction. It copies the values of the row selected in the corrigendum
    ''' grid into the header's row_ input fields and remembers that row. The next aToTable_OrderOut
    ''' then adds the corrected row through AddRows with it. With no grid selection, nothing
    ''' changes.
    ''' </summary>
    Private Sub aBackToRowEdit_OrderOut_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBackToRowEdit_OrderOut.Execute
        Dim osp As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        ' The current object of the corrigendum detail view is the new correction header; the
        ' implicit conversion fails if it is another type.
        Dim OrderOutHeaderLoc As OrderOutHeader = View.SelectedObjects(0)
        Dim GridPropertyEditor As DevExpress.ExpressApp.Editors.ListPropertyEditor
        GridPropertyEditor = CType(CType(Me.View, DevExpress.ExpressApp.DetailView).FindItem("@OrderOutHeader.OrderOutRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor)
        If GridPropertyEditor.ListView.SelectedObjects.Count > 0 Then
            Dim OrderOutRowsLoc As OrderOutRows = CType(GridPropertyEditor.ListView.SelectedObjects(0), OrderOutRows)
            OrderOutHeaderLoc.row_Products = OrderOutRowsLoc.Products
            OrderOutHeaderLoc.row_DiscountPercent = OrderOutRowsLoc.DiscountPercent
            OrderOutHeaderLoc.row_ListPriceDEV = OrderOutRowsLoc.ListPriceDEV
            OrderOutHeaderLoc.row_ListPriceHUF = OrderOutRowsLoc.ListPriceHUF
            OrderOutHeaderLoc.row_QTT = OrderOutRowsLoc.QTT
            _OrderOutRows_Corr = OrderOutRowsLoc
        End If
    End Sub

#Region "CheckOrderOutRows()"
    ''' <summary>
    ''' Progress events for aCheckOrderOutRows. InitWork gives the range and step, DoWork is raised
    ''' once per processed row, and FinalWork ends each pass.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()

    ''' <summary>
    ''' Runs two passes. The first marks every stored row that links to another row as a correction,
    ''' with persistence validation switched off meanwhile. The second recomputes QTT_DeliveryNoteIn
    ''' for each selected row from its stored delivery note rows and commits after every row.
    ''' </summary>
    Private Sub aCheckOrderOutRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCheckOrderOutRows.Execute
        Dim osp As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)

        ' The criteria "1=1" matches every order row. The second collection then keeps the rows
        ' whose OrderOutRows reference is one of them, which means rows that link to another row.
        Dim XPOrderOutRows As DevExpress.Xpo.XPCollection(Of OrderOutRows) = New DevExpress.Xpo.XPCollection(Of OrderOutRows)(osp.Session, CriteriaOperator.Parse("1=1"))
        Dim XPOrderOutRows1 As DevExpress.Xpo.XPCollection(Of OrderOutRows) = New DevExpress.Xpo.XPCollection(Of OrderOutRows)(osp.Session, New InOperator("OrderOutRows", XPOrderOutRows))


        ' Progress runs from 1 to the number of linked rows, in steps of 1.
        RaiseEvent InitWork(1, 1, XPOrderOutRows1.Count)

        For Each _OrderOutRows As OrderOutRows In XPOrderOutRows1
            RaiseEvent DoWork()

            ' Only rows not yet marked are changed, so rows that are already correct are not made
            ' dirty.
            If _OrderOutRows.IsCorrigendum = False Then

                _OrderOutRows.IsCorrigendum = True
            End If

        Next

        RaiseEvent FinalWork()
        ' Validation is switched back on before the second pass. The flags set above are stored by
        ' the second pass's commits, which then run with validation active.
        Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)

        ' The second pass uses the view's selection. With no selected rows, no commit runs and the
        ' flags from the first pass stay pending in the object space.
        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)

        For Each _OrderOutRows As OrderOutRows In View.SelectedObjects

            RaiseEvent DoWork()

            ' Rebuilds the total from scratch. For example, note rows of 3 and 2 give 5, and if
            ' the linked row already holds 4, the result is 9.
            Dim XPDeliveryNoteInRows As XPCollection(Of DeliveryNoteInRows) = New XPCollection(Of DeliveryNoteInRows)(osp.Session, CriteriaOperator.Parse("OrderOutRows=?", _OrderOutRows))
            _OrderOutRows.QTT_DeliveryNoteIn = 0
            For Each _DeliveryNoteInRows As DeliveryNoteInRows In XPDeliveryNoteInRows
                _OrderOutRows.QTT_DeliveryNoteIn += _DeliveryNoteInRows.QTT
            Next

            ' The linked row's stored total is added as it is at this moment. If that row is also
            ' selected and processed later, its new value does not flow back into rows processed
            ' earlier.
            If _OrderOutRows.OrderOutRows IsNot Nothing Then

                _OrderOutRows.QTT_DeliveryNoteIn += _OrderOutRows.OrderOutRows.QTT_DeliveryNoteIn
            End If

            ' Committing per row keeps the results of rows already processed if a later row fails.
            osp.CommitChanges()
        Next
        RaiseEvent FinalWork()

    End Sub
#End Region

    ''' <summary>
    ''' Same first step as the header-view popup, for the control list of rows; the header is
    ''' usually found through the selected row.
    ''' </summary>
    Private Sub aGenerateDeliveryNoteIn_From_OrderOutForControlListView_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aGenerateDeliveryNoteIn_From_OrderOutForControlListView.CustomizePopupWindowParams

        Try
            Dim osp As DevExpress.ExpressApp.Xpo.XPObjectSpace
            osp = Application.CreateObjectSpace
            Dim OrderOutHeaderLoc As OrderOutHeader = osp.GetObject(Of OrderOutHeader)(TryCast(View.SelectedObjects(0), OrderOutHeader))
            If OrderOutHeaderLoc Is Nothing Then OrderOutHeaderLoc = osp.GetObject(Of OrderOutHeader)(TryCast(View.SelectedObjects(0), OrderOutRows).OrderOutHeader)
            If OrderOutHeaderLoc Is Nothing Then
                Throw New Exception("*Nem lehet azonosítani a kimenő megrendelés fejlécet!")
            End If
            Dim DeliveryNoteInFromOrderOutRowsHeaderLoc As New DeliveryNoteInFromOrderOutRowsHeader(osp.Session)
            Dim QTT_SumLoc As Double = 0

            DeliveryNoteInFromOrderOutRowsHeaderLoc.OrderOutHeader = OrderOutHeaderLoc
            DeliveryNoteInFromOrderOutRowsHeaderLoc.DateCreated = GeneralFunction.GetSQLTime(osp.Session)
            Dim Res = From _DNIR In New XPQuery(Of DeliveryNoteInRows)(osp.Session) _
                      Where _DNIR.OrderOutRows.OrderOutHeader Is OrderOutHeaderLoc _
                      Group By _DNIR.OrderOutRows Into g = Group _
                      Select OrderOutRows, QTT_Sum = g.Sum(Function(inv) inv.QTT)

            For Each OrderOutRowsLoc As OrderOutRows In OrderOutHeaderLoc.OrderOutRows
                QTT_SumLoc = 0
                For Each a In Res
                    If a.OrderOutRows.Oid = OrderOutRowsLoc.Oid Then
                        QTT_SumLoc = a.QTT_Sum
                    End If
                Next
                If OrderOutRowsLoc.QTT > QTT_SumLoc Then
                    Dim DeliveryNoteInFromOrderOutRowsRows As New DeliveryNoteInFromOrderOutRowsRows(osp.Session)
                    DeliveryNoteInFromOrderOutRowsRows.OrderOutRows = OrderOutRowsLoc
                    DeliveryNoteInFromOrderOutRowsRows.DeliveryNoteInFromOrderOutRowsHeader = DeliveryNoteInFromOrderOutRowsHeaderLoc
                    DeliveryNoteInFromOrderOutRowsRows.QTT_Process = OrderOutRowsLoc.QTT - QTT_SumLoc
                    DeliveryNoteInFromOrderOutRowsRows.Save()
                End If
            Next

            DeliveryNoteInFromOrderOutRowsHeaderLoc.Save()
            osp.CommitChanges()

            ' The helper objects were committed above, so the Execute handler below can load them
            ' by key.
            e.View = Application.CreateDetailView(osp, DeliveryNoteInFromOrderOutRowsHeaderLoc, False)

        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try


    End Sub

    ''' <summary>
    ''' Same second step as the other delivery-note Execute handler, for the control list. It builds
    ''' the note from the popup selection, commits, and opens it in a separate window.
    ''' </summary>
    Private Sub aGenerateDeliveryNoteIn_From_OrderOutForControlListView_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aGenerateDeliveryNoteIn_From_OrderOutForControlListView.Execute

        Dim activeWindowObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim DeliveryNoteInHeaderLoc As New DeliveryNoteInHeader(activeWindowObjectSpace.Session)

        Dim PopupWindowObject As DeliveryNoteInFromOrderOutRowsHeader
        ' The helper header is loaded into the view's object space so its order references can be
        ' assigned to the new note.
        PopupWindowObject = activeWindowObjectSpace.GetObject(Of DeliveryNoteInFromOrderOutRowsHeader)(TryCast(e.PopupWindow.View.SelectedObjects(0), DeliveryNoteInFromOrderOutRowsHeader))

        Dim GridPropertyEditor As DevExpress.ExpressApp.Editors.ListPropertyEditor
        GridPropertyEditor = CType(CType(e.PopupWindow.View, DevExpress.ExpressApp.DetailView).FindItem("DeliveryNoteInFromOrderOutRowsRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor)

        Dim oIn As DeliveryNoteInType = activeWindowObjectSpace.GetObjectByKey(Of DeliveryNoteInType)(TryCast(e.PopupWindow.View.SelectedObjects(0), DeliveryNoteInFromOrderOutRowsHeader).DeliveryNoteInType.Oid)

        DeliveryNoteInHeaderLoc.CurrencyName = PopupWindowObject.OrderOutHeader.CurrencyName
        DeliveryNoteInHeaderLoc.CustomersFrom = PopupWindowObject.OrderOutHeader.CustomersFrom
        DeliveryNoteInHeaderLoc.PaymentOption = PopupWindowObject.OrderOutHeader.PaymentOption
        DeliveryNoteInHeaderLoc.QualityOption = PopupWindowObject.OrderOutHeader.QualityOption
        DeliveryNoteInHeaderLoc.Customers = PopupWindowObject.OrderOutHeader.CustomersOrder
        DeliveryNoteInHeaderLoc.DeliveryNoteInType = oIn

        Try
            For ix = 0 To GridPropertyEditor.ListView.SelectedObjects.Count - 1
                Dim DeliveryNoteInRowsLoc As DeliveryNoteInRows = activeWindowObjectSpace.CreateObject(Of DeliveryNoteInRows)()
                Dim QTT As Double = 0
                Dim selectedRow As DeliveryNoteInFromOrderOutRowsRows = activeWindowObjectSpace.GetObject(Of DeliveryNoteInFromOrderOutRowsRows)(TryCast(GridPropertyEditor.ListView.SelectedObjects(ix), DeliveryNoteInFromOrderOutRowsRows))

                ' As in the other generate handler, the quantity comes from the popup's own row
                ' object.
                QTT = TryCast(GridPropertyEditor.ListView.SelectedObjects(ix), DeliveryNoteInFromOrderOutRowsRows).QTT_Process

                DeliveryNoteInRowsLoc.DeliveryNoteInHeader = DeliveryNoteInHeaderLoc
                DeliveryNoteInRowsLoc.OrderOutRows = selectedRow.OrderOutRows
                DeliveryNoteInRowsLoc.Products = selectedRow.OrderOutRows.Products
                ' The same remainder rule applies: the requested quantity may not exceed ordered
                ' minus already delivered.
                If QTT > selectedRow.OrderOutRows.QTT - selectedRow.QTT_DeliveryNoteIn Then Throw New Exception("*Nem volt ennyi megrendelve a tételből !")
                DeliveryNoteInRowsLoc.QTT = QTT
                ' The order row's delivered total rises in the same object space, so the commit
                ' below stores it with the note.
                DeliveryNoteInRowsLoc.OrderOutRows.QTT_DeliveryNoteIn += QTT
                DeliveryNoteInRowsLoc.controlled_DiscountPercent = selectedRow.OrderOutRows.DiscountPercent
                DeliveryNoteInRowsLoc.NoteRows = selectedRow.OrderOutRows.NoteRows
                DeliveryNoteInRowsLoc.VAT = selectedRow.OrderOutRows.Products.VAT
                DeliveryNoteInRowsLoc.Units = selectedRow.OrderOutRows.Products.Units
                DeliveryNoteInRowsLoc.ListPriceHUF = selectedRow.OrderOutRows.ListPriceHUF
                DeliveryNoteInRowsLoc.ListPriceDEV = selectedRow.OrderOutRows.ListPriceDEV
                DeliveryNoteInRowsLoc.DiscountPriceHUF = Math.Round(selectedRow.OrderOutRows.DiscountPercent / 100 * selectedRow.OrderOutRows.ListPriceHUF, 4, MidpointRounding.AwayFromZero)
                DeliveryNoteInRowsLoc.DiscountPriceDEV = Math.Round(selectedRow.OrderOutRows.DiscountPercent / 100 * selectedRow.OrderOutRows.ListPriceDEV, 4, MidpointRounding.AwayFromZero)
                ' Note rows are numbered from 0 in popup selection order.
                DeliveryNoteInRowsLoc.RowIndex = ix
                If DeliveryNoteInHeaderLoc.DeliveryNoteInType.IsPrice = True Then
                    DeliveryNoteInRowsLoc.ListPriceHUF = selectedRow.OrderOutRows.ListPriceHUF - DeliveryNoteInRowsLoc.DiscountPriceHUF
                    DeliveryNoteInRowsLoc.ListPriceDEV = selectedRow.OrderOutRows.ListPriceDEV - DeliveryNoteInRowsLoc.DiscountPriceDEV
                End If
                DeliveryNoteInRowsLoc.Save()
            Next

            DeliveryNoteInHeaderLoc.Save()
            ' One commit stores the header, the rows and the raised order-row totals together.
            activeWindowObjectSpace.CommitChanges()

            Dim osp2 As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Application.CreateObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            Dim sp2 As New DevExpress.ExpressApp.ShowViewParameters
            Dim svs2 As New DevExpress.ExpressApp.ShowViewSource(Me.Frame, Nothing)
            sp2.CreatedView = Application.CreateDetailView(osp2, "DeliveryNoteInHeader_DetailView", True, osp2.GetObject(Of DeliveryNoteInHeader)(DeliveryNoteInHeaderLoc))
            sp2.NewWindowTarget = DevExpress.ExpressApp.NewWindowTarget.Separate
            sp2.TargetWindow = DevExpress.ExpressApp.TargetWindow.NewWindow
            ' The note opens in its own object space and a separate window.
            Application.ShowViewStrategy.ShowView(sp2, svs2)

        Catch ex As Exception
            ' Any refusal or error from the loop, commit or window opening is shown in a message
            ' box.
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try

    End Sub
End Class

' Runs the incoming delivery note screens. On activation it turns custom and built-in actions on
' or off by view ID, and on deactivation it turns them back. It handles the row actions: adding a
' row from the header's staging fields, deleting rows with reindexing, and moving rows up or down.
' It also handles finalizing, cancelling and price recalculation. Two popup actions turn delivery
' rows into finalized storage-in documents: one handler builds the popup object, the other reads
' it back, locks stock totals, reserves quantities and then moves them to free stock. Order rows
' track delivered quantity in QTT_DeliveryNoteIn, which the add, delete and cancel paths keep in
' step.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.BaseImpl

Partial Public Class DeliveryNoteInVC
    'AlroNix.Module.DeliveryNoteInVC
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Switches actions on or off for the current view. Every custom action is first turned off,
    ''' and then each view-ID block turns on only what that view needs. All calls use the same key
    ''' in each action's Active list, so a later True replaces the earlier False for that action.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Deactivating every action here makes each later block the only place that grants an
        ' action, so a view not listed below shows none of them.
        Me.Frame.GetController(Of DeliveryNoteInVC).aTotable_DeliveryNoteIn.Active.SetItemValue("", False)
        Me.Frame.GetController(Of DeliveryNoteInVC).aTotableD_DeliveryNoteIn.Active.SetItemValue("", False)
        Me.Frame.GetController(Of DeliveryNoteInVC).aUp_DeliveryNoteIn.Active.SetItemValue("", False)
        Me.Frame.GetController(Of DeliveryNoteInVC).aDown_DeliveryNoteIn.Active.SetItemValue("", False)
        Me.Frame.GetController(Of DeliveryNoteInVC).aFinalize_DeliveryNoteIn.Active.SetItemValue("", False)
        Me.Frame.GetController(Of DeliveryNoteInVC).aStorno_DeliveryNoteIn.Active.SetItemValue("", False)
        Me.Frame.GetController(Of DeliveryNoteInVC).aGenerateStorageIn_From_DeliveryNoteInRows.Active.SetItemValue("", False)
        Me.Frame.GetController(Of DeliveryNoteInVC).aFinalize_And_Storage_DeliveryNoteIn.Active.SetItemValue("", False)


        ' On the nested rows list of a delivery note, new, delete, link, clone and open are turned
        ' off. Rows can then only be changed through this controller's add, delete and move
        ' actions, which keep RowIndex and the order quantities consistent.
        If View.Id = "DeliveryNoteInHeader_DeliveryNoteInrows_ListView" Then
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)

            ' Up and down are the only custom actions offered on the rows list, because they work
            ' on the selected row rather than on a header.
            Me.Frame.GetController(Of DeliveryNoteInVC).aUp_DeliveryNoteIn.Active.SetItemValue("", True)
            Me.Frame.GetController(Of DeliveryNoteInVC).aDown_DeliveryNoteIn.Active.SetItemValue("", True)
        End If

        ' Generating storage-in from rows needs a header selected in the list, so it is offered
        ' only on the header list view.
        If View.Id = "DeliveryNoteInHeader_ListView" Then
            Me.Frame.GetController(Of DeliveryNoteInVC).aGenerateStorageIn_From_DeliveryNoteInRows.Active.SetItemValue("", True)
        End If

        ' The popup's row list is fixed to the rows built when the popup was set up, so creating,
        ' deleting, linking, cloning and opening rows are all blocked there.
        If View.Id = "StorageInfromDeliveryNoteInRowsHeader_StorageInfromDeliveryNoteInRowsRows_ListView" Then
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If


        ' Same lock-down as the storage-in popup rows, applied to the order-based row list.
        If View.Id = "DeliveryNoteInFromOrderOutRowsHeader_DeliveryNoteInFromOrderOutRowsRows_ListView" Then
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If

        ' The header detail view gets finalize, cancel and finalize-and-store. The add and delete
        ' row actions are granted only when the current object is a delivery note header.
        If View.Id = "DeliveryNoteInHeader_DetailView" Then
            Me.Frame.GetController(Of DeliveryNoteInVC).aFinalize_DeliveryNoteIn.Active.SetItemValue("", True)
            Me.Frame.GetController(Of DeliveryNoteInVC).aStorno_DeliveryNoteIn.Active.SetItemValue("", True)
            Me.Frame.GetController(Of DeliveryNoteInVC).aFinalize_And_Storage_DeliveryNoteIn.Active.SetItemValue("", True)

            ' SelectedObjects(0) is the detail view's current object. TryCast yields Nothing for
            ' any other type, and in that case the two row actions stay off.
            Dim x As DeliveryNoteInHeader = TryCast(View.SelectedObjects(0), DeliveryNoteInHeader)
            If (x IsNot Nothing) Then
                Me.Frame.GetController(Of DeliveryNoteInVC).aTotable_DeliveryNoteIn.Active.SetItemValue("", True)
                Me.Frame.GetController(Of DeliveryNoteInVC).aTotableD_DeliveryNoteIn.Active.SetItemValue("", True)
            End If

        End If


        ' On the two popup detail views, pressing Accept first runs the save validation rules. The
        ' handler is attached here and detached in OnDeactivated, so it is not attached twice to
        ' the same dialog.
        If View.Id = "StorageInfromDeliveryNoteInRowsHeader_DetailView" Or View.Id = "DeliveryNoteInFromOrderOutRowsHeader_DetailView" Then
            AddHandler Me.Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf AcceptAction_Executing
        End If

        ' The list of deleted headers digs down through the collection source to the underlying
        ' XPCollection and sets SelectDeleted, so that records marked as deleted are loaded. Each
        ' nested check guards the next cast: if any level is missing or of another type, the list
        ' stays as it is.
        If Me.View.Id = "DeliveryNoteInHeader_ListView_Deleted" Then
            If TypeOf (Me.View) Is ListView Then
                If TryCast(Me.View, ListView).CollectionSource IsNot Nothing Then
                    If TryCast(Me.View, ListView).CollectionSource.Collection IsNot Nothing Then
                        If TypeOf (TryCast(Me.View, ListView).CollectionSource.Collection) Is ProxyCollection Then
                            If TryCast(TryCast(Me.View, ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection IsNot Nothing Then
                                If TypeOf (TryCast(TryCast(Me.View, ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection) Is XPCollection Then
                                    TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection, XPCollection).SelectDeleted = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Undoes what OnActivated disabled on the built-in controllers. Each view-ID block must turn
    ''' back on exactly what the matching activation block turned off, or those controllers stay
    ''' inactive in the frame.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        If View.Id = "DeliveryNoteInHeader_DeliveryNoteInrows_ListView" Then
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If

        If View.Id = "StorageInfromDeliveryNoteInRowsHeader_StorageInfromDeliveryNoteInRowsRows_ListView" Then
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If


        If View.Id = "DeliveryNoteInFromOrderOutRowsHeader_DeliveryNoteInFromOrderOutRowsRows_ListView" Then
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If


        ' Only the add and delete row actions are reset here. The other custom actions are set
        ' again by the next OnActivated anyway, since it first turns all of them off.
        If View.Id = "DeliveryNoteInHeader_DetailView" Then

            Me.Frame.GetController(Of DeliveryNoteInVC).aTotable_DeliveryNoteIn.Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeliveryNoteInVC).aTotableD_DeliveryNoteIn.Active.SetItemValue("", False)

        End If

        ' Detaches the accept handler attached in OnActivated, for the same two view IDs.
        If View.Id = "StorageInfromDeliveryNoteInRowsHeader_DetailView" Or View.Id = "DeliveryNoteInFromOrderOutRowsHeader_DetailView" Then
            RemoveHandler Me.Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf AcceptAction_Executing
        End If
    End Sub

#Region "Validator"
    ''' <summary>
    ''' Runs the save-context rules on the selected objects before the dialog accepts. ValidateAll
    ''' throws when a rule fails, and that exception stops the accept.
    ''' </summary>
    Private Sub AcceptAction_Executing(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Validator.RuleSet.ValidateAll(View.ObjectSpace, View.SelectedObjects, DefaultContexts.Save)
    End Sub
#End Region

#Region "aTotable_DeliveryNoteIn"

    ''' <summary>
    ''' Adds one row to the current header from its staging fields (row_Products, row_QTT, prices
    ''' and the rest). If the staging fields point to an order row, the quantity is checked against
    ''' the order first. The changes are committed, and the staging fields are cleared whatever the
    ''' outcome.
    ''' </summary>
    Private Sub aTotable_DeliveryNoteIn_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aTotable_DeliveryNoteIn.Execute
        Dim xOS As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim OneDeliveryNoteInHeader As DeliveryNoteInHeader = CType(e.SelectedObjects(0), DeliveryNoteInHeader)

        Dim newRow As DeliveryNoteInRows = New DeliveryNoteInRows(xOS.Session)

        ' The order row is fetched into this view's object space so that its changed delivered
        ' quantity is saved by the same commit as the new row.
        Dim L_OrderOutRows As OrderOutRows = xOS.GetObject(Of OrderOutRows)(OneDeliveryNoteInHeader.row_OrderOutRows)

        Dim LPE As DevExpress.ExpressApp.Editors.ViewItem
        ' Focus moves to the product editor before anything else, which leaves the cursor ready
        ' for the next row once the fields are cleared.
        LPE = TryCast(Me.View, DetailView).FindItem("row_Products")
        Try
            If LPE IsNot Nothing Then
                With LPE.Control
                    .Focus()
                End With
            End If

            If L_OrderOutRows IsNot Nothing Then
                ' Rejects a row that would deliver more than was ordered. Example: ordered 10,
                ' already delivered 7, new row 4 gives 11 > 10, so it throws. The catch shows the
                ' message and nothing is committed.
                If (OneDeliveryNoteInHeader.row_QTT + L_OrderOutRows.QTT_DeliveryNoteIn) > L_OrderOutRows.QTT Then
                    Throw New Exception("*Nem volt ennyi megrendelve ebből a tételből !")
                End If
                ' Delivered quantity on the order row grows by the new row's amount. The delete
                ' and cancel handlers subtract it back.
                L_OrderOutRows.QTT_DeliveryNoteIn += OneDeliveryNoteInHeader.row_QTT
            End If

            newRow.AddRows(OneDeliveryNoteInHeader)

            xOS.CommitChanges()

        Catch ex As Exception
            ' Errors in this handler are shown in a message box rather than passed on, so the
            ' Finally block still resets the staging fields.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            ' Clears every staging field, whether or not the row was added, so the header is ready
            ' for the next row entry. Refresh then redraws the detail view with the new row list.
            OneDeliveryNoteInHeader.row_Products = Nothing
            OneDeliveryNoteInHeader.row_QTT = 0
            OneDeliveryNoteInHeader.row_ListPriceHUF = 0
            OneDeliveryNoteInHeader.row_ListPriceDEV = 0
            OneDeliveryNoteInHeader.row_DiscountPercent = 0
            OneDeliveryNoteInHeader.row_OrderOutRows = Nothing
            OneDeliveryNoteInHeader.row_PacketNumber = ""
            OneDeliveryNoteInHeader.row_Weight = 0
            OneDeliveryNoteInHeader.row_CountryFrom = Nothing

            View.Refresh()
        End Try
    End Sub
#End Region

#Region "aTotableD_DeliveryNoteIn"
    ''' <summary>
    ''' Deletes the rows selected in the nested list. It first closes the RowIndex gaps, then gives
    ''' each deleted row's quantity back to its order row, and then deletes and commits in one step.
    ''' </summary>
    Private Sub aTotableD_DeliveryNoteIn_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aTotableD_DeliveryNoteIn.Execute
        Dim xOS As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim ActualHeader As DeliveryNoteInHeader = TryCast(e.SelectedObjects(0), DeliveryNoteInHeader)
        Dim DeliveryNoteInRowList As ArrayList = New ArrayList()

        Dim LPE As DevExpress.ExpressApp.Editors.ListPropertyEditor
        LPE = CType(TryCast(Me.View, DetailView).FindItem("DeliveryNoteInrows"), DevExpress.ExpressApp.Editors.ListPropertyEditor)

        Dim TRS As DeliveryNoteInRows
        ' For each selected row, every row of the header with a higher index moves down by one.
        ' Example with indexes 0 to 4 and rows 1 and 3 selected: deleting row 1 gives 0,1,1,2,3,
        ' and the old row 3 now has index 2. Deleting it then shifts only the old row 4, leaving
        ' 0, 1 and 2 for the rows that remain.
        For Each OneDeliveryNoteInRows As DeliveryNoteInRows In LPE.ListView.SelectedObjects
            TRS = OneDeliveryNoteInRows

            For Each DeliveryNoteInRow As DeliveryNoteInRows In ActualHeader.DeliveryNoteInrows
                If (DeliveryNoteInRow.RowIndex > TRS.RowIndex) Then
                    DeliveryNoteInRow.RowIndex -= 1
                End If
            Next

        Next

        ' Delivered quantity on a linked order row is reduced by the deleted row's QTT. This is
        ' the reverse of the increase made when the row was added.
        For Each DeliveryNoteInRow As DeliveryNoteInRows In LPE.ListView.SelectedObjects
            If (DeliveryNoteInRow.OrderOutRows IsNot Nothing) Then
                DeliveryNoteInRow.OrderOutRows.QTT_DeliveryNoteIn -= DeliveryNoteInRow.QTT
                DeliveryNoteInRow.OrderOutRows.Save()
            End If

            DeliveryNoteInRowList.Add(DeliveryNoteInRow)
        Next

        ' The rows are collected into a list and deleted together, after the loops over the
        ' header's collection have finished.
        xOS.Delete(DeliveryNoteInRowList)
        xOS.CommitChanges()


        View.Refresh()
    End Sub
#End Region

#Region "aUp_DeliveryNoteIn_Execute"
    ''' <summary>
    ''' Swaps the selected row with the row directly above it by exchanging their RowIndex values.
    ''' The handler expects zero-based indexes with no gaps.
    ''' </summary>
    Private Sub aUp_DeliveryNoteIn_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aUp_DeliveryNoteIn.Execute
        Dim xOS As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        Dim Actual_Header As DeliveryNoteInHeader = TryCast(Me.View.SelectedObjects(0), DeliveryNoteInRows).DeliveryNoteInHeader

        Dim Actual_DeliveryNoteInRows As DeliveryNoteInRows = Nothing
        Dim Silent_DeliveryNoteInRows As DeliveryNoteInRows = Nothing
        Dim Search_DeliveryNoteInRows As DeliveryNoteInRows = Nothing

        Try
            Actual_DeliveryNoteInRows = TryCast(Me.View.SelectedObjects(0), DeliveryNoteInRows)
        Catch ex As Exception
            Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
        End Try

        ' A row at index 0 is already first, so nothing happens.
        If (Actual_DeliveryNoteInRows.RowIndex > 0) Then

            For Each Search_DeliveryNoteInRows In Actual_Header.DeliveryNoteInrows
                ' Searches the header's rows for the one whose index is one lower. Example: the
                ' selected row has index 3, so the row with index 2 is found; the selected row
                ' becomes 2 and the other becomes 3.
                If (Search_DeliveryNoteInRows.RowIndex = Actual_DeliveryNoteInRows.RowIndex - 1) Then
                    Silent_DeliveryNoteInRows = Search_DeliveryNoteInRows
                    Exit For
                End If
            Next

            If (Not Silent_DeliveryNoteInRows Is Nothing) Then
                Actual_DeliveryNoteInRows.RowIndex -= 1
                Silent_DeliveryNoteInRows.RowIndex += 1
            End If

            ' Both rows are saved and committed together, so the two indexes change in the same
            ' transaction.
            Silent_DeliveryNoteInRows.Save()
            Actual_DeliveryNoteInRows.Save()
            xOS.CommitChanges()

            View.Refresh()
        End If
    End Sub
#End Region

#Region "aDown_DeliveryNoteIn_Execute"
    ''' <summary>
    ''' Mirror of the up action: swaps the selected row with the row whose RowIndex is one higher.
    ''' </summary>
    Private Sub aDown_DeliveryNoteIn_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aDown_DeliveryNoteIn.Execute
        Dim xOS As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        Dim Actual_Header As DeliveryNoteInHeader = TryCast(Me.View.SelectedObjects(0), DeliveryNoteInRows).DeliveryNoteInHeader

        Dim Actual_DeliveryNoteInRows As DeliveryNoteInRows
        Dim Silent_DeliveryNoteInRows As DeliveryNoteInRows = Nothing
        Dim Search_DeliveryNoteInRows As DeliveryNoteInRows

        Try
            Actual_DeliveryNoteInRows = TryCast(Me.View.SelectedObjects(0), DeliveryNoteInRows)
        Catch ex As Exception
            Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
        End Try

        ' The last index is Count - 1 for zero-based indexes. Example: with 5 rows, a row at index
        ' 4 does not move.
        If (Actual_DeliveryNoteInRows.RowIndex < Actual_Header.DeliveryNoteInrows.Count - 1) Then

            For Each Search_DeliveryNoteInRows In Actual_Header.DeliveryNoteInrows
                If (Search_DeliveryNoteInRows.RowIndex = Actual_DeliveryNoteInRows.RowIndex + 1) Then
                    Silent_DeliveryNoteInRows = Search_DeliveryNoteInRows
                    Exit For
                End If
            Next

            If (Not Silent_DeliveryNoteInRows Is Nothing) Then
                Actual_DeliveryNoteInRows.RowIndex += 1
                ' The neighbour moves up as the selected row moves down, so each index is still
                ' used by exactly one row.
                Silent_DeliveryNoteInRows.RowIndex -= 1
            End If

            Silent_DeliveryNoteInRows.Save()
            Actual_DeliveryNoteInRows.Save()
            xOS.CommitChanges()

            View.Refresh()
        End If
    End Sub
#End Region

#Region "aFinalizeDeliveryNoteIn_Execute"
    ''' <summary>
    ''' Finalizes the header shown in the detail view. It requires at least one row, makes the
    ''' header read-only, assigns a document number if there is none, commits and closes the view.
    ''' </summary>
    Private Sub aFinalizeDeliveryNoteIn_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFinalize_DeliveryNoteIn.Execute
        Dim xOS As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim OneDeliveryNoteInHeader As DeliveryNoteInHeader = TryCast(View.SelectedObjects(0), DeliveryNoteInHeader)

        If OneDeliveryNoteInHeader.DeliveryNoteInrows.Count <= 0 Then
            Throw New Exception("*Nincs mit betárolni !")
        End If

        ' IsEditable is cleared before the number is drawn and the save runs, so both changes are
        ' stored by the same commit.
        OneDeliveryNoteInHeader.IsEditable = False

        ' A number is drawn from the delivery note type's generator only when the header has no
        ' document number yet, so finalizing again does not use up a new number.
        If OneDeliveryNoteInHeader.DocumentNumber = "" Then
            OneDeliveryNoteInHeader.DocumentNumber = CStr(OneDeliveryNoteInHeader.DeliveryNoteInType.NumberGenerator.GetNewNumber(OneDeliveryNoteInHeader.DeliveryNoteInType.NumberGenerator, "", ""))
        End If

        OneDeliveryNoteInHeader.Save()
        xOS.CommitChanges()
        View.Close()
    End Sub
#End Region

#Region "aStorno_DeliveryNoteIn_Execute"
    ''' <summary>
    ''' Cancels a delivery note, but only if none of its rows has stored quantity on a storage-in
    ''' document. Otherwise it raises an error through GeneralFunction and changes nothing.
    ''' </summary>
    Private Sub aStorno_DeliveryNoteIn_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aStorno_DeliveryNoteIn.Execute
        Dim xOS As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)
        Dim Header As DeliveryNoteInHeader = CType(View.SelectedObjects(0), DeliveryNoteInHeader)

        Dim IsStorno As Boolean = False

        Dim queryStorageInRows As XPQuery(Of StorageInRows) = New XPQuery(Of StorageInRows)(xOS.Session)


        ' Groups storage-in rows that belong to this header by delivery row and sums their QTT.
        ' The result is one entry per delivery row that has any stored quantity.
        Dim SumStorageInRows = From _SIR In queryStorageInRows
                        Where _SIR.DeliveryNoteInRows.DeliveryNoteInHeader Is Header
                        Group By _SIR.DeliveryNoteInRows
                        Into g = Group
                        Select DeliveryNoteInRows,
                        QTT_Sum = g.Sum(Function(inv) inv.QTT)


        ' Order quantities are released and the order links cleared only after the check, in
        ' the branch that cancels the header, and are persisted by the commit there.
        For Each OneDeliveryNoteInRows As DeliveryNoteInRows In Header.DeliveryNoteInrows
            ' The query is deferred, so each pass of this inner loop runs it again. A nonzero sum
            ' for the matching Oid sets IsStorno, which here means stored quantity was found.
            For Each OneSumStorageInRows In SumStorageInRows
                If OneSumStorageInRows.DeliveryNoteInRows.Oid = OneDeliveryNoteInRows.Oid And (OneSumStorageInRows.QTT_Sum <> 0) Then
                    IsStorno = True
                    Exit For
                End If
            Next

        Next

        ' If nothing has been stored, each linked order row gets this row's QTT back and the link
        ' is cleared. The header is then flagged as cancelled, committed and closed.
        If IsStorno = False Then
            For Each OneDeliveryNoteInRows As DeliveryNoteInRows In Header.DeliveryNoteInrows
                If OneDeliveryNoteInRows.OrderOutRows IsNot Nothing Then
                    OneDeliveryNoteInRows.OrderOutRows.QTT_DeliveryNoteIn -= OneDeliveryNoteInRows.QTT
                    OneDeliveryNoteInRows.OrderOutRows = Nothing
                End If
            Next
            Header.IsStorno = True
            Header.Save()
            xOS.CommitChanges()
            View.Close()
        Else
            GeneralFunction.ThrowNewException("Erről a széllítólevélről már készült betárolás.")
        End If

    End Sub
#End Region

#Region "aGenerateStorageIn_From_DeliveryNoteInRows"

    ''' <summary>
    ''' Builds the popup for storing delivery rows. It uses a fresh object space and creates a
    ''' staging header with one staging row for each delivery row that still has unstored quantity,
    ''' then shows that header as the popup's detail view.
    ''' </summary>
    Private Sub aGenerateStorageIn_From_DeliveryNoteInRows_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aGenerateStorageIn_From_DeliveryNoteInRows.CustomizePopupWindowParams
        Dim NoCarbagePackets As ArrayList = New ArrayList


        Try
            Dim xos As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            ' The selected header is reloaded into the new object space so that it can be linked
            ' to the staging objects created there.
            Dim Header As DeliveryNoteInHeader = xos.GetObject(Of DeliveryNoteInHeader)(CType(Me.View.SelectedObjects(0), DeliveryNoteInHeader))


            Dim newStorageInfromDeliveryNoteInRowsHeader As StorageInfromDeliveryNoteInRowsHeader = New StorageInfromDeliveryNoteInRowsHeader(xos.Session)
            Dim QTT_Already_Set As Double = 0

            newStorageInfromDeliveryNoteInRowsHeader.DeliveryNoteInHeader = Header
            newStorageInfromDeliveryNoteInRowsHeader.DateCreation = GeneralFunction.GetSQLTime(xos.Session)

            Dim queryStorageInRows As XPQuery(Of StorageInRows) = New XPQuery(Of StorageInRows)(xos.Session)
            ' Sums the quantities already stored for each delivery row of this header. It is the
            ' same grouping as in the cancel handler.
            Dim SumStorageInRows = From _SIR In queryStorageInRows
                        Where _SIR.DeliveryNoteInRows.DeliveryNoteInHeader Is Header
                        Group By _SIR.DeliveryNoteInRows
                        Into g = Group
                        Select DeliveryNoteInRows,
                        QTT_Sum = g.Sum(Function(inv) inv.QTT)

            For Each DeliveryNoteInRow As DeliveryNoteInRows In Header.DeliveryNoteInrows
                QTT_Already_Set = 0

                ' DSRow is declared As Object, so its DeliveryNoteInRows and QTT_Sum members are
                ' resolved at run time. A row with no stored quantity keeps QTT_Already_Set at 0.
                For Each DSRow As Object In SumStorageInRows
                    If DSRow.DeliveryNoteInRows.Oid = DeliveryNoteInRow.Oid Then
                        QTT_Already_Set = DSRow.QTT_Sum
                    End If
                Next

                ' Only unstored quantity is offered. Example: QTT 50 with 30 already stored gives
                ' a staging row with QTT_Process and QTT_Max both 20. If 50 is already stored, no
                ' row is created.
                If DeliveryNoteInRow.QTT > QTT_Already_Set Then
                    Dim newStorageInfromDeliveryNoteInRowsRows As StorageInfromDeliveryNoteInRowsRows = New StorageInfromDeliveryNoteInRowsRows(xos.Session)

                    newStorageInfromDeliveryNoteInRowsRows.DeliveryNoteInRows = DeliveryNoteInRow
                    newStorageInfromDeliveryNoteInRowsRows.StorageInfromDeliveryNoteInRowsHeader = newStorageInfromDeliveryNoteInRowsHeader
                    newStorageInfromDeliveryNoteInRowsRows.QTT_Process = DeliveryNoteInRow.QTT - QTT_Already_Set
                    ' QTT_Max records the ceiling that the execute handler checks QTT_Process
                    ' against after the user has edited it.
                    newStorageInfromDeliveryNoteInRowsRows.QTT_Max = newStorageInfromDeliveryNoteInRowsRows.QTT_Process

                    ' Products whose unit short name is "zsák" and whose parent product group is
                    ' named "VETŐ" need a weight and a packet number. Rows missing either are
                    ' collected here so they can be reported.
                    If newStorageInfromDeliveryNoteInRowsRows.DeliveryNoteInRows.Products.Units.ShortName = "zsák" AndAlso newStorageInfromDeliveryNoteInRowsRows.DeliveryNoteInRows.Products.ProductGroups.Parent IsNot Nothing AndAlso newStorageInfromDeliveryNoteInRowsRows.DeliveryNoteInRows.Products.ProductGroups.Parent.Name = "VETŐ" Then

                        ' The check is repeated in the finalize-and-store popup, so a change to
                        ' the rule belongs in both places.
                        If DeliveryNoteInRow.Weight = 0 Or String.IsNullOrEmpty(DeliveryNoteInRow.PacketNumber) Then
                            NoCarbagePackets.Add(DeliveryNoteInRow.Products)
                        End If

                    End If
                End If

            Next

            ' The commit runs before the Finally block, so the staging header and rows are saved
            ' even when the missing-data list then stops the popup with an exception.
            xos.CommitChanges()
            e.View = Application.CreateDetailView(xos, newStorageInfromDeliveryNoteInRowsHeader, False)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            ' Any collected products are listed one per line as product number and short name, and
            ' UserFriendlyException shows the text to the user. Because it is thrown from Finally,
            ' it replaces the normal end of the handler.
            If NoCarbagePackets.Count > 0 Then
                Dim LocalMessage = ("A következő szállítólevélről az alábbi sorok nem tárolhatóak be :" & Chr(13) & Chr(10))
                For Each onecarbage As Products In NoCarbagePackets
                    LocalMessage += (Chr(13) & Chr(10) & onecarbage.ProductNumber & "    /    " & onecarbage.ShortName & Chr(13) & Chr(10))
                Next
                LocalMessage += ((Chr(13) & Chr(10) & "mert NINCS megadva a KÖTEGSZÁM vagy a SÚLY!"))

                Throw New UserFriendlyException(LocalMessage)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Turns the staging rows selected in the popup into a finalized storage-in document. It locks
    ''' the stock totals first, reserves each row's quantity, then moves it to free stock and writes
    ''' a move event for each row.
    ''' </summary>
    Private Sub aGenerateStorageIn_From_DeliveryNoteInRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aGenerateStorageIn_From_DeliveryNoteInRows.Execute
        Dim xos As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

        ' A separate UnitOfWork on the same data layer holds the lock record, so taking and
        ' releasing the lock does not depend on the main object space's commit.
        Dim uw As UnitOfWork = New UnitOfWork(xos.Session.DataLayer)
        Dim uu As User = xos.GetObject(Of User)(TryCast(SecuritySystem.CurrentUser, User))

        Try
            Dim Header As DeliveryNoteInHeader = xos.GetObject(Of DeliveryNoteInHeader)(TryCast(Me.View.SelectedObjects(0), DeliveryNoteInHeader))


            ' LockObject returns False when another user already holds the lock. The lock record,
            ' stored under the type name with the "--" suffix, is then loaded to show who holds it
            ' and since when. Exit Sub still runs the Finally block.
            If LockingModule.LockObject(uw, GetType(StorageComputed), "-", uu) = False Then
                Dim LO As LockingObject = xos.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name & "--"))
                Dim LocalMessage = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking")
                Dim LocalMessageHeader = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError")

                MsgBox(String.Format(LocalMessage, LO.User.FullName, LO.ObjectCreated), MsgBoxStyle.Information, LocalMessageHeader)
                Exit Sub
            End If


            ' The popup's staging header is reloaded by key into this handler's object space, and
            ' its chosen storage is copied onto the loaded copy.
            Dim _StorageInFromDeliveryNoteHeader = xos.GetObjectByKey(Of StorageInfromDeliveryNoteInRowsHeader)(TryCast(e.PopupWindow.View.SelectedObjects(0), StorageInfromDeliveryNoteInRowsHeader).Oid)
            _StorageInFromDeliveryNoteHeader.Storage = xos.GetObjectByKey(Of Storage)(TryCast(e.PopupWindow.View.SelectedObjects(0), StorageInfromDeliveryNoteInRowsHeader).Storage.Oid)

            Dim LPE As DevExpress.ExpressApp.Editors.ListPropertyEditor
            LPE = CType(TryCast(e.PopupWindow.View, DetailView).FindItem("StorageInfromDeliveryNoteInRowsRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor)

            Dim IsQttSizeLimitExceed As Boolean = False
            Dim ActualSRow As StorageInfromDeliveryNoteInRowsRows

            For Each OneSRow As StorageInfromDeliveryNoteInRowsRows In LPE.ListView.SelectedObjects
                ActualSRow = OneSRow

                ' The first selected row whose QTT_Process is above QTT_Max is reset to the
                ' maximum and the run stops. Example: max 20 and entered 25 gives 20 and a
                ' message, and nothing is committed.
                If ActualSRow.QTT_Process > ActualSRow.QTT_Max Then
                    ActualSRow.QTT_Process = ActualSRow.QTT_Max
                    IsQttSizeLimitExceed = True
                    Exit For
                End If

            Next

            If IsQttSizeLimitExceed = True Then
                Throw New Exception("*Volt olyan szándék megadva ami több mint amit be lehet tárolni, így az értéke visszaállítódott a maximális értékre!")
            End If


            ' The new storage-in header takes its storage and move type from the popup. Its
            ' document number comes from the chosen storage's incoming number generator.
            Dim newStorageInHeader As StorageInHeader = New StorageInHeader(xos.Session)
            With newStorageInHeader
                .IsEditable = False
                .Storage = xos.GetObject(Of Storage)(TryCast(e.PopupWindow.View.SelectedObjects(0), StorageInfromDeliveryNoteInRowsHeader).Storage)
                .ObjectCreated = GeneralFunction.GetSQLTime(xos.Session)
                .StorageMoveType = xos.GetObject(Of StorageMoveType)(TryCast(e.PopupWindow.View.SelectedObjects(0), StorageInfromDeliveryNoteInRowsHeader).StorageMoveType)
                .DocumentNumber = CStr(newStorageInHeader.Storage.NumberGeneratorIn.GetNewNumber(newStorageInHeader.Storage.NumberGeneratorIn, "", ""))
            End With

            ' Selected rows are numbered from 1 in selection order to give the storage-in
            ' RowIndex.
            For OneCountInt As Integer = 0 To LPE.ListView.SelectedObjects.Count - 1
                ' InTransaction evaluation also finds StorageComputed objects created earlier in
                ' this loop but not yet committed. Without it, two rows for the same product would
                ' each create their own total.
                Dim _StorageComputed As StorageComputed = xos.Session.FindObject(Of StorageComputed)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("Products=? and Storage=?", xos.GetObject(LPE.ListView.SelectedObjects(OneCountInt).DeliveryNoteInRows.Products), xos.GetObject(Of Storage)(_StorageInFromDeliveryNoteHeader.Storage)))
                Dim QTTReservedInSet As Double = 0

                ' SelectedObjects returns objects, so the member accesses on the row in this loop
                ' are late bound. The quantity taken is the user-edited QTT_Process.
                QTTReservedInSet = TryCast(LPE.ListView.SelectedObjects(OneCountInt), StorageInfromDeliveryNoteInRowsRows).QTT_Process
                If _StorageComputed Is Nothing Then
                    _StorageComputed = xos.CreateObject(Of StorageComputed)()
                    With _StorageComputed
                        .Storage = _StorageInFromDeliveryNoteHeader.Storage
                        .Products = xos.GetObject(LPE.ListView.SelectedObjects(OneCountInt).DeliveryNoteInRows.Products)
                    End With
                End If

                With xos.CreateObject(Of StorageInRows)()
                    .DeliveryNoteInRows = xos.GetObject(LPE.ListView.SelectedObjects(OneCountInt).DeliveryNoteInRows)
                    .StorageInHeader = newStorageInHeader
                    .Products = xos.GetObject(LPE.ListView.SelectedObjects(OneCountInt).DeliveryNoteInRows.Products)
                    .QTT_Will = QTTReservedInSet
                    .RowIndex = OneCountInt + 1
                End With

                ' The row's quantity is first added to the reserved amount. The next loop takes it
                ' back out of reserved and adds it to free.
                _StorageComputed.QTTReservedIn += QTTReservedInSet

            Next


            ' Books each new row. Its planned QTT_Will becomes QTT, free stock rises and reserved
            ' stock falls by the same amount. A move event records free stock before and after,
            ' for example free 100 plus 20 gives After 120 and Before 100.
            For Each _StorageInRows As StorageInRows In newStorageInHeader.StorageInRows
                ' The True argument makes this lookup see the uncommitted totals created or
                ' changed in the loop above.
                Dim _StorageComputed As StorageComputed = xos.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?", _StorageInRows.Products, newStorageInHeader.Storage), True)
                Dim newStorageMoveEvents As StorageMoveEvents = New StorageMoveEvents(xos.Session)

                If _StorageInRows.QTT_Will > 0 Then
                    _StorageInRows.QTT = _StorageInRows.QTT_Will
                    _StorageComputed.QTTFree += _StorageInRows.QTT_Will
                    _StorageComputed.QTTReservedIn -= _StorageInRows.QTT_Will

                    newStorageMoveEvents.StorageInRows = _StorageInRows
                    newStorageMoveEvents.QTT = _StorageInRows.QTT

                    newStorageMoveEvents.QTT_Free_After = _StorageComputed.QTTFree
                    newStorageMoveEvents.QTT_Free_Before = newStorageMoveEvents.QTT_Free_After - newStorageMoveEvents.QTT

                    newStorageMoveEvents.MoveEventsType = eMoveEventsType.StorageInFinal
                    newStorageMoveEvents.ExecutionDate = _StorageInRows.StorageInHeader.CreateDate


                    ' QTT_Will is cleared once booked, so nothing is left pending on the row.
                    _StorageInRows.QTT_Will = 0
                End If

            Next

            ' The storage-in is locked and finalized, and the delivery note header is made
            ' read-only, all in the same commit as the stock changes.
            newStorageInHeader.IsEditable = False
            newStorageInHeader.IsFinalized = True
            Header.IsEditable = False

            xos.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))

        Finally
            ' The lock is released and both work units are disposed whether the run succeeded,
            ' failed or left early.
            LockingModule.UnLockObject(uw, GetType(StorageComputed), "-", uu)
            uw.Dispose()
            xos.Dispose()
        End Try
    End Sub

#End Region

#Region "aFinalize_And_Storage_DeliveryNoteIn"

    ''' <summary>
    ''' Prepares the finalize-and-store popup. It creates an empty DeliveryNoteInToStorageInHeader
    ''' in a fresh object space for the user to choose storage, move type and registry option. It
    ''' applies the same weight and packet number check as the other storage-in popup.
    ''' </summary>
    Private Sub aFinalize_And_Storage_DeliveryNoteIn_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aFinalize_And_Storage_DeliveryNoteIn.CustomizePopupWindowParams
        Dim NoCarbagePackets As ArrayList = New ArrayList

        Try
            Dim xos_DeliveryNoteIn As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            Dim xos As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)


            Dim _DeliveryNoteInToStorageInHeader As DeliveryNoteInToStorageInHeader = xos.CreateObject(Of DeliveryNoteInToStorageInHeader)()
            Dim _DeliveryNoteInHeader As DeliveryNoteInHeader = xos.GetObject(Of DeliveryNoteInHeader)(TryCast(Me.View.SelectedObjects(0), DeliveryNoteInHeader))

            For Each DeliveryNoteInRow As DeliveryNoteInRows In _DeliveryNoteInHeader.DeliveryNoteInrows
                ' The unit "zsák" and parent group "VETŐ" rule is the same as in the other
                ' storage-in popup.
                If DeliveryNoteInRow.Products.Units.ShortName = "zsák" AndAlso DeliveryNoteInRow.Products.ProductGroups.Parent IsNot Nothing AndAlso DeliveryNoteInRow.Products.ProductGroups.Parent.Name = "VETŐ" Then

                    If DeliveryNoteInRow.Weight = 0 Or String.IsNullOrEmpty(DeliveryNoteInRow.PacketNumber) Then
                        NoCarbagePackets.Add(DeliveryNoteInRow.Products)
                    End If

                End If
            Next


            ' The object is shown in a named detail view. The execute handler reads storage, move
            ' type and IsRegistry back from it.
            e.View = Application.CreateDetailView(xos, "DeliveryNoteInToStorageInHeader_DetailView", False, _DeliveryNoteInToStorageInHeader)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            If NoCarbagePackets.Count > 0 Then
                Dim LocalMessage = ("A következő szállítólevélről az alábbi sor(ok) nem tárolhatóak be :" & Chr(13) & Chr(10))
                For Each onecarbage As Products In NoCarbagePackets
                    LocalMessage += (Chr(13) & Chr(10) & onecarbage.ProductNumber & "    /    " & onecarbage.ShortName & Chr(13) & Chr(10))
                Next
                LocalMessage += ((Chr(13) & Chr(10) & "mert NINCS megadva a KÖTEGSZÁM vagy a SÚLY!"))
                Throw New UserFriendlyException(LocalMessage)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Stores the whole delivery note in one step. It picks the rows that can be stored, locks the
    ''' stock totals, creates and books a storage-in document in the view's own object space, and
    ''' can then open a registry header and a report preview.
    ''' </summary>
    Private Sub aFinalize_And_Storage_DeliveryNoteIn_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aFinalize_And_Storage_DeliveryNoteIn.Execute
        ' New storage-in objects are created in the delivery note view's object space, so one
        ' commit saves them together with the header's read-only flag. The extra object space
        ' serves the lock lookup and the user.
        Dim xos_DeliveryNoteIn As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim xos As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

        Dim uw As UnitOfWork = New UnitOfWork(xos.Session.DataLayer)
        Dim uu As User = xos.GetObject(Of User)(TryCast(SecuritySystem.CurrentUser, User))

        Dim _DeliveryNoteInHeader As DeliveryNoteInHeader = TryCast(Me.View.SelectedObjects(0), DeliveryNoteInHeader)


        Try

            Dim _DeliveryNoteInToStorageInHeader As DeliveryNoteInToStorageInHeader = TryCast(e.PopupWindow.View.SelectedObjects(0), DeliveryNoteInToStorageInHeader)
            Dim _StorageInHeader As StorageInHeader
            Dim _DeliveryNoteInRow As DeliveryNoteInRows

            Dim _StorageInRows As StorageInRows

            If _DeliveryNoteInHeader.DeliveryNoteInrows.Count <= 0 Then
                Throw New Exception("*A szállítólevélnek nincs egyetlen sora sem!")
            End If

            Dim _ActualStorageComputed As StorageComputed

            Dim IsDeliveryNoteInRowsAviable As ArrayList = New ArrayList()
            ' A row linked to an order is stored only if its QTT is above 0 and not above the
            ' ordered QTT. For example, ordered 10 with a row of 12 is skipped. Rows without an
            ' order link are always taken.
            For Each DeliveryNoteInRow As DeliveryNoteInRows In _DeliveryNoteInHeader.DeliveryNoteInrows
                If Not DeliveryNoteInRow.OrderOutRows Is Nothing Then
                    If DeliveryNoteInRow.QTT > 0 And DeliveryNoteInRow.QTT <= DeliveryNoteInRow.OrderOutRows.QTT Then
                        IsDeliveryNoteInRowsAviable.Add(DeliveryNoteInRow)
                    End If
                Else
                    IsDeliveryNoteInRowsAviable.Add(DeliveryNoteInRow)
                End If
            Next

            If IsDeliveryNoteInRowsAviable.Count = 0 Then
                Throw New Exception("*A szállítólevélnek nincs egyetlen olyan sora sem, melyet be lehetne tárolni!")
            End If

            ' Same lock on stock totals as in the other storage-in path. If another user holds it,
            ' their name and lock time are shown and the handler leaves, which still runs Finally.
            If LockingModule.LockObject(uw, GetType(StorageComputed), "-", uu) = False Then
                Dim LO As LockingObject = xos.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name & "--"))
                Dim LocalMessage = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking")
                Dim LocalMessageHeader = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError")

                MsgBox(String.Format(LocalMessage, LO.User.FullName, LO.ObjectCreated), MsgBoxStyle.Information, LocalMessageHeader)
                Exit Sub
            End If

            _StorageInHeader = xos_DeliveryNoteIn.CreateObject(Of StorageInHeader)()
            _StorageInHeader.Active = True
            _StorageInHeader.CreateDate = GeneralFunction.GetSQLTime(xos_DeliveryNoteIn.Session)
            ' Storage and move type are reloaded by Oid from the popup's object space into the
            ' view's object space, so the new header refers to objects of its own session.
            _StorageInHeader.Storage = xos_DeliveryNoteIn.GetObjectByKey(Of Storage)(_DeliveryNoteInToStorageInHeader.Storage.Oid)
            _StorageInHeader.StorageMoveType = xos_DeliveryNoteIn.GetObjectByKey(Of StorageMoveType)(_DeliveryNoteInToStorageInHeader.StorageMoveType.Oid)

            For Each _DeliveryNoteInRow In IsDeliveryNoteInRowsAviable
                _StorageInRows = xos_DeliveryNoteIn.CreateObject(Of StorageInRows)()
                With _StorageInRows

                    .Active = True
                    .DeliveryNoteInRows = _DeliveryNoteInRow
                    .PacketNumber = _DeliveryNoteInRow.PacketNumber
                    .Products = _DeliveryNoteInRow.Products

                    .QTT_Will = _DeliveryNoteInRow.QTT

                    ' RowIndex is set from the count before StorageInHeader is assigned a few
                    ' lines later. The count therefore grows by one per row, and the rows are
                    ' numbered 1, 2, 3 in order.
                    .RowIndex = _StorageInHeader.StorageInRows.Count + 1
                    .SerialNumber = ""
                    .StorageInHeader = _StorageInHeader
                    .Storage = _StorageInHeader.Storage

                    .Weight = _DeliveryNoteInRow.Weight
                    .WeightMode = _DeliveryNoteInRow.WeightMode

                End With

                ' The lookup includes uncommitted objects, so a second row for the same product
                ' and storage adds to the total created for the first row instead of creating
                ' another.
                _ActualStorageComputed = xos_DeliveryNoteIn.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?", _StorageInRows.Products, _StorageInHeader.Storage), True)

                If _ActualStorageComputed Is Nothing Then
                    _ActualStorageComputed = xos_DeliveryNoteIn.CreateObject(Of StorageComputed)()
                    With _ActualStorageComputed
                        .Storage = _StorageInHeader.Storage
                        .Products = _DeliveryNoteInRow.Products
                        ' A new total starts with this row's quantity reserved, and an existing
                        ' one adds to it. Either way, the next loop moves the amount from reserved
                        ' to free.
                        .QTTReservedIn = _DeliveryNoteInRow.QTT
                    End With
                Else
                    _ActualStorageComputed.QTTReservedIn += _DeliveryNoteInRow.QTT
                End If

            Next


            ' Books each row exactly as the other storage-in path does: reserved goes to free, and
            ' a move event records free stock before and after.
            For Each strIn As StorageInRows In _StorageInHeader.StorageInRows
                Dim strC As StorageComputed = xos_DeliveryNoteIn.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products=? and Storage=?", strIn.Products, _StorageInHeader.Storage), True)
                Dim newStorageMoveEvents = New StorageMoveEvents(xos_DeliveryNoteIn.Session)

                If strIn.QTT_Will > 0 Then
                    strIn.QTT = strIn.QTT_Will
                    strC.QTTFree += strIn.QTT_Will
                    strC.QTTReservedIn -= strIn.QTT_Will

                    newStorageMoveEvents.StorageInRows = strIn
                    newStorageMoveEvents.QTT = strIn.QTT

                    newStorageMoveEvents.QTT_Free_After = strC.QTTFree
                    newStorageMoveEvents.QTT_Free_Before = newStorageMoveEvents.QTT_Free_After - newStorageMoveEvents.QTT

                    newStorageMoveEvents.MoveEventsType = eMoveEventsType.StorageInFinal
                    newStorageMoveEvents.ExecutionDate = strIn.StorageInHeader.CreateDate

                    strIn.QTT_Will = 0
                End If
            Next

            _StorageInHeader.IsEditable = False
            _StorageInHeader.IsFinalized = True

            _DeliveryNoteInHeader.IsEditable = False

            ' One commit saves the storage-in header and rows, the stock totals, the move events
            ' and the delivery note's read-only flag.
            xos_DeliveryNoteIn.CommitChanges()

            ' When the popup asked for a registry, a new registry header in a separate object
            ' space is pre-filled with the note's customers and the registry type taken from the
            ' note's type. That header is then shown after the popup closes.
            If _DeliveryNoteInToStorageInHeader.IsRegistry = True Then
                Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
                Dim newRegistryHeader As RegistryHeader = New RegistryHeader(objectSpace.Session)
                With newRegistryHeader
                    .CustomersFrom = objectSpace.GetObject(_DeliveryNoteInHeader.CustomersFrom)
                    .Customers = objectSpace.GetObject(_DeliveryNoteInHeader.Customers)
                    .RegistryType = objectSpace.GetObject(_DeliveryNoteInHeader.DeliveryNoteInType.RegistryType)
                End With

                e.ShowViewParameters.CreatedView = Application.CreateDetailView(objectSpace, newRegistryHeader)

            End If

            ' If the storage has an incoming report, it is loaded by Oid and previewed, filtered
            ' to this storage-in's document number. Without a report, no preview is shown.
            Dim rd As DevExpress.Persistent.BaseImpl.ReportData = Nothing
            If _StorageInHeader.Storage.ReportIn IsNot Nothing Then
                rd = xos_DeliveryNoteIn.FindObject(Of DevExpress.Persistent.BaseImpl.ReportData)(CriteriaOperator.Parse("Oid=?", CType(_StorageInHeader.Storage.ReportIn, XPObject).Oid), True)
            End If
            If rd Is Nothing Or _StorageInHeader Is Nothing Then
            Else
                Me.Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController).ShowPreview(rd, CriteriaOperator.Parse("StorageInHeader.DocumentNumber =?", _StorageInHeader.DocumentNumber), True)
            End If

            Me.View.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            ' All locks held by this user are released in the lock work unit before it and the
            ' extra object space are disposed.
            LockingModule.ReleaseAllLocking(uw, uu)
            uw.Dispose()
            xos.Dispose()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Progress events for the recalculation below: InitWork gives the range and step, DoWork is
    ''' raised once per item, and FinalWork is raised after the commit.
    ''' </summary>
    Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Event DoWork()
    Event FinalWork()

    ''' <summary>
    ''' Recalculates unit prices of delivery rows from their linked registry amounts. It then
    ''' refreshes average and minimum prices on every stock total of each affected product and
    ''' commits once at the end.
    ''' </summary>
    Private Sub aRecalculateDeliveryNoteInRowsSumPrice_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aRecalculateDeliveryNoteInRowsSumPrice.Execute
        Dim xOS As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim a_DeliveryNoteInRRFC As DeliveryNoteInRRFC

        ' The range runs from 1 to the number of selected objects with a step of 1, matching one
        ' DoWork per object.
        RaiseEvent InitWork(1, 1, Me.View.SelectedObjects.Count)

        For Each a_DeliveryNoteInRRFC In Me.View.SelectedObjects
            RaiseEvent DoWork()

            ' For HUF registries, the HUF list price is the amount divided by QTT, rounded to 2
            ' decimals away from zero. For example, 1000 over 3 gives 333.33. Foreign price and
            ' both discount prices are set to 0.
            If (a_DeliveryNoteInRRFC.RegistryRowsFinancialControlling.RegistryHeader.F_CurrencyName.ShortName = "HUF") Then
                ' A row with QTT 0 keeps its prices, which avoids dividing by zero.
                If a_DeliveryNoteInRRFC.DeliveryNoteInRows.QTT <> 0 Then
                    a_DeliveryNoteInRRFC.DeliveryNoteInRows.ListPriceHUF = Math.Round(a_DeliveryNoteInRRFC.RegistryRowsFinancialControlling.Amount / a_DeliveryNoteInRRFC.DeliveryNoteInRows.QTT, 2, MidpointRounding.AwayFromZero)
                    a_DeliveryNoteInRRFC.DeliveryNoteInRows.ListPriceDEV = 0
                    a_DeliveryNoteInRRFC.DeliveryNoteInRows.DiscountPriceDEV = 0
                    a_DeliveryNoteInRRFC.DeliveryNoteInRows.DiscountPriceHUF = 0
                End If
            Else
                ' For other currencies the HUF price is computed the same way, and the foreign
                ' price is the HUF price divided by the rate. For example, 1000 over 4 gives
                ' 250.00, and at rate 400 that gives 0.625, rounded to 0.63. A zero rate leaves
                ' the prices unchanged.
                If a_DeliveryNoteInRRFC.DeliveryNoteInRows.QTT <> 0 Then
                    If a_DeliveryNoteInRRFC.RegistryRowsFinancialControlling.RegistryHeader.F_CurrencyRate <> 0 Then
                        a_DeliveryNoteInRRFC.DeliveryNoteInRows.ListPriceHUF = Math.Round(a_DeliveryNoteInRRFC.RegistryRowsFinancialControlling.Amount / a_DeliveryNoteInRRFC.DeliveryNoteInRows.QTT, 2, MidpointRounding.AwayFromZero)
                        a_DeliveryNoteInRRFC.DeliveryNoteInRows.ListPriceDEV = Math.Round(a_DeliveryNoteInRRFC.DeliveryNoteInRows.ListPriceHUF / a_DeliveryNoteInRRFC.RegistryRowsFinancialControlling.RegistryHeader.F_CurrencyRate, 2, MidpointRounding.AwayFromZero)
                        a_DeliveryNoteInRRFC.DeliveryNoteInRows.DiscountPriceDEV = 0
                        a_DeliveryNoteInRRFC.DeliveryNoteInRows.DiscountPriceHUF = 0
                    End If
                End If
            End If

            ' Every stock total of the row's product is recalculated, across all storages, so its
            ' average and minimum prices take in the new list price.
            Dim storagecomputedCollection As XPCollection(Of StorageComputed) = New XPCollection(Of StorageComputed)(xOS.Session, CriteriaOperator.Parse("Products=?", a_DeliveryNoteInRRFC.DeliveryNoteInRows.Products))

            For Each _StorageComputed As StorageComputed In storagecomputedCollection
                _StorageComputed.RecalculateAveragePrice()
                _StorageComputed.RecalculateMinimumPrice()
            Next

        Next

        ' All price changes from the loop are saved in one commit, and FinalWork is raised only
        ' afterwards.
        xOS.CommitChanges()
        RaiseEvent FinalWork()
    End Sub


End Class

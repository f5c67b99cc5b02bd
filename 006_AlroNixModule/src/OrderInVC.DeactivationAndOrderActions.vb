' Resets action and controller state when this controller leaves a view, and implements the
' order-in actions: finalize, storno, row reordering, price and order recalculation, transfer
' quantities, and two storage-out popups. OnDeactivated branches on View.Id, toggles the Active
' item under an empty key on standard controllers and on this controller's own actions, and
' detaches event handlers used by those views. The action handlers treat View.SelectedObjects(0)
' as the current header or row, change it through the view's XPObjectSpace and commit. The two
' popup handlers build their views in a separately created object space, so popup edits stay apart
' from the order's pending changes.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo


Partial Public Class OrderInVC
    Inherits ViewController

    ''' <summary>
    ''' Each If compares View.Id with one specific view, so only the block for the closing view
    ''' runs. Every Active item uses the empty-string key, so a later True or False for the same
    ''' action replaces an earlier one.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "OrderInHeader_OrderInRows_ListView" Then
            ' Restores the standard delete, link/unlink, new and clone commands for the rows list
            ' view by setting the empty key back to True.
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
            ' The casts expect a nested list view whose CollectionSource is a
            ' PropertyCollectionSource; any other kind makes CType throw InvalidCastException.
            Dim li As ListView = CType(View, ListView)
            Dim cs As PropertyCollectionSource = CType(li.CollectionSource, PropertyCollectionSource)
            ' Detaches the master-change handler, so a closed rows view no longer toggles
            ' aGenerateStorageOutFromOrderIn.
            RemoveHandler cs.MasterObjectChanged, AddressOf cs_MasterObjectChanged
        End If
        If View.Id = "OrderInRows_StorageComputed_Collection_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", True)
        End If
        If View.Id = "ORI_Invoice_Popup_DetailView" Then
            RemoveHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf AcceptAction_Executing
        End If
        If View.Id = "OrderInHeader_OrderInHeaderVAT_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
        End If
        If View.Id = "OrderInHeader_OrderInTo_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
        End If
        If View.Id = "OrderInHeader_ListView"
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
            ' On the header list view, delete and clone are restored while storno and back-to-edit
            ' are hidden again.
            Frame.GetController(Of OrderInVC).aStornoOrderIn.Active.SetItemValue("", False)
            Frame.GetController(Of OrderInVC).aBackToEdit_OrderInHeader.Active.SetItemValue("", False)

        End If
        If View.Id = "OrderInHeader_ListView_Editable" Then
            RemoveHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf OrderInHeader_ListView_Editable_DeleteAction_Executing
        End If
        If View.Id = "OrderInHeader_DetailView" Then
            ' Hides the actions that belong to the header detail view once it closes.
            Frame.GetController(Of OrderInVC).aRecalculateOrder.Active.SetItemValue("", False)
            Frame.GetController(Of OrderInVC).aToTable_OrderIn.Active.SetItemValue("", False)
            Frame.GetController(Of OrderInVC).aToTableD_OrderIn.Active.SetItemValue("", False)
            Frame.GetController(Of OrderInVC).aGenerateStorageOutFromOrderInFIFO.Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
            ' With nothing selected, the state-dependent actions below keep their current Active
            ' values.
            If View.SelectedObjects.Count = 0 Then

            Else
                ' A selection that is not an OrderInHeader gives Nothing here, and the property
                ' reads below would then throw NullReferenceException.
                Dim obj As OrderInHeader = TryCast(View.SelectedObjects(0), OrderInHeader)
                ' A header that is still editable and not stornoed gets finalize and storno
                ' hidden.
                If obj.IsEditable And Not obj.IsStorno Then
                    Frame.GetController(Of OrderInVC).aFinalizeOrderIn.Active.SetItemValue("", False)
                    Frame.GetController(Of OrderInVC).aStornoOrderIn.Active.SetItemValue("", False)
                End If
                ' For a finalized header the inner block first sets delete to True and then to
                ' False under the same key, so delete ends hidden, while finalize and the three
                ' save actions are shown.
                If Not obj.IsEditable Then
                    'ez le kéne tiltani mindenkinek
                    Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
                    If obj.IsEditable = False

                        Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
                        Frame.GetController(Of OrderInVC).aFinalizeOrderIn.Active.SetItemValue("", True)
                        Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", True)
                        Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", True)
                        Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", True)

                    End If

                End If
                ' Storno is offered only for a finalized header that has not already been
                ' stornoed.
                If Not obj.IsStorno AndAlso Not obj.IsEditable Then
                    Frame.GetController(Of OrderInVC).aStornoOrderIn.Active.SetItemValue("", True)
                End If
                ' A finalized header with a document number gets aGenerateStorageOutFromOrderIn
                ' hidden; cs_MasterObjectChanged shows it again under the same condition.
                If obj.DocumentNumber IsNot Nothing And Not obj.IsEditable Then
                    Frame.GetController(Of OrderInVC).aGenerateStorageOutFromOrderIn.Active.SetItemValue("", False)
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
    End Sub

    ''' <summary>
    ''' Runs the Save-context rules on the popup's selected objects when its accept action starts;
    ''' broken rules are reported by an exception, which stops the accept.
    ''' </summary>
    Private Sub AcceptAction_Executing(ByVal sender As Object, ByVal e As CancelEventArgs)
        Validator.RuleSet.ValidateAll(View.ObjectSpace, View.SelectedObjects, DefaultContexts.Save)

    End Sub
    ''' <summary>
    ''' The sender is the rows PropertyCollectionSource; a master that is missing or is not an
    ''' OrderInHeader leaves the action unchanged.
    ''' </summary>
    Private Sub cs_MasterObjectChanged(sender As Object, e As EventArgs)
        Dim master As OrderInHeader = TryCast(CType(sender, PropertyCollectionSource).MasterObject, OrderInHeader)
        If master Is Nothing Then
            Return
        End If
        If master.DocumentNumber IsNot Nothing And Not master.IsEditable Then
            Frame.GetController(Of OrderInVC).aGenerateStorageOutFromOrderIn.Active.SetItemValue("", True)
        End If
    End Sub


    ''' <summary>
    ''' Finalizes the header by clearing IsEditable and committing at once, then runs refresh only
    ''' when the refresh action is enabled, so the view shows the committed state.
    ''' </summary>
    Private Sub aFinalizeOrderIn_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aFinalizeOrderIn.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim OHead As OrderInHeader = TryCast(View.SelectedObjects(0), OrderInHeader)
        OHead.IsEditable = False
        os.CommitChanges()
        If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
            Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If


    End Sub
    ''' <summary>
    ''' Stornoes the selected header, in this order. If any storage-out row points to one of its
    ''' order rows and belongs to a finalized storage-out header, it throws. Otherwise it deletes
    ''' every storage-out row linked to each order row, marks the header IsStorno, and commits it
    ''' all together.
    ''' </summary>
    Private Sub aStornoOrderIn_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aStornoOrderIn.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim OHead As OrderInHeader = TryCast(View.SelectedObjects(0), OrderInHeader)
        Dim OSR As OrderInRows

        'ha nincs véglegesítve  nincs hozzá kötve szállítólevél csak akkor törlünk
        Dim SOServ As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim crit2 As CriteriaOperator
        ' The criterion goes from a storage-out row to its order row's header and to its
        ' storage-out header; OHead and False fill the two ? placeholders in order.
        crit2 = CriteriaOperator.Parse("OrderInRows.OrderInHeader=? And StorageOutHeader.IsEditable=?", OHead, False)
        Dim sout As StorageOutRows = SOServ.FindObject(Of StorageOutRows)(crit2)
        If sout Is Nothing Then
            For Each OSR In OHead.OrderInRows
                Dim coll3 As XPCollection
                ' Loads all storage-out rows that reference this order row in the object space's
                ' session, so their deletion is part of the commit below.
                coll3 = New XPCollection(os.Session, GetType(StorageOutRows), CriteriaOperator.Parse("OrderInRows=?", OSR), New DevExpress.Xpo.SortProperty() {})

                If coll3.Count > 0 Then
                    os.Session.Delete(coll3)
                End If
            Next
            'ha van, akkor nem
        Else
            ' The exception is thrown before any delete or flag change, so a blocked storno leaves
            ' the order unchanged.
            Throw New Exception("*Nem stornózható! A rendeléshez már tartozik véglegesített kitárolás!")
        End If
        OHead.IsStorno = True
        OHead.Save()
        os.CommitChanges()
    End Sub
    ''' <summary>
    ''' Moves the selected row up one place by swapping RowIndex with the row just above it; for
    ''' example selected 3 and neighbour 2 become 2 and 3.
    ''' </summary>
    Private Sub aUp_OrderIn_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aUp_OrderIn.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim Ocurrent As OrderInHeader
        Dim OSR As OrderInRows
        ' An empty selection fails on index 0, and a non-row selection gives Nothing so reading
        ' OrderInHeader fails; the Catch turns both into a user-facing exception.
        Try
            OSR = TryCast(View.SelectedObjects(0), OrderInRows)
            Ocurrent = OSR.OrderInHeader
        Catch
            Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
        End Try


        ' A row at index 0 is already first and nothing happens. If no row holds the index just
        ' below, the indices stay as they are, but the row is still saved and committed.
        If OSR.RowIndex > 0 Then
            Dim Ell As OrderInRows
            For Each m As OrderInRows In Ocurrent.OrderInRows
                If m.RowIndex = OSR.RowIndex - 1 Then
                    Ell = m
                    Exit For
                End If
            Next
            If Ell IsNot Nothing Then
                OSR.RowIndex -= 1
                Ell.RowIndex += 1
            End If
            If Ell IsNot Nothing Then Ell.Save()
            OSR.Save()
            os.CommitChanges()
            ' Refresh re-reads the rows so the list shows the new order.
            View.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Moves the selected row down one place by swapping RowIndex with the row just below it.
    ''' </summary>
    Private Sub aDown_OrderIn_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aDown_OrderIn.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim OCurrent As OrderInHeader
        Dim OSR As OrderInRows
        Try
            OSR = TryCast(View.SelectedObjects(0), OrderInRows)
            OCurrent = OSR.OrderInHeader
        Catch
            Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
        End Try

        ' The bound expects indices 0 to Count-1; with 4 rows, index 3 is last and is left in
        ' place.
        If OSR.RowIndex < OCurrent.OrderInRows.Count - 1 Then
            Dim Ell As OrderInRows
            For Each m As OrderInRows In OCurrent.OrderInRows
                If m.RowIndex = OSR.RowIndex + 1 Then
                    Ell = m
                    Exit For
                End If
            Next
            If Ell IsNot Nothing Then
                OSR.RowIndex += 1
                Ell.RowIndex -= 1
            End If
            If Ell IsNot Nothing Then Ell.Save()
            OSR.Save()
            os.CommitChanges()
            View.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Builds a popup that lists storages able to supply the selected row's product. These are
    ''' storages whose StorageComputed record for that product has QTTFree above zero and whose
    ''' storage belongs to the order's CustomersFrom.
    ''' </summary>
    Private Sub aGenerateStorageOutFromOrder_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aGenerateStorageOutFromOrderIn.CustomizePopupWindowParams
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The popup gets a fresh object space; it is disposed here only when no row is selected,
        ' otherwise it stays with the created list view.
        Dim os0 As XPObjectSpace = Application.CreateObjectSpace
        Dim l As ListPropertyEditor
        l = CType(TryCast(View, DetailView).FindItem("OrderInRows"), ListPropertyEditor)
        Dim obj As OrderInRows
        Try
            ' Index 0 of an empty selection throws, and the Catch turns that into a request to
            ' select at least one row.
            obj = l.ListView.SelectedObjects(0)
        Catch
            os0.Dispose()
            Throw New Exception("*Legalább egy sort ki kell választani!")
        End Try

        ' Stores the Oid of every matching storage; several matching records on one storage only
        ' repeat the same Oid in the filter.
        Dim storages_id As New Collection
        'lekérdezni hogy az adott termék az milyen theoretikus 
        Dim ComputedStorages As New XPCollection(Of StorageComputed)(os0.Session,
                                                              CriteriaOperator.Parse("Products=? AND QTTFree>0 AND Storage.CustomersFrom.Oid=?",
                                                                                     os0.GetObject(obj.Products),
                                                                                     obj.OrderInHeader.CustomersFrom.Oid))
        storages_id.Clear()
        Dim sc As StorageComputed
        For Each sc In ComputedStorages
            storages_id.Add(sc.Storage.Oid)
        Next

        ' The InOperator limits the storage list to the collected Oids.
        Dim filt As New InOperator("Oid", storages_id)
        Dim cs_st As New CollectionSource(os0, GetType(Storage))
        cs_st.BeginUpdateCriteria()
        cs_st.Criteria("1") = filt
        cs_st.EndUpdateCriteria()
        ' The list view is built on the filtered collection source and is created as a root view.
        e.View = Application.CreateListView("Storage_ListView_OrderIn", cs_st, True)
    End Sub

    ''' <summary>
    ''' Overwrites the list price of every row on the selected row's header from the customer's
    ''' pricing. HUF orders set ListPriceHUF and zero DiscountPriceHUF; any other currency uses the
    ''' DEV pair. A customer without pricing leaves the rows unchanged. Rows are saved but not
    ''' committed here.
    ''' </summary>
    Private Sub aReCalculatePricing_OrderInRows_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aReCalculatePricing_OrderInRows.Execute
        'ezt nem chack-el, mindig átírja a listaárat
        Dim osr As OrderInRows = TryCast(View.SelectedObjects(0), OrderInRows)
        Dim OHead As OrderInHeader = osr.OrderInHeader
        If OHead.Customers.Pricing Is Nothing Then
            'ha nincs akkor nem csinál semmit
        Else
            ' The loop reuses osr, so after it osr no longer refers to the selected row.
            For Each osr In OHead.OrderInRows
                ' The currency check is an exact, case-sensitive match on ShortName.
                If OHead.OrderInParameters.CurrencyName.ShortName = "HUF" Then
                    osr.ListPriceHUF = OHead.Customers.Pricing.GetCurrentPriceNettoHUF(osr.Products, osr.QTT, Nothing)
                    osr.DiscountPriceHUF = 0.0
                Else
                    osr.ListPriceDEV = OHead.Customers.Pricing.GetCurrentPriceNettoDEV(osr.Products, osr.QTT, Nothing)
                    osr.DiscountPriceDEV = 0.0
                End If
                osr.Save()
            Next
            View.Refresh()
        End If
    End Sub
    Private Sub aRecalculateOrder_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aRecalculateOrder.Execute
        Dim OHead As OrderInHeader = TryCast(View.SelectedObjects(0), OrderInHeader)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' RecalculateOrder takes the header and the view's object space, and its changes are
        ' committed on the next line.
        OHead.RecalculateOrder(OHead, os)
        os.CommitChanges()
    End Sub

    ''' <summary>
    ''' For each selected row with nonzero QTT_Process, adds that quantity to the row's open
    ''' OrderInTo (one with no OrderOutRows), creating it if absent, then sets QTT_To to the sum
    ''' over all the row's OrderInTo records. For example, an open record of 5, an assigned one of 3
    ''' and a process quantity of 2 give 7 and QTT_To 10.
    ''' </summary>
    Private Sub aGenerateOrderOutTempFromOrderIn_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aGenerateOrderOutTempFromOrderIn.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim OHead As OrderInHeader = TryCast(View.SelectedObjects(0), OrderInHeader)

        Dim l As ListPropertyEditor
        l = CType(TryCast(View, DetailView).FindItem("OrderInRows"), ListPropertyEditor)
        Dim OSR0 As OrderInRows
        Dim OITo As OrderInTo
        Dim Collto As XPCollection(Of OrderInTo)
        Dim SumToQtt As Double = 0.0
        For i = 0 To l.ListView.SelectedObjects.Count - 1
            OSR0 = TryCast(l.ListView.SelectedObjects.Item(i), OrderInRows)
            If OSR0.QTT_Process = 0.0 Then

            Else
                ' Passing True makes the search include objects changed in the object space but
                ' not yet committed.
                OITo = os.FindObject(Of OrderInTo)(CriteriaOperator.Parse("OrderInRows=? and OrderOutRows is NULL", OSR0), True)
                If OITo Is Nothing Then
                    OITo = os.CreateObject(Of OrderInTo)()
                    OITo.QTT_To = OSR0.QTT_Process
                    OITo.OrderInRows = OSR0
                Else
                    OITo.QTT_To += OSR0.QTT_Process
                End If
                ' Committing before the XPCollection query makes the new or increased record part
                ' of the stored data that the sum reads.
                os.CommitChanges()
                Collto = New XPCollection(Of OrderInTo)(os.Session, CriteriaOperator.Parse("OrderInRows=?", OSR0))
                SumToQtt = 0.0
                For Each OITo In Collto
                    SumToQtt += OITo.QTT_To
                Next
                ' The new total is committed by the final CommitChanges after the loop.
                OSR0.QTT_To = SumToQtt
            End If

        Next
        os.CommitChanges()
    End Sub

    ''' <summary>
    ''' Opens the FIFO storage-out popup on a new StorageOutFromOrderInFIFO_PopUp object holding the
    ''' selected row's product and its full quantity. On any failure it disposes the popup's object
    ''' space and shows a message box instead of throwing, so e.View is left unset.
    ''' </summary>
    Private Sub aGenerateStorageOutFromOrderInFIFO_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aGenerateStorageOutFromOrderInFIFO.CustomizePopupWindowParams
        Dim os0 As XPObjectSpace = Nothing
        Try
            os0 = Application.CreateObjectSpace
            Dim l As ListPropertyEditor
            l = CType(TryCast(View, DetailView).FindItem("OrderInRows"), ListPropertyEditor)
            ' An empty selection throws on index 0 inside the Try, and a non-row selection is
            ' caught by the explicit Nothing check; both end in the Catch.
            Dim OSR As OrderInRows = TryCast(l.ListView.SelectedObjects(0), OrderInRows)
            If OSR Is Nothing Then Throw New Exception("*Nincs kiválsztva egy sor sem a bejövő megrendelésen!")

            Dim soutfifo As StorageOutFromOrderInFIFO_PopUp = os0.CreateObject(Of StorageOutFromOrderInFIFO_PopUp)()
            ' GetObject brings the product into the popup's object space, so the new object
            ' references an object from its own session.
            soutfifo.Products = os0.GetObject(OSR.Products)
            soutfifo.QTT_Full = OSR.QTT
            Dim dv As DetailView = Application.CreateDetailView(os0, "StorageOutFromOrderInFIFO_PopUp_DetailView", True, soutfifo)
            e.View = dv
        Catch ex As Exception
            If os0 IsNot Nothing Then os0.Dispose()
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
End Class

' Controls the OrderInToDispose screens, hiding delete, new, clone and link/unlink commands while
' its views are shown and restoring them afterwards. Its popup action lets the user pick an
' editable outgoing order header of the same customer and turn each selected OrderInTo line of the
' nested list into a new OrderOutRows on that header. The popup list is built in its own object
' space during CustomizePopupWindowParams. Execute then works in the detail view's object space,
' so the chosen header is reloaded there before the rows are attached and committed in one step. A
' second action shows outgoing headers for the customer order that the first selected line already
' belongs to.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.AuditTrail
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Data.Filtering

Partial Public Class OrderInToDisposeVC
    Inherits ViewController

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' The same empty key is used to switch these controllers off here and back on in
        ' OnDeactivated, so the two lists of controllers must stay identical or a command would
        ' stay hidden in other views.
        If Me.View.Id = "OrderInToDispose_DetailView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController)().Active.SetItemValue("", False)
        End If
        If Me.View.Id = "OrderInToDispose_OrderInTo_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController)().Active.SetItemValue("", False)
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Setting the "" key back to True removes only this controller's veto; any other key that
        ' deactivates those controllers keeps its effect.
        If Me.View.Id = "OrderInToDispose_DetailView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController)().Active.SetItemValue("", True)
        End If
        If Me.View.Id = "OrderInToDispose_OrderInTo_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController)().Active.SetItemValue("", True)
        End If
    End Sub


    Private Sub aOrderToSetCustomerOrder_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aOrderToSetCustomerOrder.CustomizePopupWindowParams
        Dim os As XPObjectSpace = Nothing
        Try
            ' The popup list gets a separate object space so that browsing it does not touch the
            ' objects being edited in the detail view.
            os = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim currentOrderOutDispose As OrderInToDispose = TryCast(View.SelectedObjects(0), OrderInToDispose)

            Dim dpeOrderInTo As ListPropertyEditor
            dpeOrderInTo = CType(TryCast(Me.View, DetailView).FindItem("OrderInTo"), ListPropertyEditor)
            ' The check reads the nested OrderInTo list; with no selected line the exception goes
            ' to the catch block, its message is shown, and no popup view is assigned.
            If dpeOrderInTo.View.SelectedObjects.Count = 0 Then
                Throw New Exception("*Nincs kiválasztva egyetlen sor sem, így nem lehet rendeléshez rendelni!")
            End If

            Dim cs As New CollectionSource(os, GetType(OrderOutHeader))
            cs.BeginUpdateCriteria()
            cs.Criteria.Clear()
            ' The customer is fetched into the popup's object space so the criteria parameter
            ' belongs to the same space as the listed headers; only editable headers of that
            ' customer appear.
            cs.Criteria("First") = CriteriaOperator.Parse("IsEditable=True and CustomersFrom=?", os.GetObject(currentOrderOutDispose.CustomersFrom))
            cs.EndUpdateCriteria()

            ' Passing False creates the list view as a nested one rather than a root view.
            e.View = Application.CreateListView("OrderOutHeader_ListView_Select", cs, False)
        Catch ex As Exception
            If os IsNot Nothing Then os.Dispose()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub aOrderToSetCustomerOrder_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aOrderToSetCustomerOrder.Execute
        Try
            ' Work is done in the detail view's object space so the new rows and the links from
            ' the OrderInTo lines commit together with that view.
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim currentOrderOutHeader As OrderOutHeader = TryCast(e.PopupWindow.View.SelectedObjects(0), OrderOutHeader)
            Dim dpeOrderInTo As ListPropertyEditor
            dpeOrderInTo = CType(TryCast(Me.View, DetailView).FindItem("OrderInTo"), ListPropertyEditor)
            Dim CurrentOrderOutRows As OrderOutRows = Nothing

            ' Turning off persistence validation lets CommitChanges save without running save-time
            ' rules; the Finally block turns it back on whether the commit succeeds or throws.
            Frame.GetController(Of PersistenceValidationController)().Active.SetItemValue("", False)

            If Not currentOrderOutHeader Is Nothing Then

                For Each currentOrderIn As OrderInTo In dpeOrderInTo.ListView.SelectedObjects
                    ' Lines already linked to an outgoing row are skipped, so running the action
                    ' again over the same selection creates no duplicate rows.
                    If currentOrderIn.OrderOutRows Is Nothing Then
                        CurrentOrderOutRows = os.CreateObject(Of OrderOutRows)()
                        ' The header selected in the popup belongs to the popup's object space, so
                        ' it is looked up again by Oid to get the instance from this space before
                        ' it is assigned.
                        CurrentOrderOutRows.OrderOutHeader = os.GetObjectByKey(Of OrderOutHeader)(currentOrderOutHeader.Oid)
                        CurrentOrderOutRows.DiscountPercent = 0
                        CurrentOrderOutRows.ListPriceDEV = currentOrderIn.OrderInRows.Products.ListPriceInDEV
                        CurrentOrderOutRows.ListPriceHUF = currentOrderIn.OrderInRows.Products.ListPriceInHUF
                        CurrentOrderOutRows.NoteRows = ""
                        CurrentOrderOutRows.NoteRowsPrivate = ""
                        CurrentOrderOutRows.Products = currentOrderIn.OrderInRows.Products
                        CurrentOrderOutRows.QTT = currentOrderIn.QTT_To
                        CurrentOrderOutRows.QualityOption = currentOrderIn.OrderInRows.QualityOption
                        ' The index is the header's current row count, so rows added in later loop
                        ' iterations get increasing indexes in the order of the selection.
                        CurrentOrderOutRows.RowIndex = CurrentOrderOutRows.OrderOutHeader.OrderOutRows.Count
                        ' Both sums are list price times quantity, rounded to two decimals with
                        ' halves away from zero: a list price of 3.375 and a quantity of 3 give
                        ' 10.125, which becomes 10.13 rather than 10.12. DiscountPercent is set to
                        ' 0 above, so no discount enters the sum.
                        CurrentOrderOutRows.SumPriceDEV = Math.Round(CurrentOrderOutRows.ListPriceDEV * CurrentOrderOutRows.QTT, 2, MidpointRounding.AwayFromZero)
                        CurrentOrderOutRows.SumPriceHUF = Math.Round(CurrentOrderOutRows.ListPriceHUF * CurrentOrderOutRows.QTT, 2, MidpointRounding.AwayFromZero)
                        currentOrderIn.OrderOutRows = CurrentOrderOutRows
                    End If
                Next
                ' One commit saves all new rows and links; if any step throws, nothing from this
                ' run is kept because the catch rolls back.
                os.CommitChanges()
            End If
        Catch ex As Exception
            ' Rollback drops every row created and every link set in this run before the message
            ' is shown.
            View.ObjectSpace.Rollback()
            MsgBox(ex.Message)
        Finally
            Frame.GetController(Of PersistenceValidationController)().Active.SetItemValue("", True)
        End Try
    End Sub

    Private Sub aOrderToIncoming_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aOrderToIncoming.CustomizePopupWindowParams
        Dim os As XPObjectSpace = Nothing
        Try
            os = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim currentOrderOutDispose As OrderInToDispose = TryCast(View.SelectedObjects(0), OrderInToDispose)

            Dim dpeOrderInTo As ListPropertyEditor
            dpeOrderInTo = CType(TryCast(Me.View, DetailView).FindItem("OrderInTo"), ListPropertyEditor)

            If dpeOrderInTo.View.SelectedObjects.Count = 0 Then
                Throw New Exception("*Nincs kiválasztva egyetlen sor sem, így nem lehet rendeléshez rendelni!")
            End If

            Dim cs As New CollectionSource(os, GetType(OrderOutHeader))
            cs.BeginUpdateCriteria()
            cs.Criteria.Clear()
            ' The filter uses the customer order of the outgoing header reached from the first
            ' selected line; if that line has no OrderOutRows, the resulting exception ends up in
            ' the message box and no popup view is set.
            cs.Criteria("First") = CriteriaOperator.Parse("IsEditable=True AND CustomersOrder=?", os.GetObject(TryCast(dpeOrderInTo.View.SelectedObjects(0), OrderInTo).OrderOutRows.OrderOutHeader.CustomersOrder))
            cs.EndUpdateCriteria()
            e.View = Application.CreateListView("OrderOutHeader_ListView", cs, False)

        Catch ex As Exception
            If os IsNot Nothing Then os.Dispose()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub aOrderToIncoming_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aOrderToIncoming.Execute
        Try
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class

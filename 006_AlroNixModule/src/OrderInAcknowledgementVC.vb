' Runs the order-to-acknowledgement-to-contract workflow in the UI. One popup action copies an
' incoming order's product rows and other rows into a new acknowledgement. A second popup action
' turns an acknowledgement's rows into a new contract. Two simple actions move an acknowledgement
' row up or down by swapping RowIndex values with its neighbour. Each popup builds its dialog
' object in a fresh object space, and the matching Execute reads the dialog's values but writes
' new records through the current view's object space, committing once at the end.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Data
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.CloneObject

Partial Public Class OrderInAcknowledgementVC
    Inherits ViewController

    ''' <summary>
    ''' InitializeComponent must run before RegisterActions, because the designer code creates the
    ''' actions and components that RegisterActions then registers with this controller.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
        ' Target required Views (via the TargetXXX properties) and create their Actions.
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.

        If View.Id = "OrderInHeader_OrderInAcknowledgementHeader_ListView" Then

            ' The same empty key is used in OnDeactivated with True, which overwrites this False
            ' entry and reactivates the controller; the two keys must stay identical.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)

        End If

        ' In the rows list under an acknowledgement, Delete and opening a row
        ' (ListViewProcessCurrentObjectController) are also turned off, so rows are only changed
        ' through the Up/Down actions here.
        If View.Id = "OrderInAcknowledgementHeader_OrderInAcknowledgementRows_ListView" Then

            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)

        End If

    End Sub

    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()

        ' Mirrors OnActivated view by view and controller by controller; any controller disabled
        ' there must be re-enabled here, or it stays off in the Frame after the view is left.
        If View.Id = "OrderInHeader_OrderInAcknowledgementHeader_ListView" Then

            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)

        End If
        If View.Id = "OrderInAcknowledgementHeader_OrderInAcknowledgementRows_ListView" Then

            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)

        End If
    End Sub



    Private Sub aCreateAcknowledgementFromOrderIn_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateAcknowledgementFromOrderIn.CustomizePopupWindowParams
        ' The popup object lives in its own new object space, so cancelling the dialog leaves the
        ' view's object space untouched.
        Dim os As XPObjectSpace = DirectCast(Application.CreateObjectSpace, XPObjectSpace)
        Dim SelectedOrderInHeader As OrderInHeader = os.GetObject(Of OrderInHeader)(TryCast(Me.View.SelectedObjects(0), OrderInHeader))
        Dim createdOrderInAcknowledgementHeader As OrderInAcknowledgementPopup = os.CreateObject(Of OrderInAcknowledgementPopup)()
        ' The popup detail view is created with isRoot False on that separate space; Execute later
        ' reads DateCreated and NoteHeader from this object through e.PopupWindow.View.
        e.View = Application.CreateDetailView(os, "OrderInAcknowledgementPopup_DetailView", False, createdOrderInAcknowledgementHeader)
    End Sub


    Private Sub aCreateAcknowledgementFromOrderIn_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateAcknowledgementFromOrderIn.Execute
        ' New records go into the view's own object space, not the popup's, so the single
        ' CommitChanges at the end saves the header and all rows together.
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim NewOrderInAcknowledgementHeader As OrderInAcknowledgementHeader = os.CreateObject(Of OrderInAcknowledgementHeader)()
        ' Only the first selected order is used; if nothing is selected, SelectedObjects(0) throws
        ' and nothing is created.
        Dim SelectedOrderInHeader As OrderInHeader = os.GetObject(Of OrderInHeader)(TryCast(Me.View.SelectedObjects(0), OrderInHeader))
        Dim SelectedAcknowledgementRow As OrderInAcknowledgementRows
        Dim SelectedOrderInRows As OrderInRows
        Dim SelectedOrderInOtherRows As OrderInRowsOther
        Dim i As Integer = 0
        NewOrderInAcknowledgementHeader.OrderInHeader = SelectedOrderInHeader
        NewOrderInAcknowledgementHeader.DateCreated = os.GetObject(Of System.DateTime)(TryCast(e.PopupWindow.View.SelectedObjects(0), OrderInAcknowledgementPopup).DateCreated)
        ' The document number comes from the acknowledgement number generator configured in the
        ' order's parameters, so each order's parameter set controls the numbering.
        NewOrderInAcknowledgementHeader.DocumentNumber = CType(SelectedOrderInHeader.OrderInParameters.NumberGeneratorAcknowledgement.GetNewNumber(SelectedOrderInHeader.OrderInParameters.NumberGeneratorAcknowledgement, "", ""), String)
        NewOrderInAcknowledgementHeader.NoteHeader = os.GetObject(Of System.String)(TryCast(e.PopupWindow.View.SelectedObjects(0), OrderInAcknowledgementPopup).NoteHeader)
        NewOrderInAcknowledgementHeader.PaymentOption = SelectedOrderInHeader.PaymentOption
        NewOrderInAcknowledgementHeader.ShipmentOption = SelectedOrderInHeader.ShipmentOption
        NewOrderInAcknowledgementHeader.Save()
        ' Sorting by RowIndex makes the loop below visit order rows in their display order, so the
        ' acknowledgement rows get indexes 0, 1, 2… in that same order.
        SelectedOrderInHeader.OrderInRows.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
        ' After this loop ends, i equals the number of order rows. If there are none, the loop
        ' does not run and i stays 0. The second loop reads i to place the other rows after these.
        For i = 0 To SelectedOrderInHeader.OrderInRows.Count - 1
            SelectedOrderInRows = os.GetObject(SelectedOrderInHeader.OrderInRows.Object(i))
            SelectedAcknowledgementRow = os.CreateObject(Of OrderInAcknowledgementRows)()
            SelectedAcknowledgementRow.OrderInAcknowledgementHeader = NewOrderInAcknowledgementHeader
            SelectedAcknowledgementRow.FinalPriceDEV = SelectedOrderInRows.FinalPriceDEV
            SelectedAcknowledgementRow.FinalPriceHUF = SelectedOrderInRows.FinalPriceHUF
            SelectedAcknowledgementRow.Description = SelectedOrderInRows.Description
            SelectedAcknowledgementRow.QTT = SelectedOrderInRows.QTT
            SelectedAcknowledgementRow.QualityOption = SelectedOrderInRows.QualityOption
            SelectedAcknowledgementRow.RowGroup1 = SelectedOrderInRows.RowGroup1
            SelectedAcknowledgementRow.RowGroup2 = SelectedOrderInRows.RowGroup2
            ' Units and ShortName come from the linked product, not from the order row itself, so
            ' an order row without a product fails here.
            SelectedAcknowledgementRow.Units = SelectedOrderInRows.Products.Units
            SelectedAcknowledgementRow.VAT = SelectedOrderInRows.VAT
            ' The sum is the unit final price times quantity, e.g. FinalPriceHUF 1500 and QTT 4
            ' give SumPriceHUF 6000; the DEV currency follows the same rule.
            SelectedAcknowledgementRow.SumPriceHUF = SelectedOrderInRows.FinalPriceHUF * SelectedOrderInRows.QTT
            SelectedAcknowledgementRow.SumPriceDEV = SelectedOrderInRows.FinalPriceDEV * SelectedOrderInRows.QTT
            SelectedAcknowledgementRow.ShortName = SelectedOrderInRows.Products.ShortName
            SelectedAcknowledgementRow.RowIndex = i
            ' The back-reference to the source order row links each acknowledgement row to the row
            ' it was copied from.
            SelectedAcknowledgementRow.OrderInRows = SelectedOrderInRows
            SelectedAcknowledgementRow.Save()
        Next
        For j As Integer = 0 To SelectedOrderInHeader.OrderInRowsOther.Count - 1
            ' Other rows have no product, so their Units and ShortName are read from the row
            ' itself.
            SelectedOrderInOtherRows = os.GetObject(Of OrderInRowsOther)(SelectedOrderInHeader.OrderInRowsOther.Object(j))
            SelectedAcknowledgementRow = os.CreateObject(Of OrderInAcknowledgementRows)()
            SelectedAcknowledgementRow.OrderInAcknowledgementHeader = NewOrderInAcknowledgementHeader
            ' Other rows store list price and discount separately, so the final price is their
            ' difference, e.g. ListPriceDEV 1000 minus DiscountPriceDEV 150 gives 850; with QTT 2
            ' the sum below is 1700.
            SelectedAcknowledgementRow.FinalPriceDEV = SelectedOrderInOtherRows.ListPriceDEV - SelectedOrderInOtherRows.DiscountPriceDEV
            SelectedAcknowledgementRow.FinalPriceHUF = SelectedOrderInOtherRows.ListPriceHUF - SelectedOrderInOtherRows.DiscountPriceHUF
            SelectedAcknowledgementRow.Description = SelectedOrderInOtherRows.Description
            SelectedAcknowledgementRow.QTT = SelectedOrderInOtherRows.QTT
            SelectedAcknowledgementRow.QualityOption = SelectedOrderInOtherRows.QualityOption
            SelectedAcknowledgementRow.RowGroup1 = SelectedOrderInOtherRows.RowGroup1
            SelectedAcknowledgementRow.RowGroup2 = SelectedOrderInOtherRows.RowGroup2
            SelectedAcknowledgementRow.Units = SelectedOrderInOtherRows.Units
            SelectedAcknowledgementRow.VAT = SelectedOrderInOtherRows.VAT
            SelectedAcknowledgementRow.SumPriceHUF = (SelectedOrderInOtherRows.ListPriceHUF - SelectedOrderInOtherRows.DiscountPriceHUF) * SelectedOrderInOtherRows.QTT
            SelectedAcknowledgementRow.SumPriceDEV = (SelectedOrderInOtherRows.ListPriceDEV - SelectedOrderInOtherRows.DiscountPriceDEV) * SelectedOrderInOtherRows.QTT
            SelectedAcknowledgementRow.OrderInRowsOther = SelectedOrderInOtherRows
            ' With no product rows, i is 0 and other rows start at index 0. With three product
            ' rows (indexes 0–2), i is 3 and the first other row gets 0 + 3 + 1 = 4.
            If i = 0 Then
                SelectedAcknowledgementRow.RowIndex = j
            Else
                SelectedAcknowledgementRow.RowIndex = j + i + 1
            End If
            SelectedAcknowledgementRow.ShortName = SelectedOrderInOtherRows.ShortName
            SelectedAcknowledgementRow.Save()

        Next

        ' The recalculation runs after all rows have been created and before the commit, so any
        ' changes it makes to the header are saved in the same commit.
        NewOrderInAcknowledgementHeader.RecalculateOrderInAcknowledgement(NewOrderInAcknowledgementHeader, os)
        os.CommitChanges()
    End Sub


    Private Sub aCreateContractsFromAcknowledgement_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateContractsFromAcknowledgement.CustomizePopupWindowParams
        ' The selected acknowledgement comes from the view's object space, and it is stored on the
        ' popup object as it is.
        Dim SelectedOrderInAcknowledgementHeader As OrderInAcknowledgementHeader = TryCast(Me.View.SelectedObjects(0), OrderInAcknowledgementHeader)
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim popupos As XPObjectSpace = DirectCast(Application.CreateObjectSpace, XPObjectSpace)
        Dim CreatedContractsFromAcknowledgement_PopUp As ContractsFromAcknowledgement_PopUp = popupos.CreateObject(Of ContractsFromAcknowledgement_PopUp)()
        CreatedContractsFromAcknowledgement_PopUp.OrderInAcknowledgementHeader = SelectedOrderInAcknowledgementHeader
        ' CustomersFrom is fetched into the popup's object space before it is assigned, so the
        ' popup object references an object from its own space.
        CreatedContractsFromAcknowledgement_PopUp.CustomersFrom = popupos.GetObject(Of CustomersFrom)(SelectedOrderInAcknowledgementHeader.OrderInHeader.CustomersFrom)
        CreatedContractsFromAcknowledgement_PopUp.Save()
        ' Unlike the acknowledgement popup, this detail view is created as root (True) on the
        ' popup's own object space.
        e.View = Application.CreateDetailView(popupos, CreatedContractsFromAcknowledgement_PopUp, True)
    End Sub

    Private Sub aCreateContractsFromAcknowledgement_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateContractsFromAcknowledgement.Execute
        ' Persistence validation is switched off for the commit below, so validation rules on the
        ' new contract or its rows do not block saving. The Finally block turns it back on even if
        ' creation or commit throws.
        Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", False)
        Try
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim SelectedContractsFromAcknowledgement_PopUp As ContractsFromAcknowledgement_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), ContractsFromAcknowledgement_PopUp)
        ' The template chosen in the popup belongs to the popup's object space, so it is looked up
        ' again by Oid in the view's space before the new contract is given that reference.
        Dim SelectedContractTempalate As ContractTemplate = os.FindObject(Of ContractTemplate)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", SelectedContractsFromAcknowledgement_PopUp.ContractTemplate.Oid))

        Dim NewContract As Contracts = os.CreateObject(Of Contracts)
        Dim NewContractRow As ContractRows
        NewContract.ContractTemplate = SelectedContractTempalate
        ' New contracts are created directly in the Ready state, and their number comes from the
        ' chosen template's own number generator.
        NewContract.State = State.Ready
        NewContract.DocumentNumber = CType(NewContract.ContractTemplate.NumberGenerator.GetNewNumber(NewContract.ContractTemplate.NumberGenerator, "", ""), String)
        ' Customer, customer source and CRM opportunity are all copied from the order behind the
        ' acknowledgement, not from the popup.
        NewContract.CustomersFrom = SelectedContractsFromAcknowledgement_PopUp.OrderInAcknowledgementHeader.OrderInHeader.CustomersFrom
        NewContract.Customers = SelectedContractsFromAcknowledgement_PopUp.OrderInAcknowledgementHeader.OrderInHeader.Customers
        ' The creation date is read through the session from the SQL server rather than the local
        ' clock.
        NewContract.DateCreated = GeneralFunction.GetSQLTime(os.Session)
        NewContract.CRM_Opportunities = SelectedContractsFromAcknowledgement_PopUp.OrderInAcknowledgementHeader.OrderInHeader.CRM_Opportunities
        ' The short name is the acknowledgement's document number followed by a fixed Hungarian
        ' suffix.
        NewContract.ShortName = SelectedContractsFromAcknowledgement_PopUp.OrderInAcknowledgementHeader.DocumentNumber & " számú rendelés visszaigazolás szerződése"

        ' Each acknowledgement row becomes one fixed-type contract row. Only the net unit prices
        ' are copied; quantity and the row sums are not carried over.
        For Each OrderInAcknowledgementRow As OrderInAcknowledgementRows In SelectedContractsFromAcknowledgement_PopUp.OrderInAcknowledgementHeader.OrderInAcknowledgementRows
            NewContractRow = os.CreateObject(Of ContractRows)()
            NewContractRow.Contracts = NewContract
            NewContractRow.ShortName = OrderInAcknowledgementRow.ShortName
            NewContractRow.DateExecution = OrderInAcknowledgementRow.DateExecution
            NewContractRow.Units = OrderInAcknowledgementRow.Units
            NewContractRow.VAT = OrderInAcknowledgementRow.VAT
            NewContractRow.ContractRowsType = eContractRowsType.eFix
            ' Every row gets the currency name from the order's parameters, so all rows of one
            ' contract share a single currency.
            NewContractRow.CurrencyName = SelectedContractsFromAcknowledgement_PopUp.OrderInAcknowledgementHeader.OrderInHeader.OrderInParameters.CurrencyName
            NewContractRow.NettoPriceHUF = OrderInAcknowledgementRow.FinalPriceHUF
            NewContractRow.NettoPriceDEV = OrderInAcknowledgementRow.FinalPriceDEV
            NewContractRow.RowGroup1 = OrderInAcknowledgementRow.RowGroup1
            NewContractRow.RowGroup2 = OrderInAcknowledgementRow.RowGroup2
        Next

        os.CommitChanges()
        Finally
        Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", True)
        End Try

    End Sub

    Private Sub aAcknowledgementRows_Up_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aAcknowledgementRows_Up.Execute
        Try
            Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            ' An empty selection makes SelectedObjects(0) throw, and a selection of the wrong type
            ' gives Nothing; both end up as a message box through the Catch below.
            Dim SelectedAcknowledgementRow As OrderInAcknowledgementRows = TryCast(Me.View.SelectedObjects(0), OrderInAcknowledgementRows)
            If SelectedAcknowledgementRow Is Nothing Then
                Throw New Exception("*Nincs kiválasztva egyetlen sor sem!")
            End If

            ' Rows created by aCreateAcknowledgementFromOrderIn start at index 0, so the first Up
            ' on such a list only renumbers all rows 1..n in their current order, e.g. 0,1,2,4
            ' becomes 1,2,3,4. The selected row itself does not move.
            If SelectedAcknowledgementRow.RowIndex = 0 Then
                Dim i As Long = 1
                SelectedAcknowledgementRow.OrderInAcknowledgementHeader.OrderInAcknowledgementRows.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                For Each item As OrderInAcknowledgementRows In SelectedAcknowledgementRow.OrderInAcknowledgementHeader.OrderInAcknowledgementRows
                    item.RowIndex = i
                    i = i + 1
                Next
            Else '0-tól nagyobb a Rowindex
                ' If any row is still at 0, the whole list is renumbered from 1 instead of moving
                ' the selected row. This loop sorts by RowIndex first, so the new numbers keep
                ' the current row order.
                Dim VAN As Boolean = False
                For Each item As OrderInAcknowledgementRows In SelectedAcknowledgementRow.OrderInAcknowledgementHeader.OrderInAcknowledgementRows
                    If item.RowIndex = 0 Then
                        VAN = True
                        Exit For
                    End If
                Next
                If VAN = True Then
                    Dim i As Long = 1
                    SelectedAcknowledgementRow.OrderInAcknowledgementHeader.OrderInAcknowledgementRows.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                    For Each item As OrderInAcknowledgementRows In SelectedAcknowledgementRow.OrderInAcknowledgementHeader.OrderInAcknowledgementRows
                        item.RowIndex = i
                        i = i + 1
                    Next
                Else 'Ha nincs 0-ás sor
                    ' Once numbering starts at 1 with no zero, index 1 is the top row, so moving
                    ' it up is rejected with a message and nothing is committed.
                    If SelectedAcknowledgementRow.RowIndex = 1 Then
                        Throw New Exception("*A kiválasztott sor a legelső a listában!")
                    Else

                        ' The row to swap with is the one in the same acknowledgement whose index
                        ' is one lower, e.g. selected 3 and neighbour 2 become 2 and 3. If no row
                        ' has that index, nothing changes, but the commit still runs.
                        Dim CserélendőSor As OrderInAcknowledgementRows = os.FindObject(Of OrderInAcknowledgementRows)(DevExpress.Data.Filtering.CriteriaOperator.Parse("OrderInAcknowledgementHeader=? AND RowIndex=?", SelectedAcknowledgementRow.OrderInAcknowledgementHeader, SelectedAcknowledgementRow.RowIndex - 1))
                        If CserélendőSor IsNot Nothing Then
                            SelectedAcknowledgementRow.RowIndex -= 1
                            CserélendőSor.RowIndex += 1
                        End If
                    End If
                End If
            End If

            ' This is reached only when no exception was thrown; throwing skips the commit, and
            ' the Catch turns the error into a critical message box instead of letting it
            ' propagate.
            os.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
    End Sub

    Private Sub aAcknowledgementRows_Down_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aAcknowledgementRows_Down.Execute
        Try
            Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            Dim SelectedAcknowledgementRow As OrderInAcknowledgementRows = TryCast(Me.View.SelectedObjects(0), OrderInAcknowledgementRows)
            If SelectedAcknowledgementRow Is Nothing Then
                Throw New Exception("*Nincs kiválasztva egyetlen sor sem!")
            End If
            ' Same renumbering as in Up: an index of 0 on the selected row, or on any other row,
            ' only renumbers the list 1..n and does not move the selection.
            If SelectedAcknowledgementRow.RowIndex = 0 Then
                Dim i As Long = 1
                SelectedAcknowledgementRow.OrderInAcknowledgementHeader.OrderInAcknowledgementRows.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                For Each item As OrderInAcknowledgementRows In SelectedAcknowledgementRow.OrderInAcknowledgementHeader.OrderInAcknowledgementRows
                    item.RowIndex = i
                    i = i + 1
                Next
            Else
                Dim VAN As Boolean = False
                For Each item As OrderInAcknowledgementRows In SelectedAcknowledgementRow.OrderInAcknowledgementHeader.OrderInAcknowledgementRows
                    If item.RowIndex = 0 Then
                        VAN = True
                        Exit For
                    End If
                Next
                If VAN = True Then

                    Dim i As Long = 1
                    SelectedAcknowledgementRow.OrderInAcknowledgementHeader.OrderInAcknowledgementRows.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                    For Each item As OrderInAcknowledgementRows In SelectedAcknowledgementRow.OrderInAcknowledgementHeader.OrderInAcknowledgementRows
                        item.RowIndex = i
                        i = i + 1
                    Next

                Else 'Ha nincs 0-ás sor
                    ' The last-row test compares the index with the row count, which relies on the
                    ' rows being numbered 1..Count after renumbering, e.g. with 5 rows, index 5 is
                    ' the bottom.
                    If SelectedAcknowledgementRow.RowIndex = SelectedAcknowledgementRow.OrderInAcknowledgementHeader.OrderInAcknowledgementRows.Count Then
                        Throw New Exception("*A kiválasztott sor a legutolsó a listában!")
                    Else

                        ' Swaps with the row whose index is one higher in the same
                        ' acknowledgement, e.g. 2 and 3 become 3 and 2; if no such row exists,
                        ' both indexes stay as they are.
                        Dim CserélendőSor As OrderInAcknowledgementRows = os.FindObject(Of OrderInAcknowledgementRows)(DevExpress.Data.Filtering.CriteriaOperator.Parse("OrderInAcknowledgementHeader=? AND RowIndex=?", SelectedAcknowledgementRow.OrderInAcknowledgementHeader, SelectedAcknowledgementRow.RowIndex + 1))
                        If CserélendőSor IsNot Nothing Then
                            SelectedAcknowledgementRow.RowIndex += 1
                            CserélendőSor.RowIndex -= 1
                        End If
                    End If
                End If
            End If

            ' As in Up, this commit runs only when no message-raising exception was thrown earlier
            ' in the Try block.
            os.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try

    End Sub


End Class

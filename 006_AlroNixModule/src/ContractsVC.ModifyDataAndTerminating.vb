' Handlers for a contract view controller's popup actions. The bulk-edit action copies chosen
' fields from a popup object onto each contract in _selection. The delete handler removes a
' contract row's linked advance-money record, and removes the contract too when that row is its
' last. The description picker builds a list of the distinct invoice descriptions and appends the
' chosen ones to the selected row. The terminating action sets the contract's state and date from
' a popup. Each CustomizePopupWindowParams handler builds the popup view that its matching Execute
' handler then reads.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Data.Filtering

Partial Public Class ContractsVC
    Inherits ViewController

#Region "Solving Bug"

Private Sub aModifyContractData_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aModifyContractData.Execute
    Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
    ' The popup holds one object whose Is... flags choose which of its values are copied. A field
    ' whose flag is off is left unchanged on every contract.
    Dim uo As ContractModifyData = TryCast(e.PopupWindow.View.SelectedObjects(0), ContractModifyData)
    Dim oContract As Contracts = Nothing
    For Each oContract In _selection


        If uo.IsContractGroup Then
            ' GetObject returns the popup's referenced object as it exists in this view's object
            ' space, so the contract refers to an object from its own session.
            oContract.ContractGroup = os.GetObject(uo.ContractGroup)
        End If
        If uo.IsCurrencyName_Invoice Then
            oContract.CurrencyName_Invoice = os.GetObject(uo.CurrencyName_Invoice)
        End If
        If uo.IsCurrencyName Then
            oContract.CurrencyName = os.GetObject(uo.CurrencyName)
        End If
        If uo.IsDateClosed Then
            oContract.DateClosed = uo.DateClosed
        End If
        If uo.IsDateCreated Then
            oContract.DateCreated = uo.DateCreated
        End If
        If uo.IsHRResponsible Then
            oContract.HRResponsible = os.GetObject(uo.HRResponsible)
        End If
        If uo.IsJobNumberObjects Then
            oContract.JobNumberObjects = os.GetObject(uo.JobNumberObjects)
        End If

        If uo.IsUniqueObjects Then
            oContract.UniqueObjects = os.GetObject(uo.UniqueObjects)
        End If
        If uo.IsState Then
            oContract.State = uo.State
        End If
        If uo.IsDefinite Then
            oContract.Definite = uo.Definite
        End If

        If uo.IsTerminateDay Then
            oContract.TerminateDay = uo.TerminateDay
        End If
    Next oContract
    ' A single commit after the loop saves all the edited contracts together.
    os.CommitChanges()
End Sub

Private Sub ContractRows_ListView_Invoice_Advance_DeleteAction_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    Try
        Dim os As XPObjectSpace = Me.View.ObjectSpace
        Dim oContractRows As ContractRows = TryCast(Me.View.SelectedObjects(0), ContractRows)
        ' A count of 1 means the selected row is the contract's only row, so the contract is
        ' deleted along with it.
        If oContractRows.Contracts.ContractRows.Count = 1 Then
            'Contract silinəcək...
            os.Delete(oContractRows.Contracts)
        End If
        ' Finds the advance-money record whose ContractRows reference is the selected row, passed
        ' as the criteria parameter.
        Dim oCRMEstate_Opportunity_AdvanceMoney As CRMEstate_Opportunity_AdvanceMoney = os.FindObject(Of CRMEstate_Opportunity_AdvanceMoney)(CriteriaOperator.Parse("ContractRows=?", oContractRows))
        os.Delete(oCRMEstate_Opportunity_AdvanceMoney)
        os.CommitChanges()
    Catch ex As Exception
        ' On any exception, nothing is committed and the message is shown with a localized
        ' caption.
        MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
    End Try
End Sub

Private Sub aDescriptionSelect_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aDescriptionSelect.CustomizePopupWindowParams
    Dim os As XPObjectSpace = Application.CreateObjectSpace
    Dim osDetail As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
    Dim newInvoiceHeader_DescriptionChanger_PopUp As InvoiceHeader_DescriptionChanger_PopUp
    ' The popup objects live in a new object space, while the invoice headers are read through the
    ' detail view's session.
    Dim DataCollectionSource As New CollectionSource(os, GetType(InvoiceHeader_DescriptionChanger_PopUp))
    Dim listInvoiceHeader_DescriptionChanger_PopUp As XPQuery(Of InvoiceHeader) = New XPQuery(Of InvoiceHeader)(osDetail.Session)
    ' Grouping by Description leaves one entry per distinct non-empty description. For example,
    ' headers "A", "A" and "B" give two popup rows.
    Dim vInvoiceHeader_DescriptionChanger_PopUp = From _InvoiceHeader In listInvoiceHeader_DescriptionChanger_PopUp Where _InvoiceHeader.Description <> Nothing Group By Description = _InvoiceHeader.Description Into g = Group Select Description
    For Each newDesc In vInvoiceHeader_DescriptionChanger_PopUp
        newInvoiceHeader_DescriptionChanger_PopUp = os.CreateObject(Of InvoiceHeader_DescriptionChanger_PopUp)
        newInvoiceHeader_DescriptionChanger_PopUp.Description = newDesc
        DataCollectionSource.Add(newInvoiceHeader_DescriptionChanger_PopUp)
    Next
    ' The list view shows only the objects added to DataCollectionSource, not everything stored
    ' for that type.
    e.View = Application.CreateListView("InvoiceHeader_DescriptionChanger_PopUp_ListView", DataCollectionSource, False)
End Sub

Private Sub aDescriptionSelect_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aDescriptionSelect.Execute
    Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
    Dim _selectedContractsRowsToInvoice As ContractsRowsToInvoice = TryCast(Me.View.SelectedObjects(0), ContractsRowsToInvoice)
    With e
        Dim UO As Object
        For Each UO In .PopupWindow.View.SelectedObjects
            With _selectedContractsRowsToInvoice
                ' Each selected description is appended on a new line. For example, "X" with "Y"
                ' and "Z" picked becomes "X", "Y" and "Z" on three lines. An empty description
                ' starts with a line break.
                .Description = .Description & vbCrLf & TryCast(UO, InvoiceHeader_DescriptionChanger_PopUp).Description
            End With
        Next UO
    End With
End Sub

Private Sub aMarkAsTerminating_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aMarkAsTerminating.CustomizePopupWindowParams
    Dim os As XPObjectSpace = Application.CreateObjectSpace
    ' A new popup object in its own object space gives the user an empty date form each time.
    Dim uo As ContractDatePopup = os.CreateObject(Of ContractDatePopup)
    e.View = Application.CreateDetailView(os, "ContractDatePopup_DetailView", True, uo)
End Sub

Private Sub aMarkAsTerminating_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aMarkAsTerminating.Execute
    Dim uoContracts As Contracts = TryCast(Me.View.SelectedObjects(0), Contracts)
    Dim uo As ContractDatePopup = TryCast(e.PopupWindow.View.SelectedObjects(0), ContractDatePopup)
    Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
    ' The contract is marked Terminating with the popup's date and committed before the view is
    ' closed.
    uoContracts.State = State.Terminating
    uoContracts.DateTerminating = uo.DateTerminating
    os.CommitChanges()
    Me.View.Close()
End Sub
#End Region
End Class

' Handles toolbar actions of a view controller that edits the nested lists of an APCSheetHeader:
' presentation rows, territorial rows, and per-product rows that receive contracts. Popup actions
' work in two steps. CustomizePopupWindowParams builds a parameter object in a fresh object space
' and shows it as a detail view; Execute reads the confirmed object into its own fresh object
' space, writes the target rows, commits and then calls OriginalObjectSpaceRefresh. Most handlers
' find their header as the master object of the nested list view and keep RowIndex values as a
' gap-free 1..n sequence per header by renumbering after rows leave a group. Every handler catches
' all exceptions and shows the message in a critical message box instead of letting them escape.
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.XtraEditors

Partial Public Class APCSheetVC
    Inherits DevExpress.ExpressApp.ViewController

#Region "Customers ------------------------------------------------------------------"

    ''' <summary>
    ''' Adds one APCSheetPresentation row to the header from the values entered in the popup. The
    ''' work happens in a separate object space disposed by the Using block, so if any check throws
    ''' before CommitChanges nothing is saved and the message box reports the error.
    ''' </summary>
    Private Sub aAPCSheetPresentation_New_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aAPCSheetPresentation_New.Execute
        Try
            'Parent & popup window
            Using tObjectSpace As XPObjectSpace = Application.CreateObjectSpace
            ' The header is the master object of the nested list, reached through ListView,
            ' PropertyCollectionSource and MasterObject. If the view is not a ListView, the
            ' chained TryCast yields Nothing and the .CollectionSource access throws, which the
            ' Catch turns into the message box. GetObject brings the header into this object space
            ' so the new row and the header share one session.
            Dim tAPCSheetHeader As APCSheetHeader = tObjectSpace.GetObject(TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, APCSheetHeader))
            ' The same message is thrown for every missing-object check in this file, so the user
            ' sees one generic text whatever the cause.
            If tAPCSheetHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            ' Only the first selected object of the popup view is used, and GetObject reloads it
            ' into this object space before its values are copied.
            Dim tAPCSheetPresentation_New_PopUp As APCSheetPresentation_New_PopUp = tObjectSpace.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), APCSheetPresentation_New_PopUp))
            If tAPCSheetPresentation_New_PopUp Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            'Create
            Dim tAPCSheetPresentation As New APCSheetPresentation(tObjectSpace.Session)
            With tAPCSheetPresentation
                .APCSheetHeader = tAPCSheetHeader
                ' RowIndex takes the number of presentation rows the header reports at this
                ' moment, read after the header has been assigned.
                .RowIndex = tAPCSheetHeader.APCSheetPresentation.Count
                ' Products is a referenced persistent object, so it is fetched into this object
                ' space through GetObject rather than assigned across sessions; Area and
                ' PresentationYear are plain values and are copied directly.
                .Products = tObjectSpace.GetObject(Of Products)(tAPCSheetPresentation_New_PopUp.Products)
                .Area = tAPCSheetPresentation_New_PopUp.Area
                .PresentationYear = tAPCSheetPresentation_New_PopUp.PresentationYear
            End With
            'Refresh
            tObjectSpace.CommitChanges()    'This will automatically call the objectspace_objectschanged event
            ' Called only after CommitChanges, so whatever it reloads already contains the saved
            ' row.
            OriginalObjectSpaceRefresh()
            End Using
        Catch ex As Exception
            ' Any failure, including the checks above, ends here: the exception text is shown with
            ' a localized caption and the handler returns normally.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Prepares the dialog for adding a non-involved territorial row by showing a fresh
    ''' APCSheetByTerritorial_New_PopUp in the named detail view. The object space is not wrapped in
    ''' Using because the popup view keeps working with it after this handler returns.
    ''' </summary>
    Private Sub aAPCSheetByTerritorialNo_New_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aAPCSheetByTerritorialNo_New.CustomizePopupWindowParams
        Try
            Dim tObjectSpace As XPObjectSpace = Application.CreateObjectSpace
            'Create the window parameters
            Dim tAPCSheetByTerritorial_New_PopUp As New APCSheetByTerritorial_New_PopUp(tObjectSpace.Session)
            ' NeedProducts is False here, and the matching Execute handler ignores any product and
            ' stores Products as Nothing.
            tAPCSheetByTerritorial_New_PopUp.NeedProducts = False
            e.View = Application.CreateDetailView(tObjectSpace, "APCSheetByTerritorial_New_PopUp_DetailView", True, tAPCSheetByTerritorial_New_PopUp)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Saves the popup values as a new APCSheetByTerritorial row with Involved False, numbered at
    ''' the end of the header's non-involved rows, then commits and refreshes.
    ''' </summary>
    Private Sub aAPCSheetByTerritorialNo_New_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aAPCSheetByTerritorialNo_New.Execute
        Try
            'Parent & popup window
            Using tObjectSpace As XPObjectSpace = Application.CreateObjectSpace
            Dim tAPCSheetHeader As APCSheetHeader = tObjectSpace.GetObject(TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, APCSheetHeader))
            If tAPCSheetHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            Dim tAPCSheetByTerritorial_New_PopUp As APCSheetByTerritorial_New_PopUp = tObjectSpace.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), APCSheetByTerritorial_New_PopUp))
            If tAPCSheetByTerritorial_New_PopUp Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            ' Counts only this header's rows with Involved False, because involved and
            ' non-involved rows keep separate RowIndex sequences, as the renumbering in the delete
            ' and InvolvedOUT handlers shows.
            Dim tXPCollection As New XPCollection(Of APCSheetByTerritorial)(tObjectSpace.Session, CriteriaOperator.Parse("APCSheetHeader=? AND Involved=False", tAPCSheetHeader))
            'Create
            Dim tAPCSheetByTerritorial As New APCSheetByTerritorial(tObjectSpace.Session)
            With tAPCSheetByTerritorial
                .APCSheetHeader = tAPCSheetHeader
                ' The new row goes one past the count the collection reports when it is read here;
                ' for example, a count of 3 gives RowIndex 4.
                .RowIndex = tXPCollection.Count + 1
                .Involved = False
                .City = tAPCSheetByTerritorial_New_PopUp.City
                .LotNumber = tAPCSheetByTerritorial_New_PopUp.LotNumber
                .BlockNumber = tAPCSheetByTerritorial_New_PopUp.BlockNumber
                .Area = tAPCSheetByTerritorial_New_PopUp.Area
                ' A row added here is never tied to a product; InvolvedOUT also clears Products
                ' when it moves a row back into this group.
                .Products = Nothing
                .OwnerState = tAPCSheetByTerritorial_New_PopUp.OwnerState
                .DueDateRent = tAPCSheetByTerritorial_New_PopUp.DueDateRent
            End With
            'Refresh
            tObjectSpace.CommitChanges()    'This will automatically call the objectspace_objectschanged event
            OriginalObjectSpaceRefresh()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Deletes all selected territorial rows and then closes the gaps in the header's non-involved
    ''' RowIndex sequence. The selected objects belong to the view's object space, so each is
    ''' fetched into the new object space through GetObject before deletion.
    ''' </summary>
    Private Sub aAPCSheetByTerritorialNo_Delete_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aAPCSheetByTerritorialNo_Delete.Execute
        Try
            'Parents & selected objects
            Using tObjectSpace As XPObjectSpace = Application.CreateObjectSpace
            Dim tAPCSheetHeader As APCSheetHeader = tObjectSpace.GetObject(TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, APCSheetHeader))
            If tAPCSheetHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            Dim tArrayList As New ArrayList()
            ' The loop variable is typed APCSheetByTerritorial, so a selected object of another
            ' type throws an InvalidCastException that the Catch reports.
            For Each tItem As APCSheetByTerritorial In View.SelectedObjects
                tArrayList.Add(tObjectSpace.GetObject(tItem))
            Next
            'Delete & refresh
            tObjectSpace.Delete(tArrayList)
            ' Committing the delete first means the query below no longer returns the removed
            ' rows, so only the surviving rows are renumbered.
            tObjectSpace.CommitChanges()
            'Refresh RowIndexes
            Dim tRowIndex As Long = 1
            ' Loads this header's remaining non-involved rows in ascending RowIndex order and
            ' rewrites them as 1, 2, 3 and so on, keeping their relative order; for example, rows
            ' 1, 2, 3, 4 with row 2 deleted become 1, 2, 3. Involved rows are not touched here.
            Dim tXPCollection As New XPCollection(Of APCSheetByTerritorial)(tObjectSpace.Session, CriteriaOperator.Parse("APCSheetHeader=? AND Involved=False", tAPCSheetHeader), New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
            If tXPCollection.Count > 0 Then
                For Each tItem As APCSheetByTerritorial In tXPCollection
                    tItem.RowIndex = tRowIndex
                    tRowIndex = tRowIndex + 1
                Next
                ' The second commit is skipped when no rows remain, since then there is nothing to
                ' renumber.
                tObjectSpace.CommitChanges()
            End If
            OriginalObjectSpaceRefresh()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Creates a Contracts record for each selected APCSheetByProducts row that has none yet.
    ''' Unlike the other handlers, it works on the view's own object space of a header detail view
    ''' rather than a separate one. The header must be accepted and must have at least one products
    ''' row, and the selected rows come from the nested APCSheetByProducts list editor.
    ''' </summary>
    Private Sub aAPCSheetHeaderCreate_Contracts_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aAPCSheetHeaderCreate_Contracts.Execute
        Try
            Dim tObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim tAPCSheetHeader As APCSheetHeader = TryCast(View.SelectedObjects(0), APCSheetHeader)
            'Checks
            If tAPCSheetHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            ' eAPCStatus.eAccepted is the only status from which contracts are created; any other
            ' status stops the handler before any object is changed.
            If tAPCSheetHeader.APCStatus <> eAPCStatus.eAccepted Then Throw New Exception("*Csak elfogatott státuszú adatlapról lehet szerződést készítnei!")
            If tAPCSheetHeader.APCSheetByProducts.Count = 0 Then Throw New Exception("*Az adatlapnak nincs egyetlen olyan sora sem, melyről szerződést lehetne készíteni!")
            'For each selected rows
            Dim tListPropertyEditor As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("APCSheetByProducts"), ListPropertyEditor)
            Dim tCounter As Long = 0
            ' This first pass only validates. If any selected row without a contract has no
            ' ProductsFunding for its product, the handler throws before a single contract is
            ' created, so a missing funding record never leaves the selection half processed.
            For Each tObj As APCSheetByProducts In tListPropertyEditor.ListView.SelectedObjects
                If tObj.Contracts Is Nothing AndAlso tObjectSpace.FindObject(Of ProductsFunding)(CriteriaOperator.Parse("Products=?", tObj.Products)) Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            Next
            ' The second pass creates the contracts. Rows that already have one are skipped and
            ' not counted, so running the action twice on the same rows adds nothing.
            For Each tObj As APCSheetByProducts In tListPropertyEditor.ListView.SelectedObjects
                'If there is no contract yet
                If tObj.Contracts Is Nothing Then
                    'Optics
                    tCounter += 1
                    'Get funding
                    Dim tProductsFunding As ProductsFunding = tObjectSpace.FindObject(Of ProductsFunding)(CriteriaOperator.Parse("Products=?", tObj.Products))
                    ' The HUF currency is looked up by ShortName for each new contract and used
                    ' both as the contract currency and the invoice currency; if no such record
                    ' exists, both stay Nothing.
                    Dim tCurrencyName As CurrencyName = tObjectSpace.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
                    'Create contract
                    Dim tContracts As New Contracts(tObjectSpace.Session)
                    With tContracts
                        .CustomersFrom = tAPCSheetHeader.CustomersFrom
                        .Customers = tAPCSheetHeader.Customers
                        ' The contract date comes from the row's signature date, while the
                        ' customers and the short name come from the header.
                        .DateCreated = tObj.ContractsSignatureDate
                        .ContractTemplate = tProductsFunding.ContractTemplate
                        .CurrencyName = tCurrencyName
                        .CurrencyName_Invoice = tCurrencyName
                        ' The body is read from the template assigned just above, so this line
                        ' must follow the ContractTemplate assignment.
                        .DocumentBody = .ContractTemplate.DocumentBody
                        .ShortName = tAPCSheetHeader.ShortName
                    End With
                    'Update APCSheetByProducts
                    tObj.Contracts = tContracts
                End If
            Next
            ' If every selected row already holds a contract, the counter stays 0 and the handler
            ' throws; no object was created in that case, so the message box is the only effect.
            If tCounter = 0 Then Throw New Exception("*A kijelölt sorok mindegyikéhez tartozik szerződés!")
            ' Saves all new contracts and the updated row links in one commit of the view's object
            ' space. There is no separate object space to reconcile here, so
            ' OriginalObjectSpaceRefresh is not called.
            tObjectSpace.CommitChanges() 'This will automatically call the objectspace_objectschanged event
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

#End Region

#Region "aAPCSheetByTerritorial_Change"

    ''' <summary>
    ''' Opens the change dialog prefilled with the header and with the first selected territorial
    ''' row's City, LotNumber, BlockNumber, OwnerState and DueDateRent. Area and Products are not
    ''' copied, so they cannot be edited through this dialog. The object space stays open for the
    ''' popup view to use.
    ''' </summary>
    Private Sub aAPCSheetByTerritorial_Change_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aAPCSheetByTerritorial_Change.CustomizePopupWindowParams
        Try
            Dim tObjectSpace As XPObjectSpace = Application.CreateObjectSpace
            Dim tAPCSheetHeader As APCSheetHeader = tObjectSpace.GetObject(TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, APCSheetHeader))
            If tAPCSheetHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            ' The selected row is read from the view without GetObject because only its values are
            ' copied into the popup object, not the object itself.
            Dim tAPCSheetByTerritorial As APCSheetByTerritorial = TryCast(View.SelectedObjects(0), APCSheetByTerritorial)
            If tAPCSheetByTerritorial Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            'Create the window parameters
            Dim tAPCSheetByTerritorial_Change_PopUp As New APCSheetByTerritorial_Change_PopUp(tObjectSpace.Session)
            With tAPCSheetByTerritorial_Change_PopUp
                .APCSheetHeader = tAPCSheetHeader
                .City = tAPCSheetByTerritorial.City
                .LotNumber = tAPCSheetByTerritorial.LotNumber
                .BlockNumber = tAPCSheetByTerritorial.BlockNumber
                .OwnerState = tAPCSheetByTerritorial.OwnerState
                .DueDateRent = tAPCSheetByTerritorial.DueDateRent
            End With
            ' The ChangeNo action below uses the same detail view.
            e.View = Application.CreateDetailView(tObjectSpace, "APCSheetByTerritorial_Change_PopUp_DetailView", True, tAPCSheetByTerritorial_Change_PopUp)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Writes the edited values from the popup back onto the first selected territorial row in a
    ''' separate object space, then commits and refreshes. Only the five fields shown in the popup
    ''' change; RowIndex, Involved, Area and Products keep their values.
    ''' </summary>
    Private Sub aAPCSheetByTerritorial_Change_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aAPCSheetByTerritorial_Change.Execute
        Try
            'Parent & popup window & selected objects
            Using tObjectSpace As XPObjectSpace = Application.CreateObjectSpace
            Dim tAPCSheetHeader As APCSheetHeader = tObjectSpace.GetObject(TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, APCSheetHeader))
            If tAPCSheetHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            ' The row is refetched into this object space so the edit is committed here and not in
            ' the view's object space.
            Dim tAPCSheetByTerritorial As APCSheetByTerritorial = tObjectSpace.GetObject(TryCast(View.SelectedObjects(0), APCSheetByTerritorial))
            If tAPCSheetByTerritorial Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            Dim tAPCSheetByTerritorial_Change_PopUp As APCSheetByTerritorial_Change_PopUp = tObjectSpace.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), APCSheetByTerritorial_Change_PopUp))
            If tAPCSheetByTerritorial_Change_PopUp Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            'Update
            With tAPCSheetByTerritorial
                .City = tAPCSheetByTerritorial_Change_PopUp.City
                .LotNumber = tAPCSheetByTerritorial_Change_PopUp.LotNumber
                .BlockNumber = tAPCSheetByTerritorial_Change_PopUp.BlockNumber
                .OwnerState = tAPCSheetByTerritorial_Change_PopUp.OwnerState
                .DueDateRent = tAPCSheetByTerritorial_Change_PopUp.DueDateRent
            End With
            'Refresh
            tObjectSpace.CommitChanges()    'This will automatically call the objectspace_objectschanged event
            OriginalObjectSpaceRefresh()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Does the same prefilling as aAPCSheetByTerritorial_Change for the separate ChangeNo action;
    ''' the popup type and the detail view are shared.
    ''' </summary>
    Private Sub aAPCSheetByTerritorial_ChangeNo_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aAPCSheetByTerritorial_ChangeNo.CustomizePopupWindowParams
        Try
            Dim tObjectSpace As XPObjectSpace = Application.CreateObjectSpace
            Dim tAPCSheetHeader As APCSheetHeader = tObjectSpace.GetObject(TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, APCSheetHeader))
            If tAPCSheetHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            Dim tAPCSheetByTerritorial As APCSheetByTerritorial = TryCast(View.SelectedObjects(0), APCSheetByTerritorial)
            If tAPCSheetByTerritorial Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            'Create the window parameters
            Dim tAPCSheetByTerritorial_Change_PopUp As New APCSheetByTerritorial_Change_PopUp(tObjectSpace.Session)
            With tAPCSheetByTerritorial_Change_PopUp
                .APCSheetHeader = tAPCSheetHeader
                .City = tAPCSheetByTerritorial.City
                .LotNumber = tAPCSheetByTerritorial.LotNumber
                .BlockNumber = tAPCSheetByTerritorial.BlockNumber
                .OwnerState = tAPCSheetByTerritorial.OwnerState
                .DueDateRent = tAPCSheetByTerritorial.DueDateRent
            End With
            e.View = Application.CreateDetailView(tObjectSpace, "APCSheetByTerritorial_Change_PopUp_DetailView", True, tAPCSheetByTerritorial_Change_PopUp)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Applies the same update as aAPCSheetByTerritorial_Change_Execute when the ChangeNo action is
    ''' confirmed.
    ''' </summary>
    Private Sub aAPCSheetByTerritorial_ChangeNo_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aAPCSheetByTerritorial_ChangeNo.Execute
        Try
            'Parent & popup window & selected objects
            Using tObjectSpace As XPObjectSpace = Application.CreateObjectSpace
            Dim tAPCSheetHeader As APCSheetHeader = tObjectSpace.GetObject(TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, APCSheetHeader))
            If tAPCSheetHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            Dim tAPCSheetByTerritorial As APCSheetByTerritorial = tObjectSpace.GetObject(TryCast(View.SelectedObjects(0), APCSheetByTerritorial))
            If tAPCSheetByTerritorial Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            Dim tAPCSheetByTerritorial_Change_PopUp As APCSheetByTerritorial_Change_PopUp = tObjectSpace.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), APCSheetByTerritorial_Change_PopUp))
            If tAPCSheetByTerritorial_Change_PopUp Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            'Update
            With tAPCSheetByTerritorial
                .City = tAPCSheetByTerritorial_Change_PopUp.City
                .LotNumber = tAPCSheetByTerritorial_Change_PopUp.LotNumber
                .BlockNumber = tAPCSheetByTerritorial_Change_PopUp.BlockNumber
                .OwnerState = tAPCSheetByTerritorial_Change_PopUp.OwnerState
                .DueDateRent = tAPCSheetByTerritorial_Change_PopUp.DueDateRent
            End With
            'Refresh
            tObjectSpace.CommitChanges()    'This will automatically call the objectspace_objectschanged event
            OriginalObjectSpaceRefresh()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Takes the first selected territorial row out of involvement. Its Area is subtracted from
    ''' this header's APCSheetByProducts and APCSheetPresentation rows for the row's product, and
    ''' either row is deleted if it reaches exactly zero. The same Area is added to the header's
    ''' presentation row that has no product. The territorial row then loses its product and becomes
    ''' non-involved, and the affected RowIndex sequences are renumbered.
    ''' </summary>
    Private Sub aAPCSheetByTerritorial_InvolvedOUT_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aAPCSheetByTerritorial_InvolvedOUT.Execute
        Try
            'Parents & selected objects
            Using tObjectSpace As XPObjectSpace = Application.CreateObjectSpace
            Dim tAPCSheetHeader As APCSheetHeader = tObjectSpace.GetObject(TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, APCSheetHeader))
            If tAPCSheetHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            ' Only the first selected row is processed, even if several are selected.
            Dim tAPCSheetByTerritorial As APCSheetByTerritorial = tObjectSpace.GetObject(TryCast(View.SelectedObjects(0), APCSheetByTerritorial))
            If tAPCSheetByTerritorial Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            'Bool - needed for delete
            Dim tbAPCSheetByProducts_Delete As Boolean = False
            ' These flags record whether the products list or the presentation list changed its
            ' member count; only a flagged list is renumbered after the first commit.
            Dim tbAPCSheetPresentation_Delete As Boolean = False
            'Get APCSheetByProducts & delete - modify if exists
            Dim tRowIndex As Long = 1
            ' Both lookups use the territorial row's Products before it is cleared further down,
            ' so the clearing must stay after them.
            Dim tAPCSheetByProducts As APCSheetByProducts = tObjectSpace.FindObject(Of APCSheetByProducts)(CriteriaOperator.Parse("APCSheetHeader=? AND Products=?", tAPCSheetHeader, tAPCSheetByTerritorial.Products))
            If Not tAPCSheetByProducts Is Nothing Then
                ' For example, ContractQuantity 10 and territorial Area 4 leave 6 on the row,
                ' while Area 10 gives exactly 0 and the row is deleted. Only an exact zero deletes
                ' the row.
                If (tAPCSheetByProducts.ContractQuantity - tAPCSheetByTerritorial.Area) = 0 Then
                    tObjectSpace.Delete(tAPCSheetByProducts)
                    tbAPCSheetByProducts_Delete = True
                Else
                    With tAPCSheetByProducts
                        .ContractQuantity = .ContractQuantity - tAPCSheetByTerritorial.Area
                    End With
                End If
            End If
            'Get APCSheetPresentation & delete - modify if exists
            Dim tAPCSheetPresentation As APCSheetPresentation = tObjectSpace.FindObject(Of APCSheetPresentation)(CriteriaOperator.Parse("APCSheetHeader=? AND Products=?", tAPCSheetHeader, tAPCSheetByTerritorial.Products))
            If Not tAPCSheetPresentation Is Nothing Then
                ' The presentation row follows the same rule on its Area: for example, 7 minus 7
                ' deletes it and 7 minus 3 leaves 4.
                If (tAPCSheetPresentation.Area - tAPCSheetByTerritorial.Area) = 0 Then
                    tObjectSpace.Delete(tAPCSheetPresentation)
                    tbAPCSheetPresentation_Delete = True
                Else
                    With tAPCSheetPresentation
                        .Area = .Area - tAPCSheetByTerritorial.Area
                    End With
                End If
            End If
            'Get or create APCSheetPresentation = 0
            Dim tAPCSheetPresentation_0 As APCSheetPresentation = tObjectSpace.FindObject(Of APCSheetPresentation)(CriteriaOperator.Parse("APCSheetHeader=? AND IsNull(Products)=True", tAPCSheetHeader))
            ' The product-less presentation row collects the area released from products, so if it
            ' exists its Area grows; for example, 5 plus 4 gives 9.
            If Not tAPCSheetPresentation_0 Is Nothing Then
                With tAPCSheetPresentation_0
                    .Area = .Area + tAPCSheetByTerritorial.Area
                End With
            Else
                ' Otherwise a new product-less row is created at the end of the header's
                ' presentation list. Its year is set to one more than the year taken from
                ' GetSQLTime for this session.
                tAPCSheetPresentation_0 = New APCSheetPresentation(tObjectSpace.Session)
                With tAPCSheetPresentation_0
                    .APCSheetHeader = tAPCSheetHeader
                    .RowIndex = tAPCSheetHeader.APCSheetPresentation.Count + 1
                    .Products = Nothing
                    .PresentationYear = GetSQLTime(tObjectSpace.Session).Year + 1
                    .Area = tAPCSheetByTerritorial.Area
                End With
                ' A new row changes the presentation list, so that list's RowIndex sequence is
                ' also rebuilt after the commit.
                tbAPCSheetPresentation_Delete = True
            End If
            'Update APCSheetByTerritorial
            tAPCSheetByTerritorial.Products = Nothing
            ' The row leaves the involved group but keeps its old RowIndex until the renumbering
            ' below.
            tAPCSheetByTerritorial.Involved = False
            'Refresh & commit
            tObjectSpace.CommitChanges()
            'Refresh RowIndexes
            'APCSheetByProducts
            If tbAPCSheetByProducts_Delete Then
                ' The first commit above happens before any renumbering, so deleted products or
                ' presentation rows no longer appear in these queries.
                tRowIndex = 1
                ' Rewrites the header's remaining products rows as 1..n in their existing order.
                Dim tXPCollection_APCSheetByProducts As New XPCollection(Of APCSheetByProducts)(tObjectSpace.Session, CriteriaOperator.Parse("APCSheetHeader=?", tAPCSheetHeader), New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                If tXPCollection_APCSheetByProducts.Count > 0 Then
                    For Each tItem As APCSheetByProducts In tXPCollection_APCSheetByProducts
                        tItem.RowIndex = tRowIndex
                        tRowIndex = tRowIndex + 1
                    Next
                End If
            End If
            'APCSheetPresentation
            If tbAPCSheetPresentation_Delete Then
                tRowIndex = 1
                ' Does the same for presentation rows, including a newly created product-less row
                ' whose index was count + 1.
                Dim tXPCollection_APCSheetPresentation As New XPCollection(Of APCSheetPresentation)(tObjectSpace.Session, CriteriaOperator.Parse("APCSheetHeader=?", tAPCSheetHeader), New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                If tXPCollection_APCSheetPresentation.Count > 0 Then
                    For Each tItem As APCSheetPresentation In tXPCollection_APCSheetPresentation
                        tItem.RowIndex = tRowIndex
                        tRowIndex = tRowIndex + 1
                    Next
                End If
            End If
            'APCSheetByTerritorial - Involved=True
            tRowIndex = 1
            ' Involved rows are renumbered every time, because removing this row from their group
            ' leaves a gap; for example, 1, 2, 3 with row 2 moved out become 1, 2.
            Dim tXPCollection_APCSheetByTerritorial_Involved As New XPCollection(Of APCSheetByTerritorial)(tObjectSpace.Session, CriteriaOperator.Parse("APCSheetHeader=? AND Involved=True", tAPCSheetHeader), New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
            If tXPCollection_APCSheetByTerritorial_Involved.Count > 0 Then
                For Each tItem As APCSheetByTerritorial In tXPCollection_APCSheetByTerritorial_Involved
                    tItem.RowIndex = tRowIndex
                    tRowIndex = tRowIndex + 1
                Next
            End If
            'APCSheetByTerritorial - Involved=False
            tRowIndex = 1
            ' Non-involved rows are renumbered separately. The moved row enters this sequence at
            ' the place its old RowIndex gives it in the ascending sort, and is then numbered with
            ' the rest.
            Dim tXPCollection_APCSheetByTerritorial_Involved0 As New XPCollection(Of APCSheetByTerritorial)(tObjectSpace.Session, CriteriaOperator.Parse("APCSheetHeader=? AND Involved=False", tAPCSheetHeader), New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
            If tXPCollection_APCSheetByTerritorial_Involved0.Count > 0 Then
                For Each tItem0 As APCSheetByTerritorial In tXPCollection_APCSheetByTerritorial_Involved0
                    tItem0.RowIndex = tRowIndex
                    tRowIndex = tRowIndex + 1
                Next
            End If

            'commit & refresh - commit will automatically call the objectspace_objectschanged event
            tObjectSpace.CommitChanges()
            ' Called after the second commit, which saved the new RowIndex values.
            OriginalObjectSpaceRefresh()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

#End Region

End Class

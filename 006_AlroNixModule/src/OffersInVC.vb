' Switches the incoming-offer actions on or off for each view it is attached to, and runs those
' actions on offer headers and their rows. On activation it first turns off a fixed set of
' actions, then turns some back on according to View.Id; OnDeactivated undoes these switches for
' the same ids. The row actions add, delete, reorder, bulk-edit and re-load rows. The header
' actions finalise, clone, print, change state, recompute prices, link outgoing offers and build
' an incoming delivery note from quantities not yet delivered. The popup actions run
' CustomizePopupWindowParams, then Execute or Cancel. The bulk-edit and state-change popups work
' on _selection, which the SelectionChanged handler fills only while _noselect is False.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Xpo
Imports DevExpress.XtraReports.UI


''' <summary>
''' *Bejövő árajánlatok tételei
''' </summary>
''' <remarks></remarks>
Partial Public Class OffersInVC
    Inherits ViewController

    ''' <summary>
    ''' The objects from the last non-empty selection in a tracked list view. The SelectionChanged
    ''' handler copies them here, and the Execute handlers of aOffersIn_ChangeRows and
    ''' aOfferIn_ChangeState apply their changes to every entry.
    ''' </summary>
    Protected _selection As New ArrayList
    ''' <summary>
    ''' While True, selection changes leave _selection untouched. The two popup actions above set it
    ''' in CustomizePopupWindowParams and clear it in Execute or Cancel, so the snapshot taken
    ''' before the popup opened is the one that gets edited.
    ''' </summary>
    Protected _noselect As Boolean = False

    ''' <summary>
    ''' Builds the designer components, then RegisterActions hands the actions held in components to
    ''' the controller, so the Handles clauses below receive their events.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        ' The base call comes first so the framework's activation is complete before the View.Id
        ' checks switch actions.
        MyBase.OnActivated()

        ' All eight actions are switched off under the same empty key. Each branch below writes
        ' that same key again, so the last value written decides. For example, in
        ' OfferInHeader_ListView_Editable all eight end up off except aOffersInFinal.
        Frame.GetController(Of OffersInVC).aTotable_OfferIn.Active.SetItemValue("", False)
        Frame.GetController(Of OffersInVC).aTotableD_OfferIn.Active.SetItemValue("", False)
        Frame.GetController(Of OffersInVC).aUp_OfferIn.Active.SetItemValue("", False)
        Frame.GetController(Of OffersInVC).aDown_OfferIn.Active.SetItemValue("", False)
        Frame.GetController(Of OffersInVC).aOffersInFinal.Active.SetItemValue("", False)
        Frame.GetController(Of OffersInVC).aOffersIn_ChangeRows.Active.SetItemValue("", False)
        Frame.GetController(Of OffersInVC).aInsertServicesToOfferIN.Active.SetItemValue("", False)
        Frame.GetController(Of OffersInVC).aOfferIn_ChangeState.Active.SetItemValue("", False)
        '
        If View.Id = "OfferInHeader_ListView_Editable" Then
            ' In the editable header list the only action left on is finalising.
            Frame.GetController(Of OffersInVC).aOffersInFinal.Active.SetItemValue("", True)
        End If
        '
        If View.Id = "OfferInHeader_ListView_NotEditable" Or View.Id = "CRM_Opportunities_OfferInHeader_ListView" Then
            ' The non-editable and CRM header lists get the state-change popup. Their selection is
            ' tracked so that aOfferIn_ChangeState_Execute knows which headers to change.
            Frame.GetController(Of OffersInVC).aOfferIn_ChangeState.Active.SetItemValue("", True)
            ' This subscription is removed again in OnDeactivated for the same view ids, so the
            ' handler is attached once per activation.
            AddHandler View.SelectionChanged, AddressOf OfferInHeader_OfferInRows_ListView_SelectionChanged
        End If
        '
        If View.Id = "OfferInHeader_OfferInRows_ListView" Then
            ' In the nested rows list the standard delete, link/unlink, new, clone and open-object
            ' controllers are turned off, so rows change only through this controller's actions.
            ' OnDeactivated turns them back on.
            Frame.GetController(Of SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            '
            Frame.GetController(Of OffersInVC).aUp_OfferIn.Active.SetItemValue("", True)
            Frame.GetController(Of OffersInVC).aDown_OfferIn.Active.SetItemValue("", True)
            Frame.GetController(Of OffersInVC).aOffersIn_ChangeRows.Active.SetItemValue("", True)
            Frame.GetController(Of OffersInVC).aInsertServicesToOfferIN.Active.SetItemValue("", True)
            ' Selection tracking gives aOffersIn_ChangeRows the set of rows to edit.
            AddHandler View.SelectionChanged, AddressOf OfferInHeader_OfferInRows_ListView_SelectionChanged
        End If
        '
        If View.Id = "OfferInHeader_DetailView" Then
            ' In the header detail view, SelectedObjects(0) is the header being shown. The
            ' finalise, add-row, delete-rows and back-to-edit actions follow its IsEditable flag.
            ' If the cast gives Nothing, none of the four is touched here; aBackToRowEdit_OfferIn
            ' is not among the eight reset above, so it then keeps its earlier state.
            Dim _OfferInHeader As OfferInHeader = TryCast(View.SelectedObjects(0), OfferInHeader)
            If _OfferInHeader IsNot Nothing Then
                If Not _OfferInHeader.IsEditable Then
                    Frame.GetController(Of OffersInVC).aOffersInFinal.Active.SetItemValue("", False)
                    Frame.GetController(Of OffersInVC).aTotable_OfferIn.Active.SetItemValue("", False)
                    Frame.GetController(Of OffersInVC).aTotableD_OfferIn.Active.SetItemValue("", False)
                    Frame.GetController(Of OffersInVC).aBackToRowEdit_OfferIn.Active.SetItemValue("", False)
                Else
                    Frame.GetController(Of OffersInVC).aOffersInFinal.Active.SetItemValue("", True)
                    Frame.GetController(Of OffersInVC).aTotable_OfferIn.Active.SetItemValue("", True)
                    Frame.GetController(Of OffersInVC).aTotableD_OfferIn.Active.SetItemValue("", True)
                    Frame.GetController(Of OffersInVC).aBackToRowEdit_OfferIn.Active.SetItemValue("", True)
                End If
            End If
        End If
        ' In the subcontractor header list, printing, cloning and delivery-note creation are
        ' hidden, and OnDeactivated restores them.
        If View.Id = "OfferInHeader_ListView_Subcontractor" Then
            Frame.GetController(Of OffersInVC).aPrintOfferIn.Active.SetItemValue("", False)
            Frame.GetController(Of OffersInVC).aCloneOfferIn.Active.SetItemValue("", False)
            Frame.GetController(Of OffersInVC).aOfferIn_CreateDeliveryNoteIn.Active.SetItemValue("", False)
        End If
        '
        If View.Id = "DeliveryNoteInFromOffersInRowsHeader_DeliveryNoteInFromOffersInRowsRows_ListView" Then
            ' The staging-rows list shown by the delivery-note popup gets the same standard
            ' controllers turned off as the offer rows list, so the staged rows can only be
            ' selected and edited there.
            Frame.GetController(Of SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If
        '
        If View.Id = "OfferOutHeader_ListView_OfferOutHeaderInHeader" Then
            ' This is the list view opened by the aOfferInHeader_AddOfferOutHeader popup; cloning
            ' is switched off while it is shown.
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
        End If
        '
    End Sub
    Protected Overrides Sub OnDeactivated()

        ' Each block below mirrors a branch of OnActivated for the same View.Id and sets the
        ' opposite value under the same empty key.
        MyBase.OnDeactivated()
        If View.Id = "OfferInHeader_ListView_Editable" Then
            Frame.GetController(Of OffersInVC).aOffersInFinal.Active.SetItemValue("", False)
        End If
        If View.Id = "OfferInHeader_ListView_NotEditable" Or View.Id = "CRM_Opportunities_OfferInHeader_ListView" Then
            Frame.GetController(Of OffersInVC).aOfferIn_ChangeState.Active.SetItemValue("", False)
            ' Detaches the handler added in OnActivated, so a later activation does not attach a
            ' second copy.
            RemoveHandler View.SelectionChanged, AddressOf OfferInHeader_OfferInRows_ListView_SelectionChanged
        End If
        If View.Id = "OfferInHeader_OfferInRows_ListView" Then
            Frame.GetController(Of SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of SystemModule.NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            ' Leaving the rows list also sets aOfferIn_ChangeState back to True under the empty
            ' key.
            Frame.GetController(Of OffersInVC).aOfferIn_ChangeState.Active.SetItemValue("", True)
            '
            Frame.GetController(Of OffersInVC).aUp_OfferIn.Active.SetItemValue("", False)
            Frame.GetController(Of OffersInVC).aDown_OfferIn.Active.SetItemValue("", False)
            Frame.GetController(Of OffersInVC).aOffersIn_ChangeRows.Active.SetItemValue("", False)
            RemoveHandler View.SelectionChanged, AddressOf OfferInHeader_OfferInRows_ListView_SelectionChanged
        End If
        '
        If View.Id = "OfferInHeader_DetailView" Then
            ' Only an editable header had these four actions turned on in OnActivated, so only in
            ' that case are they turned off here.
            Dim _OfferInHeader As OfferInHeader = TryCast(View.SelectedObjects(0), OfferInHeader)
            If _OfferInHeader IsNot Nothing Then
                If _OfferInHeader.IsEditable Then
                    Frame.GetController(Of OffersInVC).aOffersInFinal.Active.SetItemValue("", False)
                    Frame.GetController(Of OffersInVC).aTotable_OfferIn.Active.SetItemValue("", False)
                    Frame.GetController(Of OffersInVC).aTotableD_OfferIn.Active.SetItemValue("", False)
                    Frame.GetController(Of OffersInVC).aBackToRowEdit_OfferIn.Active.SetItemValue("", False)
                End If
            End If
        End If
        If View.Id = "OfferInHeader_ListView_Subcontractor" Then
            Frame.GetController(Of OffersInVC).aPrintOfferIn.Active.SetItemValue("", True)
            Frame.GetController(Of OffersInVC).aCloneOfferIn.Active.SetItemValue("", True)
            Frame.GetController(Of OffersInVC).aOfferIn_CreateDeliveryNoteIn.Active.SetItemValue("", True)
        End If
        '
        If View.Id = "DeliveryNoteInFromOffersInRowsHeader_DeliveryNoteInFromOffersInRowsRows_ListView" Then
            Frame.GetController(Of SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of SystemModule.NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If
        '
        If View.Id = "OfferOutHeader_ListView_OfferOutHeaderInHeader" Then
            Frame.GetController(Of CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If
    End Sub

    'Bejövő árajánlat tételek involved eseménykezelés
    Private Sub OfferInHeader_OfferInRows_ListView_SelectionChanged(sender As Object, e As System.EventArgs)
        ' An empty selection is ignored, so _selection keeps the last non-empty one. For example,
        ' selecting rows A and B gives [A, B]; clearing the selection afterwards still leaves [A,
        ' B].
        If View Is Nothing Then Return
        If Me._noselect = False Then
            If View.SelectedObjects.Count > 0 Then
                ' The list is cleared and refilled instead of appended, so it holds only the
                ' current selection, with no duplicates from earlier events.
                _selection.Clear()
                For Each obj As Object In View.SelectedObjects
                    _selection.Add(obj)
                Next
            End If
        End If
    End Sub
    '
    Private Sub aTotable_OfferIn_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aTotable_OfferIn.Execute
        ' Runs in the header detail view. It creates a new row bound to the shown header and lets
        ' the row's AddRows fill it from the header. After committing, it blanks the header's row_
        ' input fields so the next row can be typed in.
        Dim _objectSpace As XPObjectSpace = (TryCast(View.ObjectSpace, XPObjectSpace))
        '
        'Uj rekord objektum letrehozasa, és feltoltese az egyszeru objektum mezokkel
        Dim _actOfferInHeader As OfferInHeader = DirectCast(View.SelectedObjects(0), OfferInHeader)
        Dim _newOfferInRows As OfferInRows = _objectSpace.CreateObject(Of OfferInRows)()
        _newOfferInRows.OfferInHeader = _actOfferInHeader
        '
        Dim _editor As ViewItem = TryCast(View, DetailView).FindItem("row_Products")
        If _editor IsNot Nothing Then
            Dim c As Object = _editor.Control
            c.Focus()
        End If
        _newOfferInRows.AddRows(_actOfferInHeader)

        ' The input fields are cleared only after the commit, so the new row is saved first, and
        ' the blanked fields remain as changes in the object space.
        _objectSpace.CommitChanges()
        '
        'Az input mezok cleareleese, a kovetkezo sor hatekonyabb feltoltesehez
        _actOfferInHeader.row_Installation = Nothing
        _actOfferInHeader.row_Products = Nothing
        _actOfferInHeader.row_Units = Nothing
        _actOfferInHeader.row_VAT = Nothing
        _actOfferInHeader.row_ShortName = ""
        _actOfferInHeader.row_QTT = 0
        _actOfferInHeader.row_Description = ""
        _actOfferInHeader.row_FinalPriceDEV = 0
        _actOfferInHeader.row_FinalPriceHUF = 0
        _actOfferInHeader.row_RowGroup1 = ""
        _actOfferInHeader.row_RowGroup2 = ""
        '
        If Frame.GetController(Of SystemModule.RefreshController).RefreshAction.Enabled Then
            Frame.GetController(Of SystemModule.RefreshController).RefreshAction.DoExecute()
        End If
    End Sub
    '
    Private Sub aTotableD_OfferIn_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aTotableD_OfferIn.Execute
        ' Deletes the rows selected in the nested OfferInRows list of the header detail view,
        ' renumbering the remaining rows first so that their RowIndex values stay consecutive.
        Dim _objectSpace As XPObjectSpace = (TryCast(View.ObjectSpace, XPObjectSpace))
        Dim _offerInHeader As OfferInHeader = TryCast(e.SelectedObjects(0), OfferInHeader)
        Dim _listnOfferInRows As ArrayList = New ArrayList()
        Dim _editor As ListPropertyEditor = TryCast(View, DetailView).FindItem("OfferInRows")
        '
        'Kiválasztott sorok törlése előtt a maradék sorindexek ujrairása
        For Each obj As Object In _editor.ListView.SelectedObjects
            Dim _actOfferInRow As OfferInRows = DirectCast(obj, OfferInRows)
            For Each item As OfferInRows In _offerInHeader.OfferInRows
                If item.RowIndex > _actOfferInRow.RowIndex Then
                    item.RowIndex -= 1
                End If
            Next
        Next
        '
        'Kijelölt sorok kigyujtése, és törléshez való hozzáadása
        For Each obj As Object In _editor.ListView.SelectedObjects
            Dim _actOfferInRow As OfferInRows = DirectCast(obj, OfferInRows)
            _listnOfferInRows.Add(_actOfferInRow)
        Next
        '
        'Tétel Adatok törlése
        _objectSpace.Delete(_listnOfferInRows)
        ' The deletions and the changed indexes are saved in one commit.
        _objectSpace.CommitChanges()
        '
        If Frame.GetController(Of SystemModule.RefreshController).RefreshAction.Enabled Then
            Frame.GetController(Of SystemModule.RefreshController).RefreshAction.DoExecute()
        End If
    End Sub
    '
    Private Sub aUp_OfferIn_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aUp_OfferIn.Execute
        ' Moves the selected row one place up by swapping its RowIndex with the row that has the
        ' index one lower.
        Dim _objectSpace As XPObjectSpace = (TryCast(View.ObjectSpace, XPObjectSpace))
        Dim _actOfferInHeader As OfferInHeader
        Dim _actOfferInRow As OfferInRows
        Try
            ' Indexing an empty selection, or reading the header of Nothing, throws. Any such
            ' error is replaced by an exception with a fixed message.
            _actOfferInRow = TryCast(View.SelectedObjects(0), OfferInRows)
            _actOfferInHeader = _actOfferInRow.OfferInHeader
        Catch
            Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
        End Try
        ' A row at index 0 is already first and is left as it is.
        If _actOfferInRow.RowIndex > 0 Then
            Dim _prevRow As OfferInRows
            ' Finds the row that holds the index one lower. If no row has it, _prevRow stays
            ' Nothing and nothing changes. For example, a row at 3 and its neighbour at 2 end up
            ' at 2 and 3.
            For Each item As OfferInRows In _actOfferInHeader.OfferInRows
                If item.RowIndex = _actOfferInRow.RowIndex - 1 Then
                    _prevRow = item
                    Exit For
                End If
            Next
            If _prevRow IsNot Nothing Then
                _actOfferInRow.RowIndex -= 1
                _prevRow.RowIndex += 1
                '
                _prevRow.Save()
                _actOfferInRow.Save()
                _objectSpace.CommitChanges()
            End If
        End If
    End Sub
    '
    Private Sub aDown_OfferIn_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aDown_OfferIn.Execute
        ' Moves the selected row one place down. It mirrors aUp_OfferIn_Execute, swapping with the
        ' row whose index is one higher.
        Dim _objectSpace As XPObjectSpace = (TryCast(View.ObjectSpace, XPObjectSpace))
        Dim _actOfferInHeader As OfferInHeader
        Dim _actOfferInRow As OfferInRows
        Try
            _actOfferInRow = TryCast(View.SelectedObjects(0), OfferInRows)
            _actOfferInHeader = _actOfferInRow.OfferInHeader
        Catch
            Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
        End Try
        ' The upper bound takes indexes to run from 0 to Count - 1. For example, with 4 rows, the
        ' row at index 3 is not moved.
        If _actOfferInRow.RowIndex < _actOfferInHeader.OfferInRows.Count - 1 Then
            Dim _nextRow As OfferInRows
            For Each item As OfferInRows In _actOfferInHeader.OfferInRows
                If item.RowIndex = _actOfferInRow.RowIndex + 1 Then
                    _nextRow = item
                    Exit For
                End If
            Next
            ' If no row holds the next index, nothing is changed or committed.
            If _nextRow IsNot Nothing Then
                _actOfferInRow.RowIndex += 1
                _nextRow.RowIndex -= 1
                '
                _nextRow.Save()
                _actOfferInRow.Save()
                _objectSpace.CommitChanges()
            End If
        End If
    End Sub
    '
    Private Sub aOffersInFinal_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aOffersInFinal.Execute
        ' Finalises the selected header: it gets a document number if it has none, and it is
        ' locked by setting IsEditable to False.
        Dim _objectSpace As XPObjectSpace = (TryCast(View.ObjectSpace, XPObjectSpace))
        Dim _actOfferInHeader As OfferInHeader = TryCast(View.SelectedObjects(0), OfferInHeader)
        '
        If _actOfferInHeader IsNot Nothing Then
            ' A number is drawn only when DocumentNumber is empty. A header that already has one
            ' keeps it when finalised again.
            If _actOfferInHeader.DocumentNumber = "" Then
                'Rogzites vegrehajtasa
                _actOfferInHeader.DocumentNumber = _actOfferInHeader.OfferInParameters.NumberGenerator.GetNewNumber(_actOfferInHeader.OfferInParameters.NumberGenerator, "", "")
            End If
            _actOfferInHeader.IsEditable = False
            _actOfferInHeader.Save()
            _objectSpace.CommitChanges()
        Else
            ' A UserFriendlyException is shown to the user as a plain message.
            Throw New UserFriendlyException("Nincs kiválasztott sor!")
        End If
        '
        If Frame.GetController(Of SystemModule.RefreshController).RefreshAction.Enabled Then
            Frame.GetController(Of SystemModule.RefreshController).RefreshAction.DoExecute()
        End If
    End Sub
    '
    Private Sub aOffersIn_ChangeRows_Cancel(sender As Object, e As EventArgs) Handles aOffersIn_ChangeRows.Cancel
        ' Closing the popup without executing resumes selection tracking.
        _noselect = False
    End Sub
    Private Sub aOffersIn_ChangeRows_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aOffersIn_ChangeRows.CustomizePopupWindowParams
        ' Freezes _selection, then builds the bulk-edit object in a separate object space so that
        ' cancelling leaves the view's data unchanged. Its default values come from the first
        ' selected row.
        _noselect = True
        '
        Dim newos As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _ChngGrp As OfferInRows_ChangeGroup = newos.CreateObject(Of OfferInRows_ChangeGroup)()
        '
        If View.SelectedObjects.Count > 0 Then
            Dim _selRow As OfferInRows = TryCast(View.SelectedObjects(0), OfferInRows)
            _ChngGrp.ShortName = newos.GetObject(Of String)(_selRow.ShortName)
            _ChngGrp.Description = newos.GetObject(Of String)(_selRow.Description)
            _ChngGrp.DescriptionPrivate = newos.GetObject(Of String)(_selRow.DescriptionPrivate)
            _ChngGrp.QualityOption = newos.GetObject(Of QualityOption)(_selRow.QualityOption)
            _ChngGrp.Units = newos.GetObject(Of Units)(_selRow.Units)
            _ChngGrp.VAT = newos.GetObject(Of VAT)(_selRow.VAT)
            e.View = Application.CreateDetailView(newos, "OfferInRows_ChangeGroup_DetailView", False, _ChngGrp)
        Else
            ' Tracking is resumed before throwing, because no popup opens and neither Execute nor
            ' Cancel will run.
            _noselect = False
            Throw New UserFriendlyException("Nincs kijelölt elem!")
        End If
    End Sub
    Private Sub aOffersIn_ChangeRows_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aOffersIn_ChangeRows.Execute
        ' Each field whose Change_ flag is ticked in the popup is written to every row in
        ' _selection. Fields that are not ticked are left as they are. Reference fields are
        ' fetched again by Oid into the view's object space, because the popup object belongs to
        ' another object space.
        Dim newos As XPObjectSpace = (TryCast(View.ObjectSpace, XPObjectSpace))
        Dim _ChngGrp As OfferInRows_ChangeGroup = TryCast(e.PopupWindow.View.SelectedObjects(0), OfferInRows_ChangeGroup)
        For Each obj As OfferInRows In _selection
            If _ChngGrp.Change_Description Then obj.Description = _ChngGrp.Description
            If _ChngGrp.Change_DescriptionPrivate Then obj.DescriptionPrivate = _ChngGrp.DescriptionPrivate
            If _ChngGrp.Change_QualityOption Then obj.QualityOption = newos.GetObjectByKey(Of QualityOption)(_ChngGrp.QualityOption.Oid)
            If _ChngGrp.Change_ShortName Then obj.ShortName = _ChngGrp.ShortName
            If _ChngGrp.Change_Units Then obj.Units = newos.GetObjectByKey(Of Units)(_ChngGrp.Units.Oid)
            If _ChngGrp.Change_VAT Then obj.VAT = newos.GetObjectByKey(Of VAT)(_ChngGrp.VAT.Oid)
            If _ChngGrp.Change_RowGroup1 Then obj.RowGroup1 = _ChngGrp.RowGroup1
            If _ChngGrp.Change_RowGroup2 Then obj.RowGroup2 = _ChngGrp.RowGroup2
        Next
        ' The rows in _selection were selected in this view, so committing the view's object space
        ' saves them all at once.
        newos.CommitChanges()
        _noselect = False
    End Sub
    '
    Private Sub aInsertServicesToOfferIN_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aInsertServicesToOfferIN.CustomizePopupWindowParams
        ' The nested rows list is driven by a PropertyCollectionSource whose MasterObject is the
        ' owning header. Services can be picked only while that header is editable.
        Dim _focusArOffHead As OfferInHeader = TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, OfferInHeader)
        If _focusArOffHead.IsEditable Then
            Dim os As XPObjectSpace = (DirectCast(Application.CreateObjectSpace(), XPObjectSpace))
            Dim _colSrceServices As New CollectionSource(os, GetType(Services))
            ' The services list gets its own object space, so browsing it does not add to the
            ' view's pending changes.
            e.View = Application.CreateListView("Services_ListView_Browse", _colSrceServices, False)
        Else
            Throw New Exception("*A bejövő árajánlat végleges vagy stornó!")
        End If
    End Sub
    Private Sub aInsertServicesToOfferIN_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aInsertServicesToOfferIN.Execute
        ' Each selected service becomes one row of type IsOther with quantity 1. Its list prices
        ' are used as both final and sum prices, and its units and VAT are fetched into the view's
        ' object space.
        Dim _os As XPObjectSpace = (TryCast(View.ObjectSpace, XPObjectSpace))
        Dim _focusArOffHead As OfferInHeader = TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, OfferInHeader)
        For Each obj As Services In e.PopupWindow.View.SelectedObjects
            Dim _arOffRows As OfferInRows = _os.CreateObject(Of OfferInRows)()
            _arOffRows.RowType = eRowType.IsOther
            _arOffRows.OfferInHeader = _focusArOffHead
            _arOffRows.ShortName = obj.ShortName
            _arOffRows.Description = obj.Description
            _arOffRows.Units = _os.GetObject(Of Units)(obj.Units)
            _arOffRows.FinalPriceDEV = obj.ListPriceDEV
            _arOffRows.FinalPriceHUF = obj.ListPriceHUF
            _arOffRows.SumPriceDEV = obj.ListPriceDEV
            _arOffRows.SumPriceHUF = obj.ListPriceHUF
            _arOffRows.VAT = _os.GetObject(Of VAT)(obj.VAT)
            _arOffRows.QTT = 1
            ' The index comes from the header's row count when this line runs. For example, with 3
            ' rows in the collection the new row gets index 2, and with none it gets 0.
            If _focusArOffHead.OfferInRows.Count = 0 Then
                _arOffRows.RowIndex = 0
            Else
                _arOffRows.RowIndex = _focusArOffHead.OfferInRows.Count - 1
            End If
        Next
        _os.CommitChanges()
    End Sub
    '
    Private Sub aBackToRowEdit_OfferIn_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aBackToRowEdit_OfferIn.Execute
        ' Copies the first row selected in the nested OfferInRows list back into the header's row_
        ' input fields. These are the same fields aTotable_OfferIn_Execute reads and then blanks.
        ' Nothing is saved here; View.Refresh only shows the copied values.
        Dim _focus As OfferInHeader = TryCast(View.SelectedObjects(0), OfferInHeader)
        Dim _editor As ListPropertyEditor = TryCast(View, DetailView).FindItem("OfferInRows")
        ' If the detail view has no OfferInRows item, the action does nothing.
        If _editor IsNot Nothing Then
            If _editor.ListView.SelectedObjects.Count > 0 Then
                Dim _act As OfferInRows = DirectCast(_editor.ListView.SelectedObjects(0), OfferInRows)
                _focus.row_Description = _act.Description
                _focus.row_FinalPriceDEV = _act.FinalPriceDEV
                _focus.row_FinalPriceHUF = _act.FinalPriceHUF
                _focus.row_Installation = _act.Installation
                _focus.row_Products = _act.Product
                _focus.row_QTT = _act.QTT
                _focus.row_RowGroup1 = _act.RowGroup1
                _focus.row_RowGroup2 = _act.RowGroup2
                _focus.row_RowType = _act.RowType
                _focus.row_ShortName = _act.ShortName
                _focus.row_Units = _act.Units
                _focus.row_VAT = _act.VAT
                View.Refresh()
            Else
                Throw New Exception("*Nincs kiválasztott sor!")
            End If
        End If
    End Sub
    '
    Private Sub aOfferIn_ChangeState_Cancel(sender As Object, e As EventArgs) Handles aOfferIn_ChangeState.Cancel
        ' Cancelling the state popup resumes selection tracking, as in
        ' aOffersIn_ChangeRows_Cancel.
        _noselect = False
    End Sub
    Private Sub aOfferIn_ChangeState_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aOfferIn_ChangeState.CustomizePopupWindowParams
        ' Freezes the selected headers in _selection and opens an empty state-change object in its
        ' own object space, so cancelling discards it.
        _noselect = True
        Dim newos As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _PopUp As OfferIn_ChangeState_PopUp = newos.CreateObject(Of OfferIn_ChangeState_PopUp)()
        e.View = Application.CreateDetailView(newos, "OfferIn_ChangeState_PopUp_DetailView", False, _PopUp)
    End Sub
    Private Sub aOfferIn_ChangeState_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aOfferIn_ChangeState.Execute
        ' Gives every header in _selection the state chosen in the popup, then commits the view's
        ' object space once.
        Dim os As XPObjectSpace = (TryCast(View.ObjectSpace, XPObjectSpace))
        Dim _PopUp As OfferIn_ChangeState_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), OfferIn_ChangeState_PopUp)
        For Each obj As OfferInHeader In _selection
            obj.OfferInState = os.GetObject(Of eOfferInState)(_PopUp.OfferInState)
            ' The lost reason and its description are copied only when the new state is
            ' eClosedLOST. Any other state leaves those fields unchanged.
            If _PopUp.OfferInState = eOfferInState.eClosedLOST Then
                obj.OfferLOSTReasonDescription = _PopUp.OfferLOSTReasonDescription
                obj.OfferLOSTReason = os.GetObject(Of eOfferInLOSTReason)(_PopUp.OfferLOSTReason)
            End If
        Next
        os.CommitChanges()
        _noselect = False
    End Sub
    '
    Private Sub aCloneOfferIn_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCloneOfferIn.Execute
        ' Copies the selected header and all its rows into a new object space. The copy is
        ' editable, not storno, in the eInProgress state, and has no DocumentNumber copied.
        ' References are fetched into the new object space before being assigned.
        Dim _os As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _seloff As OfferInHeader = TryCast(View.SelectedObjects(0), OfferInHeader)
        If _seloff IsNot Nothing Then
            Dim _newOffer As OfferInHeader = _os.CreateObject(Of OfferInHeader)()

            _newOffer.Contact = _os.GetObject(Of Contacts)(_seloff.Contact)
            _newOffer.CRM_Opportunities = _os.GetObject(Of CRM_Opportunities)(_seloff.CRM_Opportunities)
            _newOffer.CurrencyName = _os.GetObject(Of CurrencyName)(_seloff.CurrencyName)
            _newOffer.Customers = _os.GetObject(Of Customers)(_seloff.Customers)
            _newOffer.CustomersFrom = _os.GetObject(Of CustomersFrom)(_seloff.CustomersFrom)
            _newOffer.DateDue = _seloff.DateDue
            _newOffer.DateExecution = _seloff.DateExecution
            _newOffer.DatePayment = _seloff.DatePayment
            _newOffer.Description = _seloff.Description
            _newOffer.IsEditable = True
            _newOffer.IsStorno = False
            _newOffer.OfferInParameters = _os.GetObject(Of OfferInParameters)(_seloff.OfferInParameters)
            _newOffer.OfferInState = eOfferInState.eInProgress
            _newOffer.PaymentOption = _os.GetObject(Of PaymentOption)(_seloff.PaymentOption)


            ' Each copied row keeps the source RowIndex, so the clone keeps the same row order.
            For Each _offIRows As OfferInRows In _seloff.OfferInRows
                Dim _newOffIRows As OfferInRows = _os.CreateObject(Of OfferInRows)()
                _newOffIRows.Description = _offIRows.Description
                _newOffIRows.DescriptionPrivate = _offIRows.DescriptionPrivate
                _newOffIRows.FinalPriceDEV = _offIRows.FinalPriceDEV
                _newOffIRows.FinalPriceHUF = _offIRows.FinalPriceHUF
                _newOffIRows.Installation = _os.GetObject(Of Installation)(_offIRows.Installation)
                _newOffIRows.OfferInHeader = _newOffer
                _newOffIRows.Product = _os.GetObject(Of Products)(_offIRows.Product)
                _newOffIRows.QTT = _offIRows.QTT
                _newOffIRows.QualityOption = _os.GetObject(Of QualityOption)(_offIRows.QualityOption)
                _newOffIRows.RowGroup1 = _offIRows.RowGroup1
                _newOffIRows.RowGroup2 = _offIRows.RowGroup2
                _newOffIRows.RowIndex = _offIRows.RowIndex
                _newOffIRows.RowType = _offIRows.RowType
                _newOffIRows.ShortName = _offIRows.ShortName
                _newOffIRows.Units = _os.GetObject(Of Units)(_offIRows.Units)
                _newOffIRows.VAT = _os.GetObject(Of VAT)(_offIRows.VAT)
            Next

            ' Nothing is committed here. Passing True makes the detail view the root of _os, so
            ' the clone is stored only if the user saves it there.
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(_os, "OfferInHeader_DetailView", True, _newOffer)
        End If
    End Sub
    '
    Private Sub aPrintOfferIn_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aPrintOfferIn.Execute
        ' Shows a preview of the report stored on the selected header's parameters, with the
        ' report data filtered to that header through OfferInHeader=?.
        Dim os As XPObjectSpace = (TryCast(View.ObjectSpace, XPObjectSpace))
        ' An empty selection, or an object that is not an OfferInHeader, does nothing.
        If e.SelectedObjects.Count > 0 Then
            Dim selOfIn As OfferInHeader = TryCast(e.SelectedObjects(0), OfferInHeader)
            If selOfIn IsNot Nothing Then
                Dim _report As DevExpress.Persistent.BaseImpl.ReportData = selOfIn.OfferInParameters.ReportData
                If _report IsNot Nothing Then
                    Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController)().ShowPreview(_report, CriteriaOperator.Parse("OfferInHeader=?", selOfIn), True)
                Else
                    Throw New Exception("*Nincs nyomtatvány beállítva !")
                End If
            End If
        End If
    End Sub
    '
    Private Sub aOfferIn_CreateDeliveryNoteIn_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aOfferIn_CreateDeliveryNoteIn.CustomizePopupWindowParams
        ' Builds a staging header in a new object space. For every offer row with quantity still
        ' to deliver, it adds a staging row with the remainder. These are committed, and the popup
        ' then shows the staging header.
        Try
            Dim _os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

            'Az aktuális árajánlat tételeinek ellenorzése, és a még nem feldolgozott mennyiseg megtartása 
            Dim _wk As OfferInHeader = _os.GetObject(Of OfferInHeader)(TryCast(View.SelectedObjects(0), OfferInHeader))
            Dim _newDeliveryNoteInFromOffersInRowsHeader As DeliveryNoteInFromOffersInRowsHeader = New DeliveryNoteInFromOffersInRowsHeader(_os.Session)
            Dim _QTT_DosComplete As Double = 0
            _newDeliveryNoteInFromOffersInRowsHeader.OfferInHeader = _wk
            ' This also writes the offer header's DateCreated with the time
            ' GeneralFunction.GetSQLTime returns for the session, and that change is committed
            ' with the staging objects.
            _newDeliveryNoteInFromOffersInRowsHeader.OfferInHeader.DateCreated = GeneralFunction.GetSQLTime(_os.Session)

            Dim collDeliveryNoteInRows As XPQuery(Of DeliveryNoteInRows) = New XPQuery(Of DeliveryNoteInRows)(_os.Session)
            ' Groups the incoming delivery note rows that belong to this header's offer rows by
            ' offer row and sums their QTT. The result is the quantity already delivered per offer
            ' row.
            Dim resultDelInRows = (From _DNIR In collDeliveryNoteInRows Where _DNIR.OfferInRows.OfferInHeader Is _wk Group By _DNIR.OfferInRows Into g = Group Select OfferInRows, QTT_Sum = g.Sum(Function(inv) inv.QTT))

            For Each _ROffersInRows As OfferInRows In _wk.OfferInRows
                _QTT_DosComplete = 0
                ' The query is enumerated once for every offer row. An offer row with no delivery
                ' rows keeps the sum 0.
                For Each _RDeliveryNoteInRows In resultDelInRows
                    If _RDeliveryNoteInRows.OfferInRows.Oid = _ROffersInRows.Oid Then
                        _QTT_DosComplete = _RDeliveryNoteInRows.QTT_Sum
                    End If
                Next
                '
                If _ROffersInRows.QTT > _QTT_DosComplete Then
                    Dim _newDeliveryNoteInFromOffersInRowsRows As DeliveryNoteInFromOffersInRowsRows = New DeliveryNoteInFromOffersInRowsRows(_os.Session)
                    _newDeliveryNoteInFromOffersInRowsRows.OfferInRows = _ROffersInRows
                    _newDeliveryNoteInFromOffersInRowsRows.DeliveryNoteInFromOrderOutRowsHeader = _newDeliveryNoteInFromOffersInRowsHeader
                    _newDeliveryNoteInFromOffersInRowsRows.QTT_Process = _ROffersInRows.QTT - _QTT_DosComplete
                    _newDeliveryNoteInFromOffersInRowsRows.Save()
                End If
            Next
            '
            _newDeliveryNoteInFromOffersInRowsHeader.Save()
            ' The staging objects are committed before the popup opens, so they exist in the
            ' database even if the popup is cancelled.
            _os.CommitChanges()

            e.View = Application.CreateDetailView(_os, _newDeliveryNoteInFromOffersInRowsHeader, False)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub aOfferIn_CreateDeliveryNoteIn_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aOfferIn_CreateDeliveryNoteIn.Execute
        ' Builds an incoming delivery note in the view's object space from the staging header
        ' shown in the popup. It copies currency, supplier, payment, quality and customer from the
        ' offer header, and adds one delivery row for each staging row the user selected.
        Try
            Dim os As XPObjectSpace = (TryCast(View.ObjectSpace, XPObjectSpace))
            Dim _newDelNoIn As New DeliveryNoteInHeader(os.Session)
            Dim _delNoteInFromOffersInRows As DeliveryNoteInFromOffersInRowsHeader = os.GetObject(Of DeliveryNoteInFromOffersInRowsHeader)(TryCast(e.PopupWindow.View.SelectedObjects(0), DeliveryNoteInFromOffersInRowsHeader))
            Dim _listFromDeliveryNoteInRows As ListPropertyEditor = TryCast(e.PopupWindow.View, DetailView).FindItem("DeliveryNoteInFromOffersInRowsRows")
            '
            Dim _deliveryNoteType As DeliveryNoteInType = os.GetObjectByKey(Of DeliveryNoteInType)(TryCast(e.PopupWindow.View.SelectedObjects(0), DeliveryNoteInFromOffersInRowsHeader).DeliveryNoteInType.Oid)
            '
            _newDelNoIn.CurrencyName = _delNoteInFromOffersInRows.OfferInHeader.CurrencyName
            _newDelNoIn.CustomersFrom = _delNoteInFromOffersInRows.OfferInHeader.CustomersFrom
            _newDelNoIn.PaymentOption = _delNoteInFromOffersInRows.OfferInHeader.PaymentOption
            _newDelNoIn.QualityOption = _delNoteInFromOffersInRows.OfferInHeader.QualityOption
            _newDelNoIn.Customers = _delNoteInFromOffersInRows.OfferInHeader.Customers
            _newDelNoIn.DeliveryNoteInType = _deliveryNoteType
            '
            For Ind As Integer = 0 To _listFromDeliveryNoteInRows.ListView.SelectedObjects.Count - 1
                Dim _act As DeliveryNoteInRows = os.CreateObject(Of DeliveryNoteInRows)()
                Dim _dosQTT As Double = 0
                Dim _actFromOfferInRows As DeliveryNoteInFromOffersInRowsRows = os.GetObject(Of DeliveryNoteInFromOffersInRowsRows)(TryCast((_listFromDeliveryNoteInRows.ListView.SelectedObjects(Ind)), DeliveryNoteInFromOffersInRowsRows))
                ' QTT_Process is read from the popup's own object, not from the copy fetched into
                ' os. The popup object carries the quantity as it stands in the popup, including
                ' unsaved edits, while the fetched copy has the stored value.
                _dosQTT = TryCast(_listFromDeliveryNoteInRows.ListView.SelectedObjects(Ind), DeliveryNoteInFromOffersInRowsRows).QTT_Process
                _act.DeliveryNoteInHeader = _newDelNoIn
                _act.OfferInRows = _actFromOfferInRows.OfferInRows
                _act.Products = _actFromOfferInRows.OfferInRows.Product
                _act.QTT = _dosQTT
                ' VAT and Units come from the product, or from the offer row when it has no
                ' product. Prices come from the offer row's final prices, and discounts are zero.
                _act.VAT = If(_actFromOfferInRows.OfferInRows.Product IsNot Nothing, _actFromOfferInRows.OfferInRows.Product.VAT, _actFromOfferInRows.OfferInRows.VAT)
                _act.Units = If(_actFromOfferInRows.OfferInRows.Product IsNot Nothing, _actFromOfferInRows.OfferInRows.Product.Units, _actFromOfferInRows.OfferInRows.Units)
                _act.ListPriceHUF = _actFromOfferInRows.OfferInRows.FinalPriceHUF
                _act.ListPriceDEV = _actFromOfferInRows.OfferInRows.FinalPriceDEV
                _act.DiscountPriceHUF = 0
                _act.DiscountPriceDEV = 0
                ' Delivery row numbering starts at 1, following the order of the selection. For
                ' example, the third selected staging row gets RowIndex 3.
                _act.RowIndex = Ind + 1
            Next
            os.CommitChanges()

            ' The saved note is fetched into a fresh object space and opened in a separate window,
            ' so that window's edits are independent of this view.
            Dim osDNI As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
            Dim dvsvp As New ShowViewParameters()
            Dim svs As New ShowViewSource(Frame, Nothing)
            dvsvp.CreatedView = Application.CreateDetailView(osDNI, "DeliveryNoteInHeader_DetailView", False, osDNI.GetObject(Of DeliveryNoteInHeader)(_newDelNoIn))
            dvsvp.NewWindowTarget = NewWindowTarget.Separate
            dvsvp.TargetWindow = TargetWindow.NewWindow
            Application.ShowViewStrategy.ShowView(dvsvp, svs)
        Catch ex As Exception
            ' On any error the view's unsaved changes are rolled back and the message is shown in
            ' a message box.
            View.ObjectSpace.Rollback()
            MsgBox(ex.Message)
        End Try
    End Sub
    '
    Private Sub aOfferIn_RegenerateDEV_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aOfferIn_RegenerateDEV.CustomizePopupWindowParams
        ' Prepares the price-recalculation popup with the header's currency, the DEV-to-HUF mode,
        ' and the newest rate flagged IsMNB for that currency.
        Dim os As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _POP As OfferIn_RegenerateDEV_Popup = os.CreateObject(Of OfferIn_RegenerateDEV_Popup)()
        Dim _offHead As OfferInHeader = os.GetObject(Of OfferInHeader)(TryCast(View.SelectedObjects(0), OfferInHeader))
        Dim xpc As New XPCollection(Of CurrencyRate)(os.Session, CriteriaOperator.Parse("CurrencyName=? and IsMNB=True", _offHead.CurrencyName))
        With xpc
            .Sorting.Add(New SortProperty("DateValid", DevExpress.Xpo.DB.SortingDirection.Descending))
        End With
        '
        _POP.CurrencyName = _offHead.CurrencyName
        _POP.PriceMode = ePriceMode.eDEVToHUF
        ' Sorting by DateValid descending makes the first item the latest rate. If there is none,
        ' CurrencyRate and DateExecution keep their defaults.
        For Each itm As CurrencyRate In xpc
            _POP.CurrencyRate = itm.RateAverage
            _POP.DateExecution = itm.DateValid
            Exit For
        Next
        e.View = Application.CreateDetailView(os, "OfferIn_RegenerateDEV_Popup_DetailView", False, _POP)
    End Sub
    '
    Private Sub aOfferIn_RegenerateDEV_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aOfferIn_RegenerateDEV.Execute
        ' Recomputes one currency's final price from the other for every row of the selected
        ' header, using the rate in the popup, and commits once.
        Dim os As XPObjectSpace = (TryCast(View.ObjectSpace, XPObjectSpace))
        Dim _offHead As OfferInHeader = os.GetObject(Of OfferInHeader)(TryCast(View.SelectedObjects(0), OfferInHeader))
        Dim _POP As OfferIn_RegenerateDEV_Popup = TryCast(e.PopupWindow.View.SelectedObjects(0), OfferIn_RegenerateDEV_Popup)

        For Each _itm As OfferInRows In _offHead.OfferInRows
            If _POP.PriceMode = ePriceMode.eDEVToHUF Then
                ' HUF is DEV times the rate, rounded to 2 decimals with midpoints away from zero.
                ' For example, 12.5 × 400.25 = 5003.125, which becomes 5003.13.
                _itm.FinalPriceHUF = Math.Round((_itm.FinalPriceDEV * _POP.CurrencyRate), 2, MidpointRounding.AwayFromZero)
            Else
                ' A zero rate leaves the DEV prices unchanged instead of dividing by zero.
                ' Otherwise, for example, HUF 1000 at rate 400 gives DEV 2.50.
                If _POP.CurrencyRate <> 0 Then
                    _itm.FinalPriceDEV = Math.Round((_itm.FinalPriceHUF / _POP.CurrencyRate), 2, MidpointRounding.AwayFromZero)
                End If
            End If
        Next
        os.CommitChanges()
    End Sub
    '
    Private Sub aOfferInHeader_AddOfferOutHeader_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aOfferInHeader_AddOfferOutHeader.CustomizePopupWindowParams
        ' Lists the outgoing offers that share the focused incoming offer's CRM opportunity. The
        ' filter is stored under the key "CRM", and the view id used here is the one for which
        ' OnActivated turns cloning off.
        Dim os As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _focus As OfferInHeader = TryCast(View.SelectedObjects(0), OfferInHeader)
        Dim _colSrce As New CollectionSource(os, GetType(OfferOutHeader))
        ' BeginUpdateCriteria and EndUpdateCriteria wrap the change so the collection is reloaded
        ' once, after the criterion has been added.
        _colSrce.BeginUpdateCriteria()
        _colSrce.Criteria.Add("CRM", CriteriaOperator.Parse("CRM_Opportunities=?", os.GetObject(Of CRM_Opportunities)(_focus.CRM_Opportunities)))
        _colSrce.EndUpdateCriteria()
        e.View = Application.CreateListView("OfferOutHeader_ListView_OfferOutHeaderInHeader", _colSrce, False)
    End Sub
    '
    Private Sub aOfferInHeader_AddOfferOutHeader_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aOfferInHeader_AddOfferOutHeader.Execute
        ' For each outgoing offer picked in the popup, a new link object is created between it and
        ' the focused incoming offer, and all links are committed together. Existing links are not
        ' looked up, so each run adds one link per selected offer.
        Dim os As XPObjectSpace = (TryCast(View.ObjectSpace, XPObjectSpace))
        Dim _focus As OfferInHeader = TryCast(View.SelectedObjects(0), OfferInHeader)
        For Each itm As OfferOutHeader In e.PopupWindow.View.SelectedObjects
            With New OfferOutHeaderInHeader(os.Session)
                .OfferInHeader = _focus
                ' The picked offer comes from the popup's object space and is fetched into the
                ' view's session before being assigned.
                .OfferOutHeader = os.GetObject(Of OfferOutHeader)(itm)
            End With
        Next
        os.CommitChanges()
    End Sub
End Class

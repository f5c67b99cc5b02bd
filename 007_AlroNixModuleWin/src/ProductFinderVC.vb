' Drives a product-finder screen built from nested list views, each recognised by its view id. On
' the select list, an empty grid filter swaps in an always-false criterion, so no rows load until
' the user filters. A filter change starts a one-shot timer that moves focus into the first row's
' QTT_Will cell. A typed quantity is merged into a ProductSelected record, after which the
' selected list reloads. A row click fills the info and storage lists for the clicked product. The
' finder detail view's refresh action is switched off.
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.Data.Filtering
Imports AlroNix.[Module]
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils
Imports System.Timers

Partial Public Class ProductFinderVC
    Inherits ViewController(Of ListView)
    ''' <summary>
    ''' Grid editor of the selected-products list, set in OnViewControlsCreated when that view's
    ''' controls exist.
    ''' </summary>
    Private _GridListEditor_Selected As GridListEditor
    ''' <summary>
    ''' Grid editor of the select list; the filter, timer, edit and click handlers all read it, so
    ''' it must be set before any of them fires.
    ''' </summary>
    Private _GridListEditor_Select As GridListEditor
    ''' <summary>
    ''' Focused view of the select list's grid, assigned once the view's controls are created.
    ''' </summary>
    Private gridView As ColumnView
    ''' <summary>
    ''' The select list view, kept so the ControlsCreated and filter handlers can reach its
    ''' collection source.
    ''' </summary>
    Private currentView As ListView
    ''' <summary>
    ''' A criterion no row can satisfy; it is stored under the key FalseCriteria so it can be added
    ''' and removed by name.
    ''' </summary>
    Private falseCriteria As CriteriaOperator = CriteriaOperator.Parse("1=0")
    Private Edit_QTT_Will As RepositoryItemDoubleEdit
    Public Sub New()
        InitializeComponent()
        Me.RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Controls do not exist yet at activation, so the filter wiring waits for the view's
        ' ControlsCreated event.
        If Me.View.Id = "ProductFinder_ProductSelect_ListView" Then
            currentView = Me.View
            AddHandler currentView.ControlsCreated, AddressOf AutoFilterRowController_ControlsCreated
        End If
        If Me.View.Id = "ProductFinder_DetailView" Then
            ' Turns off the frame's refresh action while the finder detail view is shown.
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController)().Active.SetItemValue("", False)
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If Me.View.Id = "ProductFinder_ProductSelected_ListView" Then
            If _GridListEditor_Selected IsNot Nothing Then
            End If
        End If
    End Sub
    ''' <summary>
    ''' Wires each grid by view id; only the select list gets filter, edit and click handlers.
    ''' </summary>
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        If Me.View.Id = "ProductFinder_ProductSelected_ListView" Then
            _GridListEditor_Selected = TryCast(Me.View.Editor, GridListEditor)
            If _GridListEditor_Selected IsNot Nothing Then
                AddHandler _GridListEditor_Selected.GridView.CellValueChanged, AddressOf ProductFinder_ProductSelected_ListView_CellValueChanged
            End If
        End If
        If Me.View.Id = "ProductFinder_ProductSelect_ListView" Then
            _GridListEditor_Select = TryCast(Me.View.Editor, GridListEditor)
            For Each col As DevExpress.XtraGrid.Columns.GridColumn In _GridListEditor_Select.GridView.Columns
                ' Values typed into the auto filter row are not applied on every keystroke.
                col.OptionsFilter.ImmediateUpdateAutoFilter = False
                If col.FieldName = "Products.ShortName" Then
                    ' Product short name matches by substring; for example, typing bolt finds
                    ' every name that contains bolt.
                    col.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Contains
                End If
            Next
            If _GridListEditor_Select IsNot Nothing Then
                ' Columns created later get the same deferred-filter setting through
                ' Products_ListView_ColumnCreated.
                AddHandler _GridListEditor_Select.ColumnCreated, AddressOf Products_ListView_ColumnCreated
                AddHandler _GridListEditor_Select.GridView.ColumnFilterChanged, AddressOf GridView_ColumnFilterChanged
                AddHandler _GridListEditor_Select.GridView.CellValueChanged, AddressOf ProductFinder_ProductSelect_ListView_CellValueChanged
                AddHandler _GridListEditor_Select.GridView.RowClick, AddressOf ProductFinder_ProductSelect_RowClick
            End If
        End If
        If Me.View.Id = "ProductFinder_ProductFinderInfo_ListView" Then
            Dim ListEditor_ProductFinderInfo_ListView As GridListEditor = TryCast(Me.View.Editor, GridListEditor)
            If ListEditor_ProductFinderInfo_ListView IsNot Nothing Then
                If ListEditor_ProductFinderInfo_ListView.GridView IsNot Nothing Then
                    ' Lets multi-line info strings, such as the pricing action row joined with
                    ' CR/LF, show at full height.
                    ListEditor_ProductFinderInfo_ListView.GridView.OptionsView.RowAutoHeight = True
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Saves each edit in the selected list at once through the nested frame's object space.
    ''' </summary>
    Private Sub ProductFinder_ProductSelected_ListView_CellValueChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        Dim f As NestedFrame = TryCast(Frame, NestedFrame)
        Dim nv As View = f.View
        nv.ObjectSpace.CommitChanges()
    End Sub
    Private Sub Products_ListView_ColumnCreated(ByVal sender As Object, ByVal e As ColumnCreatedEventArgs)
        e.Column.OptionsFilter.ImmediateUpdateAutoFilter = False
    End Sub
    Private Delegate Sub EditCellDelegate()
    ''' <summary>
    ''' Timer events are raised on a thread-pool thread, so the focus work is marshalled onto the
    ''' grid control's UI thread with Invoke.
    ''' </summary>
    Private Sub Timer_Elapsed()
        _GridListEditor_Select.GridView.GridControl.Invoke(New EditCellDelegate(AddressOf Edit_QTT_Will_Cell))
    End Sub
    Private Sub Edit_QTT_Will_Cell()
        ' Acts only while focus sits on row handle -2147483646, the handle that the quantity
        ' handler sets, and only when at least one row is present. It then opens the QTT_Will
        ' editor on the first visible row so the user can type a quantity right after filtering.
        If _GridListEditor_Select.GridView.FocusedRowHandle = -2147483646 And _GridListEditor_Select.GridView.RowCount >= 1 Then
            _GridListEditor_Select.GridView.FocusedColumn = _GridListEditor_Select.GridView.Columns("QTT_Will")
            ' The editor is closed before the focused row changes and reopened afterwards, so it
            ' opens on the new row.
            _GridListEditor_Select.GridView.HideEditor()
            _GridListEditor_Select.GridView.FocusedRowHandle = _GridListEditor_Select.GridView.GetVisibleRowHandle(0)
            _GridListEditor_Select.GridView.ShowEditor()
            If _GridListEditor_Select.GridView.ActiveEditor IsNot Nothing Then
                _GridListEditor_Select.GridView.ActiveEditor.Focus()
            End If
        End If
    End Sub
    Private Sub GridView_ColumnFilterChanged(sender As Object, e As EventArgs)
        ' A one-shot delay: focus moves 200 ms after the filter change, and with AutoReset False
        ' the Elapsed event fires only once per change.
        Dim AEditCell As New Timers.Timer(200)
        AddHandler AEditCell.Elapsed, AddressOf Timer_Elapsed
        AEditCell.Enabled = True
        AEditCell.AutoReset = False
    End Sub
    ''' <summary>
    ''' Handles a quantity typed in the select list. It merges the value into ProductSelected, sends
    ''' focus back to the product number column on the fixed row handle, and reloads the selected
    ''' list.
    ''' </summary>
    Private Sub ProductFinder_ProductSelect_ListView_CellValueChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        If e.Column.FieldName = "QTT_Will" Then
            ' A separate object space is used, so its commit writes only the ProductSelected
            ' change and not other pending edits in this view's space.
            Using new_os As XPObjectSpace = Application.CreateObjectSpace
            Dim list_view As ListView = Me.View
            Dim collection_source As PropertyCollectionSource = TryCast(list_view.CollectionSource, PropertyCollectionSource)
            Dim pf As ProductFinder = TryCast(collection_source.MasterObject, ProductFinder)
            ' The product is looked up by the row's product number, then the existing selection is
            ' looked up by the finder's master key together with that product.
            Dim partnumber As String = _GridListEditor_Select.GridView.GetRowCellValue(e.RowHandle, "Products.ProductNumber")
            Dim product As Products = new_os.FindObject(Of Products)(CriteriaOperator.Parse("ProductNumber=?", partnumber))
            Dim selected As ProductSelected = new_os.FindObject(Of ProductSelected)(CriteriaOperator.Parse("MasterKey=? AND Products=?", pf.MasterKey, product))
            ' Example: a product already selected with QTT 3 plus a new entry of 2 gives QTT 5; a
            ' first entry of 2 creates a record with QTT 2.
            If selected Is Nothing Then
                selected = new_os.CreateObject(Of ProductSelected)()
                selected.Products = product
                selected.MasterKey = pf.MasterKey
                selected.QTT = _GridListEditor_Select.GridView.GetRowCellValue(e.RowHandle, "QTT_Will")
            Else
                selected.QTT += _GridListEditor_Select.GridView.GetRowCellValue(e.RowHandle, "QTT_Will")
            End If
            new_os.CommitChanges()
            End Using
        End If
        ' After a quantity is entered, focus returns to the product number column on handle
        ' -2147483646 so the next search can start there; Edit_QTT_Will_Cell checks for this
        ' handle.
        If _GridListEditor_Select.GridView.FocusedColumn Is _GridListEditor_Select.GridView.Columns("QTT_Will") Then
            _GridListEditor_Select.GridView.FocusedColumn = _GridListEditor_Select.GridView.GetVisibleColumn(_GridListEditor_Select.FindColumn("Products.ProductNumber").VisibleIndex)
            _GridListEditor_Select.GridView.FocusedRowHandle = -2147483646
            _GridListEditor_Select.GridView.ShowEditor()
            If _GridListEditor_Select.GridView.ActiveEditor IsNot Nothing Then
                _GridListEditor_Select.GridView.ActiveEditor.Focus()
            End If
        End If
        If e.Column.FieldName = "QTT_Will" Then
            ' The commit was made in another object space, so the parent detail view's selected
            ' list is reloaded to show it.
            Dim d As DetailView = TryCast((TryCast(Frame, NestedFrame)).ViewItem.View, DetailView)
            If d IsNot Nothing Then
                Dim pse As ListPropertyEditor = TryCast(d.FindItem("ProductSelected"), ListPropertyEditor)
                If pse IsNot Nothing Then
                    pse.ListView.CollectionSource.Reload()
                End If
            End If
        End If
    End Sub
    Private Sub AutoFilterRowController_ControlsCreated(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The cast expects the view control to be a GridControl whose focused view is a
        ' ColumnView.
        Dim grid As DevExpress.XtraGrid.GridControl = TryCast(currentView.Control, DevExpress.XtraGrid.GridControl)
        gridView = TryCast(grid.FocusedView, ColumnView)
        ' An empty filter at opening adds FalseCriteria, which keeps the list empty until a filter
        ' is typed.
        If gridView.ActiveFilter.IsEmpty Then
            currentView.CollectionSource.Criteria("FalseCriteria") = falseCriteria
        End If
        AddHandler gridView.ActiveFilter.Changed, AddressOf ActiveFilter_Changed
    End Sub
    Private Sub ActiveFilter_Changed(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Clearing the filter empties the list again; any other filter removes the key so that
        ' only the typed filter limits rows. ContainsKey guards the removal when the key is
        ' absent.
        If TryCast(sender, DevExpress.XtraGrid.Views.Base.ViewFilter).IsEmpty Then
            currentView.CollectionSource.Criteria("FalseCriteria") = falseCriteria
        Else
            If currentView.CollectionSource.Criteria.ContainsKey("FalseCriteria") Then
                currentView.CollectionSource.Criteria.Remove("FalseCriteria")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds two lists in the parent detail view for the clicked row. Both lists are reset
    ''' first, so a row without a product leaves them empty.
    ''' </summary>
    Private Sub ProductFinder_ProductSelect_RowClick(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowClickEventArgs)
        Dim p As Products = _GridListEditor_Select.GridView.GetRowCellValue(e.RowHandle, "Products")
        Dim collection_source As PropertyCollectionSource = TryCast(MyBase.View.CollectionSource, PropertyCollectionSource)
        If collection_source IsNot Nothing Then
            Dim pf As ProductFinder = TryCast(collection_source.MasterObject, ProductFinder)
            If pf IsNot Nothing Then
                Dim d As DetailView = TryCast((TryCast(Frame, NestedFrame)).ViewItem.View, DetailView)
                If d IsNot Nothing Then
                    Dim pfie As ListPropertyEditor = TryCast(d.FindItem("ProductFinderInfo"), ListPropertyEditor)
                    If pfie IsNot Nothing Then
                        Dim pfiCollectionList As ListView = pfie.ListView
                        If pfiCollectionList IsNot Nothing Then
                            Dim nos2 As XPObjectSpace = TryCast(pfiCollectionList.ObjectSpace, XPObjectSpace)
                            ' Clears the info rows left from the previous click before new ones
                            ' are added.
                            pfiCollectionList.CollectionSource.ResetCollection()
                            If p IsNot Nothing Then
                                Dim pfinfo As ProductFinderInfo
                                ' Each info row pairs a Products member caption with its value as
                                ' text. Rows are created in the info list's object space and added
                                ' to its collection source in this fixed order.
                                pfinfo = nos2.CreateObject(Of ProductFinderInfo)()
                                pfinfo.PropertyName = CaptionHelper.GetMemberCaption(GetType(Products), "ProductGroups")
                                pfinfo.InfoString = p.ProductGroups.ShortName
                                pfiCollectionList.CollectionSource.Add(pfinfo)
                                pfinfo = nos2.CreateObject(Of ProductFinderInfo)()
                                pfinfo.PropertyName = CaptionHelper.GetMemberCaption(GetType(Products), "Description")
                                pfinfo.InfoString = p.Description
                                pfiCollectionList.CollectionSource.Add(pfinfo)
                                pfinfo = nos2.CreateObject(Of ProductFinderInfo)()
                                pfinfo.PropertyName = CaptionHelper.GetMemberCaption(GetType(Products), "ProductNumber")
                                pfinfo.InfoString = p.ProductNumber
                                pfiCollectionList.CollectionSource.Add(pfinfo)
                                pfinfo = nos2.CreateObject(Of ProductFinderInfo)()
                                pfinfo.PropertyName = CaptionHelper.GetMemberCaption(GetType(Products), "ShortName")
                                pfinfo.InfoString = p.ShortName
                                pfiCollectionList.CollectionSource.Add(pfinfo)
                                pfinfo = nos2.CreateObject(Of ProductFinderInfo)()
                                pfinfo.PropertyName = CaptionHelper.GetMemberCaption(GetType(Products), "PacketUnitIn")
                                pfinfo.InfoString = p.PacketUnitIn.ToString
                                pfiCollectionList.CollectionSource.Add(pfinfo)
                                pfinfo = nos2.CreateObject(Of ProductFinderInfo)()
                                pfinfo.PropertyName = CaptionHelper.GetMemberCaption(GetType(Products), "ProductStrategyCode")
                                pfinfo.InfoString = p.ProductStrategyCode
                                pfiCollectionList.CollectionSource.Add(pfinfo)
                                pfinfo = nos2.CreateObject(Of ProductFinderInfo)()
                                pfinfo.PropertyName = CaptionHelper.GetMemberCaption(GetType(Products), "Units")
                                pfinfo.InfoString = p.Units.ShortName
                                pfiCollectionList.CollectionSource.Add(pfinfo)
                                pfinfo = nos2.CreateObject(Of ProductFinderInfo)()
                                pfinfo.PropertyName = CaptionHelper.GetMemberCaption(GetType(Products), "CustomsTariff")
                                ' The customs tariff may be unset, in which case a fixed
                                ' placeholder text is shown instead.
                                If p.CustomsTariff IsNot Nothing Then
                                    pfinfo.InfoString = p.CustomsTariff.CustomsTariffNumber
                                Else
                                    pfinfo.InfoString = "nincs beállítva"
                                End If
                                pfiCollectionList.CollectionSource.Add(pfinfo)
                                pfinfo = nos2.CreateObject(Of ProductFinderInfo)()
                                pfinfo.PropertyName = CaptionHelper.GetMemberCaption(GetType(Products), "GrossWeight")
                                pfinfo.InfoString = p.GrossWeight
                                pfiCollectionList.CollectionSource.Add(pfinfo)
                                pfinfo = nos2.CreateObject(Of ProductFinderInfo)()
                                pfinfo.PropertyName = CaptionHelper.GetMemberCaption(GetType(Products), "ListPriceOutHUF")
                                pfinfo.InfoString = p.ListPriceOutHUF.ToString
                                pfiCollectionList.CollectionSource.Add(pfinfo)
                                pfinfo = nos2.CreateObject(Of ProductFinderInfo)()
                                pfinfo.PropertyName = CaptionHelper.GetMemberCaption(GetType(Products), "VAT")
                                pfinfo.InfoString = p.VAT.ShortName
                                pfiCollectionList.CollectionSource.Add(pfinfo)
                                ' Finds one pricing action row for this product whose header is
                                ' active and whose date range covers the current time. If one
                                ' exists, a row with price, action name and date range on separate
                                ' lines is added.
                                Dim pAR As PricingActionRows = nos2.Session.FindObject(Of PricingActionRows)(nos2.Session.ParseCriteria("Products=? and PricingActionHeader.IsActive=1 and PricingActionHeader.DateFrom<=Now() and PricingActionHeader.DateTo>=Now()", p))
                                If pAR IsNot Nothing Then
                                    pfinfo = nos2.CreateObject(Of ProductFinderInfo)()
                                    pfinfo.PropertyName = "Akció!"
                                    ' Example: a price of 12500 formats as 12,500 when the culture
                                    ' groups digits with a comma.
                                    pfinfo.InfoString = Format(pAR.ListPriceHUF, "#,##0") + CHR(13) + CHR(10) + pAR.PricingActionHeader.ShortName + CHR(13) + CHR(10) + pAR.PricingActionHeader.DateFrom.ToShortDateString + " - " + pAR.PricingActionHeader.DateTo.ToShortDateString
                                    pfiCollectionList.CollectionSource.Add(pfinfo)
                                End If
                            End If
                        End If
                    End If
                    Dim storageOutCirculationEditor As ListPropertyEditor = TryCast(d.FindItem("StorageOutCirculation"), ListPropertyEditor)
                    If storageOutCirculationEditor IsNot Nothing Then
                        Dim storageList As ListView = storageOutCirculationEditor.ListView
                        If storageList IsNot Nothing Then
                            Dim nos2 As XPObjectSpace = TryCast(storageList.ObjectSpace, XPObjectSpace)
                            storageList.CollectionSource.ResetCollection()
                            If p IsNot Nothing Then
                                ' Loads the product's storage records by Oid through the storage
                                ' list's own session and adds each one to its collection source.
                                Dim xpcStorageCirculation As New XPCollection(Of StorageOutCirculation)(nos2.Session, CriteriaOperator.Parse("Products.Oid=?", p.Oid))
                                For Each item As StorageOutCirculation In xpcStorageCirculation
                                    storageList.CollectionSource.Add(item)
                                Next item

                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub
End Class

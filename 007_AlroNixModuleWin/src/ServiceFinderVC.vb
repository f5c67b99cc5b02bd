' This controller customizes the grids of two service finder list views. In the select view, the
' list stays empty until the user enters an auto-filter value: a "1=0" criterion is added whenever
' the grid filter is empty and removed once a filter exists. Column auto-filters apply only when a
' value is committed, and the short-name column matches by substring. After each column filter
' change, a one-shot 200 ms timer marshals to the UI thread and moves editing into the QTT_Will
' cell of the first visible row.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq

Imports DevExpress.Data
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.ViewVariantsModule
Imports DevExpress.XtraEditors

Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns

Public Class ServiceFinderVC
    Inherits ViewController(Of ListView)

    Private _GridListEditor_Selected As GridListEditor
    Private _GridListEditor_Select As GridListEditor

    Private gridView As ColumnView
    Private currentView As ListView
    ''' <summary>
    ''' No row can satisfy this criterion. It is stored in the collection source under the key
    ''' "FalseCriteria", so the list loads no objects while it is present.
    ''' </summary>
    Dim falseCriteria As CriteriaOperator = CriteriaOperator.Parse("1=0")

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As IContainer)
        MyClass.New()
        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows.Forms Class Composition Designer
    Private components As IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Only the select view is tracked. currentView is kept so the later handlers can reach its
        ' collection source.
        If Me.View.Id = "ServiceFinder_ServiceSelect_ListView" Then
            currentView = View
            AddHandler currentView.ControlsCreated, AddressOf AutoFilterRowController_ControlsCreated
        End If
    End Sub

    ''' <summary>
    ''' This runs once the grid control exists. An initially unfiltered grid therefore starts empty,
    ''' and every later filter change is routed to ActiveFilter_Changed.
    ''' </summary>
    Private Sub AutoFilterRowController_ControlsCreated(sender As Object, e As EventArgs)
        Dim gridControl As GridControl = TryCast(currentView.Control, GridControl)
        gridView = TryCast(gridControl.FocusedView, ColumnView)

        If gridView.ActiveFilter.IsEmpty Then
            currentView.CollectionSource.Criteria("FalseCriteria") = falseCriteria
        End If

        AddHandler gridView.ActiveFilter.Changed, AddressOf ActiveFilter_Changed
    End Sub

    ''' <summary>
    ''' Writing under the same key replaces any earlier entry instead of duplicating it. For
    ''' example, typing "abc" in the filter row makes the filter non-empty, so the criterion is
    ''' removed and matching rows load. Clearing the filter puts "1=0" back and empties the list
    ''' again.
    ''' </summary>
    Private Sub ActiveFilter_Changed(sender As Object, e As EventArgs)
        If DirectCast(sender, ViewFilter).IsEmpty Then
            currentView.CollectionSource.Criteria("FalseCriteria") = falseCriteria
        Else
            If currentView.CollectionSource.Criteria.ContainsKey("FalseCriteria") Then
                currentView.CollectionSource.Criteria.Remove("FalseCriteria")
            End If
        End If
    End Sub

    Private Sub ServiceFinder_ServiceSelected_ListView_CellValueChanged(sender As Object, e As CellValueChangedEventArgs)

    End Sub

    Private Sub Services_ListView_ColumnCreated(sender As Object, e As DevExpress.ExpressApp.Win.Editors.ColumnCreatedEventArgs)
        ' The auto-filter is applied when the user commits the value, not on every keystroke.
        e.Column.OptionsFilter.ImmediateUpdateAutoFilter = False
    End Sub

    Private Delegate Sub EditCellDelegate()

    ''' <summary>
    ''' The System.Timers.Timer raises Elapsed on a thread-pool thread, so Invoke runs the focus
    ''' change on the grid's UI thread.
    ''' </summary>
    Private Sub Timer_Elapsed()
        _GridListEditor_Select.GridView.GridControl.Invoke(New EditCellDelegate(AddressOf Edit_QTT_Will_Cell))
    End Sub

    Private Sub Edit_QTT_Will_Cell()
        ' This acts only while focus is still on the auto-filter row and at least one data row
        ' remains after filtering.
        If _GridListEditor_Select.GridView.FocusedRowHandle = GridControl.AutoFilterRowHandle And _GridListEditor_Select.GridView.RowCount >= 1 Then
            _GridListEditor_Select.GridView.FocusedColumn = _GridListEditor_Select.GridView.Columns("QTT_Will")
            ' The filter row's editor is closed before focus moves. The grid then opens an editor
            ' in QTT_Will on the row at visible index 0.
            _GridListEditor_Select.GridView.HideEditor()
            _GridListEditor_Select.GridView.FocusedRowHandle = _GridListEditor_Select.GridView.GetVisibleRowHandle(0)
            _GridListEditor_Select.GridView.ShowEditor()

            If _GridListEditor_Select.GridView.ActiveEditor IsNot Nothing Then
                _GridListEditor_Select.GridView.ActiveEditor.Focus()
            End If
        End If
    End Sub

    Private Sub GridView_ColumnFilterChanged(sender As Object, e As EventArgs)
        ' A new timer is created for each filter change. With AutoReset off, it fires once, about
        ' 200 ms later.
        Dim timer = New System.Timers.Timer(200)
        AddHandler timer.Elapsed, Sub() Timer_Elapsed()
        timer.Enabled = True
        timer.AutoReset = False

    End Sub

    Private Sub ServiceFinder_ServiceSelect_ListView_CellValueChanged(sender As Object, e As CellValueChangedEventArgs)

    End Sub

    Private Sub ServiceFinder_ServiceSelect_RowClick(sender As Object, e As RowClickEventArgs)

    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.
        If Me.View.Id = "ServiceFinder_ServiceSelected_ListView" Then
            ' The cell-change handler is attached only when the editor is a GridListEditor.
            _GridListEditor_Selected = TryCast(View.Editor, GridListEditor)
            If _GridListEditor_Selected IsNot Nothing Then
                AddHandler _GridListEditor_Selected.GridView.CellValueChanged, AddressOf ServiceFinder_ServiceSelected_ListView_CellValueChanged
            End If
        End If

        If Me.View.Id = "ServiceFinder_ServiceSelect_ListView" Then
            _GridListEditor_Select = TryCast(View.Editor, GridListEditor)

            ' Each existing column waits for a commit before filtering. "Services.ShortName" uses
            ' Contains, so part of a name is enough to match.
            For Each column As GridColumn In _GridListEditor_Select.GridView.Columns
                column.OptionsFilter.ImmediateUpdateAutoFilter = False

                If column.FieldName = "Services.ShortName" Then
                    column.OptionsFilter.AutoFilterCondition = AutoFilterCondition.Contains
                End If

            Next
            If _GridListEditor_Select IsNot Nothing Then
                ' Columns created after this point get the same commit-only auto-filter setting
                ' through ColumnCreated.
                AddHandler _GridListEditor_Select.ColumnCreated, AddressOf Services_ListView_ColumnCreated

                AddHandler _GridListEditor_Select.GridView.ColumnFilterChanged, AddressOf GridView_ColumnFilterChanged

                AddHandler _GridListEditor_Select.GridView.CellValueChanged, AddressOf ServiceFinder_ServiceSelect_ListView_CellValueChanged

                AddHandler _GridListEditor_Select.GridView.RowClick, AddressOf ServiceFinder_ServiceSelect_RowClick
            End If
        End If

    End Sub

End Class

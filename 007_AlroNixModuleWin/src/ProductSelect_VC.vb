' Tunes the product lookup grid for keyboard entry. Auto-filter cells apply their condition only
' when editing ends, and the ShortName filter matches by Contains. After a filter change, a
' one-shot 200 ms timer moves focus to the QTT_Will cell of the first visible row. After QTT_Will
' is edited, focus returns to the ProductNumber column at the row handle that the timer path
' checks. This lets typing alternate between filtering and entering quantities.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports System.Timers

Partial Public Class ProductSelect_VC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' Set only for the ProductSelect_LookupListView view, and shared by every handler and the
    ''' timer callback.
    ''' </summary>
    Private _GridListEditor_Select As GridListEditor

    Private Delegate Sub EditCellDelegate()

    Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        If View.Id = "ProductSelect_LookupListView" Then
            _GridListEditor_Select = TryCast(TryCast(View, ListView).Editor, GridListEditor)
            For Each col As GridColumn In _GridListEditor_Select.GridView.Columns
                col.OptionsFilter.ImmediateUpdateAutoFilter = False
                If col.FieldName = "Products.ShortName" Then
                    col.OptionsFilter.AutoFilterCondition = AutoFilterCondition.Contains
                End If
            Next
            If _GridListEditor_Select IsNot Nothing Then
                ' Also applies the delayed filter update to columns created after this point.
                AddHandler _GridListEditor_Select.ColumnCreated, AddressOf ProductSelect_LookupListView_ColumnCreated
                AddHandler _GridListEditor_Select.GridView.ColumnFilterChanged, AddressOf ProductSelect_LookupListView_ColumnFilterChanged
                AddHandler _GridListEditor_Select.GridView.CellValueChanged, AddressOf ProductSelect_LookupListView_ListView_CellValueChanged
            End If
        End If
    End Sub


    Private Sub ProductSelect_LookupListView_ColumnCreated(ByVal sender As Object, ByVal e As ColumnCreatedEventArgs)
        e.Column.OptionsFilter.ImmediateUpdateAutoFilter = False
    End Sub

    Private Sub ProductSelect_LookupListView_ColumnFilterChanged(sender As Object, e As EventArgs)
        ' System.Timers.Timer raises Elapsed on a worker thread, so Timer_Elapsed marshals to the
        ' grid's UI thread. Each filter change makes its own timer, and AutoReset False makes it
        ' fire only once.
        Dim timer As Timers.Timer = New Timers.Timer(200)
        AddHandler timer.Elapsed, Sub() Timer_Elapsed()
        timer.Enabled = True
        timer.AutoReset = False
    End Sub

    Private Sub ProductSelect_LookupListView_ListView_CellValueChanged(sender As Object, e As CellValueChangedEventArgs)

        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace
        os = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        If e.Column.FieldName = "QTT_Will" Then
        End If
        ' Acts only when the quantity column is focused. It then sets the row handle that
        ' Edit_QTT_Will_Cell later checks and opens the editor in ProductNumber.
        If _GridListEditor_Select.GridView.FocusedColumn Is _GridListEditor_Select.GridView.Columns("QTT_Will") Then
            _GridListEditor_Select.GridView.FocusedColumn = _GridListEditor_Select.GridView.GetVisibleColumn(_GridListEditor_Select.FindColumn("Products.ProductNumber").VisibleIndex)
            _GridListEditor_Select.GridView.FocusedRowHandle = -2147483646
            _GridListEditor_Select.GridView.ShowEditor()
            If _GridListEditor_Select.GridView.ActiveEditor IsNot Nothing Then
                _GridListEditor_Select.GridView.ActiveEditor.Focus()
            End If
        End If
        If e.Column.FieldName = "QTT_Will" Then
        End If
    End Sub

    Private Sub Timer_Elapsed()
        _GridListEditor_Select.GridView.GridControl.Invoke(New EditCellDelegate(AddressOf Edit_QTT_Will_Cell))
    End Sub

    Private Sub Edit_QTT_Will_Cell()
        ' Runs only while the focused row has that same handle and at least one row remains. An
        ' empty filtered result leaves focus where it is.
        If (_GridListEditor_Select.GridView.FocusedRowHandle = -2147483646 And _GridListEditor_Select.GridView.RowCount >= 1) Then

            _GridListEditor_Select.GridView.FocusedColumn = _GridListEditor_Select.GridView.Columns("QTT_Will")
            _GridListEditor_Select.GridView.HideEditor()
            ' Index 0 gives the first visible row in the current filter and sort order.
            _GridListEditor_Select.GridView.FocusedRowHandle = _GridListEditor_Select.GridView.GetVisibleRowHandle(0)
            _GridListEditor_Select.GridView.ShowEditor()

            If _GridListEditor_Select.GridView.ActiveEditor IsNot Nothing Then
                _GridListEditor_Select.GridView.ActiveEditor.Focus()
            End If
        End If
    End Sub

End Class

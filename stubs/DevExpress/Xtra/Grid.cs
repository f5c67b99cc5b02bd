// Stand-in for the vendor's grid (DevExpress.XtraGrid): GridControl shows its DataSource in a
// System.Windows.Forms.DataGridView; its GridView holds the columns (field, caption, visibility,
// width, editability apply to the shown grid), the focused and selected rows, and raises the
// cell, selection and row events the code handles.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;
using BaseHitInfo = DevExpress.XtraGrid.Views.Base.BaseHitInfo;

namespace DevExpress.XtraGrid
{
    public class GridControl : UserControl, ISupportInitialize
    {
        public const int InvalidRowHandle = int.MinValue;
        public const int AutoFilterRowHandle = int.MinValue + 1;
        public const int NewItemRowHandle = int.MinValue + 2;

        private object dataSource;
        private BaseView mainView;
        internal readonly DataGridView Table;
        internal readonly DataGridView FilterRow;

        public GridControl()
        {
            Table = new DataGridView
            {
                Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
                SelectionMode = DataGridViewSelectionMode.FullRowSelect, AutoGenerateColumns = false,
                RowHeadersVisible = false, ReadOnly = false
            };
            Controls.Add(Table);
            // the auto filter row (OptionsView.ShowAutoFilterRow): a cell per shown column over the rows
            FilterRow = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = false, ColumnHeadersVisible = false, RowHeadersVisible = false, ScrollBars = ScrollBars.None };
            var filterPanel = new Panel { Dock = DockStyle.Top, Height = 26, Visible = false };
            filterPanel.Controls.Add(FilterRow);
            Controls.Add(filterPanel);
            Size = new Size(400, 200);
            Table.DataError += (s, e) => e.ThrowException = false;
            // a drag over the rows is over the grid: its handlers get it
            Table.DragEnter += (s, e) => OnDragEnter(e);
            Table.DragOver += (s, e) => OnDragOver(e);
            Table.DragLeave += (s, e) => OnDragLeave(e);
            Table.DragDrop += (s, e) => OnDragDrop(e);
        }

        public override bool AllowDrop { get { return base.AllowDrop; } set { base.AllowDrop = value; Table.AllowDrop = value; } }

        public object DataSource { get { return dataSource; } set { dataSource = value; RefreshDataSource(); } }
        /// <summary>
        /// DataMember is only stored here and never read, so it has no effect. DevExpress uses it
        /// to pick the member of the data source, such as a table of a DataSet, whose rows are
        /// shown.
        /// </summary>
        public string DataMember { get; set; }
        public BaseView MainView
        {
            get { if (mainView == null) MainView = new GridView(); return mainView; }
            set { mainView = value; if (value != null) { value.SetGridControl(this); if (!ViewCollection.Contains(value)) ViewCollection.Add(value); } RefreshDataSource(); }
        }
        public BaseView FocusedView { get { return MainView; } set { MainView = value; } }
        public BaseView DefaultView { get { return MainView; } }
        public ViewCollection ViewCollection { get; } = new ViewCollection();
        public RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();
        /// <summary>
        /// Only stored in this stub, and no navigator is shown. In DevExpress, setting it to true
        /// shows the embedded data navigator under the rows.
        /// </summary>
        public bool UseEmbeddedNavigator { get; set; }

        /// <summary>Shows the data source's current rows again.</summary>
        public void RefreshDataSource()
        {
            object ds = dataSource;
            if (ds is IListSource ls) ds = ls.GetList();
            (MainView as ColumnView)?.Bind(ds);
        }

        public void BeginInit() { }
        public void EndInit() { RefreshDataSource(); }
        public void BeginUpdate() { Table.SuspendLayout(); }
        public void EndUpdate() { Table.ResumeLayout(); }
        public void ForceInitialize() { RefreshDataSource(); }
        /// <summary>
        /// ShowPrintPreview and Print do nothing in this stub. In DevExpress they open a print
        /// preview of the grid and print it through the printing library.
        /// </summary>
        public void ShowPrintPreview() { }
        public void Print() { }
        /// <summary>
        /// All three exports write semicolon-delimited UTF-8 text through
        /// ColumnView.ExportDelimited. DevExpress writes a real XLSX or XLS workbook for the first
        /// two.
        /// </summary>
        public void ExportToXlsx(string path) { ExportCsv(path); }
        public void ExportToXls(string path) { ExportCsv(path); }
        public void ExportToCsv(string path) { ExportCsv(path); }
        private void ExportCsv(string path) { (MainView as ColumnView)?.ExportDelimited(path, ";"); }
    }

    public class ViewCollection : List<BaseView>
    {
        public new void AddRange(IEnumerable<BaseView> views) { base.AddRange(views); }
    }

}

namespace DevExpress.XtraGrid.Columns
{
    public enum AutoFilterCondition { Default, Like, Equals, Contains, BeginsWith, EndsWith }
    public enum FixedStyle { None, Left, Right }

    public class OptionsColumn
    {
        public bool AllowEdit { get; set; } = true;
        public bool ReadOnly { get; set; }
        public bool AllowFocus { get; set; } = true;
        public bool TabStop { get; set; } = true;
        public bool AllowShowHide { get; set; } = true;
        public bool AllowSort { get; set; } = true;
        public bool AllowGroup { get; set; } = true;
        public bool AllowMove { get; set; } = true;
        public bool AllowSize { get; set; } = true;
        public bool FixedWidth { get; set; }
        public bool ShowCaption { get; set; } = true;
    }

    public class OptionsColumnFilter
    {
        public bool AllowFilter { get; set; } = true;
        public bool AllowAutoFilter { get; set; } = true;
        public bool ImmediateUpdateAutoFilter { get; set; } = true;
        public AutoFilterCondition AutoFilterCondition { get; set; }
    }

    public class GridColumnSummaryItem
    {
        public Data.SummaryItemType SummaryType { get; set; } = Data.SummaryItemType.None;
        public string DisplayFormat { get; set; }
        public string FieldName { get; set; }
    }

    /// <summary>A column of a grid view; its settings apply to the shown grid.</summary>
    public class GridColumn : Component
    {
        private string caption; private bool visible = true; private int width = 75; private int visibleIndex = -1;
        public GridColumn() { }
        public ColumnView View { get; internal set; }
        public string Name { get; set; }
        public string FieldName { get; set; }
        public string Caption { get { return caption ?? FieldName; } set { caption = value; View?.Rebind(); } }
        public string CustomizationCaption { get; set; }
        public bool Visible { get { return visible; } set { visible = value; if (value && visibleIndex < 0) visibleIndex = View?.Columns.Count ?? 0; View?.Rebind(); } }
        public int VisibleIndex { get { return visible ? visibleIndex : -1; } set { visibleIndex = value; visible = value >= 0; View?.Rebind(); } }
        public int Width { get { return width; } set { width = value; View?.Rebind(); } }
        internal void KeepWidth(int value) { width = value; }
        public int AbsoluteIndex { get { return View == null ? -1 : View.Columns.IndexOf(this); } }
        public int ImageIndex { get; set; } = -1;
        /// <summary>
        /// GroupIndex, SortIndex, SortOrder and Fixed are only stored and never used when the grid
        /// is filled. In DevExpress these group, sort and fix the column in the shown view.
        /// </summary>
        public int GroupIndex { get; set; } = -1;
        public int SortIndex { get; set; } = -1;
        public Data.ColumnSortOrder SortOrder { get; set; }
        public Data.UnboundColumnType UnboundType { get; set; }
        public string UnboundExpression { get; set; }
        public FixedStyle Fixed { get; set; }
        public object Tag { get; set; }
        public string ToolTip { get; set; }
        public RepositoryItem ColumnEdit { get; set; }
        public OptionsColumn OptionsColumn { get; } = new OptionsColumn();
        public OptionsColumnFilter OptionsFilter { get; } = new OptionsColumnFilter();
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public AppearanceObject AppearanceCell { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHeader { get; } = new AppearanceObject();
        /// <summary>
        /// The summary item is only held here, and no footer or total is ever computed or drawn.
        /// DevExpress shows the summary in the view footer when ShowFooter is on.
        /// </summary>
        public GridColumnSummaryItem SummaryItem { get; } = new GridColumnSummaryItem();
        public Type ColumnType { get { return View?.FieldType(FieldName) ?? typeof(object); } }
        /// <summary>
        /// Resizes every column of the shown table to its cells. DevExpress's GridColumn.BestFit
        /// fits only this one column.
        /// </summary>
        public void BestFit() { View?.BestFitColumns(); }
        public override string ToString() { return Caption; }
    }

    public class GridColumnCollection : CollectionBase, IEnumerable<GridColumn>
    {
        private readonly ColumnView view;
        public GridColumnCollection(ColumnView view) { this.view = view; }
        public ColumnView View { get { return view; } }
        public GridColumn this[int index] { get { return (GridColumn)List[index]; } }
        public GridColumn this[string fieldName] { get { return ColumnByFieldName(fieldName); } }
        public GridColumn ColumnByFieldName(string fieldName) { return this.FirstOrDefault(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase)); }
        public GridColumn ColumnByName(string name) { return this.FirstOrDefault(c => c.Name == name); }
        public GridColumn Add() { return Add(new GridColumn()); }
        public GridColumn Add(GridColumn column) { List.Add(column); return column; }
        public GridColumn AddField(string fieldName) { return Add(new GridColumn { FieldName = fieldName, Visible = true }); }
        public GridColumn AddVisible(string fieldName) { return AddField(fieldName); }
        public GridColumn AddVisible(string fieldName, string caption) { var c = AddField(fieldName); c.Caption = caption; return c; }
        public void AddRange(GridColumn[] columns) { foreach (GridColumn c in columns) List.Add(c); }
        public int IndexOf(GridColumn column) { return List.IndexOf(column); }
        public void Remove(GridColumn column) { List.Remove(column); }
        protected override void OnInsertComplete(int index, object value) { ((GridColumn)value).View = view; view.Rebind(); }
        protected override void OnRemoveComplete(int index, object value) { view.Rebind(); }
        protected override void OnClearComplete() { view.Rebind(); }
        public new IEnumerator<GridColumn> GetEnumerator() { return InnerList.Cast<GridColumn>().GetEnumerator(); }
    }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public abstract class BaseView : Component, ISupportInitialize
    {
        private GridControl grid;
        public GridControl GridControl { get { return grid; } set { if (grid != value) SetGridControl(value); } }
        internal void SetGridControl(GridControl value) { if (grid == value) return; grid = value; OnGridControlSet(); }
        public BaseHitInfo CalcHitInfo(Point pt) { return CalcHitInfoCore(pt); }
        protected virtual BaseHitInfo CalcHitInfoCore(Point pt) { return new BaseHitInfo(); }
        protected virtual void OnGridControlSet() { }
        public string Name { get; set; }
        public object Tag { get; set; }
        public bool IsFocusedView { get { return GridControl?.MainView == this; } }
        public virtual void RefreshData() { GridControl?.RefreshDataSource(); }
        public void Refresh() { GridControl?.Refresh(); }
        public void BeginInit() { }
        public void EndInit() { }
        /// <summary>
        /// BeginUpdate and EndUpdate do nothing on a view in this stub. In DevExpress they lock and
        /// then unlock the view's repainting.
        /// </summary>
        public void BeginUpdate() { }
        public void EndUpdate() { }
        public void BeginDataUpdate() { }
        public void EndDataUpdate() { RefreshData(); }
        public virtual object GetRow(int rowHandle) { return null; }
    }

    public class BaseHitInfo
    {
        public Point HitPoint { get; set; }
    }

    public class ViewFilter
    {
        private string text;
        public bool IsEmpty { get { return string.IsNullOrEmpty(text); } }
        public event EventHandler Changed;
        public void Clear() { text = null; Changed?.Invoke(this, EventArgs.Empty); }
        internal void Set(string value) { text = value; Changed?.Invoke(this, EventArgs.Empty); }
        public override string ToString() { return text ?? ""; }
    }

    public class CellValueChangedEventArgs : EventArgs
    {
        public CellValueChangedEventArgs(int rowHandle, GridColumn column, object value) { RowHandle = rowHandle; Column = column; Value = value; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public object Value { get; }
    }
    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);

    public class CustomColumnDisplayTextEventArgs : EventArgs
    {
        public CustomColumnDisplayTextEventArgs(GridColumn column, object value, string displayText, int rowHandle) { Column = column; Value = value; DisplayText = displayText; ListSourceRowIndex = rowHandle; }
        public GridColumn Column { get; }
        public object Value { get; }
        public string DisplayText { get; set; }
        public int ListSourceRowIndex { get; }
        /// <summary>
        /// Always 0 here, since this stub has no group rows. In DevExpress it carries the handle of
        /// the group row whose text is being customized.
        /// </summary>
        public int GroupRowHandle { get { return 0; } }
    }
    public delegate void CustomColumnDisplayTextEventHandler(object sender, CustomColumnDisplayTextEventArgs e);

    public class FocusedRowChangedEventArgs : EventArgs
    {
        public FocusedRowChangedEventArgs(int prev, int focused) { PrevFocusedRowHandle = prev; FocusedRowHandle = focused; }
        public int PrevFocusedRowHandle { get; }
        public int FocusedRowHandle { get; }
    }
    public delegate void FocusedRowChangedEventHandler(object sender, FocusedRowChangedEventArgs e);

    public class ColumnViewOptionsBehavior
    {
        public bool Editable { get; set; } = true;
        public bool ReadOnly { get; set; }
        public bool AllowAddRows { get; set; }
        public bool AllowDeleteRows { get; set; }
        public bool ImmediateUpdateRowPosition { get; set; } = true;
        public bool AutoPopulateColumns { get; set; } = true;
        public EditorShowMode EditorShowMode { get; set; }
    }
    public class ColumnViewOptionsSelection { public bool MultiSelect { get; set; } = true; public bool EnableAppearanceFocusedCell { get; set; } = true; }
    public class ColumnViewOptionsView { public bool ShowGroupPanel { get; set; } = true; public bool ShowFooter { get; set; } public bool ShowAutoFilterRow { get; set; } public bool RowAutoHeight { get; set; } public bool ColumnAutoWidth { get; set; } = true; public bool ShowIndicator { get; set; } = true; public bool ShowGroupedColumns { get; set; } }
    public class ColumnViewOptionsCustomization { public bool AllowSort { get; set; } = true; public bool AllowGroup { get; set; } = true; public bool AllowFilter { get; set; } = true; public bool AllowColumnMoving { get; set; } = true; }

    /// <summary>A view of rows and columns over the grid control's data source.</summary>
    public class ColumnView : BaseView
    {
        private IList rows = new object[0];
        private bool binding, changing, deferred; // changing: the table tells of a typed cell, a refill waits till it is done
        private int focusedRowHandle = GridControl.InvalidRowHandle;

        public ColumnView() { Columns = new GridColumnCollection(this); }
        public GridColumnCollection Columns { get; }
        public ViewFilter ActiveFilter { get; } = new ViewFilter();
        public string ActiveFilterString { get { return ActiveFilter.ToString(); } set { ActiveFilter.Set(value); ColumnFilterChanged?.Invoke(this, EventArgs.Empty); } }
        public ColumnViewOptionsBehavior OptionsBehavior { get; } = new ColumnViewOptionsBehavior();
        public ColumnViewOptionsSelection OptionsSelection { get; } = new ColumnViewOptionsSelection();
        public ColumnViewOptionsCustomization OptionsCustomization { get; } = new ColumnViewOptionsCustomization();
        public object Images { get; set; }
        private BaseEdit columnEditor;
        private Action hideColumnEditor;
        public Control ActiveEditor { get { return (Control)columnEditor ?? Table?.EditingControl; } }
        public bool IsEditing { get { return Table?.IsCurrentCellInEditMode ?? false; } }
        private DataGridView Table { get { return GridControl?.Table; } }

        public event CellValueChangedEventHandler CellValueChanged;
        public event CellValueChangedEventHandler CellValueChanging;
        public event Data.SelectionChangedEventHandler SelectionChanged;
        public event FocusedRowChangedEventHandler FocusedRowChanged;
        public event EventHandler ColumnFilterChanged;
        public event CustomColumnDisplayTextEventHandler CustomColumnDisplayText;
        public event CancelEventHandler ShowingEditor;
        public event EventHandler ShownEditor;
        public event EventHandler HiddenEditor;
        public event EventHandler DataSourceChanged;
        public event MouseEventHandler MouseDown;
        public event MouseEventHandler MouseUp;
        public event MouseEventHandler MouseMove;
        public event KeyEventHandler KeyDown;
        public event EventHandler DoubleClick;
        public event EventHandler Click;

        protected override void OnGridControlSet()
        {
            DataGridView t = Table;
            t.CellValueChanged += (s, e) =>
            {
                if (binding || e.RowIndex < 0 || e.ColumnIndex < 0) return;
                GridColumn col = t.Columns[e.ColumnIndex].Tag as GridColumn;
                WriteBack(e.RowIndex, col, t.Rows[e.RowIndex].Cells[e.ColumnIndex].Value);
                changing = true;
                try { CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(e.RowIndex, col, t.Rows[e.RowIndex].Cells[e.ColumnIndex].Value)); }
                finally { changing = false; }
            };
            t.SelectionChanged += (s, e) => { if (!binding) SelectionChanged?.Invoke(this, new Data.SelectionChangedEventArgs(Data.CollectionChangeAction.Refresh, -1)); };
            // a column the user widens keeps its width (the column's layout is read and saved from it)
            t.ColumnWidthChanged += (s, e) => { if (!binding && e.Column.Tag is GridColumn c) c.KeepWidth(e.Column.Width); };
            t.CurrentCellChanged += (s, e) =>
            {
                if (binding) return;
                int prev = focusedRowHandle;
                focusedRowHandle = t.CurrentCell?.RowIndex ?? GridControl.InvalidRowHandle;
                if (prev != focusedRowHandle) FocusedRowChanged?.Invoke(this, new FocusedRowChangedEventArgs(prev, focusedRowHandle));
            };
            t.CellBeginEdit += (s, e) => { hideColumnEditor?.Invoke(); var c = new CancelEventArgs(); ShowingEditor?.Invoke(this, c); e.Cancel = c.Cancel || ShowColumnEditor(e.RowIndex, e.ColumnIndex); };
            t.EditingControlShowing += (s, e) => ShownEditor?.Invoke(this, EventArgs.Empty);
            t.CellEndEdit += (s, e) => HiddenEditor?.Invoke(this, EventArgs.Empty);
            t.CellFormatting += (s, e) => OnCellFormatting(e);
            t.MouseDown += (s, e) => MouseDown?.Invoke(this, e);
            t.MouseUp += (s, e) => MouseUp?.Invoke(this, e);
            t.MouseMove += (s, e) => MouseMove?.Invoke(this, e);
            t.KeyDown += (s, e) => KeyDown?.Invoke(this, e);
            t.DoubleClick += (s, e) => DoubleClick?.Invoke(this, e);
            t.Click += (s, e) => Click?.Invoke(this, e);
            t.CellMouseClick += (s, e) => OnCellClick(e);
            GridControl.FilterRow.CellEndEdit += (s, e) => { if (!binding && GridControl.MainView == this) ApplyAutoFilter(); };
        }

        /// <summary>The typed filter cells become the view's filter (each column's auto filter condition, "begins with" by default) and the rows are shown again.</summary>
        private void ApplyAutoFilter()
        {
            var parts = new List<string>();
            foreach (DataGridViewColumn dc in GridControl.FilterRow.Columns)
            {
                string text = Convert.ToString(GridControl.FilterRow.Rows[0].Cells[dc.Index].Value);
                if (string.IsNullOrEmpty(text) || !(dc.Tag is GridColumn c) || string.IsNullOrEmpty(c.FieldName)) continue;
                // Only Contains is honoured; Default, Like, Equals, BeginsWith and EndsWith all
                // become StartsWith. DevExpress applies Equals and EndsWith as their own
                // comparisons.
                string fn = c.OptionsFilter.AutoFilterCondition == AutoFilterCondition.Contains ? "Contains" : "StartsWith";
                parts.Add(fn + "([" + c.FieldName + "], '" + text.Replace("'", "''") + "')");
            }
            if (parts.Count == 0) ClearColumnsFilter(); else ActiveFilterString = string.Join(" And ", parts);
            Rebind();
        }

        /// <summary>A column whose repository item makes an editor (a lookup) is edited in it, laid over the cell: each value picked goes to the row; leaving it, editing another cell or showing the rows anew hides it.</summary>
        private bool ShowColumnEditor(int rowHandle, int columnIndex)
        {
            DataGridView t = Table;
            GridColumn col = t.Columns[columnIndex].Tag as GridColumn;
            BaseEdit editor = col?.ColumnEdit?.CreateEditor();
            if (editor == null) return false;
            editor.EditValue = GetRowCellValue(rowHandle, col);
            EventHandler changed = (s, e) => SetRowCellValue(rowHandle, col, editor.EditValue), left = (s, e) => hideColumnEditor?.Invoke();
            hideColumnEditor = () => { editor.EditValueChanged -= changed; editor.Leave -= left; t.Controls.Remove(editor); columnEditor = null; hideColumnEditor = null; HiddenEditor?.Invoke(this, EventArgs.Empty); };
            editor.EditValueChanged += changed;
            editor.Leave += left;
            editor.Bounds = t.GetCellDisplayRectangle(columnIndex, rowHandle, false);
            t.Controls.Add(editor);
            columnEditor = editor;
            editor.Focus();
            ShownEditor?.Invoke(this, EventArgs.Empty);
            return true;
        }

        protected virtual void OnCellClick(DataGridViewCellMouseEventArgs e) { }
        protected virtual void OnCellFormatting(DataGridViewCellFormattingEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0) return;
            GridColumn col = Table.Columns[e.ColumnIndex].Tag as GridColumn;
            if (col == null) return;
            string text = DisplayText(col, e.Value, e.RowIndex);
            if (text != Convert.ToString(e.Value)) { e.Value = text; e.FormattingApplied = true; }
        }

        /// <summary>A cell's text as the grid shows it: its column's format, then CustomColumnDisplayText.</summary>
        private string DisplayText(GridColumn col, object value, int rowHandle)
        {
            string text = col.DisplayFormat.GetDisplayText(value);
            if (CustomColumnDisplayText == null) return text;
            var a = new CustomColumnDisplayTextEventArgs(col, value, text, rowHandle);
            CustomColumnDisplayText(this, a);
            return a.DisplayText;
        }

        /// <summary>Shows the given list: the columns the view holds, or one per property.</summary>
        internal void Bind(object dataSource)
        {
            rows = dataSource as IList ?? (dataSource as IEnumerable)?.Cast<object>().ToList() ?? (IList)new object[0];
            if (Columns.Count == 0 && OptionsBehavior.AutoPopulateColumns) PopulateColumns();
            Rebind();
            DataSourceChanged?.Invoke(this, EventArgs.Empty);
        }

        public void PopulateColumns()
        {
            Type t = ItemType();
            if (t == null) return;
            foreach (PropertyDescriptor p in TypeDescriptor.GetProperties(t))
                if (Columns.ColumnByFieldName(p.Name) == null && p.IsBrowsable) Columns.Add(new GridColumn { FieldName = p.Name, Name = "col" + p.Name, Visible = true });
        }

        private Type ItemType()
        {
            // a data view's rows are DataRowViews, read by column name; a list view's typed list holds its objects
            if (rows is System.Data.DataView) return null;
            Type lt = rows.GetType();
            if (lt.IsGenericType) return lt.GetGenericArguments()[0];
            if (lt.IsArray) return lt.GetElementType() == typeof(object) ? rows.Cast<object>().FirstOrDefault()?.GetType() : lt.GetElementType();
            return rows.Cast<object>().FirstOrDefault()?.GetType();
        }

        internal Type FieldType(string field)
        {
            Type t = ItemType();
            foreach (string part in (field ?? "").Split('.')) { t = TypeOf(MemberOf(t, part)); if (t == null) return null; }
            return t;
        }

        /// <summary>The public property, else the public field (the classes over database views declare their columns as fields), of that name.</summary>
        private static System.Reflection.MemberInfo MemberOf(Type t, string name) { return (System.Reflection.MemberInfo)t?.GetProperty(name) ?? t?.GetField(name); }
        private static Type TypeOf(System.Reflection.MemberInfo m) { return (m as System.Reflection.PropertyInfo)?.PropertyType ?? (m as System.Reflection.FieldInfo)?.FieldType; }

        /// <summary>Puts the held columns and the rows into the shown grid.</summary>
        internal void Rebind()
        {
            DataGridView t = Table;
            if (t == null || GridControl.MainView != this) return;
            // rows shown anew while the table ends a cell's edit (a handler that saves and refreshes) would pull them from under it
            if (changing && t.IsHandleCreated) { if (!deferred) { deferred = true; t.BeginInvoke(() => { deferred = false; if (!t.IsDisposed) Rebind(); }); } return; }
            hideColumnEditor?.Invoke();
            var kept = t.SelectedRows.Cast<DataGridViewRow>().Select(r => r.Tag).Where(o => o != null).ToList();
            binding = true;
            try
            {
                t.Rows.Clear();
                t.Columns.Clear();
                foreach (GridColumn c in Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex < 0 ? int.MaxValue : c.VisibleIndex))
                {
                    Type type = FieldType(c.FieldName);
                    DataGridViewColumn dc = type == typeof(bool) ? new DataGridViewCheckBoxColumn() : typeof(Image).IsAssignableFrom(type) ? new DataGridViewImageColumn() : new DataGridViewTextBoxColumn();
                    dc.Name = c.Name ?? c.FieldName; dc.HeaderText = c.Caption; dc.Width = Math.Max(5, c.Width); dc.Tag = c;
                    dc.ReadOnly = !OptionsBehavior.Editable || OptionsBehavior.ReadOnly || !c.OptionsColumn.AllowEdit || c.OptionsColumn.ReadOnly;
                    t.Columns.Add(dc);
                }
                // a class without shown members still lists its rows (a table holds no rows without a column)
                if (t.Columns.Count == 0) t.Columns.Add(new DataGridViewTextBoxColumn { ReadOnly = true, Tag = new GridColumn() });
                var filter = ActiveFilter.IsEmpty ? null : Data.Filtering.CriteriaOperator.Parse(ActiveFilter.ToString());
                bool filterRow = (this as GridView)?.OptionsView.ShowAutoFilterRow == true;
                GridControl.FilterRow.Parent.Visible = filterRow;
                if (filterRow && GridControl.FilterRow.Columns.Count != t.Columns.Count)
                {
                    GridControl.FilterRow.Columns.Clear();
                    foreach (DataGridViewColumn dc in t.Columns) GridControl.FilterRow.Columns.Add(new DataGridViewTextBoxColumn { Name = dc.Name, Width = dc.Width, Tag = dc.Tag });
                    GridControl.FilterRow.Rows.Add();
                }
                foreach (object row in rows)
                {
                    if (filter != null && !filter.Fit(row)) continue;
                    int i = t.Rows.Add();
                    foreach (DataGridViewColumn dc in t.Columns) t.Rows[i].Cells[dc.Index].Value = ReadValue(row, ((GridColumn)dc.Tag).FieldName);
                    t.Rows[i].Tag = row;
                }
                // a refill keeps the rows that were selected (a nested list refreshed after its master's editor changed)
                if (t.Rows.Cast<DataGridViewRow>().Any(r => kept.Contains(r.Tag))) foreach (DataGridViewRow r in t.Rows) r.Selected = kept.Contains(r.Tag);
            }
            finally { binding = false; }
            // the rows the table selected while it was filled are the view's selection too
            if (t.SelectedRows.Count > 0 || t.SelectedCells.Count > 0) SelectionChanged?.Invoke(this, new Data.SelectionChangedEventArgs(Data.CollectionChangeAction.Refresh, -1));
        }

        /// <summary>Writes an edited cell back into its row object.</summary>
        private void WriteBack(int rowHandle, GridColumn col, object value)
        {
            object row = GetRow(rowHandle);
            if (row == null || col == null) return;
            if (row is System.Data.DataRowView drv) { drv[col.FieldName] = value ?? DBNull.Value; return; }
            var m = MemberOf(row.GetType(), col.FieldName ?? "");
            Type type = TypeOf(m);
            if (type == null || m is System.Reflection.PropertyInfo rp && !rp.CanWrite) return;
            try
            {
                object v = value == null ? null : Convert.ChangeType(value, Nullable.GetUnderlyingType(type) ?? type);
                if (m is System.Reflection.PropertyInfo p) p.SetValue(row, v, null); else ((System.Reflection.FieldInfo)m).SetValue(row, v);
            }
            catch (Exception) { }
        }

        internal static object ReadValue(object row, string field)
        {
            if (row == null || string.IsNullOrEmpty(field)) return null;
            if (row is System.Data.DataRowView drv) return drv.Row.Table.Columns.Contains(field) ? drv[field] : null;
            if (row is System.Data.DataRow dr) return dr.Table.Columns.Contains(field) ? dr[field] : null;
            object o = row;
            foreach (string part in field.Split('.'))
            {
                if (o == null) return null;
                var m = MemberOf(o.GetType(), part);
                if (m == null) return null;
                o = m is System.Reflection.PropertyInfo p ? p.GetValue(o, null) : ((System.Reflection.FieldInfo)m).GetValue(o);
            }
            return o;
        }

        /// <summary>
        /// Counts every item of the bound list, so it ignores the active filter. DevExpress's
        /// RowCount counts only the rows the view shows after filtering.
        /// </summary>
        public int RowCount { get { return rows.Count; } }
        public int DataRowCount { get { return rows.Count; } }
        public int SelectedRowsCount { get { return GetSelectedRows().Length; } }
        /// <summary>The object of a shown row: a table the user sorted by a header shows its rows in another order than the list.</summary>
        public override object GetRow(int rowHandle)
        {
            DataGridView t = Table;
            if (t != null && (t.Rows.Count == rows.Count || !ActiveFilter.IsEmpty) && rowHandle >= 0 && rowHandle < t.Rows.Count && t.Rows[rowHandle].Tag != null) return t.Rows[rowHandle].Tag;
            return rowHandle >= 0 && rowHandle < rows.Count ? rows[rowHandle] : null;
        }
        public object GetFocusedRow() { return GetRow(FocusedRowHandle); }
        public int GetDataSourceRowIndex(int rowHandle) { object row = GetRow(rowHandle); return row == null ? GridControl.InvalidRowHandle : rows.IndexOf(row); }
        public int GetRowHandle(int dataSourceIndex)
        {
            DataGridView t = Table;
            if (t == null || t.Rows.Count != rows.Count || dataSourceIndex < 0 || dataSourceIndex >= rows.Count) return dataSourceIndex;
            foreach (DataGridViewRow r in t.Rows) if (r.Tag == rows[dataSourceIndex]) return r.Index;
            return GridControl.InvalidRowHandle;
        }
        public int GetVisibleRowHandle(int visibleIndex) { return visibleIndex >= 0 && visibleIndex < rows.Count ? visibleIndex : GridControl.InvalidRowHandle; }
        public bool IsDataRow(int rowHandle) { return rowHandle >= 0 && rowHandle < rows.Count; }
        public bool IsGroupRow(int rowHandle) { return false; }
        public bool IsValidRowHandle(int rowHandle) { return IsDataRow(rowHandle); }
        public bool IsNewItemRow(int rowHandle) { return rowHandle == GridControl.NewItemRowHandle; }
        public GridColumn GetVisibleColumn(int visibleIndex) { return Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex).ElementAtOrDefault(visibleIndex); }
        public List<GridColumn> VisibleColumns { get { return Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex).ToList(); } }

        public object GetRowCellValue(int rowHandle, GridColumn column) { return column == null ? null : ReadValue(GetRow(rowHandle), column.FieldName); }
        public object GetRowCellValue(int rowHandle, string fieldName) { return ReadValue(GetRow(rowHandle), fieldName); }
        public object GetFocusedRowCellValue(GridColumn column) { return GetRowCellValue(FocusedRowHandle, column); }
        public object GetFocusedRowCellValue(string fieldName) { return GetRowCellValue(FocusedRowHandle, fieldName); }
        public string GetRowCellDisplayText(int rowHandle, GridColumn column) { return column == null ? "" : DisplayText(column, GetRowCellValue(rowHandle, column), rowHandle); }
        public string GetRowCellDisplayText(int rowHandle, string fieldName) { return GetRowCellDisplayText(rowHandle, Columns[fieldName] ?? new GridColumn { FieldName = fieldName }); }

        public void SetRowCellValue(int rowHandle, GridColumn column, object value)
        {
            WriteBack(rowHandle, column, value);
            DataGridView t = Table;
            if (t != null && rowHandle >= 0 && rowHandle < t.Rows.Count)
                foreach (DataGridViewColumn dc in t.Columns) if (dc.Tag == column) { binding = true; t.Rows[rowHandle].Cells[dc.Index].Value = value; binding = false; }
            CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(rowHandle, column, value));
        }
        public void SetRowCellValue(int rowHandle, string fieldName, object value) { SetRowCellValue(rowHandle, Columns[fieldName] ?? new GridColumn { FieldName = fieldName }, value); }
        public void SetFocusedRowCellValue(GridColumn column, object value) { SetRowCellValue(FocusedRowHandle, column, value); }
        public void SetFocusedRowCellValue(string fieldName, object value) { SetRowCellValue(FocusedRowHandle, fieldName, value); }

        public int FocusedRowHandle
        {
            get { DataGridView t = Table; return t?.CurrentCell != null ? t.CurrentCell.RowIndex : focusedRowHandle; }
            set
            {
                focusedRowHandle = value;
                DataGridView t = Table;
                if (t != null && value >= 0 && value < t.Rows.Count && t.Columns.Count > 0) t.CurrentCell = t.Rows[value].Cells[Math.Max(0, t.CurrentCell?.ColumnIndex ?? 0)];
            }
        }
        public GridColumn FocusedColumn
        {
            get { DataGridView t = Table; return t?.CurrentCell == null ? null : t.Columns[t.CurrentCell.ColumnIndex].Tag as GridColumn; }
            set
            {
                DataGridView t = Table;
                if (t == null || t.CurrentCell == null) return;
                foreach (DataGridViewColumn dc in t.Columns) if (dc.Tag == value) t.CurrentCell = t.Rows[t.CurrentCell.RowIndex].Cells[dc.Index];
            }
        }

        public int[] GetSelectedRows()
        {
            DataGridView t = Table;
            if (t == null) return FocusedRowHandle >= 0 ? new[] { FocusedRowHandle } : new int[0];
            return t.SelectedRows.Cast<DataGridViewRow>().Select(r => r.Index).OrderBy(i => i).ToArray();
        }
        public void SelectRow(int rowHandle) { DataGridView t = Table; if (t != null && rowHandle >= 0 && rowHandle < t.Rows.Count) t.Rows[rowHandle].Selected = true; }
        public void UnselectRow(int rowHandle) { DataGridView t = Table; if (t != null && rowHandle >= 0 && rowHandle < t.Rows.Count) t.Rows[rowHandle].Selected = false; }
        public void SelectAll() { Table?.SelectAll(); }
        public void ClearSelection() { Table?.ClearSelection(); }
        public bool IsRowSelected(int rowHandle) { return GetSelectedRows().Contains(rowHandle); }

        public void ShowEditor() { Table?.BeginEdit(true); }
        public void HideEditor() { Table?.EndEdit(); }
        public void CloseEditor() { Table?.EndEdit(); }
        public bool PostEditor() { return Table?.EndEdit() ?? true; }
        public bool UpdateCurrentRow() { return PostEditor(); }
        /// <summary>
        /// Does nothing in this stub. DevExpress opens its filter editor dialog for the column.
        /// </summary>
        public void ShowFilterEditor(GridColumn column) { }
        public void ClearColumnsFilter() { ActiveFilter.Clear(); ColumnFilterChanged?.Invoke(this, EventArgs.Empty); }
        public void BestFitColumns() { Table?.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells); }
        public void MoveFirst() { FocusedRowHandle = 0; }
        public void MoveLast() { FocusedRowHandle = RowCount - 1; }
        public void DeleteRow(int rowHandle) { if (rowHandle >= 0 && rowHandle < rows.Count && !rows.IsFixedSize) { rows.RemoveAt(rowHandle); Rebind(); } }
        public void DeleteSelectedRows() { foreach (int i in GetSelectedRows().OrderByDescending(i => i)) if (i < rows.Count && !rows.IsFixedSize) rows.RemoveAt(i); Rebind(); }

        /// <summary>Writes the shown rows and visible columns as delimited text.</summary>
        internal void ExportDelimited(string path, string separator)
        {
            var cols = VisibleColumns.ToList();
            using (var w = new System.IO.StreamWriter(path, false, System.Text.Encoding.UTF8))
            {
                w.WriteLine(string.Join(separator, cols.Select(c => c.Caption)));
                for (int i = 0; i < RowCount; i++) w.WriteLine(string.Join(separator, cols.Select(c => GetRowCellDisplayText(i, c))));
            }
        }

        /// <summary>Writes the shown rows as an HTML table.</summary>
        public void ExportToHtml(string path)
        {
            var cols = VisibleColumns.ToList();
            var sb = new System.Text.StringBuilder("<html><body><table border=\"1\"><tr>");
            foreach (GridColumn c in cols) sb.Append("<th>").Append(System.Net.WebUtility.HtmlEncode(c.Caption)).Append("</th>");
            sb.Append("</tr>");
            for (int i = 0; i < RowCount; i++)
            {
                sb.Append("<tr>");
                foreach (GridColumn c in cols) sb.Append("<td>").Append(System.Net.WebUtility.HtmlEncode(GetRowCellDisplayText(i, c))).Append("</td>");
                sb.Append("</tr>");
            }
            System.IO.File.WriteAllText(path, sb.Append("</table></body></html>").ToString());
        }
        public void ExportToXlsx(string path) { ExportDelimited(path, ";"); }
        public void ExportToXls(string path) { ExportDelimited(path, ";"); }
        public void ExportToCsv(string path) { ExportDelimited(path, ";"); }
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public class GridOptionsView : ColumnViewOptionsView { public bool ShowColumnHeaders { get; set; } = true; public bool EnableAppearanceEvenRow { get; set; } }
    public class GridOptionsBehavior : ColumnViewOptionsBehavior { }

    public class RowCellStyleEventArgs : EventArgs
    {
        public RowCellStyleEventArgs(int rowHandle, GridColumn column, object cellValue, AppearanceObject appearance) { RowHandle = rowHandle; Column = column; CellValue = cellValue; Appearance = appearance; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public object CellValue { get; }
        public AppearanceObject Appearance { get; }
    }
    public delegate void RowCellStyleEventHandler(object sender, RowCellStyleEventArgs e);

    public class RowStyleEventArgs : EventArgs
    {
        public RowStyleEventArgs(int rowHandle, AppearanceObject appearance) { RowHandle = rowHandle; Appearance = appearance; }
        public int RowHandle { get; }
        public AppearanceObject Appearance { get; }
    }
    public delegate void RowStyleEventHandler(object sender, RowStyleEventArgs e);

    public class RowClickEventArgs : MouseEventArgs
    {
        public RowClickEventArgs(MouseEventArgs e, int rowHandle, GridColumn column) : base(e.Button, e.Clicks, e.X, e.Y, e.Delta) { RowHandle = rowHandle; Column = column; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public bool Handled { get; set; }
    }
    public delegate void RowClickEventHandler(object sender, RowClickEventArgs e);

    public class RowCellClickEventArgs : RowClickEventArgs
    {
        public RowCellClickEventArgs(MouseEventArgs e, int rowHandle, GridColumn column, object cellValue) : base(e, rowHandle, column) { CellValue = cellValue; }
        public object CellValue { get; }
    }
    public delegate void RowCellClickEventHandler(object sender, RowCellClickEventArgs e);

    public class PopupMenuShowingEventArgs : EventArgs
    {
        public GridHitInfo HitInfo { get; set; }
        public Utils.Menu.DXPopupMenu Menu { get; set; }
        public bool Allow { get; set; } = true;
    }
    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);

    /// <summary>The plain grid view: rows with group and footer options, styles and clicks.</summary>
    public class GridView : ColumnView
    {
        public GridView() { }
        public GridView(GridControl grid) { grid.MainView = this; }
        public GridOptionsView OptionsView { get; } = new GridOptionsView();
        public string GroupFormat { get; set; } = "{0}: [#image]{1} {2}";
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        /// <summary>
        /// GroupCount is fixed at 0 and the group members below do nothing, because this stub never
        /// groups rows. DevExpress groups rows by columns with a GroupIndex and expands or
        /// collapses those groups.
        /// </summary>
        public int GroupCount { get { return 0; } }
        /// <summary>
        /// Only stored here; setting it never scrolls the table. In DevExpress, setting TopRowIndex
        /// scrolls the view so that row is at the top.
        /// </summary>
        public int TopRowIndex { get; set; }

        public event RowCellStyleEventHandler RowCellStyle;
        public event RowStyleEventHandler RowStyle;
        public event RowClickEventHandler RowClick;
        public event RowCellClickEventHandler RowCellClick;
        /// <summary>
        /// Declared but never raised in this stub. DevExpress raises PopupMenuShowing before it
        /// shows a context menu, such as on a right-click over a column header or a row.
        /// </summary>
        public event PopupMenuShowingEventHandler PopupMenuShowing;

        public string GetGroupRowDisplayText(int rowHandle) { return ""; }
        public void ExpandGroupRow(int rowHandle) { }
        public void ExpandAllGroups() { }
        public void CollapseAllGroups() { }

        /// <summary>Where on the grid a point (in grid coordinates) falls.</summary>
        public new GridHitInfo CalcHitInfo(Point pt) { return (GridHitInfo)CalcHitInfoCore(pt); }
        protected override BaseHitInfo CalcHitInfoCore(Point pt)
        {
            var info = new GridHitInfo { HitPoint = pt };
            DataGridView t = GridControl?.Table;
            if (t == null) return info;
            DataGridView.HitTestInfo h = t.HitTest(pt.X, pt.Y);
            info.RowHandle = h.RowIndex >= 0 ? h.RowIndex : GridControl.InvalidRowHandle;
            info.Column = h.ColumnIndex >= 0 ? t.Columns[h.ColumnIndex].Tag as GridColumn : null;
            // Maps only cells to RowCell and headers to Column, and every other area to None.
            // DevExpress also reports areas such as RowIndicator, EmptyRow, GroupPanel, Footer and
            // column edges.
            info.HitTest = h.Type == DataGridViewHitTestType.Cell ? GridHitTest.RowCell : h.Type == DataGridViewHitTestType.ColumnHeader ? GridHitTest.Column : GridHitTest.None;
            return info;
        }
        public GridHitInfo CalcHitInfo(int x, int y) { return CalcHitInfo(new Point(x, y)); }

        protected override void OnCellClick(DataGridViewCellMouseEventArgs e)
        {
            GridColumn col = e.ColumnIndex >= 0 ? GridControl.Table.Columns[e.ColumnIndex].Tag as GridColumn : null;
            if (e.RowIndex < 0) return;
            RowClick?.Invoke(this, new RowClickEventArgs(e, e.RowIndex, col));
            RowCellClick?.Invoke(this, new RowCellClickEventArgs(e, e.RowIndex, col, GetRowCellValue(e.RowIndex, col)));
        }

        protected override void OnCellFormatting(DataGridViewCellFormattingEventArgs e)
        {
            base.OnCellFormatting(e);
            if (e.RowIndex < 0 || e.ColumnIndex < 0) return;
            var appearance = new AppearanceObject();
            RowStyle?.Invoke(this, new RowStyleEventArgs(e.RowIndex, appearance));
            if (RowCellStyle != null)
            {
                GridColumn col = GridControl.Table.Columns[e.ColumnIndex].Tag as GridColumn;
                RowCellStyle(this, new RowCellStyleEventArgs(e.RowIndex, col, GetRowCellValue(e.RowIndex, col), appearance));
            }
            if (appearance.Options.UseFont) e.CellStyle.Font = appearance.Font;
            if (appearance.Options.UseForeColor) e.CellStyle.ForeColor = appearance.ForeColor;
            if (appearance.Options.UseBackColor) e.CellStyle.BackColor = appearance.BackColor;
        }
    }
}

namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
{
    public enum GridHitTest { None, Row, RowCell, RowEdge, Column, ColumnButton, ColumnEdge, GroupPanel, RowIndicator, EmptyRow, Footer }

    public class GridHitInfo : BaseHitInfo
    {
        public GridHitInfo() { RowHandle = GridControl.InvalidRowHandle; }
        public int RowHandle { get; set; }
        public GridColumn Column { get; set; }
        public GridHitTest HitTest { get; set; }
        public bool InRow { get { return RowHandle >= 0; } }
        public bool InRowCell { get { return HitTest == GridHitTest.RowCell; } }
        public bool InColumn { get { return HitTest == GridHitTest.Column; } }
        public bool InDataRow { get { return RowHandle >= 0; } }
        public bool IsValid { get { return true; } }
    }
}

namespace DevExpress.XtraGrid.Views.BandedGrid
{
    public class GridBand
    {
        public string Caption { get; set; }
        public bool Visible { get; set; } = true;
        public int Width { get; set; }
        public List<BandedGridColumn> Columns { get; } = new List<BandedGridColumn>();
        public List<GridBand> Children { get; } = new List<GridBand>();
    }
    public class BandedGridColumn : GridColumn { public GridBand OwnerBand { get; set; } }
    /// <summary>
    /// The bands are only a list here, so bands and band headers are never drawn. The columns show
    /// as in a plain GridView, unlike DevExpress's banded layout.
    /// </summary>
    public class BandedGridView : GridView { public List<GridBand> Bands { get; } = new List<GridBand>(); }
    public class AdvBandedGridView : BandedGridView { }
}

namespace DevExpress.XtraGrid.Views.Card
{
    /// <summary>
    /// Adds nothing to ColumnView, so no cards are shown. DevExpress's CardView lays each record
    /// out as a card.
    /// </summary>
    public class CardView : ColumnView { }
}

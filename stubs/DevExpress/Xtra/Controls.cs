// Stand-in for the vendor's tree list (DevExpress.XtraTreeList), pivot grid (DevExpress.XtraPivotGrid),
// scheduler (DevExpress.XtraScheduler), splash and wait forms (XtraSplashScreen, XtraWaitForm):
// plain Windows Forms controls that hold and show what the code gives them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraTreeList.Nodes;

namespace DevExpress.XtraTreeList
{
    public enum DragNodesMode { None, Single, Multiple, Standard, Advanced }
    public enum HitInfoType { None, Cell, Column, Row, Empty }

    public class TreeListOptionsBehavior { public bool Editable { get; set; } = true; public bool EnableFiltering { get; set; } public bool ImmediateEditor { get; set; } = true; }
    public class TreeListOptionsFilter { public bool AllowColumnMRUFilterList { get; set; } public bool AllowFilterEditor { get; set; } public bool AllowMRUFilterList { get; set; } }
    public class TreeListOptionsDragAndDrop { public DragNodesMode DragNodesMode { get; set; } public bool ExpandNodeOnDrag { get; set; } }

    public class NodeEventArgs : EventArgs
    {
        public NodeEventArgs(TreeListNode node) { Node = node; }
        public TreeListNode Node { get; }
    }
    public delegate void NodeEventHandler(object sender, NodeEventArgs e);

    public class FilterNodeEventArgs : NodeEventArgs
    {
        public FilterNodeEventArgs(TreeListNode node) : base(node) { }
        public bool Handled { get; set; }
    }
    public delegate void FilterNodeEventHandler(object sender, FilterNodeEventArgs e);

    public class GetCustomNodeCellStyleEventArgs : NodeEventArgs
    {
        public GetCustomNodeCellStyleEventArgs(TreeListNode node, TreeListColumn column, AppearanceObject appearance) : base(node) { Column = column; Appearance = appearance; }
        public TreeListColumn Column { get; }
        public AppearanceObject Appearance { get; }
    }
    public delegate void GetCustomNodeCellStyleEventHandler(object sender, GetCustomNodeCellStyleEventArgs e);

    public class CellValueChangedEventArgs : NodeEventArgs
    {
        public CellValueChangedEventArgs(TreeListNode node, TreeListColumn column, object value) : base(node) { Column = column; Value = value; }
        public TreeListColumn Column { get; }
        public object Value { get; }
    }
    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);

    public class TreeListHitInfo
    {
        public TreeListNode Node { get; set; }
        public TreeListColumn Column { get; set; }
        public HitInfoType HitInfoType { get; set; }
    }

    /// <summary>A tree of nodes shown in a Windows Forms TreeView; a node's text is its first column's value.</summary>
    public class TreeList : UserControl
    {
        internal readonly TreeView Tree = new TreeView { Dock = DockStyle.Fill, HideSelection = false };
        public TreeList()
        {
            Columns = new TreeListColumnCollection(this);
            Nodes = new TreeListNodes(this, null);
            Controls.Add(Tree);
            Tree.AfterExpand += (s, e) => AfterExpand?.Invoke(this, new NodeEventArgs(e.Node.Tag as TreeListNode));
            Tree.AfterSelect += (s, e) => FocusedNodeChanged?.Invoke(this, EventArgs.Empty);
            // Each item drag in this stub starts a Move drag, whatever
            // OptionsDragAndDrop.DragNodesMode says. In the vendor's TreeList, DragNodesMode set
            // to None turns node dragging off.
            Tree.ItemDrag += (s, e) => DoDragDrop(e.Item, DragDropEffects.Move);
            Tree.AllowDrop = true;
            Tree.DragOver += (s, e) => OnDragOver(e);
            Tree.DragDrop += (s, e) => OnDragDrop(e);
            Tree.DragLeave += (s, e) => OnDragLeave(e);
        }
        public TreeListColumnCollection Columns { get; }
        public TreeListNodes Nodes { get; }
        public TreeListOptionsBehavior OptionsBehavior { get; } = new TreeListOptionsBehavior();
        public TreeListOptionsFilter OptionsFilter { get; } = new TreeListOptionsFilter();
        public TreeListOptionsDragAndDrop OptionsDragAndDrop { get; } = new TreeListOptionsDragAndDrop();
        public XtraEditors.Repository.RepositoryItemCollection RepositoryItems { get; } = new XtraEditors.Repository.RepositoryItemCollection();
        public TreeListNode FocusedNode { get { return Tree.SelectedNode?.Tag as TreeListNode; } set { Tree.SelectedNode = value?.View; } }
        /// <summary>
        /// Selection in this stub holds at most the focused node. The vendor's TreeList selection
        /// can hold many nodes when multi-select is on.
        /// </summary>
        public IEnumerable<TreeListNode> Selection { get { var n = FocusedNode; return n == null ? new TreeListNode[0] : new[] { n }; } }

        public event NodeEventHandler AfterExpand;
        public event EventHandler FocusedNodeChanged;
        public event FilterNodeEventHandler FilterNode;
        public event GetCustomNodeCellStyleEventHandler NodeCellStyle;
        public event CellValueChangedEventHandler CellValueChanged;
        public event EventHandler ShownEditor;

        public void CollapseAll() { Tree.CollapseAll(); }
        public void ExpandAll() { Tree.ExpandAll(); }
        public TreeListHitInfo CalcHitInfo(Point pt)
        {
            TreeViewHitTestInfo h = Tree.HitTest(pt);
            // Column is always the first column here, and the hit type is only Cell or Empty. The
            // vendor's CalcHitInfo finds the column under the point and also reports headers,
            // buttons and other parts.
            return new TreeListHitInfo { Node = h.Node?.Tag as TreeListNode, Column = Columns.Count > 0 ? Columns[0] : null, HitInfoType = h.Node == null ? HitInfoType.Empty : HitInfoType.Cell };
        }
        public TreeListNode AppendNode(object nodeData, TreeListNode parentNode)
        {
            var node = CreateNode(nodeData);
            (parentNode?.Nodes ?? Nodes).Add(node);
            return node;
        }
        protected virtual TreeListNode CreateNode(object data) { return new TreeListNode(this) { Data = data }; }

        /// <summary>Applies the filter and style handlers to every node, as the tree list does when it redraws.</summary>
        public void RefreshDataSource()
        {
            foreach (TreeListNode n in Nodes.AllNodes())
            {
                var f = new FilterNodeEventArgs(n);
                // Handled is never read after the handlers run, so this stub has no built-in
                // filter for a handler to override. Only a Visible value that a handler sets on
                // the node takes effect.
                FilterNode?.Invoke(this, f);
                var style = new AppearanceObject();
                // The style event is raised once per node, with the first column, and its font and
                // fore colour apply to the whole row. The vendor's TreeList raises NodeCellStyle
                // for each shown cell and styles only that cell.
                NodeCellStyle?.Invoke(this, new GetCustomNodeCellStyleEventArgs(n, Columns.Count > 0 ? Columns[0] : null, style));
                if (style.Options.UseFont) n.View.NodeFont = style.Font;
                if (style.Options.UseForeColor) n.View.ForeColor = style.ForeColor;
            }
        }
        /// <summary>The tree first shown: its nodes filtered and styled by the handlers its owners hooked since it was filled.</summary>
        protected override void OnLoad(EventArgs e) { base.OnLoad(e); RefreshDataSource(); }
        internal void RaiseCellValueChanged(TreeListNode node, TreeListColumn column, object value) { CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(node, column, value)); }
        internal void RaiseShownEditor() { ShownEditor?.Invoke(this, EventArgs.Empty); }
    }
}

namespace DevExpress.XtraTreeList.Columns
{
    public class TreeListOptionsColumn { public bool AllowEdit { get; set; } = true; public bool ReadOnly { get; set; } }
    public class TreeListColumn
    {
        public string FieldName { get; set; }
        public string Caption { get; set; }
        public bool Visible { get; set; } = true;
        public int VisibleIndex { get; set; }
        public int Width { get; set; } = 100;
        public int AbsoluteIndex { get; internal set; }
        public TreeListOptionsColumn OptionsColumn { get; } = new TreeListOptionsColumn();
        public XtraEditors.Repository.RepositoryItem ColumnEdit { get; set; }
    }
    public class TreeListColumnCollection : List<TreeListColumn>
    {
        private readonly XtraTreeList.TreeList owner;
        public TreeListColumnCollection(XtraTreeList.TreeList owner) { this.owner = owner; }
        public TreeListColumn this[string fieldName] { get { return this.FirstOrDefault(c => c.FieldName == fieldName); } }
        public TreeListColumn AddField(string fieldName) { var c = new TreeListColumn { FieldName = fieldName, Caption = fieldName, AbsoluteIndex = Count }; Add(c); return c; }
    }
}

namespace DevExpress.XtraTreeList.Nodes
{
    /// <summary>A node: one value per column; the first column's value is its shown text.</summary>
    public class TreeListNode
    {
        private readonly Dictionary<object, object> values = new Dictionary<object, object>();
        public TreeListNode(XtraTreeList.TreeList treeList) { TreeList = treeList; View = new TreeNode { Tag = this }; Nodes = new TreeListNodes(treeList, this); }
        public XtraTreeList.TreeList TreeList { get; }
        internal TreeNode View { get; }
        public TreeListNodes Nodes { get; }
        public TreeListNode ParentNode { get; internal set; }
        public object Data { get; set; }
        public object Tag { get; set; }
        public int Id { get; internal set; }
        public int Level { get { return ParentNode == null ? 0 : ParentNode.Level + 1; } }
        public bool HasChildren { get { return Nodes.Count > 0; } }
        public bool Expanded { get { return View.IsExpanded; } set { if (value) View.Expand(); else View.Collapse(); } }
        /// <summary>A hidden node leaves the shown tree; shown again, it returns to its place among its shown siblings.</summary>
        public bool Visible
        {
            get { return visible; }
            set
            {
                if (visible == value) return;
                visible = value;
                if (!value) { View.Remove(); return; }
                TreeListNodes siblings = ParentNode == null ? TreeList.Nodes : ParentNode.Nodes;
                (ParentNode == null ? TreeList.Tree.Nodes : ParentNode.View.Nodes).Insert(siblings.TakeWhile(n => n != this).Count(n => n.Visible), View);
            }
        }
        private bool visible = true;
        public bool Selected { get { return TreeList.FocusedNode == this; } set { if (value) TreeList.FocusedNode = this; } }

        public object GetValue(object column)
        {
            object key = Key(column);
            return values.TryGetValue(key, out object v) ? v : null;
        }
        public void SetValue(object column, object value)
        {
            values[Key(column)] = value;
            if (IsFirst(column)) View.Text = Convert.ToString(value);
            TreeList.RaiseCellValueChanged(this, column as TreeListColumn, value);
        }
        public string GetDisplayText(object column) { return Convert.ToString(GetValue(column)); }
        private object Key(object column) { return column is TreeListColumn c ? c.FieldName ?? c.Caption ?? "" : column is int i && i < TreeList.Columns.Count ? TreeList.Columns[i].FieldName ?? "" : column ?? ""; }
        private bool IsFirst(object column) { return TreeList.Columns.Count == 0 || Equals(Key(column), Key(TreeList.Columns[0])); }
    }

    public class TreeListNodes : IEnumerable<TreeListNode>
    {
        private readonly List<TreeListNode> list = new List<TreeListNode>();
        private readonly XtraTreeList.TreeList tree; private readonly TreeListNode parent;
        public TreeListNodes(XtraTreeList.TreeList tree, TreeListNode parent) { this.tree = tree; this.parent = parent; }
        public int Count { get { return list.Count; } }
        public TreeListNode this[int index] { get { return list[index]; } }
        public TreeListNode FirstNode { get { return list.FirstOrDefault(); } }
        public void Add(TreeListNode node)
        {
            node.ParentNode = parent;
            list.Add(node);
            (parent == null ? tree.Tree.Nodes : parent.View.Nodes).Add(node.View);
        }
        public void Remove(TreeListNode node) { list.Remove(node); node.View.Remove(); }
        public IEnumerable<TreeListNode> AllNodes() { foreach (TreeListNode n in list) { yield return n; foreach (TreeListNode c in n.Nodes.AllNodes()) yield return c; } }
        public IEnumerator<TreeListNode> GetEnumerator() { return list.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return list.GetEnumerator(); }
    }
}

namespace DevExpress.XtraPivotGrid
{
    public enum PivotArea { RowArea, ColumnArea, FilterArea, DataArea }
    public enum PivotGridValueType { Value, Total, GrandTotal, CustomTotal }
    public enum DataFieldUnboundExpressionMode { Default, UseSummaryValues }
    public enum PivotSummaryType { Count, Sum, Min, Max, Average, StdDev, StdDevp, Var, Varp, Custom }

    public class PivotGridField
    {
        public PivotGridField() { }
        public PivotGridField(string fieldName, PivotArea area) { FieldName = fieldName; Area = area; }
        public string Name { get; set; }
        public string FieldName { get; set; }
        public string Caption { get; set; }
        public PivotArea Area { get; set; }
        public int AreaIndex { get; set; }
        public bool Visible { get; set; } = true;
        public PivotSummaryType SummaryType { get; set; } = PivotSummaryType.Sum;
        public string UnboundExpression { get; set; }
        public string ExpressionFieldName { get { return FieldName; } }
        public override string ToString() { return Caption ?? FieldName; }
    }

    public class PivotGridFieldCollection : List<PivotGridField>
    {
        public PivotGridField this[string name] { get { return this.FirstOrDefault(f => f.Name == name || f.FieldName == name); } }
        public PivotGridField Add(string fieldName, PivotArea area) { var f = new PivotGridField(fieldName, area) { Name = "field" + fieldName }; Add(f); return f; }
    }

    public class PivotGridOptionsData { public DataFieldUnboundExpressionMode DataFieldUnboundExpressionMode { get; set; } }

    public class PivotCellEventArgs : EventArgs
    {
        private readonly PivotGridControl pivot;
        public PivotCellEventArgs(PivotGridControl pivot, int rowIndex, int columnIndex, PivotGridValueType rowType, PivotGridValueType columnType, object value)
        {
            this.pivot = pivot; RowIndex = rowIndex; ColumnIndex = columnIndex; RowValueType = rowType; ColumnValueType = columnType; Value = value;
        }
        public int RowIndex { get; }
        public int ColumnIndex { get; }
        public PivotGridValueType RowValueType { get; }
        public PivotGridValueType ColumnValueType { get; }
        public object Value { get; }
        public PivotGridField[] GetRowFields() { return pivot.FieldsInArea(PivotArea.RowArea); }
        public PivotGridField[] GetColumnFields() { return pivot.FieldsInArea(PivotArea.ColumnArea); }
    }
    public delegate void PivotCellEventHandler(object sender, PivotCellEventArgs e);

    public class PivotFieldDisplayTextEventArgs : EventArgs
    {
        public PivotFieldDisplayTextEventArgs(PivotGridField field, object value, string text) { Field = field; Value = value; DisplayText = text; }
        public PivotGridField Field { get; }
        public object Value { get; }
        public string DisplayText { get; set; }
    }
    public delegate void PivotFieldDisplayTextEventHandler(object sender, PivotFieldDisplayTextEventArgs e);

    public class PivotGridCustomSummaryEventArgs : EventArgs
    {
        public PivotGridCustomSummaryEventArgs(PivotGridField dataField, IList rows) { DataField = dataField; Rows = rows; }
        public PivotGridField DataField { get; }
        public IList Rows { get; }
        public object CustomValue { get; set; }
    }
    public delegate void PivotGridCustomSummaryEventHandler(object sender, PivotGridCustomSummaryEventArgs e);

    /// <summary>
    /// Groups its data source by the row-area and column-area fields and shows the data-area
    /// fields' summaries per group in a DataGridView (one row per row group, one column per column
    /// group and data field, plus a grand total column).
    /// </summary>
    public class PivotGridControl : UserControl
    {
        private readonly DataGridView table = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, RowHeadersVisible = false };
        private List<object[]> rowKeys = new List<object[]>();
        private List<object[]> columnKeys = new List<object[]>();
        private object dataSource;

        public PivotGridControl()
        {
            Controls.Add(table);
            table.CellClick += (s, e) =>
            {
                if (e.RowIndex < 0 || e.ColumnIndex < 0) return;
                int col = e.ColumnIndex - FieldsInArea(PivotArea.RowArea).Length;
                if (col < 0) return;
                int dataCount = Math.Max(1, FieldsInArea(PivotArea.DataArea).Length);
                int colGroup = col / dataCount;
                bool grand = colGroup >= columnKeys.Count;
                CellClick?.Invoke(this, new PivotCellEventArgs(this, e.RowIndex, grand ? -1 : colGroup, PivotGridValueType.Value,
                    grand ? PivotGridValueType.GrandTotal : PivotGridValueType.Value, table.Rows[e.RowIndex].Cells[e.ColumnIndex].Value));
            };
            // a row field's header double-clicked moves the field to the column area, as dragging the header there does
            table.MouseDoubleClick += (s, e) =>
            {
                DataGridView.HitTestInfo hit = table.HitTest(e.X, e.Y);
                PivotGridField[] rf = FieldsInArea(PivotArea.RowArea);
                if (hit.Type != DataGridViewHitTestType.ColumnHeader || hit.ColumnIndex < 0 || hit.ColumnIndex >= rf.Length) return;
                rf[hit.ColumnIndex].AreaIndex = FieldsInArea(PivotArea.ColumnArea).Length;
                rf[hit.ColumnIndex].Area = PivotArea.ColumnArea;
                RefreshData();
            };
        }

        public object DataSource { get { return dataSource; } set { dataSource = value; RefreshData(); } }
        public PivotGridFieldCollection Fields { get; } = new PivotGridFieldCollection();
        public PivotGridOptionsData OptionsData { get; } = new PivotGridOptionsData();
        public event PivotCellEventHandler CellClick;
        public event PivotFieldDisplayTextEventHandler FieldValueDisplayText;
        public event PivotGridCustomSummaryEventHandler CustomSummary;

        internal PivotGridField[] FieldsInArea(PivotArea area) { return Fields.Where(f => f.Visible && f.Area == area).OrderBy(f => f.AreaIndex).ToArray(); }

        /// <summary>The value of a row-area or column-area field in the given row or column group.</summary>
        public object GetFieldValue(PivotGridField field, int index)
        {
            int ri = Array.IndexOf(FieldsInArea(PivotArea.RowArea), field);
            if (ri >= 0) return index >= 0 && index < rowKeys.Count ? rowKeys[index][ri] : null;
            int ci = Array.IndexOf(FieldsInArea(PivotArea.ColumnArea), field);
            if (ci >= 0) return index >= 0 && index < columnKeys.Count ? columnKeys[index][ci] : null;
            return null;
        }

        public void RefreshData()
        {
            var rows = (dataSource as IEnumerable)?.Cast<object>().ToList() ?? new List<object>();
            PivotGridField[] rf = FieldsInArea(PivotArea.RowArea), cf = FieldsInArea(PivotArea.ColumnArea), df = FieldsInArea(PivotArea.DataArea);
            var cmp = new KeyComparer();
            rowKeys = rows.Select(r => rf.Select(f => Value(r, f)).ToArray()).Distinct(cmp).ToList();
            columnKeys = rows.Select(r => cf.Select(f => Value(r, f)).ToArray()).Distinct(cmp).ToList();
            if (cf.Length == 0) columnKeys.Clear();
            table.Columns.Clear();
            foreach (PivotGridField f in rf) table.Columns.Add(f.Name ?? f.FieldName, f.ToString());
            foreach (object[] ck in columnKeys) foreach (PivotGridField d in df) table.Columns.Add("", string.Join(" | ", ck.Select(Convert.ToString)) + " " + d);
            foreach (PivotGridField d in df) table.Columns.Add("", "Grand Total " + d);
            foreach (object[] rk in rowKeys)
            {
                var inRow = rows.Where(r => cmp.Equals(rf.Select(f => Value(r, f)).ToArray(), rk)).ToList();
                var cells = new List<object>();
                for (int i = 0; i < rf.Length; i++) cells.Add(DisplayText(rf[i], rk[i]));
                foreach (object[] ck in columnKeys) foreach (PivotGridField d in df) cells.Add(Summary(d, inRow.Where(r => cmp.Equals(cf.Select(f => Value(r, f)).ToArray(), ck)).ToList()));
                foreach (PivotGridField d in df) cells.Add(Summary(d, inRow));
                table.Rows.Add(cells.ToArray());
            }
        }

        private string DisplayText(PivotGridField f, object value)
        {
            var e = new PivotFieldDisplayTextEventArgs(f, value, Convert.ToString(value));
            FieldValueDisplayText?.Invoke(this, e);
            return e.DisplayText;
        }

        private object Summary(PivotGridField d, IList rows)
        {
            if (d.SummaryType == PivotSummaryType.Custom || CustomSummary != null && d.SummaryType == PivotSummaryType.Custom)
            {
                var e = new PivotGridCustomSummaryEventArgs(d, rows);
                CustomSummary?.Invoke(this, e);
                return e.CustomValue;
            }
            var values = rows.Cast<object>().Select(r => Value(r, d)).Where(v => v != null && v != DBNull.Value).ToList();
            if (d.SummaryType == PivotSummaryType.Count) return values.Count;
            var nums = values.Select(v => { try { return Convert.ToDecimal(v); } catch (Exception) { return 0m; } }).ToList();
            // Any summary type other than Count, Min, Max, Average and Custom falls through to a
            // plain sum here. So StdDev, StdDevp, Var and Varp give the sum, unlike the vendor's
            // pivot grid, which computes deviations and variances. Values that cannot be turned
            // into decimals count as 0.
            switch (d.SummaryType)
            {
                case PivotSummaryType.Min: return nums.Count == 0 ? null : nums.Min();
                case PivotSummaryType.Max: return nums.Count == 0 ? null : nums.Max();
                case PivotSummaryType.Average: return nums.Count == 0 ? null : nums.Average();
                default: return nums.Sum();
            }
        }

        private static object Value(object row, PivotGridField f) { return XtraGrid.Views.Base.ColumnView.ReadValue(row, f.FieldName); }

        private class KeyComparer : IEqualityComparer<object[]>
        {
            public bool Equals(object[] a, object[] b) { return a.Length == b.Length && a.Zip(b, (x, y) => object.Equals(x, y)).All(v => v); }
            public int GetHashCode(object[] k) { return k.Aggregate(17, (h, v) => h * 31 + (v?.GetHashCode() ?? 0)); }
        }
    }
}

namespace DevExpress.XtraScheduler
{
    public enum SchedulerViewType { Day, Week, Month, Timeline, WorkWeek, Gantt, FullWeek, Agenda, Year }
    public enum UsedAppointmentType { None, Recurring, NonRecurring, All, Custom }

    public class TimeOfDayInterval
    {
        public TimeOfDayInterval(TimeSpan start, TimeSpan end) { Start = start; End = end; }
        public TimeSpan Start { get; set; }
        public TimeSpan End { get; set; }
    }

    public partial class Appointment
    {
        public object Id { get; set; }
        public string Subject { get; set; }
        public string Description { get; set; }
        public DateTime Start { get; set; }
        public DateTime End { get; set; }
        public object ResourceId { get; set; }
        public object Tag { get; set; }
    }

    public class SchedulerViewBase { public TimeOfDayInterval VisibleTime { get; set; } = new TimeOfDayInterval(TimeSpan.Zero, TimeSpan.FromDays(1)); }
    public class DayView : SchedulerViewBase { }
    public class WorkWeekView : DayView { }
    public class WeekView : SchedulerViewBase { }
    public class MonthView : SchedulerViewBase { }
    public class SchedulerViews
    {
        public DayView DayView { get; } = new DayView();
        public WorkWeekView WorkWeekView { get; } = new WorkWeekView();
        public WeekView WeekView { get; } = new WeekView();
        public MonthView MonthView { get; } = new MonthView();
    }

    public class PersistentObjectCancelEventArgs : CancelEventArgs
    {
        public PersistentObjectCancelEventArgs(object obj) { Object = obj; }
        public object Object { get; }
    }
    public delegate void PersistentObjectCancelEventHandler(object sender, PersistentObjectCancelEventArgs e);
    public class SchedulerOptionsCustomization { public UsedAppointmentType AllowAppointmentDragBetweenResources { get; set; } = UsedAppointmentType.All; }

    /// <summary>The appointments; adding one first asks the AppointmentInserting handlers.</summary>
    public class SchedulerStorageBase : Component
    {
        public List<Appointment> Appointments { get; } = new List<Appointment>();
        public object ResourcesDataSource { get; set; }
        public event PersistentObjectCancelEventHandler AppointmentInserting;
        public bool AddAppointment(Appointment a)
        {
            var e = new PersistentObjectCancelEventArgs(a);
            AppointmentInserting?.Invoke(this, e);
            if (e.Cancel) return false;
            Appointments.Add(a);
            return true;
        }
    }
    public class SchedulerStorage : SchedulerStorageBase { }

    public class AppointmentViewInfo
    {
        public Appointment Appointment { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public string DisplayText { get; set; }
    }

    public class AppointmentViewInfoCustomizingEventArgs : EventArgs
    {
        public AppointmentViewInfoCustomizingEventArgs(AppointmentViewInfo info) { ViewInfo = info; }
        public AppointmentViewInfo ViewInfo { get; }
    }
    public delegate void AppointmentViewInfoCustomizingEventHandler(object sender, AppointmentViewInfoCustomizingEventArgs e);

    /// <summary>Lists the storage's appointments of the visible period, ordered by start.</summary>
    public class SchedulerControl : UserControl
    {
        private readonly ListView list = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true };
        public SchedulerControl()
        {
            list.Columns.Add("Start", 130); list.Columns.Add("End", 130); list.Columns.Add("Subject", 300);
            Controls.Add(list);
            list.SelectedIndexChanged += (s, e) => SelectionChanged?.Invoke(this, e);
            list.DoubleClick += (s, e) => OnDoubleClick(e);
        }
        /// <summary>The appointments picked in the calendar.</summary>
        public List<Appointment> SelectedAppointments { get { return list.SelectedItems.Cast<ListViewItem>().Select(i => (Appointment)i.Tag).ToList(); } }
        public event EventHandler SelectionChanged;
        public SchedulerViews Views { get; } = new SchedulerViews();
        public SchedulerOptionsCustomization OptionsCustomization { get; } = new SchedulerOptionsCustomization();
        public SchedulerStorageBase Storage { get; set; } = new SchedulerStorage();
        public SchedulerViewType ActiveViewType { get; set; } = SchedulerViewType.Day;
        public DateTime Start { get; set; } = DateTime.Today;
        public event AppointmentViewInfoCustomizingEventHandler AppointmentViewInfoCustomizing;

        public void RefreshData()
        {
            list.Items.Clear();
            // Every appointment in the storage is listed, with no regard to Start, ActiveViewType
            // or the views' VisibleTime. The list changes only when RefreshData is called. The
            // vendor's scheduler shows only the appointments in its visible interval.
            foreach (Appointment a in Storage.Appointments.OrderBy(a => a.Start))
            {
                var info = new AppointmentViewInfo { Appointment = a, DisplayText = a.Subject };
                AppointmentViewInfoCustomizing?.Invoke(this, new AppointmentViewInfoCustomizingEventArgs(info));
                var item = new ListViewItem(new[] { a.Start.ToString("g"), a.End.ToString("g"), info.DisplayText }) { Tag = a };
                if (info.Appearance.Options.UseBackColor) item.BackColor = info.Appearance.BackColor;
                list.Items.Add(item);
            }
        }
    }
}

namespace DevExpress.XtraSplashScreen
{
    /// <summary>A splash form; commands sent to it go to ProcessCommand.</summary>
    public class SplashScreen : XtraEditors.XtraForm
    {
        public SplashScreen() { FormBorderStyle = FormBorderStyle.None; StartPosition = FormStartPosition.CenterScreen; ShowInTaskbar = false; }
        public virtual void ProcessCommand(Enum cmd, object arg) { }
    }

    /// <summary>Shows one splash or wait form at a time and passes it captions and descriptions.</summary>
    public class SplashScreenManager
    {
        private static Form form;
        public static SplashScreenManager Default { get; private set; }

        /// <summary>
        /// useFadeIn and useFadeOut are ignored. The form is shown on the calling thread, with
        /// Application.DoEvents letting it paint. The vendor's SplashScreenManager runs the splash
        /// form on its own thread.
        /// </summary>
        public static void ShowForm(Form parentForm, Type formType, bool useFadeIn, bool useFadeOut, bool throwExceptionIfAlreadyOpened)
        {
            if (form != null) { if (throwExceptionIfAlreadyOpened) throw new InvalidOperationException("The splash form is already open."); return; }
            form = (Form)Activator.CreateInstance(formType);
            Default = new SplashScreenManager();
            if (parentForm != null) form.Show(parentForm); else form.Show();
            Application.DoEvents();
        }
        public static void ShowForm(Type formType) { ShowForm(null, formType, true, true, false); }

        public static void CloseForm(bool throwExceptionIfAlreadyClosed)
        {
            if (form == null) { if (throwExceptionIfAlreadyClosed) throw new InvalidOperationException("The splash form is not open."); return; }
            form.Close(); form.Dispose(); form = null; Default = null;
        }
        public static void CloseForm() { CloseForm(false); }

        public void SetWaitFormCaption(string caption) { (form as XtraWaitForm.WaitForm)?.SetCaption(caption); Application.DoEvents(); }
        public void SetWaitFormDescription(string description) { (form as XtraWaitForm.WaitForm)?.SetDescription(description); Application.DoEvents(); }
        public void SendCommand(Enum cmd, object arg) { (form as SplashScreen)?.ProcessCommand(cmd, arg); (form as XtraWaitForm.WaitForm)?.ProcessCommand(cmd, arg); }
    }
}

namespace DevExpress.XtraWaitForm
{
    /// <summary>A small form with a caption and a description under a moving progress bar.</summary>
    public class WaitForm : XtraEditors.XtraForm
    {
        private readonly Label caption = new Label { Dock = DockStyle.Top, Height = 24, Font = new Font(Control.DefaultFont, FontStyle.Bold), Text = "Please wait" };
        private readonly Label description = new Label { Dock = DockStyle.Top, Height = 36, Text = "Loading ..." };
        public WaitForm()
        {
            FormBorderStyle = FormBorderStyle.FixedSingle; ControlBox = false; StartPosition = FormStartPosition.CenterScreen;
            ShowInTaskbar = false; TopMost = true; ClientSize = new Size(360, 90);
            Controls.Add(new ProgressBar { Dock = DockStyle.Top, Style = ProgressBarStyle.Marquee, Height = 18 });
            Controls.Add(description);
            Controls.Add(caption);
        }
        public virtual void SetCaption(string text) { caption.Text = text; }
        public virtual void SetDescription(string text) { description.Text = text; }
        public virtual void ProcessCommand(Enum cmd, object arg) { }
    }
}

namespace DevExpress.XtraTab
{
    /// <summary>A tab page; PageVisible shows or hides its tab.</summary>
    public class XtraTabPage : Panel
    {
        private bool pageVisible = true;
        internal XtraTabControl Owner { get; set; }
        internal readonly TabPage Page = new TabPage();
        public XtraTabPage() { Dock = DockStyle.Fill; Page.Controls.Add(this); }
        public override string Text { get { return Page.Text; } set { Page.Text = value; } }
        public bool PageVisible { get { return pageVisible; } set { pageVisible = value; Owner?.Layout(); } }
        public bool PageEnabled { get { return Page.Enabled; } set { Page.Enabled = value; } }
    }

    public class XtraTabPageCollection : List<XtraTabPage>
    {
        private readonly XtraTabControl owner;
        public XtraTabPageCollection(XtraTabControl owner) { this.owner = owner; }
        public new void Add(XtraTabPage page) { page.Owner = owner; base.Add(page); owner.Layout(); }
        public void AddRange(XtraTabPage[] pages) { foreach (XtraTabPage p in pages) Add(p); }
    }

    public class XtraTabControl : UserControl
    {
        private readonly TabControl tabs = new TabControl { Dock = DockStyle.Fill };
        public XtraTabControl() { TabPages = new XtraTabPageCollection(this); Controls.Add(tabs); }
        public XtraTabPageCollection TabPages { get; }
        public XtraTabPage SelectedTabPage
        {
            get { return TabPages.FirstOrDefault(p => p.Page == tabs.SelectedTab); }
            set { if (value != null && value.PageVisible) tabs.SelectedTab = value.Page; }
        }
        internal new void Layout()
        {
            tabs.TabPages.Clear();
            foreach (XtraTabPage p in TabPages) if (p.PageVisible) tabs.TabPages.Add(p.Page);
        }
    }
}

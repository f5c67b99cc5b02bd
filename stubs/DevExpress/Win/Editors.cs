// Stand-in for the vendor application framework's Windows editors (DevExpress.ExpressApp.Win.Editors,
// .Win.Layout, .Win.Core.ModelEditor): property editors that put a Windows control on a property of
// the current object, and the grid list editor that shows a list view's objects in a GridControl.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.Editors;
using DevExpress.ExpressApp.Model;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.ExpressApp.Win.Editors
{
    /// <summary>
    /// A property editor whose control shows the value in its ControlBindingProperty: reading puts
    /// the member's value into the control; a change in the control is written to the member and
    /// raises ControlValueChanged.
    /// </summary>
    public class WinPropertyEditor : PropertyEditor
    {
        private bool reading;
        public WinPropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { }
        public string ControlBindingProperty { get; set; } = "Text";
        public new Control Control { get { return (Control)base.Control; } }

        protected override object CreateControlCore() { return new TextBox(); }

        protected override void OnControlCreated()
        {
            if (Control != null)
            {
                Control.TextChanged += (s, e) => { if (ControlBindingProperty == "Text") ControlChanged(); };
                if (ControlBindingProperty == "RtfText" || ControlBindingProperty == "FilterString") WatchInnerText(Control);
                Control.Enabled = AllowEdit;
            }
            base.OnControlCreated();
        }

        /// <summary>A rich text editor bound by its RtfText (a filter editor by its FilterString) changes its value as the text of the controls it is made of changes.</summary>
        private void WatchInnerText(Control c)
        {
            foreach (Control child in c.Controls) { child.TextChanged += (s, e) => ControlChanged(); WatchInnerText(child); }
        }

        /// <summary>Called when the control's value changes: writes it to the member and tells the handlers.</summary>
        protected void ControlChanged()
        {
            if (reading) return;
            WriteValue();
            OnControlValueChanged();
        }

        /// <summary>Writes the shown value converted to the member's type; text that does not parse is not written.</summary>
        public override void WriteValue() { WinViews.WriteValue(this); }

        protected override void OnAllowEditChanged() { if (Control != null) Control.Enabled = AllowEdit; }

        private System.Reflection.PropertyInfo BindingProperty { get { return Control?.GetType().GetProperty(ControlBindingProperty); } }
        protected override object GetControlValueCore() { return BindingProperty?.GetValue(Control, null); }

        protected override void ReadValueCore()
        {
            var p = BindingProperty;
            if (p == null || !p.CanWrite) return;
            object value = PropertyValue;
            if (value != null && !p.PropertyType.IsInstanceOfType(value) && p.PropertyType == typeof(string)) value = System.ComponentModel.TypeDescriptor.GetConverter(value).ConvertToString(value);
            if (value != null && !p.PropertyType.IsInstanceOfType(value)) return;
            reading = true;
            try { p.SetValue(Control, value, null); } finally { reading = false; }
        }
    }

    /// <summary>A property editor with one of the XtraEditors, set up from a repository item.</summary>
    public class DXPropertyEditor : WinPropertyEditor
    {
        private bool reading;
        public DXPropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { ControlBindingProperty = "EditValue"; }
        public new BaseEdit Control { get { return base.Control as BaseEdit; } }
        protected override object CreateControlCore() { return new TextEdit(); }
        protected virtual RepositoryItem CreateRepositoryItem() { return new RepositoryItemTextEdit(); }
        protected virtual void SetupRepositoryItem(RepositoryItem item) { item.ReadOnly = !AllowEdit; if (!string.IsNullOrEmpty(EditMask)) item.Mask.EditMask = EditMask; }
        protected override void OnControlCreated()
        {
            if (Control != null)
            {
                SetupRepositoryItem(Control.Properties);
                Control.EditValueChanged += (s, e) => { if (!reading) ControlChanged(); };
            }
            base.OnControlCreated();
        }
        protected override void ReadValueCore()
        {
            if (Control == null) { base.ReadValueCore(); return; }
            reading = true;
            try { Control.EditValue = PropertyValue; } finally { reading = false; }
        }
        protected override object GetControlValueCore() { return Control != null ? Control.EditValue : base.GetControlValueCore(); }
    }

    public class StringEdit : TextEdit { }
    public class LargeStringEdit : MemoEdit { }
    public class RepositoryItemStringEdit : RepositoryItemTextEdit { }
    public class RepositoryItemLargeStringEdit : RepositoryItemMemoEdit { }
    public class RepositoryItemDoubleEdit : RepositoryItemSpinEdit { }
    public class RepositoryItemIntegerEdit : RepositoryItemSpinEdit { }
    public class RepositoryItemDecimalEdit : RepositoryItemSpinEdit { }

    public class RepositoryItemDateTimeEdit : RepositoryItemDateEdit
    {
        public DevExpress.Utils.DefaultBoolean VistaDisplayMode { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public DevExpress.Utils.DefaultBoolean VistaEditTime { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public string EditMask { get { return Mask.EditMask; } set { Mask.EditMask = value; } }
    }

    public class StringPropertyEditor : DXPropertyEditor
    {
        public StringPropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { }
        public new TextEdit Control { get { return base.Control as TextEdit; } }
        protected override object CreateControlCore()
        {
            RepositoryItem item = CreateRepositoryItem();
            BaseEdit edit = item is RepositoryItemMemoEdit ? new LargeStringEdit() : new StringEdit();
            return edit;
        }
        protected override RepositoryItem CreateRepositoryItem() { return new RepositoryItemStringEdit(); }
    }

    public class DatePropertyEditor : DXPropertyEditor
    {
        public DatePropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { }
        protected override object CreateControlCore() { return new DateTimeEdit(); }
        protected override RepositoryItem CreateRepositoryItem() { return new RepositoryItemDateTimeEdit(); }
        protected override void OnControlCreated()
        {
            // The date editor's settings come from a date repository item, whatever the control made;
            // the time of day is kept where the item edits it.
            var item = Control?.Properties as RepositoryItemDateTimeEdit ?? CreateRepositoryItem() as RepositoryItemDateTimeEdit;
            if (Control != null && item != Control.Properties) SetupRepositoryItem(item);
            base.OnControlCreated();
            // a mask that shows a time of day (custom "dd.MM.yyyy HH:mm" or standard "G") keeps it
            string mask = item?.EditMask;
            if (Control is DateEdit edit && item != null) edit.EditTime = item.VistaEditTime == DevExpress.Utils.DefaultBoolean.True || (!string.IsNullOrEmpty(mask) && new DateTime(1, 1, 1, 13, 30, 0).ToString(mask) != DateTime.MinValue.ToString(mask));
        }
        private class DateTimeEdit : DateEdit { protected override RepositoryItem CreateProperties() { return new RepositoryItemDateTimeEdit(); } }
    }

    public class DoublePropertyEditor : DXPropertyEditor
    {
        public DoublePropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { }
        public new SpinEdit Control { get { return base.Control as SpinEdit; } }
        protected override object CreateControlCore() { return new SpinEdit(); }
        protected override RepositoryItem CreateRepositoryItem() { return new RepositoryItemDoubleEdit(); }
    }

    public class IntegerPropertyEditor : DoublePropertyEditor
    {
        public IntegerPropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { }
    }

    public class DecimalPropertyEditor : DoublePropertyEditor
    {
        public DecimalPropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { }
    }

    public class BooleanPropertyEditor : DXPropertyEditor
    {
        public BooleanPropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { }
        protected override object CreateControlCore() { return new CheckEdit(); }
    }

    /// <summary>The popup of a lookup: the list view it picks from.</summary>
    public class LookupEditPopupForm
    {
        public ListView ListView { get; set; }
    }

    /// <summary>A drop-down that picks an object of the lookup's list view (a blank entry first); shows each object's default property.</summary>
    public class LookupEdit : PopupBaseEdit
    {
        private bool showing, listed;
        /// <summary>The frame of the lookup's list view, with its controllers.</summary>
        public Frame Frame { get; set; }
        public LookupEditPopupForm PopupForm { get; } = new LookupEditPopupForm();
        public new RepositoryItemLookupEdit Properties { get { return (RepositoryItemLookupEdit)base.Properties; } }
        protected override RepositoryItem CreateProperties() { return new RepositoryItemLookupEdit(); }
        protected override void ShowValue(object value)
        {
            showing = true;
            try
            {
                if (listed && (value == null || Combo.Items.Contains(value))) Combo.SelectedItem = value ?? DBNull.Value;
                else { listed = false; Combo.Items.Clear(); if (value != null) { Combo.Items.Add(value); Combo.SelectedIndex = 0; } }
            }
            finally { showing = false; }
        }
        /// <summary>Where the objects come from (the property editor's filtered list), else the popup list view.</summary>
        internal Func<IList> ListSource { get; set; }

        /// <summary>Fills the drop-down with the lookup's objects (and the current one); the items stay when they are the same, so an open list stays open.</summary>
        public void FillList()
        {
            object current = EditValue;
            var items = new List<object> { DBNull.Value };
            IList list = ListSource?.Invoke() ?? PopupForm.ListView?.CollectionSource?.List;
            if (list != null) items.AddRange(list.Cast<object>());
            if (current != null && !items.Contains(current)) items.Add(current);
            if (NewAction != null) items.Add(NewAction);
            showing = true;
            try
            {
                if (!items.SequenceEqual(Combo.Items.Cast<object>())) { Combo.Items.Clear(); Combo.Items.AddRange(items.ToArray()); }
                listed = true;
                Combo.SelectedItem = current ?? DBNull.Value;
            }
            finally { showing = false; }
        }
        public LookupEdit()
        {
            Combo.DropDownStyle = ComboBoxStyle.DropDownList;
            Combo.FormattingEnabled = true;
            Combo.Format += (s, e) => e.Value = e.ListItem is ActionBase a ? a.Caption : DevExpress.ExpressApp.Win.WinViews.DisplayText(e.ListItem);
            Popup += (s, e) => FillList();
            Combo.Enter += (s, e) => FillList(); // the arrow keys pick from the list without opening it
            // a choice by mouse or keyboard; the blank entry stands for no object
            Combo.SelectedIndexChanged += (s, e) => { if (!showing && Combo.SelectedItem is SingleChoiceAction a) New(a); else if (!showing && Combo.SelectedIndex >= 0) EditValue = Combo.SelectedItem is DBNull ? null : Combo.SelectedItem; };
        }

        /// <summary>The lookup frame's New where it is active, offered below the list.</summary>
        private SingleChoiceAction NewAction { get { var a = Frame?.GetController<ExpressApp.SystemModule.NewObjectViewController>()?.NewObjectAction; return a != null && a.Fits(Frame.View) && a.Enabled ? a : null; } }

        /// <summary>New: the object made in an object space of its own is shown in its detail view; once that is saved, the object is the value.</summary>
        private void New(SingleChoiceAction action)
        {
            bool chosen = IsPopupOpen; // picked in the open list, not reached by the wheel or the arrow keys
            FillList(); // the value is shown again
            if (!chosen) return;
            var controller = (ExpressApp.SystemModule.NewObjectViewController)action.Controller;
            EventHandler<ExpressApp.SystemModule.ObjectCreatedEventArgs> created = (s, e) => e.ObjectSpace.Committed += (s2, e2) => EditValue = PopupForm.ListView.ObjectSpace.GetObject(e.CreatedObject);
            EventHandler<ActionBaseEventArgs> show = (s, e) => Frame.Application.ShowViewStrategy.ShowView(e.ShowViewParameters, new ShowViewSource(null, action));
            controller.ObjectCreated += created; action.Executed += show;
            try { WinActions.Run(action, this); }
            finally { controller.ObjectCreated -= created; action.Executed -= show; }
        }
    }

    public class RepositoryItemLookupEdit : RepositoryItemPopupBase
    {
        /// <summary>In a list view's grid: the lookup editor of the column's reference member, whose control edits the focused row's cell.</summary>
        internal LookupPropertyEditor CellEditor { get; set; }
        public override BaseEdit CreateEditor() { CellEditor?.CreateControl(); return CellEditor?.Control; }
    }

    /// <summary>Edits a criteria property as text in a filter editor.</summary>
    public class CriteriaPropertyEditor : WinPropertyEditor
    {
        public CriteriaPropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { ControlBindingProperty = "FilterString"; }
        public new XtraFilterEditor.FilterEditorControl Control { get { return base.Control as XtraFilterEditor.FilterEditorControl; } }
        protected override object CreateControlCore() { return new XtraFilterEditor.FilterEditorControl(); }
    }

    public class LookupPropertyEditor : DXPropertyEditor
    {
        public LookupPropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { }
        public new LookupEdit Control { get { return base.Control as LookupEdit; } }
        protected override object CreateControlCore() { return new LookupEdit { ListSource = LookupObjects }; }

        /// <summary>
        /// The objects the lookup offers: those of its lookup list view (shown on the control's Frame with
        /// its controllers, made on first use), narrowed by the member's DataSourceCriteria ('@This.X' is
        /// the edited object's X) or taken from its DataSourceProperty (when that is empty, as its
        /// DataSourcePropertyIsNullMode says).
        /// </summary>
        public IList LookupObjects()
        {
            Type type = MemberType;
            if (View?.ObjectSpace == null || type == null) return null;
            XafApplication app = View.Application;
            LookupEdit edit = Control;
            if (edit != null && edit.Frame == null)
            {
                edit.Frame = new Frame(app, TemplateContext.LookupWindow, app?.CreateControllers(typeof(ViewController)).ToArray() ?? new Controller[0]);
                string id = XafApplication.GetLookupListViewId(type);
                ListView lv = app == null ? null : app.FindModelView(id) != null ? app.CreateListView(View.ObjectSpace, id, false) : app.CreateListView(View.ObjectSpace, type, false);
                if (lv != null) { edit.Frame.SetView(lv); edit.PopupForm.ListView = lv; }
            }
            CollectionSourceBase source = edit?.PopupForm.ListView?.CollectionSource ?? new CollectionSource(View.ObjectSpace, type);
            source.Reload(); // objects saved since the last opening are listed too
            var criteria = MemberInfo.FindAttribute<DevExpress.Persistent.Base.DataSourceCriteriaAttribute>();
            if (criteria != null) source.Criteria["DataSourceCriteria"] = ThisCriteria(criteria.DataSourceCriteria);
            var property = MemberInfo.FindAttribute<DevExpress.Persistent.Base.DataSourcePropertyAttribute>();
            if (property == null || string.IsNullOrEmpty(property.DataSourceProperty)) return source.List;
            // the list property may be private to the class
            var listProperty = CurrentObject?.GetType().GetProperty(property.DataSourceProperty, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic);
            if ((listProperty != null ? listProperty.GetValue(CurrentObject, null) : XtraGrid.Views.Base.ColumnView.ReadValue(CurrentObject, property.DataSourceProperty)) is IEnumerable objects)
            {
                var total = source.GetTotalCriteria();
                return objects.Cast<object>().Where(o => ReferenceEquals(total, null) || total.Fit(o)).ToList();
            }
            switch (property.DataSourcePropertyIsNullMode)
            {
                case DevExpress.Persistent.Base.DataSourcePropertyIsNullMode.SelectAll: return source.List;
                case DevExpress.Persistent.Base.DataSourcePropertyIsNullMode.CustomCriteria:
                    source.Criteria["DataSourcePropertyIsNullCriteria"] = ThisCriteria(property.DataSourcePropertyIsNullCriteria);
                    return source.List;
                default: return new List<object>();
            }
        }

        /// <summary>The criteria with each '@This.X' a parameter holding the edited object's X.</summary>
        private Data.Filtering.CriteriaOperator ThisCriteria(string text)
        {
            var values = new List<object>();
            text = System.Text.RegularExpressions.Regex.Replace(text ?? "", @"'?@This\.([\w\.]+)'?", m => { values.Add(XtraGrid.Views.Base.ColumnView.ReadValue(CurrentObject, m.Groups[1].Value)); return "?"; });
            return Data.Filtering.CriteriaOperator.Parse(text, values.ToArray());
        }
        protected override RepositoryItem CreateRepositoryItem() { return new RepositoryItemLookupEdit(); }
        public override void Dispose() { Control?.Frame?.Dispose(); Control?.PopupForm.ListView?.Dispose(); base.Dispose(); }
    }

    /// <summary>A grid column of the grid list editor, by property.</summary>
    public class XafGridColumnWrapper : ColumnWrapper
    {
        public XafGridColumnWrapper(GridColumn column) { Column = column; }
        public GridColumn Column { get; }
        public override string PropertyName { get { return Column.FieldName; } }
        public override string Caption { get { return Column.Caption; } set { Column.Caption = value; } }
        public override int Width { get { return Column.Width; } set { Column.Width = value; } }
        public override bool Visible { get { return Column.Visible; } }
        public override int VisibleIndex { get { return Column.VisibleIndex; } set { Column.VisibleIndex = value; } }
        public override int SortIndex { get { return Column.SortIndex; } set { Column.SortIndex = value; } }
        public override Data.ColumnSortOrder SortOrder { get { return Column.SortOrder; } set { Column.SortOrder = value; } }
    }

    public class ColumnCreatedEventArgs : EventArgs
    {
        public ColumnCreatedEventArgs(GridColumn column, IModelColumn columnInfo) { Column = column; ColumnInfo = columnInfo; }
        public GridColumn Column { get; }
        public IModelColumn ColumnInfo { get; }
    }

    /// <summary>The grid view of a list view: knows its editor's object space and selected objects.</summary>
    public class XafGridView : GridView
    {
        public XafGridView() { }
        public XafGridView(GridListEditor editor) { Editor = editor; }
        public GridListEditor Editor { get; }
        public IObjectSpace ObjectSpace { get { return Editor?.ObjectSpace; } }
        public IList SelectedObjects { get { return GetSelectedRows().Select(GetRow).Where(o => o != null).ToList(); } }
    }

    /// <summary>A Windows list editor with columns; tells when it creates a grid column.</summary>
    public abstract class WinColumnsListEditor : ColumnsListEditor
    {
        protected WinColumnsListEditor(IModelListView model) : base(model) { }
        public event EventHandler<ColumnCreatedEventArgs> ColumnCreated;
        protected void OnColumnCreated(GridColumn column, IModelColumn model) { ColumnCreated?.Invoke(this, new ColumnCreatedEventArgs(column, model)); }
    }

    /// <summary>Shows a list view's objects in a GridControl with a column per model column.</summary>
    public class GridListEditor : WinColumnsListEditor
    {
        private readonly List<ColumnWrapper> columns = new List<ColumnWrapper>();
        public GridListEditor(IModelListView model) : base(model) { }
        public GridControl Grid { get; private set; }
        public XafGridView GridView { get; private set; }
        public IObjectSpace ObjectSpace { get; set; }
        public override IList<ColumnWrapper> Columns { get { return columns; } }

        protected override object CreateControlsCore()
        {
            Grid = new GridControl { Dock = DockStyle.Fill, AllowDrop = true }; // files and rows dropped on a list reach its controllers' handlers
            GridView = new XafGridView(this);
            Grid.MainView = GridView;
            GridView.OptionsBehavior.Editable = AllowEdit;
            GridView.OptionsView.ShowAutoFilterRow = Model?.ShowAutoFilterRow == true;
            GridView.OptionsBehavior.AutoPopulateColumns = Model?.Columns == null;
            if (Model?.Columns != null)
                foreach (IModelColumn mc in Model.Columns) AddColumn(mc);
            GridView.SelectionChanged += (s, e) => OnSelectionChanged();
            GridView.FocusedRowChanged += (s, e) => OnFocusedObjectChanged();
            return Grid;
        }

        /// <summary>Adds a grid column for a model column and tells the handlers of ColumnCreated.</summary>
        public ColumnWrapper AddColumn(IModelColumn mc)
        {
            var col = new GridColumn { FieldName = mc.PropertyName, Name = mc.Id, Caption = mc.Caption, Visible = true };
            if (mc.Width > 0) col.Width = mc.Width;
            GridView.Columns.Add(col);
            // a reference's cell picks its object in the member's lookup, as a detail view's editor does
            if (AllowEdit && ListView != null && typeof(DevExpress.Xpo.PersistentBase).IsAssignableFrom(ListView.ObjectTypeInfo.FindMember(mc.PropertyName ?? "")?.MemberType ?? typeof(object)))
            {
                var lookup = new WinLookupPropertyEditor(ListView.ObjectTypeInfo.Type, mc) { View = ListView };
                col.ColumnEdit = new RepositoryItemLookupEdit { CellEditor = lookup };
                GridView.ShowingEditor += (s, e) => lookup.CurrentObject = GridView.GetFocusedRow();
                ListView.Disposing += (s, e) => lookup.Dispose();
            }
            var wrapper = new XafGridColumnWrapper(col);
            columns.Add(wrapper);
            OnColumnCreated(col, mc);
            return wrapper;
        }

        protected override void AssignDataSourceToControl(object dataSource) { Grid.DataSource = dataSource; }
        public override object FocusedObject { get { return GridView?.GetFocusedRow(); } set { if (GridView != null && List != null) GridView.FocusedRowHandle = GridView.GetRowHandle(List.IndexOf(value)); } }
        public override IList GetSelectedObjects() { return GridView == null ? new object[0] : GridView.SelectedObjects; }
    }
}

namespace DevExpress.ExpressApp.Win.Layout
{
    /// <summary>The list-and-detail split of a list view.</summary>
    public class SplitContainer : SplitContainerControl { }
}

namespace DevExpress.ExpressApp.Win.Core.ModelEditor
{
    public class FieldPickerProperties : RepositoryItemPopupBase
    {
        public Type ClassType { get; set; }
    }

    /// <summary>Picks a property name of its ClassType.</summary>
    public class FieldPicker : PopupBaseEdit
    {
        public FieldPicker() { Popup += (s, e) => Fill(); }
        public new FieldPickerProperties Properties { get { return (FieldPickerProperties)base.Properties; } }
        protected override RepositoryItem CreateProperties() { return new FieldPickerProperties(); }
        private void Fill()
        {
            Combo.Items.Clear();
            if (Properties.ClassType != null)
                foreach (var p in Properties.ClassType.GetProperties().OrderBy(p => p.Name)) Combo.Items.Add(p.Name);
        }
    }

    public class CriteriaModelEditorControl { }
}

namespace DevExpress.ExpressApp.TreeListEditors.Win
{
    using DevExpress.ExpressApp.Win.Controls;
    using DevExpress.XtraTreeList;
    using DevExpress.XtraTreeList.Columns;
    using DevExpress.XtraTreeList.Nodes;

    public class TreeListColumnWrapper : ColumnWrapper
    {
        public TreeListColumnWrapper(TreeListColumn column) { Column = column; }
        public TreeListColumn Column { get; }
        public override string PropertyName { get { return Column.FieldName; } }
        public override string Caption { get { return Column.Caption; } set { Column.Caption = value; } }
        public override int Width { get { return Column.Width; } set { Column.Width = value; } }
        public override bool Visible { get { return Column.Visible; } }
        public override int VisibleIndex { get { return Column.VisibleIndex; } set { Column.VisibleIndex = value; } }
        public override int SortIndex { get; set; } = -1;
        public override Data.ColumnSortOrder SortOrder { get; set; }
    }

    /// <summary>Shows a list view's tree objects (children under their parent) in a TreeList.</summary>
    public class TreeListEditor : ColumnsListEditor
    {
        private readonly List<ColumnWrapper> columns = new List<ColumnWrapper>();
        public TreeListEditor(IModelListView model) : base(model) { }
        public TreeList TreeList { get; private set; }
        public override IList<ColumnWrapper> Columns { get { return columns; } }

        protected override object CreateControlsCore()
        {
            TreeList = new TreeList { Dock = DockStyle.Fill };
            if (Model?.Columns != null)
                foreach (IModelColumn mc in Model.Columns) { var c = TreeList.Columns.AddField(mc.PropertyName); c.Caption = mc.Caption; columns.Add(new TreeListColumnWrapper(c)); }
            TreeList.FocusedNodeChanged += (s, e) => { OnFocusedObjectChanged(); OnSelectionChanged(); };
            return TreeList;
        }

        /// <summary>Builds the nodes: the objects without a parent in the list are roots.</summary>
        protected override void AssignDataSourceToControl(object dataSource)
        {
            TreeList.Nodes.AllNodes().ToList().ForEach(n => TreeList.Nodes.Remove(n));
            var objects = (dataSource as IEnumerable)?.Cast<object>().ToList() ?? new List<object>();
            var nodes = new Dictionary<object, ObjectTreeListNode>();
            foreach (object o in objects) nodes[o] = new ObjectTreeListNode(TreeList, o);
            foreach (object o in objects)
            {
                object parent = o.GetType().GetProperty("Parent")?.GetValue(o, null);
                if (parent != null && nodes.TryGetValue(parent, out ObjectTreeListNode p)) p.Nodes.Add(nodes[o]); else TreeList.Nodes.Add(nodes[o]);
                foreach (TreeListColumn c in TreeList.Columns) nodes[o].SetValue(c, XtraGrid.Views.Base.ColumnView.ReadValue(o, c.FieldName));
                if (TreeList.Columns.Count == 0) nodes[o].SetValue(0, o.ToString());
                // a tree node object is shown by its name, not by its first column (often the parent reference)
                if (o is DevExpress.Persistent.Base.General.ITreeNode tn) nodes[o].View.Text = tn.Name;
            }
            TreeList.RefreshDataSource();
        }

        public override object FocusedObject { get { return (TreeList?.FocusedNode as ObjectTreeListNode)?.Object; } set { } }
        public override IList GetSelectedObjects() { object o = FocusedObject; return o == null ? new object[0] : new[] { o }; }
    }
}

namespace DevExpress.ExpressApp.PivotGrid.Win
{
    using DevExpress.XtraPivotGrid;

    /// <summary>Shows a list view's objects in a PivotGridControl with a row field per model column.</summary>
    public class PivotGridListEditor : ListEditor
    {
        public PivotGridListEditor(IModelListView model) : base(model) { }
        public PivotGridControl PivotGridControl { get; private set; }
        protected override object CreateControlsCore()
        {
            PivotGridControl = new PivotGridControl { Dock = DockStyle.Fill };
            if (Model?.Columns != null)
                foreach (IModelColumn mc in Model.Columns)
                {
                    // an amount (a fractional number) is summed in the data area, the other values group the rows; a reference to an object is no value to group by
                    Type t = mc.ModelMember?.Type;
                    PivotArea area = t == typeof(double) || t == typeof(decimal) || t == typeof(float) ? PivotArea.DataArea : PivotArea.RowArea;
                    bool reference = t != null && typeof(DevExpress.Xpo.PersistentBase).IsAssignableFrom(t);
                    PivotGridControl.Fields.Add(new PivotGridField(mc.PropertyName, area) { Name = "Field_" + mc.PropertyName, Caption = mc.Caption, Visible = !reference });
                }
            return PivotGridControl;
        }
        protected override void AssignDataSourceToControl(object dataSource) { PivotGridControl.DataSource = dataSource; }
    }
}

namespace DevExpress.ExpressApp.Scheduler.Win
{
    using DevExpress.XtraScheduler;

    /// <summary>Shows a list view's events in a SchedulerControl; the resources come from ResourcesDataSource.</summary>
    public class SchedulerListEditor : ListEditor
    {
        public SchedulerListEditor(IModelListView model) : base(model) { }
        public SchedulerControl SchedulerControl { get; private set; }
        public object ResourcesDataSource { get; set; }
        protected override object CreateControlsCore()
        {
            SchedulerControl = new SchedulerControl { Dock = DockStyle.Fill };
            SchedulerControl.SelectionChanged += (s, e) => OnSelectionChanged();
            // the resources: the objects the events' Resources collection holds, all of them until a criteria narrows them
            Type resourceType = ListView?.ObjectTypeInfo?.FindMember("Resources")?.ListElementType;
            if (ResourcesDataSource == null && resourceType != null && ListView.ObjectSpace is DevExpress.ExpressApp.Xpo.XPObjectSpace os)
            {
                var resources = new DevExpress.Xpo.XPCollection(os.Session, resourceType);
                resources.ListChanged += (s, e) => Refresh();
                ResourcesDataSource = resources;
            }
            return SchedulerControl;
        }
        /// <summary>The events of the appointments picked in the calendar.</summary>
        public override IList GetSelectedObjects() { return SchedulerControl == null ? new object[0] : SchedulerControl.SelectedAppointments.Select(a => a.Tag).ToList(); }
        protected override void AssignDataSourceToControl(object dataSource)
        {
            SchedulerControl.Storage.ResourcesDataSource = ResourcesDataSource;
            SchedulerControl.Storage.Appointments.Clear();
            // a narrowed resource list shows only the events of those resources
            var shown = ResourcesDataSource as DevExpress.Xpo.XPBaseCollection;
            var visible = shown?.Criteria is null ? null : new HashSet<object>(shown.Cast<object>());
            foreach (object o in (dataSource as IEnumerable)?.Cast<object>() ?? new object[0])
            {
                if (visible != null && !((o.GetType().GetProperty("Resources")?.GetValue(o, null) as IEnumerable)?.Cast<object>().Any(visible.Contains) ?? false)) continue;
                object Read(string p) { return o.GetType().GetProperty(p)?.GetValue(o, null); }
                SchedulerControl.Storage.Appointments.Add(new Appointment
                {
                    Subject = Convert.ToString(Read("Subject")), Description = Convert.ToString(Read("Description")),
                    Start = Read("StartOn") as DateTime? ?? DateTime.MinValue, End = Read("EndOn") as DateTime? ?? DateTime.MinValue, Tag = o
                });
            }
            SchedulerControl.RefreshData();
        }
    }
}

namespace DevExpress.ExpressApp.Win.Controls
{
    using DevExpress.ExpressApp.Actions;
    using DevExpress.XtraTreeList;
    using DevExpress.XtraTreeList.Nodes;

    /// <summary>A tree node standing for an object of the list view.</summary>
    public class ObjectTreeListNode : TreeListNode
    {
        public ObjectTreeListNode(TreeList treeList, object obj) : base(treeList) { Object = obj; Data = obj; }
        public object Object { get; }
    }

    /// <summary>The navigation shown as a tree: a node per navigation item.</summary>
    public class TreeListNavigationControl : TreeList
    {
        private readonly Dictionary<ChoiceActionItem, TreeListNode> nodes = new Dictionary<ChoiceActionItem, TreeListNode>();
        public TreeListNavigationControl() { Columns.AddField("Caption"); }
        public TreeListNode AddItem(ChoiceActionItem item, TreeListNode parent)
        {
            TreeListNode node = AppendNode(item, parent);
            node.SetValue(Columns[0], item.Caption);
            nodes[item] = node;
            return node;
        }
        public TreeListNode FindNodeByActionItem(ChoiceActionItem item) { return item != null && nodes.TryGetValue(item, out TreeListNode n) ? n : null; }
    }
}

namespace DevExpress.ExpressApp.Win.Templates.ActionContainers
{
    /// <summary>Holds the navigation control of the main window.</summary>
    public class NavigationActionContainer : UserControl
    {
        private Control navigationControl;
        public Control NavigationControl
        {
            get { return navigationControl; }
            set { navigationControl = value; Controls.Clear(); if (value != null) { value.Dock = DockStyle.Fill; Controls.Add(value); } NavigationControlCreated?.Invoke(this, EventArgs.Empty); }
        }
        public event EventHandler<EventArgs> NavigationControlCreated;
    }
}

namespace DevExpress.ExpressApp.FileAttachments.Win
{
    using DevExpress.ExpressApp.Actions;

    /// <summary>Adds files to a list view of file attachments.</summary>
    public partial class FileAttachmentListViewController : ViewController
    {
        public FileAttachmentListViewController()
        {
            TargetViewType = ViewType.ListView;
            AddFromFileAction = new SimpleAction(this, "AddFromFile", "Edit") { Caption = "Add From File..." };
        }
        public SimpleAction AddFromFileAction { get; }
    }
}

namespace DevExpress.ExpressApp.HtmlPropertyEditor.Win
{
    public class CustomizeHtmlHeaderEventArgs : EventArgs
    {
        public string HeaderInnerHtml { get; set; } = "";
    }

    /// <summary>An HTML editor: a source tab and a browser tab that shows the HTML.</summary>
    public class HtmlEditor : UserControl
    {
        public HtmlEditor()
        {
            TabControl = new XtraTab.XtraTabControl { Dock = DockStyle.Fill };
            var design = new XtraTab.XtraTabPage { Text = "Design" };
            var source = new XtraTab.XtraTabPage { Text = "HTML" };
            BrowserControl = new HtmlBrowser { Dock = DockStyle.Fill };
            SourceBox = new TextBox { Dock = DockStyle.Fill, Multiline = true, ScrollBars = ScrollBars.Both };
            design.Controls.Add(BrowserControl);
            source.Controls.Add(SourceBox);
            TabControl.TabPages.Add(design);
            TabControl.TabPages.Add(source);
            Controls.Add(TabControl);
        }
        public XtraTab.XtraTabControl TabControl { get; }
        public HtmlBrowser BrowserControl { get; }
        internal TextBox SourceBox { get; }
        public string HtmlText
        {
            get { return SourceBox.Text; }
            set { SourceBox.Text = value; BrowserControl.DocumentText = "<html><head>" + Header + "</head><body>" + value + "</body></html>"; }
        }
        /// <summary>The edited HTML (same as HtmlText).</summary>
        public string Html { get { return HtmlText; } set { HtmlText = value; } }
        internal string Header { get; set; } = "";
    }

    /// <summary>The editor's browser: shows the HTML's text (Mono's WebBrowser renders none and has no Document), a line per paragraph or break.</summary>
    public class HtmlBrowser : TextBox
    {
        private string html = "";
        public HtmlBrowser() { Multiline = true; ReadOnly = true; ScrollBars = ScrollBars.Vertical; Document = new HtmlBrowserDocument(this); }
        public HtmlBrowserDocument Document { get; }
        public string DocumentText
        {
            get { return html; }
            set
            {
                html = value ?? "";
                string body = System.Text.RegularExpressions.Regex.Replace(html, "<head>.*?</head>", "", System.Text.RegularExpressions.RegexOptions.Singleline | System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                body = System.Text.RegularExpressions.Regex.Replace(body, @"<br\s*/?>|</p>", "\r\n", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                Text = System.Net.WebUtility.HtmlDecode(System.Text.RegularExpressions.Regex.Replace(body, "<[^>]*>", ""));
            }
        }
    }
    public class HtmlBrowserDocument
    {
        internal HtmlBrowserDocument(HtmlBrowser browser) { Window = new HtmlBrowserWindow(browser); }
        public HtmlBrowserWindow Window { get; }
    }
    public class HtmlBrowserWindow
    {
        private readonly HtmlBrowser browser;
        internal HtmlBrowserWindow(HtmlBrowser browser) { this.browser = browser; }
        /// <summary>Scrolls to the line at y (a line is a pixel row's font height); past the end shows the last line.</summary>
        public void ScrollTo(int x, int y)
        {
            int line = Math.Max(0, y / Math.Max(1, browser.Font.Height));
            browser.SelectionStart = line >= browser.Lines.Length ? browser.TextLength : browser.GetFirstCharIndexFromLine(line);
            browser.ScrollToCaret();
        }
    }

    public class HtmlPropertyEditor : DevExpress.ExpressApp.Win.Editors.WinPropertyEditor
    {
        public HtmlPropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { ControlBindingProperty = "HtmlText"; }
        public HtmlEditor Editor { get { return Control as HtmlEditor; } }
        public event EventHandler<CustomizeHtmlHeaderEventArgs> CustomizeHtmlHeader;
        protected override object CreateControlCore()
        {
            var e = new CustomizeHtmlHeaderEventArgs();
            CustomizeHtmlHeader?.Invoke(this, e);
            var editor = new HtmlEditor { Header = e.HeaderInnerHtml };
            editor.SourceBox.TextChanged += (s, a) => ControlChanged();
            return editor;
        }
    }
}

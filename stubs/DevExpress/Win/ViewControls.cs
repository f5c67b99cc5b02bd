// Stand-in for the vendor application framework's Windows view controls (DevExpress.ExpressApp.Win
// editors and layout): the controls of list views (the grid list editor; a double click opens the
// object), detail views (a caption and an editor per visible item: text, numbers, dates, booleans,
// enums, lookups for references, file data, pictures, nested list views for collections) and
// dashboards; edited values go straight to the object; Appearance rules hide, disable and colour
// the editors, grid cells and actions.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.ConditionalAppearance;
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Editors;
using DevExpress.ExpressApp.Model;
using DevExpress.ExpressApp.SystemModule;
using DevExpress.ExpressApp.Win.Editors;
using DevExpress.XtraEditors;

namespace DevExpress.ExpressApp.Win
{
    public static class WinViews
    {
        private static readonly Dictionary<Assembly, List<Type>> editorTypes = new Dictionary<Assembly, List<Type>>();

        /// <summary>Replaces the detail view's plain property editors by Windows ones, chosen by the model's editor type, the member's EditorAlias, a module's default editor of the type, else by the member's type.</summary>
        public static void UseWindowsEditors(DetailView view)
        {
            IList<ViewItem> items = view.Items;
            for (int i = 0; i < items.Count; i++)
            {
                var pe = items[i] as PropertyEditor;
                if (pe == null || pe is ListPropertyEditor || pe.GetType() != typeof(PropertyEditor) || pe.MemberInfo == null) continue;
                PropertyEditor win = CreatePropertyEditor(view, pe);
                if (win == null) continue;
                win.View = view;
                win.CurrentObject = view.CurrentObject;
                items[i] = win;
                pe.Dispose();
            }
        }

        private static PropertyEditor CreatePropertyEditor(DetailView view, PropertyEditor plain)
        {
            Type objectType = view.ObjectTypeInfo.Type;
            IModelMemberViewItem model = plain.Model;
            IMemberInfo mi = plain.MemberInfo;
            Type custom = FindEditorType(view.Application, model, mi);
            if (custom != null)
                // the constructor by its declared parameters: the model node is a proxy the binder does not match
                try { return (PropertyEditor)custom.GetConstructor(new[] { typeof(Type), typeof(IModelMemberViewItem) }).Invoke(new object[] { objectType, model }); }
                catch (Exception e) { Console.Error.WriteLine("Editor " + custom + ": " + e.Message); }
            Type t = Nullable.GetUnderlyingType(mi.MemberType) ?? mi.MemberType;
            if (t == typeof(string) && mi.FindAttribute<CriteriaOptionsAttribute>() != null) return new CriteriaPropertyEditor(objectType, model);
            if (t == typeof(string)) return new StringPropertyEditor(objectType, model);
            if (t == typeof(bool)) return new BooleanPropertyEditor(objectType, model);
            if (t == typeof(DateTime)) return new DatePropertyEditor(objectType, model);
            if (t.IsEnum) return new EnumPropertyEditor(objectType, model);
            if (t == typeof(int) || t == typeof(long) || t == typeof(short) || t == typeof(byte)) return new IntegerPropertyEditor(objectType, model);
            if (t == typeof(decimal)) return new DecimalPropertyEditor(objectType, model);
            if (t == typeof(double) || t == typeof(float)) return new DoublePropertyEditor(objectType, model);
            if (t == typeof(byte[]) || typeof(Image).IsAssignableFrom(t)) return new ImagePropertyEditor(objectType, model);
            if (typeof(DevExpress.Persistent.BaseImpl.FileData).IsAssignableFrom(t)) return new FileDataPropertyEditor(objectType, model);
            if (mi.FindAttribute<DevExpress.Xpo.AggregatedAttribute>() != null && typeof(DevExpress.Xpo.PersistentBase).IsAssignableFrom(t)) return new ObjectPropertyEditor(objectType, model);
            if (t.IsClass && t != typeof(object) && typeof(DevExpress.Xpo.PersistentBase).IsAssignableFrom(t)) return new WinLookupPropertyEditor(objectType, model);
            return new WinPropertyEditor(objectType, model);
        }

        /// <summary>The editor class the model names, else one registered by a module for the member's alias or (as default) its type.</summary>
        private static Type FindEditorType(XafApplication app, IModelMemberViewItem model, IMemberInfo mi)
        {
            string named = model?.GetValue<string>("PropertyEditorType");
            if (!string.IsNullOrEmpty(named))
            {
                Type t = XafTypesInfo.Instance.FindTypeInfo(named)?.Type;
                if (t != null && typeof(PropertyEditor).IsAssignableFrom(t)) return t;
            }
            if (app == null) return null;
            string alias = mi.FindAttribute<DevExpress.Persistent.Base.EditorAliasAttribute>()?.Alias;
            Type memberType = Nullable.GetUnderlyingType(mi.MemberType) ?? mi.MemberType;
            foreach (Type t in app.Modules.Select(m => m.GetType().Assembly).Distinct().Where(a => a != typeof(XafApplication).Assembly).SelectMany(EditorTypes))
                foreach (PropertyEditorAttribute a in t.GetCustomAttributes(typeof(PropertyEditorAttribute), false))
                {
                    if (alias != null && a.Alias == alias) return t;
                    if (alias == null && a.IsDefaultEditor && a.PropertyType == memberType) return t;
                }
            return null;
        }

        private static List<Type> EditorTypes(Assembly a)
        {
            lock (editorTypes)
            {
                if (!editorTypes.TryGetValue(a, out List<Type> list))
                    editorTypes[a] = list = ModuleBase.SafeTypes(a).Where(t => !t.IsAbstract && typeof(PropertyEditor).IsAssignableFrom(t) && t.IsDefined(typeof(PropertyEditorAttribute), false)).ToList();
                return list;
            }
        }

        /// <summary>The control of a view, made once; the view's controllers hear ControlsCreated.</summary>
        public static Control CreateViewControl(View view, WinShowViewStrategy strategy)
        {
            if (view.Control is Control made) return made;
            Control control;
            if (view is ListView lv) control = CreateListControl(lv, strategy);
            else if (view is DetailView dv) control = CreateDetailControl(dv, strategy);
            else if (view is DashboardView db) control = CreateDashboardControl(db, strategy);
            else control = new Panel();
            view.SetControl(control);
            if (view is DetailView d) ApplyAppearance(d);
            return control;
        }

        private static Control CreateListControl(ListView view, WinShowViewStrategy strategy)
        {
            view.OnControlsCreating(); // the controllers may change the view's model before its editor is built
            ListEditor editor = view.Editor;
            if (editor == null) return new Label { Text = view.Caption };
            editor.ListView = view;
            if (editor is GridListEditor g && g.ObjectSpace == null) g.ObjectSpace = view.ObjectSpace;
            var control = (Control)editor.CreateControls();
            editor.SetDataSource(view.CollectionSource.List);
            EventHandler changed = (s, e) =>
            {
                if (view.IsDisposed) return;
                editor.SetDataSource(view.CollectionSource.List);
                view.SetSelection(editor.GetSelectedObjects());
            };
            view.CollectionSource.CollectionChanged += changed;
            view.Disposing += (s, e) => view.CollectionSource.CollectionChanged -= changed;
            // the rows a list taken down with its window, or by its frame moving on to another view, clears are no selection the user made
            EventHandler selection = (s, e) => { if (control.Disposing || control.IsDisposed || (view.Frame != null && view.Frame.View != view)) return; view.SetSelection(editor.GetSelectedObjects()); ApplyActionAppearance(view, view.CurrentObject, "ListView"); };
            editor.SelectionChanged += selection;
            editor.FocusedObjectChanged += selection;
            if (editor is GridListEditor grid)
            {
                grid.GridView.DoubleClick += (s, e) => OpenCurrentObject(view, control);
                grid.GridView.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) { e.Handled = true; OpenCurrentObject(view, control); } };
                grid.GridView.CustomColumnDisplayText += (s, e) => { if (e.Value != null && IsObject(e.Value)) e.DisplayText = DisplayText(e.Value); };
                grid.GridView.RowCellStyle += (s, e) =>
                {
                    var ac = view.Frame?.GetController<AppearanceController>();
                    object row = grid.GridView.GetRow(e.RowHandle);
                    if (ac == null || row == null || e.Column == null) return;
                    var a = ac.GetAppearance(row, "ViewItem", e.Column.FieldName, "ListView");
                    if (ColorOf(a.FontColor) is Color fc) e.Appearance.ForeColor = fc;
                    if (ColorOf(a.BackColor) is Color bc) e.Appearance.BackColor = bc;
                    if (a.FontStyle is FontStyle fs) e.Appearance.Font = new Font(e.Appearance.Font, fs);
                };
            }
            if (editor is DevExpress.ExpressApp.TreeListEditors.Win.TreeListEditor tree)
                tree.TreeList.Tree.DoubleClick += (s, e) => OpenCurrentObject(view, control);
            if (editor is DevExpress.ExpressApp.Scheduler.Win.SchedulerListEditor calendar)
                calendar.SchedulerControl.DoubleClick += (s, e) => OpenCurrentObject(view, control);
            view.SetSelection(editor.GetSelectedObjects());
            return control;
        }

        /// <summary>Double click on a row: accepts a lookup dialog, else opens the object through the list view's process-current-object controller.</summary>
        private static void OpenCurrentObject(ListView view, Control owner)
        {
            if (view.CurrentObject == null || view.Frame == null) return;
            if (view.Frame.Context == TemplateContext.PopupWindow && view.IsRoot)
            {
                var dialog = view.Frame.GetController<DialogController>();
                if (dialog != null && dialog.AcceptAction.Active && dialog.AcceptAction.Enabled) { WinActions.Run(dialog.AcceptAction, owner); return; }
            }
            SimpleAction open = view.Frame.GetController<ListViewProcessCurrentObjectController>()?.ProcessCurrentObjectAction;
            if (open != null && open.Active && open.Enabled && open.Controller.Active) WinActions.Run(open, owner);
        }

        private static Control CreateDetailControl(DetailView view, WinShowViewStrategy strategy)
        {
            // Detail items go down a two-column table in item order, with a fixed 170-pixel
            // caption column. The framework's Windows detail view instead lays its items out in a
            // layout control built from the model's Layout node, with its groups and tabs. Here
            // layout groups only matter through the LayoutGroups value that the Appearance checks
            // read.
            var panel = new Panel { AutoScroll = true, Name = "DetailLayout" };
            var table = new TableLayoutPanel { Dock = DockStyle.Top, ColumnCount = 2, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, Padding = new Padding(6) };
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 170));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            panel.Controls.Add(table);
            var ac = view.Frame?.GetController<AppearanceController>();
            foreach (ViewItem item in view.Items)
            {
                // an item the appearance hides (a rule of its own or of a layout group holding it) gets its control when it is first shown
                if (ac != null && (GroupHidden(ac, view.CurrentObject, item) || OwnHidden(ac, view.CurrentObject, item)))
                {
                    var place = new Panel { Visible = false, Size = Size.Empty, Name = item.Id + "_Place" };
                    table.Controls.Add(place);
                    table.SetColumnSpan(place, 2);
                    pending.Remove(item);
                    pending.Add(item, () => AddItem(item, place));
                }
                else AddItem(item, null);
            }
            void AddItem(ViewItem item, Control place)
            {
                Control editor = null;
                string caption = item.Caption ?? item.Id;
                try
                {
                    // a nested list of a collection, a nested detail view of a reference (DetailPropertyEditor)
                    if (item is ListPropertyEditor || item is DetailPropertyEditor)
                    {
                        var lpe = item as ListPropertyEditor;
                        var dpe = item as DetailPropertyEditor;
                        View nested = lpe != null ? lpe.ListView : dpe.DetailView;
                        if (nested == null) return;
                        Frame frame = lpe != null ? lpe.Frame : dpe.Frame;
                        strategy.Attach(frame);
                        // room for the nested view's wrapped toolbar and its rows (a nested detail view's own nested lists)
                        int height = dpe != null ? 600 : 460;
                        var template = new FrameTemplate(strategy, frame, true) { Height = height, Dock = DockStyle.Fill, Name = item.Id };
                        var box = new GroupBox { Text = caption, Height = height + 20, Dock = DockStyle.Fill, Name = item.Id + "_Group" };
                        box.Controls.Add(template);
                        if (item.Control == null) ((PropertyEditor)item).SetControl(template);
                        table.Controls.Add(box);
                        table.SetColumnSpan(box, 2);
                        box.Anchor = AnchorStyles.Left | AnchorStyles.Right;
                        box.Dock = DockStyle.None;
                        box.Width = 700;
                        return;
                    }
                    if (item is PropertyEditor pe)
                    {
                        pe.CreateControl();
                        editor = pe.Control as Control;
                        if (editor == null) return;
                        if (pe.MemberInfo == null || pe.MemberInfo.IsReadOnly || !view.AllowEdit) pe.AllowEdit = false;
                        // a stored change refreshes the other editors and the appearance at once with ImmediatePostData, else when the editor is left
                        bool immediate = pe.MemberInfo?.FindAttribute<DevExpress.Persistent.Base.ImmediatePostDataAttribute>()?.Value == true, posted = true;
                        Action post = () => { posted = true; ReadValues(view, pe); ApplyAppearance(view); };
                        pe.ControlValueChanged += (s, e) => WriteValue(pe);
                        pe.ValueStored += (s, e) => { if (immediate) post(); else posted = false; };
                        editor.Leave += (s, e) => { if (!posted) post(); };
                    }
                    else if (item is StaticViewItem st)
                    {
                        if (string.IsNullOrEmpty(st.Text)) return;
                        editor = new Label { Text = st.Text, AutoSize = true };
                        caption = "";
                    }
                    else
                    {
                        item.CreateControl();
                        editor = item.Control as Control;
                        if (editor == null) return;
                    }
                }
                catch (Exception e)
                {
                    Console.Error.WriteLine("Item " + item.Id + ": " + e);
                    editor = new TextBox { ReadOnly = true, Text = Convert.ToString((item as PropertyEditor)?.PropertyValue) };
                }
                editor.Name = item.Id;
                var label = new Label { Text = caption + (caption.Length > 0 ? ":" : ""), AutoSize = true, Anchor = AnchorStyles.Left, Name = item.Id + "_Caption" };
                editor.Anchor = AnchorStyles.Left | AnchorStyles.Right;
                if (editor is MemoEdit || editor is ImageBox) editor.Height = 80;
                if (editor.Width < 200) editor.Width = 400;
                labels.Remove(editor); labels.Add(editor, label);
                table.SuspendLayout();
                table.Controls.Add(label);
                table.Controls.Add(editor);
                if (place != null)
                {
                    int at = table.Controls.GetChildIndex(place);
                    table.Controls.Remove(place);
                    table.Controls.SetChildIndex(label, at);
                    table.Controls.SetChildIndex(editor, at + 1);
                }
                table.ResumeLayout();
            }
            view.CurrentObjectChanged += (s, e) => ApplyAppearance(view);
            return panel;
        }

        private static readonly System.Runtime.CompilerServices.ConditionalWeakTable<Control, Label> labels = new System.Runtime.CompilerServices.ConditionalWeakTable<Control, Label>();

        private static Control CreateDashboardControl(DashboardView view, WinShowViewStrategy strategy)
        {
            var table = new TableLayoutPanel { ColumnCount = 1, AutoScroll = true, Name = "DashboardLayout" };
            foreach (DashboardViewItem item in view.Items.OfType<DashboardViewItem>())
            {
                if (item.InnerView == null) continue;
                strategy.Attach(item.Frame);
                var template = new FrameTemplate(strategy, item.Frame, true) { Height = 300, Width = 800, Anchor = AnchorStyles.Left | AnchorStyles.Right, Name = item.Id };
                if (item.Control == null) item.SetControl(template);
                table.Controls.Add(template);
            }
            return table;
        }

        /// <summary>Shows the object's values again in the editors (all but the one being edited) and the nested lists.</summary>
        public static void ReadValues(DetailView view, PropertyEditor except = null)
        {
            if (view.IsDisposed) return;
            foreach (ViewItem item in view.Items)
            {
                if (item == except || item.Control == null) continue;
                try
                {
                    if (item is ListPropertyEditor lpe) lpe.Refresh();
                    else if (item is PropertyEditor pe) pe.ReadValue();
                }
                catch (Exception e) { Console.Error.WriteLine("Read " + item.Id + ": " + e.Message); }
            }
        }

        /// <summary>Writes the editor's shown value to the object (converted to the member's type); true when it changed.</summary>
        internal static bool WriteValue(PropertyEditor pe)
        {
            if (pe.CurrentObject == null || pe.MemberInfo == null || pe.MemberInfo.IsReadOnly || !pe.AllowEdit) return false;
            object value;
            try { value = ConvertTo(pe.ControlValue, pe.MemberInfo.MemberType); }
            catch (Exception) { return false; }
            if (Equals(value, pe.PropertyValue)) return false;
            try { pe.PropertyValue = value; }
            catch (Exception e) { WinActions.ShowError(e, pe.Control as Control); return false; }
            return true;
        }

        internal static object ConvertTo(object v, Type t)
        {
            Type u = Nullable.GetUnderlyingType(t) ?? t;
            bool nullable = !t.IsValueType || Nullable.GetUnderlyingType(t) != null;
            if (v == null || v == DBNull.Value || (v is string e && e.Length == 0 && u != typeof(string)))
                return nullable ? null : Activator.CreateInstance(u);
            if (u.IsInstanceOfType(v)) return v;
            if (u.IsEnum) return v is string s ? Enum.Parse(u, s) : Enum.ToObject(u, v);
            if (u == typeof(string)) return Convert.ToString(v);
            if (u == typeof(Type) && v is string name) return XafTypesInfo.Instance.FindTypeInfo(name)?.Type;
            if (v is IConvertible && typeof(IConvertible).IsAssignableFrom(u)) return Convert.ChangeType(v, u);
            // typed text by the type's converter (a Color by its name or R, G, B); text that does not read yet throws
            if (v is string text && System.ComponentModel.TypeDescriptor.GetConverter(u) is var tc && tc.CanConvertFrom(typeof(string))) return tc.ConvertFromString(text);
            return v;
        }

        /// <summary>Applies the Appearance rules of the view's object to its editors (enabled, visible, colours) and to the frame's actions.</summary>
        /// <summary>What the rules changed on an item, so that it is undone when they stop applying.</summary>
        private class RuleState { public bool Disabled, PreviousAllowEdit, Hidden, Coloured; }
        private static readonly System.Runtime.CompilerServices.ConditionalWeakTable<ViewItem, RuleState> ruleStates = new System.Runtime.CompilerServices.ConditionalWeakTable<ViewItem, RuleState>();

        /// <summary>The items held back until they are shown: what makes and places each one's control.</summary>
        private static readonly System.Runtime.CompilerServices.ConditionalWeakTable<ViewItem, Action> pending = new System.Runtime.CompilerServices.ConditionalWeakTable<ViewItem, Action>();

        /// <summary>Whether a rule hides a layout group that holds the item (the groups its model's LayoutGroups names).</summary>
        private static bool GroupHidden(AppearanceController ac, object obj, ViewItem item)
        {
            return ((item as PropertyEditor)?.Model?.GetValue<string>("LayoutGroups") ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries)
                .Any(g => ac.GetAppearance(obj, "LayoutItem", g, "DetailView", item).Visibility is ViewItemVisibility v && v != ViewItemVisibility.Show);
        }

        /// <summary>Whether a rule of the item's own (ViewItem, else LayoutItem) hides it.</summary>
        private static bool OwnHidden(AppearanceController ac, object obj, ViewItem item)
        {
            return (ac.GetAppearance(obj, "ViewItem", item.Id, "DetailView", item).Visibility ?? ac.GetAppearance(obj, "LayoutItem", item.Id, "DetailView", item).Visibility) is ViewItemVisibility v && v != ViewItemVisibility.Show;
        }

        public static void ApplyAppearance(DetailView view)
        {
            var ac = view.Frame?.GetController<AppearanceController>();
            if (ac == null || view.IsDisposed) return;
            object obj = view.CurrentObject;
            foreach (ViewItem item in view.Items)
            {
                var control = item.Control as Control;
                bool groupHidden = GroupHidden(ac, obj, item);
                if (control == null && pending.TryGetValue(item, out Action make) && !groupHidden && !OwnHidden(ac, obj, item)) { pending.Remove(item); make(); control = item.Control as Control; }
                if (control == null) continue;
                RuleState state = ruleStates.GetOrCreateValue(item);
                var a = ac.GetAppearance(obj, "ViewItem", item.Id, "DetailView", item);
                var layout = ac.GetAppearance(obj, "LayoutItem", item.Id, "DetailView", item);
                if (groupHidden) layout.Visibility = ViewItemVisibility.Hide;
                var pe = item as PropertyEditor;
                if (a.Enabled == false && !state.Disabled)
                {
                    state.Disabled = true;
                    if (pe != null && !(item is ListPropertyEditor)) { state.PreviousAllowEdit = pe.AllowEdit; pe.AllowEdit = false; }
                    else { state.PreviousAllowEdit = control.Enabled; control.Enabled = false; }
                }
                else if (a.Enabled != false && state.Disabled)
                {
                    state.Disabled = false;
                    if (pe != null && !(item is ListPropertyEditor)) pe.AllowEdit = state.PreviousAllowEdit; else control.Enabled = state.PreviousAllowEdit;
                }
                ViewItemVisibility? vis = a.Visibility ?? layout.Visibility;
                bool hide = vis != null && vis != ViewItemVisibility.Show;
                if (hide || state.Hidden)
                {
                    state.Hidden = hide;
                    Control shown = item is ListPropertyEditor ? control.Parent ?? control : control;
                    shown.Visible = !hide;
                    if (labels.TryGetValue(control, out Label label)) label.Visible = !hide;
                }
                Color? fore = ColorOf(a.FontColor), back = ColorOf(a.BackColor);
                bool coloured = fore != null || back != null || a.FontStyle != null;
                if (coloured || state.Coloured)
                {
                    state.Coloured = coloured;
                    foreach (Control c in new[] { control }.Concat(control is FrameTemplate ? new Control[0] : control.Controls.Cast<Control>()))
                    {
                        c.ForeColor = fore ?? Color.Empty;
                        if (c is TextBoxBase || c is ComboBox || c is NumericUpDown) c.BackColor = back ?? SystemColors.Window;
                        else c.BackColor = back ?? Color.Empty;
                        c.Font = a.FontStyle is FontStyle fs ? new Font(Control.DefaultFont, fs) : null;
                    }
                }
            }
            ApplyActionAppearance(view, obj, "DetailView");
        }

        /// <summary>Appearance rules on actions (enabled, visible) for the view's current object.</summary>
        public static void ApplyActionAppearance(View view, object obj, string context)
        {
            var ac = view.Frame?.GetController<AppearanceController>();
            if (ac == null || view.IsDisposed) return;
            foreach (ActionBase action in view.Frame.Controllers.SelectMany(c => c.Actions))
            {
                var a = ac.GetAppearance(obj, "Action", action.Id, context, action);
                if (a.Enabled.HasValue) action.Enabled.SetItemValue("Appearance", a.Enabled.Value);
                else if (action.Enabled.Contains("Appearance")) action.Enabled.RemoveItem("Appearance");
                if (a.Visibility.HasValue) action.Active.SetItemValue("Appearance", a.Visibility == ViewItemVisibility.Show);
                else if (action.Active.Contains("Appearance")) action.Active.RemoveItem("Appearance");
            }
        }

        internal static Color? ColorOf(string name)
        {
            if (string.IsNullOrWhiteSpace(name)) return null;
            try { return ColorTranslator.FromHtml(name.Trim()); } catch (Exception) { return null; }
        }

        private static bool IsObject(object value) { return value is DevExpress.Xpo.PersistentBase; }

        /// <summary>How an object reads in lookups and grid cells: its own ToString, else its class's default property in the model or its attribute (a path through references, read in turn when it ends at an object) where that reads other than empty (a user without names goes on to its UserName), else the first text member whose name holds, Name, Title, Subject, Caption or Description (in that order).</summary>
        public static string DisplayText(object obj)
        {
            if (obj == null) return "";
            Type t = obj.GetType();
            MethodInfo ts = t.GetMethod("ToString", Type.EmptyTypes);
            if (ts != null && ts.DeclaringType != typeof(object) && !ts.DeclaringType.Assembly.Equals(typeof(DevExpress.Xpo.PersistentBase).Assembly))
                return Convert.ToString(obj);
            string name = ExpressApp.Utils.CaptionHelper.ApplicationModel?.BOModel?.GetClass(t)?.DefaultProperty;
            foreach (object a in name == null ? t.GetCustomAttributes(true) : new object[0])
            {
                if (a is System.ComponentModel.DefaultPropertyAttribute dp) name = dp.Name;
                else if (a.GetType().Name == "XafDefaultPropertyAttribute") name = a.GetType().GetProperty("Name")?.GetValue(a, null) as string;
            }
            Func<object, string> text = v => IsObject(v) ? DisplayText(v) : Convert.ToString(v);
            string s = name != null && t.GetProperty(name.Split('.')[0]) != null ? text(DevExpress.Data.Filtering.CriteriaEvaluator.GetPath(obj, name)) : null;
            if (!string.IsNullOrEmpty(s)) return s;
            PropertyInfo p = null;
            foreach (string key in new[] { "Name", "Title", "Subject", "Caption", "Description" })
                p = p ?? t.GetProperty(key) ?? t.GetProperties().FirstOrDefault(x => x.PropertyType == typeof(string) && x.Name.Contains(key));
            if (p != null && p.GetIndexParameters().Length == 0) return text(p.GetValue(obj, null));
            return Convert.ToString(obj);
        }
    }
}

namespace DevExpress.ExpressApp.Win.Editors
{
    /// <summary>A drop-down of an enum's values.</summary>
    public class EnumEdit : ComboBoxEdit
    {
        public EnumEdit() { Combo.DropDownStyle = ComboBoxStyle.DropDownList; }
        /// <summary>
        /// The list holds the enum's raw values, shown by their ToString. The framework's EnumEdit
        /// is an image combo box whose items show the values' captions from the model, with their
        /// images where the model sets them.
        /// </summary>
        public void SetEnum(Type enumType) { Properties.Items.Clear(); foreach (object v in Enum.GetValues(enumType)) Properties.Items.Add(v); }
        protected override void ShowValue(object value) { Combo.SelectedItem = value; }
    }

    public class EnumPropertyEditor : DXPropertyEditor
    {
        public EnumPropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { }
        protected override object CreateControlCore()
        {
            var edit = new EnumEdit();
            Type t = Nullable.GetUnderlyingType(MemberType) ?? MemberType;
            if (t != null && t.IsEnum) edit.SetEnum(t);
            return edit;
        }
    }

    /// <summary>A lookup whose list is the objects of the reference's class in the view's object space.</summary>
    public class WinLookupEdit : LookupEdit { }

    public class WinLookupPropertyEditor : LookupPropertyEditor
    {
        public WinLookupPropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { }
        protected override object CreateControlCore() { return new WinLookupEdit { ListSource = LookupObjects }; }
    }

    /// <summary>An aggregated reference (Party's Address1): its text and a button that opens its detail view in a dialog, making the object when there is none.</summary>
    public class ObjectPropertyEditor : WinPropertyEditor
    {
        public ObjectPropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { }
        protected override object CreateControlCore()
        {
            var edit = new UserControl { Height = 24 };
            var text = new TextBox { ReadOnly = true, Dock = DockStyle.Fill, Name = "ObjectText" };
            var open = new Button { Text = "...", Dock = DockStyle.Right, Width = 30, Name = "OpenObject" };
            open.Click += (s, e) =>
            {
                if (View?.ObjectSpace == null || View.Application == null) return;
                object obj = PropertyValue;
                if (obj == null) { obj = View.ObjectSpace.CreateObject(MemberType); PropertyValue = obj; }
                var parameters = new ShowViewParameters { CreatedView = View.Application.CreateDetailView(View.ObjectSpace, obj, false), TargetWindow = TargetWindow.NewModalWindow };
                View.Application.ShowViewStrategy.ShowView(parameters, new ShowViewSource(null, null));
                ReadValue();
            };
            edit.Controls.Add(text); edit.Controls.Add(open);
            return edit;
        }
        protected override object GetControlValueCore() { return PropertyValue; }
        protected override void ReadValueCore() { if (Control != null) Control.Controls["ObjectText"].Text = PropertyValue?.ToString() ?? ""; }
        protected override void OnAllowEditChanged() { }
    }

    /// <summary>A picture (an image or its bytes).</summary>
    public class ImageBox : PictureEdit { public ImageBox() { BorderStyle = BorderStyle.FixedSingle; } }

    public class ImagePropertyEditor : DXPropertyEditor
    {
        public ImagePropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { }
        protected override object CreateControlCore() { return new ImageBox { Height = 80 }; }
    }

    /// <summary>A file of a FileData member: its name, Open (loads a file into it) and Save As.</summary>
    public class FileDataEdit : UserControl
    {
        private readonly TextBox name = new TextBox { ReadOnly = true, Dock = DockStyle.Fill, Name = "FileName" };
        public FileDataEdit()
        {
            var open = new Button { Text = "Open...", Dock = DockStyle.Right, Width = 70, Name = "OpenFile" };
            var save = new Button { Text = "Save As...", Dock = DockStyle.Right, Width = 80, Name = "SaveFile" };
            open.Click += (s, e) => LoadRequested?.Invoke(this, EventArgs.Empty);
            save.Click += (s, e) => SaveRequested?.Invoke(this, EventArgs.Empty);
            Controls.Add(name); Controls.Add(open); Controls.Add(save);
            Height = 24;
        }
        public override string Text { get { return name.Text; } set { name.Text = value; } }
        public event EventHandler LoadRequested;
        public event EventHandler SaveRequested;
    }

    public class FileDataPropertyEditor : WinPropertyEditor
    {
        public FileDataPropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { }
        private DevExpress.Persistent.BaseImpl.FileData File { get { return PropertyValue as DevExpress.Persistent.BaseImpl.FileData; } }
        protected override object CreateControlCore()
        {
            var edit = new FileDataEdit();
            edit.LoadRequested += (s, e) =>
            {
                using (var dialog = new OpenFileDialog())
                {
                    if (dialog.ShowDialog(edit.FindForm()) != DialogResult.OK) return;
                    var file = File;
                    if (file == null && View?.ObjectSpace != null) { file = (DevExpress.Persistent.BaseImpl.FileData)View.ObjectSpace.CreateObject(MemberType); PropertyValue = file; }
                    using (var stream = System.IO.File.OpenRead(dialog.FileName)) file?.LoadFromStream(System.IO.Path.GetFileName(dialog.FileName), stream);
                    ReadValue();
                }
            };
            edit.SaveRequested += (s, e) =>
            {
                var file = File;
                if (file == null || file.IsEmpty) return;
                using (var dialog = new SaveFileDialog { FileName = file.FileName })
                {
                    if (dialog.ShowDialog(edit.FindForm()) != DialogResult.OK) return;
                    using (var stream = System.IO.File.Create(dialog.FileName)) file.SaveToStream(stream);
                }
            };
            return edit;
        }
        protected override object GetControlValueCore() { return PropertyValue; }
        protected override void ReadValueCore() { if (Control != null) Control.Text = File?.FileName ?? ""; }
        protected override void OnAllowEditChanged() { }
    }
}

// Stand-in for the vendor application framework's Windows main window (DevExpress.ExpressApp.Win):
// the navigation (classes marked for navigation, by group), the list view of the chosen class in a
// grid with the active actions of its frame, and a detail window per object with an editor per
// property, Save and Close.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.Win.Editors;

namespace DevExpress.ExpressApp.Win
{
    /// <summary>The controllers of the registered modules' assemblies, new instances per frame.</summary>
    internal static class WinControllers
    {
        public static Controller[] Create(XafApplication app, Type baseType)
        {
            var result = new List<Controller>();
            IEnumerable<Assembly> assemblies = app.Modules.Select(m => m.GetType().Assembly).Concat(new[] { typeof(XafApplication).Assembly }).Distinct();
            foreach (Type t in assemblies.SelectMany(Types))
            {
                if (!baseType.IsAssignableFrom(t) || t.IsAbstract || t.ContainsGenericParameters || t.GetConstructor(Type.EmptyTypes) == null) continue;
                if (t == typeof(Controller) || t == typeof(ViewController) || t == typeof(WindowController)) continue;
                try { result.Add((Controller)Activator.CreateInstance(t)); }
                catch (Exception e) { Console.Error.WriteLine(e.InnerException ?? e); }
            }
            return result.ToArray();
        }

        private static IEnumerable<Type> Types(Assembly a)
        {
            try { return a.GetTypes(); }
            catch (ReflectionTypeLoadException e) { return e.Types.Where(t => t != null); }
        }

        /// <summary>A tool strip button per active action of the frame's active controllers.</summary>
        public static void FillToolbar(ToolStrip strip, Frame frame, Action afterExecute)
        {
            strip.Items.Clear();
            foreach (ActionBase action in frame.Actions.Where(a => a.Active))
            {
                MethodInfo execute = action.GetType().GetMethod("DoExecute", Type.EmptyTypes);
                if (execute == null) continue;
                var button = new ToolStripButton(action.Caption ?? action.Id) { Enabled = action.Enabled, Tag = action };
                button.Click += (s, e) =>
                {
                    try { execute.Invoke(action, null); }
                    catch (TargetInvocationException ex) { MessageBox.Show((ex.InnerException ?? ex).Message, action.Caption); }
                    afterExecute?.Invoke();
                };
                strip.Items.Add(button);
            }
        }
    }

    /// <summary>The main window: navigation on the left, the chosen list view on the right.</summary>
    internal class MainForm : Form
    {
        private readonly WinApplication application;
        private readonly TreeView navigation = new TreeView { Dock = DockStyle.Left, Width = 240, HideSelection = false };
        private readonly ToolStrip toolbar = new ToolStrip();
        private readonly Panel content = new Panel { Dock = DockStyle.Fill };
        private Window viewWindow;

        public MainForm(WinApplication application)
        {
            this.application = application;
            Text = application.Title ?? application.ApplicationName;
            Size = new Size(1100, 750);
            StartPosition = FormStartPosition.CenterScreen;
            Controls.Add(content);
            Controls.Add(toolbar);
            Controls.Add(new Splitter { Dock = DockStyle.Left });
            Controls.Add(navigation);
            FillNavigation();
            navigation.AfterSelect += (s, e) => { if (e.Node.Tag is Type t) ShowListView(t); };
            FormClosed += (s, e) => viewWindow?.Dispose();
        }

        /// <summary>The exported classes marked DefaultClassOptions or NavigationItem, by navigation group.</summary>
        private void FillNavigation()
        {
            var items = new List<Tuple<string, Type>>();
            foreach (Type t in application.ExportedTypes)
            {
                object[] attrs = t.GetCustomAttributes(true);
                object nav = attrs.FirstOrDefault(a => a.GetType().Name == "NavigationItemAttribute");
                bool defaultOptions = attrs.Any(a => a.GetType().Name == "DefaultClassOptionsAttribute");
                if (nav == null && !defaultOptions) continue;
                if (nav != null && nav.GetType().GetProperty("IsNavigationItem")?.GetValue(nav, null) is bool shown && !shown) continue;
                string group = nav?.GetType().GetProperty("GroupName")?.GetValue(nav, null) as string;
                items.Add(Tuple.Create(string.IsNullOrEmpty(group) ? "Default" : group, t));
            }
            foreach (var g in items.GroupBy(i => i.Item1).OrderBy(g => g.Key))
            {
                TreeNode groupNode = navigation.Nodes.Add(g.Key);
                foreach (var i in g.OrderBy(i => i.Item2.Name)) groupNode.Nodes.Add(new TreeNode(i.Item2.Name) { Tag = i.Item2 });
            }
        }

        /// <summary>Shows the list view of a class in a grid, in a frame with the modules' view controllers.</summary>
        public void ShowListView(Type type)
        {
            viewWindow?.Dispose();
            content.Controls.Clear();
            IObjectSpace os = application.CreateObjectSpace();
            ListView view = application.CreateListView(os, type, true);
            var editor = new GridListEditor(view.GetType().GetProperty("Model")?.GetValue(view, null) as Model.IModelListView) { ObjectSpace = os, AllowEdit = false, ListView = view };
            view.Editor = editor;
            editor.SetDataSource(view.CollectionSource.List);
            var grid = (Control)editor.CreateControls();
            editor.SelectionChanged += (s, e) => { view.SetSelection(editor.GetSelectedObjects()); FillToolbar(); };
            editor.GridView.DoubleClick += (s, e) => { object o = editor.FocusedObject; if (o != null) ShowDetailView(os, o); };
            viewWindow = new Window(application, TemplateContext.View, false, WinControllers.Create(application, typeof(ViewController)));
            viewWindow.SetView(view);
            content.Controls.Add(grid);
            view.SetControl(grid);
            Text = (application.Title ?? application.ApplicationName) + " - " + (view.Caption ?? type.Name);
            FillToolbar();
        }

        private void FillToolbar()
        {
            if (viewWindow == null) return;
            WinControllers.FillToolbar(toolbar, viewWindow, () => { (viewWindow.View as ListView)?.Editor?.Refresh(); });
        }

        private void ShowDetailView(IObjectSpace os, object obj)
        {
            using (var form = new DetailForm(application, os, obj))
                form.ShowDialog(this);
            (viewWindow?.View as ListView)?.Editor?.Refresh();
        }
    }

    /// <summary>A detail view: an editor per public property of the object; Save commits the object space.</summary>
    internal class DetailForm : Form
    {
        private readonly IObjectSpace objectSpace;
        private readonly Window window;

        public DetailForm(XafApplication application, IObjectSpace objectSpace, object obj)
        {
            this.objectSpace = objectSpace;
            Text = obj.GetType().Name + " - " + obj;
            Size = new Size(640, 600);
            StartPosition = FormStartPosition.CenterParent;
            var table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoScroll = true, Padding = new Padding(8) };
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 180));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            foreach (PropertyInfo p in obj.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance).Where(p => p.GetIndexParameters().Length == 0 && p.Name != "Session" && p.Name != "ClassInfo"))
            {
                Control editor = CreateEditor(obj, p);
                if (editor == null) continue;
                table.Controls.Add(new Label { Text = p.Name + ":", AutoSize = true, Anchor = AnchorStyles.Left });
                table.Controls.Add(editor);
            }
            var toolbar = new ToolStrip();
            var save = new ToolStripButton("Save");
            save.Click += (s, e) => { objectSpace.CommitChanges(); };
            var close = new ToolStripButton("Close");
            close.Click += (s, e) => Close();
            Controls.Add(table);
            Controls.Add(toolbar);
            DetailView view = application.CreateDetailView(objectSpace, obj);
            window = new Window(application, TemplateContext.View, false, WinControllers.Create(application, typeof(ViewController)));
            window.SetView(view);
            view.SetControl(table);
            WinControllers.FillToolbar(toolbar, window, null);
            toolbar.Items.Insert(0, close);
            toolbar.Items.Insert(0, save);
            FormClosed += (s, e) => window.Dispose();
        }

        /// <summary>An editor that shows the property and writes a change back to the object.</summary>
        private Control CreateEditor(object obj, PropertyInfo p)
        {
            Type t = Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType;
            bool readOnly = !p.CanWrite || p.GetSetMethod() == null;
            object value;
            try { value = p.GetValue(obj, null); } catch (Exception) { return null; }
            void Write(object v) { try { p.SetValue(obj, v, null); } catch (Exception ex) { MessageBox.Show((ex.InnerException ?? ex).Message, p.Name); } }
            if (t == typeof(bool))
            {
                var c = new CheckBox { Checked = value is bool b && b, Enabled = !readOnly };
                c.CheckedChanged += (s, e) => Write(c.Checked);
                return c;
            }
            if (t == typeof(DateTime))
            {
                var c = new DateTimePicker { Enabled = !readOnly, Width = 200 };
                if (value is DateTime d && d >= DateTimePicker.MinimumDateTime && d <= DateTimePicker.MaximumDateTime) c.Value = d;
                c.ValueChanged += (s, e) => Write(c.Value);
                return c;
            }
            if (t.IsEnum)
            {
                var c = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Enabled = !readOnly, Width = 250 };
                c.Items.AddRange(Enum.GetNames(t));
                if (value != null) c.SelectedItem = value.ToString();
                c.SelectedIndexChanged += (s, e) => Write(Enum.Parse(t, (string)c.SelectedItem));
                return c;
            }
            if (t == typeof(string) || t.IsPrimitive || t == typeof(decimal) || t == typeof(Guid))
            {
                var c = new TextBox { Text = Convert.ToString(value), ReadOnly = readOnly, Width = 380 };
                c.Validated += (s, e) =>
                {
                    if (readOnly) return;
                    try { Write(t == typeof(string) ? c.Text : t == typeof(Guid) ? (object)new Guid(c.Text) : Convert.ChangeType(c.Text, t)); }
                    catch (FormatException) { c.Text = Convert.ToString(p.GetValue(obj, null)); }
                };
                return c;
            }
            if (typeof(IEnumerable).IsAssignableFrom(t))
            {
                var list = value as IEnumerable;
                var grid = new XtraGrid.GridControl { Height = 160, Width = 420 };
                grid.MainView = new XtraGrid.Views.Grid.GridView();
                grid.DataSource = list?.Cast<object>().ToList();
                return grid;
            }
            if (t.IsClass && XafTypesInfo.Instance.FindTypeInfo(t).IsPersistent)
            {
                // A lookup over the objects of the referenced class.
                var c = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Enabled = !readOnly, Width = 380 };
                c.Items.Add("");
                IList all = null;
                try { all = objectSpace.GetObjects(t, null); } catch (Exception) { }
                if (all != null) foreach (object o in all) c.Items.Add(o);
                if (value != null && !c.Items.Contains(value)) c.Items.Add(value);
                c.SelectedItem = value ?? "";
                c.SelectionChangeCommitted += (s, e) => Write(c.SelectedItem is string ? null : c.SelectedItem);
                return c;
            }
            return null;
        }
    }
}

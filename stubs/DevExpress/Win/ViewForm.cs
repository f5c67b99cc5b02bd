// Stand-in for the vendor application framework's Windows templates (DevExpress.ExpressApp.Win
// .Templates): the frame template (a toolbar of the frame's actions over the view's control), the
// window of a view, and the dialog (OK/Cancel of its dialog controller).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.SystemModule;

namespace DevExpress.ExpressApp.Win
{
    /// <summary>
    /// Shows a frame: a toolbar with the active actions of its controllers that fit its view
    /// (grouped by category; a single choice action as a drop-down of its items, a parametrized
    /// action as a text box with a button), and the view's control below.
    /// </summary>
    public class FrameTemplate : UserControl, IWinFrameTemplate
    {
        private static readonly string[] HiddenCategories = { "PopupActions", "ViewsNavigation", "ListView" };
        /// <summary>
        /// This stub puts the actions on a plain WinForms ToolStrip, unlike XAF's Windows
        /// templates, which place them in action containers on DevExpress bars or a ribbon.
        /// </summary>
        private readonly ToolStrip toolbar = new ToolStrip { Dock = DockStyle.Top, GripStyle = ToolStripGripStyle.Hidden, Name = "Toolbar", LayoutStyle = ToolStripLayoutStyle.Flow };
        private readonly Panel host = new Panel { Dock = DockStyle.Fill, Name = "ViewHost" };
        private readonly bool nested;
        private bool rebuildPending;
        private View shownView;
        private readonly HashSet<object> watched = new HashSet<object>();

        public FrameTemplate(WinShowViewStrategy strategy, Frame frame, bool nested)
        {
            Strategy = strategy; Frame = frame; this.nested = nested;
            Controls.Add(host);
            Controls.Add(toolbar);
            frame.ViewChanged += (s, e) => ShowFrameView();
            HandleCreated += (s, e) => { if (rebuildPending) { rebuildPending = false; RebuildToolbar(); } };
            ShowFrameView();
        }

        public WinShowViewStrategy Strategy { get; }
        public Frame Frame { get; }
        public ToolStrip Toolbar { get { return toolbar; } }
        public event EventHandler ViewShown;

        private void ShowFrameView()
        {
            View view = Frame.View;
            if (view == shownView && view != null) { ScheduleRebuild(); return; }
            if (shownView != null)
            {
                shownView.SelectionChanged -= OnViewStateChanged;
                shownView.CurrentObjectChanged -= OnViewStateChanged;
            }
            host.Controls.Clear();
            shownView = view;
            if (view != null)
            {
                Control c = WinViews.CreateViewControl(view, Strategy);
                if (c != null) { c.Dock = DockStyle.Fill; host.Controls.Add(c); }
                view.SelectionChanged += OnViewStateChanged;
                view.CurrentObjectChanged += OnViewStateChanged;
            }
            WatchActions();
            RebuildToolbar();
            ViewShown?.Invoke(this, EventArgs.Empty);
        }

        private void OnViewStateChanged(object sender, EventArgs e) { ScheduleRebuild(); }

        /// <summary>The toolbar follows the actions' and controllers' Active/Enabled states.</summary>
        private void WatchActions()
        {
            foreach (Controller c in Frame.Controllers)
            {
                if (watched.Add(c.Active)) c.Active.Changed += OnViewStateChanged;
                foreach (ActionBase a in c.Actions)
                {
                    if (watched.Add(a)) a.Executed += OnActionExecuted;
                    if (watched.Add(a.Active)) a.Active.Changed += OnViewStateChanged;
                    if (watched.Add(a.Enabled)) a.Enabled.Changed += OnViewStateChanged;
                }
            }
        }

        /// <summary>After an action ran, the detail view shows its object's values again (the action may have changed them).</summary>
        private void OnActionExecuted(object sender, ActionBaseEventArgs e)
        {
            if (Frame.View is DetailView dv && dv.IsControlCreated && !dv.IsDisposed)
            {
                WinViews.ReadValues(dv);
                WinViews.ApplyAppearance(dv);
            }
            ScheduleRebuild();
        }

        public void ScheduleRebuild()
        {
            if (rebuildPending) return;
            rebuildPending = true;
            if (!IsHandleCreated) return;
            BeginInvoke((MethodInvoker)(() => { rebuildPending = false; if (!IsDisposed) RebuildToolbar(); }));
        }

        /// <summary>The actions shown for the frame's view now.</summary>
        public IEnumerable<ActionBase> VisibleActions()
        {
            View view = Frame.View;
            foreach (ActionBase a in Frame.Controllers.Where(c => c.Active).SelectMany(c => c.Actions))
            {
                if (HiddenCategories.Contains(a.Category)) continue;
                if (!a.Fits(view) || !PlacedOn(a, view)) continue;
                if (a is SingleChoiceAction sc && !sc.Items.Any(i => i.Active)) continue;
                if (Frame.Context == TemplateContext.PopupWindow && view is DetailView && a.Controller?.GetType().Assembly == typeof(Frame).Assembly) continue;
                if (nested && a.Category == "RecordsNavigation") continue;
                yield return a;
            }
        }

        private static readonly System.Runtime.CompilerServices.ConditionalWeakTable<object, ILookup<string, string>> containers = new System.Runtime.CompilerServices.ConditionalWeakTable<object, ILookup<string, string>>();

        /// <summary>An action whose category the model gives an action container in views (an ActionContainerViewItem's ActionContainer)
        /// shows on those views only; the model holds no layouts, so an action of another category keeps its place on the toolbar.</summary>
        private bool PlacedOn(ActionBase a, View view)
        {
            Model.IModelApplication model = Frame.Application?.Model;
            if (model == null || string.IsNullOrEmpty(a.Category)) return true;
            ILookup<string, string> places = containers.GetValue(model, m => model.Views.OfType<Model.IModelDetailView>()
                .SelectMany(v => v.Items.Cast<Model.IModelNode>().Select(i => new { View = v.Id, Container = i.GetValue<string>("ActionContainer") }))
                .Where(x => !string.IsNullOrEmpty(x.Container)).ToLookup(x => x.Container, x => x.View));
            return !places.Contains(a.Category) || places[a.Category].Contains(view?.Id);
        }

        public void RebuildToolbar()
        {
            View view = Frame.View;
            toolbar.SuspendLayout();
            toolbar.Items.Clear();
            string category = null;
            // Here the toolbar order comes from a fixed list of categories. In XAF, each
            // template's action containers decide which action categories are shown and where they
            // appear.
            foreach (ActionBase a in VisibleActions().OrderBy(a => CategoryOrder(a.Category)))
            {
                if (category != null && a.Category != category) toolbar.Items.Add(new ToolStripSeparator());
                category = a.Category;
                bool enabled = a.Enabled && a.SelectionFits(view);
                foreach (ToolStripItem item in ItemsFor(a)) { item.Enabled = enabled; item.ToolTipText = a.ToolTip; toolbar.Items.Add(item); }
            }
            toolbar.Visible = toolbar.Items.Count > 0;
            toolbar.ResumeLayout();
        }

        private static int CategoryOrder(string category)
        {
            string[] order = { "ObjectsCreation", "Save", "Edit", "RecordEdit", "UndoRedo", "View", "Link", "Filters", "FullTextSearch", "RecordsNavigation" };
            int i = Array.IndexOf(order, category);
            return i < 0 ? order.Length : i;
        }

        private IEnumerable<ToolStripItem> ItemsFor(ActionBase a)
        {
            string caption = string.IsNullOrEmpty(a.Caption) ? a.Id : a.Caption;
            if (a is SingleChoiceAction sc)
            {
                var items = sc.Items.Where(i => i.Active).ToList();
                if (items.Count <= 1 && items.All(i => i.Items.Count == 0))
                {
                    var b = new ToolStripButton(caption) { Name = a.Id, Tag = a };
                    b.Click += (s, e) => WinActions.Run(a, this, items.FirstOrDefault());
                    yield return b;
                    yield break;
                }
                var d = new ToolStripDropDownButton(caption) { Name = a.Id, Tag = a };
                foreach (ChoiceActionItem i in items) d.DropDownItems.Add(MenuItemFor(sc, i));
                yield return d;
            }
            else if (a is ParametrizedAction pa)
            {
                yield return new ToolStripLabel(caption);
                var box = new ToolStripTextBox { Name = a.Id, Tag = a, Text = Convert.ToString(pa.Value) };
                if (!string.IsNullOrEmpty(pa.NullValuePrompt)) box.ToolTipText = pa.NullValuePrompt;
                var go = new ToolStripButton("Go") { Name = a.Id + "_Go", Tag = a };
                EventHandler run = (s, e) =>
                {
                    object value = box.Text;
                    if (pa.ValueType != null && pa.ValueType != typeof(string))
                    {
                        try { value = string.IsNullOrEmpty(box.Text) ? null : Convert.ChangeType(box.Text, Nullable.GetUnderlyingType(pa.ValueType) ?? pa.ValueType); }
                        catch (Exception ex) { WinActions.ShowError(ex, this); return; }
                    }
                    WinActions.Run(a, this, value);
                };
                go.Click += run;
                box.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) { e.SuppressKeyPress = true; run(s, e); } };
                yield return box;
                yield return go;
            }
            else
            {
                var b = new ToolStripButton(caption) { Name = a.Id, Tag = a };
                b.Click += (s, e) => WinActions.Run(a, this);
                yield return b;
            }
        }

        private ToolStripMenuItem MenuItemFor(SingleChoiceAction a, ChoiceActionItem item)
        {
            var m = new ToolStripMenuItem(item.Caption ?? item.Id) { Name = item.Id, Tag = item, Enabled = item.Enabled, Checked = a.ItemType == SingleChoiceActionItemType.ItemIsMode && a.SelectedItem == item };
            var children = item.Items.Where(i => i.Active).ToList();
            if (children.Count > 0) foreach (ChoiceActionItem c in children) m.DropDownItems.Add(MenuItemFor(a, c));
            else m.Click += (s, e) => WinActions.Run(a, this, item);
            return m;
        }
    }

    /// <summary>
    /// The window of a view (a frame template filling the form); as a dialog it has the OK and
    /// Cancel buttons of its dialog controller. Closing a changed root detail view or editable list asks whether to save.
    /// </summary>
    public class ViewForm : Form, IWinFrameTemplate
    {
        private readonly DialogController dialog;

        public ViewForm(WinShowViewStrategy strategy, Window window, DialogController dialog)
        {
            Frame = window; this.dialog = dialog;
            window.Template = this;
            Size = new Size(800, 600);
            StartPosition = FormStartPosition.CenterParent;
            Template = new FrameTemplate(strategy, window, false) { Dock = DockStyle.Fill };
            Controls.Add(Template);
            if (dialog != null)
            {
                var buttons = new FlowLayoutPanel { FlowDirection = FlowDirection.RightToLeft, Dock = DockStyle.Bottom, Height = 36, Name = "DialogButtons" };
                var cancel = new Button { Text = dialog.CancelAction.Caption ?? "Cancel", Name = "Cancel", AutoSize = true };
                var ok = new Button { Text = dialog.AcceptAction.Caption ?? "OK", Name = "OK", AutoSize = true };
                ok.Click += (s, e) => { if (dialog.AcceptAction.Active && dialog.AcceptAction.Enabled) WinActions.Run(dialog.AcceptAction, this); };
                cancel.Click += (s, e) => WinActions.Run(dialog.CancelAction, this);
                buttons.Controls.Add(cancel);
                buttons.Controls.Add(ok);
                Controls.Add(buttons);
                AcceptButton = null;
                CancelButton = cancel;
                Size = new Size(700, 500);
            }
            Template.ViewShown += (s, e) => UpdateCaption();
            UpdateCaption();
            FormClosing += OnClosing;
        }

        public Frame Frame { get; }
        public FrameTemplate Template { get; }

        private void UpdateCaption()
        {
            View v = Frame.View;
            string text = v?.Caption ?? "";
            if (v is DetailView && v.CurrentObject != null) { string o = Convert.ToString(v.CurrentObject); if (!string.IsNullOrEmpty(o) && o != v.CurrentObject.GetType().FullName) text += " - " + o; }
            Text = text;
        }

        private void OnClosing(object sender, FormClosingEventArgs e)
        {
            if (dialog == null && e.CloseReason == CloseReason.UserClosing) e.Cancel = !SaveAsked(Frame, this, Text);
        }

        /// <summary>Leaving a changed root detail view or editable list (model AllowEdit) asks whether to save: false where the user stays.</summary>
        internal static bool SaveAsked(Frame frame, Form owner, string caption)
        {
            View v = frame.View;
            if (!(v is DetailView || (v is ListView && v.Model?.GetValue<bool>("AllowEdit") == true)) || !v.IsRoot || v.ObjectSpace == null || !v.ObjectSpace.IsModified) return true;
            var answer = MessageBox.Show(owner, "Do you want to save changes?", caption, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
            if (answer == DialogResult.Cancel) return false;
            if (answer == DialogResult.No) { v.ObjectSpace.Rollback(); return true; }
            var save = frame.GetController<ModificationsController>()?.SaveAction;
            if (save == null) { v.ObjectSpace.CommitChanges(); return true; }
            try { save.DoExecute(); return true; }
            catch (Exception ex) { WinActions.ShowError(ex, owner); return false; }
        }
    }
}

// Stand-in for the vendor application framework's Windows side (DevExpress.ExpressApp.Win): how
// the Windows application shows views. Views replace the view of the current window, open in a
// new window, or open in a modal dialog; actions run from the toolbars (asking their confirmation
// first) and a view an action puts in its ShowViewParameters is shown; a PopupWindowShowAction
// opens its view in a dialog with OK/Cancel.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.SystemModule;

namespace DevExpress.ExpressApp.Win
{
    public partial class WinApplication
    {
        private bool logOffRequested;
        private static bool errorsShown;

        public WinApplication() { ShowViewStrategy = new WinShowViewStrategy(this); }

        /// <summary>The Windows controllers: the framework's web controllers, dialog controllers (given to dialogs only) and controllers replaced by a descendant stay out.</summary>
        protected override IEnumerable<Type> SelectControllerTypes(List<Type> types)
        {
            var own = types.Where(t => !IsWebType(t) && !typeof(DialogController).IsAssignableFrom(t)).ToList();
            return own.Where(t => !own.Any(o => o != t && o.IsSubclassOf(t)));
        }

        private static bool IsWebType(Type t)
        {
            string ns = t.Namespace ?? "";
            return t.Assembly == typeof(XafApplication).Assembly && (ns.StartsWith("DevExpress.ExpressApp.Web") || ns.EndsWith(".Web") || ns.Contains(".Web."));
        }

        /// <summary>A detail view whose items are the Windows property editors.</summary>
        public override DetailView CreateDetailView(IObjectSpace objectSpace, string detailViewId, bool isRoot, object obj)
        {
            DetailView view = base.CreateDetailView(objectSpace, detailViewId, isRoot, obj);
            WinViews.UseWindowsEditors(view);
            return view;
        }

        internal override DetailView CreateNestedDetailView(IObjectSpace objectSpace, string detailViewId, Type objectType, object obj)
        {
            DetailView view = base.CreateNestedDetailView(objectSpace, detailViewId, objectType, obj);
            WinViews.UseWindowsEditors(view);
            return view;
        }

        /// <summary>A list view shown in the grid list editor.</summary>
        public override ListView CreateListView(string listViewId, CollectionSourceBase collectionSource, bool isRoot)
        {
            ListView view = base.CreateListView(listViewId, collectionSource, isRoot);
            if (view.Editor == null) view.Editor = CreateListEditor(view);
            return view;
        }

        /// <summary>The list view's editor; a model that names none then names the one made (its default, which controllers compare).</summary>
        private static DevExpress.ExpressApp.Editors.ListEditor CreateListEditor(ListView view)
        {
            var editor = ChooseListEditor(view);
            if (view.Model != null && view.Model.EditorType == null) view.Model.EditorType = editor.GetType();
            return editor;
        }

        /// <summary>The list editor the model names (EditorType), a tree for tree node classes, the scheduler for events, else the grid.</summary>
        private static DevExpress.ExpressApp.Editors.ListEditor ChooseListEditor(ListView view)
        {
            Type editorType = null;
            try { editorType = view.Model?.GetValue<Type>("EditorType"); } catch (Exception) { }
            if (editorType != null && typeof(DevExpress.ExpressApp.Editors.ListEditor).IsAssignableFrom(editorType) && editorType != typeof(Win.Editors.GridListEditor))
                // the constructor by its declared parameter: the model node is a proxy the binder does not match
                try { return (DevExpress.ExpressApp.Editors.ListEditor)editorType.GetConstructor(new[] { typeof(DevExpress.ExpressApp.Model.IModelListView) }).Invoke(new object[] { view.Model }); }
                catch (Exception e) { Console.Error.WriteLine("List editor " + editorType + ": " + e.Message); }
            if (editorType == null && typeof(DevExpress.Persistent.Base.General.ITreeNode).IsAssignableFrom(view.ObjectTypeInfo?.Type))
                return new DevExpress.ExpressApp.TreeListEditors.Win.TreeListEditor(view.Model);
            if (editorType == null && typeof(DevExpress.Persistent.Base.General.IEvent).IsAssignableFrom(view.ObjectTypeInfo?.Type))
                return new DevExpress.ExpressApp.Scheduler.Win.SchedulerListEditor(view.Model) { ListView = view };
            // the cells are typed into where the model lets the list view edit (AllowEdit)
            return new Win.Editors.GridListEditor(view.Model) { ListView = view, ObjectSpace = view.ObjectSpace, AllowEdit = view.Model?.GetValue<bool>("AllowEdit") == true };
        }

        /// <summary>Logs off: the main window closes and the logon window is shown again.</summary>
        public void LogOffAndShowLogon()
        {
            logOffRequested = true;
            MainWindow?.Close();
        }
    }

    /// <summary>Shows views in the Windows forms of the stand-in (main window, view windows, dialogs).</summary>
    public class WinShowViewStrategy : ShowViewStrategyBase
    {
        private readonly HashSet<ActionBase> hooked = new HashSet<ActionBase>();
        private readonly Dictionary<ActionBase, Frame> frameOf = new Dictionary<ActionBase, Frame>();

        private readonly System.Runtime.CompilerServices.ConditionalWeakTable<View, ListView> sourceLists = new System.Runtime.CompilerServices.ConditionalWeakTable<View, ListView>();

        public WinShowViewStrategy(XafApplication application) : base(application) { }

        /// <summary>The list a detail view was opened from (for Previous/Next), if any.</summary>
        public ListView SourceListOf(View view) { return view != null && sourceLists.TryGetValue(view, out ListView lv) && !lv.IsDisposed ? lv : null; }

        /// <summary>After an action of the frame runs, the view it asks for is shown.</summary>
        public void Attach(Frame frame)
        {
            foreach (ActionBase a in frame.Controllers.SelectMany(c => c.Actions).ToList())
            {
                frameOf[a] = frame;
                if (!hooked.Add(a)) continue;
                a.Executed += OnActionExecuted;
            }
            // the actions stay hooked: one whose handler closed its own view still shows the view it asks for
            frame.Disposed += (s, e) => { foreach (var a in frameOf.Where(kv => kv.Value == frame).Select(kv => kv.Key).ToList()) frameOf.Remove(a); };
        }

        private void OnActionExecuted(object sender, ActionBaseEventArgs e)
        {
            if (e.ShowViewParameters.CreatedView == null) return;
            frameOf.TryGetValue(e.Action, out Frame frame);
            ShowView(e.ShowViewParameters, new ShowViewSource(frame ?? e.Action.Frame, e.Action));
        }

        private Form OwnerForm(Frame frame)
        {
            Control c = (frame as Window)?.Template as Control ?? ((frame as NestedFrame)?.ViewItem?.View?.Control as Control);
            Form f = c?.FindForm();
            // a window that is closing (an action closed its view as it opened another) owns no new window, or that would close with it
            if (f == null || f.IsDisposed || (frame as WinWindow)?.IsClosePending == true) f = Application.MainWindow?.Template as Form;
            return f;
        }

        public override void ShowView(ShowViewParameters parameters, ShowViewSource source)
        {
            View view = parameters?.CreatedView;
            if (view == null) return;
            Frame from = source?.SourceFrame;
            bool modal = parameters.TargetWindow == TargetWindow.NewModalWindow || (view is DetailView && !view.IsRoot);
            if (!modal && parameters.TargetWindow == TargetWindow.Current && from is Window current && current.Template is IWinFrameTemplate)
            {
                View old = current.View;
                ListView oldSource = SourceListOf(old);
                if (oldSource != null && view is DetailView) sourceLists.Add(view, oldSource);
                // a view the navigation opens gets view controllers of its own, as in a window (tab) of its own: what the
                // last view's controllers switched off (New, Delete) stays with them
                if (current.IsMain && source.SourceAction?.Controller is ShowNavigationItemController) current.RenewViewControllers(Application.CreateControllers(typeof(ViewController)));
                foreach (Controller c in parameters.Controllers) current.RegisterController(c);
                current.SetView(view);
                Attach(current);
                DisposeView(old);
                return;
            }
            var controllers = Application.CreateControllers(typeof(Controller));
            controllers.AddRange(parameters.Controllers);
            DialogController dialog = controllers.OfType<DialogController>().FirstOrDefault();
            if (modal && dialog == null) { dialog = new DialogController(); dialog.CancelAction.Caption = "Close"; controllers.Add(dialog); }
            if (view is DetailView && from?.View is ListView sourceList) sourceLists.Add(view, sourceList);
            var window = new WinWindow(Application, modal ? TemplateContext.PopupWindow : TemplateContext.View, false, controllers.ToArray());
            Attach(window);
            window.SetView(view);
            RefreshSourceOnCommit(from?.View as ListView, view);
            var form = new ViewForm(this, window, dialog);
            if (dialog != null)
            {
                dialog.AcceptAction.Execute += (s, e) =>
                {
                    View v = window.View;
                    if (dialog.SaveOnAccept && v != null && v.IsRoot && v.ObjectSpace != null && v.ObjectSpace.IsModified && v.ObjectTypeInfo != null && v.ObjectTypeInfo.IsPersistent)
                        v.ObjectSpace.CommitChanges();
                    form.DialogResult = DialogResult.OK; form.Close();
                };
                dialog.CancelAction.Execute += (s, e) => form.Close();
            }
            Form owner = OwnerForm(from);
            if (modal)
            {
                form.ShowDialog(owner);
                // the new object of a nested list whose window closes without OK leaves nothing: out of the list, dropped from the object space
                if (form.DialogResult != DialogResult.OK && source?.SourceAction?.Controller is NewObjectViewController && from?.View is ListView nested && nested.CollectionSource is PropertyCollectionSource pcs) { pcs.Remove(view.CurrentObject); view.ObjectSpace.Delete(view.CurrentObject); }
                window.Dispose(); DisposeView(view); form.Dispose();
                WinWindow.ClosePending();
                if (from?.View is ListView lv && !lv.IsDisposed) lv.Refresh();
            }
            else
            {
                form.FormClosed += (s, e) => { window.Dispose(); DisposeView(view); };
                form.Show(owner);
            }
        }

        /// <summary>When the shown view saves, the list it was opened from reads its objects again.</summary>
        private static void RefreshSourceOnCommit(ListView source, View shown)
        {
            if (source == null || shown.ObjectSpace == null || shown.ObjectSpace == source.ObjectSpace) return;
            EventHandler handler = null;
            handler = (s, e) =>
            {
                if (source.IsDisposed) { shown.ObjectSpace.Committed -= handler; return; }
                source.ObjectSpace.Refresh();
                source.Refresh();
            };
            shown.ObjectSpace.Committed += handler;
        }

        internal static void DisposeView(View view)
        {
            if (view == null || view.IsDisposed) return;
            view.SaveModel(); // the view's layout (a list's column widths) goes to the model as its window closes
            bool ownsSpace = view.IsRoot;
            if (view.Control is Control c && !c.IsDisposed)
            {
                c.Parent?.Controls.Remove(c);
                SuspendAll(c);
                c.Dispose();
            }
            view.Dispose();
            if (ownsSpace) try { view.ObjectSpace?.Dispose(); } catch (Exception) { }
        }

        private static void SuspendAll(Control c) { c.SuspendLayout(); foreach (Control child in c.Controls) SuspendAll(child); }

        /// <summary>Opens the view of a PopupWindowShowAction in a modal dialog: OK runs Execute, then saves (and closes unless it says not to), Cancel closes.</summary>
        public void ShowPopupWindow(PopupWindowShowAction action, Frame source)
        {
            var dialog = new DialogController();
            CustomizePopupWindowParamsEventArgs args = action.GetPopupWindowParams(dialog);
            if (args.View == null) return;
            dialog = args.DialogController ?? dialog;
            if (!string.IsNullOrEmpty(action.AcceptButtonCaption)) dialog.AcceptAction.Caption = action.AcceptButtonCaption;
            if (!string.IsNullOrEmpty(action.CancelButtonCaption)) dialog.CancelAction.Caption = action.CancelButtonCaption;
            var controllers = Application.CreateControllers(typeof(Controller));
            controllers.Add(dialog);
            var window = new WinWindow(Application, TemplateContext.PopupWindow, false, controllers.ToArray());
            Attach(window);
            window.SetView(args.View);
            using (var form = new ViewForm(this, window, dialog))
            {
                if (!args.Size.IsEmpty) form.Size = args.Size;
                dialog.AcceptAction.Execute += (s, e) =>
                {
                    if (action.Accept(window, dialog)) { form.DialogResult = DialogResult.OK; form.Close(); }
                };
                dialog.CancelAction.Execute += (s, e) => { action.DoCancel(); form.Close(); };
                form.ShowDialog(OwnerForm(source));
            }
            WinWindow.ClosePending();
            View shown = window.View;
            window.Dispose();
            DisposeView(shown);
            if (source?.View is ListView lv && !lv.IsDisposed) lv.Refresh();
        }
    }

    /// <summary>A window of the Windows application: closing it while a dialog is open closes it once the dialog has closed.</summary>
    public class WinWindow : Window
    {
        private static readonly List<WinWindow> pending = new List<WinWindow>();
        public WinWindow(XafApplication application, TemplateContext context, bool isMain, params Controller[] controllers) : base(application, context, isMain, controllers) { }

        /// <summary>Whether the window waits to close until a dialog has closed.</summary>
        internal bool IsClosePending { get { return pending.Contains(this); } }

        /// <summary>Set while the view of the window is closing (View.Close): the main window then only drops the view.</summary>
        internal bool ViewClosing { get; set; }

        public override void Close()
        {
            if (ViewClosing && IsMain)
            {
                ViewClosing = false;
                View v = View;
                SetView(null);
                WinShowViewStrategy.DisposeView(v);
                return;
            }
            ViewClosing = false;
            if (UnderDialog) { if (!pending.Contains(this)) pending.Add(this); return; }
            base.Close();
        }

        /// <summary>Whether a dialog opened after the window's form is open (one the window was opened over does not keep it).</summary>
        private bool UnderDialog { get { var open = System.Windows.Forms.Application.OpenForms.Cast<Form>().ToList(); return open.Skip(open.IndexOf(Template as Form) + 1).Any(f => f.Modal && f != Template); } }

        internal static void ClosePending()
        {
            foreach (WinWindow w in pending.ToList())
            {
                if (w.UnderDialog) continue;
                pending.Remove(w);
                w.Close();
            }
        }
    }

    /// <summary>A form or control that shows a frame.</summary>
    public interface IWinFrameTemplate { Frame Frame { get; } }

    /// <summary>Runs actions as the toolbars and the grid ask: confirmation first, errors shown as messages.</summary>
    public static class WinActions
    {
        public static void Run(ActionBase action, Control owner, object parameter = null)
        {
            try
            {
                if (!string.IsNullOrEmpty(action.ConfirmationMessage) &&
                    MessageBox.Show(owner?.FindForm(), action.ConfirmationMessage, action.Caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes) return;
                if (action is SimpleAction s) s.DoExecute();
                else if (action is SingleChoiceAction sc) sc.DoExecute(parameter as ChoiceActionItem ?? sc.Items.FirstOrDefault(i => i.Active));
                else if (action is ParametrizedAction pa) pa.DoExecute(parameter);
                else if (action is PopupWindowShowAction pw)
                    ((action.Application?.ShowViewStrategy as WinShowViewStrategy) ?? new WinShowViewStrategy(action.Application)).ShowPopupWindow(pw, action.Frame);
            }
            catch (Exception e) { ShowError(e, owner); }
        }

        public static void ShowError(Exception e, Control owner = null)
        {
            while (e is System.Reflection.TargetInvocationException && e.InnerException != null) e = e.InnerException;
            Console.Error.WriteLine(e);
            MessageBox.Show(owner?.FindForm(), e.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
        }
    }
}

namespace DevExpress.ExpressApp
{
    public partial class Window
    {
        /// <summary>Raised for each action container the window's form shows (the navigation container of the main window).</summary>
        public event EventHandler<ProcessActionContainerEventArgs> ProcessActionContainer;
        internal void OnProcessActionContainer(object container) { ProcessActionContainer?.Invoke(this, new ProcessActionContainerEventArgs(container)); }
    }
}

namespace DevExpress.ExpressApp.Actions
{
    public partial class PopupWindowShowAction
    {
        /// <summary>Asks the controller for the popup's view, handing it the dialog controller to set up.</summary>
        internal CustomizePopupWindowParamsEventArgs GetPopupWindowParams(SystemModule.DialogController dialog)
        {
            var args = new CustomizePopupWindowParamsEventArgs(this, Application) { DialogController = dialog };
            CustomizePopupWindowParams?.Invoke(this, args);
            return args;
        }
    }
}

namespace DevExpress.ExpressApp.Win.SystemModule
{
    /// <summary>Log Off in the main window: logs the user off and shows the logon window again.</summary>
    public class LogoffController : WindowController
    {
        public LogoffController()
        {
            TargetWindowType = WindowType.Main;
            LogoffAction = new SimpleAction(this, "Logoff", "Security") { Caption = "Log Off", ConfirmationMessage = "Do you want to log off?" };
            LogoffAction.Execute += (s, e) => (Application as WinApplication)?.LogOffAndShowLogon();
        }
        public SimpleAction LogoffAction { get; }
    }
}

namespace DevExpress.ExpressApp.Win.SystemModule
{
    /// <summary>The Windows full-text search of list views: the filter controller's FullTextSearch action keeps the objects whose text members contain the value.</summary>
    public class FullTextSearchController : ViewController<ListView>
    {
        private ParametrizedAction action;

        protected override void OnActivated()
        {
            base.OnActivated();
            action = Frame?.GetController<FilterController>()?.FullTextFilterAction;
            if (action != null) action.Execute += OnSearch;
        }

        protected override void OnDeactivated()
        {
            if (action != null) action.Execute -= OnSearch;
            action = null;
            base.OnDeactivated();
        }

        private void OnSearch(object sender, ParametrizedActionExecuteEventArgs e)
        {
            CollectionSourceBase source = View?.CollectionSource;
            if (source == null) return;
            string text = Convert.ToString(e.ParameterCurrentValue);
            var members = View.ObjectTypeInfo.Members.Where(m => m.MemberType == typeof(string) && m.IsPersistent).Select(m => m.Name).ToList();
            if (string.IsNullOrEmpty(text) || members.Count == 0) { source.Criteria.Remove("FullTextSearch"); return; }
            string criteria = string.Join(" Or ", members.Select(m => "Contains([" + m + "], ?)"));
            source.Criteria["FullTextSearch"] = DevExpress.Data.Filtering.CriteriaOperator.Parse(criteria, members.Select(m => (object)text).ToArray());
        }
    }
}

namespace DevExpress.ExpressApp.Win.SystemModule
{
    /// <summary>The Windows side of the Validate action: checks the selected objects against the rules of every context and shows the outcome.</summary>
    public class ValidateAllContextsController : ViewController
    {
        private SimpleAction action;

        protected override void OnActivated()
        {
            base.OnActivated();
            action = Frame?.GetController<DevExpress.ExpressApp.Validation.AllContextsView.ShowAllContextsController>()?.Action;
            if (action != null) action.Execute += OnValidate;
        }

        protected override void OnDeactivated()
        {
            if (action != null) action.Execute -= OnValidate;
            action = null;
            base.OnDeactivated();
        }

        private void OnValidate(object sender, SimpleActionExecuteEventArgs e)
        {
            var result = DevExpress.Persistent.Validation.Validator.RuleSet.ValidateAllTargets(e.SelectedObjects, "*");
            string text = result.State == DevExpress.Persistent.Validation.ValidationState.Invalid ? result.GetFormattedErrorMessage() : "No validation errors.";
            MessageBox.Show((Frame as Window)?.Template as Form, text, action.Caption, MessageBoxButtons.OK,
                result.State == DevExpress.Persistent.Validation.ValidationState.Invalid ? MessageBoxIcon.Warning : MessageBoxIcon.Information);
        }
    }
}

namespace DevExpress.ExpressApp.Win.SystemModule
{
    /// <summary>The Windows side of Previous/Next of a detail view opened from a list: shows the list's previous or next object in the same window.</summary>
    public class WinRecordsNavigationController : ViewController<DetailView>
    {
        private RecordsNavigationController navigation;

        protected override void OnActivated()
        {
            base.OnActivated();
            navigation = Frame?.GetController<RecordsNavigationController>();
            if (navigation == null) return;
            navigation.PreviousObjectAction.Execute += OnPrevious;
            navigation.NextObjectAction.Execute += OnNext;
            int index = IndexInSource(out System.Collections.IList list);
            navigation.PreviousObjectAction.Enabled.SetItemValue("Position", index > 0);
            navigation.NextObjectAction.Enabled.SetItemValue("Position", index >= 0 && index < list.Count - 1);
        }

        protected override void OnDeactivated()
        {
            if (navigation != null) { navigation.PreviousObjectAction.Execute -= OnPrevious; navigation.NextObjectAction.Execute -= OnNext; }
            navigation = null;
            base.OnDeactivated();
        }

        private int IndexInSource(out System.Collections.IList list)
        {
            list = new object[0];
            ListView source = (Application?.ShowViewStrategy as WinShowViewStrategy)?.SourceListOf(View);
            if (source == null || View.CurrentObject == null) return -1;
            list = source.CollectionSource.List;
            object key = View.ObjectSpace.GetKeyValue(View.CurrentObject);
            for (int i = 0; i < list.Count; i++) if (Equals(source.ObjectSpace.GetKeyValue(list[i]), key)) return i;
            return -1;
        }

        private void OnPrevious(object sender, SimpleActionExecuteEventArgs e) { Move(-1, e); }
        private void OnNext(object sender, SimpleActionExecuteEventArgs e) { Move(1, e); }

        private void Move(int step, SimpleActionExecuteEventArgs e)
        {
            int index = IndexInSource(out System.Collections.IList list) + step;
            if (index < 0 || index >= list.Count) return;
            if (View.ObjectSpace.IsModified)
            {
                var answer = MessageBox.Show((Frame as Window)?.Template as Form, "Do you want to save changes?", View.Caption, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
                if (answer == DialogResult.Cancel) return;
                if (answer == DialogResult.Yes) Frame.GetController<ModificationsController>()?.SaveAction.DoExecute();
            }
            IObjectSpace os = Application.CreateObjectSpace();
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, os.GetObject(list[index]));
            e.ShowViewParameters.TargetWindow = TargetWindow.Current;
        }
    }
}

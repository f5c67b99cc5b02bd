// Stand-in for the vendor application framework (DevExpress.ExpressApp): frames, windows,
// controllers and their activation. Controllers are created per frame from the registered modules'
// assemblies and activated by their target object type, view type, view id and nesting.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.Utils;

namespace DevExpress.ExpressApp
{
    public enum ViewType { Any, ListView, DetailView, DashboardView }
    public enum WindowType { Any, Main, Child }
    public enum Nesting { Any, Root, Nested }
    public enum TemplateContext { Undefined, ApplicationWindow, View, PopupWindow, LookupWindow, LogonWindow, NestedFrame }

    public partial class Frame : IDisposable
    {
        private readonly List<Controller> controllers = new List<Controller>();

        public Frame(XafApplication application, TemplateContext context, params Controller[] controllers)
        {
            Application = application;
            Context = context;
            RegisterControllers(controllers);
        }

        private bool registering;

        /// <summary>Puts every controller in the frame, then gives each the frame, then activates the window controllers, so each finds the others.</summary>
        protected void RegisterControllers(IEnumerable<Controller> list)
        {
            registering = true;
            var added = list.Where(c => !controllers.Contains(c)).Distinct().ToList();
            controllers.AddRange(added);
            foreach (Controller c in added) c.SetFrame(this);
            registering = false;
            foreach (WindowController c in added.OfType<WindowController>()) c.UpdateActivity();
        }

        public XafApplication Application { get; }
        public TemplateContext Context { get; }
        public View View { get; private set; }
        public bool IsViewControllersActivation { get; private set; }
        public IEnumerable<Controller> Controllers { get { return controllers; } }

        public event EventHandler ViewChanged;
        public event EventHandler Disposed;

        public void RegisterController(Controller controller)
        {
            if (controllers.Contains(controller)) return;
            controllers.Add(controller);
            controller.SetFrame(this);
            if (!registering) (controller as WindowController)?.UpdateActivity();
        }

        /// <summary>Puts new view controllers in place of the frame's own, which are deactivated (all, before any leaves) and disposed.</summary>
        internal void RenewViewControllers(IEnumerable<Controller> fresh)
        {
            var old = controllers.OfType<ViewController>().ToList();
            foreach (ViewController vc in old) vc.SetView(null);
            foreach (ViewController vc in old) { controllers.Remove(vc); vc.Dispose(); }
            RegisterControllers(fresh);
        }

        public T GetController<T>() where T : Controller { return controllers.OfType<T>().FirstOrDefault(); }
        public Controller GetController(Type type) { return controllers.FirstOrDefault(type.IsInstanceOfType); }

        public virtual void SetView(View view)
        {
            foreach (ViewController vc in controllers.OfType<ViewController>()) vc.SetView(null);
            View = view;
            if (view != null) view.Frame = this;
            IsViewControllersActivation = true;
            foreach (ViewController vc in controllers.OfType<ViewController>()) vc.SetView(view);
            IsViewControllersActivation = false;
            ViewChanged?.Invoke(this, EventArgs.Empty);
        }

        public IEnumerable<ActionBase> Actions { get { return controllers.Where(c => c.Active).SelectMany(c => c.Actions); } }

        public virtual void Dispose()
        {
            SetView(null);
            foreach (Controller c in controllers.ToList()) c.Dispose();
            Disposed?.Invoke(this, EventArgs.Empty);
        }
    }

    public partial class Window : Frame
    {
        public Window(XafApplication application, TemplateContext context, bool isMain, params Controller[] controllers)
            : base(application, context) { IsMain = isMain; RegisterControllers(controllers); }
        public bool IsMain { get; }
        public object Template { get; set; }
        public virtual void Close() { (Template as System.Windows.Forms.Form)?.Close(); }
    }

    public partial class Controller : Component
    {
        private Frame frame;

        public Controller() { Active = new BoolList(); Active.Changed += (s, e) => OnActiveChanged(); }

        public ActionList Actions { get; } = new ActionList();
        public BoolList Active { get; }
        public string Name { get { return GetType().FullName; } }
        public Frame Frame { get { return frame; } }
        public XafApplication Application { get { return frame?.Application; } }
        public WindowType TargetWindowType { get; set; }

        public event EventHandler Activated;
        public event EventHandler Deactivated;
        public event EventHandler FrameAssigned;

        internal void SetFrame(Frame f)
        {
            frame = f;
            foreach (ActionBase a in Actions) a.Controller = this;
            OnFrameAssigned();
            FrameAssigned?.Invoke(this, EventArgs.Empty);
        }

        protected virtual void OnFrameAssigned() { }
        protected virtual void OnActivated() { Activated?.Invoke(this, EventArgs.Empty); }
        protected virtual void OnDeactivated() { Deactivated?.Invoke(this, EventArgs.Empty); }

        private bool wasActive;
        private void OnActiveChanged()
        {
            bool now = Active;
            if (now == wasActive) return;
            wasActive = now;
            if (now) OnActivated(); else OnDeactivated();
        }

        internal void Activate(bool on) { Active.SetItemValue("FrameAndView", on); }

        /// <summary>Lets designer-generated code hand the actions of its container over.</summary>
        protected void RegisterActions(IContainer container)
        {
            if (container == null) return;
            foreach (ActionBase a in container.Components.OfType<ActionBase>())
                if (!Actions.Contains(a)) Actions.Add(a);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && wasActive) Active.SetItemValue("FrameAndView", false);
            base.Dispose(disposing);
        }
    }

    public partial class WindowController : Controller
    {
        public WindowController() { Activate(false); }
        public Window Window { get { return Frame as Window; } }
        internal void UpdateActivity()
        {
            Activate(Window != null && (TargetWindowType == WindowType.Any || (TargetWindowType == WindowType.Main) == Window.IsMain));
        }
    }

    public partial class ViewController : Controller
    {
        public ViewController() { Activate(false); }

        public View View { get; private set; }
        public Type TargetObjectType { get; set; }
        public ViewType TargetViewType { get { return targetViewType; } set { targetViewType = value; typeOfView = null; } }
        private ViewType targetViewType;
        public string TargetViewId { get; set; }
        public Nesting TargetViewNesting { get; set; }
        /// <summary>The designer's view type filter (DetailView or ListView): the older name of TargetViewType, so the one set last decides, as on an action.</summary>
        public Type TypeOfView
        {
            get { return typeOfView; }
            set
            {
                typeOfView = value;
                targetViewType = DevExpress.ExpressApp.Actions.ActionBase.ViewTypeOf(value, targetViewType);
            }
        }
        private Type typeOfView;
        public IObjectSpace ObjectSpace { get { return View?.ObjectSpace; } }

        public event EventHandler ViewControlsCreated;

        internal void SetView(View view)
        {
            if (View != null)
            {
                View.ControlsCreated -= OnViewControlsCreatedHandler;
                Activate(false);
            }
            View = view;
            if (view == null) return;
            Activate(Fits(view));
            view.ControlsCreated += OnViewControlsCreatedHandler;
            if (Active && view.IsControlCreated) OnViewControlsCreated();
        }

        private void OnViewControlsCreatedHandler(object sender, EventArgs e)
        {
            if (Active) OnViewControlsCreated();
        }

        protected virtual void OnViewControlsCreated() { ViewControlsCreated?.Invoke(this, EventArgs.Empty); }

        /// <summary>Whether the view is one that this controller targets.</summary>
        public bool Fits(View view)
        {
            if (TargetObjectType != null && (view.ObjectTypeInfo == null || !TargetObjectType.IsAssignableFrom(view.ObjectTypeInfo.Type))) return false;
            if (TypeOfView != null && !TypeOfView.IsInstanceOfType(view)) return false;
            if (TargetViewType == ViewType.ListView && !(view is ListView)) return false;
            if (TargetViewType == ViewType.DetailView && !(view is DetailView)) return false;
            if (TargetViewType == ViewType.DashboardView && !(view is DashboardView)) return false;
            if (!string.IsNullOrEmpty(TargetViewId) && !TargetViewId.Split(';').Select(s => s.Trim()).Contains(view.Id)) return false;
            if (TargetViewNesting == Nesting.Root && !view.IsRoot) return false;
            if (TargetViewNesting == Nesting.Nested && view.IsRoot) return false;
            return true;
        }
    }

    public class ViewController<TView> : ViewController where TView : View
    {
        public ViewController()
        {
            if (typeof(ListView).IsAssignableFrom(typeof(TView))) TargetViewType = ViewType.ListView;
            else if (typeof(DetailView).IsAssignableFrom(typeof(TView))) TargetViewType = ViewType.DetailView;
            else if (typeof(DashboardView).IsAssignableFrom(typeof(TView))) TargetViewType = ViewType.DashboardView;
        }
        public new TView View { get { return base.View as TView; } }
    }

    public class ObjectViewController<TView, TObject> : ViewController<TView> where TView : View
    {
        public ObjectViewController() { TargetObjectType = typeof(TObject); }
    }
}

namespace DevExpress.ExpressApp.Utils
{
    /// <summary>A set of named switches that is true only while all of them are true.</summary>
    public class BoolList
    {
        private readonly Dictionary<string, bool> items = new Dictionary<string, bool>();
        public event EventHandler Changed;

        public bool this[string key]
        {
            get { return !items.TryGetValue(key, out bool v) || v; }
            set { SetItemValue(key, value); }
        }

        public void SetItemValue(string key, bool value)
        {
            items[key] = value;
            Changed?.Invoke(this, EventArgs.Empty);
        }

        public void RemoveItem(string key) { if (items.Remove(key)) Changed?.Invoke(this, EventArgs.Empty); }
        public bool Contains(string key) { return items.ContainsKey(key); }
        public IEnumerable<string> GetKeys() { return items.Keys; }
        /// <summary>
        /// Items are always combined with And, so one false switch makes the whole list false and
        /// an empty list gives true. This stub has no Or mode and no other result for an empty
        /// list, unlike the framework's BoolList, which can be built with an Or operator and a
        /// default value.
        /// </summary>
        public bool ResultValue { get { return items.Values.All(v => v); } }
        public static implicit operator bool(BoolList list) { return list.ResultValue; }
        public static bool operator ==(BoolList list, bool value) { return list?.ResultValue == value; }
        public static bool operator !=(BoolList list, bool value) { return !(list == value); }
        public override bool Equals(object obj) { return ReferenceEquals(this, obj) || (obj is bool b && ResultValue == b); }
        public override int GetHashCode() { return base.GetHashCode(); }
        public override string ToString() { return ResultValue.ToString(); }
    }
}

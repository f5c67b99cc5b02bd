// Stand-in for the vendor application framework (DevExpress.ExpressApp.Actions): the actions that
// controllers declare. The Windows and web sides show them and call DoExecute.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DevExpress.ExpressApp.Utils;

namespace DevExpress.ExpressApp.Actions
{
    /// <summary>
    /// Imitates the framework's action classes. An action built with an owner joins that
    /// controller's Actions list and keeps its display and targeting settings; TypeOfView and
    /// TargetViewType overwrite each other, so the one set last decides. DoExecute raises
    /// Executing, which a handler may cancel, then Execute with the view's current and selected
    /// objects, then Executed and ExecuteCompleted. Fits and SelectionFits judge from those
    /// settings whether an action applies to a view and its present selection. A
    /// PopupWindowShowAction asks handlers for its popup's view, and its Accept commits a modified
    /// persistent root detail view when the dialog's SaveOnAccept is set.
    /// </summary>
    public enum SelectionDependencyType { Independent, RequireSingleObject, RequireMultipleObjects }
    public enum ActionItemPaintStyle { Default, Caption, Image, CaptionAndImage }
    public enum TargetObjectsCriteriaMode { TrueAtLeastForOne, TrueForAll }
    public enum ActionMeaning { Unknown, Accept, Cancel }
    public enum SingleChoiceActionItemType { ItemIsMode, ItemIsOperation }

    public class ActionList : List<ActionBase>
    {
        /// <summary>The action of the given id, or null.</summary>
        public ActionBase this[string id] { get { return this.FirstOrDefault(a => a.Id == id); } }
    }

    public abstract partial class ActionBase : Component
    {
        protected ActionBase() { Active = new BoolList(); Enabled = new BoolList(); }
        protected ActionBase(IContainer container) : this() { container?.Add(this); }
        protected ActionBase(Controller owner, string id, string category) : this()
        {
            Id = id; Category = category; Caption = id;
            if (owner != null) { owner.Actions.Add(this); Controller = owner; }
        }

        public string Id { get; set; }
        public string Caption { get; set; }
        public string Category { get; set; }
        public string ToolTip { get; set; }
        public string ImageName { get; set; }
        public string ConfirmationMessage { get; set; }
        public string TargetViewId { get; set; }
        public string Shortcut { get; set; }
        /// <summary>The class of view the action is shown on (a View subclass), or null for any: the older name of
        /// TargetViewType, so the one set last decides (the designers set TargetViewType ListView, then TypeOfView DetailView).</summary>
        public Type TypeOfView
        {
            get { return typeOfView; }
            set
            {
                typeOfView = value;
                targetViewType = ViewTypeOf(value, targetViewType);
            }
        }
        private Type typeOfView;
        /// <summary>The view type a TypeOfView names (ListView or DetailView), else the one given.</summary>
        internal static ViewType ViewTypeOf(Type view, ViewType otherwise)
        {
            if (typeof(ListView).IsAssignableFrom(view)) return ViewType.ListView;
            if (typeof(DetailView).IsAssignableFrom(view)) return ViewType.DetailView;
            return otherwise;
        }
        /// <summary>Criteria the selected objects must fit for the action to be enabled.</summary>
        public string TargetObjectsCriteria { get; set; }
        public TargetObjectsCriteriaMode TargetObjectsCriteriaMode { get; set; }
        public ActionMeaning ActionMeaning { get; set; }
        public Type TargetObjectType { get; set; }
        public ViewType TargetViewType { get { return targetViewType; } set { targetViewType = value; typeOfView = null; } }
        private ViewType targetViewType;
        public Nesting TargetViewNesting { get; set; }
        public SelectionDependencyType SelectionDependencyType { get; set; }
        public ActionItemPaintStyle PaintStyle { get; set; }
        public object Tag { get; set; }
        public BoolList Active { get; }
        public BoolList Enabled { get; }
        public Controller Controller { get; set; }
        public Frame Frame { get { return Controller?.Frame; } }
        public XafApplication Application { get { return Controller?.Application; } }
        public View View { get { return Frame?.View; } }

        public event EventHandler<ActionBaseEventArgs> Executed;
        /// <summary>Raised before the action runs; a handler may cancel it.</summary>
        public event CancelEventHandler Executing;
        public event EventHandler<ActionBaseEventArgs> ExecuteCompleted;
        public event EventHandler ExecuteCanceled;

        /// <summary>Raises Executing; false when a handler cancelled.</summary>
        protected bool OnExecuting()
        {
            var e = new CancelEventArgs();
            Executing?.Invoke(this, e);
            if (e.Cancel) ExecuteCanceled?.Invoke(this, EventArgs.Empty);
            return !e.Cancel;
        }

        /// <summary>Whether the action is shown on the given view: its controller's target, then its own.</summary>
        public bool Fits(View view)
        {
            if (!Active || (Controller != null && !Controller.Active)) return false;
            if (view == null) return TargetObjectType == null && string.IsNullOrEmpty(TargetViewId);
            if (TypeOfView != null && !TypeOfView.IsInstanceOfType(view)) return false;
            if (TargetObjectType != null && (view.ObjectTypeInfo == null || !TargetObjectType.IsAssignableFrom(view.ObjectTypeInfo.Type))) return false;
            if (TargetViewType == ViewType.ListView && !(view is ListView)) return false;
            if (TargetViewType == ViewType.DetailView && !(view is DetailView)) return false;
            if (!string.IsNullOrEmpty(TargetViewId) && !TargetViewId.Split(';').Select(s => s.Trim()).Contains(view.Id)) return false;
            if (TargetViewNesting == Nesting.Root && !view.IsRoot) return false;
            if (TargetViewNesting == Nesting.Nested && view.IsRoot) return false;
            return true;
        }

        /// <summary>Whether the selection allows the action now.</summary>
        public bool SelectionFits(View view)
        {
            int n = view?.SelectedObjects.Count ?? 0;
            if (SelectionDependencyType == SelectionDependencyType.RequireSingleObject && n != 1) return false;
            if (SelectionDependencyType == SelectionDependencyType.RequireMultipleObjects && n < 1) return false;
            if (!string.IsNullOrEmpty(TargetObjectsCriteria) && n > 0)
            {
                var c = Data.Filtering.CriteriaOperator.Parse(TargetObjectsCriteria);
                var objects = view.SelectedObjects.Cast<object>();
                // a criteria naming a member the object lacks does not fit it
                Func<object, bool> fits = o => { try { return c.Fit(o); } catch (InvalidOperationException) { return false; } };
                return TargetObjectsCriteriaMode == TargetObjectsCriteriaMode.TrueForAll ? objects.All(fits) : objects.Any(fits);
            }
            return true;
        }

        protected void OnExecuted(ActionBaseEventArgs e) { Executed?.Invoke(this, e); ExecuteCompleted?.Invoke(this, e); }
    }

    public class ActionBaseEventArgs : EventArgs
    {
        public ActionBaseEventArgs(ActionBase action) { Action = action; }
        public ActionBase Action { get; }
        public ShowViewParameters ShowViewParameters { get; } = new ShowViewParameters();
    }

    public class SimpleActionExecuteEventArgs : ActionBaseEventArgs
    {
        public SimpleActionExecuteEventArgs(ActionBase action, object currentObject, System.Collections.IList selected) : base(action)
        {
            CurrentObject = currentObject; SelectedObjects = selected;
        }
        public object CurrentObject { get; }
        public System.Collections.IList SelectedObjects { get; }
    }

    public delegate void SimpleActionExecuteEventHandler(object sender, SimpleActionExecuteEventArgs e);

    public partial class SimpleAction : ActionBase
    {
        public SimpleAction() { }
        public SimpleAction(IContainer container) : base(container) { }
        public SimpleAction(Controller owner, string id, string category) : base(owner, id, category) { }
        public event SimpleActionExecuteEventHandler Execute;

        public void DoExecute()
        {
            if (!OnExecuting()) return;
            var args = new SimpleActionExecuteEventArgs(this, View?.CurrentObject, View?.SelectedObjects ?? new object[0]);
            Execute?.Invoke(this, args);
            OnExecuted(args);
        }
    }

    public class ChoiceActionItem
    {
        public ChoiceActionItem() { }
        public ChoiceActionItem(string caption, object data) { Caption = caption; Data = data; Id = caption; }
        public ChoiceActionItem(string id, string caption, object data) { Id = id; Caption = caption; Data = data; }
        public string Id { get; set; }
        public string Caption { get; set; }
        public object Data { get; set; }
        public string ImageName { get; set; }
        public string Shortcut { get; set; }
        public string ToolTip { get; set; }
        public ChoiceActionItemCollection Items { get; } = new ChoiceActionItemCollection();
        public BoolList Active { get; } = new BoolList();
        public BoolList Enabled { get; } = new BoolList();
    }

    public class ChoiceActionItemCollection : List<ChoiceActionItem>
    {
        public ChoiceActionItem FindItemByID(string id) { return this.FirstOrDefault(i => i.Id == id); }
    }

    public class SingleChoiceActionExecuteEventArgs : SimpleActionExecuteEventArgs
    {
        public SingleChoiceActionExecuteEventArgs(ActionBase action, object currentObject, System.Collections.IList selected, ChoiceActionItem item)
            : base(action, currentObject, selected) { SelectedChoiceActionItem = item; }
        public ChoiceActionItem SelectedChoiceActionItem { get; }
    }

    public delegate void SingleChoiceActionExecuteEventHandler(object sender, SingleChoiceActionExecuteEventArgs e);

    public partial class SingleChoiceAction : ChoiceActionBase
    {
        public SingleChoiceAction() { }
        public SingleChoiceAction(IContainer container) : base(container) { }
        public SingleChoiceAction(Controller owner, string id, string category) : base(owner, id, category) { }
        public ChoiceActionItem SelectedItem { get; set; }
        public SingleChoiceActionItemType ItemType { get; set; }
        public bool ShowItemsOnClick { get; set; }
        public event SingleChoiceActionExecuteEventHandler Execute;

        public void DoExecute(ChoiceActionItem item)
        {
            if (!OnExecuting()) return;
            SelectedItem = item;
            var args = new SingleChoiceActionExecuteEventArgs(this, View?.CurrentObject, View?.SelectedObjects ?? new object[0], item);
            Execute?.Invoke(this, args);
            OnExecuted(args);
        }
    }

    public class ParametrizedActionExecuteEventArgs : SimpleActionExecuteEventArgs
    {
        public ParametrizedActionExecuteEventArgs(ActionBase action, object currentObject, System.Collections.IList selected, object value)
            : base(action, currentObject, selected) { ParameterCurrentValue = value; }
        public object ParameterCurrentValue { get; }
    }

    public delegate void ParametrizedActionExecuteEventHandler(object sender, ParametrizedActionExecuteEventArgs e);

    public partial class ParametrizedAction : ActionBase
    {
        public ParametrizedAction() { }
        public ParametrizedAction(IContainer container) : base(container) { }
        public ParametrizedAction(Controller owner, string id, string category, Type valueType) : base(owner, id, category) { ValueType = valueType; }
        public Type ValueType { get; set; }
        public object Value { get; set; }
        public string NullValuePrompt { get; set; }
        public event ParametrizedActionExecuteEventHandler Execute;

        public void DoExecute(object value)
        {
            if (!OnExecuting()) return;
            Value = value;
            var args = new ParametrizedActionExecuteEventArgs(this, View?.CurrentObject, View?.SelectedObjects ?? new object[0], value);
            Execute?.Invoke(this, args);
            OnExecuted(args);
        }
    }

    public class CustomizePopupWindowParamsEventArgs : EventArgs
    {
        public CustomizePopupWindowParamsEventArgs(PopupWindowShowAction action, XafApplication application) { Action = action; Application = application; }
        public PopupWindowShowAction Action { get; }
        public XafApplication Application { get; }
        public View View { get; set; }
        public SystemModule.DialogController DialogController { get; set; }
        public bool IsSizeable { get; set; } = true;
        public System.Drawing.Size Size { get; set; }
    }

    public delegate void CustomizePopupWindowParamsEventHandler(object sender, CustomizePopupWindowParamsEventArgs e);

    public class PopupWindowShowActionExecuteEventArgs : SimpleActionExecuteEventArgs
    {
        public PopupWindowShowActionExecuteEventArgs(ActionBase action, object currentObject, System.Collections.IList selected, Window popupWindow)
            : base(action, currentObject, selected) { PopupWindow = popupWindow; }
        public Window PopupWindow { get; }
        public View PopupWindowView { get { return PopupWindow?.View; } }
        public System.Collections.IList PopupWindowViewSelectedObjects { get { return PopupWindowView?.SelectedObjects; } }
        public object PopupWindowViewCurrentObject { get { return PopupWindowView?.CurrentObject; } }
        public bool CanCloseWindow { get; set; } = true;
    }

    public delegate void PopupWindowShowActionExecuteEventHandler(object sender, PopupWindowShowActionExecuteEventArgs e);

    public partial class PopupWindowShowAction : ActionBase
    {
        public PopupWindowShowAction() { }
        public PopupWindowShowAction(IContainer container) : base(container) { }
        public PopupWindowShowAction(Controller owner, string id, string category) : base(owner, id, category) { }
        public string AcceptButtonCaption { get; set; }
        public string CancelButtonCaption { get; set; }
        public event CustomizePopupWindowParamsEventHandler CustomizePopupWindowParams;
        public event PopupWindowShowActionExecuteEventHandler Execute;
        public event EventHandler Cancel;

        /// <summary>Asks the controller for the popup's view (CustomizePopupWindowParams).</summary>
        public CustomizePopupWindowParamsEventArgs GetPopupWindowParams()
        {
            var args = new CustomizePopupWindowParamsEventArgs(this, Application);
            CustomizePopupWindowParams?.Invoke(this, args);
            return args;
        }

        /// <summary>Runs Execute for an accepted popup window; false when the handler keeps it open.</summary>
        public bool DoExecute(Window popupWindow)
        {
            if (!OnExecuting()) return false;
            var args = new PopupWindowShowActionExecuteEventArgs(this, View?.CurrentObject, View?.SelectedObjects ?? new object[0], popupWindow);
            Execute?.Invoke(this, args);
            OnExecuted(args);
            return args.CanCloseWindow;
        }

        public void DoCancel() { Cancel?.Invoke(this, EventArgs.Empty); }

        /// <summary>The accept button of the popup: Execute first, then (SaveOnAccept) what is left changed in its detail view is saved; false when the handler keeps it open.</summary>
        public bool Accept(Window popupWindow, SystemModule.DialogController dialog)
        {
            if (!DoExecute(popupWindow)) return false;
            View v = popupWindow.View;
            if (dialog.SaveOnAccept && v is DetailView && v.IsRoot && v.ObjectSpace != null && v.ObjectSpace.IsModified && v.ObjectTypeInfo != null && v.ObjectTypeInfo.IsPersistent)
                v.ObjectSpace.CommitChanges();
            return true;
        }
    }
}

namespace DevExpress.ExpressApp
{
    public enum TargetWindow { Default, Current, NewWindow, NewModalWindow }

    public class ShowViewParameters
    {
        public View CreatedView { get; set; }
        public TargetWindow TargetWindow { get; set; }
        public NewWindowTarget NewWindowTarget { get; set; }
        public List<Controller> Controllers { get; } = new List<Controller>();
        public Context Context { get; set; }
    }

    public struct Context
    {
        public static readonly Context PopupWindow = default(Context);
    }
}

namespace DevExpress.ExpressApp.SystemModule
{
    /// <summary>The controller of a dialog window: Accept and Cancel.</summary>
    public partial class DialogController : WindowController
    {
        public DialogController()
        {
            AcceptAction = new Actions.SimpleAction(this, "DialogOK", "PopupActions") { Caption = "OK" };
            CancelAction = new Actions.SimpleAction(this, "DialogCancel", "PopupActions") { Caption = "Cancel" };
        }
        public Actions.SimpleAction AcceptAction { get; }
        public Actions.SimpleAction CancelAction { get; }
        public bool SaveOnAccept { get; set; } = true;
    }
}

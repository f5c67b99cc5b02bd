// Pending stand-ins declared by the winui helper in namespaces it does not own (dropped when the
// owner provides them). Stand-in for the vendor framework's navigation controller
// (DevExpress.ExpressApp.SystemModule.ShowNavigationItemController), written from its callers
// (SISShowNavigationItemController, NavigationItemPermission, NavbarTreeList, CountListView).
using System;
using System.Linq;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.Model;

namespace DevExpress.ExpressApp.SystemModule
{
    /// <summary>
    /// The navigation of the main window: ShowNavigationItemAction holds one item per navigation
    /// group of the model with an item per navigation item (Data: the item's model node); running
    /// it shows the item's view in the main window.
    /// </summary>
    public partial class ShowNavigationItemController : WindowController
    {
        public ShowNavigationItemController()
        {
            TargetWindowType = WindowType.Main;
            ShowNavigationItemAction = new SingleChoiceAction(this, "ShowNavigationItem", "ViewsNavigation") { Caption = "Navigation", ItemType = SingleChoiceActionItemType.ItemIsMode };
            ShowNavigationItemAction.Execute += (s, e) => ShowNavigationItem(e);
        }

        public SingleChoiceAction ShowNavigationItemAction { get; }

        protected override void OnActivated()
        {
            base.OnActivated();
            ShowNavigationItemAction.Items.Clear();
            var root = Application?.Model?.GetNode("NavigationItems") as IModelRootNavigationItems;
            if (root?.Items != null) foreach (IModelNavigationItem n in root.Items) AddItem(ShowNavigationItemAction.Items, n);
        }

        private static void AddItem(ChoiceActionItemCollection target, IModelNavigationItem node)
        {
            var item = new ChoiceActionItem(node.Id, node.Caption ?? node.Id, node);
            if (node.GetValue<bool?>("Visible") == false) item.Active.SetItemValue("Visible", false);
            if (node.Items != null) foreach (IModelNavigationItem child in node.Items) AddItem(item.Items, child);
            target.Add(item);
        }

        /// <summary>Shows the view of the chosen item (a list, a detail view of ObjectKey or a new object, a dashboard) in the main window.</summary>
        protected virtual void ShowNavigationItem(SingleChoiceActionExecuteEventArgs args)
        {
            var node = args.SelectedChoiceActionItem?.Data as IModelNavigationItem;
            IModelView view = node?.View;
            if (view == null) return;
            IObjectSpace os = Application.CreateObjectSpace();
            if (view is IModelListView) args.ShowViewParameters.CreatedView = Application.CreateListView(os, view.Id, true);
            else if (view is IModelDetailView dv)
            {
                object obj = null;
                Type t = dv.ModelClass?.TypeInfoType;
                if (t != null && !string.IsNullOrEmpty(node.ObjectKey))
                {
                    object key = node.ObjectKey;
                    if (Guid.TryParse(node.ObjectKey, out Guid g)) key = g;
                    obj = os.GetObjectByKey(t, key);
                }
                args.ShowViewParameters.CreatedView = Application.CreateDetailView(os, view.Id, true, obj);
            }
            else if (view is IModelDashboardView) args.ShowViewParameters.CreatedView = Application.CreateDashboardView(os, view.Id, true);
            args.ShowViewParameters.TargetWindow = TargetWindow.Current;
        }
    }
}

namespace DevExpress.ExpressApp
{
    /// <summary>An action container a window's form shows (Window.ProcessActionContainer).</summary>
    public class ProcessActionContainerEventArgs : EventArgs
    {
        public ProcessActionContainerEventArgs(object actionContainer) { ActionContainer = actionContainer; }
        public object ActionContainer { get; }
    }
}

// Stand-in for the vendor application framework's Windows main window (DevExpress.ExpressApp.Win
// .Templates main form): the navigation tree of the navigation controller's items (groups and
// their views) beside the frame template that shows the chosen view with its toolbar.
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.SystemModule;
using DevExpress.ExpressApp.Win.Controls;
using DevExpress.ExpressApp.Win.Templates.ActionContainers;
using DevExpress.XtraTreeList.Nodes;

namespace DevExpress.ExpressApp.Win
{
    /// <summary>
    /// Builds a window that shows a navigation tree filled recursively from the active items of the
    /// navigation action, beside the frame template that shows the current view. Focusing an
    /// enabled leaf first asks whether to save, then runs that action; if the user declines, focus
    /// goes back to the selected item, with the filling flag making the handler ignore that change.
    /// Once shown, the window focuses the model's startup item, or else the first enabled leaf.
    /// Closing it asks the same save question, then detaches and disposes the view.
    /// </summary>
    public class MainForm : Form, IWinFrameTemplate
    {
        private readonly TreeListNavigationControl tree = new TreeListNavigationControl { Name = "Navigation" };
        private bool filling;

        public MainForm(WinApplication application, Window window)
        {
            Frame = window;
            window.Template = this;
            Text = application.Title ?? application.ApplicationName;
            if (!string.IsNullOrEmpty(SecuritySystem.CurrentUserName)) Text += " - " + SecuritySystem.CurrentUserName;
            Size = new Size(1100, 750);
            StartPosition = FormStartPosition.CenterScreen;
            var strategy = application.ShowViewStrategy as WinShowViewStrategy ?? new WinShowViewStrategy(application);
            strategy.Attach(window);
            NavigationContainer = new NavigationActionContainer { Dock = DockStyle.Fill, Name = "NavigationContainer" };
            NavigationContainer.NavigationControl = tree;
            Template = new FrameTemplate(strategy, window, false) { Dock = DockStyle.Fill, Name = "MainTemplate" };
            var split = new SplitContainer { Dock = DockStyle.Fill, SplitterDistance = 240, FixedPanel = FixedPanel.Panel1 };
            split.Panel1.Controls.Add(NavigationContainer);
            split.Panel2.Controls.Add(Template);
            Controls.Add(split);
            Load += (s, e) => { try { split.SplitterDistance = 260; } catch (Exception) { } };
            NavigationAction = window.GetController<ShowNavigationItemController>()?.ShowNavigationItemAction;
            FillNavigation();
            window.OnProcessActionContainer(NavigationContainer);
            tree.FocusedNodeChanged += (s, e) =>
            {
                if (filling || !(tree.FocusedNode?.Data is ChoiceActionItem item) || NavigationAction == null) return;
                if (item.Items.Count > 0 || !item.Enabled) return;
                // the user stays: the tree shows the current view's item again, so a later click on the other item asks again
                if (!ViewForm.SaveAsked(Frame, this, Frame.View?.Caption)) { filling = true; tree.FocusedNode = tree.FindNodeByActionItem(NavigationAction.SelectedItem); filling = false; return; }
                WinActions.Run(NavigationAction, this, item);
            };
            Shown += (s, e) => OpenStartupItem();
            window.ViewChanged += (s, e) => { if (window.View != null && window is WinWindow w) window.View.Closed += (vs, ve) => w.ViewClosing = true; };
            FormClosing += (s, e) => { if (e.CloseReason == CloseReason.UserClosing) e.Cancel = !ViewForm.SaveAsked(window, this, window.View?.Caption); };
            FormClosed += (s, e) => { View v = window.View; window.SetView(null); WinShowViewStrategy.DisposeView(v); };
        }

        public Frame Frame { get; }
        public FrameTemplate Template { get; }
        public NavigationActionContainer NavigationContainer { get; }
        public SingleChoiceAction NavigationAction { get; }

        private void FillNavigation()
        {
            if (NavigationAction == null) return;
            filling = true;
            foreach (ChoiceActionItem item in NavigationAction.Items.Where(i => i.Active)) AddNode(item, null);
            tree.ExpandAll();
            filling = false;
        }

        private void AddNode(ChoiceActionItem item, TreeListNode parent)
        {
            TreeListNode node = tree.AddItem(item, parent);
            foreach (ChoiceActionItem child in item.Items.Where(i => i.Active)) AddNode(child, node);
        }

        /// <summary>The model's startup item, else the first item with a view.</summary>
        private void OpenStartupItem()
        {
            if (NavigationAction == null || Frame.View != null) return;
            var root = Frame.Application.Model?.GetNode("NavigationItems") as Model.IModelRootNavigationItems;
            string startup = root?.StartupNavigationItem;
            ChoiceActionItem item = Leaves(NavigationAction.Items).FirstOrDefault(i => startup != null && i.Id == startup)
                ?? Leaves(NavigationAction.Items).FirstOrDefault(i => i.Enabled);
            TreeListNode node = tree.FindNodeByActionItem(item);
            if (node != null) tree.FocusedNode = node;
        }

        private static System.Collections.Generic.IEnumerable<ChoiceActionItem> Leaves(ChoiceActionItemCollection items)
        {
            foreach (ChoiceActionItem i in items.Where(x => x.Active))
            {
                if (i.Items.Count == 0) yield return i;
                foreach (ChoiceActionItem c in Leaves(i.Items)) yield return c;
            }
        }
    }
}

// Stand-in for the vendor application framework's pieces that the Windows module's controllers
// call: showing a popup action's window from code (PopupWindowShowActionHelper), the toolbar and
// file-attachment controllers they switch off, finding a navigation item by id, the application's
// message pump and model saving, a list view's ControlsCreating event and a collection reset.
using System;
using System.Linq;
using DevExpress.ExpressApp.Actions;

namespace DevExpress.ExpressApp
{
    public abstract partial class XafApplication
    {
        /// <summary>Lets the windows repaint during a long loop.</summary>
        public void DoEvents() { System.Windows.Forms.Application.DoEvents(); }

        /// <summary>Writes the user's model changes to the user's model difference store.</summary>
        public void SaveModelChanges()
        {
            if (model != null) CreateUserModelDifferenceStore()?.SaveDifference(model.Root);
        }

        /// <summary>Forgets the model; the next use builds it again from the modules and the model files.</summary>
        internal void DropModel() { model = null; }
    }

    public partial class ListView
    {
        /// <summary>Raised before the list editor builds its controls.</summary>
        public event EventHandler ControlsCreating;
        public void OnControlsCreating() { ControlsCreating?.Invoke(this, EventArgs.Empty); }
    }

    public partial class CollectionSourceBase
    {
        /// <summary>Drops the loaded objects and those added by hand; the next read loads them again.</summary>
        public void ResetCollection() { added.Clear(); Reload(); }
    }
}

namespace DevExpress.ExpressApp.Actions
{
    public enum ChoiceActionItemFindType { Recursive, NonRecursive }
    public enum ChoiceActionItemFindTarget { Any, Leaf, Group }

    /// <summary>An action offering a choice of items (the navigation, the single choice actions).</summary>
    public abstract partial class ChoiceActionBase : ActionBase
    {
        protected ChoiceActionBase() { }
        protected ChoiceActionBase(System.ComponentModel.IContainer container) : base(container) { }
        protected ChoiceActionBase(Controller owner, string id, string category) : base(owner, id, category) { }
        public ChoiceActionItemCollection Items { get; } = new ChoiceActionItemCollection();
    }

    public static class ChoiceActionItemCollectionExtensions
    {
        /// <summary>The item with the id, at any depth.</summary>
        public static ChoiceActionItem Find(this ChoiceActionItemCollection items, string id)
        {
            return items.Find(id, ChoiceActionItemFindType.Recursive, ChoiceActionItemFindTarget.Any);
        }

        /// <summary>The item with the id, looked for in the items (and their items when recursive).</summary>
        public static ChoiceActionItem Find(this ChoiceActionItemCollection items, string id, ChoiceActionItemFindType findType, ChoiceActionItemFindTarget target)
        {
            foreach (ChoiceActionItem item in items)
            {
                bool leaf = item.Items.Count == 0;
                if (item.Id == id && (target == ChoiceActionItemFindTarget.Any || leaf == (target == ChoiceActionItemFindTarget.Leaf))) return item;
                if (findType == ChoiceActionItemFindType.Recursive)
                {
                    ChoiceActionItem found = item.Items.Find(id, findType, target);
                    if (found != null) return found;
                }
            }
            return null;
        }
    }
}

namespace DevExpress.ExpressApp.Win
{
    /// <summary>Shows a popup action's window from code, as a click on the action does.</summary>
    public class PopupWindowShowActionHelper
    {
        private readonly PopupWindowShowAction action;
        public PopupWindowShowActionHelper(PopupWindowShowAction action) { this.action = action; }

        public void ShowPopupWindow()
        {
            // The Windows show-view strategy opens the popup's view in a dialog.
            object strategy = action.Application?.ShowViewStrategy;
            var show = strategy?.GetType().GetMethod("ShowPopupWindow", new[] { typeof(PopupWindowShowAction), typeof(Frame) });
            if (show == null) throw new InvalidOperationException("The application shows no popup windows.");
            show.Invoke(strategy, new object[] { action, action.Frame });
        }
    }
}

namespace DevExpress.ExpressApp.Win.SystemModule
{
    /// <summary>Shows or hides the toolbar of the view's window.</summary>
    public partial class ToolbarVisibilityController : ViewController
    {
        public bool ToolbarVisible { get; private set; } = true;
        public void SetToolbarVisibility(bool visible) { ToolbarVisible = visible; }
    }
}

namespace DevExpress.ExpressApp.FileAttachments.Win
{
    /// <summary>
    /// Opens the file of the current object of a file attachment class ([FileAttachment]) with the program
    /// the system associates with it, or saves it to a file the user chooses; shown only on such views.
    /// </summary>
    public partial class FileAttachmentController : ViewController
    {
        public FileAttachmentController()
        {
            OpenAction = new SimpleAction(this, "Open", "Edit") { Caption = "Open...", SelectionDependencyType = SelectionDependencyType.RequireSingleObject };
            SaveToAction = new SimpleAction(this, "SaveTo", "Edit") { Caption = "Save To...", SelectionDependencyType = SelectionDependencyType.RequireSingleObject };
            OpenAction.Execute += (s, e) => Open(e.CurrentObject);
            SaveToAction.Execute += (s, e) => SaveTo(e.CurrentObject);
        }
        public SimpleAction OpenAction { get; }
        public SimpleAction SaveToAction { get; }

        protected override void OnActivated()
        {
            base.OnActivated();
            bool attachment = View?.ObjectTypeInfo?.Type != null && View.ObjectTypeInfo.Type.IsDefined(typeof(Persistent.Base.FileAttachmentAttribute), true);
            OpenAction.Active.SetItemValue("FileAttachment", attachment);
            SaveToAction.Active.SetItemValue("FileAttachment", attachment);
        }

        private static Persistent.BaseImpl.FileData FileOf(object obj)
        {
            var attr = obj?.GetType().GetCustomAttributes(typeof(Persistent.Base.FileAttachmentAttribute), true).Cast<Persistent.Base.FileAttachmentAttribute>().FirstOrDefault();
            return attr == null ? null : obj.GetType().GetProperty(attr.FileDataPropertyName)?.GetValue(obj, null) as Persistent.BaseImpl.FileData;
        }

        private static void Open(object obj)
        {
            var file = FileOf(obj);
            if (file == null || file.IsEmpty) return;
            string path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetFileName(file.FileName));
            using (var fs = System.IO.File.Create(path)) file.SaveToStream(fs);
            // Mono's shell execute fails for a document even where xdg-open is found: the file goes to xdg-open itself.
            if (Environment.OSVersion.Platform == PlatformID.Unix) System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("xdg-open", "\"" + path + "\"") { UseShellExecute = false });
            else System.Diagnostics.Process.Start(path);
        }

        private static void SaveTo(object obj)
        {
            var file = FileOf(obj);
            if (file == null || file.IsEmpty) return;
            using (var dialog = new System.Windows.Forms.SaveFileDialog { FileName = file.FileName })
            {
                if (dialog.ShowDialog() != System.Windows.Forms.DialogResult.OK) return;
                using (var fs = System.IO.File.Create(dialog.FileName)) file.SaveToStream(fs);
            }
        }
    }
}

namespace DevExpress.ExpressApp.SystemModule
{
    /// <summary>Opens the object of a list view or a detail view's reference in its own view.</summary>
    public partial class ObjectViewController : ViewController { }
}

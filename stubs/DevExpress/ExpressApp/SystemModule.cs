// Stand-in for the vendor application framework's standard controllers (DevExpress.ExpressApp.
// SystemModule and the CloneObject, Validation, Reports, ViewVariants and Kpi parts): New, Delete,
// Save, Refresh, Link/Unlink, opening the current object of a list, cloning, save-time validation,
// report preview. Each does the plain work on the view's object space; the UI sides show them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.Editors;

namespace DevExpress.ExpressApp.SystemModule
{
    public class ObjectCreatingEventArgs : CancelEventArgs
    {
        public ObjectCreatingEventArgs(Type objectType, IObjectSpace objectSpace) { ObjectType = objectType; ObjectSpace = objectSpace; }
        public Type ObjectType { get; }
        public IObjectSpace ObjectSpace { get; set; }
        public bool ShowDetailView { get; set; } = true;
        public object NewObject { get; set; }
    }

    public class ObjectCreatedEventArgs : EventArgs
    {
        public ObjectCreatedEventArgs(object createdObject, IObjectSpace objectSpace) { CreatedObject = createdObject; ObjectSpace = objectSpace; }
        public object CreatedObject { get; }
        public IObjectSpace ObjectSpace { get; }
    }

    /// <summary>New: creates an object of the view's class (or the chosen class) and shows its detail view.</summary>
    public partial class NewObjectViewController : ViewController
    {
        public NewObjectViewController()
        {
            NewObjectAction = new SingleChoiceAction(this, "New", "ObjectsCreation") { Caption = "New", ImageName = "MenuBar_New", ItemType = SingleChoiceActionItemType.ItemIsOperation };
            NewObjectAction.Execute += (s, e) => New(e.SelectedChoiceActionItem?.Data as Type ?? View?.ObjectTypeInfo?.Type, e.ShowViewParameters);
        }
        public SingleChoiceAction NewObjectAction { get; }
        public event EventHandler<ObjectCreatingEventArgs> ObjectCreating;
        public event EventHandler<ObjectCreatedEventArgs> ObjectCreated;

        protected override void OnActivated()
        {
            base.OnActivated();
            NewObjectAction.Items.Clear();
            Type t = View?.ObjectTypeInfo?.Type;
            if (t != null) NewObjectAction.Items.Add(new ChoiceActionItem(t.Name, global::DevExpress.ExpressApp.Model.Core.ApplicationModelBuilder.CaptionOf(t.Name), t));
            NewObjectAction.Active.SetItemValue("AllowNew", View == null || View.AllowNew);
        }

        /// <summary>Creates the object in a new object space (in the nested view's own for nested lists) and shows it.</summary>
        public object New(Type type, ShowViewParameters parameters)
        {
            if (type == null) return null;
            bool nested = View != null && !View.IsRoot && Frame?.Context != TemplateContext.LookupWindow;
            var creating = new ObjectCreatingEventArgs(type, nested ? View.ObjectSpace : Application.CreateObjectSpace());
            ObjectCreating?.Invoke(this, creating);
            if (creating.Cancel) return null;
            object obj = creating.NewObject ?? creating.ObjectSpace.CreateObject(type);
            if (nested && View is ListView lv) lv.CollectionSource.Add(obj);
            ObjectCreated?.Invoke(this, new ObjectCreatedEventArgs(obj, creating.ObjectSpace));
            if (creating.ShowDetailView && parameters != null)
                parameters.CreatedView = View is ListView list ? Application.CreateDetailView(creating.ObjectSpace, list.DetailViewId(obj), !nested, obj) : Application.CreateDetailView(creating.ObjectSpace, obj, !nested);
            return obj;
        }
    }

    /// <summary>Delete: deletes the selected objects; a root view commits at once.</summary>
    public partial class DeleteObjectsViewController : ViewController
    {
        public DeleteObjectsViewController()
        {
            DeleteAction = new SimpleAction(this, "Delete", "Edit") { Caption = "Delete", ImageName = "MenuBar_Delete", SelectionDependencyType = SelectionDependencyType.RequireMultipleObjects, ConfirmationMessage = "You are about to delete the selected record(s). Do you want to proceed?" };
            DeleteAction.Execute += (s, e) => Delete(e.SelectedObjects);
        }
        public SimpleAction DeleteAction { get; }

        protected virtual void Delete(IList objects)
        {
            var list = objects.Cast<object>().ToList();
            if (View is ListView lv && lv.CollectionSource is PropertyCollectionSource pcs) foreach (object o in list) pcs.Remove(o);
            foreach (object o in list) View.ObjectSpace.Delete(o);
            if (View.IsRoot) View.ObjectSpace.CommitChanges();
            if (View is DetailView) View.Close();
            else View.Refresh();
        }
    }

    /// <summary>Lets the list's columns be sorted; the web controllers override UpdateAllowSort.</summary>
    public partial class AllowSortListViewController : ViewController<ListView>
    {
        protected virtual void UpdateAllowSort() { }
    }

    public enum ModificationsHandlingMode { AutoCommit, AutoRollback, Confirmation, Disabled }

    /// <summary>Save, Save and Close, Save and New, Cancel of a root detail view; Save and Cancel of a root list whose cells are typed into.</summary>
    public partial class ModificationsController : ViewController
    {
        public ModificationsHandlingMode ModificationsHandlingMode { get; set; } = ModificationsHandlingMode.Confirmation;

        public ModificationsController()
        {
            TargetViewNesting = Nesting.Root;
            SaveAction = new SimpleAction(this, "Save", "Save") { Caption = "Save", ImageName = "MenuBar_Save" };
            SaveAndCloseAction = new SimpleAction(this, "SaveAndClose", "Save") { Caption = "Save and Close", ImageName = "MenuBar_SaveAndClose" };
            SaveAndNewAction = new SingleChoiceAction(this, "SaveAndNew", "Save") { Caption = "Save and New", ImageName = "MenuBar_SaveAndNew" };
            CancelAction = new SimpleAction(this, "Cancel", "UndoRedo") { Caption = "Cancel", ImageName = "MenuBar_Cancel" };
            SaveAction.Execute += (s, e) => Save();
            SaveAndCloseAction.Execute += (s, e) => { if (Save()) View.Close(); };
            SaveAndNewAction.Execute += (s, e) =>
            {
                if (!Save()) return;
                Type t = View.ObjectTypeInfo.Type;
                IObjectSpace os = Application.CreateObjectSpace();
                e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, os.CreateObject(t));
                e.ShowViewParameters.TargetWindow = TargetWindow.Current;
            };
            // A new object is gone once rolled back: its detail view closes; another is read again.
            CancelAction.Execute += (s, e) =>
            {
                bool isNew = View is DetailView && View.CurrentObject != null && View.ObjectSpace.IsNewObject(View.CurrentObject);
                View.ObjectSpace.Rollback();
                if (isNew) View.Close(); else View.Refresh();
            };
        }
        /// <summary>A list view offers Save and Cancel only where its model lets its cells be typed into (AllowEdit), outside dialogs.</summary>
        protected override void OnActivated()
        {
            base.OnActivated();
            bool list = View is ListView, editable = !list || (View.Model?.GetValue<bool>("AllowEdit") == true && Frame.Context != TemplateContext.PopupWindow);
            SaveAction.Active.SetItemValue("ViewAllowEdit", editable); CancelAction.Active.SetItemValue("ViewAllowEdit", editable);
            SaveAndCloseAction.Active.SetItemValue("ViewAllowEdit", !list); SaveAndNewAction.Active.SetItemValue("ViewAllowEdit", !list);
        }
        public SimpleAction SaveAction { get; }
        public SimpleAction SaveAndCloseAction { get; }
        public SingleChoiceAction SaveAndNewAction { get; }
        public SimpleAction CancelAction { get; }

        /// <summary>Commits the view's object space (validation rules run on commit).</summary>
        protected virtual bool Save()
        {
            View.ObjectSpace.CommitChanges();
            return true;
        }
    }

    /// <summary>Refresh: reads the view's objects again.</summary>
    public partial class RefreshController : ViewController
    {
        public RefreshController()
        {
            RefreshAction = new SimpleAction(this, "Refresh", "View") { Caption = "Refresh", ImageName = "Action_Refresh" };
            RefreshAction.Execute += (s, e) => { View.ObjectSpace.Refresh(); View.Refresh(); };
        }
        public SimpleAction RefreshAction { get; }
    }

    /// <summary>Link and Unlink of a nested list: adds chosen objects to the master's collection, or takes them out.</summary>
    public partial class LinkUnlinkController : ViewController
    {
        public LinkUnlinkController()
        {
            TargetViewNesting = Nesting.Nested;
            TargetViewType = ViewType.ListView;
            LinkAction = new PopupWindowShowAction(this, "Link", "Link") { Caption = "Link", ImageName = "MenuBar_Link" };
            UnlinkAction = new SimpleAction(this, "Unlink", "Link") { Caption = "Unlink", ImageName = "MenuBar_Unlink", SelectionDependencyType = SelectionDependencyType.RequireMultipleObjects };
            LinkAction.CustomizePopupWindowParams += (s, e) =>
            {
                Type t = View.ObjectTypeInfo.Type;
                e.View = Application.CreateListView(View.ObjectSpace, t, false);
            };
            LinkAction.Execute += (s, e) => { foreach (object o in e.PopupWindowViewSelectedObjects) Source?.Add(View.ObjectSpace.GetObject(o)); View.Refresh(); };
            UnlinkAction.Execute += (s, e) => { foreach (object o in e.SelectedObjects.Cast<object>().ToList()) Source?.Remove(o); View.Refresh(); };
        }
        private PropertyCollectionSource Source { get { return (View as ListView)?.CollectionSource as PropertyCollectionSource; } }
        public PopupWindowShowAction LinkAction { get; }
        public SimpleAction UnlinkAction { get; }
    }

    public class CustomProcessListViewSelectedItemEventArgs : HandledEventArgs
    {
        public CustomProcessListViewSelectedItemEventArgs(SimpleActionExecuteEventArgs innerArgs) { InnerArgs = innerArgs; }
        public SimpleActionExecuteEventArgs InnerArgs { get; }
    }

    /// <summary>Opening the current object of a list view: its detail view (CustomProcessSelectedItem may take over).</summary>
    public partial class ListViewProcessCurrentObjectController : ViewController
    {
        public ListViewProcessCurrentObjectController()
        {
            TargetViewType = ViewType.ListView;
            ProcessCurrentObjectAction = new SimpleAction(this, "ListViewShowObject", "ListView") { Caption = "Open", SelectionDependencyType = SelectionDependencyType.RequireSingleObject };
            ProcessCurrentObjectAction.Execute += (s, e) =>
            {
                var args = new CustomProcessListViewSelectedItemEventArgs(e);
                CustomProcessSelectedItem?.Invoke(this, args);
                if (args.Handled || e.CurrentObject == null) return;
                if (View.IsRoot)
                {
                    IObjectSpace os = Application.CreateObjectSpace();
                    e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, ((ListView)View).DetailViewId(e.CurrentObject), true, os.GetObject(e.CurrentObject));
                }
                else e.ShowViewParameters.CreatedView = Application.CreateDetailView(View.ObjectSpace, ((ListView)View).DetailViewId(e.CurrentObject), false, e.CurrentObject);
            };
        }
        public SimpleAction ProcessCurrentObjectAction { get; }
        public event EventHandler<CustomProcessListViewSelectedItemEventArgs> CustomProcessSelectedItem;
    }

    /// <summary>Previous/Next record of a detail view opened from a list.</summary>
    public partial class RecordsNavigationController : ViewController
    {
        public RecordsNavigationController()
        {
            TargetViewType = ViewType.DetailView;
            PreviousObjectAction = new SimpleAction(this, "PreviousObject", "RecordsNavigation") { Caption = "Previous" };
            NextObjectAction = new SimpleAction(this, "NextObject", "RecordsNavigation") { Caption = "Next" };
        }
        public SimpleAction PreviousObjectAction { get; }
        public SimpleAction NextObjectAction { get; }
    }

    /// <summary>Export of a list view; the UI side writes the file.</summary>
    public partial class ExportController : ViewController
    {
        public ExportController()
        {
            ExportAction = new SingleChoiceAction(this, "Export", "Export") { Caption = "Export to" };
        }
        public SingleChoiceAction ExportAction { get; }
    }

    /// <summary>The dialog of the Link action.</summary>
    public partial class LinkDialogController : DialogController { }

    /// <summary>The new-item row of an editable grid.</summary>
    public partial class NewItemRowListViewController : ViewController<ListView> { }

    /// <summary>
    /// Actions made from the business class methods marked [Action]: one per such method of the exported
    /// classes and their bases, id "DeclaringClass.Method", shown on views of that class and calling the method on each
    /// selected object, then saving.
    /// </summary>
    public partial class ObjectMethodActionsViewController : ViewController
    {
        protected override void OnFrameAssigned()
        {
            base.OnFrameAssigned();
            if (Application == null || Actions.Count > 0) return;
            foreach (Type type in Application.ExportedTypes)
                foreach (var m in type.GetMethods(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance))
                {
                    var attr = (DevExpress.Persistent.Base.ActionAttribute)Attribute.GetCustomAttribute(m, typeof(DevExpress.Persistent.Base.ActionAttribute));
                    if (attr == null || m.GetParameters().Length > 0 || Actions[m.DeclaringType.Name + "." + m.Name] != null) continue;
                    var action = new DevExpress.ExpressApp.Actions.SimpleAction(this, m.DeclaringType.Name + "." + m.Name, "RecordEdit")
                    {
                        Caption = attr.Caption ?? m.Name, TargetObjectType = m.DeclaringType,
                        SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
                    };
                    var method = m;
                    action.Execute += (s, e) =>
                    {
                        foreach (object o in e.SelectedObjects) method.Invoke(o, null);
                        View.ObjectSpace.CommitChanges();
                    };
                }
        }
    }

    /// <summary>Shows a filter chosen from the class's ListViewFilter attributes.</summary>
    public partial class FilterController : ViewController
    {
        public FilterController()
        {
            TargetViewType = ViewType.ListView;
            SetFilterAction = new SingleChoiceAction(this, "SetFilter", "Filters") { Caption = "Filter" };
            FullTextFilterAction = new ParametrizedAction(this, "FullTextSearch", "FullTextSearch", typeof(string)) { Caption = "Search" };
            SetFilterAction.Execute += (s, e) =>
            {
                var cs = (View as ListView)?.CollectionSource;
                if (cs == null) return;
                string criteria = e.SelectedChoiceActionItem?.Data as string;
                cs.Criteria["Filter"] = string.IsNullOrEmpty(criteria) ? null : Data.Filtering.CriteriaOperator.Parse(criteria);
            };
        }
        public SingleChoiceAction SetFilterAction { get; }
        public ParametrizedAction FullTextFilterAction { get; }

        protected override void OnActivated()
        {
            base.OnActivated();
            SetFilterAction.Items.Clear();
            Type t = View?.ObjectTypeInfo?.Type;
            if (t == null) return;
            foreach (ListViewFilterAttribute f in t.GetCustomAttributes(typeof(ListViewFilterAttribute), true))
            {
                var item = new ChoiceActionItem(f.Id ?? f.Caption, f.Caption, f.Criteria);
                SetFilterAction.Items.Add(item);
                if (f.IsDefault) SetFilterAction.SelectedItem = item;
            }
        }
    }

    /// <summary>A named filter offered on the list views of the class.</summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public sealed class ListViewFilterAttribute : Attribute
    {
        public ListViewFilterAttribute(string caption, string criteria) { Caption = caption; Criteria = criteria; }
        public ListViewFilterAttribute(string caption, string criteria, bool isDefault) : this(caption, criteria) { IsDefault = isDefault; }
        public ListViewFilterAttribute(string id, string criteria, string caption, bool isDefault) : this(caption, criteria, isDefault) { Id = id; }
        public string Id { get; }
        public string Caption { get; }
        public string Criteria { get; }
        public bool IsDefault { get; }
    }
}

namespace DevExpress.ExpressApp.CloneObject
{
    public class CloneObjectEventArgs : EventArgs
    {
        public CloneObjectEventArgs(Type targetType, IObjectSpace targetObjectSpace) { TargetType = targetType; TargetObjectSpace = targetObjectSpace; }
        public Type TargetType { get; }
        public IObjectSpace TargetObjectSpace { get; }
        public object SourceObject { get; set; }
        public object ClonedObject { get; set; }
    }

    /// <summary>Clone: copies the current object's simple and reference members into a new object and shows it.</summary>
    public partial class CloneObjectViewController : ViewController
    {
        public CloneObjectViewController()
        {
            CloneObjectAction = new SingleChoiceAction(this, "CloneObject", "RecordEdit") { Caption = "Clone", ImageName = "Action_CloneMerge_Clone_Object", SelectionDependencyType = SelectionDependencyType.RequireSingleObject, ItemType = SingleChoiceActionItemType.ItemIsOperation };
            CloneObjectAction.Execute += (s, e) =>
            {
                object source = e.CurrentObject;
                if (source == null) return;
                IObjectSpace os = Application.CreateObjectSpace();
                Type t = e.SelectedChoiceActionItem?.Data as Type ?? source.GetType();
                var args = new CloneObjectEventArgs(t, os) { SourceObject = os.GetObject(source) };
                CustomCloneObject?.Invoke(this, args);
                object clone = args.ClonedObject ?? Clone(args.SourceObject, t, os);
                ObjectCloned?.Invoke(this, args);
                e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, clone);
            };
        }
        public SingleChoiceAction CloneObjectAction { get; }
        public event EventHandler<CloneObjectEventArgs> CustomCloneObject;
        public event EventHandler<CloneObjectEventArgs> ObjectCloned;

        /// <summary>Copies the writable, non-key, non-collection members not marked NonCloneable.</summary>
        protected virtual object Clone(object source, Type type, IObjectSpace os)
        {
            object clone = os.CreateObject(type);
            var info = XafTypesInfo.Instance.FindTypeInfo(type);
            foreach (var m in info.Members.Where(m => !m.IsReadOnly && !m.IsList && m.Name != "Oid"))
            {
                var p = type.GetProperty(m.Name);
                if (p == null || p.GetCustomAttributes(true).Any(a => a.GetType().Name == "NonCloneableAttribute")) continue;
                var sourceMember = XafTypesInfo.Instance.FindTypeInfo(source.GetType()).FindMember(m.Name);
                if (sourceMember == null) continue;
                try { m.SetValue(clone, sourceMember.GetValue(source)); } catch (Exception) { }
            }
            return clone;
        }
    }
}

namespace DevExpress.ExpressApp.Validation
{
    public class NeedToValidateObjectEventArgs : EventArgs
    {
        public NeedToValidateObjectEventArgs(object currentObject) { CurrentObject = currentObject; }
        public object CurrentObject { get; }
        public bool NeedToValidate { get; set; } = true;
    }

    /// <summary>Checks the Save rules of the objects being saved on every commit of the view's object space; NeedToValidateObject may leave an object out.</summary>
    public partial class PersistenceValidationController : ViewController
    {
        public event EventHandler<NeedToValidateObjectEventArgs> NeedToValidateObject;
        private Xpo.XPObjectSpace space;

        protected override void OnActivated()
        {
            base.OnActivated();
            // nested views share their root's object space; the root's controller checks it
            space = View.IsRoot ? View.ObjectSpace as Xpo.XPObjectSpace : null;
            if (space != null) space.Committing += OnCommitting;
        }

        protected override void OnDeactivated()
        {
            if (space != null) space.Committing -= OnCommitting;
            space = null;
            base.OnDeactivated();
        }

        private void OnCommitting(object sender, CancelEventArgs e)
        {
            var targets = space.Session.GetObjectsToSave().Cast<object>().Where(ShouldValidate).ToList();
            DevExpress.Persistent.Validation.Validator.RuleSet.ValidateAll(space, targets, DevExpress.Persistent.Validation.DefaultContexts.Save);
        }

        /// <summary>Whether the object is to be validated on save.</summary>
        public bool ShouldValidate(object obj)
        {
            var e = new NeedToValidateObjectEventArgs(obj);
            NeedToValidateObject?.Invoke(this, e);
            return e.NeedToValidate;
        }
    }

    /// <summary>
    /// Actions as validation contexts: before an action whose model node names ValidationContexts runs,
    /// the view's selected objects (else its current object) are checked against the rules of those
    /// contexts; a broken rule stops the action with the rule's message (ValidationException).
    /// </summary>
    public class ActionValidationController : ViewController
    {
        private List<ActionBase> hooked = new List<ActionBase>();

        protected override void OnActivated()
        {
            base.OnActivated();
            hooked = Frame.Controllers.SelectMany(c => c.Actions).ToList();
            foreach (ActionBase a in hooked) a.Executing += OnExecuting;
        }

        protected override void OnDeactivated()
        {
            foreach (ActionBase a in hooked) a.Executing -= OnExecuting;
            hooked.Clear();
            base.OnDeactivated();
        }

        private string ContextsOf(ActionBase a)
        {
            return string.IsNullOrEmpty(a.Id) ? null : Application?.Model?.ActionDesign?.Actions?[a.Id]?.GetValue<string>("ValidationContexts");
        }

        private void OnExecuting(object sender, CancelEventArgs e)
        {
            var action = (ActionBase)sender;
            View view = action.View;
            string contexts = ContextsOf(action);
            if (view == null || string.IsNullOrEmpty(contexts)) return;
            IList targets = view.SelectedObjects.Count > 0 ? view.SelectedObjects : view.CurrentObject != null ? new[] { view.CurrentObject } : new object[0];
            DevExpress.Persistent.Validation.Validator.RuleSet.ValidateAll(view.ObjectSpace, targets, contexts);
        }
    }
}

namespace DevExpress.ExpressApp.Validation.AllContextsView
{
    /// <summary>The action that checks the current object against the rules of all contexts.</summary>
    public partial class ShowAllContextsController : ViewController
    {
        public ShowAllContextsController()
        {
            Action = new SimpleAction(this, "ShowAllContexts", "RecordEdit") { Caption = "Validate" };
        }
        public SimpleAction Action { get; }
    }
}

namespace DevExpress.ExpressApp.ViewVariantsModule
{
    /// <summary>Switches between the view variants of the view's model.</summary>
    public partial class ChangeVariantController : ViewController
    {
        public ChangeVariantController()
        {
            ChangeVariantAction = new SingleChoiceAction(this, "ChangeVariant", "View") { Caption = "View" };
        }
        public SingleChoiceAction ChangeVariantAction { get; }
    }
}

namespace DevExpress.ExpressApp.Reports
{
    /// <summary>Report preview of a stored report, filtered by criteria; the Windows side shows the preview.</summary>
    public partial class ReportServiceController : ViewController
    {
        public event EventHandler<CustomShowPreviewEventArgs> CustomShowPreview;

        public virtual void ShowPreview(object reportData, Data.Filtering.CriteriaOperator criteria, bool canApplyCriteria = true)
        {
            var args = new CustomShowPreviewEventArgs(reportData, criteria);
            if (CustomShowPreview != null) { args.Report = LoadReport(reportData, criteria); CustomShowPreview(this, args); }
            if (!args.Handled) ShowPreviewCore(reportData, criteria);
        }
        public void ShowPreview(object reportData) { ShowPreview(reportData, null, true); }
        protected virtual void ShowPreviewCore(object reportData, Data.Filtering.CriteriaOperator criteria) { }

        /// <summary>The report of a stored report definition on a new object space (the saved data), with the criteria as its filter.</summary>
        protected object LoadReport(object reportData, Data.Filtering.CriteriaOperator criteria)
        {
            object report = reportData is DevExpress.Persistent.BaseImpl.ReportData rd ? rd.LoadReport(Application?.CreateObjectSpace() ?? View?.ObjectSpace) : reportData;
            if (report is DevExpress.XtraReports.UI.XtraReport xr && !ReferenceEquals(criteria, null)) xr.FilterString = criteria.ToString();
            return report;
        }
    }

    public class CustomShowPreviewEventArgs : HandledEventArgs
    {
        public CustomShowPreviewEventArgs(object reportData, Data.Filtering.CriteriaOperator criteria) { ReportData = reportData; Criteria = criteria; }
        public object ReportData { get; }
        public Data.Filtering.CriteriaOperator Criteria { get; }
        /// <summary>The report about to be shown.</summary>
        public object Report { get; set; }
    }

    /// <summary>
    /// A report of the application (stored by ReportData): without a data source it lists the objects
    /// of its data type in its object space that fit its filter. Without bands it prints them in the
    /// plainest layout: a reference the filter names that all objects share (the document) once, then
    /// a line per object; each line holds the list view columns as "caption: value".
    /// </summary>
    public partial class XafReport : DevExpress.XtraReports.UI.XtraReport
    {
        public IObjectSpace ObjectSpace { get; set; }
        public Type DataType { get; set; }
        public string ReportName { get { return DisplayName; } set { DisplayName = value; } }

        protected override IEnumerable GetRows()
        {
            if (DataSource != null || DataType == null || ObjectSpace == null) return base.GetRows();
            return ObjectSpace.GetObjects(DataType, Data.Filtering.CriteriaOperator.Parse(FilterString));
        }

        protected override IEnumerable<string> BodyLines(IList<object> rows)
        {
            if (Bands.Count > 0 || DataType == null) return base.BodyLines(rows);
            string filter = Data.Filtering.CriteriaOperator.Parse(FilterString)?.ToString() ?? "";
            var headers = System.Text.RegularExpressions.Regex.Matches(filter, @"\[([^\].]+)").Cast<System.Text.RegularExpressions.Match>().Select(m => m.Groups[1].Value).Distinct()
                .Where(h => rows.Count > 0 && typeof(global::DevExpress.Xpo.PersistentBase).IsAssignableFrom(DataType.GetProperty(h)?.PropertyType ?? typeof(object))
                    && rows.All(r => Value(r, h) is object v && ReferenceEquals(v, Value(rows[0], h)))).ToList();
            return headers.Select(h => Line(Value(rows[0], h), null))
                .Concat(rows.Select(r => Line(r, headers)));
        }

        private static object Value(object obj, string member)
        {
            try { return Data.Filtering.CriteriaEvaluator.GetPath(obj, member); } catch (Exception) { return null; }
        }

        /// <summary>The object's list view columns (but the header members) as "caption: value", empty values left out.</summary>
        private static string Line(object obj, List<string> skip)
        {
            Type t = obj.GetType();
            var columns = Utils.CaptionHelper.ApplicationModel?.BOModel?.GetClass(t)?.DefaultListView?.Columns?.Where(c => (c.Index ?? 0) >= 0).OrderBy(c => c.Index ?? 0)
                .Select(c => Tuple.Create(c.PropertyName, c.Caption))
                ?? XafTypesInfo.Instance.FindTypeInfo(t).Members.Where(m => m.IsPersistent && !m.IsList && !m.MemberType.IsArray && m.Name != "Oid")
                    .Select(m => Tuple.Create(m.Name, Utils.CaptionHelper.GetMemberCaption(t, m.Name)));
            var parts = new List<string>();
            foreach (var c in columns.Where(c => skip == null || !skip.Contains(c.Item1)))
            {
                object v = Value(obj, c.Item1);
                string text = (v is global::DevExpress.Xpo.PersistentBase ? global::DevExpress.ExpressApp.Win.WinViews.DisplayText(v) : Convert.ToString(v))?.Replace(Environment.NewLine, " ").Replace('\n', ' ');
                if (!string.IsNullOrEmpty(text)) parts.Add(c.Item2 + ": " + text);
            }
            return string.Join("  ", parts);
        }
    }

}

namespace DevExpress.ExpressApp
{
    public class ObjectManipulatingEventArgs : EventArgs
    {
        public ObjectManipulatingEventArgs(object obj) { Object = obj; }
        public object Object { get; }
    }

    public class ObjectsManipulatingEventArgs : EventArgs
    {
        public ObjectsManipulatingEventArgs(IList objects) { Objects = objects; }
        public IList Objects { get; }
    }
}

namespace DevExpress.ExpressApp.DC
{
    /// <summary>Marks a non-persistent class the framework shows like a business class.</summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface)]
    public sealed class DomainComponentAttribute : Attribute { }
}

namespace DevExpress.ExpressApp.Demos
{
    /// <summary>A long-running operation whose progress a progress control shows.</summary>
    public class LongOperation { }
}

namespace DevExpress.ExpressApp.Templates
{
    /// <summary>The form or page that shows a frame.</summary>
    public interface IFrameTemplate
    {
        void SetView(View view);
    }
}

namespace DevExpress.ExpressApp.SystemModule
{
    // Stand-in for the framework's navigation controller, written from its callers
    // (SISShowNavigationItemController, NavigationItemPermission, NavbarTreeList, CountListView).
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
            ShowNavigationItemAction = new DevExpress.ExpressApp.Actions.SingleChoiceAction(this, "ShowNavigationItem", "ViewsNavigation") { Caption = "Navigation", ItemType = DevExpress.ExpressApp.Actions.SingleChoiceActionItemType.ItemIsMode };
            ShowNavigationItemAction.Execute += (s, e) => ShowNavigationItem(e);
        }

        public DevExpress.ExpressApp.Actions.SingleChoiceAction ShowNavigationItemAction { get; }
        public event EventHandler ItemsInitialized;

        protected override void OnActivated()
        {
            base.OnActivated();
            ShowNavigationItemAction.Items.Clear();
            var root = Application?.Model?.GetNode("NavigationItems") as Model.IModelRootNavigationItems;
            if (root?.Items != null) foreach (Model.IModelNavigationItem n in root.Items) AddItem(ShowNavigationItemAction.Items, n);
            ItemsInitialized?.Invoke(this, EventArgs.Empty);
        }

        private static void AddItem(DevExpress.ExpressApp.Actions.ChoiceActionItemCollection target, Model.IModelNavigationItem node)
        {
            var item = new DevExpress.ExpressApp.Actions.ChoiceActionItem(node.Id, node.Caption ?? node.Id, node);
            if (node.GetValue<bool?>("Visible") == false) item.Active.SetItemValue("Visible", false);
            if (node.Items != null) foreach (Model.IModelNavigationItem child in node.Items) AddItem(item.Items, child);
            target.Add(item);
        }

        /// <summary>Shows the view of the chosen item (a list, a detail view of ObjectKey or a new object, a dashboard) in the main window.</summary>
        protected virtual void ShowNavigationItem(DevExpress.ExpressApp.Actions.SingleChoiceActionExecuteEventArgs args)
        {
            var node = args.SelectedChoiceActionItem?.Data as Model.IModelNavigationItem;
            Model.IModelView view = node?.View;
            if (view == null) return;
            IObjectSpace os = Application.CreateObjectSpace();
            if (view is Model.IModelListView) args.ShowViewParameters.CreatedView = Application.CreateListView(os, view.Id, true);
            else if (view is Model.IModelDetailView dv)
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
            else if (view is Model.IModelDashboardView) args.ShowViewParameters.CreatedView = Application.CreateDashboardView(os, view.Id, true);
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

// Stand-in declarations the web helper needs from namespaces other helpers own (vendor framework:
// DevExpress.ExpressApp core, DevExpress.Data, DevExpress.XtraScheduler, DevExpress.DataAccess).
// Minimal; the owners' versions replace these when merging.
using System;
using System.ComponentModel;
using System.Linq;
using DevExpress.ExpressApp.Model;

namespace DevExpress.ExpressApp
{
    public abstract partial class XafApplication
    {
        // NEEDED: CreateObjectSpace() must call OnObjectSpaceCreated(os) for every object space it hands
        // out; the web applications (001, 004) keep the last one and query it in OnLoggedOn.
        public event EventHandler<ObjectSpaceCreatedEventArgs> ObjectSpaceCreated;
        protected virtual void OnObjectSpaceCreated(IObjectSpace objectSpace) { ObjectSpaceCreated?.Invoke(this, new ObjectSpaceCreatedEventArgs(objectSpace)); }

        /// <summary>A new instance of every controller class of the modules' assemblies (and the framework's) of the given kind.</summary>
        public System.Collections.Generic.List<Controller> CreateControllers(Type baseType)
        {
            var result = new System.Collections.Generic.List<Controller>();
            foreach (Type t in Modules.Select(m => m.GetType().Assembly).Concat(new[] { typeof(XafApplication).Assembly }).Distinct().SelectMany(ModuleBase.SafeTypes))
            {
                if (!baseType.IsAssignableFrom(t) || t.IsAbstract || t.ContainsGenericParameters || t.GetConstructor(Type.EmptyTypes) == null) continue;
                if (t == typeof(Controller) || t == typeof(ViewController) || t == typeof(WindowController)) continue;
                try { result.Add((Controller)Activator.CreateInstance(t)); }
                catch (Exception e) { Console.Error.WriteLine(e); }
            }
            return result;
        }
    }

    public class ObjectSpaceCreatedEventArgs : EventArgs
    {
        public ObjectSpaceCreatedEventArgs(IObjectSpace objectSpace) { ObjectSpace = objectSpace; }
        public IObjectSpace ObjectSpace { get; }
    }

    public partial class ListView
    {
        public Editors.ListEditor Editor { get; set; }
        public IModelListView Model { get; set; }
    }

    public abstract partial class View
    {
        /// <summary>Raised before the view's layout is written to the user's model; a handler may cancel.</summary>
        public event CancelEventHandler ModelSaving;
    }

    public partial class ViewController
    {
        /// <summary>The designer's view type filter (DetailView or ListView).</summary>
        public Type TypeOfView { get; set; }
    }

    public partial class DetailView
    {
        public Editors.ViewEditMode ViewEditMode { get; set; }
    }
}

namespace DevExpress.ExpressApp.Editors
{
    public enum ViewEditMode { View, Edit }

    /// <summary>An item of a detail view that owns a control.</summary>
    public abstract partial class ViewItem
    {
        protected ViewItem(Type objectType, string id) { ObjectType = objectType; Id = id; }
        public Type ObjectType { get; }
        public string Id { get; }
        public object Control { get; private set; }
        public object CurrentObject { get; set; }
        public event EventHandler ControlCreated;
        protected abstract object CreateControlCore();
        public void CreateControl()
        {
            Control = CreateControlCore();
            ControlCreated?.Invoke(this, EventArgs.Empty);
        }
    }

    /// <summary>A view item that edits one property of the current object.</summary>
    public abstract partial class PropertyEditor : ViewItem
    {
        protected PropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model?.PropertyName) { Model = model; }
        public IModelMemberViewItem Model { get; }
        public string PropertyName { get { return Model?.PropertyName; } }
        public ViewEditMode ViewEditMode { get; set; }
        public object PropertyValue
        {
            get { return CurrentObject == null || PropertyName == null ? null : CurrentObject.GetType().GetProperty(PropertyName)?.GetValue(CurrentObject, null); }
        }
    }

    /// <summary>The editor that shows a list view's objects.</summary>
    public abstract partial class ListEditor
    {
        protected ListEditor(IModelListView model) { Model = model; }
        public IModelListView Model { get; }
        public object Control { get; private set; }
        protected abstract object CreateControlsCore();
        public object CreateControls() { return Control = CreateControlsCore(); }
    }
}

namespace DevExpress.ExpressApp.Actions
{
    public abstract partial class ActionBase
    {
        public Type TypeOfView { get; set; }
        public string TargetObjectsCriteria { get; set; }
        public string Shortcut { get; set; }
    }
}

namespace DevExpress.ExpressApp.SystemModule
{
    public partial class NewObjectViewController : ViewController { }

    /// <summary>Opens the current object of a list view on double click.</summary>
    public partial class ListViewProcessCurrentObjectController : ViewController<ListView> { }

    /// <summary>Lets the list's columns be sorted; web controllers override UpdateAllowSort.</summary>
    public partial class AllowSortListViewController : ViewController<ListView>
    {
        protected virtual void UpdateAllowSort() { }
    }

    /// <summary>Save, Save and Close, Save and New of a view's object space.</summary>
    public partial class ModificationsController : ViewController
    {
        public ModificationsController()
        {
            SaveAction = new Actions.SimpleAction(this, "Save", "Save") { Caption = "Save" };
            SaveAndCloseAction = new Actions.SimpleAction(this, "SaveAndClose", "Save") { Caption = "Save and Close" };
            SaveAndNewAction = new Actions.SimpleAction(this, "SaveAndNew", "Save") { Caption = "Save and New" };
            SaveAction.Execute += (s, e) => View?.ObjectSpace?.CommitChanges();
            SaveAndCloseAction.Execute += (s, e) => { View?.ObjectSpace?.CommitChanges(); View?.Close(); };
            SaveAndNewAction.Execute += (s, e) =>
            {
                View?.ObjectSpace?.CommitChanges();
                if (View is ObjectView ov && ov.ObjectTypeInfo != null)
                {
                    IObjectSpace os = Application.CreateObjectSpace();
                    e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, os.CreateObject(ov.ObjectTypeInfo.Type));
                }
            };
        }
        public Actions.SimpleAction SaveAction { get; }
        public Actions.SimpleAction SaveAndCloseAction { get; }
        public Actions.SimpleAction SaveAndNewAction { get; }
    }
}

namespace DevExpress.ExpressApp.CloneObject
{
    public partial class CloneObjectViewController : ViewController { }
}

namespace DevExpress.ExpressApp.ReportsV2
{
    public class ReportsModuleV2 : ModuleBase
    {
        public bool EnableInplaceReports { get; set; }
        public Type ReportDataType { get; set; }
    }
}

namespace DevExpress.Persistent.BaseImpl
{
    /// <summary>A stored report layout of the reports module V2.</summary>
    public class ReportDataV2 : BaseObject
    {
        public ReportDataV2(DevExpress.Xpo.Session session) : base(session) { }
    }
}

namespace DevExpress.Data
{
    public enum SummaryItemType { Sum, Min, Max, Count, Custom, Average, None }
}

namespace DevExpress.XtraScheduler
{
    public enum SchedulerViewType { Day, Week, Month, Timeline, WorkWeek, Gantt, Agenda, Year, FullWeek }

    public class TimeOfDayInterval
    {
        public TimeOfDayInterval(TimeSpan start, TimeSpan end) { Start = start; End = end; }
        public TimeSpan Start { get; }
        public TimeSpan End { get; }
    }

    public partial class Appointment
    {
        public object Id { get; set; }
    }
}

namespace DevExpress.DataAccess.ConnectionParameters
{
    public abstract class DataConnectionParametersBase { }
}

namespace DevExpress.DataAccess.Sql
{
    public class ConfigureDataConnectionEventArgs : EventArgs
    {
        public ConfigureDataConnectionEventArgs(string connectionName, DevExpress.DataAccess.ConnectionParameters.DataConnectionParametersBase parameters) { ConnectionName = connectionName; ConnectionParameters = parameters; }
        public string ConnectionName { get; }
        public DevExpress.DataAccess.ConnectionParameters.DataConnectionParametersBase ConnectionParameters { get; set; }
    }
}

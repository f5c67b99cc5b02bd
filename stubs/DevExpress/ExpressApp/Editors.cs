// Stand-in for the vendor application framework's view items and editors
// (DevExpress.ExpressApp.Editors): the items of detail and dashboard views. The Windows and web
// sides give them controls; here they hold their member, value and nested views.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Model;

namespace DevExpress.ExpressApp.Editors
{
    public enum ViewItemVisibility { Show, Hide, ShowEmptySpace }

    /// <summary>Names of the editors a member can ask for (EditorAlias).</summary>
    public static class EditorAliases
    {
        public const string DefaultPropertyEditor = "DefaultPropertyEditor";
        public const string StringPropertyEditor = "StringPropertyEditor";
        public const string LookupPropertyEditor = "LookupPropertyEditor";
        public const string DetailPropertyEditor = "DetailPropertyEditor";
        public const string ListPropertyEditor = "ListPropertyEditor";
        public const string HtmlPropertyEditor = "HtmlPropertyEditor";
        public const string RichTextPropertyEditor = "RichTextPropertyEditor";
        public const string CriteriaPropertyEditor = "CriteriaPropertyEditor";
    }

    public enum ViewEditMode { View, Edit }

    /// <summary>The member holding the type the criteria of a criteria-string member is about.</summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public sealed class CriteriaOptionsAttribute : Attribute
    {
        public CriteriaOptionsAttribute(string objectTypeMemberName) { ObjectTypeMemberName = objectTypeMemberName; }
        public string ObjectTypeMemberName { get; }
    }

    /// <summary>One item of a composite view, identified by Id; its control is made by the UI side.</summary>
    public abstract partial class ViewItem : IDisposable
    {
        protected ViewItem(Type objectType, string id) { ObjectType = objectType; Id = id; }
        public string Id { get; }
        public Type ObjectType { get; }
        public virtual string Caption { get; set; }
        public CompositeView View { get; internal set; }
        public object Control { get; private set; }
        public bool IsDisposed { get; private set; }
        public virtual object CurrentObject { get; set; }
        /// <summary>Raised when the item's control is made; a handler added once it is made (the controllers'
        /// OnViewControlsCreated, which the framework raises before it makes the items' controls) runs at once.</summary>
        public event EventHandler ControlCreated
        {
            add { controlCreated += value; if (Control != null) value(this, EventArgs.Empty); }
            remove { controlCreated -= value; }
        }
        private EventHandler controlCreated;
        public event EventHandler ControlCreating;

        public void SetView(View view) { View = view as CompositeView; }

        /// <summary>Makes the item's control (CreateControlCore of the UI side's editor) once.</summary>
        public void CreateControl()
        {
            if (Control == null) SetControl(CreateControlCore());
        }
        protected virtual object CreateControlCore() { return null; }

        /// <summary>Hands the item its control and tells the listeners.</summary>
        public void SetControl(object control)
        {
            ControlCreating?.Invoke(this, EventArgs.Empty);
            Control = control;
            OnControlCreated();
        }
        protected virtual void OnControlCreated() { controlCreated?.Invoke(this, EventArgs.Empty); }
        public virtual void Refresh() { }
        public virtual void Dispose() { IsDisposed = true; (Control as IDisposable)?.Dispose(); }
    }

    /// <summary>An item with no member (a label or a layout place holder).</summary>
    public class StaticViewItem : ViewItem
    {
        public StaticViewItem(Type objectType, string id) : base(objectType, id) { }
        public string Text { get; set; }
    }

    /// <summary>An item showing a control of the class its model names (ControlTypeName), made when the view's controls are.</summary>
    public class ControlViewItem : ViewItem
    {
        private readonly string controlTypeName;
        public ControlViewItem(Type objectType, string id, string controlTypeName) : base(objectType, id) { this.controlTypeName = controlTypeName; }
        protected override object CreateControlCore()
        {
            Type t = AppDomain.CurrentDomain.GetAssemblies().Select(a => a.GetType(controlTypeName)).FirstOrDefault(x => x != null);
            return t == null ? null : Activator.CreateInstance(t);
        }
    }

    /// <summary>Edits one member of the view's current object.</summary>
    public partial class PropertyEditor : ViewItem
    {
        private bool allowEdit = true;
        private object controlValue;

        public PropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model?.Id ?? model?.PropertyName)
        {
            Model = model;
            PropertyName = model?.PropertyName;
            Caption = model?.Caption;
            EditMask = model?.EditMask ?? model?.ModelMember?.EditMask;
            MemberInfo = PropertyName == null ? null : XafTypesInfo.Instance.FindTypeInfo(objectType)?.FindMember(PropertyName);
        }
        public IModelMemberViewItem Model { get; }
        public string PropertyName { get; }
        public IMemberInfo MemberInfo { get; }
        public Type MemberType { get { return MemberInfo?.MemberType; } }
        public ViewEditMode ViewEditMode { get; set; } = ViewEditMode.Edit;
        public string DisplayFormat { get; set; }
        public string EditMask { get; set; }
        public event EventHandler ValueStored;
        public event EventHandler ControlValueChanged;

        public bool AllowEdit
        {
            get { return allowEdit; }
            set { if (allowEdit == value) return; allowEdit = value; OnAllowEditChanged(); }
        }
        protected virtual void OnAllowEditChanged() { }

        public override object CurrentObject { get { return base.CurrentObject; } set { base.CurrentObject = value; ReadValue(); } }

        /// <summary>The member's value on the current object.</summary>
        public virtual object PropertyValue
        {
            get { return CurrentObject == null || MemberInfo == null ? null : MemberInfo.GetValue(CurrentObject); }
            set { if (CurrentObject != null && MemberInfo != null && !MemberInfo.IsReadOnly) { MemberInfo.SetValue(CurrentObject, value); ValueStored?.Invoke(this, EventArgs.Empty); } }
        }

        /// <summary>The value shown by the control (the UI side's GetControlValueCore).</summary>
        public object ControlValue { get { return Control != null ? GetControlValueCore() : controlValue; } set { controlValue = value; } }
        protected virtual object GetControlValueCore() { return controlValue; }
        protected virtual void ReadValueCore() { }
        public void ReadValue() { controlValue = PropertyValue; if (Control != null) ReadValueCore(); }
        public virtual void WriteValue() { PropertyValue = ControlValue; }
        protected virtual void OnControlValueChanged() { ControlValueChanged?.Invoke(this, EventArgs.Empty); }
        protected override void OnControlCreated() { base.OnControlCreated(); ReadValue(); }
        public override void Refresh() { ReadValue(); }
    }

    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public sealed partial class PropertyEditorAttribute : Attribute
    {
        public PropertyEditorAttribute(Type propertyType, bool isDefaultEditor) { PropertyType = propertyType; IsDefaultEditor = isDefaultEditor; }
        public PropertyEditorAttribute(Type propertyType, string alias, bool isDefaultEditor) : this(propertyType, isDefaultEditor) { Alias = alias; }
        public PropertyEditorAttribute(Type propertyType) : this(propertyType, false) { }
        public Type PropertyType { get; }
        public bool IsDefaultEditor { get; }
        public string Alias { get; }
    }

    /// <summary>Shows a collection member of the current object as a nested list view.</summary>
    public partial class ListPropertyEditor : PropertyEditor
    {
        private ListView listView;
        public ListPropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { }
        internal DetailView ParentView { get; set; }
        public NestedFrame Frame { get; private set; }

        /// <summary>The nested list view over the master object's collection, made on first use.</summary>
        public ListView ListView
        {
            get
            {
                if (listView == null && ParentView?.Application != null && MemberInfo != null)
                {
                    XafApplication app = ParentView.Application;
                    var source = new PropertyCollectionSource(ParentView.ObjectSpace, ObjectType, CurrentObject ?? ParentView.CurrentObject, MemberInfo);
                    string id = Model?.View ?? ObjectType.Name + "_" + PropertyName + "_ListView";
                    listView = app.CreateListView(id, source, false);
                    Frame = app.CreateNestedFrame(this, TemplateContext.NestedFrame);
                    Frame.SetView(listView);
                }
                return listView;
            }
        }
        /// <summary>The nested list follows the master object the item shows now (a nested detail view's reference filled by a save, say).</summary>
        protected override void ReadValueCore() { if (CurrentObject != null && listView?.CollectionSource is PropertyCollectionSource s && !ReferenceEquals(s.MasterObject, CurrentObject)) s.SetMasterObject(CurrentObject); }
        public override void Refresh() { listView?.Refresh(); }
        public override void Dispose() { Frame?.Dispose(); listView?.Dispose(); base.Dispose(); }
    }

    /// <summary>Shows a reference member of the current object as a nested detail view (the model's View, else its class's) in the master's object space.</summary>
    public partial class DetailPropertyEditor : PropertyEditor
    {
        private DetailView detailView;
        public DetailPropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { }
        public NestedFrame Frame { get; private set; }

        /// <summary>The nested detail view of the referenced object (none yet: an empty one of the member's class), made on first use.</summary>
        public DetailView DetailView
        {
            get
            {
                if (detailView == null && View?.Application != null && MemberInfo != null)
                {
                    XafApplication app = View.Application;
                    detailView = app.CreateNestedDetailView(View.ObjectSpace, Model?.View ?? XafApplication.GetDetailViewId(MemberInfo.MemberType), MemberInfo.MemberType, PropertyValue);
                    Frame = app.CreateNestedFrame(this, TemplateContext.NestedFrame);
                    Frame.SetView(detailView);
                }
                return detailView;
            }
        }
        /// <summary>The nested view follows the reference the member holds now (filled by a save, say).</summary>
        protected override void ReadValueCore() { if (detailView != null && !ReferenceEquals(detailView.CurrentObject, PropertyValue)) detailView.CurrentObject = PropertyValue; }
        public override void Dispose() { Frame?.Dispose(); detailView?.Dispose(); base.Dispose(); }
    }

    /// <summary>Shows a list view's objects; the Windows and web sides derive their grids from it.</summary>
    public abstract partial class ListEditor : IDisposable
    {
        protected ListEditor() { }
        protected ListEditor(IModelListView model) { Model = model; }
        public IModelListView Model { get; set; }
        public object Control { get; protected set; }
        public bool AllowEdit { get; set; }
        public virtual IList List { get; set; }
        public ListView ListView { get; set; }
        public virtual object FocusedObject { get; set; }
        public virtual IList GetSelectedObjects() { return FocusedObject == null ? new object[0] : new[] { FocusedObject }; }
        public event EventHandler ControlsCreated;
        public event EventHandler SelectionChanged;
        public event EventHandler FocusedObjectChanged;

        /// <summary>Makes the editor's control (CreateControlsCore of the UI side) once.</summary>
        public object CreateControls()
        {
            if (Control != null) return Control;
            Control = CreateControlsCore();
            if (List != null) AssignDataSourceToControl(List);
            ControlsCreated?.Invoke(this, EventArgs.Empty);
            return Control;
        }
        protected virtual object CreateControlsCore() { return null; }
        protected virtual void AssignDataSourceToControl(object dataSource) { }
        public void SetDataSource(IList list) { List = list; if (Control != null) AssignDataSourceToControl(list); }
        public virtual void Refresh() { if (Control != null) AssignDataSourceToControl(List); }
        public virtual void Dispose() { (Control as IDisposable)?.Dispose(); }
        protected void OnSelectionChanged() { SelectionChanged?.Invoke(this, EventArgs.Empty); }
        protected void OnFocusedObjectChanged() { FocusedObjectChanged?.Invoke(this, EventArgs.Empty); }
    }

    /// <summary>A column of a list editor, by property.</summary>
    public abstract partial class ColumnWrapper
    {
        public abstract string PropertyName { get; }
        public abstract string Caption { get; set; }
        public abstract int Width { get; set; }
        public abstract bool Visible { get; }
        public abstract int VisibleIndex { get; set; }
        public abstract int SortIndex { get; set; }
        public abstract Data.ColumnSortOrder SortOrder { get; set; }
    }

    public abstract partial class ColumnsListEditor : ListEditor
    {
        protected ColumnsListEditor(IModelListView model) : base(model) { }
        public abstract IList<ColumnWrapper> Columns { get; }
        public ColumnWrapper FindColumn(string propertyName) { return Columns.FirstOrDefault(c => c.PropertyName == propertyName); }
    }
}

namespace DevExpress.ExpressApp
{
    /// <summary>A dashboard item showing the view its model names in a nested frame.</summary>
    public partial class DashboardViewItem : Editors.ViewItem
    {
        private View innerView;
        public DashboardViewItem(string id) : base(null, id) { }
        public NestedFrame Frame { get; private set; }

        /// <summary>The shown view (named by the item's model View), made on first use.</summary>
        public View InnerView
        {
            get
            {
                if (innerView == null && View?.Application != null && View.Model != null)
                {
                    var model = (View.Model as global::DevExpress.ExpressApp.Model.IModelDashboardView)?.Items?[Id];
                    string viewId = model?.GetValue<string>("View") ?? Id;
                    innerView = View.Application.CreateView(View.Application.CreateObjectSpace(), viewId);
                    Frame = View.Application.CreateNestedFrame(this, TemplateContext.View);
                    if (innerView != null) Frame.SetView(innerView);
                }
                return innerView;
            }
        }
    }
}

// Pending declarations of the win1 helper in namespaces it does not own (DevExpress.ExpressApp
// core, owned by the xaf helper): the view items, property editors and list editors that the
// Windows editors build on. Stand-in for the vendor framework; written from the callers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using DevExpress.ExpressApp.Model;

namespace DevExpress.ExpressApp.Editors
{
    /// <summary>An element of a view that owns a control.</summary>
    public abstract partial class ViewItem : IDisposable
    {
        protected ViewItem(Type objectType, string id) { ObjectType = objectType; Id = id; }
        public string Id { get; }
        public Type ObjectType { get; }
        public virtual string Caption { get; set; }
        public View View { get; private set; }
        public object Control { get; private set; }
        public virtual object CurrentObject { get; set; }
        public event EventHandler ControlCreated;
        public void SetView(View view) { View = view; }
        protected abstract object CreateControlCore();
        public void CreateControl()
        {
            if (Control != null) return;
            Control = CreateControlCore();
            OnControlCreated();
        }
        protected virtual void OnControlCreated() { ControlCreated?.Invoke(this, EventArgs.Empty); }
        public virtual void Refresh() { }
        public virtual void Dispose() { (Control as IDisposable)?.Dispose(); }
    }

    /// <summary>Shows and edits one property of the current object.</summary>
    public abstract partial class PropertyEditor : ViewItem
    {
        private bool allowEdit = true;
        protected PropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model?.PropertyName)
        {
            Model = model;
            PropertyName = model?.PropertyName;
            MemberInfo = PropertyName == null ? null : XafTypesInfo.Instance.FindTypeInfo(objectType)?.FindMember(PropertyName);
        }
        public IModelMemberViewItem Model { get; }
        public string PropertyName { get; }
        public DC.IMemberInfo MemberInfo { get; }
        public bool AllowEdit { get { return allowEdit; } set { if (allowEdit == value) return; allowEdit = value; OnAllowEditChanged(); } }
        public object PropertyValue
        {
            get { return CurrentObject == null || MemberInfo == null ? null : MemberInfo.GetValue(CurrentObject); }
            set { if (CurrentObject != null && MemberInfo != null && !MemberInfo.IsReadOnly) MemberInfo.SetValue(CurrentObject, value); }
        }
        public object ControlValue { get { return GetControlValueCore(); } }
        public event EventHandler ControlValueChanged;

        protected virtual void OnAllowEditChanged() { }
        protected virtual object GetControlValueCore() { return null; }
        protected virtual void ReadValueCore() { }
        public void ReadValue() { if (Control != null) ReadValueCore(); }
        public virtual void WriteValue() { if (Control != null && CurrentObject != null) PropertyValue = ControlValue; }
        protected virtual void OnControlValueChanged() { ControlValueChanged?.Invoke(this, EventArgs.Empty); }
        public override object CurrentObject { get { return base.CurrentObject; } set { base.CurrentObject = value; ReadValue(); } }
        protected override void OnControlCreated() { base.OnControlCreated(); ReadValue(); }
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

    /// <summary>Shows a list view's objects in a control.</summary>
    public abstract partial class ListEditor : IDisposable
    {
        protected ListEditor() { }
        protected ListEditor(IModelListView model) { Model = model; }
        public IModelListView Model { get; protected set; }
        public object Control { get; private set; }
        public bool AllowEdit { get; set; }
        public virtual IList List { get; private set; }
        public virtual object FocusedObject { get; set; }
        public virtual IList GetSelectedObjects() { return FocusedObject == null ? new object[0] : new[] { FocusedObject }; }
        public event EventHandler ControlsCreated;
        public event EventHandler SelectionChanged;
        public event EventHandler FocusedObjectChanged;
        protected abstract object CreateControlsCore();
        public void CreateControls() { if (Control != null) return; Control = CreateControlsCore(); ControlsCreated?.Invoke(this, EventArgs.Empty); }
        protected virtual void AssignDataSourceToControl(object dataSource) { }
        public void SetDataSource(IList list) { List = list; if (Control != null) AssignDataSourceToControl(list); }
        public virtual void Refresh() { if (Control != null) AssignDataSourceToControl(List); }
        protected void OnSelectionChanged() { SelectionChanged?.Invoke(this, EventArgs.Empty); }
        protected void OnFocusedObjectChanged() { FocusedObjectChanged?.Invoke(this, EventArgs.Empty); }
        public virtual void Dispose() { (Control as IDisposable)?.Dispose(); }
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
    public partial class ListView
    {
        public Editors.ListEditor Editor { get; set; }
    }
}

namespace DevExpress.ExpressApp.SystemModule
{
    public enum ModificationsHandlingMode { AutoCommit, AutoRollback, Confirmation, Disabled }

    public partial class ModificationsController : ViewController
    {
        public ModificationsHandlingMode ModificationsHandlingMode { get; set; } = ModificationsHandlingMode.Confirmation;
    }
}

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
    // ViewItem, PropertyEditor and ListEditor follow the xaf helper's declarations (same members).

    /// <summary>One item of a view, identified by Id; its control is made by the UI side.</summary>
    public abstract partial class ViewItem : IDisposable
    {
        protected ViewItem(Type objectType, string id) { ObjectType = objectType; Id = id; }
        public string Id { get; }
        public Type ObjectType { get; }
        public string Caption { get; set; }
        public object Control { get; private set; }
        public bool IsDisposed { get; private set; }
        public event EventHandler ControlCreated;
        public event EventHandler ControlCreating;
        public void SetControl(object control)
        {
            ControlCreating?.Invoke(this, EventArgs.Empty);
            Control = control;
            ControlCreated?.Invoke(this, EventArgs.Empty);
        }
        public virtual void Refresh() { }
        public virtual void Dispose() { IsDisposed = true; }
    }

    /// <summary>Edits one member of the view's current object.</summary>
    public partial class PropertyEditor : ViewItem
    {
        public PropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model?.Id)
        {
            Model = model;
            PropertyName = model?.PropertyName;
            Caption = model?.Caption;
            MemberInfo = PropertyName == null ? null : XafTypesInfo.Instance.FindTypeInfo(objectType)?.FindMember(PropertyName);
        }
        public IModelMemberViewItem Model { get; }
        public string PropertyName { get; }
        public DC.IMemberInfo MemberInfo { get; }
        public object CurrentObject { get; set; }
        public bool AllowEdit { get; set; } = true;
        public virtual object PropertyValue
        {
            get { return CurrentObject == null || MemberInfo == null ? null : MemberInfo.GetValue(CurrentObject); }
            set { if (CurrentObject != null && MemberInfo != null) MemberInfo.SetValue(CurrentObject, value); }
        }
        public object ControlValue { get; set; }
        public void WriteValue() { PropertyValue = ControlValue; }
        public void ReadValue() { ControlValue = PropertyValue; }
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

    /// <summary>Shows a list view's objects; the Windows and web sides derive their grids from it.</summary>
    public abstract partial class ListEditor : IDisposable
    {
        protected ListEditor() { }
        protected ListEditor(IModelListView model) { Model = model; }
        public IModelListView Model { get; set; }
        public object Control { get; protected set; }
        public IList List { get; set; }
        public ListView ListView { get; set; }
        public abstract IList GetSelectedObjects();
        public virtual object FocusedObject { get; set; }
        public virtual void Refresh() { }
        public virtual void Dispose() { }
        public event EventHandler SelectionChanged;
        public event EventHandler FocusedObjectChanged;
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

    /// <summary>A list editor with columns, one per model column.</summary>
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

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

    /// <summary>One item of a composite view, identified by Id; its control is made by the UI side.</summary>
    public abstract partial class ViewItem : IDisposable
    {
        protected ViewItem(Type objectType, string id) { ObjectType = objectType; Id = id; }
        public string Id { get; }
        public Type ObjectType { get; }
        public string Caption { get; set; }
        public CompositeView View { get; internal set; }
        public object Control { get; private set; }
        public bool IsDisposed { get; private set; }
        public event EventHandler ControlCreated;
        public event EventHandler ControlCreating;

        /// <summary>Hands the item its control (the UI side calls this) and tells the listeners.</summary>
        public void SetControl(object control)
        {
            ControlCreating?.Invoke(this, EventArgs.Empty);
            Control = control;
            ControlCreated?.Invoke(this, EventArgs.Empty);
        }
        public virtual void Refresh() { }
        public virtual void Dispose() { IsDisposed = true; }
    }

    /// <summary>An item with no member (a label or a layout place holder).</summary>
    public class StaticViewItem : ViewItem
    {
        public StaticViewItem(Type objectType, string id) : base(objectType, id) { }
        public string Text { get; set; }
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
        public IMemberInfo MemberInfo { get; }
        public Type MemberType { get { return MemberInfo?.MemberType; } }
        public object CurrentObject { get; set; }
        public bool AllowEdit { get; set; } = true;
        public string DisplayFormat { get; set; }
        public string EditMask { get; set; }
        public event EventHandler ValueStored;

        /// <summary>The member's value on the current object.</summary>
        public virtual object PropertyValue
        {
            get { return CurrentObject == null || MemberInfo == null ? null : MemberInfo.GetValue(CurrentObject); }
            set { if (CurrentObject != null && MemberInfo != null) { MemberInfo.SetValue(CurrentObject, value); ValueStored?.Invoke(this, EventArgs.Empty); } }
        }
        public object ControlValue { get; set; }
        public void WriteValue() { PropertyValue = ControlValue; }
        public void ReadValue() { ControlValue = PropertyValue; }
        public override void Refresh() { ReadValue(); }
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
        public override void Refresh() { listView?.Refresh(); }
        public override void Dispose() { Frame?.Dispose(); listView?.Dispose(); base.Dispose(); }
    }

    /// <summary>Shows a reference member of the current object as a nested detail view.</summary>
    public partial class DetailPropertyEditor : PropertyEditor
    {
        public DetailPropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { }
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

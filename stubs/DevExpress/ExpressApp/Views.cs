// Stand-in for the vendor application framework (DevExpress.ExpressApp): views, collection sources
// and type information. A view holds an object space and its objects; the Windows side builds
// controls for it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Editors;

namespace DevExpress.ExpressApp
{
    public abstract partial class View : IDisposable
    {
        protected View(string id, IObjectSpace objectSpace, ITypeInfo objectTypeInfo, bool isRoot)
        {
            Id = id; ObjectSpace = objectSpace; ObjectTypeInfo = objectTypeInfo; IsRoot = isRoot;
        }

        public string Id { get; set; }
        public string Caption { get; set; }
        public object Tag { get; set; }
        /// <summary>The view's node in the application model.</summary>
        public global::DevExpress.ExpressApp.Model.IModelView Model { get; set; }
        public XafApplication Application { get; internal set; }
        public bool IsDisposed { get; private set; }
        public IObjectSpace ObjectSpace { get; protected set; }
        public ITypeInfo ObjectTypeInfo { get; }
        public bool IsRoot { get; }
        public Frame Frame { get; internal set; }
        public object Control { get; protected set; }
        public bool IsControlCreated { get { return Control != null; } }
        public Utils.BoolList AllowEdit { get; } = new Utils.BoolList();
        public Utils.BoolList AllowNew { get; } = new Utils.BoolList();
        public Utils.BoolList AllowDelete { get; } = new Utils.BoolList();
        public abstract IList SelectedObjects { get; }
        public virtual object CurrentObject { get; set; }

        public event EventHandler ControlsCreated;
        /// <summary>Raised before the view's layout is written to the user's model; a handler may cancel.</summary>
        public event System.ComponentModel.CancelEventHandler ModelSaving;
        public event EventHandler CurrentObjectChanged;
        public event EventHandler SelectionChanged;
        public event EventHandler Closing;
        public event EventHandler Closed;
        public event EventHandler Disposing;
        public event EventHandler<CancelEventArgs> QueryCanClose;

        /// <summary>Hands the view its control and tells the controllers.</summary>
        public void SetControl(object control)
        {
            Control = control;
            ControlsCreated?.Invoke(this, EventArgs.Empty);
        }

        protected void OnCurrentObjectChanged() { CurrentObjectChanged?.Invoke(this, EventArgs.Empty); }
        public void OnSelectionChanged() { SelectionChanged?.Invoke(this, EventArgs.Empty); }

        /// <summary>Closes the view; the window that shows it closes with it.</summary>
        public virtual bool Close() { return Close(true); }
        public virtual bool Close(bool isDelayed)
        {
            var e = new CancelEventArgs();
            QueryCanClose?.Invoke(this, e);
            if (e.Cancel) return false;
            Closing?.Invoke(this, EventArgs.Empty);
            Closed?.Invoke(this, EventArgs.Empty);
            (Frame as Window)?.Close();
            return true;
        }

        /// <summary>Reads the view's objects again from its object space.</summary>
        public virtual void Refresh() { RefreshDataSource(); }
        protected virtual void RefreshDataSource() { }
        /// <summary>Keeps the user's view settings in the view's model (a list view: its grid's layout).</summary>
        public virtual void SaveModel() { }

        public virtual void Dispose()
        {
            if (IsDisposed) return;
            Disposing?.Invoke(this, EventArgs.Empty);
            IsDisposed = true;
        }
    }

    public abstract partial class ObjectView : View
    {
        protected ObjectView(string id, IObjectSpace os, ITypeInfo typeInfo, bool isRoot) : base(id, os, typeInfo, isRoot) { }
        public global::DevExpress.ExpressApp.Model.IModelClass ModelClass { get { return (Model as global::DevExpress.ExpressApp.Model.IModelObjectView)?.ModelClass; } }
    }

    /// <summary>A view made of view items (a detail view's property editors, a dashboard's items).</summary>
    public abstract partial class CompositeView : ObjectView
    {
        private List<ViewItem> items;
        protected CompositeView(string id, IObjectSpace os, ITypeInfo typeInfo, bool isRoot) : base(id, os, typeInfo, isRoot) { }

        public IList<ViewItem> Items { get { if (items == null) { items = new List<ViewItem>(); CreateItems(items); } return items; } }
        protected virtual void CreateItems(List<ViewItem> list) { }
        public ViewItem FindItem(string id) { return Items.FirstOrDefault(i => i.Id == id); }
        public IList<T> GetItems<T>() { return Items.OfType<T>().ToList(); }
        public event EventHandler<ViewItemsChangedEventArgs> ItemsChanged;
        protected void OnItemsChanged() { ItemsChanged?.Invoke(this, new ViewItemsChangedEventArgs()); }

        public override void Dispose()
        {
            if (items != null) foreach (ViewItem i in items) i.Dispose();
            base.Dispose();
        }
    }

    public class ViewItemsChangedEventArgs : EventArgs { }

    public partial class DetailView : CompositeView
    {
        private object currentObject;
        public DetailView(string id, IObjectSpace os, object obj, bool isRoot)
            : base(id, os, XafTypesInfo.Instance.FindTypeInfo(obj?.GetType()), isRoot) { currentObject = obj; }
        internal DetailView(string id, IObjectSpace os, Type objectType, object obj)
            : base(id, os, XafTypesInfo.Instance.FindTypeInfo(objectType), false) { currentObject = obj; }

        public new global::DevExpress.ExpressApp.Model.IModelDetailView Model { get { return base.Model as global::DevExpress.ExpressApp.Model.IModelDetailView; } set { base.Model = value; } }
        public Editors.ViewEditMode ViewEditMode { get; set; } = Editors.ViewEditMode.Edit;

        public override object CurrentObject
        {
            get { return currentObject; }
            set
            {
                currentObject = value;
                if (value != null) foreach (PropertyEditor pe in GetItems<PropertyEditor>()) pe.CurrentObject = value;
                OnCurrentObjectChanged();
            }
        }
        public override IList SelectedObjects { get { return currentObject == null ? new object[0] : new[] { currentObject }; } }
        /// <summary>Each item shows its member again (a nested list reads its collection anew).</summary>
        protected override void RefreshDataSource() { foreach (ViewItem item in Items) item.Refresh(); }

        /// <summary>One editor per item of the view's model: a list editor for collections, a property editor otherwise.</summary>
        protected override void CreateItems(List<ViewItem> list)
        {
            var modelItems = Model?.Items;
            if (modelItems == null) return;
            foreach (global::DevExpress.ExpressApp.Model.IModelViewItem mi in modelItems)
            {
                var member = mi as global::DevExpress.ExpressApp.Model.IModelMemberViewItem;
                IMemberInfo info = member == null ? null : ObjectTypeInfo?.FindMember(member.PropertyName);
                ViewItem item;
                string control = (mi as global::DevExpress.ExpressApp.Model.IModelNode)?.GetValue<string>("ControlTypeName");
                if (!string.IsNullOrEmpty(control)) item = new ControlViewItem(ObjectTypeInfo?.Type, mi.Id, control);
                else if (info == null) item = new StaticViewItem(ObjectTypeInfo?.Type, mi.Id);
                else if (info.IsList) item = new ListPropertyEditor(ObjectTypeInfo.Type, member) { ParentView = this };
                else item = new PropertyEditor(ObjectTypeInfo.Type, member);
                item.View = this;
                if (item is PropertyEditor pe) pe.CurrentObject = currentObject;
                list.Add(item);
            }
        }
    }

    public partial class ListView : CompositeView
    {
        private IList selected = new List<object>();
        public ListView(string id, CollectionSourceBase source, bool isRoot)
            : base(id, source.ObjectSpace, XafTypesInfo.Instance.FindTypeInfo(source.ObjectTypeInfo.Type), isRoot) { CollectionSource = source; }
        public ListView(CollectionSourceBase source, ListEditor editor, bool isRoot) : this(null, source, isRoot) { Editor = editor; }

        public new global::DevExpress.ExpressApp.Model.IModelListView Model { get { return base.Model as global::DevExpress.ExpressApp.Model.IModelListView; } set { base.Model = value; } }
        public CollectionSourceBase CollectionSource { get; }
        public ListEditor Editor { get; set; }
        public object MasterObject { get { return (CollectionSource as PropertyCollectionSource)?.MasterObject; } }
        /// <summary>The detail view the list's objects open in: the model's DetailViewID, else the class's own.</summary>
        public string DetailViewId(object obj) { return Model?.GetValue<string>("DetailViewID") ?? XafApplication.GetDetailViewId(obj.GetType()); }
        public override IList SelectedObjects { get { return selected; } }
        public override object CurrentObject { get { return selected.Count > 0 ? selected[0] : null; } set { SetSelection(value == null ? new object[0] : new[] { value }); } }

        public void SetSelection(IList objects)
        {
            selected = objects.Cast<object>().ToList();
            OnCurrentObjectChanged();
            OnSelectionChanged();
        }

        protected override void RefreshDataSource()
        {
            CollectionSource.Reload();
            Editor?.Refresh();
        }

        /// <summary>Keeps the grid's layout in the view's model: the widths its columns were dragged to.</summary>
        public override void SaveModel()
        {
            if (Editor is ColumnsListEditor editor && Model?.Columns != null)
                foreach (ColumnWrapper c in editor.Columns)
                {
                    global::DevExpress.ExpressApp.Model.IModelColumn column = Model.Columns.FirstOrDefault(m => m.PropertyName == c.PropertyName);
                    if (column != null) column.Width = c.Width;
                }
        }
    }

    public partial class DashboardView : CompositeView
    {
        public DashboardView(string id, IObjectSpace os, bool isRoot) : base(id, os, null, isRoot) { }
        public override IList SelectedObjects { get { return new object[0]; } }

        /// <summary>One dashboard item per item of the view's model, each showing the view it names.</summary>
        protected override void CreateItems(List<ViewItem> list)
        {
            var modelItems = (Model as global::DevExpress.ExpressApp.Model.IModelDashboardView)?.Items;
            if (modelItems == null) return;
            foreach (global::DevExpress.ExpressApp.Model.IModelViewItem mi in modelItems) list.Add(new DashboardViewItem(mi.Id) { View = this });
        }
    }

    /// <summary>
    /// The objects a list view shows: the given type loaded through the object space, filtered by its
    /// criteria (all criteria of the dictionary together). Criteria changes between BeginUpdateCriteria
    /// and EndUpdateCriteria reload once.
    /// </summary>
    public partial class CollectionSourceBase
    {
        private ProxyCollection collection;
        private int updating;
        private readonly List<object> added = new List<object>();

        public CollectionSourceBase(IObjectSpace objectSpace, Type objectType)
        {
            ObjectSpace = objectSpace;
            ObjectTypeInfo = XafTypesInfo.Instance.FindTypeInfo(objectType);
            Criteria = new CriteriaDictionary();
            Criteria.Changed += (s, e) => { if (updating == 0) Reload(); };
            // a refreshed object space reads its objects again: the list shows them
            if (objectSpace != null) objectSpace.Reloaded += (s, e) => Reload();
        }

        public IObjectSpace ObjectSpace { get; }
        public ITypeInfo ObjectTypeInfo { get; }
        public CriteriaDictionary Criteria { get; }
        public List<DevExpress.Xpo.SortProperty> Sorting { get; } = new List<DevExpress.Xpo.SortProperty>();
        public bool IsLoaded { get { return collection != null; } }
        public event EventHandler CollectionChanged;

        public void BeginUpdateCriteria() { updating++; }
        public void EndUpdateCriteria() { if (--updating <= 0) { updating = 0; Reload(); } }

        /// <summary>The criteria of the dictionary joined by And.</summary>
        public Data.Filtering.CriteriaOperator GetTotalCriteria()
        {
            return Data.Filtering.CriteriaOperator.And(Criteria.Values.Where(c => !ReferenceEquals(c, null)).ToArray());
        }

        protected virtual IList CreateOriginalCollection() { return ObjectSpace.GetObjects(ObjectTypeInfo.Type, GetTotalCriteria()); }

        /// <summary>The shown collection: the object space's collection wrapped with the objects added by hand.</summary>
        public object Collection { get { return collection ?? (collection = new ProxyCollection(CreateOriginalCollection(), added)); } }
        public virtual IList List { get { return (IList)Collection; } }

        public virtual void Add(object obj) { if (!added.Contains(obj)) added.Add(obj); collection?.Reset(); CollectionChanged?.Invoke(this, EventArgs.Empty); }
        public virtual void Remove(object obj) { added.Remove(obj); (collection?.OriginalCollection as IList)?.Remove(obj); collection?.Reset(); CollectionChanged?.Invoke(this, EventArgs.Empty); }
        // a new persistent object its session no longer saves (rolled back) is gone: no reload shows it again
        public virtual void Reload() { added.RemoveAll(o => o is DevExpress.Xpo.PersistentBase p && XafTypesInfo.Instance.FindTypeInfo(o.GetType()).IsPersistent && p.Session.IsNewObject(p) && !p.Session.IsObjectToSave(p)); collection = null; CollectionChanged?.Invoke(this, EventArgs.Empty); }
        public int GetCount() { return List.Count; }
    }

    /// <summary>Named criteria of a collection source; a change is announced.</summary>
    public class CriteriaDictionary : Dictionary<string, Data.Filtering.CriteriaOperator>
    {
        public event EventHandler Changed;
        public new Data.Filtering.CriteriaOperator this[string key]
        {
            get { return TryGetValue(key, out Data.Filtering.CriteriaOperator c) ? c : null; }
            set { base[key] = value; Changed?.Invoke(this, EventArgs.Empty); }
        }
        public new void Remove(string key) { if (base.Remove(key)) Changed?.Invoke(this, EventArgs.Empty); }
        public new void Clear() { base.Clear(); Changed?.Invoke(this, EventArgs.Empty); }
    }

    /// <summary>A list over the object space's collection (OriginalCollection) plus objects added by hand.</summary>
    public class ProxyCollection : IList, ITypedList
    {
        private readonly List<object> extra;
        private List<object> items;
        public ProxyCollection(IList original, List<object> extra) { OriginalCollection = original; this.extra = extra ?? new List<object>(); }
        public object OriginalCollection { get; }
        internal void Reset() { items = null; }
        private List<object> Items { get { return items ?? (items = ((IEnumerable)OriginalCollection ?? new object[0]).Cast<object>().Concat(extra).Distinct().ToList()); } }

        public object this[int index] { get { return Items[index]; } set { Items[index] = value; } }
        public bool IsReadOnly { get { return false; } }
        public bool IsFixedSize { get { return false; } }
        public int Count { get { return Items.Count; } }
        public object SyncRoot { get { return this; } }
        public bool IsSynchronized { get { return false; } }
        public int Add(object value) { extra.Add(value); Reset(); return Items.IndexOf(value); }
        public void Clear() { extra.Clear(); Reset(); }
        public bool Contains(object value) { return Items.Contains(value); }
        public int IndexOf(object value) { return Items.IndexOf(value); }
        /// <summary>
        /// The index is ignored: the value joins the hand-added objects and its position follows
        /// from the merged list. The IList.Insert contract instead places the value at the given
        /// index.
        /// </summary>
        public void Insert(int index, object value) { Add(value); }
        public void Remove(object value) { extra.Remove(value); (OriginalCollection as IList)?.Remove(value); Reset(); }
        public void RemoveAt(int index) { Remove(Items[index]); }
        public void CopyTo(Array array, int index) { ((ICollection)Items).CopyTo(array, index); }
        public IEnumerator GetEnumerator() { return Items.GetEnumerator(); }
        public string GetListName(PropertyDescriptor[] listAccessors) { return ""; }
        public PropertyDescriptorCollection GetItemProperties(PropertyDescriptor[] listAccessors)
        {
            Type t = (OriginalCollection as ITypedList) != null ? null : Items.FirstOrDefault()?.GetType();
            if (OriginalCollection is ITypedList tl) return tl.GetItemProperties(listAccessors);
            return t == null ? new PropertyDescriptorCollection(new PropertyDescriptor[0]) : TypeDescriptor.GetProperties(t);
        }
    }

    public class CollectionSource : CollectionSourceBase
    {
        public CollectionSource(IObjectSpace objectSpace, Type objectType) : base(objectSpace, objectType) { }
        /// <summary>
        /// This stub ignores the isServerMode argument, so the objects always load as one in-memory
        /// list. In XAF a true value makes the collection source work in server mode and fetch rows
        /// from the database as the grid needs them.
        /// </summary>
        public CollectionSource(IObjectSpace objectSpace, Type objectType, bool isServerMode) : base(objectSpace, objectType) { }
    }

    /// <summary>The objects of a collection property of a master object (a nested list view).</summary>
    public class PropertyCollectionSource : CollectionSourceBase
    {
        public PropertyCollectionSource(IObjectSpace objectSpace, Type masterObjectType, object masterObject, IMemberInfo memberInfo)
            : base(objectSpace, memberInfo.ListElementType ?? typeof(object))
        {
            MasterObjectType = masterObjectType; MasterObject = masterObject; MemberInfo = memberInfo;
        }
        public Type MasterObjectType { get; }
        public object MasterObject { get; private set; }
        public IMemberInfo MemberInfo { get; }
        public event EventHandler MasterObjectChanged;

        public void SetMasterObject(object obj) { MasterObject = obj; Reload(); MasterObjectChanged?.Invoke(this, EventArgs.Empty); }

        /// <summary>The master's collection, filtered by the criteria.</summary>
        protected override IList CreateOriginalCollection()
        {
            IList all = MasterObject == null ? new List<object>() : (MemberInfo.GetValue(MasterObject) as IEnumerable)?.Cast<object>().ToList() ?? new List<object>();
            var c = GetTotalCriteria();
            if (ReferenceEquals(c, null)) return MasterObject == null ? all : (MemberInfo.GetValue(MasterObject) as IList ?? all);
            return all.Cast<object>().Where(o => c.Fit(o)).ToList();
        }

        /// <summary>Adds to the master's collection and keeps the object shown (a property that builds its collection anew at each read, as 006 ProductFinder's, would lose it).</summary>
        public override void Add(object obj) { (MemberInfo.GetValue(MasterObject) as IList)?.Add(obj); base.Add(obj); }
        public override void Remove(object obj) { (MemberInfo.GetValue(MasterObject) as IList)?.Remove(obj); base.Remove(obj); Reload(); }
    }
}

namespace DevExpress.ExpressApp.DC
{
    public interface ITypeInfo
    {
        Type Type { get; }
        string Name { get; }
        string FullName { get; }
        bool IsPersistent { get; }
        IEnumerable<IMemberInfo> Members { get; }
        IMemberInfo FindMember(string name);
        IMemberInfo KeyMember { get; }
        T FindAttribute<T>() where T : Attribute;
    }

    public partial interface IMemberInfo
    {
        string Name { get; }
        Type MemberType { get; }
        ITypeInfo Owner { get; }
        bool IsPublic { get; }
        bool IsReadOnly { get; }
        bool IsPersistent { get; }
        bool IsList { get; }
        Type ListElementType { get; }
        object GetValue(object obj);
        void SetValue(object obj, object value);
        T FindAttribute<T>() where T : Attribute;
    }

    internal class TypeInfo : ITypeInfo
    {
        private List<IMemberInfo> members;
        public TypeInfo(Type type) { Type = type; }
        public Type Type { get; }
        public string Name { get { return Type.Name; } }
        public string FullName { get { return Type.FullName; } }
        public bool IsPersistent { get { return typeof(DevExpress.Xpo.PersistentBase).IsAssignableFrom(Type) && !Type.IsDefined(typeof(DevExpress.Xpo.NonPersistentAttribute), true); } }
        public IEnumerable<IMemberInfo> Members
        {
            get
            {
                if (members == null)
                    members = Type.GetProperties(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance)
                        .GroupBy(p => p.Name).Select(g => (IMemberInfo)new MemberInfo(this, g.OrderByDescending(p => Depth(p.DeclaringType)).First()))
                        // a persistent class's public fields are members too (the classes over database views declare their columns as fields)
                        .Concat(Type.GetFields(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance)
                            .Where(f => IsPersistentClass && !Type.GetProperties().Any(p => p.Name == f.Name)).Select(f => (IMemberInfo)new MemberInfo(this, f))).ToList();
                return members;
            }
        }
        private bool IsPersistentClass { get { return typeof(DevExpress.Xpo.PersistentBase).IsAssignableFrom(Type); } }
        private static int Depth(Type t) { int d = 0; while (t != null) { d++; t = t.BaseType; } return d; }
        public IMemberInfo FindMember(string name) { return Members.FirstOrDefault(m => m.Name == name); }
        /// <summary>
        /// This stub always takes the member named Oid as the key, so a class whose key has another
        /// name gets null here. XAF instead takes the key member from the class's persistence
        /// metadata.
        /// </summary>
        public IMemberInfo KeyMember { get { return FindMember("Oid"); } }
        public T FindAttribute<T>() where T : Attribute { return (T)Attribute.GetCustomAttribute(Type, typeof(T), true); }
    }

    internal partial class MemberInfo : IMemberInfo
    {
        private readonly System.Reflection.PropertyInfo property;
        private readonly System.Reflection.FieldInfo fieldInfo;
        public MemberInfo(ITypeInfo owner, System.Reflection.PropertyInfo p) { Owner = owner; property = p; }
        public MemberInfo(ITypeInfo owner, System.Reflection.FieldInfo f) { Owner = owner; fieldInfo = f; }
        private System.Reflection.MemberInfo Member { get { return (System.Reflection.MemberInfo)property ?? fieldInfo; } }
        public string Name { get { return Member.Name; } }
        public Type MemberType { get { return property?.PropertyType ?? fieldInfo.FieldType; } }
        public ITypeInfo Owner { get; }
        public bool IsPublic { get { return true; } }
        public bool IsReadOnly { get { return property != null ? !property.CanWrite || property.GetSetMethod() == null : fieldInfo.IsInitOnly; } }
        public bool IsPersistent { get { return !IsReadOnly && Member.GetCustomAttributes(typeof(DevExpress.Xpo.NonPersistentAttribute), true).Length == 0; } }
        public bool IsList { get { return MemberType != typeof(string) && !MemberType.IsArray && (typeof(IList).IsAssignableFrom(MemberType) || MemberType.IsGenericType && MemberType.GetGenericTypeDefinition() == typeof(IList<>) || MemberType.Name.StartsWith("XPCollection")); } }
        internal bool DeclaredHere { get { return Member.DeclaringType == Owner.Type; } }
        public Type ListElementType { get { return IsList ? global::DevExpress.ExpressApp.Model.Core.ApplicationModelBuilder.ElementTypeOf(this) : null; } }
        public object GetValue(object obj) { return property != null ? property.GetValue(obj, null) : fieldInfo.GetValue(obj); }
        public void SetValue(object obj, object value) { if (property != null) property.SetValue(obj, value, null); else fieldInfo.SetValue(obj, value); }
        public T FindAttribute<T>() where T : Attribute { return (T)Member.GetCustomAttributes(typeof(T), true).FirstOrDefault(); }
    }

    public interface ITypesInfo
    {
        ITypeInfo FindTypeInfo(Type type);
        ITypeInfo FindTypeInfo(string typeName);
    }
}

namespace DevExpress.ExpressApp
{
    public class XafTypesInfo : DC.ITypesInfo
    {
        private readonly Dictionary<Type, DC.ITypeInfo> infos = new Dictionary<Type, DC.ITypeInfo>();
        public static XafTypesInfo Instance { get; } = new XafTypesInfo();

        public DC.ITypeInfo FindTypeInfo(Type type)
        {
            if (type == null) return null;
            lock (infos)
            {
                if (!infos.TryGetValue(type, out DC.ITypeInfo info)) infos[type] = info = new DC.TypeInfo(type);
                return info;
            }
        }

        public DC.ITypeInfo FindTypeInfo(string typeName)
        {
            lock (infos)
            {
                DC.ITypeInfo known = infos.Values.FirstOrDefault(i => i.FullName == typeName || i.Name == typeName);
                if (known != null) return known;
            }
            Type t = AppDomain.CurrentDomain.GetAssemblies().Select(a => a.GetType(typeName, false)).FirstOrDefault(x => x != null);
            return FindTypeInfo(t);
        }
    }
}

namespace DevExpress.ExpressApp.Linq
{
    /// <summary>The rows of a query (an IQueryable) as a list view's collection.</summary>
    public class LinqCollectionSource : CollectionSourceBase
    {
        public LinqCollectionSource(IObjectSpace objectSpace, Type objectType, IQueryable query) : base(objectSpace, objectType) { Query = query; }
        public IQueryable Query { get; }
        protected override IList CreateOriginalCollection() { return Query.Cast<object>().ToList(); }
    }
}

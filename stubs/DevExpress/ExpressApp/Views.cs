// Stand-in for the vendor application framework (DevExpress.ExpressApp): views, collection sources
// and type information. A view holds an object space and its objects; the Windows side builds
// controls for it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using DevExpress.ExpressApp.DC;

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
        public event EventHandler CurrentObjectChanged;
        public event EventHandler SelectionChanged;
        public event EventHandler Closing;
        public event EventHandler Closed;

        /// <summary>Hands the view its control and tells the controllers.</summary>
        public void SetControl(object control)
        {
            Control = control;
            ControlsCreated?.Invoke(this, EventArgs.Empty);
        }

        protected void OnCurrentObjectChanged() { CurrentObjectChanged?.Invoke(this, EventArgs.Empty); }
        public void OnSelectionChanged() { SelectionChanged?.Invoke(this, EventArgs.Empty); }

        public virtual void Close()
        {
            Closing?.Invoke(this, EventArgs.Empty);
            Closed?.Invoke(this, EventArgs.Empty);
        }

        public virtual void Dispose() { }
    }

    public abstract partial class ObjectView : View
    {
        protected ObjectView(string id, IObjectSpace os, ITypeInfo typeInfo, bool isRoot) : base(id, os, typeInfo, isRoot) { }
    }

    public partial class DetailView : ObjectView
    {
        private object currentObject;
        public DetailView(string id, IObjectSpace os, object obj, bool isRoot)
            : base(id, os, XafTypesInfo.Instance.FindTypeInfo(obj.GetType()), isRoot) { currentObject = obj; }

        public override object CurrentObject
        {
            get { return currentObject; }
            set { currentObject = value; OnCurrentObjectChanged(); }
        }
        public override IList SelectedObjects { get { return currentObject == null ? new object[0] : new[] { currentObject }; } }
    }

    public partial class ListView : ObjectView
    {
        private IList selected = new List<object>();
        public ListView(string id, CollectionSourceBase source, bool isRoot)
            : base(id, source.ObjectSpace, XafTypesInfo.Instance.FindTypeInfo(source.ObjectTypeInfo.Type), isRoot) { CollectionSource = source; }

        public CollectionSourceBase CollectionSource { get; }
        public override IList SelectedObjects { get { return selected; } }
        public override object CurrentObject { get { return selected.Count > 0 ? selected[0] : null; } set { SetSelection(value == null ? new object[0] : new[] { value }); } }

        public void SetSelection(IList objects)
        {
            selected = objects.Cast<object>().ToList();
            OnCurrentObjectChanged();
            OnSelectionChanged();
        }
    }

    public partial class DashboardView : View
    {
        public DashboardView(string id, IObjectSpace os, bool isRoot) : base(id, os, null, isRoot) { }
        public override IList SelectedObjects { get { return new object[0]; } }
    }

    /// <summary>The objects a list view shows: the given type loaded through the object space, filtered by its criteria.</summary>
    public partial class CollectionSourceBase
    {
        public CollectionSourceBase(IObjectSpace objectSpace, Type objectType)
        {
            ObjectSpace = objectSpace;
            ObjectTypeInfo = XafTypesInfo.Instance.FindTypeInfo(objectType);
        }

        public IObjectSpace ObjectSpace { get; }
        public ITypeInfo ObjectTypeInfo { get; }
        public Dictionary<string, Data.Filtering.CriteriaOperator> Criteria { get; } = new Dictionary<string, Data.Filtering.CriteriaOperator>();

        public virtual IList List
        {
            get
            {
                Data.Filtering.CriteriaOperator all = Data.Filtering.CriteriaOperator.And(Criteria.Values.Where(c => !ReferenceEquals(c, null)).ToArray());
                return ObjectSpace.GetObjects(ObjectTypeInfo.Type, all);
            }
        }
    }

    public class CollectionSource : CollectionSourceBase
    {
        public CollectionSource(IObjectSpace objectSpace, Type objectType) : base(objectSpace, objectType) { }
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
    }

    public interface IMemberInfo
    {
        string Name { get; }
        Type MemberType { get; }
        ITypeInfo Owner { get; }
        bool IsPublic { get; }
        bool IsReadOnly { get; }
        bool IsPersistent { get; }
        bool IsList { get; }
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
                        .GroupBy(p => p.Name).Select(g => (IMemberInfo)new MemberInfo(this, g.OrderByDescending(p => Depth(p.DeclaringType)).First())).ToList();
                return members;
            }
        }
        private static int Depth(Type t) { int d = 0; while (t != null) { d++; t = t.BaseType; } return d; }
        public IMemberInfo FindMember(string name) { return Members.FirstOrDefault(m => m.Name == name); }
        public IMemberInfo KeyMember { get { return FindMember("Oid"); } }
    }

    internal class MemberInfo : IMemberInfo
    {
        private readonly System.Reflection.PropertyInfo property;
        public MemberInfo(ITypeInfo owner, System.Reflection.PropertyInfo p) { Owner = owner; property = p; }
        public string Name { get { return property.Name; } }
        public Type MemberType { get { return property.PropertyType; } }
        public ITypeInfo Owner { get; }
        public bool IsPublic { get { return true; } }
        public bool IsReadOnly { get { return !property.CanWrite || property.GetSetMethod() == null; } }
        public bool IsPersistent { get { return !IsReadOnly && property.GetCustomAttributes(typeof(DevExpress.Xpo.NonPersistentAttribute), true).Length == 0; } }
        public bool IsList { get { return typeof(IList).IsAssignableFrom(MemberType) || (MemberType.IsGenericType && MemberType.Name.StartsWith("XPCollection")); } }
        public object GetValue(object obj) { return property.GetValue(obj, null); }
        public void SetValue(object obj, object value) { property.SetValue(obj, value, null); }
        public T FindAttribute<T>() where T : Attribute { return (T)property.GetCustomAttributes(typeof(T), true).FirstOrDefault(); }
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

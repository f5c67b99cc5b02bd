// Stand-in for the vendor application framework's application model (DevExpress.ExpressApp.Model):
// the node interfaces the modules extend, the registries of extenders and generator updaters, and
// the model itself.
//
// A model node is a property bag (Model.Core.ModelNode) seen through a transparent proxy
// (System.Runtime.Remoting.Proxies.RealProxy), so one node can be cast to its node interface and to
// every interface a module registered as extender of it (IRemotingTypeInfo.CanCastTo). Reading a
// property gives the stored value, else the static Get_<Name>(node) of the [DomainLogic] class of the
// property's interface, else its [DefaultValue], else the type's default. A read-only property of a
// node interface type is a child node named after the property. Setting a property stores it.
//
// The model is generated from the modules' exported types (BOModel classes and members with their
// ModelDefault value, e.g. EditMask, which a view item without its own takes), views
// <Class>_ListView / <Class>_DetailView / <Class>_LookupListView and <Class>_<Collection>_ListView,
// navigation items from NavigationItem/DefaultClassOptions, actions of the modules' controllers),
// then the modules' generator updaters run. View ids that are not generated come from the model
// file of the part: each module assembly may embed "Model.DesignedDiffs.xafml" (an EmbeddedResource
// with that LogicalName), plainest form:
//   <Application><Views><ListView Id="X_ListView_Special" ClassName="Ns.X" Criteria="..."/>
//   <DetailView Id="X_DetailView_Special" ClassName="Ns.X"/>
//   <DashboardView Id="D"><Items><DashboardViewItem Id="i" View="X_ListView"/></Items></DashboardView></Views>
//   <NavigationItems><Items><Item Id="Group"><Items><Item Id="X_ListView_Special" ViewId="X_ListView_Special"/>
//   </Items></Item></Items></NavigationItems></Application>
// (a view with only its class gets the class's columns or items, as a generated one; <Columns><ColumnInfo
// Id="c" GroupIndex="0"/></Columns> sets a column's values, with a PropertyName (a path, "Products.ShortName") adds one; <Items><PropertyEditor Id="i" PropertyName="p" View="v"/></Items>
// adds an item the view lacks, e.g. a second list of a collection), and the values
// of action nodes: <ActionDesign><Actions><Action Id="a" ValidationContexts="c1;c2"/></Actions></ActionDesign>.
// A detail view's <Layout><LayoutGroup Id="g"><LayoutViewItem Id="i" ViewItem="i"/></LayoutGroup></Layout> names the
// layout groups that hold its items (kept as the item's value LayoutGroups, "outer;inner").
// An id found nowhere falls back to the default view of the class its id starts with.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting;
using System.Xml.Linq;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Model.Core;

namespace DevExpress.ExpressApp.Model
{
    public partial interface IModelNode
    {
        string Id { get; }
        IModelNode Parent { get; }
        IModelApplication Application { get; }
        int? Index { get; set; }
        int NodeCount { get; }
        T GetValue<T>(string name);
        void SetValue<T>(string name, T value);
        IModelNode GetNode(string id);
        IModelNode GetNode(int index);
        T AddNode<T>(string id);
        T AddNode<T>();
        void Remove();
    }

    public partial interface IModelList<T> : IEnumerable<T> { T this[string id] { get; } T this[int index] { get; } int Count { get; } }

    public partial interface IModelApplication : IModelNode, IModelApplicationNavigationItems
    {
        IModelOptions Options { get; }
        IModelViews Views { get; }
        IModelBOModel BOModel { get; }
        IModelActionDesign ActionDesign { get; }
        string Title { get; set; }
    }

    public partial interface IModelOptions : IModelNode { }
    public partial interface IModelViews : IModelNode, IModelList<IModelView> { }
    public partial interface IModelBOModel : IModelNode, IModelList<IModelClass> { IModelClass GetClass(Type type); }
    public partial interface IModelView : IModelNode { string Caption { get; set; } string ImageName { get; set; } }
    public partial interface IModelObjectView : IModelView { IModelClass ModelClass { get; set; } bool AllowEdit { get; set; } bool AllowNew { get; set; } bool AllowDelete { get; set; } }
    public partial interface IModelColumns : IModelNode, IModelList<IModelColumn> { }
    public enum CollectionSourceDataAccessMode { Client, Server, DataView }
    public partial interface IModelListView : IModelObjectView
    {
        IModelColumns Columns { get; }
        string Criteria { get; set; }
        string Filter { get; set; }
        bool IsGroupPanelVisible { get; set; }
        bool IsFooterVisible { get; set; }
        string MasterDetailView { get; set; }
        CollectionSourceDataAccessMode DataAccessMode { get; set; }
        IModelVariants Variants { get; }
    }
    public partial interface IModelViewItems : IModelNode, IModelList<IModelViewItem> { }
    public partial interface IModelViewItem : IModelNode { string Caption { get; set; } }
    public partial interface IModelDetailView : IModelObjectView { IModelViewItems Items { get; } }
    public partial interface IModelDashboardView : IModelView { IModelViewItems Items { get; } }
    public partial interface IModelCommonMemberViewItem : IModelNode { string PropertyName { get; set; } IModelMember ModelMember { get; set; } string Caption { get; set; } string DisplayFormat { get; set; } string EditMask { get; set; } string PropertyEditorType { get; set; } }
    public partial interface IModelMemberViewItem : IModelCommonMemberViewItem, IModelViewItem { string Caption { get; set; } string View { get; set; } }
    public partial interface IModelPropertyEditor : IModelMemberViewItem { }
    public partial interface IModelColumn : IModelMemberViewItem { int Width { get; set; } int SortIndex { get; set; } [DefaultValue(-1)] int GroupIndex { get; set; } DevExpress.Data.ColumnSortOrder SortOrder { get; set; } }
    public partial interface IModelClass : IModelNode
    {
        string Name { get; }
        string ShortName { get; }
        Type TypeInfoType { get; }
        ITypeInfo TypeInfo { get; }
        IModelBOModelClassMembers OwnMembers { get; }
        IModelBOModelClassMembers AllMembers { get; }
        string Caption { get; set; }
        string ImageName { get; set; }
        string DefaultProperty { get; set; }
        IModelListView DefaultListView { get; set; }
        IModelDetailView DefaultDetailView { get; set; }
        IModelListView DefaultLookupListView { get; set; }
        IModelMember FindMember(string name);
    }
    public partial interface IModelBOModelClassMembers : IModelNode, IModelList<IModelMember> { }
    public partial interface IModelMember : IModelNode { string Name { get; } Type Type { get; } string Caption { get; set; } IMemberInfo MemberInfo { get; } string DisplayFormat { get; set; } string EditMask { get; set; } }
    public partial interface IModelActionDesign : IModelNode { IModelActions Actions { get; } }
    public partial interface IModelActions : IModelNode, IModelList<IModelAction> { }
    public partial interface IModelAction : IModelNode { string Caption { get; set; } string ImageName { get; set; } string Category { get; set; } string ToolTip { get; set; } string Shortcut { get; set; } }
    public enum GroupInterval { None, Value, Date, DateMonth, DateYear, DateRange, Alphabetical, DisplayText }
    public partial interface IModelNavigationItems : IModelNode, IModelList<IModelNavigationItem> { }
    public partial interface IModelNavigationItem : IModelNode { string Caption { get; set; } string ImageName { get; set; } IModelView View { get; set; } string ObjectKey { get; set; } bool Visible { get; set; } IModelNavigationItems Items { get; } }
    public partial interface IModelRootNavigationItems : IModelNode { IModelNavigationItems Items { get; } string StartupNavigationItem { get; set; } }
    public partial interface IModelApplicationNavigationItems : IModelNode { IModelRootNavigationItems NavigationItems { get; } }
    public partial interface IModelVariants : IModelNode, IModelList<IModelVariant> { IModelVariant Current { get; set; } }
    public partial interface IModelVariant : IModelNode { string Caption { get; set; } IModelView View { get; set; } }

    /// <summary>Interfaces that modules add to the model's node interfaces.</summary>
    public class ModelInterfaceExtenders
    {
        private readonly Dictionary<Type, List<Type>> extenders = new Dictionary<Type, List<Type>>();
        public void Add<TNode, TExtender>() { Add(typeof(TNode), typeof(TExtender)); }
        public void Add(Type node, Type extender)
        {
            if (!extenders.TryGetValue(node, out List<Type> list)) extenders[node] = list = new List<Type>();
            if (!list.Contains(extender)) list.Add(extender);
        }
        public IEnumerable<Type> GetExtenders(Type node) { return extenders.TryGetValue(node, out List<Type> list) ? list : new List<Type>(); }
    }
}

namespace DevExpress.ExpressApp.Model.Core
{
    /// <summary>The model of a running application: its root node and what the modules added to it.</summary>
    public abstract partial class ModelApplicationBase : ModelNode
    {
        internal ModelApplicationBase(Type nodeType, string id) : base(null, null, nodeType, id) { }
        /// <summary>Applies differences written by WriteToXml.</summary>
        public abstract void ReadFromXml(string xml);
        /// <summary>The differences of this model layer as XML.</summary>
        public abstract string WriteToXml();
    }

    /// <summary>Updaters that the model's node generators run after generating their nodes.</summary>
    public class ModelNodesGeneratorUpdaters : List<object> { }

    /// <summary>One node of the model: its values and child nodes. Seen from outside through <see cref="Proxy"/>.</summary>
    public partial class ModelNode
    {
        private readonly Dictionary<string, object> values = new Dictionary<string, object>();
        private readonly List<ModelNode> nodes = new List<ModelNode>();
        private object proxy;

        internal ModelNode(ModelApplication root, ModelNode parent, Type nodeType, string id)
        {
            Root = root ?? (ModelApplication)this; ParentNode = parent; NodeType = nodeType; Id = id;
        }

        internal ModelApplication Root { get; }
        public ModelNode ParentNode { get; }
        public Type NodeType { get; }
        public string Id { get; set; }
        public int? Index { get; set; }
        public IModelApplication Application { get { return (IModelApplication)Root.Proxy; } }
        public IModelNode Parent { get { return (IModelNode)ParentNode?.Proxy; } }
        public int NodeCount { get { return nodes.Count; } }
        public IEnumerable<ModelNode> Nodes { get { return nodes; } }

        /// <summary>The node as its interfaces.</summary>
        public object Proxy { get { return proxy ?? (proxy = new NodeProxy(this).GetTransparentProxy()); } }

        public bool HasValue(string name) { return values.ContainsKey(name); }
        public T GetValue<T>(string name)
        {
            object v = GetValue(name, typeof(T));
            return v == null ? default(T) : (T)v;
        }
        public void SetValue<T>(string name, T value) { values[name] = value; }
        internal void SetValue(string name, object value) { values[name] = value; }
        public void ClearValue(string name) { values.Remove(name); }

        /// <summary>A property: stored, else domain logic, else DefaultValue, else the type's default.</summary>
        internal object GetValue(string name, Type type, PropertyInfo property = null)
        {
            if (values.TryGetValue(name, out object v)) return Convert(v, type);
            if (property != null)
            {
                MethodInfo logic = Root.FindDomainLogic(property.DeclaringType, name) ?? Root.FindDomainLogic(NodeType, name);
                if (logic != null) return Convert(logic.Invoke(null, new[] { Proxy }), type);
                var dv = (DefaultValueAttribute)Attribute.GetCustomAttribute(property, typeof(DefaultValueAttribute));
                if (dv != null) return Convert(dv.Value, type);
            }
            return type.IsValueType && Nullable.GetUnderlyingType(type) == null ? Activator.CreateInstance(type) : null;
        }

        private static object Convert(object v, Type type)
        {
            if (v == null || type.IsInstanceOfType(v) || type == typeof(object)) return v;
            Type t = Nullable.GetUnderlyingType(type) ?? type;
            if (t.IsEnum) return v is string s ? Enum.Parse(t, s) : Enum.ToObject(t, v);
            if (t == typeof(Type) && v is string tn) return XafTypesInfo.Instance.FindTypeInfo(tn)?.Type;
            if (v is IConvertible) return System.Convert.ChangeType(v, t, System.Globalization.CultureInfo.InvariantCulture);
            return v;
        }

        public ModelNode FindNode(string id) { return nodes.FirstOrDefault(n => n.Id == id); }
        public IModelNode GetNode(string id) { return (IModelNode)FindNode(id)?.Proxy; }
        public IModelNode GetNode(int index) { return (IModelNode)nodes[index].Proxy; }

        /// <summary>Adds (or returns the existing) child node of the given interface.</summary>
        public ModelNode AddChild(Type nodeType, string id)
        {
            ModelNode n = id == null ? null : FindNode(id);
            if (n != null) return n;
            n = new ModelNode(Root, this, nodeType, id ?? (nodes.Count).ToString());
            nodes.Add(n);
            return n;
        }
        public T AddNode<T>(string id) { return (T)AddChild(typeof(T), id).Proxy; }
        public T AddNode<T>() { return AddNode<T>(null); }
        public void Remove() { ParentNode?.nodes.Remove(this); }
        public void RemoveChild(ModelNode child) { nodes.Remove(child); }

        /// <summary>The child that stands for a read-only property of node type.</summary>
        internal ModelNode PropertyNode(string name, Type type) { return AddChild(type, name); }

        /// <summary>The element type of a list node (IModelList of T), or null.</summary>
        internal Type ElementType
        {
            get
            {
                Type list = new[] { NodeType }.Concat(NodeType.GetInterfaces())
                    .FirstOrDefault(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(Model.IModelList<>));
                return list?.GetGenericArguments()[0];
            }
        }

        internal IEnumerable<object> Items { get { return nodes.OrderBy(n => n.Index ?? int.MaxValue).Select(n => n.Proxy); } }

        /// <summary>Whether the node can be seen as the given interface: its own, theirs bases, or an extender of them.</summary>
        internal bool CanCastTo(Type t)
        {
            if (t == typeof(object) || t.IsAssignableFrom(NodeType) || t.IsInstanceOfType(this)) return true;
            if (!t.IsInterface) return false;
            foreach (Type i in new[] { NodeType }.Concat(NodeType.GetInterfaces()))
                foreach (Type ext in Root.Extenders.GetExtenders(i))
                    if (t.IsAssignableFrom(ext)) return true;
            // extenders that inherit the node interface (IModelListViewAllowSort : IModelListView)
            return t.GetInterfaces().Contains(NodeType) && Root.IsExtender(t);
        }

        public override string ToString() { return Id; }
    }

    /// <summary>The transparent proxy of a node: property accessors go to the bag, the rest to ModelNode or the list behaviour.</summary>
    internal class NodeProxy : RealProxy, IRemotingTypeInfo
    {
        private readonly ModelNode node;
        public NodeProxy(ModelNode node) : base(typeof(Model.IModelNode)) { this.node = node; }

        public string TypeName { get { return node.NodeType.FullName; } set { } }
        public bool CanCastTo(Type fromType, object o) { return node.CanCastTo(fromType); }

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            try { return new ReturnMessage(Dispatch((MethodInfo)call.MethodBase, call.Args), null, 0, call.LogicalCallContext, call); }
            catch (TargetInvocationException e) { return new ReturnMessage(e.InnerException, call); }
            catch (Exception e) { return new ReturnMessage(e, call); }
        }

        private object Dispatch(MethodInfo m, object[] args)
        {
            string name = m.Name;
            Type owner = m.DeclaringType;
            if (owner == typeof(object))
            {
                if (name == "GetType") return node.NodeType;
                if (name == "Equals") return ReferenceEquals(args[0], node.Proxy);
                if (name == "GetHashCode") return node.GetHashCode();
                if (name == "ToString") return node.Id;
            }
            // the node's own members, reached through a cast of the proxy to ModelNode
            if (owner != typeof(object) && owner.IsInstanceOfType(node) && !owner.IsInterface) return m.Invoke(node, args);
            // list behaviour
            if (name == "GetEnumerator")
            {
                Type element = m.ReturnType.IsGenericType ? m.ReturnType.GetGenericArguments()[0] : typeof(object);
                var typed = (IEnumerable)typeof(Enumerable).GetMethod("Cast").MakeGenericMethod(element).Invoke(null, new object[] { node.Items.ToList() });
                return typed.GetEnumerator();
            }
            if (name == "get_Count") return node.NodeCount;
            if (name == "get_Item")
            {
                if (args[0] is int i) return node.Items.ElementAt(i);
                return node.FindNode(args[0]?.ToString())?.Proxy;
            }
            if (name == "Contains") return node.Items.Contains(args[0]);
            if (name == "IndexOf") return node.Items.ToList().IndexOf(args[0]);
            if (name == "Add" && args.Length == 1) { return null; }
            if (name == "GetClass") return node.FindNode(((Type)args[0]).FullName)?.Proxy;
            if (name == "FindMember") return ((Model.IModelClass)node.Proxy).AllMembers[(string)args[0]];
            if (name == "get_Id") return node.Id;
            if (name == "get_Parent") return node.Parent;
            if (name == "get_Application") return node.Application;
            if (name == "get_Index") return node.Index;
            if (name == "set_Index") { node.Index = (int?)args[0]; return null; }
            if (name == "get_NodeCount") return node.NodeCount;
            if (name == "Remove" && args.Length == 0) { node.Remove(); return null; }
            if (name == "GetNode") return args[0] is int gi ? node.GetNode(gi) : node.GetNode((string)args[0]);
            if (name == "AddNode") return node.AddChild(m.GetGenericArguments()[0], args.Length > 0 ? (string)args[0] : null).Proxy;
            if (name == "GetValue" && m.IsGenericMethod) return node.GetValue((string)args[0], m.GetGenericArguments()[0]);
            if (name == "SetValue" && m.IsGenericMethod) { node.SetValue((string)args[0], args[1]); return null; }
            if (name.StartsWith("get_"))
            {
                string prop = name.Substring(4);
                PropertyInfo p = owner.GetProperty(prop, BindingFlags.Public | BindingFlags.Instance | BindingFlags.DeclaredOnly);
                if (!node.HasValue(prop) && p != null && !p.CanWrite && typeof(Model.IModelNode).IsAssignableFrom(m.ReturnType))
                    return node.PropertyNode(prop, m.ReturnType).Proxy;
                return node.GetValue(prop, m.ReturnType, p);
            }
            if (name.StartsWith("set_")) { node.SetValue(name.Substring(4), args[args.Length - 1]); return null; }
            throw new NotSupportedException("The model node " + node.Id + " has no " + owner.Name + "." + name);
        }
    }

    /// <summary>The root node and the model's registries.</summary>
    public partial class ModelApplication : ModelApplicationBase
    {
        private readonly Dictionary<string, MethodInfo> logic = new Dictionary<string, MethodInfo>();
        private List<Type> domainLogicTypes = new List<Type>();
        private readonly HashSet<Type> allExtenders = new HashSet<Type>();

        public ModelApplication(ModelInterfaceExtenders extenders) : base(typeof(Model.IModelApplication), "Application")
        {
            Extenders = extenders;
        }

        public override void ReadFromXml(string xml) { ModelXml.Apply(this, xml); }

        public ModelInterfaceExtenders Extenders { get; }

        internal bool IsExtender(Type t) { return allExtenders.Contains(t); }

        /// <summary>Learns the extender interfaces and the [DomainLogic] classes of the given assemblies.</summary>
        public void RegisterAssemblies(IEnumerable<Assembly> assemblies, IEnumerable<Type> extenderTypes)
        {
            foreach (Type t in extenderTypes) allExtenders.Add(t);
            foreach (Assembly a in assemblies.Distinct())
                domainLogicTypes.AddRange(ModuleBase.SafeTypes(a).Where(t => t.IsClass && t.IsDefined(typeof(DomainLogicAttribute), false)));
        }

        internal MethodInfo FindDomainLogic(Type nodeInterface, string name)
        {
            string key = nodeInterface.FullName + "." + name;
            lock (logic)
            {
                if (logic.TryGetValue(key, out MethodInfo m)) return m;
                m = domainLogicTypes
                    .Where(t => ((DomainLogicAttribute[])t.GetCustomAttributes(typeof(DomainLogicAttribute), false)).Any(d => d.InterfaceType == nodeInterface))
                    .Select(t => t.GetMethod("Get_" + name, BindingFlags.Public | BindingFlags.Static))
                    .FirstOrDefault(x => x != null && x.GetParameters().Length == 1);
                logic[key] = m;
                return m;
            }
        }
    }

    /// <summary>The model of the application, built from its modules.</summary>
    public class ApplicationModelBuilder
    {
        public ApplicationModelBuilder(ModelApplication root) { Root = root; }
        public ModelApplication Root { get; }

        /// <summary>Builds the model of the modules' exported types, runs the updaters and reads the modules' model files, then the application's own.</summary>
        public static ApplicationModelBuilder Build(XafApplication application)
        {
            var extenders = new ModelInterfaceExtenders();
            var updaters = new ModelNodesGeneratorUpdaters();
            foreach (ModuleBase m in application.Modules) { m.ExtendModelInterfaces(extenders); m.AddGeneratorUpdaters(updaters); }
            var root = new ModelApplication(extenders);
            var assemblies = application.Modules.Select(m => m.GetType().Assembly).Distinct().ToList();
            var allExtenderTypes = new List<Type>();
            foreach (Type nodeType in typeof(Model.IModelNode).Assembly.GetTypes().Where(t => t.IsInterface && typeof(Model.IModelNode).IsAssignableFrom(t)))
                allExtenderTypes.AddRange(extenders.GetExtenders(nodeType));
            root.RegisterAssemblies(assemblies.Concat(allExtenderTypes.Select(t => t.Assembly)), allExtenderTypes);
            root.SetValue("Title", application.Title ?? application.ApplicationName);

            var types = application.ExportedTypes.Where(t => t.IsClass).ToList();
            // The persistent classes the exported ones reference (e.g. BaseImpl's Address) get their class and views too, for their lookups.
            var modelTypes = types.Concat(types.SelectMany(t => XafTypesInfo.Instance.FindTypeInfo(t).Members.Select(m => m.MemberType))
                .Where(t => t != null && t.IsClass && !t.IsAbstract && typeof(DevExpress.Xpo.PersistentBase).IsAssignableFrom(t))).Distinct().ToList();
            ModelNode bo = root.PropertyNode("BOModel", typeof(Model.IModelBOModel));
            foreach (Type t in modelTypes) AddClass(bo, t);
            ModelNode views = root.PropertyNode("Views", typeof(Model.IModelViews));
            foreach (Type t in modelTypes) AddViews(views, bo.FindNode(t.FullName), t);
            AddNavigation(root, types);
            AddActions(root, application, assemblies);

            foreach (object u in updaters)
                if (u is IModelNodesGeneratorUpdater g && g.GeneratorType == typeof(NodeGenerators.ModelViewsNodesGenerator)) g.UpdateNode(views);
            foreach (object u in updaters)
                if (u is IModelNodesGeneratorUpdater g && g.GeneratorType == typeof(NodeGenerators.ModelListViewColumnsNodesGenerator))
                    foreach (ModelNode v in views.Nodes.Where(n => n.NodeType == typeof(Model.IModelListView)).ToList())
                        g.UpdateNode(v.PropertyNode("Columns", typeof(Model.IModelColumns)));

            foreach (Assembly a in assemblies) ModelXml.ApplyResource(root, a);
            if (System.IO.File.Exists(application.ModelFile)) root.ReadFromXml(System.IO.File.ReadAllText(application.ModelFile));
            root.TakeBaseline();
            return new ApplicationModelBuilder(root);
        }

        internal static ModelNode AddClass(ModelNode bo, Type t)
        {
            ModelNode c = bo.AddChild(typeof(Model.IModelClass), t.FullName);
            c.SetValue("Name", t.FullName);
            c.SetValue("ShortName", t.Name);
            c.SetValue("TypeInfoType", t);
            ITypeInfo ti = XafTypesInfo.Instance.FindTypeInfo(t);
            c.SetValue("TypeInfo", ti);
            c.SetValue("Caption", CaptionOf(t.Name));
            ModelNode own = c.PropertyNode("OwnMembers", typeof(Model.IModelBOModelClassMembers));
            ModelNode all = c.PropertyNode("AllMembers", typeof(Model.IModelBOModelClassMembers));
            foreach (IMemberInfo mi in ti.Members)
            {
                ModelNode target = mi.Owner == ti && ((DC.MemberInfo)mi).DeclaredHere ? own : null;
                foreach (ModelNode list in new[] { target, all }.Where(x => x != null))
                {
                    ModelNode m = list.AddChild(typeof(Model.IModelMember), mi.Name);
                    m.SetValue("Name", mi.Name); m.SetValue("Type", mi.MemberType); m.SetValue("MemberInfo", mi);
                    m.SetValue("Caption", CaptionOf(mi.Name));
                    var d = mi.FindAttribute<DevExpress.Persistent.Base.ModelDefaultAttribute>();
                    if (d != null) m.SetValue(d.PropertyName, d.PropertyValue);
                }
            }
            return c;
        }

        internal static string CaptionOf(string name)
        {
            var sb = new System.Text.StringBuilder();
            for (int i = 0; i < name.Length; i++)
            {
                char ch = name[i];
                if (ch == '_') { sb.Append(' '); continue; }
                if (i > 0 && char.IsUpper(ch) && char.IsLower(name[i - 1])) sb.Append(' ');
                sb.Append(ch);
            }
            return sb.ToString().Replace("  ", " ").Trim();
        }

        /// <summary>Whether an attribute named like the given one (e.g. VisibleInListView) hides the member.</summary>
        private static bool Hidden(IMemberInfo mi, string attributeName)
        {
            var p = mi.Owner.Type.GetProperty(mi.Name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.FlattenHierarchy);
            if (p == null) return false;
            foreach (object a in p.GetCustomAttributes(true))
                if (a.GetType().Name == attributeName + "Attribute" || a.GetType().Name == attributeName)
                {
                    PropertyInfo v = a.GetType().GetProperty("Value") ?? a.GetType().GetProperty("Visible") ?? a.GetType().GetProperty("Browsable");
                    if (v != null && v.GetValue(a, null) is bool b) return !b;
                }
            if (attributeName == "Browsable") return false;
            return Hidden(mi, "Browsable");
        }

        private static bool Shown(IMemberInfo mi) { return mi.Name != "Oid" && mi.Name != "This" && mi.Name != "Session" && mi.Name != "ClassInfo" && mi.Name != "IsLoading" && mi.Name != "IsDeleted" && mi.Name != "Loading"; }

        internal static ModelNode AddListView(ModelNode views, ModelNode cls, string id, Type t, bool lookup)
        {
            ModelNode lv = views.AddChild(typeof(Model.IModelListView), id);
            lv.SetValue("ModelClass", cls?.Proxy);
            lv.SetValue("Caption", CaptionOf(t.Name));
            ModelNode cols = lv.PropertyNode("Columns", typeof(Model.IModelColumns));
            ITypeInfo ti = XafTypesInfo.Instance.FindTypeInfo(t);
            int i = 0;
            foreach (IMemberInfo mi in ti.Members.Where(m => !m.IsList && Shown(m) && !Hidden(m, lookup ? "VisibleInLookupListView" : "VisibleInListView")))
            {
                ModelNode col = cols.AddChild(typeof(Model.IModelColumn), mi.Name);
                col.SetValue("PropertyName", mi.Name);
                col.SetValue("Caption", CaptionOf(mi.Name));
                col.SetValue("ModelMember", cls?.FindNode("AllMembers")?.FindNode(mi.Name)?.Proxy);
                col.Index = i++;
            }
            return lv;
        }

        private static void AddViews(ModelNode views, ModelNode cls, Type t)
        {
            ModelNode lv = AddListView(views, cls, t.Name + "_ListView", t, false);
            ModelNode lk = AddListView(views, cls, t.Name + "_LookupListView", t, true);
            ModelNode dv = AddDetailView(views, cls, t.Name + "_DetailView", t);
            cls.SetValue("DefaultListView", lv.Proxy);
            cls.SetValue("DefaultLookupListView", lk.Proxy);
            cls.SetValue("DefaultDetailView", dv.Proxy);
        }

        /// <summary>A detail view with an editor per shown member of the class (a nested list view for a collection).</summary>
        internal static ModelNode AddDetailView(ModelNode views, ModelNode cls, string id, Type t)
        {
            ModelNode dv = views.AddChild(typeof(Model.IModelDetailView), id);
            dv.SetValue("ModelClass", cls.Proxy);
            dv.SetValue("Caption", CaptionOf(t.Name));
            ModelNode items = dv.PropertyNode("Items", typeof(Model.IModelViewItems));
            ITypeInfo ti = XafTypesInfo.Instance.FindTypeInfo(t);
            int i = 0;
            // a collection whose element class is unknown (a plain IBindingList) gets no editor
            foreach (IMemberInfo mi in ti.Members.Where(m => Shown(m) && !Hidden(m, "VisibleInDetailView") && !(m.IsList && ElementTypeOf(m) == null)))
            {
                ModelNode it = items.AddChild(typeof(Model.IModelPropertyEditor), mi.Name);
                it.SetValue("PropertyName", mi.Name);
                it.SetValue("Caption", CaptionOf(mi.Name));
                it.SetValue("ModelMember", cls.FindNode("AllMembers")?.FindNode(mi.Name)?.Proxy);
                it.Index = i++;
                if (mi.IsList)
                {
                    Type element = ElementTypeOf(mi);
                    if (element != null)
                    {
                        string nestedId = t.Name + "_" + mi.Name + "_ListView";
                        ModelNode elementClass = cls.ParentNode.FindNode(element.FullName) ?? AddClass(cls.ParentNode, element);
                        if (views.FindNode(nestedId) == null) AddListView(views, elementClass, nestedId, element, false);
                        it.SetValue("View", nestedId);
                    }
                }
            }
            return dv;
        }

        internal static Type ElementTypeOf(IMemberInfo mi)
        {
            Type t = mi.MemberType;
            if (t.IsGenericType) return t.GetGenericArguments()[0];
            var attr = mi.Owner.Type.GetProperty(mi.Name)?.GetCustomAttributes(true).FirstOrDefault(a => a.GetType().Name == "AssociationAttribute");
            return attr?.GetType().GetProperty("ElementType")?.GetValue(attr, null) as Type;
        }

        /// <summary>Navigation items: one group per NavigationItem group name ("Default" for DefaultClassOptions), one item per class.
        /// The most derived class that declares NavigationItem decides (a derived group wins over a base's False).</summary>
        private static void AddNavigation(ModelNode root, List<Type> types)
        {
            ModelNode rootItems = root.PropertyNode("NavigationItems", typeof(Model.IModelRootNavigationItems)).PropertyNode("Items", typeof(Model.IModelNavigationItems));
            foreach (Type t in types)
            {
                object decided = null;
                for (Type c = t; c != null && decided == null; c = c.BaseType)
                    decided = c.GetCustomAttributes(false).FirstOrDefault(a => a.GetType().Name == "NavigationItemAttribute");
                if (decided != null && decided.GetType().GetProperty("IsNavigationItem")?.GetValue(decided, null) is bool shown && !shown) continue;
                if (decided == null && !t.GetCustomAttributes(true).Any(a => a.GetType().Name == "DefaultClassOptionsAttribute")) continue;
                string group = decided?.GetType().GetProperty("GroupName")?.GetValue(decided, null) as string;
                AddNavigationItem(root, rootItems, string.IsNullOrEmpty(group) ? "Default" : group, t.Name + "_ListView", t.Name + "_ListView");
            }
        }

        /// <summary>The item of a view under its group (both made when missing); Caption from its id (GLCassa_ListView_Editable: "GLCassa Editable").</summary>
        internal static ModelNode AddNavigationItem(ModelNode root, ModelNode rootItems, string group, string id, string viewId)
        {
            ModelNode grp = rootItems.AddChild(typeof(Model.IModelNavigationItem), group);
            if (!grp.HasValue("Caption")) grp.SetValue("Caption", grp.Id);
            ModelNode item = grp.PropertyNode("Items", typeof(Model.IModelNavigationItems)).AddChild(typeof(Model.IModelNavigationItem), id);
            ModelNode view = viewId == null ? null : root.FindNode("Views")?.FindNode(viewId);
            item.SetValue("ViewId", viewId);
            item.SetValue("View", view?.Proxy);
            if (!item.HasValue("Caption")) item.SetValue("Caption", CaptionOf(id.TrimStart('@').Replace("_ListView", "").Replace("_DetailView", "")));
            return item;
        }

        /// <summary>Action nodes: the actions the controllers of the modules' assemblies declare.</summary>
        private static void AddActions(ModelNode root, XafApplication application, IEnumerable<Assembly> assemblies)
        {
            ModelNode actions = root.PropertyNode("ActionDesign", typeof(Model.IModelActionDesign)).PropertyNode("Actions", typeof(Model.IModelActions));
            ModelNode controllers = root.PropertyNode("ActionDesign", typeof(Model.IModelActionDesign)).PropertyNode("Controllers", typeof(Model.IModelNode));
            foreach (Type t in application.ControllerTypes(assemblies))
            {
                Controller c;
                try { c = (Controller)Activator.CreateInstance(t); } catch { continue; }
                ModelNode cn = controllers.AddChild(typeof(Model.IModelController), c.Name); cn.SetValue("Name", c.Name);
                foreach (Actions.ActionBase a in c.Actions.Where(x => !string.IsNullOrEmpty(x.Id)))
                {
                    ModelNode n = actions.AddChild(typeof(Model.IModelAction), a.Id);
                    n.SetValue("Caption", a.Caption); n.SetValue("ImageName", a.ImageName); n.SetValue("Category", a.Category);
                    n.SetValue("ToolTip", a.ToolTip); n.SetValue("Shortcut", a.Shortcut); n.SetValue("Controller", cn.Proxy);
                }
                try { c.Dispose(); } catch { }
            }
        }
    }

    /// <summary>Reads the plainest form of a model file: nodes by element name and Id, values as attributes.</summary>
    internal static class ModelXml
    {
        public const string ResourceName = "Model.DesignedDiffs.xafml";

        public static void ApplyResource(ModelApplication root, Assembly a)
        {
            string name = a.GetManifestResourceNames().FirstOrDefault(n => n == ResourceName || n.EndsWith("." + ResourceName));
            if (name == null) return;
            using (var s = new System.IO.StreamReader(a.GetManifestResourceStream(name))) Apply(root, s.ReadToEnd());
        }

        public static void Apply(ModelApplication root, string xml)
        {
            var doc = System.Xml.Linq.XDocument.Parse(xml);
            ModelNode views = root.PropertyNode("Views", typeof(Model.IModelViews));
            ModelNode bo = root.PropertyNode("BOModel", typeof(Model.IModelBOModel));
            foreach (var v in doc.Root.Elements("Views").Elements())
            {
                string id = (string)v.Attribute("Id");
                if (v.Name.LocalName == "DashboardView") { ApplyDashboard(views, v, id); continue; }
                string className = (string)v.Attribute("ClassName");
                Type t = className == null ? null : XafTypesInfo.Instance.FindTypeInfo(className)?.Type;
                ModelNode node = views.FindNode(id);
                if (node == null && t != null)
                {
                    ModelNode cls = bo.FindNode(t.FullName) ?? ApplicationModelBuilder.AddClass(bo, t);
                    if (v.Name.LocalName == "DetailView") node = ApplicationModelBuilder.AddDetailView(views, cls, id, t);
                    else node = ApplicationModelBuilder.AddListView(views, cls, id, t, false);
                }
                if (node == null) continue;
                foreach (var attr in v.Attributes().Where(x => x.Name != "Id" && x.Name != "ClassName")) node.SetValue(attr.Name.LocalName, attr.Value);
                // an item's settings (the editor of a detail view's property: PropertyEditorType), a list view column's (GroupIndex)
                foreach (var item in v.Elements("Items").Concat(v.Elements("Columns")).Elements())
                {
                    ModelNode it = node.FindNode(item.Parent.Name.LocalName)?.FindNode((string)item.Attribute("Id"));
                    // an action container placed in the view: the actions of its category (ActionContainer) show there;
                    // a property editor of its own Id (PropertyName, View): a second list of a collection
                    if (it == null && item.Name.LocalName == "ActionContainerViewItem") it = node.PropertyNode("Items", typeof(Model.IModelViewItems)).AddChild(typeof(Model.IModelViewItem), (string)item.Attribute("Id"));
                    if (it == null && item.Name.LocalName == "PropertyEditor" && item.Attribute("PropertyName") != null) it = node.PropertyNode("Items", typeof(Model.IModelViewItems)).AddChild(typeof(Model.IModelPropertyEditor), (string)item.Attribute("Id"));
                    if (it == null && item.Name.LocalName == "ColumnInfo" && item.Attribute("PropertyName") != null) it = node.PropertyNode("Columns", typeof(Model.IModelColumns)).AddChild(typeof(Model.IModelColumn), (string)item.Attribute("Id"));
                    if (it != null) foreach (var attr in item.Attributes().Where(x => x.Name != "Id")) it.SetValue(attr.Name.LocalName, attr.Value);
                }
                // <Layout>: the layout groups each item (LayoutViewItem, ViewItem: its item) sits in, outermost first
                foreach (var li in v.Elements("Layout").Descendants("LayoutViewItem"))
                    node.FindNode("Items")?.FindNode((string)li.Attribute("ViewItem") ?? (string)li.Attribute("Id"))?.SetValue("LayoutGroups", string.Join(";", li.Ancestors().TakeWhile(x => x.Name != "Layout").Select(x => (string)x.Attribute("Id")).Reverse()));
            }
            // <ActionDesign><Actions><Action Id="a" ValidationContexts="c"/>: values of the action nodes
            ModelNode actions = root.PropertyNode("ActionDesign", typeof(Model.IModelActionDesign)).PropertyNode("Actions", typeof(Model.IModelActions));
            foreach (var a in doc.Root.Elements("ActionDesign").Elements("Actions").Elements("Action"))
            {
                ModelNode node = actions.AddChild(typeof(Model.IModelAction), (string)a.Attribute("Id"));
                foreach (var attr in a.Attributes().Where(x => x.Name != "Id")) node.SetValue(attr.Name.LocalName, attr.Value);
            }
            // <BOModel><Class Name="full name" DefaultProperty="member"/>: values of the class nodes
            foreach (var c in doc.Root.Elements("BOModel").Elements("Class"))
                foreach (var attr in c.Attributes().Where(x => x.Name != "Name")) bo.FindNode((string)c.Attribute("Name"))?.SetValue(attr.Name.LocalName, attr.Value);
            ModelNode rootItems = root.PropertyNode("NavigationItems", typeof(Model.IModelRootNavigationItems)).PropertyNode("Items", typeof(Model.IModelNavigationItems));
            foreach (var g in doc.Root.Elements("NavigationItems").Elements("Items").Elements("Item"))
                foreach (var i in g.Elements("Items").Elements("Item")) ApplyItem(root, rootItems, (string)g.Attribute("Id"), i);
            // <Localization><LocalizationGroup Name="g"><LocalizationItem Name="i" Value="text"/>: the texts CaptionHelper reads by group path
            ApplyLocalization(root.PropertyNode("Localization", typeof(Model.IModelNode)), doc.Root.Element("Localization"));
        }

        private static void ApplyLocalization(ModelNode node, XElement e)
        {
            foreach (var c in e?.Elements() ?? Enumerable.Empty<XElement>())
            {
                ModelNode n = node.AddChild(typeof(Model.IModelNode), (string)c.Attribute("Name"));
                foreach (var attr in c.Attributes().Where(x => x.Name != "Name")) n.SetValue(attr.Name.LocalName, attr.Value);
                ApplyLocalization(n, c);
            }
        }

        /// <summary>A dashboard view: its items (Id, View: the view each shows), other attributes as values.</summary>
        private static void ApplyDashboard(ModelNode views, XElement v, string id)
        {
            ModelNode d = views.AddChild(typeof(Model.IModelDashboardView), id);
            d.SetValue("Caption", ApplicationModelBuilder.CaptionOf(id));
            ModelNode items = d.PropertyNode("Items", typeof(Model.IModelViewItems));
            foreach (var i in v.Elements("Items").Elements())
            {
                ModelNode item = items.AddChild(typeof(Model.IModelViewItem), (string)i.Attribute("Id"));
                foreach (var attr in i.Attributes().Where(x => x.Name != "Id")) item.SetValue(attr.Name.LocalName, attr.Value);
            }
            foreach (var attr in v.Attributes().Where(x => x.Name != "Id")) d.SetValue(attr.Name.LocalName, attr.Value);
        }

        /// <summary>A navigation item of a group: Id, ViewId (the view it opens), other attributes as values (Caption, Visible).</summary>
        private static void ApplyItem(ModelApplication root, ModelNode rootItems, string group, XElement e)
        {
            ModelNode item = ApplicationModelBuilder.AddNavigationItem(root, rootItems, group, (string)e.Attribute("Id"), (string)e.Attribute("ViewId"));
            foreach (var attr in e.Attributes().Where(x => x.Name != "Id" && x.Name != "ViewId")) item.SetValue(attr.Name.LocalName, attr.Value);
        }
    }
}

namespace DevExpress.ExpressApp.Model.NodeGenerators
{
    /// <summary>Generates the Views node.</summary>
    public class ModelViewsNodesGenerator { }
    /// <summary>Generates the Columns node of each list view.</summary>
    public class ModelListViewColumnsNodesGenerator { }
}

namespace DevExpress.ExpressApp.Model.Core
{
    public interface IModelNodesGeneratorUpdater
    {
        Type GeneratorType { get; }
        void UpdateNode(ModelNode node);
    }

    /// <summary>A module's change to the nodes a generator made, run once after the generator.</summary>
    public abstract class ModelNodesGeneratorUpdater<T> : IModelNodesGeneratorUpdater
    {
        public Type GeneratorType { get { return typeof(T); } }
        public abstract void UpdateNode(ModelNode node);
    }
}

namespace DevExpress.ExpressApp.Model.DomainLogics { }

namespace DevExpress.ExpressApp.DC
{
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public sealed class DomainLogicAttribute : Attribute
    {
        public DomainLogicAttribute(Type interfaceType) { InterfaceType = interfaceType; }
        public Type InterfaceType { get; }
    }
}

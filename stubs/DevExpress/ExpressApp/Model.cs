// Stand-in for the vendor application framework's application model (DevExpress.ExpressApp.Model):
// the node interfaces the modules extend, and the registries of extenders and generator updaters.
using System;
using System.Collections.Generic;

namespace DevExpress.ExpressApp.Model
{
    public partial interface IModelNode
    {
        string Id { get; }
        IModelNode Parent { get; }
        IModelApplication Application { get; }
        int? Index { get; set; }
        T GetValue<T>(string name);
        void SetValue<T>(string name, T value);
    }

    public partial interface IModelApplication : IModelNode
    {
        IModelOptions Options { get; }
        IModelViews Views { get; }
        IModelBOModel BOModel { get; }
        string Title { get; set; }
    }

    public partial interface IModelOptions : IModelNode { }
    public partial interface IModelViews : IModelNode, IEnumerable<IModelView> { IModelView this[string id] { get; } }
    public partial interface IModelBOModel : IModelNode, IEnumerable<IModelClass> { IModelClass GetClass(Type type); }
    public partial interface IModelView : IModelNode { string Caption { get; set; } }
    public partial interface IModelObjectView : IModelView { IModelClass ModelClass { get; set; } }
    public partial interface IModelColumns : IModelNode, IEnumerable<IModelColumn> { IModelColumn this[string id] { get; } }
    public partial interface IModelListView : IModelObjectView { IModelColumns Columns { get; } string Criteria { get; set; } }
    public partial interface IModelDetailView : IModelObjectView { }
    public partial interface IModelMemberViewItem : IModelNode { string PropertyName { get; set; } IModelMember ModelMember { get; set; } string Caption { get; set; } }
    public partial interface IModelColumn : IModelMemberViewItem { int Width { get; set; } int SortIndex { get; set; } }
    public partial interface IModelClass : IModelNode { string Name { get; } Type TypeInfoType { get; } IModelBOModelClassMembers OwnMembers { get; } string Caption { get; set; } }
    public partial interface IModelBOModelClassMembers : IModelNode, IEnumerable<IModelMember> { }
    public partial interface IModelMember : IModelNode { string Name { get; } Type Type { get; } string Caption { get; set; } }
    public partial interface IModelAction : IModelNode { string Caption { get; set; } }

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
    public abstract partial class ModelApplicationBase
    {
        /// <summary>Applies differences written by WriteToXml.</summary>
        public abstract void ReadFromXml(string xml);
        /// <summary>The differences of this model layer as XML.</summary>
        public abstract string WriteToXml();
    }

    /// <summary>Updaters that the model's node generators run after generating their nodes.</summary>
    public class ModelNodesGeneratorUpdaters : List<object> { }
}

namespace DevExpress.ExpressApp.Model.NodeGenerators { }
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

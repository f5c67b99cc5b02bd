// Pending stand-ins declared by the biz helper in namespaces it does not own (dropped when the
// owner provides them). Written from the project's callers.
using System;
using System.Collections;
using System.Collections.Generic;

// >>> ORM stand-ins (owner: orm helper; only for building before the orm branch is merged)
namespace DevExpress.Xpo
{
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public sealed class AssociationAttribute : Attribute
    {
        public AssociationAttribute() { }
        public AssociationAttribute(string name) { Name = name; }
        public AssociationAttribute(string name, Type elementType) { Name = name; }
        public string Name { get; }
    }
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public sealed class AggregatedAttribute : Attribute { }
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public sealed class SizeAttribute : Attribute
    {
        public const int Unlimited = -1;
        public SizeAttribute(int size) { Size = size; }
        public int Size { get; }
    }
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public sealed class ValueConverterAttribute : Attribute { public ValueConverterAttribute(Type converterType) { } }
    public class XPCollection<T> : System.ComponentModel.BindingList<T> { public XPCollection(Session session) { } }
    public abstract partial class PersistentBase
    {
        private readonly Dictionary<string, object> collections = new Dictionary<string, object>();
        protected bool IsLoading { get { return false; } }
        protected XPCollection<T> GetCollection<T>(string name)
        {
            if (!collections.TryGetValue(name, out object c)) collections[name] = c = new XPCollection<T>(Session);
            return (XPCollection<T>)c;
        }
    }
    public partial class Session
    {
        public ICollection GetObjects(Type type, DevExpress.Data.Filtering.CriteriaOperator criteria) { return new ArrayList(); }
        public ICollection GetObjectsToSave() { return new ArrayList(); }
        public bool IsObjectMarkedDeleted(object obj) { return false; }
    }
}
namespace DevExpress.Xpo.Metadata
{
    public class ImageValueConverter { }
}
// <<< ORM stand-ins

namespace DevExpress.ExpressApp.Editors
{
    public enum ViewItemVisibility { Show, Hide, ShowEmptySpace }
}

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
    public class XPCollection<T> : System.ComponentModel.BindingList<T> { public XPCollection(Session session) { } public XPCollection(Session session, DevExpress.Data.Filtering.CriteriaOperator criteria) { } }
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
        public object GetKeyValue(object obj) { return null; }
    }
}
namespace DevExpress.Xpo.Metadata
{
    public class ImageValueConverter { }
}
// <<< ORM stand-ins

// Owner: xaf helper (editors, system module); the members the business classes call.
namespace DevExpress.ExpressApp.Editors
{
    public enum ViewItemVisibility { Show, Hide, ShowEmptySpace }

    /// <summary>The member holding the type the criteria of a criteria-string member is about.</summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public sealed class CriteriaOptionsAttribute : Attribute
    {
        public CriteriaOptionsAttribute(string objectTypeMemberName) { ObjectTypeMemberName = objectTypeMemberName; }
        public string ObjectTypeMemberName { get; }
    }

    public static class EditorAliases
    {
        public const string DefaultPropertyEditor = "DefaultPropertyEditor";
        public const string HtmlPropertyEditor = "HtmlPropertyEditor";
    }
}

namespace DevExpress.ExpressApp.SystemModule
{
    /// <summary>A named filter offered in the list view of the class.</summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public sealed class ListViewFilterAttribute : Attribute
    {
        public ListViewFilterAttribute(string caption, string criteria) : this(caption, criteria, false) { }
        public ListViewFilterAttribute(string caption, string criteria, bool isDefault) { Caption = caption; Criteria = criteria; IsDefault = isDefault; }
        public string Caption { get; }
        public string Criteria { get; }
        public bool IsDefault { get; }
    }
}

// Owner: win2 helper (Outlook interop, XtraReports); the members the business classes call.
namespace Microsoft.Office.Interop.Outlook
{
    public interface Folders : IEnumerable { int Count { get; } MAPIFolder this[object index] { get; } }
    public interface MAPIFolder { Folders Folders { get; } string EntryID { get; } string Name { get; } string FolderPath { get; } }
    public interface Folder : MAPIFolder { }
    public enum OlDefaultFolders { olFolderContacts = 10 }
    public interface NameSpace
    {
        void Logon(object profile = null, object password = null, object showDialog = null, object newSession = null);
        Folders Folders { get; }
        MAPIFolder GetDefaultFolder(OlDefaultFolders folder);
    }
    public interface Explorer { NameSpace Session { get; } }
    public class Application
    {
        public virtual NameSpace GetNamespace(string type) { throw new NotSupportedException("Outlook is not available"); }
        public virtual Explorer ActiveExplorer() { throw new NotSupportedException("Outlook is not available"); }
    }
}
namespace DevExpress.XtraReports.UI
{
    public class XtraReport : System.ComponentModel.Component
    {
        public virtual void ExportToPdf(System.IO.Stream stream) { }
    }
}

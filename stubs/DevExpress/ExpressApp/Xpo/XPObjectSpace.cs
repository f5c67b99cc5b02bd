// Stand-in for the vendor application framework's ORM object space (DevExpress.ExpressApp.Xpo):
// XPObjectSpace (an IObjectSpace over a UnitOfWork) and XPObjectSpaceProvider (creates object
// spaces for one database, creates the schema of the registered classes, keeps module versions in
// table ModuleInfo). Written from the project's callers only.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using DevExpress.Data.Filtering;
using DevExpress.Xpo;

namespace DevExpress.ExpressApp.Xpo
{
    public partial class XPObjectSpace : BaseObjectSpace, IObjectSpace
    {
        public XPObjectSpace(UnitOfWork session)
        {
            Session = session;
            Session.Audited = true;
            Session.ObjectChanged += (s, e) => ObjectChanged?.Invoke(this, new ObjectChangedEventArgs(e.Object, e.PropertyName, e.OldValue, e.NewValue));
        }

        /// <summary>The unit of work holding this object space's objects.</summary>
        public UnitOfWork Session { get; private set; }

        public event EventHandler Committed;
        /// <summary>Raised before the changes are stored; a handler may cancel or throw to stop the commit.</summary>
        public event EventHandler<System.ComponentModel.CancelEventArgs> Committing;
        public event EventHandler<ObjectChangedEventArgs> ObjectChanged;
        /// <summary>Raised for each object a commit stored.</summary>
        public event EventHandler<ObjectManipulatingEventArgs> ObjectSaved;
        /// <summary>Raised by Delete with the objects it marked deleted.</summary>
        public event EventHandler<ObjectsManipulatingEventArgs> ObjectDeleted;
        /// <summary>Raised when one object is read again (nothing in the stand-in reloads a single object).</summary>
        public event EventHandler<ObjectManipulatingEventArgs> ObjectReloaded;

        public T CreateObject<T>() { return (T)CreateObject(typeof(T)); }
        public object CreateObject(Type type) { return Activator.CreateInstance(type, new object[] { Session }); }

        public T FindObject<T>(CriteriaOperator criteria) { return Session.FindObject<T>(PersistentCriteriaEvaluationBehavior.InTransaction, criteria); }
        public T FindObject<T>(CriteriaOperator criteria, bool inTransaction)
        {
            return inTransaction ? FindObject<T>(criteria) : Session.FindObject<T>(criteria);
        }
        public object FindObject(Type type, CriteriaOperator criteria) { return Session.FindObject(PersistentCriteriaEvaluationBehavior.InTransaction, type, criteria); }

        public T GetObjectByKey<T>(object key) { return Session.GetObjectByKey<T>(key); }
        public object GetObjectByKey(Type type, object key) { return Session.GetObjectByKey(type, key); }

        /// <summary>The object of this object space that stands for the same row as the given one.</summary>
        public T GetObject<T>(T obj) { return (T)GetObject((object)obj); }
        public object GetObject(object obj)
        {
            var pb = obj as PersistentBase;
            if (pb != null && Session is NestedUnitOfWork nested && ReferenceEquals(pb.Session, nested.Parent)) return nested.GetNestedObject(pb);
            if (pb == null || ReferenceEquals(pb.Session, Session)) return obj;
            // A non-persistent object (a popup's input form) has no row: it is the object itself.
            if (pb.GetType().IsDefined(typeof(NonPersistentAttribute), false)) return obj;
            if (pb.Session.IsNewObject(pb)) return null;
            return Session.GetObjectByKey(pb.GetType(), Session.GetKeyValue(pb));
        }

        public IList GetObjects(Type type, CriteriaOperator criteria) { return CreateCollection(type, criteria); }
        public IList<T> GetObjects<T>(CriteriaOperator criteria) { return Session.GetObjectsInternal(typeof(T), criteria, null, 0, false, false).Cast<T>().ToList(); }
        public IList<T> GetObjects<T>() { return GetObjects<T>(null); }

        public XPCollection CreateCollection(Type objectType) { return new XPCollection(Session, objectType); }
        public XPCollection CreateCollection(Type objectType, CriteriaOperator criteria) { return new XPCollection(Session, objectType, criteria); }
        public XPCollection CreateCollection(Type objectType, CriteriaOperator criteria, IList<SortProperty> sorting)
        {
            return new XPCollection(Session, objectType, criteria, sorting == null ? new SortProperty[0] : sorting.ToArray());
        }
        IList IObjectSpace.CreateCollection(Type objectType) { return CreateCollection(objectType); }
        IList IObjectSpace.CreateCollection(Type objectType, CriteriaOperator criteria) { return CreateCollection(objectType, criteria); }

        public CriteriaOperator ParseCriteria(string criteria) { return CriteriaOperator.Parse(criteria); }

        public void Delete(object obj)
        {
            var objects = obj is IEnumerable list && !(obj is PersistentBase) ? list.Cast<object>().ToList() : new List<object> { obj };
            foreach (var o in objects) Session.Delete(o);
            ObjectDeleted?.Invoke(this, new ObjectsManipulatingEventArgs(objects));
        }

        public override void CommitChanges()
        {
            var e = new System.ComponentModel.CancelEventArgs();
            Committing?.Invoke(this, e);
            if (e.Cancel) return;
            var saved = Session.GetObjectsToSave().Cast<object>().ToList();
            Session.CommitChanges();
            foreach (var o in saved) ObjectSaved?.Invoke(this, new ObjectManipulatingEventArgs(o));
            Committed?.Invoke(this, EventArgs.Empty);
        }
        public void Rollback() { Session.Rollback(); }
        /// <summary>Raised after Refresh has read the objects again: the views of the object space show them.</summary>
        public event EventHandler Reloaded;
        /// <summary>Drops the changes and reads the objects again.</summary>
        public void Refresh() { Session.RefreshAll(); Reloaded?.Invoke(this, EventArgs.Empty); }
        public bool IsModified => Session.HasChanges;
        public bool IsNewObject(object obj) { return Session.IsNewObject(obj); }
        public object GetKeyValue(object obj) { return Session.GetKeyValue(obj); }
        public void Dispose() { Session.Dispose(); }
    }

    /// <summary>Creates object spaces over one database (MariaDB through MySqlConnector).</summary>
    public class XPObjectSpaceProvider : IObjectSpaceProvider, IExportedTypesRegistration
    {
        private readonly List<Type> types = new List<Type>();
        private SimpleDataLayer layer;

        public XPObjectSpaceProvider(string connectionString, IDbConnection connection)
        {
            if (string.IsNullOrEmpty(connectionString) && connection != null)
                connectionString = "XpoProvider=MySql;" + connection.ConnectionString;
            ConnectionString = connectionString;
        }

        public string ConnectionString { get; private set; }

        public IDataLayer DataLayer
        {
            get { if (layer == null) layer = new ThreadSafeDataLayer(ConnectionString); return layer; }
        }

        public void RegisterTypes(IEnumerable<Type> types)
        {
            foreach (var t in types)
                if (ClassMap.IsPersistentType(t) && !this.types.Contains(t)) { this.types.Add(t); ClassMap.Register(t); }
        }

        public IObjectSpace CreateObjectSpace() { return new XPObjectSpace(new UnitOfWork(DataLayer)); }
        public IObjectSpace CreateUpdatingObjectSpace(bool allowUpdateSchema)
        {
            if (allowUpdateSchema) UpdateSchema();
            return CreateObjectSpace();
        }

        public void UpdateSchema() { Schema.Update((SimpleDataLayer)DataLayer, types); }
        /// <summary>Whether the database lacks a table or column of the registered classes.</summary>
        public bool IsSchemaMissing() { return Schema.Update((SimpleDataLayer)DataLayer, types, true); }
        public Version GetModuleVersion(string moduleName) { return Schema.GetModuleVersion((SimpleDataLayer)DataLayer, moduleName); }
        public void SetModuleVersion(string moduleName, Version version) { Schema.SetModuleVersion((SimpleDataLayer)DataLayer, moduleName, version); }
    }
}

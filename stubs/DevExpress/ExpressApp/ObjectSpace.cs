// Stand-in for the vendor application framework (DevExpress.ExpressApp): object spaces, the
// database updater and module updaters.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using DevExpress.Data.Filtering;

namespace DevExpress.ExpressApp
{
    public partial interface IObjectSpace : IDisposable
    {
        T CreateObject<T>();
        object CreateObject(Type type);
        T FindObject<T>(CriteriaOperator criteria);
        object FindObject(Type type, CriteriaOperator criteria);
        T GetObjectByKey<T>(object key);
        object GetObjectByKey(Type type, object key);
        T GetObject<T>(T obj);
        object GetObject(object obj);
        IList GetObjects(Type type, CriteriaOperator criteria);
        IList<T> GetObjects<T>(CriteriaOperator criteria);
        IList<T> GetObjects<T>();
        void Delete(object obj);
        void CommitChanges();
        void Rollback();
        void Refresh();
        bool IsModified { get; }
        bool IsNewObject(object obj);
        object GetKeyValue(object obj);
        /// <summary>The objects of a class satisfying the criteria, as a live collection (added for the ORM stand-in).</summary>
        IList CreateCollection(Type objectType);
        IList CreateCollection(Type objectType, CriteriaOperator criteria);
        CriteriaOperator ParseCriteria(string criteria);
        event EventHandler Committed;
        event EventHandler<ObjectChangedEventArgs> ObjectChanged;
        event EventHandler Reloaded;
        event EventHandler<ObjectManipulatingEventArgs> ObjectReloaded;
        event EventHandler<ObjectManipulatingEventArgs> ObjectSaved;
        event EventHandler<ObjectsManipulatingEventArgs> ObjectDeleted;
    }

    public class ObjectChangedEventArgs : EventArgs
    {
        public ObjectChangedEventArgs(object obj, string propertyName, object oldValue, object newValue)
        {
            Object = obj; PropertyName = propertyName; OldValue = oldValue; NewValue = newValue;
        }
        public object Object { get; }
        public string PropertyName { get; }
        public object OldValue { get; }
        public object NewValue { get; }
    }

    public interface IObjectSpaceProvider
    {
        IObjectSpace CreateObjectSpace();
        IObjectSpace CreateUpdatingObjectSpace(bool allowUpdateSchema);
        string ConnectionString { get; }
        /// <summary>Creates the tables and columns of the registered classes where they are missing.</summary>
        void UpdateSchema();
        /// <summary>The version stored for a module, or null where the database has none.</summary>
        Version GetModuleVersion(string moduleName);
        void SetModuleVersion(string moduleName, Version version);
    }
}

namespace DevExpress.ExpressApp.Updating
{
    public class ModuleUpdater
    {
        public ModuleUpdater(IObjectSpace objectSpace, Version currentDBVersion) { ObjectSpace = objectSpace; CurrentDBVersion = currentDBVersion; }
        protected IObjectSpace ObjectSpace { get; }
        protected Version CurrentDBVersion { get; }
        public virtual void UpdateDatabaseBeforeUpdateSchema() { }
        public virtual void UpdateDatabaseAfterUpdateSchema() { }
    }
}

namespace DevExpress.ExpressApp
{
    /// <summary>
    /// Brings the database up to the modules: creates the schema of every exported class, then runs
    /// each module's updaters and records the module versions.
    /// </summary>
    public class DatabaseUpdater
    {
        private readonly XafApplication application;
        public DatabaseUpdater(XafApplication application) { this.application = application; }

        private static Version VersionOf(ModuleBase m) { return m.GetType().Assembly.GetName().Version; }

        /// <summary>
        /// A database whose stored module version is newer than the module's assembly counts as up
        /// to date here; the framework instead reports a compatibility error when the database is
        /// newer than the application.
        /// </summary>
        public bool IsUpToDate()
        {
            IObjectSpaceProvider p = application.ObjectSpaceProvider;
            var xp = p as DevExpress.ExpressApp.Xpo.XPObjectSpaceProvider;
            return application.Modules.All(m => { Version v = p.GetModuleVersion(m.GetType().Name); return v != null && v >= VersionOf(m); })
                && (xp == null || !xp.IsSchemaMissing());
        }

        public void Update()
        {
            IObjectSpaceProvider p = application.ObjectSpaceProvider;
            using (IObjectSpace os = p.CreateUpdatingObjectSpace(true))
            {
                var updaters = application.Modules.SelectMany(m => m.GetModuleUpdaters(os, p.GetModuleVersion(m.GetType().Name) ?? new Version(0, 0, 0, 0))).ToList();
                foreach (var u in updaters) u.UpdateDatabaseBeforeUpdateSchema();
                p.UpdateSchema();
                foreach (var u in updaters) { u.UpdateDatabaseAfterUpdateSchema(); os.CommitChanges(); }
            }
            foreach (ModuleBase m in application.Modules) p.SetModuleVersion(m.GetType().Name, VersionOf(m));
        }
    }
}

// Stand-in for the vendor application framework (DevExpress.ExpressApp): the application and its
// modules. Written from the project's callers; it loads the registered modules, logs on through
// the security strategy and hands out object spaces from its object space provider.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.Model;
using DevExpress.ExpressApp.Model.Core;
using DevExpress.ExpressApp.Updating;

namespace DevExpress.ExpressApp
{
    public partial class ModuleBase : Component
    {
        /// <summary>
        /// Imitates the framework's application and module classes. Setup adds each module that a
        /// module in the list requires, including those that added modules require, and then sets
        /// every module up. The object space provider is made once, on first use, by
        /// CreateDefaultObjectSpaceProvider and is given the exported types; each CreateObjectSpace
        /// call takes a new object space from it. Logon runs the LoggingOn hook, the database
        /// check, the security strategy's logon in a fresh object space, the user's model
        /// differences, the stored last logon parameters and LoggedOn. On failure it drops the
        /// provider and lets LogonFailed handlers swallow the error.
        /// </summary>
        public List<Type> AdditionalExportedTypes { get; } = new List<Type>();
        public List<Type> RequiredModuleTypes { get; } = new List<Type>();
        public List<Type> ResourcesExportedToModel { get; } = new List<Type>();
        public XafApplication Application { get; private set; }

        public virtual void Setup(XafApplication application) { Application = application; }
        /// <summary>The modules that must be loaded with this one.</summary>
        public virtual IEnumerable<Type> GetRequiredModuleTypes() { return RequiredModuleTypes; }
        public virtual void ExtendModelInterfaces(ModelInterfaceExtenders extenders) { }
        public virtual void AddGeneratorUpdaters(ModelNodesGeneratorUpdaters updaters) { }
        public virtual IList<PopupWindowShowAction> GetStartupActions() { return new List<PopupWindowShowAction>(); }
        /// <summary>An instance of each updater class of the module's assembly.</summary>
        public virtual IEnumerable<ModuleUpdater> GetModuleUpdaters(IObjectSpace objectSpace, Version versionFromDB)
        {
            // Updaters are found by reflection here: each non-abstract ModuleUpdater of the
            // module's assembly that has an (IObjectSpace, Version) constructor. The framework's
            // base method returns no updaters, and a module returns its own.
            if (GetType().Assembly == typeof(ModuleBase).Assembly) return new ModuleUpdater[0];
            return SafeTypes(GetType().Assembly)
                .Where(t => typeof(ModuleUpdater).IsAssignableFrom(t) && !t.IsAbstract && t.GetConstructor(new[] { typeof(IObjectSpace), typeof(Version) }) != null)
                .Select(t => (ModuleUpdater)Activator.CreateInstance(t, objectSpace, versionFromDB)).ToList();
        }

        /// <summary>The classes of the module's assembly that the framework shows and stores: its persistent classes and the classes marked non-persistent.</summary>
        public virtual IEnumerable<Type> GetExportedTypes()
        {
            IEnumerable<Type> own = GetType().Assembly == typeof(ModuleBase).Assembly
                ? Enumerable.Empty<Type>()
                : SafeTypes(GetType().Assembly).Where(t => t.IsClass && !t.IsAbstract && (typeof(DevExpress.Xpo.PersistentBase).IsAssignableFrom(t) || t.IsDefined(typeof(DevExpress.Xpo.NonPersistentAttribute), false)));
            return own.Concat(AdditionalExportedTypes).Distinct();
        }

        internal static IEnumerable<Type> SafeTypes(Assembly a)
        {
            try { return a.GetTypes(); }
            catch (ReflectionTypeLoadException e) { return e.Types.Where(t => t != null); }
        }
    }

    public class ModuleList : List<ModuleBase>
    {
        public T FindModule<T>() where T : ModuleBase { return this.OfType<T>().FirstOrDefault(); }
    }

    public abstract partial class XafApplication : Component, ISupportInitialize
    {
        private IObjectSpaceProvider objectSpaceProvider;

        public string ApplicationName { get; set; }
        public string Title { get; set; }
        public ModuleList Modules { get; } = new ModuleList();
        public List<Type> ResourcesExportedToModel { get; } = new List<Type>();
        public DevExpress.ExpressApp.Security.ISecurityStrategyBase Security { get; set; }
        public System.Data.IDbConnection Connection { get; set; }
        public string ConnectionString { get; set; }
        public bool DelayedViewItemsInitialization { get; set; }
        public bool IsSetup { get; private set; }
        public bool IsLoggedOn { get; private set; }
        public Window MainWindow { get; protected set; }

        public event EventHandler<DatabaseVersionMismatchEventArgs> DatabaseVersionMismatch;
        public event EventHandler<CreateCustomModelDifferenceStoreEventArgs> CreateCustomUserModelDifferenceStore;
        public event EventHandler<LastLogonParametersWritingEventArgs> LastLogonParametersWriting;
        public event EventHandler<CreateCustomCollectionSourceEventArgs> CreateCustomCollectionSource;
        public event EventHandler<LogonEventArgs> LoggingOn;
        public event EventHandler<LogonEventArgs> LoggedOn;
        public event EventHandler<LogonFailedEventArgs> LogonFailed;
        public event EventHandler<LoggingOffEventArgs> LoggingOff;

        public void BeginInit() { }
        public void EndInit() { }

        /// <summary>Loads the registered modules and the modules they require, and sets each up.</summary>
        public virtual void Setup()
        {
            if (IsSetup) return;
            for (int i = 0; i < Modules.Count; i++)
                foreach (Type required in Modules[i].GetRequiredModuleTypes())
                    if (!Modules.Any(m => m.GetType() == required))
                        Modules.Add((ModuleBase)Activator.CreateInstance(required));
            foreach (ModuleBase module in Modules.ToList()) module.Setup(this);
            IsSetup = true;
        }

        public IObjectSpaceProvider ObjectSpaceProvider
        {
            get
            {
                // The provider comes only from the virtual CreateDefaultObjectSpaceProvider, on
                // first use. The framework raises a CreateCustomObjectSpaceProvider event first,
                // and this stub has no such event.
                if (objectSpaceProvider == null)
                {
                    var args = new CreateCustomObjectSpaceProviderEventArgs(ConnectionString, Connection);
                    CreateDefaultObjectSpaceProvider(args);
                    objectSpaceProvider = args.ObjectSpaceProvider;
                    if (objectSpaceProvider is IExportedTypesRegistration reg) reg.RegisterTypes(ExportedTypes);
                    // objects and collections made without a session use the application's database
                    if (objectSpaceProvider is DevExpress.ExpressApp.Xpo.XPObjectSpaceProvider xp) DevExpress.Xpo.Session.DefaultSession = new DevExpress.Xpo.Session(xp.DataLayer);
                }
                return objectSpaceProvider;
            }
        }

        /// <summary>Every class the modules export, the framework's own first.</summary>
        public IList<Type> ExportedTypes { get { return Modules.SelectMany(m => m.GetExportedTypes()).Distinct().ToList(); } }

        public event EventHandler<ObjectSpaceCreatedEventArgs> ObjectSpaceCreated;

        /// <summary>A new object space of the provider; ObjectSpaceCreated tells the listeners.</summary>
        public IObjectSpace CreateObjectSpace()
        {
            IObjectSpace os = ObjectSpaceProvider.CreateObjectSpace();
            OnObjectSpaceCreated(os);
            return os;
        }
        protected virtual void OnObjectSpaceCreated(IObjectSpace objectSpace) { ObjectSpaceCreated?.Invoke(this, new ObjectSpaceCreatedEventArgs(objectSpace)); }
        /// <summary>
        /// The object type is ignored, and the one provider's object space is returned. The
        /// framework instead picks, among its object space providers, the one that stores that
        /// type.
        /// </summary>
        public IObjectSpace CreateObjectSpace(Type objectType) { return CreateObjectSpace(); }

        protected virtual void CreateDefaultObjectSpaceProvider(CreateCustomObjectSpaceProviderEventArgs args) { }

        protected virtual void ReadLastLogonParametersCore(SettingsStorage storage, object logonObject)
        {
            if (logonObject is DevExpress.ExpressApp.Security.AuthenticationStandardLogonParameters p)
                p.UserName = storage.LoadOption("", "UserName");
        }

        /// <summary>The logon settings of the last logon, kept in a file beside the program.</summary>
        protected virtual SettingsStorage CreateLogonParameterStoreCore()
        {
            return new SettingsStorageOnString(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LogonParameters"));
        }

        public void ReadLastLogonParameters(object logonObject)
        {
            ReadLastLogonParametersCore(CreateLogonParameterStoreCore(), logonObject);
        }

        protected void WriteLastLogonParameters(object logonObject)
        {
            SettingsStorage storage = CreateLogonParameterStoreCore();
            var args = new LastLogonParametersWritingEventArgs(storage, logonObject);
            LastLogonParametersWriting?.Invoke(this, args);
            if (!args.Handled && logonObject is DevExpress.ExpressApp.Security.AuthenticationStandardLogonParameters p)
                storage.SaveOption("", "UserName", p.UserName);
            (storage as SettingsStorageOnString)?.Save();
        }

        protected virtual void OnLoggingOn(LogonEventArgs args) { LoggingOn?.Invoke(this, args); }
        protected virtual void OnLoggedOn(LogonEventArgs args) { LoggedOn?.Invoke(this, args); }
        protected virtual void OnLoggingOff(LoggingOffEventArgs args) { LoggingOff?.Invoke(this, args); }

        /// <summary>Returns true when the failure was handled and no message is to be shown.</summary>
        protected virtual bool OnLogonFailed(object logonParameters, Exception e)
        {
            var args = new LogonFailedEventArgs(logonParameters, e);
            LogonFailed?.Invoke(this, args);
            return args.Handled;
        }

        /// <summary>
        /// Runs the logon: the LoggingOn hook, then the security strategy's authentication against a
        /// new object space (and the new password of a user who changes it at the first logon), the database check, the user's model differences and the LoggedOn hook. Returns false when it failed;
        /// the failure is passed to OnLogonFailed and, unless handled, thrown.
        /// </summary>
        public virtual bool Logon(object logonParameters)
        {
            try
            {
                OnLoggingOn(new LogonEventArgs(logonParameters));
                CheckCompatibility();
                if (Security != null)
                {
                    using (IObjectSpace os = CreateObjectSpace())
                    {
                        Security.Logon(os, logonParameters);
                        ChangePasswordOnFirstLogon(os);
                    }
                }
                IsLoggedOn = true;
                // the signed-in user's model differences (a custom store's, when one is given)
                if (Model != null) CreateUserModelDifferenceStore()?.Load(model.Root);
                WriteLastLogonParameters(logonParameters);
                OnLoggedOn(new LogonEventArgs(logonParameters));
                return true;
            }
            catch (Exception e)
            {
                objectSpaceProvider = null;
                if (OnLogonFailed(logonParameters, e)) return false;
                throw;
            }
        }

        /// <summary>
        /// Compares the database with the modules: a database without the schema, or older than the
        /// modules, raises DatabaseVersionMismatch, whose handler updates it or refuses.
        /// </summary>
        public virtual void CheckCompatibility()
        {
            var updater = new DatabaseUpdater(this);
            if (updater.IsUpToDate()) return;
            var args = new DatabaseVersionMismatchEventArgs(updater);
            DatabaseVersionMismatch?.Invoke(this, args);
            if (!args.Handled) throw new InvalidOperationException("The database is missing or older than the application.");
        }

        public virtual void LogOff()
        {
            OnLoggingOff(new LoggingOffEventArgs());
            Security?.Logoff();
            IsLoggedOn = false;
        }

        protected virtual List<Controller> CreateLogonWindowControllers() { return new List<Controller>(); }
        /// <summary>Asks the user just authenticated whose ChangePasswordOnFirstLogon is set for a new password (the Windows application does).</summary>
        internal virtual void ChangePasswordOnFirstLogon(IObjectSpace objectSpace) { }
        protected virtual string GetTraceLogDirectory() { return AppDomain.CurrentDomain.BaseDirectory; }
        protected virtual string GetModelAssemblyFilePath() { return null; }
        /// <summary>The application's own model file, read over the modules' model files when the model is built (none here).</summary>
        internal virtual string ModelFile { get { return null; } }

        public virtual void HandleException(Exception e)
        {
            Console.Error.WriteLine(e);
        }

        internal ModelDifferenceStore CreateUserModelDifferenceStore()
        {
            var args = new CreateCustomModelDifferenceStoreEventArgs();
            CreateCustomUserModelDifferenceStore?.Invoke(this, args);
            return args.Store;
        }

        internal void OnCreateCustomCollectionSource(CreateCustomCollectionSourceEventArgs args)
        {
            CreateCustomCollectionSource?.Invoke(this, args);
        }
    }

    /// <summary>Lets an object space provider learn the classes it stores.</summary>
    public interface IExportedTypesRegistration
    {
        void RegisterTypes(IEnumerable<Type> types);
    }

    public abstract class SettingsStorage
    {
        public abstract void SaveOption(string optionPath, string optionName, string optionValue);
        public abstract string LoadOption(string optionPath, string optionName);
    }

    /// <summary>Options kept as path\name=value lines in one file.</summary>
    public class SettingsStorageOnString : SettingsStorage
    {
        private readonly string fileName;
        public Dictionary<string, string> Values { get; } = new Dictionary<string, string>();

        public SettingsStorageOnString() { }
        public SettingsStorageOnString(string fileName)
        {
            this.fileName = fileName;
            if (fileName != null && System.IO.File.Exists(fileName))
                foreach (string line in System.IO.File.ReadAllLines(fileName))
                {
                    int i = line.IndexOf('=');
                    if (i > 0) Values[line.Substring(0, i)] = line.Substring(i + 1);
                }
        }

        public override void SaveOption(string optionPath, string optionName, string optionValue) { Values[optionPath + "\\" + optionName] = optionValue; }
        public override string LoadOption(string optionPath, string optionName)
        {
            return Values.TryGetValue(optionPath + "\\" + optionName, out string v) ? v : null;
        }

        public void Save()
        {
            if (fileName != null) System.IO.File.WriteAllLines(fileName, Values.Select(kv => kv.Key + "=" + kv.Value));
        }
    }

    public class ObjectSpaceCreatedEventArgs : EventArgs
    {
        public ObjectSpaceCreatedEventArgs(IObjectSpace objectSpace) { ObjectSpace = objectSpace; }
        public IObjectSpace ObjectSpace { get; }
    }

    public class LogonEventArgs : EventArgs
    {
        public LogonEventArgs(object logonParameters) { LogonParameters = logonParameters; }
        public object LogonParameters { get; }
    }

    public class LogonFailedEventArgs : HandledEventArgs
    {
        public LogonFailedEventArgs(object logonParameters, Exception exception) { LogonParameters = logonParameters; Exception = exception; }
        public object LogonParameters { get; }
        public Exception Exception { get; }
    }

    public class LoggingOffEventArgs : CancelEventArgs { }

    public class LastLogonParametersWritingEventArgs : HandledEventArgs
    {
        public LastLogonParametersWritingEventArgs(SettingsStorage storage, object logonObject) { SettingsStorage = storage; LogonObject = logonObject; }
        public SettingsStorage SettingsStorage { get; }
        public object LogonObject { get; }
    }

    public class CreateCustomModelDifferenceStoreEventArgs : HandledEventArgs
    {
        public ModelDifferenceStore Store { get; set; }
    }

    public class CreateCustomObjectSpaceProviderEventArgs : EventArgs
    {
        public CreateCustomObjectSpaceProviderEventArgs(string connectionString, System.Data.IDbConnection connection) { ConnectionString = connectionString; Connection = connection; }
        public string ConnectionString { get; }
        public System.Data.IDbConnection Connection { get; }
        public IObjectSpaceProvider ObjectSpaceProvider { get; set; }
    }

    public class DatabaseVersionMismatchEventArgs : HandledEventArgs
    {
        public DatabaseVersionMismatchEventArgs(DatabaseUpdater updater) { Updater = updater; }
        public DatabaseUpdater Updater { get; }
    }

    public class CreateCustomCollectionSourceEventArgs : EventArgs
    {
        public CreateCustomCollectionSourceEventArgs(IObjectSpace objectSpace, Type objectType, string listViewId)
        {
            ObjectSpace = objectSpace; ObjectType = objectType; ListViewID = listViewId;
        }
        public IObjectSpace ObjectSpace { get; }
        public Type ObjectType { get; }
        public string ListViewID { get; }
        public CollectionSourceBase CollectionSource { get; set; }
    }

    /// <summary>Where a user's changes to the application model are kept.</summary>
    public abstract class ModelDifferenceStore
    {
        public abstract string Name { get; }
        public abstract void Load(ModelApplicationBase model);
        public virtual void SaveDifference(ModelApplicationBase model) { }
    }
}

// Stand-in for the vendor application framework (DevExpress.ExpressApp): how the application makes
// its model, views, frames and controllers. Views are made from their node in the application model
// (see Model.cs); an id the model lacks falls back to the default view of the class its id starts with.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using DevExpress.ExpressApp.Editors;
using DevExpress.ExpressApp.Model;
using DevExpress.ExpressApp.Model.Core;

namespace DevExpress.ExpressApp
{
    public abstract partial class XafApplication
    {
        private ApplicationModelBuilder model;
        private List<Type> controllerTypes;
        private ShowViewStrategyBase showViewStrategy;

        /// <summary>The application model, built from the modules on first use.</summary>
        public IModelApplication Model
        {
            get
            {
                if (model == null)
                {
                    model = ApplicationModelBuilder.Build(this);
                    Utils.CaptionHelper.ApplicationModel = (IModelApplication)model.Root.Proxy;
                }
                return (IModelApplication)model.Root.Proxy;
            }
        }

        public ShowViewStrategyBase ShowViewStrategy
        {
            get { return showViewStrategy ?? (showViewStrategy = new ShowViewStrategyBase(this)); }
            set { showViewStrategy = value; }
        }

        /// <summary>The controller classes of the given assemblies (those of the modules when none given).</summary>
        public IEnumerable<Type> ControllerTypes(IEnumerable<Assembly> assemblies = null)
        {
            if (assemblies == null && controllerTypes != null) return controllerTypes;
            var list = (assemblies ?? Modules.Select(m => m.GetType().Assembly).Concat(new[] { typeof(XafApplication).Assembly }).Distinct())
                .SelectMany(ModuleBase.SafeTypes)
                .Where(t => typeof(Controller).IsAssignableFrom(t) && !t.IsAbstract && !t.ContainsGenericParameters && t.GetConstructor(Type.EmptyTypes) != null)
                .Where(t => t != typeof(Controller) && t != typeof(ViewController) && t != typeof(WindowController))
                .ToList();
            list = SelectControllerTypes(list).ToList();
            if (assemblies == null) controllerTypes = list;
            return list;
        }

        /// <summary>Lets the Windows and web sides keep the controller classes that are theirs.</summary>
        protected virtual IEnumerable<Type> SelectControllerTypes(List<Type> types) { return types; }

        /// <summary>A new instance of every controller of the modules that fits the frame kind.</summary>
        public List<Controller> CreateControllers(Type baseType)
        {
            var result = new List<Controller>();
            foreach (Type t in ControllerTypes().Where(baseType.IsAssignableFrom))
            {
                try { result.Add((Controller)Activator.CreateInstance(t)); }
                catch (Exception e) { Console.Error.WriteLine(e); }
            }
            return result;
        }

        public T CreateController<T>() where T : Controller, new()
        {
            return new T();
        }

        public Frame CreateFrame(TemplateContext context) { return new Frame(this, context, CreateControllers(typeof(Controller)).ToArray()); }
        public Window CreateWindow(TemplateContext context, ICollection<Controller> controllers, bool isMain)
        {
            var all = CreateControllers(typeof(Controller));
            if (controllers != null) all.AddRange(controllers);
            return new Window(this, context, isMain, all.ToArray());
        }
        public Window CreatePopupWindow(TemplateContext context, string id, params Controller[] controllers)
        {
            return CreateWindow(context, controllers, false);
        }
        public NestedFrame CreateNestedFrame(ViewItem viewItem, TemplateContext context)
        {
            return new NestedFrame(this, context, viewItem, CreateControllers(typeof(ViewController)).ToArray());
        }

        public static string GetDetailViewId(Type type) { return type.Name + "_DetailView"; }
        public static string GetListViewId(Type type) { return type.Name + "_ListView"; }
        public static string GetLookupListViewId(Type type) { return type.Name + "_LookupListView"; }
        /// <summary>
        /// The three Find methods here only build the id from the class name (name plus
        /// "_DetailView", "_ListView" or "_LookupListView"). Real XAF takes the id from the class's
        /// node in the application model, so a default view changed in the model is honoured there
        /// but not here.
        /// </summary>
        public string FindDetailViewId(Type type) { return GetDetailViewId(type); }
        public string FindListViewId(Type type) { return GetListViewId(type); }
        public string FindLookupListViewId(Type type) { return GetLookupListViewId(type); }

        /// <summary>
        /// The model node of a view id: the generated or model file node, else the default view of the
        /// class whose name starts the id (the longest such name).
        /// </summary>
        public IModelView FindModelView(string viewId, Type objectType = null)
        {
            if (string.IsNullOrEmpty(viewId)) return null;
            IModelView node = Model.Views[viewId];
            if (node != null) return node;
            string suffix = viewId.Contains("_DetailView") ? "_DetailView" : viewId.Contains("_LookupListView") ? "_LookupListView" : "_ListView";
            if (objectType != null) return Model.Views[objectType.Name + suffix];
            string prefix = viewId;
            int cut = prefix.IndexOf(suffix, StringComparison.Ordinal);
            if (cut > 0) prefix = prefix.Substring(0, cut);
            while (prefix.Length > 0)
            {
                node = Model.Views[prefix + suffix];
                if (node != null) return node;
                int u = prefix.LastIndexOf('_');
                if (u < 0) break;
                // Class_Collection: try the collection's element class
                string tail = prefix.Substring(u + 1);
                node = Model.Views[tail + suffix];
                if (node != null) return node;
                prefix = prefix.Substring(0, u);
            }
            return null;
        }

        private Type TypeOfView(string viewId)
        {
            return (FindModelView(viewId) as IModelObjectView)?.ModelClass?.TypeInfoType;
        }

        private T Prepare<T>(T view, string viewId, Type objectType) where T : View
        {
            view.Application = this;
            IModelView node = FindModelView(viewId, objectType);
            view.Model = node;
            if (node != null && !string.IsNullOrEmpty(node.Caption)) view.Caption = node.Caption;
            if (view.Caption == null && objectType != null) view.Caption = global::DevExpress.ExpressApp.Model.Core.ApplicationModelBuilder.CaptionOf(objectType.Name);
            return view;
        }

        public DetailView CreateDetailView(IObjectSpace objectSpace, object obj) { return CreateDetailView(objectSpace, GetDetailViewId(obj.GetType()), true, obj); }
        public DetailView CreateDetailView(IObjectSpace objectSpace, object obj, bool isRoot) { return CreateDetailView(objectSpace, GetDetailViewId(obj.GetType()), isRoot, obj); }
        public DetailView CreateDetailView(IObjectSpace objectSpace, string detailViewId, bool isRoot) { return CreateDetailView(objectSpace, detailViewId, isRoot, null); }
        public virtual DetailView CreateDetailView(IObjectSpace objectSpace, string detailViewId, bool isRoot, object obj)
        {
            if (obj == null)
            {
                Type t = TypeOfView(detailViewId);
                if (t != null) obj = objectSpace.CreateObject(t);
            }
            return Prepare(new DetailView(detailViewId, objectSpace, obj, isRoot), detailViewId, obj?.GetType());
        }

        /// <summary>The nested detail view of a reference (DetailPropertyEditor): its object, none made where the reference is empty.</summary>
        internal virtual DetailView CreateNestedDetailView(IObjectSpace objectSpace, string detailViewId, Type objectType, object obj)
        {
            return Prepare(new DetailView(detailViewId, objectSpace, objectType, obj), detailViewId, objectType);
        }

        public ListView CreateListView(IObjectSpace objectSpace, Type objectType, bool isRoot)
        {
            string id = GetListViewId(objectType);
            return CreateListView(id, CreateCollectionSource(objectSpace, objectType, id), isRoot);
        }
        public ListView CreateListView(IObjectSpace objectSpace, string listViewId, bool isRoot)
        {
            Type t = TypeOfView(listViewId) ?? typeof(object);
            return CreateListView(listViewId, CreateCollectionSource(objectSpace, t, listViewId), isRoot);
        }
        public virtual ListView CreateListView(string listViewId, CollectionSourceBase collectionSource, bool isRoot)
        {
            var view = Prepare(new ListView(listViewId, collectionSource, isRoot), listViewId, collectionSource.ObjectTypeInfo?.Type);
            string criteria = view.Model?.Criteria;
            if (!string.IsNullOrEmpty(criteria) && !collectionSource.Criteria.ContainsKey("ModelCriteria"))
                collectionSource.Criteria["ModelCriteria"] = Data.Filtering.CriteriaOperator.Parse(criteria);
            return view;
        }

        public DashboardView CreateDashboardView(IObjectSpace objectSpace, string dashboardViewId, bool isRoot)
        {
            return Prepare(new DashboardView(dashboardViewId, objectSpace, isRoot), dashboardViewId, null);
        }

        /// <summary>A view by id: list, detail or dashboard, as its model node says.</summary>
        public View CreateView(IObjectSpace objectSpace, string viewId)
        {
            IModelView node = FindModelView(viewId);
            if (node is IModelListView) return CreateListView(objectSpace, viewId, false);
            if (node is IModelDetailView) return CreateDetailView(objectSpace, viewId, false);
            if (node is IModelDashboardView) return CreateDashboardView(objectSpace, viewId, false);
            return null;
        }

        /// <summary>The collection source of a list view: a module's CreateCustomCollectionSource handler may supply it.</summary>
        public CollectionSourceBase CreateCollectionSource(IObjectSpace objectSpace, Type objectType, string listViewId)
        {
            var args = new CreateCustomCollectionSourceEventArgs(objectSpace, objectType, listViewId);
            OnCreateCustomCollectionSource(args);
            return args.CollectionSource ?? new CollectionSource(objectSpace, objectType);
        }
    }

    public enum NewWindowTarget { Default, Separate, MdiChild }

    /// <summary>Where a view is shown from: the frame and the action that asked.</summary>
    public class ShowViewSource
    {
        public ShowViewSource(Frame sourceFrame, Actions.ActionBase sourceAction) { SourceFrame = sourceFrame; SourceAction = sourceAction; }
        public Frame SourceFrame { get; }
        public Actions.ActionBase SourceAction { get; }
    }

    /// <summary>
    /// Shows views. This base puts a view meant for the current window into the source frame, and
    /// otherwise into a new window with the application's controllers; the Windows and web sides
    /// derive from it to show the windows.
    /// </summary>
    public partial class ShowViewStrategyBase
    {
        public ShowViewStrategyBase(XafApplication application) { Application = application; }
        public XafApplication Application { get; }
        public event EventHandler<ShowViewEventArgs> ViewShowing;

        public virtual void ShowView(ShowViewParameters parameters, ShowViewSource source)
        {
            if (parameters?.CreatedView == null) return;
            ViewShowing?.Invoke(this, new ShowViewEventArgs(parameters, source));
            if (parameters.TargetWindow == TargetWindow.Current && source?.SourceFrame != null)
            {
                source.SourceFrame.SetView(parameters.CreatedView);
                return;
            }
            Window window = Application.CreateWindow(parameters.TargetWindow == TargetWindow.NewModalWindow ? TemplateContext.PopupWindow : TemplateContext.View, parameters.Controllers, false);
            window.SetView(parameters.CreatedView);
            ShowWindow(window, parameters);
        }

        /// <summary>Gives the window its form; nothing to show without a UI.</summary>
        protected virtual void ShowWindow(Window window, ShowViewParameters parameters) { }
    }

    public class ShowViewEventArgs : EventArgs
    {
        public ShowViewEventArgs(ShowViewParameters parameters, ShowViewSource source) { ShowViewParameters = parameters; ShowViewSource = source; }
        public ShowViewParameters ShowViewParameters { get; }
        public ShowViewSource ShowViewSource { get; }
    }

    /// <summary>The frame of a nested view inside a view item (a detail view's list, a dashboard item).</summary>
    public partial class NestedFrame : Frame
    {
        public NestedFrame(XafApplication application, TemplateContext context, ViewItem viewItem, params Controller[] controllers)
            : base(application, context, controllers) { ViewItem = viewItem; }
        public ViewItem ViewItem { get; }
    }

    /// <summary>An error whose message is meant for the user as it stands.</summary>
    public class UserFriendlyException : Exception
    {
        public UserFriendlyException(string message) : base(message) { }
        public UserFriendlyException(Exception inner) : base(inner.Message, inner) { }
        public UserFriendlyException(string message, Exception inner) : base(message, inner) { }
    }
}

namespace DevExpress.ExpressApp.Utils
{
    /// <summary>Localized texts of the application model (Localization node), by group path and item name.</summary>
    public static class CaptionHelper
    {
        public static IModelApplication ApplicationModel { get; set; }

        public static string GetLocalizedText(string groupPath, string itemName)
        {
            IModelNode node = ApplicationModel?.GetNode("Localization");
            foreach (string part in (groupPath ?? "").Split(new[] { '\\', '/' }, StringSplitOptions.RemoveEmptyEntries))
                node = node?.GetNode(part);
            IModelNode item = node?.GetNode(itemName);
            string value = item?.GetValue<string>("Value");
            return string.IsNullOrEmpty(value) ? itemName : value;
        }
        public static string GetLocalizedText(string groupPath, string itemName, params object[] args)
        {
            return string.Format(GetLocalizedText(groupPath, itemName), args);
        }
        public static string GetClassCaption(string className)
        {
            var cls = ApplicationModel?.BOModel?.FirstOrDefault(c => c.Name == className || c.ShortName == className);
            return cls?.Caption ?? className;
        }
        public static string GetMemberCaption(Type type, string memberName)
        {
            var cls = ApplicationModel?.BOModel?.GetClass(type);
            return cls?.AllMembers?[memberName]?.Caption ?? global::DevExpress.ExpressApp.Model.Core.ApplicationModelBuilder.CaptionOf(memberName);
        }
    }

    public class ImageInfo
    {
        public ImageInfo(string name, System.Drawing.Image image) { ImageName = name; Image = image; }
        public string ImageName { get; }
        public System.Drawing.Image Image { get; }
        public bool IsEmpty { get { return Image == null; } }
    }

    /// <summary>Images by name: files "name.png" (or .ico/.bmp/.gif) in an Images folder beside the program, else an empty picture.</summary>
    public class ImageLoader
    {
        private readonly Dictionary<string, ImageInfo> cache = new Dictionary<string, ImageInfo>();
        public static ImageLoader Instance { get; } = new ImageLoader();

        public ImageInfo GetImageInfo(string imageName)
        {
            lock (cache)
            {
                if (imageName == null) imageName = "";
                if (cache.TryGetValue(imageName, out ImageInfo info)) return info;
                System.Drawing.Image img = null;
                foreach (string ext in new[] { ".png", ".ico", ".bmp", ".gif" })
                {
                    string f = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Images", imageName + ext);
                    if (System.IO.File.Exists(f)) { img = System.Drawing.Image.FromFile(f); break; }
                }
                // An image that is not found is cached and returned as a blank 16×16 bitmap, so
                // its IsEmpty is false. Real XAF loads images from module resources and reports a
                // missing image as an empty ImageInfo whose IsEmpty is true. Code that tests
                // IsEmpty to skip missing images therefore never skips them under this stub.
                return cache[imageName] = new ImageInfo(imageName, img ?? new System.Drawing.Bitmap(16, 16));
            }
        }
        /// <summary>
        /// Large images are not looked up separately: this returns the same cached small image as
        /// GetImageInfo. Real XAF loads a separate large image for the name.
        /// </summary>
        public ImageInfo GetLargeImageInfo(string imageName) { return GetImageInfo(imageName); }
    }

    /// <summary>Argument checks.</summary>
    public static class Guard
    {
        public static void ArgumentNotNull(object value, string name) { if (value == null) throw new ArgumentNullException(name); }
        public static void ArgumentNotNullOrEmpty(string value, string name) { if (string.IsNullOrEmpty(value)) throw new ArgumentException("Empty argument", name); }
    }
}


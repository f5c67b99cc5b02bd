// Stand-in for the vendor application framework's web side (DevExpress.ExpressApp.Web): the web
// application kept in the ASP.NET session, its windows, and the pages it renders under xsp4 as plain
// HTML: a logon form built from the logon parameters, then a main page with the navigation, the
// current list view as a table and the current detail view as a form, with the frame's actions.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.Editors;

namespace DevExpress.ExpressApp.Web
{
    /// <summary>How the web application shows views; nested collections open in this edit mode.</summary>
    public class ShowViewStrategy
    {
        public ViewEditMode CollectionsEditMode { get; set; } = ViewEditMode.View;
    }

    /// <summary>A window of the web application; scripts registered during a request run when its page loads.</summary>
    public partial class WebWindow : Window
    {
        private readonly List<KeyValuePair<string, string>> startupScripts = new List<KeyValuePair<string, string>>();

        public WebWindow(XafApplication application, TemplateContext context, bool isMain, params Controller[] controllers)
            : base(application, context, isMain, controllers) { }

        /// <summary>The main window of the session that handles the current request.</summary>
        public static WebWindow CurrentRequestWindow { get { return WebApplication.Instance?.MainWindow as WebWindow; } }

        public void RegisterStartupScript(string key, string script)
        {
            startupScripts.RemoveAll(p => p.Key == key);
            startupScripts.Add(new KeyValuePair<string, string>(key, script));
        }

        /// <summary>The scripts registered since the last page, handed out once.</summary>
        internal IList<string> TakeStartupScripts()
        {
            var list = startupScripts.Select(p => p.Value).ToList();
            startupScripts.Clear();
            return list;
        }

        public override void Close() { SetView(null); }
    }

    public partial class WebApplication : XafApplication
    {
        private const string SessionKey = "DevExpress.ExpressApp.Web.WebApplication";

        /// <summary>The application of the current request's session.</summary>
        public static WebApplication Instance
        {
            get
            {
                HttpContext context = HttpContext.Current;
                return context?.Session?[SessionKey] as WebApplication;
            }
        }

        public static void SetInstance(HttpSessionState session, WebApplication application) { session[SessionKey] = application; }

        /// <summary>Sends the browser to another address; the current page is not rendered.</summary>
        public static void Redirect(string url)
        {
            HttpContext.Current.Response.Redirect(url, false);
            HttpContext.Current.ApplicationInstance.CompleteRequest();
        }

        internal const string FileSentKey = "XafFileSent";

        /// <summary>Hands a file to the browser as the answer to the current request, in place of the page.</summary>
        public static void SendFile(string fileName, string contentType, byte[] content)
        {
            HttpResponse response = HttpContext.Current.Response;
            response.Clear();
            response.ContentType = contentType;
            response.AddHeader("Content-Disposition", "inline; filename=\"" + fileName + "\"");
            response.BinaryWrite(content);
            HttpContext.Current.Items[FileSentKey] = true;
        }

        public ShowViewStrategy ShowViewStrategy { get; } = new ShowViewStrategy();

        private const string MessageCookie = "XafMessage";

        /// <summary>
        /// Shows a message to the user on the next page the browser gets; it is kept in a cookie, so it
        /// also reaches the page after a redirect that ends the session.
        /// </summary>
        public static void ShowMessage(string text)
        {
            HttpContext context = HttpContext.Current;
            if (context == null) { Console.Error.WriteLine(text); return; }
            HttpCookie previous = MessageCookieOf(context);
            string all = previous != null && !string.IsNullOrEmpty(previous.Value) ? HttpUtility.UrlDecode(previous.Value) + "\n" + text : text;
            context.Response.Cookies.Set(new HttpCookie(MessageCookie, HttpUtility.UrlEncode(all)) { Path = "/" });
        }

        /// <summary>The message cookie this request's answer sets, else the one the browser sent.</summary>
        private static HttpCookie MessageCookieOf(HttpContext context)
        {
            return context.Response.Cookies.AllKeys.Contains(MessageCookie) ? context.Response.Cookies[MessageCookie] : context.Request.Cookies[MessageCookie];
        }

        /// <summary>The messages waiting for the current page, also those its own request raised; they are shown once.</summary>
        internal static string TakeMessages(HttpContext context)
        {
            HttpCookie cookie = MessageCookieOf(context);
            if (cookie == null || string.IsNullOrEmpty(cookie.Value)) return null;
            context.Response.Cookies.Set(new HttpCookie(MessageCookie, "") { Path = "/", Expires = DateTime.Now.AddDays(-1) });
            return HttpUtility.UrlDecode(cookie.Value);
        }

        /// <summary>The popup window a PopupWindowShowAction opened, shown above the main view until OK or Cancel.</summary>
        internal WebWindow PopupWindow { get; set; }
        internal PopupWindowShowAction PopupAction { get; set; }

        /// <summary>The message the next logon page shows (a refused or failed logon).</summary>
        public string LogonMessage { get; set; }

        public override void Setup()
        {
            if (IsSetup) return;
            base.Setup();
            ReadSiteNavigation();
        }

        /// <summary>
        /// The site's navigation: the navigation items of the site's model file (Model.xafml in the site
        /// folder, plainest form: NavigationItems/Items/Item with Id, Caption, ViewId, ObjectKey and nested
        /// Items) take the place of the items generated from the classes.
        /// </summary>
        private void ReadSiteNavigation()
        {
            string file = System.IO.Path.Combine(System.Web.Hosting.HostingEnvironment.ApplicationPhysicalPath ?? AppDomain.CurrentDomain.BaseDirectory, "Model.xafml");
            XElement items = System.IO.File.Exists(file) ? XDocument.Load(file).Root.Element("NavigationItems")?.Element("Items") : null;
            if (items == null) return;
            var root = (Model.IModelRootNavigationItems)Model.GetNode("NavigationItems");
            foreach (Model.IModelNavigationItem generated in root.Items.ToList()) generated.Remove();
            AddNavigationItems(root.Items, items);
        }

        private void AddNavigationItems(Model.IModelNavigationItems target, XElement items)
        {
            foreach (XElement e in items.Elements("Item"))
            {
                var item = target.AddNode<Model.IModelNavigationItem>((string)e.Attribute("Id"));
                string viewId = (string)e.Attribute("ViewId");
                if (viewId != null) item.View = Model.Views[viewId] ?? throw new InvalidOperationException("Model.xafml: no view " + viewId);
                item.Caption = (string)e.Attribute("Caption") ?? item.View?.Caption ?? item.Id;
                if (e.Attribute("ObjectKey") != null) item.ObjectKey = (string)e.Attribute("ObjectKey");
                if (e.Element("Items") != null) AddNavigationItems(item.Items, e.Element("Items"));
            }
        }

        /// <summary>The last logon's settings are the visitor's own: they are kept in cookies of the visitor's browser.</summary>
        protected override SettingsStorage CreateLogonParameterStoreCore() { return new SettingsStorageOnCookies(); }

        private class SettingsStorageOnCookies : SettingsStorage
        {
            private static string Name(string optionPath, string optionName) { return "XafLogon_" + optionPath + "_" + optionName; }
            public override void SaveOption(string optionPath, string optionName, string optionValue)
            {
                HttpContext.Current?.Response.Cookies.Set(new HttpCookie(Name(optionPath, optionName), HttpUtility.UrlEncode(optionValue ?? "")) { Path = "/", Expires = DateTime.Now.AddYears(1) });
            }
            public override string LoadOption(string optionPath, string optionName)
            {
                HttpCookie cookie = HttpContext.Current?.Request.Cookies[Name(optionPath, optionName)];
                return cookie == null ? null : HttpUtility.UrlDecode(cookie.Value);
            }
        }

        /// <summary>
        /// Sets the application up and, when there is no authentication to ask for, logs on at once;
        /// otherwise the logon page asks for the logon parameters.
        /// </summary>
        public virtual void Start()
        {
            Setup();
            if (Security?.Authentication == null && !IsLoggedOn && Logon(null)) CreateMainWindow();
        }

        /// <summary>The logon parameters the logon page fills, made from the authentication's type.</summary>
        public object GetLogonParameters()
        {
            var authentication = Security?.Authentication;
            if (authentication == null) return null;
            if (authentication.LogonParameters == null)
            {
                Type type = authentication.LogonParametersType ?? typeof(Security.AuthenticationStandardLogonParameters);
                authentication.LogonParameters = Activator.CreateInstance(type);
                ReadLastLogonParameters(authentication.LogonParameters);
            }
            return authentication.LogonParameters;
        }

        /// <summary>
        /// Logs on with the filled parameters. A logon that throws (a wrong password, or a refusal in
        /// the application's own OnLoggedOn) leaves the user logged off, with the reason shown on the
        /// logon page. A redirect from the application's code ends the request as it is.
        /// </summary>
        public bool LogonFromPage(object parameters)
        {
            LogonMessage = null;
            try
            {
                if (!Logon(parameters)) { LogonMessage = "Logon failed."; return false; }
            }
            catch (System.Threading.ThreadAbortException) { throw; }
            catch (Exception e)
            {
                if (IsLoggedOn) LogOff();
                LogonMessage = (e.InnerException ?? e).Message;
                return false;
            }
            if (!IsLoggedOn) return false;
            CreateMainWindow();
            return true;
        }

        protected virtual void CreateMainWindow()
        {
            if (MainWindow != null) return;
            MainWindow = CreateWebWindow(TemplateContext.ApplicationWindow, true);
        }

        /// <summary>
        /// A window with the modules' controllers, less the Windows ones (the stand-in keeps every
        /// platform in one assembly), the dialog controller (popups have their own OK/Cancel) and those a
        /// derived controller replaces, and the web system controllers.
        /// </summary>
        internal WebWindow CreateWebWindow(TemplateContext context, bool isMain)
        {
            var all = CreateControllers(typeof(Controller))
                .Where(c => !(c.GetType().Namespace ?? "").StartsWith("DevExpress.ExpressApp.Win") && !(c is DevExpress.ExpressApp.SystemModule.DialogController)).ToList();
            // A controller replaces the controller it derives from (the web module's controllers those of the module).
            var replaced = all.Select(c => c.GetType().BaseType).ToList();
            var controllers = all.Where(c => !replaced.Contains(c.GetType())).ToArray();
            var window = new WebWindow(this, context, isMain, controllers);
            WebSystemControllers.AddTo(window);
            return window;
        }

        public override void LogOff()
        {
            base.LogOff();
            MainWindow?.Dispose();
            MainWindow = null;
        }

        /// <summary>Makes this session's security the one the framework's static accessors read.</summary>
        internal void BeginRequest()
        {
            if (Security != null) DevExpress.ExpressApp.SecuritySystem.SetInstance(Security);
        }
    }

    /// <summary>The web system controllers every window holds, when the frame did not get them from the modules.</summary>
    internal static class WebSystemControllers
    {
        public static void AddTo(Frame frame)
        {
            foreach (Type t in new[] { typeof(SystemModule.ListViewController), typeof(SystemModule.WebNewObjectViewController) })
                if (frame.GetController(t) == null) frame.RegisterController((Controller)Activator.CreateInstance(t));
        }
    }

    /// <summary>
    /// The page the site's Default.aspx inherits: it hands the request to the session's application
    /// and renders the logon page or the main page.
    /// </summary>
    public class XafPage : Page
    {
        private WebApplication app;
        private string error, messages;

        /// <summary>
        /// Each request is handled here by reading the posted do argument and calling the frame's
        /// actions or object space directly. In the DevExpress framework, by contrast, the page is
        /// built from templates whose ASPx controls and action containers raise the actions through
        /// postbacks and callbacks.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            app = WebApplication.Instance;
            if (app == null) return;
            app.BeginRequest();
            try
            {
                if (!app.IsLoggedOn) HandleLogon();
                else HandleMain();
            }
            catch (System.Threading.ThreadAbortException) { throw; }
            catch (Exception ex) { error = (ex.InnerException ?? ex).Message; Console.Error.WriteLine("XafPage: " + ex); }
        }

        private string Arg(string name) { return Request.Form[name] ?? Request.QueryString[name]; }

        private void HandleLogon()
        {
            if (Request.HttpMethod != "POST" || Arg("do") != "logon") return;
            object parameters = app.GetLogonParameters();
            if (parameters != null)
                foreach (var p in EditableProperties(parameters.GetType()))
                    SetFromText(parameters, p, Request.Form["p_" + p.Name]);
            if (app.LogonFromPage(parameters)) WebApplication.Redirect(Request.Path);
        }

        private void HandleMain()
        {
            Window window = app.MainWindow;
            string act = Arg("do");
            if (act == "logoff")
            {
                app.LogOff();
                Session.Abandon();
                WebApplication.Redirect(Request.Path);
                return;
            }
            if (act == "nav")
            {
                var navigation = window.GetController<DevExpress.ExpressApp.SystemModule.ShowNavigationItemController>();
                ChoiceActionItem item = navigation == null ? null : FindItem(navigation.ShowNavigationItemAction.Items, Arg("item"));
                if (item != null) RunAction(navigation.ShowNavigationItemAction, item);
                return;
            }
            if (act == "open" && window.View is ListView lv)
            {
                object obj = FindByKey(lv, Arg("key"));
                if (obj != null) ShowView(app.CreateDetailView(lv.ObjectSpace, obj));
                return;
            }
            if (act == "new" && window.View is ObjectView ov)
            {
                IObjectSpace os = app.CreateObjectSpace();
                ShowView(app.CreateDetailView(os, os.CreateObject(ov.ObjectTypeInfo.Type)));
                return;
            }
            if (act == "save" && window.View is DetailView dv)
            {
                ApplyForm(dv);
                ValidateForSave(window, dv);
                dv.ObjectSpace.CommitChanges();
                return;
            }
            if (act == "delete" && window.View is DetailView del)
            {
                Type type = del.ObjectTypeInfo.Type;
                del.ObjectSpace.Delete(del.CurrentObject);
                del.ObjectSpace.CommitChanges();
                ShowList(type);
                return;
            }
            if ((act == "popupok" || act == "popupcancel") && app.PopupWindow != null)
            {
                WebWindow popup = app.PopupWindow;
                PopupWindowShowAction popupAction = app.PopupAction;
                if (act == "popupcancel") { popupAction.DoCancel(); ClosePopup(); return; }
                if (popup.View is DetailView pdv)
                {
                    ApplyForm(pdv);
                    // As a dialog's OK does: the popup's modified persistent object is saved before the action runs.
                    if (pdv.ObjectSpace != null && pdv.ObjectSpace.IsModified && pdv.ObjectTypeInfo != null && pdv.ObjectTypeInfo.IsPersistent) pdv.ObjectSpace.CommitChanges();
                }
                if (popup.View is ListView plv)
                    plv.SetSelection((Request.Form.GetValues("sel") ?? new string[0]).Select(k => FindByKey(plv, k)).Where(o => o != null).ToList());
                if (popupAction.DoExecute(popup)) ClosePopup();
                return;
            }
            if (act == "action")
            {
                if (window.View is ListView list)
                {
                    var keys = Request.Form.GetValues("sel") ?? new string[0];
                    list.SetSelection(keys.Select(k => FindByKey(list, k)).Where(o => o != null).ToList());
                }
                if (window.View is DetailView detail) ApplyForm(detail);
                // Of the actions with this id (a controller and the controller derived from it), the one the page offers.
                ActionBase action = window.Actions.FirstOrDefault(a => a.Id == Arg("id") && a.Active && a.Enabled && a.Fits(window.View));
                if (action != null && !action.SelectionFits(window.View)) error = "Select the object(s) this action works on first.";
                else if (action != null) RunAction(action);
            }
        }

        /// <summary>The objects being saved are checked against the Save rules first; broken rules stop the save with their messages.</summary>
        internal static void ValidateForSave(Frame window, View view)
        {
            var targets = new List<object>();
            if (view.ObjectSpace is DevExpress.ExpressApp.Xpo.XPObjectSpace xos) targets.AddRange(xos.Session.GetObjectsToSave().Cast<object>());
            if (view.CurrentObject != null && !targets.Contains(view.CurrentObject)) targets.Add(view.CurrentObject);
            var filter = window.GetController<DevExpress.ExpressApp.Validation.PersistenceValidationController>();
            if (filter != null) targets = targets.Where(filter.ShouldValidate).ToList();
            DevExpress.Persistent.Validation.Validator.RuleSet.ValidateAll(view.ObjectSpace, targets, DevExpress.Persistent.Validation.DefaultContexts.Save);
        }

        private static ChoiceActionItem FindItem(IEnumerable<ChoiceActionItem> items, string id)
        {
            foreach (ChoiceActionItem i in items)
            {
                if (!i.Active) continue;
                if (i.Id == id) return i;
                ChoiceActionItem found = FindItem(i.Items, id);
                if (found != null) return found;
            }
            return null;
        }

        private void RunAction(ActionBase action, ChoiceActionItem item = null)
        {
            ShowViewParameters svp = null;
            EventHandler<ActionBaseEventArgs> executed = (s, e) => svp = e.ShowViewParameters;
            action.Executed += executed;
            try
            {
                if (action is SimpleAction sa) sa.DoExecute();
                else if (action is PopupWindowShowAction pw)
                {
                    CustomizePopupWindowParamsEventArgs p = pw.GetPopupWindowParams();
                    if (p.View == null) return;
                    ClosePopup();
                    // In this stub the popup window is kept on the application and drawn above the
                    // main view on the same page. In the DevExpress framework a popup window is
                    // shown as a separate dialog inside a popup control of its own.
                    var popup = app.CreateWebWindow(TemplateContext.PopupWindow, false);
                    app.PopupWindow = popup;
                    app.PopupAction = pw;
                    CreateEditor(p.View);
                    popup.SetView(p.View);
                    p.View.SetControl(ViewControl());
                }
                else if (action is SingleChoiceAction sc) sc.DoExecute(item ?? sc.Items.FirstOrDefault(i => i.Id == Arg("item")) ?? sc.SelectedItem);
                else if (action is ParametrizedAction pa) pa.DoExecute(Arg("value"));
                else error = "This action is not offered on the web page.";
            }
            finally { action.Executed -= executed; }
            if (svp?.CreatedView != null) ShowView(svp.CreatedView);
        }

        private void ClosePopup()
        {
            app.PopupWindow?.Dispose();
            app.PopupWindow = null;
            app.PopupAction = null;
        }

        private void ShowList(Type type)
        {
            if (type == null) return;
            IObjectSpace os = app.CreateObjectSpace();
            ShowView(app.CreateListView(os, type, true));
        }

        private void ShowView(View view)
        {
            CreateEditor(view);
            app.MainWindow.SetView(view);
            view.SetControl(ViewControl());
        }

        /// <summary>The web control of a shown view: a panel in this page's control tree, so its page events reach the view's controllers.</summary>
        private System.Web.UI.Control ViewControl()
        {
            var panel = new System.Web.UI.WebControls.Panel();
            Controls.Add(panel);
            return panel;
        }

        /// <summary>A list view's web list editor: the scheduler's for event classes, the grid's for the others.</summary>
        private static void CreateEditor(View view)
        {
            if (view is ListView lv && lv.Editor == null)
            {
                bool isEvent = typeof(DevExpress.Persistent.Base.General.IEvent).IsAssignableFrom(lv.ObjectTypeInfo?.Type);
                lv.Editor = isEvent ? new DevExpress.ExpressApp.Scheduler.Web.ASPxSchedulerListEditor(lv.Model)
                                    : new Editors.ASPx.ASPxGridListEditor(lv.Model);
                lv.Editor.CreateControls();
            }
        }

        private static object FindByKey(ListView view, string key)
        {
            if (string.IsNullOrEmpty(key)) return null;
            foreach (object o in view.CollectionSource.List)
                if (Convert.ToString(view.ObjectSpace.GetKeyValue(o)) == key) return o;
            return null;
        }

        private void ApplyForm(DetailView view)
        {
            object obj = view.CurrentObject;
            foreach (var m in view.ObjectTypeInfo.Members.Where(IsShown))
            {
                if (m.IsReadOnly) continue;
                string text = Request.Form["f_" + m.Name];
                if (IsFile(m.MemberType))
                {
                    HttpPostedFile file = Request.Files["f_" + m.Name];
                    if (file == null || file.ContentLength == 0) continue;
                    var data = (DevExpress.Persistent.BaseImpl.FileData)view.ObjectSpace.CreateObject(m.MemberType);
                    data.LoadFromStream(System.IO.Path.GetFileName(file.FileName), file.InputStream);
                    m.SetValue(obj, data);
                    continue;
                }
                if (text == null && m.MemberType != typeof(bool)) continue;
                if (IsReference(m.MemberType))
                {
                    object refObj = string.IsNullOrEmpty(text) ? null
                        : view.ObjectSpace.GetObjects(m.MemberType, null).Cast<object>().FirstOrDefault(o => Convert.ToString(view.ObjectSpace.GetKeyValue(o)) == text);
                    m.SetValue(obj, refObj);
                }
                else SetFromText(obj, m, text);
            }
        }

        private static void SetFromText(object obj, System.Reflection.PropertyInfo p, string text)
        {
            object v = Parse(p.PropertyType, text);
            if (v != null || !p.PropertyType.IsValueType) p.SetValue(obj, v, null);
        }

        private static void SetFromText(object obj, DC.IMemberInfo m, string text)
        {
            object v = Parse(m.MemberType, text);
            if (v != null || !m.MemberType.IsValueType || Nullable.GetUnderlyingType(m.MemberType) != null) m.SetValue(obj, v);
        }

        private static object Parse(Type type, string text)
        {
            Type t = Nullable.GetUnderlyingType(type) ?? type;
            if (t == typeof(bool)) return text == "on" || text == "true";
            if (string.IsNullOrEmpty(text)) return t == typeof(string) ? text ?? "" : null;
            if (t.IsEnum) return Enum.Parse(t, text);
            if (t == typeof(Guid)) return new Guid(text);
            if (t == typeof(string)) return text;
            try { return Convert.ChangeType(text, t, System.Globalization.CultureInfo.CurrentCulture); }
            catch (FormatException) { return null; }
        }

        private static IEnumerable<System.Reflection.PropertyInfo> EditableProperties(Type type)
        {
            return type.GetProperties().Where(p => p.CanWrite && p.GetSetMethod() != null && p.GetIndexParameters().Length == 0)
                .OrderBy(p => p.DeclaringType == type ? 1 : 0);
        }

        /// <summary>A file member: its editor uploads a file.</summary>
        private static bool IsFile(Type t) { return typeof(DevExpress.Persistent.BaseImpl.FileData).IsAssignableFrom(t); }

        private static bool IsReference(Type t) { return typeof(global::DevExpress.Xpo.PersistentBase).IsAssignableFrom(t); }

        private static bool IsShown(DC.IMemberInfo m)
        {
            if (m.Name == "Oid" || m.Name == "Session" || m.Name == "This" || m.Name == "ClassInfo" || m.Name == "Loading" || m.Name == "IsLoading" || m.Name == "IsDeleted") return false;
            if (m.IsList) return false;
            Type t = Nullable.GetUnderlyingType(m.MemberType) ?? m.MemberType;
            return t.IsPrimitive || t.IsEnum || t == typeof(string) || t == typeof(decimal) || t == typeof(DateTime) || t == typeof(Guid) || IsReference(t);
        }

        // ----- rendering -----

        protected override void Render(HtmlTextWriter w)
        {
            if (Response.IsRequestBeingRedirected || Context.Items[WebApplication.FileSentKey] != null) return;
            // Taken after the request's action ran, so its messages show on this page.
            messages = WebApplication.TakeMessages(Context);
            w.Write("<!DOCTYPE html>\n<html><head><meta charset=\"utf-8\"/><title>");
            w.Write(H(app?.ApplicationName ?? "Application"));
            w.Write("</title></head><body>\n");
            if (messages != null) w.Write("<p class=\"message\" style=\"color:red\">" + H(messages).Replace("\n", "<br/>") + "</p>\n");
            if (app == null) w.Write("<p>The application of this session is not started (Global.asax Session_Start).</p>");
            else if (!app.IsLoggedOn) RenderLogon(w);
            else RenderMain(w);
            if (error != null) w.Write("<p class=\"error\" style=\"color:red\">" + H(error) + "</p>\n");
            w.Write("</body></html>\n");
        }

        private void RenderLogon(HtmlTextWriter w)
        {
            w.Write("<h1>Log On - " + H(app.ApplicationName) + "</h1>\n");
            if (app.LogonMessage != null) w.Write("<p class=\"message\" style=\"color:red\">" + H(app.LogonMessage) + "</p>\n");
            object parameters = app.GetLogonParameters();
            w.Write("<form method=\"post\" action=\"" + H(Request.Path) + "\"><input type=\"hidden\" name=\"do\" value=\"logon\"/>\n<table>\n");
            if (parameters != null)
                foreach (var p in EditableProperties(parameters.GetType()))
                {
                    string type = p.Name == "Password" ? "password" : "text";
                    string value = p.Name == "Password" ? "" : Convert.ToString(p.GetValue(parameters, null));
                    w.Write("<tr><td><label for=\"p_" + p.Name + "\">" + H(p.Name) + ":</label></td><td><input type=\"" + type + "\" id=\"p_" + p.Name + "\" name=\"p_" + p.Name + "\" value=\"" + H(value) + "\"/></td></tr>\n");
                }
            w.Write("</table>\n<input type=\"submit\" value=\"Log On\"/></form>\n");
        }

        private void RenderMain(HtmlTextWriter w)
        {
            Window window = app.MainWindow;
            w.Write("<div id=\"header\"><b>" + H(app.ApplicationName) + "</b> - " + H(DevExpress.ExpressApp.SecuritySystem.CurrentUserName) +
                    " <a href=\"" + H(Request.Path) + "?do=logoff\">Log Off</a></div>\n");
            foreach (string script in (window as WebWindow)?.TakeStartupScripts() ?? new string[0])
                w.Write("<script>" + script + "</script>\n");
            w.Write("<table><tr><td valign=\"top\" id=\"navigation\"><ul>\n");
            var navigation = window.GetController<DevExpress.ExpressApp.SystemModule.ShowNavigationItemController>();
            if (navigation != null) RenderNavigation(w, navigation.ShowNavigationItemAction.Items);
            w.Write("</ul></td><td valign=\"top\" id=\"view\">\n");
            WebWindow popup = app.PopupWindow;
            if (popup?.View != null)
            {
                w.Write("<div id=\"popup\" style=\"border:2px solid #444;padding:8px;margin:8px\"><h2>" + H(popup.View.Caption ?? popup.View.Id) + "</h2>\n");
                w.Write("<form method=\"post\" enctype=\"multipart/form-data\" action=\"" + H(Request.Path) + "\">\n");
                if (popup.View is ListView plv) RenderList(w, plv);
                else if (popup.View is DetailView pdv) RenderDetail(w, pdv);
                w.Write("<button type=\"submit\" name=\"do\" value=\"popupok\">" + H(app.PopupAction?.AcceptButtonCaption ?? "OK") + "</button>\n");
                w.Write("<button type=\"submit\" name=\"do\" value=\"popupcancel\">" + H(app.PopupAction?.CancelButtonCaption ?? "Cancel") + "</button>\n");
                w.Write("</form></div>\n");
            }
            View view = window?.View;
            if (view != null)
            {
                w.Write("<h2>" + H(view.Caption ?? view.Id) + "</h2>\n");
                w.Write("<form method=\"post\" enctype=\"multipart/form-data\" action=\"" + H(Request.Path) + "\">\n");
                if (view is ListView lv) RenderList(w, lv);
                else if (view is DetailView dv) RenderDetail(w, dv);
                RenderActions(w, window, view);
                w.Write("</form>\n");
            }
            w.Write("</td></tr></table>\n");
        }

        /// <summary>The navigation: the active items of the navigation action, groups with their items nested.</summary>
        private void RenderNavigation(HtmlTextWriter w, IEnumerable<ChoiceActionItem> items)
        {
            foreach (ChoiceActionItem i in items.Where(i => i.Active))
            {
                if (i.Items.Count > 0) { w.Write("<li>" + H(i.Caption) + "<ul>\n"); RenderNavigation(w, i.Items); w.Write("</ul></li>\n"); }
                else w.Write("<li><a href=\"" + H(Request.Path) + "?do=nav&amp;item=" + HttpUtility.UrlEncode(i.Id) + "\">" + H(i.Caption) + "</a></li>\n");
            }
        }

        /// <summary>
        /// Apart from the scheduler's output, this stub writes the rows as a plain table with one
        /// column per shown member and never draws the list editor's control. In the DevExpress
        /// framework the list editor's control, an ASPxGridView for the grid editor, renders the
        /// list.
        /// </summary>
        private void RenderList(HtmlTextWriter w, ListView view)
        {
            if (view.Editor is DevExpress.ExpressApp.Scheduler.Web.ASPxSchedulerListEditor scheduler) scheduler.Render(w, view.CollectionSource.List, view.ObjectSpace);
            var members = view.ObjectTypeInfo.Members.Where(IsShown).ToList();
            w.Write("<table border=\"1\" class=\"list\"><tr><th></th>");
            foreach (var m in members) w.Write("<th>" + H(m.Name) + "</th>");
            w.Write("</tr>\n");
            foreach (object o in view.CollectionSource.List)
            {
                string key = Convert.ToString(view.ObjectSpace.GetKeyValue(o));
                bool selected = view.SelectedObjects.Contains(o);
                w.Write("<tr><td><input type=\"checkbox\" name=\"sel\" value=\"" + H(key) + "\"" + (selected ? " checked" : "") + "/> <a href=\"" + H(Request.Path) + "?do=open&amp;key=" + HttpUtility.UrlEncode(key) + "\">Open</a></td>");
                foreach (var m in members) w.Write("<td>" + H(Text(m.GetValue(o))) + "</td>");
                w.Write("</tr>\n");
            }
            w.Write("</table>\n");
        }

        /// <summary>
        /// In this stub every shown member gets a plain HTML input chosen only by its type, in
        /// declaration order. In the DevExpress framework a detail view's layout comes from the
        /// application model, and each member is drawn by its property editor.
        /// </summary>
        private void RenderDetail(HtmlTextWriter w, DetailView view)
        {
            object obj = view.CurrentObject;
            w.Write("<table class=\"detail\">\n");
            foreach (var m in view.ObjectTypeInfo.Members.Where(IsShown))
            {
                object v = m.GetValue(obj);
                string name = "f_" + m.Name;
                string dis = m.IsReadOnly ? " disabled" : "";
                w.Write("<tr><td><label for=\"" + name + "\">" + H(m.Name) + ":</label></td><td>");
                Type t = Nullable.GetUnderlyingType(m.MemberType) ?? m.MemberType;
                if (t == typeof(bool))
                    w.Write("<input type=\"checkbox\" id=\"" + name + "\" name=\"" + name + "\"" + (true.Equals(v) ? " checked" : "") + dis + "/>");
                else if (t.IsEnum)
                {
                    w.Write("<select id=\"" + name + "\" name=\"" + name + "\"" + dis + ">");
                    foreach (string n in Enum.GetNames(t)) w.Write("<option" + (Convert.ToString(v) == n ? " selected" : "") + ">" + H(n) + "</option>");
                    w.Write("</select>");
                }
                else if (IsFile(t))
                    w.Write(H(Text(v)) + " <input type=\"file\" id=\"" + name + "\" name=\"" + name + "\"" + dis + "/>");
                else if (IsReference(t))
                {
                    w.Write("<select id=\"" + name + "\" name=\"" + name + "\"" + dis + "><option value=\"\"></option>");
                    foreach (object o in view.ObjectSpace.GetObjects(t, null))
                    {
                        string key = Convert.ToString(view.ObjectSpace.GetKeyValue(o));
                        w.Write("<option value=\"" + H(key) + "\"" + (ReferenceEquals(o, v) ? " selected" : "") + ">" + H(Text(o)) + "</option>");
                    }
                    w.Write("</select>");
                }
                else
                    w.Write("<input type=\"" + (m.Name == "Password" ? "password" : "text") + "\" id=\"" + name + "\" name=\"" + name + "\" value=\"" + H(Text(v)) + "\"" + dis + "/>");
                w.Write("</td></tr>\n");
            }
            w.Write("</table>\n");
            // The object's collections, each as a table of its objects.
            foreach (var list in view.ObjectTypeInfo.Members.Where(m => m.IsList && m.ListElementType != null && IsReference(m.ListElementType)))
            {
                var rows = ((list.GetValue(obj) as IEnumerable) ?? new object[0]).Cast<object>().ToList();
                if (rows.Count == 0) continue;
                var members = XafTypesInfo.Instance.FindTypeInfo(list.ListElementType).Members.Where(IsShown).ToList();
                w.Write("<h3>" + H(list.Name) + "</h3><table border=\"1\" class=\"nested\" id=\"list_" + H(list.Name) + "\"><tr>");
                foreach (var m in members) w.Write("<th>" + H(m.Name) + "</th>");
                w.Write("</tr>\n");
                foreach (object o in rows)
                {
                    w.Write("<tr>");
                    foreach (var m in members) w.Write("<td>" + H(Text(m.GetValue(o))) + "</td>");
                    w.Write("</tr>\n");
                }
                w.Write("</table>\n");
            }
        }

        private void RenderActions(HtmlTextWriter w, Window window, View view)
        {
            w.Write("<div class=\"actions\">\n");
            var actions = window.Actions.Where(a => a.Active && a.Enabled && a.Fits(view)).ToList();
            // The page's own New, Save and Delete stand in where no controller of the frame offers them.
            if (view is ListView && !actions.Any(a => a.Id == "New")) w.Write("<button type=\"submit\" name=\"do\" value=\"new\">New</button>\n");
            if (view is DetailView && !actions.Any(a => a.Id == "Save")) w.Write("<button type=\"submit\" name=\"do\" value=\"save\">Save</button>\n");
            if (view is DetailView && !actions.Any(a => a.Id == "Delete")) w.Write("<button type=\"submit\" name=\"do\" value=\"delete\">Delete</button>\n");
            w.Write("<input type=\"hidden\" name=\"id\" value=\"\"/>\n");
            foreach (ActionBase a in actions)
            {
                // In this stub only these four action kinds get a button, and each one is a plain
                // submit button. In the DevExpress framework each kind of action is drawn by an
                // action container with a control suited to that kind, such as a drop-down for a
                // single-choice action's items.
                if (!(a is SimpleAction || a is SingleChoiceAction || a is ParametrizedAction || a is PopupWindowShowAction)) continue;
                w.Write("<button type=\"submit\" name=\"do\" value=\"action\" onclick=\"this.form.id.value='" + H(a.Id) + "'\">" + H(a.Caption ?? a.Id) + "</button>\n");
            }
            w.Write("</div>\n");
        }

        private static string Text(object v)
        {
            if (v == null) return "";
            if (v is global::DevExpress.Xpo.PersistentBase)
                foreach (string name in new[] { "ShortName", "FullName", "Name", "UserName" })
                {
                    object n = v.GetType().GetProperty(name)?.GetValue(v, null);
                    if (!string.IsNullOrEmpty(n as string)) return (string)n;
                }
            return v.ToString();
        }

        private static string H(string s) { return HttpUtility.HtmlEncode(s ?? ""); }
    }
}

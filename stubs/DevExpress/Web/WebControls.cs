// Stand-in for the vendor's web controls and the web editors and controllers of its application
// framework (DevExpress.Web, DevExpress.Web.ASPxHtmlEditor, DevExpress.Web.ASPxScheduler,
// DevExpress.DashboardWeb, DevExpress.ExpressApp.Web.Editors/.SystemModule, and the web parts of the
// scheduler, HTML editor and reports modules). Controls are System.Web.UI controls rendering plain HTML;
// they hold the settings the project's controllers give them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Web.UI;
using System.Web.UI.WebControls;
using DevExpress.ExpressApp;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.Model;

namespace DevExpress.Web
{
    public enum GridViewGroupFooterMode { Hidden, VisibleIfExpanded, VisibleAlways }

    public class ASPxGridViewSettings
    {
        public GridViewGroupFooterMode ShowGroupFooter { get; set; }
    }

    /// <summary>A summary of one column, shown in the group footers.</summary>
    public class ASPxSummaryItem
    {
        public ASPxSummaryItem() { }
        public ASPxSummaryItem(string fieldName, DevExpress.Data.SummaryItemType summaryType) { FieldName = fieldName; SummaryType = summaryType; }
        public string FieldName { get; set; }
        public DevExpress.Data.SummaryItemType SummaryType { get; set; }
        public string ShowInGroupFooterColumn { get; set; }
        public string DisplayFormat { get; set; }
    }

    public class ASPxSummaryItemCollection : List<ASPxSummaryItem> { }

    /// <summary>A grid: a table of its data source's objects.</summary>
    public class ASPxGridView : WebControl
    {
        public ASPxGridView() : base(HtmlTextWriterTag.Table) { }
        public ASPxGridViewSettings Settings { get; } = new ASPxGridViewSettings();
        public ASPxSummaryItemCollection GroupSummary { get; } = new ASPxSummaryItemCollection();
        public object DataSource { get; set; }
    }

    /// <summary>An image by its address.</summary>
    public class ImageProperties
    {
        public ImageProperties() { }
        public ImageProperties(string url) { Url = url; }
        public string Url { get; set; }
    }
}

namespace DevExpress.Web.ASPxHtmlEditor
{
    /// <summary>An HTML editor: a text area holding the HTML.</summary>
    public class ASPxHtmlEditor : WebControl
    {
        public ASPxHtmlEditor() : base(HtmlTextWriterTag.Textarea) { }
        public string Html { get; set; }
        protected override void RenderContents(HtmlTextWriter writer) { writer.WriteEncodedText(Html ?? ""); }
    }
}

namespace DevExpress.Web.ASPxScheduler
{
    using DevExpress.Web.ASPxScheduler.Drawing;

    /// <summary>The day view: the hours it shows.</summary>
    public class DayView
    {
        public DevExpress.XtraScheduler.TimeOfDayInterval VisibleTime { get; set; }
    }

    public class WorkWeekView : DayView { }

    public class ASPxSchedulerViewRepository
    {
        public DayView DayView { get; } = new DayView();
        public WorkWeekView WorkWeekView { get; } = new WorkWeekView();
    }

    public delegate void AppointmentImagesEventHandler(object sender, AppointmentImagesEventArgs e);

    /// <summary>The scheduler control: its views, the active one, and the images its appointments show.</summary>
    public class ASPxScheduler : WebControl
    {
        public ASPxScheduler() : base(HtmlTextWriterTag.Div) { }
        public ASPxSchedulerViewRepository Views { get; } = new ASPxSchedulerViewRepository();
        public DevExpress.XtraScheduler.SchedulerViewType ActiveViewType { get; set; }
        public event AppointmentImagesEventHandler InitAppointmentImages;

        /// <summary>The images of one appointment, as the InitAppointmentImages handlers give them.</summary>
        public AppointmentImageInfoCollection GetAppointmentImages(DevExpress.XtraScheduler.Appointment appointment)
        {
            var args = new AppointmentImagesEventArgs(appointment);
            InitAppointmentImages?.Invoke(this, args);
            return args.ImageInfoList;
        }
    }
}

namespace DevExpress.Web.ASPxScheduler.Drawing
{
    public class AppointmentImageInfo
    {
        public DevExpress.Web.ImageProperties ImageProperties { get; set; }
    }

    public class AppointmentImageInfoCollection : List<AppointmentImageInfo> { }

    public class AppointmentImagesEventArgs : EventArgs
    {
        public AppointmentImagesEventArgs(DevExpress.XtraScheduler.Appointment appointment) { Appointment = appointment; }
        public DevExpress.XtraScheduler.Appointment Appointment { get; }
        public AppointmentImageInfoCollection ImageInfoList { get; } = new AppointmentImageInfoCollection();
    }
}

namespace DevExpress.DashboardWeb
{
    /// <summary>The dashboard viewer: the dashboard file it shows and the data connection it asks for.</summary>
    public class ASPxDashboardViewer : WebControl
    {
        public ASPxDashboardViewer() : base(HtmlTextWriterTag.Div) { }
        public string DashboardXmlFile { get; set; }
        public event EventHandler<DevExpress.DataAccess.Sql.ConfigureDataConnectionEventArgs> ConfigureDataConnection;

        /// <summary>Asks the handlers for the connection of a data source of the dashboard.</summary>
        public DevExpress.DataAccess.Sql.ConfigureDataConnectionEventArgs OnConfigureDataConnection(string connectionName)
        {
            var args = new DevExpress.DataAccess.Sql.ConfigureDataConnectionEventArgs(connectionName, null);
            ConfigureDataConnection?.Invoke(this, args);
            return args;
        }

        /// <summary>The dashboard file's name and title, each data source with the connection the handlers give it, and each item as a table of its rows (or the error reading them).</summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            writer.WriteEncodedText(System.IO.Path.GetFileName(DashboardXmlFile ?? ""));
            if (string.IsNullOrEmpty(DashboardXmlFile) || !System.IO.File.Exists(DashboardXmlFile)) return;
            var dashboard = new DevExpress.DashboardCommon.Dashboard();
            dashboard.LoadFromXml(DashboardXmlFile);
            writer.Write("<h2 class=\"dashboard-title\">");
            writer.WriteEncodedText(dashboard.Title);
            writer.Write("</h2><ul>");
            foreach (var ds in dashboard.DataSources)
            {
                ds.ConnectionParameters = OnConfigureDataConnection(ds.ComponentName ?? ds.Name).ConnectionParameters;
                var p = ds.ConnectionParameters as DevExpress.DataAccess.ConnectionParameters.ServerDataConnectionParametersBase;
                writer.Write("<li>");
                writer.WriteEncodedText(ds.Name + ": " + (p == null ? "" : p.GetType().Name + " " + p.ServerName + "/" + p.DatabaseName));
                writer.Write("</li>");
            }
            writer.Write("</ul>");
            foreach (var item in dashboard.Items)
            {
                writer.Write("<h3>");
                writer.WriteEncodedText((string)item.Attribute("Name") ?? item.Name.LocalName);
                writer.Write("</h3>");
                List<string> columns; System.Data.DataTable table;
                try { (columns, table) = dashboard.ItemData(item); }
                catch (Exception ex) { writer.Write("<p class=\"error\" style=\"color:red\">"); writer.WriteEncodedText(ex.Message); writer.Write("</p>"); continue; }
                writer.Write("<table border=\"1\"><tr>");
                foreach (var c in columns) { writer.Write("<th>"); writer.WriteEncodedText(c); writer.Write("</th>"); }
                writer.Write("</tr>");
                foreach (System.Data.DataRow row in table.Rows)
                {
                    writer.Write("<tr>");
                    foreach (var c in columns) { writer.Write("<td>"); writer.WriteEncodedText(Convert.ToString(row[c])); writer.Write("</td>"); }
                    writer.Write("</tr>");
                }
                writer.Write("</table>");
            }
        }
    }
}

namespace DevExpress.ExpressApp.Web.Editors
{
    /// <summary>The data source a web list editor binds to: the collection it shows.</summary>
    public class WebDataSource
    {
        public WebDataSource(object collection) { Collection = collection; }
        public object Collection { get; }
    }

    /// <summary>A property editor of a web detail view: one control in view mode, another in edit mode.</summary>
    public abstract class WebPropertyEditor : DevExpress.ExpressApp.Editors.PropertyEditor
    {
        protected WebPropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { }

        protected abstract WebControl CreateViewModeControlCore();
        protected abstract WebControl CreateEditModeControlCore();
        protected abstract object GetControlValueCore();
        protected abstract void ReadEditModeValueCore();

        protected override object CreateControlCore()
        {
            return ViewEditMode == DevExpress.ExpressApp.Editors.ViewEditMode.Edit ? CreateEditModeControlCore() : CreateViewModeControlCore();
        }
    }
}

namespace DevExpress.ExpressApp.Web.Editors.ASPx
{
    public class CustomCreateCellControlEventArgs : EventArgs
    {
        public CustomCreateCellControlEventArgs(object obj, string propertyName) { Object = obj; PropertyName = propertyName; }
        public object Object { get; }
        public string PropertyName { get; }
        public Control CellControl { get; set; }
    }

    /// <summary>The web grid list editor: its grid, and the hook for a cell's own control.</summary>
    public class ASPxGridListEditor : DevExpress.ExpressApp.Editors.ListEditor
    {
        public ASPxGridListEditor(IModelListView model) : base(model) { }
        public DevExpress.Web.ASPxGridView Grid { get; private set; }
        public event EventHandler<CustomCreateCellControlEventArgs> CustomCreateCellControl;

        protected override object CreateControlsCore() { return Grid = new DevExpress.Web.ASPxGridView(); }

        /// <summary>The control a handler gives for a cell, or null for the plain text.</summary>
        public Control CreateCellControl(object obj, string propertyName)
        {
            var args = new CustomCreateCellControlEventArgs(obj, propertyName);
            CustomCreateCellControl?.Invoke(this, args);
            return args.CellControl;
        }
    }
}

namespace DevExpress.ExpressApp.Web.SystemModule
{
    /// <summary>The list view's Edit action: opens the selected object's detail view for editing.</summary>
    public partial class ListViewController : ViewController<ListView>
    {
        public ListViewController()
        {
            TargetViewType = ViewType.ListView;
            EditAction = new SimpleAction(this, "Edit", "RecordEdit") { Caption = "Edit", SelectionDependencyType = SelectionDependencyType.RequireSingleObject };
            EditAction.Execute += (s, e) =>
            {
                if (View?.CurrentObject == null) return;
                IObjectSpace os = Application.CreateObjectSpace();
                e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, os.GetObject(View.CurrentObject));
            };
        }
        public SimpleAction EditAction { get; }
    }

    /// <summary>Save on the web: the objects being saved are checked against the Save rules first, as on Windows.</summary>
    public partial class WebModificationsController : DevExpress.ExpressApp.SystemModule.ModificationsController
    {
        protected override bool Save()
        {
            XafPage.ValidateForSave(Frame, View);
            return base.Save();
        }
    }

    /// <summary>The web New controller; its quick-create action makes a new object of the list's type in its own object space.</summary>
    public partial class WebNewObjectViewController : DevExpress.ExpressApp.SystemModule.NewObjectViewController
    {
        public WebNewObjectViewController()
        {
            QuickCreateAction = new SimpleAction(this, "QuickCreateAction", "ObjectsCreation") { Caption = "Quick Create" };
            QuickCreateAction.Execute += (s, e) =>
            {
                if (!(View is ObjectView ov) || ov.ObjectTypeInfo == null) return;
                IObjectSpace os = Application.CreateObjectSpace();
                e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, os.CreateObject(ov.ObjectTypeInfo.Type));
            };
        }
        public SimpleAction QuickCreateAction { get; }
    }
}

namespace DevExpress.ExpressApp.Scheduler.Web
{
    public class ResourceDataSourceCreatedEventArgs : EventArgs
    {
        public ResourceDataSourceCreatedEventArgs(object dataSource) { DataSource = dataSource; }
        public object DataSource { get; }
    }

    /// <summary>The scheduler list editor: its scheduler control and the hook on the resources' data source.</summary>
    public class ASPxSchedulerListEditor : DevExpress.ExpressApp.Editors.ListEditor
    {
        public ASPxSchedulerListEditor(IModelListView model) : base(model) { }
        public DevExpress.Web.ASPxScheduler.ASPxScheduler SchedulerControl { get; private set; }
        public event EventHandler<ResourceDataSourceCreatedEventArgs> ResourceDataSourceCreated;

        protected override object CreateControlsCore() { return SchedulerControl = new DevExpress.Web.ASPxScheduler.ASPxScheduler(); }

        /// <summary>Hands the resources' collection to the handlers, which may filter it.</summary>
        public void OnResourceDataSourceCreated(object collection)
        {
            ResourceDataSourceCreated?.Invoke(this, new ResourceDataSourceCreatedEventArgs(new DevExpress.ExpressApp.Web.Editors.WebDataSource(collection)));
        }

        /// <summary>
        /// The scheduler as the page shows it: the visible hours of the day view, the resources (the
        /// events' Resources collection's class; the handlers may filter them) and each event as an
        /// appointment with the images the handlers give it.
        /// </summary>
        public void Render(HtmlTextWriter writer, IEnumerable events, IObjectSpace objectSpace)
        {
            if (SchedulerControl == null) CreateControls();
            writer.Write("<div class=\"scheduler\">");
            foreach (var view in new DevExpress.Web.ASPxScheduler.DayView[] { SchedulerControl.Views.DayView, SchedulerControl.Views.WorkWeekView })
                if (view.VisibleTime != null) writer.Write("<p>" + view.GetType().Name + " visible time: " + view.VisibleTime.Start + " - " + view.VisibleTime.End + "</p>");
            Type resourceType = Model?.ModelClass?.TypeInfo?.FindMember("Resources")?.ListElementType;
            if (resourceType != null)
            {
                var resources = objectSpace.CreateCollection(resourceType);
                OnResourceDataSourceCreated(resources);
                writer.Write("<p class=\"resources\">Resources: " + System.Web.HttpUtility.HtmlEncode(string.Join(", ", resources.Cast<object>().Select(r => r is DevExpress.Persistent.Base.General.IResource res && !string.IsNullOrEmpty(res.Caption) ? res.Caption : Convert.ToString(objectSpace.GetKeyValue(r))))) + "</p>");
            }
            foreach (var e in events.OfType<DevExpress.Persistent.Base.General.IEvent>())
            {
                var appointment = new DevExpress.XtraScheduler.Appointment { Id = objectSpace.GetKeyValue(e), Subject = e.Subject, Start = e.StartOn, End = e.EndOn, Tag = e };
                writer.Write("<p class=\"appointment\">" + System.Web.HttpUtility.HtmlEncode(appointment.Start + " - " + appointment.End + " " + appointment.Subject));
                foreach (var image in SchedulerControl.GetAppointmentImages(appointment)) writer.Write(" <img src=\"" + System.Web.HttpUtility.HtmlAttributeEncode(image.ImageProperties?.Url) + "\"/>");
                writer.Write("</p>");
            }
            writer.Write("</div>\n");
        }
    }

    /// <summary>The scheduler's series actions on the web; they are offered on list views shown by the scheduler.</summary>
    public class SchedulerActionsController : ViewController<ListView>
    {
        public SchedulerActionsController()
        {
            TargetViewType = ViewType.ListView;
            EditSeriesAction = new SimpleAction(this, "EditSeries", "RecordEdit") { Caption = "Edit Series" };
            OpenSeriesAction = new SimpleAction(this, "OpenSeries", "RecordEdit") { Caption = "Open Series" };
            RestoreOccurrenceAction = new SimpleAction(this, "RestoreOccurrence", "RecordEdit") { Caption = "Restore Occurrence" };
        }

        protected override void OnActivated()
        {
            base.OnActivated();
            bool scheduler = View?.Editor is ASPxSchedulerListEditor;
            foreach (ActionBase a in Actions) a.Active.SetItemValue("SchedulerEditor", scheduler);
        }
        public SimpleAction EditSeriesAction { get; }
        public SimpleAction OpenSeriesAction { get; }
        public SimpleAction RestoreOccurrenceAction { get; }
    }
}

namespace DevExpress.ExpressApp.HtmlPropertyEditor.Web
{
    /// <summary>The HTML property editor: a one-cell table holding the HTML editor.</summary>
    public class ASPxHtmlPropertyEditor : DevExpress.ExpressApp.Web.Editors.WebPropertyEditor
    {
        private DevExpress.Web.ASPxHtmlEditor.ASPxHtmlEditor editor;
        public ASPxHtmlPropertyEditor(Type objectType, IModelMemberViewItem model) : base(objectType, model) { }

        protected override WebControl CreateViewModeControlCore() { return new Label(); }
        protected override WebControl CreateEditModeControlCore()
        {
            var table = new Table();
            var row = new TableRow();
            row.Cells.Add(new TableCell());
            var cell = new TableCell();
            cell.Controls.Add(editor = new DevExpress.Web.ASPxHtmlEditor.ASPxHtmlEditor());
            row.Cells.Add(cell);
            table.Rows.Add(row);
            return table;
        }
        protected override object GetControlValueCore() { return editor?.Html; }
        protected override void ReadEditModeValueCore() { if (editor != null) editor.Html = Convert.ToString(PropertyValue); }
    }
}

namespace DevExpress.ExpressApp.Reports.Web
{
    /// <summary>The web report service: the report, printed as PDF, is handed to the browser as the answer to the request.</summary>
    public class WebReportServiceController : DevExpress.ExpressApp.Reports.ReportServiceController
    {
        protected override void ShowPreviewCore(object reportData, DevExpress.Data.Filtering.CriteriaOperator criteria)
        {
            if (!(LoadReport(reportData, criteria) is DevExpress.XtraReports.UI.XtraReport report)) return;
            using (var pdf = new System.IO.MemoryStream())
            {
                report.ExportToPdf(pdf);
                DevExpress.ExpressApp.Web.WebApplication.SendFile((report.DisplayName ?? report.Name ?? "Report") + ".pdf", "application/pdf", pdf.ToArray());
            }
        }
    }
}

namespace DevExpress.ExpressApp.ReportsV2.Web { public class ReportsAspNetModuleV2 : ModuleBase { } }

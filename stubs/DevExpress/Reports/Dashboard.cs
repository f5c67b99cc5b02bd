// Stand-in for the dashboard components (DevExpress.DashboardCommon, DevExpress.DashboardWin) and the
// data-connection parameters they raise (DevExpress.DataAccess): a dashboard is kept as its XML
// layout; the designer and viewer hold one, let the callers supply the SQL connection and show each
// item of the layout as a grid of the rows its data source's custom SQL query reads (MySQL).
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

namespace DevExpress.DashboardCommon
{
    /// <summary>A dashboard: a title, its data sources and the rest of its XML layout.</summary>
    public class Dashboard : IDisposable
    {
        XElement layout = new XElement("Dashboard");
        public string Title { get => (string)layout.Element("Title")?.Attribute("Text") ?? ""; set { var t = layout.Element("Title"); if (t == null) layout.Add(t = new XElement("Title")); t.SetAttributeValue("Text", value); } }
        public List<DashboardSqlDataSource> DataSources { get; } = new List<DashboardSqlDataSource>();
        public void LoadFromXml(string fileName) { using (var f = File.OpenRead(fileName)) LoadFromXml(f); }
        public void LoadFromXml(Stream stream)
        {
            layout = XDocument.Load(stream).Root;
            DataSources.Clear();
            foreach (var ds in layout.Element("DataSources")?.Elements() ?? new XElement[0])
                DataSources.Add(new DashboardSqlDataSource((string)ds.Attribute("Name") ?? (string)ds.Element("Name") ?? (string)ds.Attribute("ComponentName") ?? "") { ComponentName = (string)ds.Attribute("ComponentName"), Sql = (string)ds.Element("Query")?.Element("Sql") });
        }
        /// <summary>The layout's items (grids, charts...): each names its data source and the columns (DataItems) it shows.</summary>
        internal IEnumerable<XElement> Items => layout.Element("Items")?.Elements() ?? Enumerable.Empty<XElement>();
        /// <summary>An item's columns (its DataItems', else all of them) and its data source's rows, read by the custom SQL query.</summary>
        internal (List<string> Columns, DataTable Rows) ItemData(XElement item)
        {
            var source = DataSources.FirstOrDefault(d => d.ComponentName == (string)item.Attribute("DataSource"));
            var table = source?.Fill() ?? new DataTable();
            var columns = item.Element("DataItems")?.Elements().Select(d => (string)d.Attribute("DataMember")).Where(table.Columns.Contains).ToList();
            if (columns == null || columns.Count == 0) columns = table.Columns.Cast<DataColumn>().Select(c => c.ColumnName).ToList();
            return (columns, table);
        }
        public void SaveToXml(string fileName) { using (var f = File.Create(fileName)) SaveToXml(f); }
        public void SaveToXml(Stream stream) => new XDocument(layout).Save(stream);
        public void Dispose() { }
    }
    public interface IDashboardDataSource { string Name { get; set; } string ComponentName { get; set; } }
    public class DashboardSqlDataSource : IDashboardDataSource
    {
        public DashboardSqlDataSource() { }
        public DashboardSqlDataSource(string name) { Name = name; }
        public string Name { get; set; }
        public string ComponentName { get; set; }
        public DevExpress.DataAccess.ConnectionParameters.DataConnectionParametersBase ConnectionParameters { get; set; }
        internal string Sql { get; set; }

        /// <summary>The rows of the custom SQL query, read through the connection the callers gave.</summary>
        internal DataTable Fill()
        {
            if (!(ConnectionParameters is DevExpress.DataAccess.ConnectionParameters.MySqlConnectionParameters p))
                throw new InvalidOperationException("Data source " + Name + ": no MySQL connection");
            var cs = new MySqlConnector.MySqlConnectionStringBuilder { Server = p.ServerName, Database = p.DatabaseName, UserID = p.UserName, Password = p.Password ?? "" };
            var table = new DataTable(Name);
            using (var a = new MySqlConnector.MySqlDataAdapter(Sql, cs.ConnectionString)) a.Fill(table);
            return table;
        }
    }
}

namespace DevExpress.DashboardWin
{
    using DevExpress.DashboardCommon;

    /// <summary>Shows a dashboard; loads it from its XML file.</summary>
    public partial class DashboardViewer : UserControl
    {
        Dashboard dashboard;
        public Dashboard Dashboard { get => dashboard; set { dashboard = value; OnDashboardChanged(); } }
        public void LoadDashboard(Stream stream) { var d = new Dashboard(); d.LoadFromXml(stream); Dashboard = d; }
        public event EventHandler<DevExpress.DataAccess.Sql.ConfigureDataConnectionEventArgs> ConfigureDataConnection;
        /// <summary>Asks the handlers for the connection of each SQL data source.</summary>
        protected void OnDashboardChanged()
        {
            if (dashboard == null) return;
            foreach (var ds in dashboard.DataSources)
            {
                var e = new DevExpress.DataAccess.Sql.ConfigureDataConnectionEventArgs(ds.ComponentName ?? ds.Name, ds.ConnectionParameters);
                ConfigureDataConnection?.Invoke(this, e);
                ds.ConnectionParameters = e.ConnectionParameters;
            }
            ShowItems();
        }

        FlowLayoutPanel items;
        /// <summary>Each item of the layout: its name over a grid of its data source's rows (its DataItems' columns), or the error reading them.</summary>
        void ShowItems()
        {
            if (items == null) Controls.Add(items = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true, FlowDirection = FlowDirection.TopDown, WrapContents = false });
            items.Controls.Clear();
            items.Controls.Add(new Label { Text = dashboard.Title, AutoSize = true, Font = new System.Drawing.Font(Font.FontFamily, 12f) });
            foreach (var item in dashboard.Items)
            {
                items.Controls.Add(new Label { Text = (string)item.Attribute("Name") ?? item.Name.LocalName, AutoSize = true });
                List<string> columns; DataTable table;
                try { (columns, table) = dashboard.ItemData(item); }
                catch (Exception ex) { items.Controls.Add(new Label { Text = ex.Message, AutoSize = true, ForeColor = System.Drawing.Color.Red }); continue; }
                var grid = new DataGridView { ReadOnly = true, AllowUserToAddRows = false, RowHeadersVisible = false, Width = 600, Height = 60 + 22 * Math.Min(table.Rows.Count, 15) };
                foreach (var c in columns) grid.Columns.Add(c, c);
                foreach (DataRow row in table.Rows) grid.Rows.Add(columns.Select(c => row[c]).ToArray());
                items.Controls.Add(grid);
            }
        }
    }

    /// <summary>Edits a dashboard; here it holds the dashboard and its data sources.</summary>
    public class DashboardDesigner : DashboardViewer
    {
        public DashboardDesigner() { Dashboard = new Dashboard(); }
        public bool AllowEditComponentName { get; set; }
        public bool ConfirmSaveOnClose { get; set; } = true;
        public object MenuManager { get; set; }
        public DashboardPopupMenu PopupMenu { get; set; }
        public IDashboardDataSource SelectedDataSource => Dashboard?.DataSources.Count > 0 ? Dashboard.DataSources[0] : null;
    }

    public class DashboardPopupMenu : DevExpress.XtraBars.PopupMenu
    {
        public DashboardPopupMenu() { }
        public DashboardPopupMenu(System.ComponentModel.IContainer container) { container?.Add(this); }
    }
}

namespace DevExpress.DataAccess.ConnectionParameters
{
    public abstract class DataConnectionParametersBase { }
    public abstract class ServerDataConnectionParametersBase : DataConnectionParametersBase
    {
        public string ServerName { get; set; }
        public string DatabaseName { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
    }
    public class MySqlConnectionParameters : ServerDataConnectionParametersBase { }
    public class PostgreSqlConnectionParameters : ServerDataConnectionParametersBase { }
    public class MsSqlConnectionParameters : ServerDataConnectionParametersBase { }
}

namespace DevExpress.DataAccess.Sql
{
    public class ConfigureDataConnectionEventArgs : EventArgs
    {
        public ConfigureDataConnectionEventArgs(string connectionName, DevExpress.DataAccess.ConnectionParameters.DataConnectionParametersBase parameters)
        { ConnectionName = connectionName; ConnectionParameters = parameters; }
        public string ConnectionName { get; }
        public string DataSourceName => ConnectionName;
        public DevExpress.DataAccess.ConnectionParameters.DataConnectionParametersBase ConnectionParameters { get; set; }
    }
}

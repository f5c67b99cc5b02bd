// Stand-in for the reporting library (DevExpress.XtraReports): a report has bands of controls with
// text or a bound data member, parameters, a data source and a filter; creating its document lays
// out header bands once and the detail band for every data row, as lines of text that the printing
// system exports (PDF, HTML) or previews.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using DevExpress.XtraPrinting;

namespace DevExpress.XtraReports.Parameters
{
    public class Parameter
    {
        public string Name { get; set; }
        public string Description { get; set; }
        public object Value { get; set; }
        public Type Type { get; set; } = typeof(string);
        public bool Visible { get; set; } = true;
    }
    public class ParameterCollection : Collection<Parameter>
    {
        public Parameter this[string name] => this.FirstOrDefault(p => p.Name == name);
    }
    public class Collection<T> : System.Collections.ObjectModel.Collection<T>
    {
        public void AddRange(IEnumerable<T> items) { foreach (var i in items) Add(i); }
    }
}

namespace DevExpress.XtraReports.UI
{
    using DevExpress.XtraReports.Parameters;

    public class XRControl : Component
    {
        public string Name { get; set; }
        public virtual string Text { get; set; }
        /// <summary>The data member whose value the control shows, e.g. "Customers.FullName".</summary>
        public string DataMember { get; set; }
        public XRControlCollection Controls { get; } = new XRControlCollection();
    }
    public class XRControlCollection : Parameters.Collection<XRControl> { }
    public class XRLabel : XRControl { }

    public class Band : XRControl { }
    public class DetailBand : Band { }
    public class ReportHeaderBand : Band { }
    public class PageHeaderBand : Band { }
    public class PageFooterBand : Band { }
    public class ReportFooterBand : Band { }
    public class BandCollection : Parameters.Collection<Band> { }

    public class XtraReport : Component
    {
        public string Name { get; set; }
        public string DisplayName { get; set; }
        public object DataSource { get; set; }
        public string DataMember { get; set; }
        public string FilterString { get; set; }
        public ParameterCollection Parameters { get; } = new ParameterCollection();
        public BandCollection Bands { get; } = new BandCollection();
        public PrintingSystem PrintingSystem { get; } = new PrintingSystem();

        /// <summary>The rows the report prints: the data source's items (a list, a table, one object).</summary>
        protected virtual IEnumerable GetRows()
        {
            switch (DataSource)
            {
                case null: return new object[0];
                case System.Data.DataTable t: return t.Rows;
                case string s: return new[] { s };
                case IEnumerable e: return e;
                default: return new[] { DataSource };
            }
        }

        static string Value(object row, string member)
        {
            object v = row;
            foreach (var part in member.Split('.'))
            {
                if (v == null) break;
                if (v is System.Data.DataRow dr) { v = dr.Table.Columns.Contains(part) ? dr[part] : null; continue; }
                var p = TypeDescriptor.GetProperties(v)[part];
                v = p?.GetValue(v);
            }
            return v == null || v is DBNull ? "" : Convert.ToString(v);
        }
        static IEnumerable<string> Texts(XRControl c, object row)
        {
            var t = !string.IsNullOrEmpty(c.DataMember) && row != null ? Value(row, c.DataMember) : c.Text;
            if (!string.IsNullOrEmpty(t)) yield return t;
            foreach (var child in c.Controls) foreach (var s in Texts(child, row)) yield return s;
        }

        /// <summary>Lays the report out as lines of text into its printing system.</summary>
        public void CreateDocument()
        {
            var lines = PrintingSystem.Lines; lines.Clear();
            if (!string.IsNullOrEmpty(DisplayName ?? Name)) lines.Add(DisplayName ?? Name);
            foreach (var p in Parameters.Where(p => p.Visible && p.Value != null)) lines.Add((p.Description ?? p.Name) + ": " + p.Value);
            lines.AddRange(BodyLines(GetRows().Cast<object>().ToList()));
        }
        /// <summary>The lines of the bands: header bands once, the detail band per row, footer bands once.</summary>
        protected virtual IEnumerable<string> BodyLines(IList<object> rows)
        {
            foreach (var b in Bands.Where(b => b is ReportHeaderBand || b is PageHeaderBand)) yield return string.Join("  ", Texts(b, null));
            var detail = Bands.OfType<DetailBand>().FirstOrDefault();
            foreach (var row in rows)
                yield return detail != null && detail.Controls.Count > 0 ? string.Join("  ", Texts(detail, row)) : Convert.ToString(row);
            foreach (var b in Bands.Where(b => b is ReportFooterBand || b is PageFooterBand)) yield return string.Join("  ", Texts(b, null));
        }
        public void ExportToPdf(string fileName) { CreateDocument(); PrintingSystem.ExportToPdf(fileName); }
        public void ExportToPdf(Stream stream) { CreateDocument(); PrintingSystem.ExportToPdf(stream); }
        public void ExportToHtml(Stream stream) { CreateDocument(); PrintingSystem.ExportToHtml(stream); }
        public void ShowPreviewDialog() { CreateDocument(); PrintingSystem.ShowPreviewDialog(); }
    }
}

namespace DevExpress.XtraReports.UserDesigner
{
    using System.Windows.Forms;
    using DevExpress.XtraReports.UI;

    /// <summary>The report designer window: the report's bands and controls in a tree, the selected one's properties beside it.</summary>
    public class XRDesignForm : Form
    {
        readonly TreeView tree = new TreeView { Dock = DockStyle.Left, Width = 250 };
        readonly PropertyGrid grid = new PropertyGrid { Dock = DockStyle.Fill };
        public XRDesignForm()
        {
            Text = "Report Designer"; Width = 800; Height = 600;
            Controls.Add(grid); Controls.Add(tree);
            tree.AfterSelect += (s, e) => grid.SelectedObject = e.Node.Tag;
        }
        public XtraReport Report { get; private set; }
        public void OpenReport(XtraReport report)
        {
            Report = report;
            tree.Nodes.Clear();
            var root = tree.Nodes.Add(report.DisplayName ?? report.Name ?? "Report"); root.Tag = report;
            foreach (var b in report.Bands) Add(root, b);
            root.ExpandAll();
        }
        static void Add(TreeNode parent, XRControl c)
        {
            var n = parent.Nodes.Add(c.Name ?? c.GetType().Name); n.Tag = c;
            foreach (var child in c.Controls) Add(n, child);
        }
    }
}

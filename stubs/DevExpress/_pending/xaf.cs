// Pending declarations of the xaf helper in namespaces it does not own (minimal; dropped when the
// owner provides them). Stand-ins for the vendor's ORM sort property and report class.
namespace DevExpress.XtraReports.UI
{
    public partial class XtraReport : System.ComponentModel.Component
    {
        public string FilterString { get; set; }
        public System.Collections.Generic.Dictionary<string, object> Parameters { get; } = new System.Collections.Generic.Dictionary<string, object>();
        public virtual void ExportToPdf(string path) { }
    }
}

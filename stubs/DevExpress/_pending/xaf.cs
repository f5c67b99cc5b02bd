// Pending declarations of the xaf helper in namespaces it does not own (minimal; dropped when the
// owner provides them). Stand-ins for the vendor's ORM sort property and report class.
namespace DevExpress.Xpo
{
    public enum SortingDirection { Ascending, Descending }
    public partial class SortProperty
    {
        public SortProperty() { }
        public SortProperty(string propertyName, SortingDirection direction) { PropertyName = propertyName; Direction = direction; }
        public string PropertyName { get; set; }
        public SortingDirection Direction { get; set; }
    }
}
namespace DevExpress.XtraReports.UI
{
    public partial class XtraReport : System.ComponentModel.Component
    {
        public string FilterString { get; set; }
        public System.Collections.Generic.Dictionary<string, object> Parameters { get; } = new System.Collections.Generic.Dictionary<string, object>();
        public virtual void ExportToPdf(string path) { }
    }
}

// Pending (win2): minimal declarations in namespaces owned by win1 (DevExpress.XtraBars), only so
// the dashboard bar items of stubs/DevExpress/Reports can derive from them and RichEditUserControl
// (007) can list its mail-merge item links. Drop what win1 provides.
namespace DevExpress.XtraBars
{
    public partial class BarItem : System.ComponentModel.Component { public string Caption { get; set; } }
    public partial class BarButtonItem : BarItem { }
    public partial class BarSubItem : BarItem { public System.Collections.Generic.List<BarItemLink> ItemLinks { get; } = new System.Collections.Generic.List<BarItemLink>(); }
    public partial class BarItemLink { public BarItem Item { get; set; } }
    public partial class BarEditItem : BarItem { }
    public partial class RibbonGalleryBarItem : BarItem { }
    public partial class Bar { }
    public partial class PopupMenu : System.ComponentModel.Component { }
}
namespace DevExpress.XtraBars.Ribbon
{
    public partial class GalleryItem { }
}
namespace DevExpress.ExpressApp.Reports
{
    // (xaf) The framework's report is a reporting-library report: callers use FilterString,
    // Parameters and ExportToPdf on it. xaf's XafReport may override GetRows() to load the report's
    // objects matching FilterString.
    public partial class XafReport : DevExpress.XtraReports.UI.XtraReport { }
}

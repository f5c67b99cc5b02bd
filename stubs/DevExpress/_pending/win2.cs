// Pending (win2): minimal declarations in namespaces owned by win1 (DevExpress.XtraBars), only so
// the dashboard bar items of stubs/DevExpress/Reports can derive from them. Drop when win1's exist.
namespace DevExpress.XtraBars
{
    public partial class BarItem : System.ComponentModel.Component { }
    public partial class BarButtonItem : BarItem { }
    public partial class BarSubItem : BarItem { }
    public partial class BarEditItem : BarItem { }
    public partial class RibbonGalleryBarItem : BarItem { }
    public partial class Bar { }
    public partial class PopupMenu : System.ComponentModel.Component { }
}
namespace DevExpress.XtraBars.Ribbon
{
    public partial class GalleryItem { }
}

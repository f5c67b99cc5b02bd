// Stand-in for the vendor's Windows dashboard viewer (DevExpress.DashboardWin.DashboardViewer): the
// designer-made constructor with a component container and the designer's BeginInit/EndInit (nothing
// to defer here). Written from the callers (002 DashboardViewerUserControl.Designer.vb).
using System.ComponentModel;

namespace DevExpress.DashboardWin
{
    public partial class DashboardViewer : ISupportInitialize
    {
        public DashboardViewer() { }
        public DashboardViewer(IContainer container) { container?.Add(this); }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

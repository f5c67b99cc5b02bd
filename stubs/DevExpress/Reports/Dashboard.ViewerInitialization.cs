// Stand-in for the vendor's Windows dashboard viewer (DevExpress.DashboardWin.DashboardViewer):
// made by a designer-generated InitializeComponent (with the form's component container) and
// initialised between BeginInit and EndInit.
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

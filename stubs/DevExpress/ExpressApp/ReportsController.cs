// Stand-in for the vendor framework's reports controller (DevExpress.ExpressApp.Reports.ReportsController):
// the controller of the report views (ReportData) whose ShowReportDesigner action opens the report designer. The
// designer is a visual tool with no stand-in, so the action does nothing when run. Written from the
// callers (005 NavInvoiceReportVC).
namespace DevExpress.ExpressApp.Reports
{
    public class ReportsController : ViewController
    {
        public ReportsController()
        {
            TargetObjectType = typeof(DevExpress.Persistent.BaseImpl.ReportData);
            ShowReportDesignerAction = new DevExpress.ExpressApp.Actions.SimpleAction(this, "ShowReportDesigner", "RecordEdit") { Caption = "Show Report Designer" };
        }
        public DevExpress.ExpressApp.Actions.SimpleAction ShowReportDesignerAction { get; }
    }
}

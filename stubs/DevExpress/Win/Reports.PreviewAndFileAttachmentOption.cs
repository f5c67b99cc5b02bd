// Stand-in for the vendor application framework's Windows report preview
// (DevExpress.ExpressApp.Reports.Win.WinReportServiceController) and the file-attachment model option
// (DevExpress.ExpressApp.FileAttachments.Win.IModelOptionsFileAttachment) that a domain logic class
// of the Windows module serves.
using DevExpress.ExpressApp.Model;

namespace DevExpress.ExpressApp.Reports.Win
{
    /// <summary>Shows the preview of a stored report (filtered by the criteria) in a window.</summary>
    public partial class WinReportServiceController : ReportServiceController
    {
        protected override void ShowPreviewCore(object reportData, Data.Filtering.CriteriaOperator criteria)
        {
            (LoadReport(reportData, criteria) as XtraReports.UI.XtraReport)?.ShowPreviewDialog();
        }
    }
}

namespace DevExpress.ExpressApp.FileAttachments.Win
{
    /// <summary>The folder the file dialogs of attachments start in.</summary>
    public interface IModelOptionsFileAttachment : IModelNode
    {
        string DefaultDirectory { get; set; }
    }
}

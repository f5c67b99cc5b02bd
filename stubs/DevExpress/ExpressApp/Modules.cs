// Stand-in for the vendor application framework: the framework's own modules and the localizer
// types that the applications and modules register. They carry no behaviour of their own here, but
// the security module, which exports the security's user and role classes.
using System;
using System.Collections.Generic;
using System.Linq;

namespace DevExpress.ExpressApp.SystemModule { public class SystemModule : ModuleBase { } }
namespace DevExpress.ExpressApp.Win.SystemModule { public class SystemWindowsFormsModule : ModuleBase { } }
namespace DevExpress.ExpressApp.Web.SystemModule { public class SystemAspNetModule : ModuleBase { } }
namespace DevExpress.ExpressApp.Validation
{
    /// <summary>
    /// Unlike the framework's validation module, this stub checks no rules, so commits and other
    /// actions are never stopped by validation results.
    /// </summary>
    public class ValidationModule : ModuleBase
    {
        public bool AllowValidationDetailsAccess { get; set; }
        public bool IgnoreWarningAndInformationRules { get; set; }
    }
}
namespace DevExpress.ExpressApp.Validation.Win { public class ValidationWindowsFormsModule : ModuleBase { } }
namespace DevExpress.ExpressApp.Validation.Web { public class ValidationAspNetModule : ModuleBase { } }
namespace DevExpress.ExpressApp.Objects { public class BusinessClassLibraryCustomizationModule : ModuleBase { } }
namespace DevExpress.ExpressApp.CloneObject { public class CloneObjectModule : ModuleBase { } }
namespace DevExpress.ExpressApp.ConditionalAppearance { public class ConditionalAppearanceModule : ModuleBase { } }
namespace DevExpress.ExpressApp.ViewVariantsModule { public class ViewVariantsModule : ModuleBase { public bool ShowAdditionalNavigation { get; set; } public bool GenerateVariantsNode { get; set; } } }
namespace DevExpress.ExpressApp.Security
{
    /// <summary>Exports the user and role classes of the application's security, so that their views exist.</summary>
    public class SecurityModule : ModuleBase
    {
        public override IEnumerable<Type> GetExportedTypes()
        {
            var security = Application?.Security as SecurityStrategyBase;
            return base.GetExportedTypes().Concat(new[] { security?.UserType, security?.RoleType }.Where(t => t != null));
        }
    }
    public class ServerDataLogLocalizer { }
}
namespace DevExpress.ExpressApp.AuditTrail
{
    public class AuditTrailModule : ModuleBase
    {
        /// <summary>
        /// Setup below only turns on the audit service and never reads AuditDataItemPersistentType;
        /// in the framework this property chooses the persistent class that stores the audit
        /// records.
        /// </summary>
        public Type AuditDataItemPersistentType { get; set; }
        /// <summary>From now on the sessions store the changes they write (AuditDataItemPersistent).</summary>
        public override void Setup(XafApplication application) { base.Setup(application); DevExpress.Persistent.AuditTrail.AuditTrailService.Instance.Enabled = true; }
    }
}
namespace DevExpress.ExpressApp.Kpi { public class KpiModule : ModuleBase { } }
namespace DevExpress.ExpressApp.Notifications
{
    public class NotificationsModule : ModuleBase
    {
        /// <summary>
        /// Nothing in this stub reads these three settings, so no notifications are ever checked,
        /// refreshed or shown; in the framework they time the checks and control the notifications
        /// window.
        /// </summary>
        public TimeSpan NotificationsRefreshInterval { get; set; }
        public TimeSpan NotificationsStartDelay { get; set; }
        public bool ShowNotificationsWindow { get; set; }
    }
}
namespace DevExpress.ExpressApp.Notifications.Win { public class NotificationsWindowsFormsModule : ModuleBase { } }
namespace DevExpress.ExpressApp.FileAttachments.Win { public class FileAttachmentsWindowsFormsModule : ModuleBase { } }
namespace DevExpress.ExpressApp.FileAttachments.Web { public class FileAttachmentsAspNetModule : ModuleBase { } }
namespace DevExpress.ExpressApp.HtmlPropertyEditor.Win
{
    public class HtmlPropertyEditorWindowsFormsModule : ModuleBase { }
    public class HtmlEditorControlLocalizer { }
}
namespace DevExpress.ExpressApp.HtmlPropertyEditor.Web { public class HtmlPropertyEditorAspNetModule : ModuleBase { } }
namespace DevExpress.ExpressApp.PivotChart
{
    public class PivotChartModuleBase : ModuleBase { public bool ShowAdditionalNavigation { get; set; } }
    public class PivotGridLocalizer { }
    public class ChartLocalizer { }
    public class AnalysisControlLocalizer { }
}
namespace DevExpress.ExpressApp.PivotChart.Win { public class PivotChartWindowsFormsModule : ModuleBase { } }
namespace DevExpress.ExpressApp.PivotChart.Web { public class PivotChartAspNetModule : ModuleBase { } }
namespace DevExpress.ExpressApp.TreeListEditors { public class TreeListEditorsModuleBase : ModuleBase { } }
namespace DevExpress.ExpressApp.TreeListEditors.Win { public class TreeListEditorsWindowsFormsModule : ModuleBase { } }
namespace DevExpress.ExpressApp.TreeListEditors.Web { public class TreeListEditorsAspNetModule : ModuleBase { } }
namespace DevExpress.ExpressApp.Reports
{
    public class ReportsModule : ModuleBase
    {
        /// <summary>
        /// Both properties are only stored here and change nothing; in the framework,
        /// ReportDataType chooses the persistent class that holds reports, and EnableInplaceReports
        /// turns on in-place reports.
        /// </summary>
        public bool EnableInplaceReports { get; set; }
        public Type ReportDataType { get; set; }
    }
}
namespace DevExpress.ExpressApp.Reports.Win
{
    public class ReportsWindowsFormsModule : ModuleBase { }
    public class ReportControlLocalizer { }
}
namespace DevExpress.ExpressApp.Reports.Web { public class ReportsAspNetModule : ModuleBase { } }
namespace DevExpress.ExpressApp.Scheduler
{
    public class SchedulerModuleBase : ModuleBase { }
    public class SchedulerModuleBaseLocalizer { }
}
namespace DevExpress.ExpressApp.Scheduler.Win
{
    public class SchedulerWindowsFormsModule : ModuleBase { }
    public class SchedulerControlLocalizer { }
}
namespace DevExpress.ExpressApp.Scheduler.Web { public class SchedulerAspNetModule : ModuleBase { } }
namespace DevExpress.ExpressApp.Chart { public class ChartModule : ModuleBase { } }
namespace DevExpress.ExpressApp.Chart.Win { public class ChartWindowsFormsModule : ModuleBase { } }
namespace DevExpress.ExpressApp.Chart.Web { public class ChartAspNetModule : ModuleBase { } }
namespace DevExpress.ExpressApp.PivotGrid
{
    public class PivotGridModule : ModuleBase { }
    public class PivotGridListEditorLocalizer { }
}
namespace DevExpress.ExpressApp.PivotGrid.Win { public class PivotGridWindowsFormsModule : ModuleBase { } }
namespace DevExpress.ExpressApp.PivotGrid.Web { public class PivotGridAspNetModule : ModuleBase { } }
namespace DevExpress.ExpressApp.Localization { public class PreviewControlLocalizer { } }
namespace DevExpress.ExpressApp.Win.Localization
{
    public class NavBarControlLocalizer { }
    public class LayoutControlLocalizer { }
    public class GridControlLocalizer { }
    public class BarControlLocalizer { }
    public class RichEditControlLocalizer { }
    public class TreeListControlLocalizer { }
    public class VerticalGridControlLocalizer { }
    public class XtraEditorsLocalizer { }
    public class LargeStringEditFindFormLocalizer { }
    public class DocumentManagerControlLocalizer { }
}
namespace DevExpress.ExpressApp.Win.Templates
{
    public class MainFormTemplateLocalizer { }
    public class DetailViewFormTemplateLocalizer { }
    public class NestedFrameTemplateLocalizer { }
    public class LookupControlTemplateLocalizer { }
    public class PopupFormTemplateLocalizer { }
}
namespace DevExpress.XtraPivotGrid.Localization { public class PivotGridLocalizer { } }
namespace DevExpress.XtraCharts.Localization { public class ChartLocalizer { } }
namespace DevExpress.ExpressApp.Layout
{
    /// <summary>Arranges a detail view's items; files import this namespace without using more of it.</summary>
    public abstract class LayoutManager { }
}

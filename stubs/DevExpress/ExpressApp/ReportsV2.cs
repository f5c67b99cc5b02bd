// Stand-in for the vendor framework's reports module V2 (DevExpress.ExpressApp.ReportsV2), as the web
// applications register it. Written from the callers.
using System;

namespace DevExpress.ExpressApp.ReportsV2
{
    public class ReportsModuleV2 : ModuleBase
    {
        public bool EnableInplaceReports { get; set; }
        public Type ReportDataType { get; set; }
    }
}

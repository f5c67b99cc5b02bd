// Stand-in for the vendor framework's reports module V2 (DevExpress.ExpressApp.ReportsV2) and its
// stored report class, as the web applications register them; and the appointment id of the
// scheduler. Written from the callers.
using System;

namespace DevExpress.ExpressApp.ReportsV2
{
    public class ReportsModuleV2 : ModuleBase
    {
        public bool EnableInplaceReports { get; set; }
        public Type ReportDataType { get; set; }
    }
}

namespace DevExpress.Persistent.BaseImpl
{
    /// <summary>A stored report layout of the reports module V2.</summary>
    public class ReportDataV2 : BaseObject
    {
        public ReportDataV2(DevExpress.Xpo.Session session) : base(session) { }
    }
}

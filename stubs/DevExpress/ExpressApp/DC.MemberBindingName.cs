// Stand-in for the vendor framework's member info binding name (DevExpress.ExpressApp.DC.IMemberInfo.BindingName):
// the field name a grid column of the member is bound to, here the member's name. Written from the
// callers (002 WebGroupFooterViewController).
namespace DevExpress.ExpressApp.DC
{
    public partial interface IMemberInfo
    {
        string BindingName { get; }
    }

    internal partial class MemberInfo
    {
        public string BindingName { get { return Name; } }
    }
}

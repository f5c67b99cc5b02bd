// Stand-in for the vendor application framework's nested object space (DevExpress.ExpressApp.Xpo):
// XPObjectSpace.CreateNestedObjectSpace, a child object space over a NestedUnitOfWork of this one's
// unit of work; its CommitChanges hands the changes to this object space (written at this one's commit).
namespace DevExpress.ExpressApp.Xpo
{
    public partial class XPObjectSpace
    {
        public IObjectSpace CreateNestedObjectSpace() { return new XPObjectSpace(new DevExpress.Xpo.NestedUnitOfWork(Session)); }
    }
}

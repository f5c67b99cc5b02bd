// Stand-in for the vendor application framework (DevExpress.ExpressApp): the common base of the
// object spaces (XPObjectSpace derives from it); callers cast to it to commit.
namespace DevExpress.ExpressApp
{
    public abstract partial class BaseObjectSpace
    {
        /// <summary>Stores the object space's changes.</summary>
        public abstract void CommitChanges();
    }
}

// Stand-in for the vendor application framework (DevExpress.ExpressApp): members of frames and
// windows the project's controllers call, added beside Controllers.cs.
namespace DevExpress.ExpressApp
{
    public partial class Window
    {
        /// <summary>Closes the window (the flag, whether to close even with pending changes, makes no difference here).</summary>
        public void Close(bool isForced) { Close(); }
    }
}

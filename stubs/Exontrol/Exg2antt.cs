// Stand-in for the exontrol gantt ActiveX interop (exontrol.EXG2ANTTLib.exg2antt): a Windows
// Forms control. The runtime key is kept as given; the stand-in checks no licence of its own.
namespace exontrol.EXG2ANTTLib
{
    public class exg2antt : System.Windows.Forms.UserControl
    {
        public static string RuntimeKey { get; set; }
    }
}

' DashboardViewerUserControl, a Windows control filed and built in this part, is used by 007's
' Dashboard_VC, which reaches the control's designer field DashboardViewer1 (Friend).
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("AlroNix.Module.Win")>

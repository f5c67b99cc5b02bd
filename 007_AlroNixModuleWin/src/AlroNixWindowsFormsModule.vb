' Windows Forms module whose constructor runs designer initialization, then sets the exg2antt
' control library's shared runtime key.
<System.ComponentModel.ToolboxItemFilter("Xaf.Platform.Win")> _
Public NotInheritable Partial Class AlroNixWindowsFormsModule
    Inherits DevExpress.ExpressApp.ModuleBase

	Public Sub New()
		MyBase.New()
		InitializeComponent()
        exontrol.EXG2ANTTLib.exg2antt.RuntimeKey = "YOUR_EXONTROL_RUNTIME_KEY"
	End Sub
End Class

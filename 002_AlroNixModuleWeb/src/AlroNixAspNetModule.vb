Imports DevExpress.ExpressApp
' For more typical usage scenarios, be sure to check out https://documentation.devexpress.com/eXpressAppFramework/clsDevExpressExpressAppModuleBasetopic.aspx.
<System.ComponentModel.ToolboxItemFilter("Xaf.Platform.Web")> _
Partial Public NotInheritable Class AlroNixAspNetModule
    Inherits ModuleBase
    ''' <summary>
    ''' The module list in the designer file is loaded together with this module.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class

' A window controller limited to the main window that declares a public single-choice action and a
' public database name constant for other code to reference.
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Web
Imports DevExpress.Persistent.Base
Imports System.web.HttpApplication
Imports System.Web
Imports AlroNix.Module
Partial Public Class LogonWC
    Inherits WindowController
    'LostPassword
    Public AlroNixAction As SingleChoiceAction
    Public Const DBName As String = "Gatya; Zokni"
    'Update BusinessObject.constDB also (InheritedControllers & BusinessDirectory)
    Public Sub New()
        ' Restricting the target to the main window keeps the controller out of popup and child
        ' windows.
        TargetWindowType = WindowType.Main
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

    End Sub
    Private Sub AlroNixAction_Execute(ByVal sender As Object, ByVal e As SingleChoiceActionExecuteEventArgs)
    End Sub
End Class

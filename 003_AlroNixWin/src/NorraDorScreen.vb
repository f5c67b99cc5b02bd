' A DevExpress splash screen form laid out by its designer code. Commands sent to it are passed
' straight to the base class handling.
Public Partial Class NorraDorScreen
    Inherits DevExpress.XtraSplashScreen.SplashScreen

    #Region "Write your source code to initialize the Splash screen"
    Public Sub New()
        InitializeComponent()
    End Sub
    #End Region

    Enum SplashScreenCommand
        SomeCommandId
    End Enum

    Public Overrides Sub ProcessCommand(ByVal cmd As [Enum], ByVal arg As Object)
        MyBase.ProcessCommand(cmd, arg)
    End Sub
End Class

' Main-window controller that holds an alert control and timers for chat notifications.
' InitChatTimerCore sets up the chat timer, creating a 5-second timer wired to ChatTimerCore_Tick,
' whose body is empty.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.XtraBars.Alerter
Imports AlroNix.Module

Partial Public Class SISChatWC
	Inherits DevExpress.ExpressApp.WindowController

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
        ' TargetWindowType Main limits the controller to the application's main window.
        TargetWindowType = WindowType.Main
    End Sub


    Private ChatAlertControlCore As AlertControl

    Private ChatAlertTimerCore As System.Windows.Forms.Timer

#Region " Framework "
    Protected Overrides Sub OnActivated()

        MyBase.OnActivated()
        ' Perform various tasks depending on the target Window.

    End Sub

#End Region

    Private ChatTimerCore As System.Windows.Forms.Timer

#Region " Background Chat Check for new message "
    ''' <summary>
    ''' Overridable so a subclass can replace the timer setup; Start begins ticking every 5000 ms.
    ''' </summary>
    Protected Overridable Sub InitChatTimerCore()
        ChatTimerCore = New System.Windows.Forms.Timer()
        AddHandler ChatTimerCore.Tick, AddressOf Me.ChatTimerCore_Tick
        ChatTimerCore.Interval = 5000
        ChatTimerCore.Start()
    End Sub

    Private Sub ChatTimerCore_Tick(sender As System.Object, e As System.EventArgs)

    End Sub
#End Region

End Class

Partial Class EMailSendQueueVC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aEMailSendQueue_Send = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aEMailSendQueue_Send
        '
        Me.aEMailSendQueue_Send.Caption = "aEMailSendQueue_Send"
        Me.aEMailSendQueue_Send.ConfirmationMessage = Nothing
        Me.aEMailSendQueue_Send.Id = "aEMailSendQueue_Send"
        Me.aEMailSendQueue_Send.ImageName = Nothing
        Me.aEMailSendQueue_Send.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aEMailSendQueue_Send.Shortcut = Nothing
        Me.aEMailSendQueue_Send.Tag = Nothing
        Me.aEMailSendQueue_Send.TargetObjectsCriteria = Nothing
        Me.aEMailSendQueue_Send.TargetObjectType = GetType(EMailSendQueueHeader)
        Me.aEMailSendQueue_Send.TargetViewId = Nothing
        Me.aEMailSendQueue_Send.ToolTip = Nothing
        Me.aEMailSendQueue_Send.TypeOfView = Nothing

    End Sub

    Friend WithEvents aEMailSendQueue_Send As DevExpress.ExpressApp.Actions.SimpleAction
End Class

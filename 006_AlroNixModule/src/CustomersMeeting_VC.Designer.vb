Partial Class CustomersMeeting_VC
    Inherits DevExpress.ExpressApp.ViewController

    'NOTE: The following procedure is required by the component designer
    'It can be modified using the component designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the component designer
    'It can be modified using the component designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aCustomersMeeting_Print = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        'aCustomersMeeting_Print
        Me.aCustomersMeeting_Print.Caption = "aCustomersMeeting_Print"
        Me.aCustomersMeeting_Print.Category = "View"
        Me.aCustomersMeeting_Print.ConfirmationMessage = Nothing
        Me.aCustomersMeeting_Print.Id = "aCustomersMeeting_Print"
        Me.aCustomersMeeting_Print.ImageName = Nothing
        Me.aCustomersMeeting_Print.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aCustomersMeeting_Print.Shortcut = Nothing
        Me.aCustomersMeeting_Print.Tag = Nothing
        Me.aCustomersMeeting_Print.TargetObjectsCriteria = Nothing
        Me.aCustomersMeeting_Print.TargetObjectType = GetType(AlroNix.Module.CustomersMeeting)
        Me.aCustomersMeeting_Print.TargetViewId = Nothing
        Me.aCustomersMeeting_Print.ToolTip = Nothing
        Me.aCustomersMeeting_Print.TypeOfView = Nothing

    End Sub

    Friend WithEvents aCustomersMeeting_Print As DevExpress.ExpressApp.Actions.SimpleAction
End Class

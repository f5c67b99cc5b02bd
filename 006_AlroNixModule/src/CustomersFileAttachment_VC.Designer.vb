<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CustomersFileAttachment_VC
    Inherits DevExpress.ExpressApp.ViewController

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aCustomersFileAttachment_OpenDefaultFolder = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aCustomersFileAttachment_OpenDefaultFolder
        '
        Me.aCustomersFileAttachment_OpenDefaultFolder.Caption = "aCustomersFileAttachment_OpenDefaultFolder"
        Me.aCustomersFileAttachment_OpenDefaultFolder.ConfirmationMessage = Nothing
        Me.aCustomersFileAttachment_OpenDefaultFolder.Id = "aCustomersFileAttachment_OpenDefaultFolder"
        Me.aCustomersFileAttachment_OpenDefaultFolder.ImageName = Nothing
        Me.aCustomersFileAttachment_OpenDefaultFolder.Shortcut = Nothing
        Me.aCustomersFileAttachment_OpenDefaultFolder.Tag = Nothing
        Me.aCustomersFileAttachment_OpenDefaultFolder.TargetObjectsCriteria = Nothing
        Me.aCustomersFileAttachment_OpenDefaultFolder.TargetObjectType = GetType(AlroNix.Module.CustomersFileAttachment)
        Me.aCustomersFileAttachment_OpenDefaultFolder.TargetViewId = Nothing
        Me.aCustomersFileAttachment_OpenDefaultFolder.ToolTip = Nothing
        Me.aCustomersFileAttachment_OpenDefaultFolder.TypeOfView = Nothing

    End Sub
    Friend WithEvents aCustomersFileAttachment_OpenDefaultFolder As DevExpress.ExpressApp.Actions.SimpleAction
End Class

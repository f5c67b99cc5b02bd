Partial Class Services_VC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Web Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aServices_CreateBusinessDirectory = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aServices_CreateBusinessDirectory
        '
        Me.aServices_CreateBusinessDirectory.Caption = "aServices_CreateBusinessDirectory"
        Me.aServices_CreateBusinessDirectory.Category = "ObjectsCreation"
        Me.aServices_CreateBusinessDirectory.ConfirmationMessage = Nothing
        Me.aServices_CreateBusinessDirectory.Id = "aServices_CreateBusinessDirectory"
        Me.aServices_CreateBusinessDirectory.ImageName = Nothing
        Me.aServices_CreateBusinessDirectory.Shortcut = Nothing
        Me.aServices_CreateBusinessDirectory.Tag = Nothing
        Me.aServices_CreateBusinessDirectory.TargetObjectsCriteria = Nothing
        Me.aServices_CreateBusinessDirectory.TargetObjectType = GetType(Services)
        Me.aServices_CreateBusinessDirectory.TargetViewId = "Services_DetailView"
        Me.aServices_CreateBusinessDirectory.ToolTip = Nothing
        Me.aServices_CreateBusinessDirectory.TypeOfView = Nothing

    End Sub
    Friend WithEvents aServices_CreateBusinessDirectory As DevExpress.ExpressApp.Actions.SimpleAction
End Class

Partial Class ProductsGroups_VC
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
        Me.aProductsGroups_CreateBusinessDirectory = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aProductsGroups_CreateBusinessDirectory
        '
        Me.aProductsGroups_CreateBusinessDirectory.Caption = "aProductsGroups_CreateBusinessDirectory"
        Me.aProductsGroups_CreateBusinessDirectory.Category = "ObjectsCreation"
        Me.aProductsGroups_CreateBusinessDirectory.ConfirmationMessage = Nothing
        Me.aProductsGroups_CreateBusinessDirectory.Id = "aProductsGroups_CreateBusinessDirectory"
        Me.aProductsGroups_CreateBusinessDirectory.ImageName = Nothing
        Me.aProductsGroups_CreateBusinessDirectory.Shortcut = Nothing
        Me.aProductsGroups_CreateBusinessDirectory.Tag = Nothing
        Me.aProductsGroups_CreateBusinessDirectory.TargetObjectsCriteria = Nothing
        Me.aProductsGroups_CreateBusinessDirectory.TargetObjectType = GetType(ProductsGroups)
        Me.aProductsGroups_CreateBusinessDirectory.TargetViewId = ""
        Me.aProductsGroups_CreateBusinessDirectory.ToolTip = Nothing
        Me.aProductsGroups_CreateBusinessDirectory.TypeOfView = Nothing

    End Sub
    Friend WithEvents aProductsGroups_CreateBusinessDirectory As DevExpress.ExpressApp.Actions.SimpleAction
End Class

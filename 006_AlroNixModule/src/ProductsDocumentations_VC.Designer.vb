Partial Class ProductsDocumentations_VC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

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

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aProductsDocumentations_OpenProductGroupFolder = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aProductsDocumentations_OpenProductGroupFolder
        '
        Me.aProductsDocumentations_OpenProductGroupFolder.Caption = "aProductsDocumentations_OpenProductGroupFolder"
        Me.aProductsDocumentations_OpenProductGroupFolder.ConfirmationMessage = Nothing
        Me.aProductsDocumentations_OpenProductGroupFolder.Id = "aProductsDocumentations_OpenProductGroupFolder"
        Me.aProductsDocumentations_OpenProductGroupFolder.ImageName = Nothing
        Me.aProductsDocumentations_OpenProductGroupFolder.Shortcut = Nothing
        Me.aProductsDocumentations_OpenProductGroupFolder.Tag = Nothing
        Me.aProductsDocumentations_OpenProductGroupFolder.TargetObjectsCriteria = Nothing
        Me.aProductsDocumentations_OpenProductGroupFolder.TargetObjectType = GetType(AlroNix.[Module].ProductsDocumentations)
        Me.aProductsDocumentations_OpenProductGroupFolder.TargetViewId = Nothing
        Me.aProductsDocumentations_OpenProductGroupFolder.ToolTip = Nothing
        Me.aProductsDocumentations_OpenProductGroupFolder.TypeOfView = Nothing

    End Sub

    Friend WithEvents aProductsDocumentations_OpenProductGroupFolder As DevExpress.ExpressApp.Actions.SimpleAction
End Class

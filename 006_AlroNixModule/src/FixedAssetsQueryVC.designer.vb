Partial Class FixedAssetsQueryVC
    Inherits DevExpress.ExpressApp.ViewController

    'Required by the Visual Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Visual Component Designer
    'It can be modified using the Visual Component Designer.  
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
    Friend WithEvents aGenerateFixedAssetsQuery As DevExpress.ExpressApp.Actions.SimpleAction

    'Required by the Visual Component Designer
    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aGenerateFixedAssetsQuery = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aGenerateFixedAssetsQuery
        '
        Me.aGenerateFixedAssetsQuery.Caption = "aGenerate Fixed Assets Query"
        Me.aGenerateFixedAssetsQuery.ConfirmationMessage = Nothing
        Me.aGenerateFixedAssetsQuery.Id = "aGenerateFixedAssetsQuery"
        Me.aGenerateFixedAssetsQuery.ImageName = Nothing
        Me.aGenerateFixedAssetsQuery.Shortcut = Nothing
        Me.aGenerateFixedAssetsQuery.Tag = Nothing
        Me.aGenerateFixedAssetsQuery.TargetObjectsCriteria = Nothing
        Me.aGenerateFixedAssetsQuery.TargetObjectType = GetType(FixedAssetsQueryHeader)
        Me.aGenerateFixedAssetsQuery.TargetViewId = Nothing
        Me.aGenerateFixedAssetsQuery.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aGenerateFixedAssetsQuery.ToolTip = Nothing
        Me.aGenerateFixedAssetsQuery.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)

    End Sub

End Class

Partial Class GIROInfo_VC
    Inherits DevExpress.ExpressApp.ViewController

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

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

    'Required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aGIROInfo_ImportXLS = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aGIROInfo_ImportXLS
        '
        Me.aGIROInfo_ImportXLS.Caption = "aGIROInfo_ImportXLS"
        Me.aGIROInfo_ImportXLS.ConfirmationMessage = Nothing
        Me.aGIROInfo_ImportXLS.Id = "aGIROInfo_ImportXLS"
        Me.aGIROInfo_ImportXLS.ImageName = Nothing
        Me.aGIROInfo_ImportXLS.Shortcut = Nothing
        Me.aGIROInfo_ImportXLS.Tag = Nothing
        Me.aGIROInfo_ImportXLS.TargetObjectsCriteria = Nothing
        Me.aGIROInfo_ImportXLS.TargetObjectType = GetType(AlroNix.Module.GIROInfo)
        Me.aGIROInfo_ImportXLS.TargetViewId = Nothing
        Me.aGIROInfo_ImportXLS.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aGIROInfo_ImportXLS.ToolTip = Nothing
        Me.aGIROInfo_ImportXLS.TypeOfView = GetType(DevExpress.ExpressApp.ListView)

    End Sub
    Friend WithEvents aGIROInfo_ImportXLS As DevExpress.ExpressApp.Actions.SimpleAction
End Class

Partial Class XLSExportImportVC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aCreateExportImportSpread = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aCreateExportImportSpread
        '
        Me.aCreateExportImportSpread.AcceptButtonCaption = Nothing
        Me.aCreateExportImportSpread.CancelButtonCaption = Nothing
        Me.aCreateExportImportSpread.Caption = "aCreate Export Import Spread"
        Me.aCreateExportImportSpread.Category = "aCreateExportImportSpread"
        Me.aCreateExportImportSpread.ConfirmationMessage = Nothing
        Me.aCreateExportImportSpread.Id = "aCreateExportImportSpread"
        Me.aCreateExportImportSpread.ToolTip = Nothing
        '
        'XLSExportImportVC
        '
        Me.Actions.Add(Me.aCreateExportImportSpread)

    End Sub
    Friend WithEvents aCreateExportImportSpread As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class

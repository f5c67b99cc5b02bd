<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImmovablesPriceListVCWIN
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

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aInsertAPriceListToDocument = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aRestorePriceListTemplate = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aInsertAPriceListToDocument
        '
        Me.aInsertAPriceListToDocument.Caption = "Insert to document"
        Me.aInsertAPriceListToDocument.ConfirmationMessage = "Do you want to execute command ?"
        Me.aInsertAPriceListToDocument.Id = "aInsertAPriceListToDocument"
        Me.aInsertAPriceListToDocument.ImageName = "BO_Person"
        Me.aInsertAPriceListToDocument.Shortcut = Nothing
        Me.aInsertAPriceListToDocument.Tag = Nothing
        Me.aInsertAPriceListToDocument.TargetObjectsCriteria = Nothing
        Me.aInsertAPriceListToDocument.TargetViewId = "ImmovablesPriceListHeader_DetailView"
        Me.aInsertAPriceListToDocument.ToolTip = Nothing
        Me.aInsertAPriceListToDocument.TypeOfView = Nothing
        '
        'aRestorePriceListTemplate
        '
        Me.aRestorePriceListTemplate.Caption = "aRestore Price List Template"
        Me.aRestorePriceListTemplate.ConfirmationMessage = Nothing
        Me.aRestorePriceListTemplate.Id = "aRestorePriceListTemplate"
        Me.aRestorePriceListTemplate.ImageName = Nothing
        Me.aRestorePriceListTemplate.Shortcut = Nothing
        Me.aRestorePriceListTemplate.Tag = Nothing
        Me.aRestorePriceListTemplate.TargetObjectsCriteria = Nothing
        Me.aRestorePriceListTemplate.TargetViewId = "ImmovablesPriceListHeader_DetailView"
        Me.aRestorePriceListTemplate.ToolTip = Nothing
        Me.aRestorePriceListTemplate.TypeOfView = Nothing

    End Sub

    Friend WithEvents aInsertAPriceListToDocument As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aRestorePriceListTemplate As DevExpress.ExpressApp.Actions.SimpleAction
End Class

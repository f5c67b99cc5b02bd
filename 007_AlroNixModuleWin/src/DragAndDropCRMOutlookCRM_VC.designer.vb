Imports Microsoft.VisualBasic
Imports System
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DragAndDropCRMOutlookCRM_VC
    Inherits DevExpress.ExpressApp.ViewController

    'Component overrides dispose to clean up the component list.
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

    'Required by the Windows.Forms Class Composition Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows.Forms Class Composition Designer
    'It can be modified using the Windows.Forms Class Composition Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.aDragDrop_CRM_Change = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aDragDrop_CRM_Change
        '
        Me.aDragDrop_CRM_Change.AcceptButtonCaption = Nothing
        Me.aDragDrop_CRM_Change.CancelButtonCaption = Nothing
        Me.aDragDrop_CRM_Change.Caption = "aDragDrop_CRM_Change"
        Me.aDragDrop_CRM_Change.Category = "aDragDrop_CRM_Change"
        Me.aDragDrop_CRM_Change.ConfirmationMessage = Nothing
        Me.aDragDrop_CRM_Change.Id = "aDragDrop_CRM_Change"
        Me.aDragDrop_CRM_Change.ImageName = Nothing
        Me.aDragDrop_CRM_Change.Shortcut = Nothing
        Me.aDragDrop_CRM_Change.Tag = Nothing
        Me.aDragDrop_CRM_Change.TargetObjectsCriteria = Nothing
        Me.aDragDrop_CRM_Change.TargetViewId = Nothing
        Me.aDragDrop_CRM_Change.ToolTip = Nothing
        Me.aDragDrop_CRM_Change.TypeOfView = Nothing

    End Sub
    Friend WithEvents aDragDrop_CRM_Change As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class

Partial Class ImmovablesCostRecordVC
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

    'Required by the Controller Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Controller Designer
    'It can be modified using the Controller Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aDescription_Change_ImmovablesCostRecord = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aDescription_Change_ImmovablesCostRecord
        '
        Me.aDescription_Change_ImmovablesCostRecord.AcceptButtonCaption = Nothing
        Me.aDescription_Change_ImmovablesCostRecord.CancelButtonCaption = Nothing
        Me.aDescription_Change_ImmovablesCostRecord.Caption = "aDescription_Change_ImmovablesCostRecord"
        Me.aDescription_Change_ImmovablesCostRecord.ConfirmationMessage = Nothing
        Me.aDescription_Change_ImmovablesCostRecord.Id = "aDescription_Change_ImmovablesCostRecord"
        Me.aDescription_Change_ImmovablesCostRecord.ImageName = Nothing
        Me.aDescription_Change_ImmovablesCostRecord.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aDescription_Change_ImmovablesCostRecord.Shortcut = Nothing
        Me.aDescription_Change_ImmovablesCostRecord.Tag = Nothing
        Me.aDescription_Change_ImmovablesCostRecord.TargetObjectsCriteria = Nothing
        Me.aDescription_Change_ImmovablesCostRecord.TargetObjectType = GetType(AlroNix.[Module].ImmovablesCostRecord)
        Me.aDescription_Change_ImmovablesCostRecord.TargetViewId = Nothing
        Me.aDescription_Change_ImmovablesCostRecord.ToolTip = Nothing
        Me.aDescription_Change_ImmovablesCostRecord.TypeOfView = Nothing
        '
        'ImmovablesCostRecordVC
        '
        Me.TargetObjectType = GetType(AlroNix.[Module].ImmovablesCostRecord)

    End Sub
    Friend WithEvents aDescription_Change_ImmovablesCostRecord As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class

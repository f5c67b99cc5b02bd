<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PCIGroupVC
  Inherits DevExpress.ExpressApp.ViewController

  Friend WithEvents aViewBill As DevExpress.ExpressApp.Actions.SimpleAction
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

  'Required by the Component Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Component Designer
  'It can be modified using the Component Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.aViewBill = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    '
    'aViewBill
    '
    Me.aViewBill.Caption = "aView Bill"
    Me.aViewBill.ConfirmationMessage = Nothing
    Me.aViewBill.Id = "aViewBill"
    Me.aViewBill.ImageName = Nothing
    Me.aViewBill.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aViewBill.Shortcut = Nothing
    Me.aViewBill.Tag = Nothing
    Me.aViewBill.TargetObjectsCriteria = Nothing
    Me.aViewBill.TargetObjectType = GetType(Global.AlroNix.Module.PCIGroup)
    Me.aViewBill.TargetViewId = Nothing
    Me.aViewBill.ToolTip = Nothing
    Me.aViewBill.TypeOfView = Nothing

  End Sub

End Class

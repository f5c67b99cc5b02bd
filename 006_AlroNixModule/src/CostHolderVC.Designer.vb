Partial Class CostHolderVC
    Inherits DevExpress.ExpressApp.ViewController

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

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aSetCostHolderToHRPerson = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aSetCostHolderToHRPerson
        '
        Me.aSetCostHolderToHRPerson.AcceptButtonCaption = Nothing
        Me.aSetCostHolderToHRPerson.CancelButtonCaption = Nothing
        Me.aSetCostHolderToHRPerson.Caption = "aSet Cost Holder To HRPerson"
        Me.aSetCostHolderToHRPerson.ConfirmationMessage = Nothing
        Me.aSetCostHolderToHRPerson.Id = "aSetCostHolderToHRPerson"
        Me.aSetCostHolderToHRPerson.ImageName = Nothing
        Me.aSetCostHolderToHRPerson.Shortcut = Nothing
        Me.aSetCostHolderToHRPerson.Tag = Nothing
        Me.aSetCostHolderToHRPerson.TargetObjectsCriteria = Nothing
        Me.aSetCostHolderToHRPerson.TargetObjectType = GetType(AlroNix.Module.HRPersonCostHolder)
        Me.aSetCostHolderToHRPerson.TargetViewId = Nothing
        Me.aSetCostHolderToHRPerson.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aSetCostHolderToHRPerson.ToolTip = Nothing
        Me.aSetCostHolderToHRPerson.TypeOfView = GetType(DevExpress.ExpressApp.ListView)

    End Sub
    Friend WithEvents aSetCostHolderToHRPerson As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class

Partial Class CRMEstate_OpportunityVC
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
        Me.aPrintContractTemplate = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aPrintContractTemplate
        '
        Me.aPrintContractTemplate.Caption = "Print template"
        Me.aPrintContractTemplate.ConfirmationMessage = Nothing
        Me.aPrintContractTemplate.Id = "aPrintContractTemplate"
        Me.aPrintContractTemplate.ImageName = "Action_Printing_Print"
        Me.aPrintContractTemplate.Shortcut = Nothing
        Me.aPrintContractTemplate.Tag = Nothing
        Me.aPrintContractTemplate.TargetObjectsCriteria = Nothing
        Me.aPrintContractTemplate.TargetObjectType = GetType(AlroNix.Module.CRMEstate_Opportunity)
        Me.aPrintContractTemplate.TargetViewId = "CRMEstate_Opportunity_DetailView"
        Me.aPrintContractTemplate.ToolTip = Nothing
        Me.aPrintContractTemplate.TypeOfView = Nothing

    End Sub
    Friend WithEvents aPrintContractTemplate As DevExpress.ExpressApp.Actions.SimpleAction
End Class

Partial Class PartnerAccountConnectionInfoQueryVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aGenerateReport = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aSelectCustomers = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aSelectCustomersFrom = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aViewPCID_PACIQ = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aPCICheck_PACIQ = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aCreateRounding_PACIQ = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aGenerateReport
        '
        Me.aGenerateReport.Caption = "Generate report"
        Me.aGenerateReport.ConfirmationMessage = "Do you want to execute command ?"
        Me.aGenerateReport.Id = "aGenerateReport"
        Me.aGenerateReport.ImageName = "stopwatch_run"
        Me.aGenerateReport.Shortcut = Nothing
        Me.aGenerateReport.Tag = Nothing
        Me.aGenerateReport.TargetObjectsCriteria = Nothing
        Me.aGenerateReport.TargetViewId = "PartnerAccountConnectionInfoQueryHeader_DetailView"
        Me.aGenerateReport.ToolTip = Nothing
        Me.aGenerateReport.TypeOfView = Nothing
        '
        'aSelectCustomers
        '
        Me.aSelectCustomers.AcceptButtonCaption = Nothing
        Me.aSelectCustomers.CancelButtonCaption = Nothing
        Me.aSelectCustomers.Caption = "Select Customers"
        Me.aSelectCustomers.ConfirmationMessage = Nothing
        Me.aSelectCustomers.Id = "aSelectCustomers"
        Me.aSelectCustomers.ImageName = Nothing
        Me.aSelectCustomers.Shortcut = Nothing
        Me.aSelectCustomers.Tag = Nothing
        Me.aSelectCustomers.TargetObjectsCriteria = Nothing
        Me.aSelectCustomers.TargetViewId = Nothing
        Me.aSelectCustomers.ToolTip = Nothing
        Me.aSelectCustomers.TypeOfView = Nothing
        '
        'aSelectCustomersFrom
        '
        Me.aSelectCustomersFrom.AcceptButtonCaption = Nothing
        Me.aSelectCustomersFrom.CancelButtonCaption = Nothing
        Me.aSelectCustomersFrom.Caption = "Select CustomersFrom"
        Me.aSelectCustomersFrom.ConfirmationMessage = Nothing
        Me.aSelectCustomersFrom.Id = "aSelectCustomersFrom"
        Me.aSelectCustomersFrom.ImageName = Nothing
        Me.aSelectCustomersFrom.Shortcut = Nothing
        Me.aSelectCustomersFrom.Tag = Nothing
        Me.aSelectCustomersFrom.TargetObjectsCriteria = Nothing
        Me.aSelectCustomersFrom.TargetViewId = Nothing
        Me.aSelectCustomersFrom.ToolTip = Nothing
        Me.aSelectCustomersFrom.TypeOfView = Nothing
        '
        'aViewPCID_PACIQ
        '
        Me.aViewPCID_PACIQ.Caption = "aViewPCID_PACIQ"
        Me.aViewPCID_PACIQ.ConfirmationMessage = Nothing
        Me.aViewPCID_PACIQ.Id = "aViewPCID_PACIQ"
        Me.aViewPCID_PACIQ.ImageName = Nothing
        Me.aViewPCID_PACIQ.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewPCID_PACIQ.Shortcut = Nothing
        Me.aViewPCID_PACIQ.Tag = Nothing
        Me.aViewPCID_PACIQ.TargetObjectsCriteria = Nothing
        Me.aViewPCID_PACIQ.TargetObjectType = GetType(AlroNix.Module.PartnerAccountConnectionInfoQueryRows)
        Me.aViewPCID_PACIQ.TargetViewId = ""
        Me.aViewPCID_PACIQ.ToolTip = Nothing
        Me.aViewPCID_PACIQ.TypeOfView = Nothing
        '
        'aPCICheck_PACIQ
        '
        Me.aPCICheck_PACIQ.Caption = "aPCICheck_PACIQ"
        Me.aPCICheck_PACIQ.ConfirmationMessage = Nothing
        Me.aPCICheck_PACIQ.Id = "aPCICheck_PACIQ"
        Me.aPCICheck_PACIQ.ImageName = Nothing
        Me.aPCICheck_PACIQ.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aPCICheck_PACIQ.Shortcut = Nothing
        Me.aPCICheck_PACIQ.Tag = Nothing
        Me.aPCICheck_PACIQ.TargetObjectsCriteria = Nothing
        Me.aPCICheck_PACIQ.TargetObjectType = GetType(AlroNix.Module.PartnerAccountConnectionInfoQueryRows)
        Me.aPCICheck_PACIQ.TargetViewId = Nothing
        Me.aPCICheck_PACIQ.ToolTip = Nothing
        Me.aPCICheck_PACIQ.TypeOfView = Nothing
        '
        'aCreateRounding_PACIQ
        '
        Me.aCreateRounding_PACIQ.AcceptButtonCaption = Nothing
        Me.aCreateRounding_PACIQ.CancelButtonCaption = Nothing
        Me.aCreateRounding_PACIQ.Caption = "aCreateRateDiffPCIGroup"
        Me.aCreateRounding_PACIQ.ConfirmationMessage = Nothing
        Me.aCreateRounding_PACIQ.Id = "aCreateRounding_PACIQ"
        Me.aCreateRounding_PACIQ.ImageName = Nothing
        Me.aCreateRounding_PACIQ.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aCreateRounding_PACIQ.Shortcut = Nothing
        Me.aCreateRounding_PACIQ.Tag = Nothing
        Me.aCreateRounding_PACIQ.TargetObjectsCriteria = Nothing
        Me.aCreateRounding_PACIQ.TargetObjectType = GetType(AlroNix.Module.PartnerAccountConnectionInfoQueryRows)
        Me.aCreateRounding_PACIQ.TargetViewId = Nothing
        Me.aCreateRounding_PACIQ.ToolTip = Nothing
        Me.aCreateRounding_PACIQ.TypeOfView = Nothing

    End Sub
    Friend WithEvents aGenerateReport As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aSelectCustomers As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aSelectCustomersFrom As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aViewPCID_PACIQ As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aPCICheck_PACIQ As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCreateRounding_PACIQ As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class

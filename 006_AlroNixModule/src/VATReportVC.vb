' Defines the designer half of an XAF view controller for VAT reports. InitializeComponent builds
' eleven SimpleActions, all owned by the components container, and scopes each one by target view
' id, view type, object type or criteria. The parameterless constructor then hands that container
' to RegisterActions, so both constructors run in that order. The container is released in
' Dispose. InitWork, DoWork and FinalWork are declared here for subscribers.
Partial Class VATReportVC
    Inherits DevExpress.ExpressApp.ViewController

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' Event Declaration
    Public Event InitWork As InitWorkEventHandler

    Public Event DoWork As DoWorkEventHandler

    Public Event FinalWork As FinalWorkEventHandler

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' MyClass.New runs this class's own parameterless constructor, so the actions exist and
        ' are registered before the controller joins the container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' RegisterActions must follow InitializeComponent, because components is only created there;
    ''' called earlier it would get Nothing.
    ''' </summary>
    Public Sub New()

        ' The call "InitializeComponent()" is required by Windows Form Designer.
        InitializeComponent()

        ' Please add any initialization code after the call "InitializeComponent()"
        RegisterActions(components)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Owned components are released only on an explicit Dispose, not on the finalizer path.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base cleanup runs on both the explicit and finalizer paths, whether or not
        ' components exists.
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.aGenerateVATReport = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aViewRegistry_VAT = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aViewAttachments_VAT = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aViewRegistry_VATNoPay = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aVATReportPrint = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aViewAttachments_VATNoPay = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aVATClosePreviewPDF = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aVATCloseBack = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aVATClose = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aGenerateVATCompare = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aViewAttachments_VATCompareDetail = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        '
        'aGenerateVATReport
        '
        Me.aGenerateVATReport.Caption = "Generate VAT report"
        Me.aGenerateVATReport.ConfirmationMessage = "Do you want to execute command ?"
        Me.aGenerateVATReport.Id = "aGenerateVATReport"
        Me.aGenerateVATReport.ImageName = "stopwatch_run"
        Me.aGenerateVATReport.TargetViewId = "VATReport_DetailView"
        Me.aGenerateVATReport.ToolTip = Nothing
        '
        'aViewRegistry_VAT
        '
        Me.aViewRegistry_VAT.Caption = "View registry"
        Me.aViewRegistry_VAT.ConfirmationMessage = Nothing
        Me.aViewRegistry_VAT.Id = "aViewRegistry_VAT"
        Me.aViewRegistry_VAT.ImageName = "document_pinned"
        Me.aViewRegistry_VAT.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewRegistry_VAT.TargetViewId = "VATReport_VATReportDetail_ListView"
        Me.aViewRegistry_VAT.ToolTip = Nothing
        '
        'aViewAttachments_VAT
        '
        Me.aViewAttachments_VAT.Caption = "View attachments"
        Me.aViewAttachments_VAT.ConfirmationMessage = Nothing
        Me.aViewAttachments_VAT.Id = "aViewAttachments_VAT"
        Me.aViewAttachments_VAT.ImageName = "printer_view"
        Me.aViewAttachments_VAT.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewAttachments_VAT.TargetViewId = "VATReport_VATReportDetail_ListView"
        Me.aViewAttachments_VAT.ToolTip = Nothing
        '
        'aViewRegistry_VATNoPay
        '
        Me.aViewRegistry_VATNoPay.Caption = "View registry"
        Me.aViewRegistry_VATNoPay.ConfirmationMessage = Nothing
        Me.aViewRegistry_VATNoPay.Id = "aViewRegistry_VATNoPay"
        Me.aViewRegistry_VATNoPay.ImageName = "document_pinned"
        Me.aViewRegistry_VATNoPay.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewRegistry_VATNoPay.TargetViewId = "VATReport_VATReportNoPayDetail_ListView"
        Me.aViewRegistry_VATNoPay.ToolTip = Nothing
        '
        'aVATReportPrint
        '
        Me.aVATReportPrint.Caption = "Print document"
        Me.aVATReportPrint.Category = "View"
        Me.aVATReportPrint.ConfirmationMessage = Nothing
        Me.aVATReportPrint.Id = "aVATReportPrint"
        Me.aVATReportPrint.ImageName = "Action_Printing_Print"
        Me.aVATReportPrint.TargetViewId = "VATReport_DetailView"
        Me.aVATReportPrint.ToolTip = Nothing
        '
        'aViewAttachments_VATNoPay
        '
        Me.aViewAttachments_VATNoPay.Caption = "View attachments"
        Me.aViewAttachments_VATNoPay.ConfirmationMessage = Nothing
        Me.aViewAttachments_VATNoPay.Id = "aViewAttachments_VATNoPay"
        Me.aViewAttachments_VATNoPay.ImageName = "printer_view"
        Me.aViewAttachments_VATNoPay.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewAttachments_VATNoPay.TargetViewId = "VATReport_VATReportNoPayDetail_ListView"
        Me.aViewAttachments_VATNoPay.ToolTip = Nothing
        '
        'aVATClosePreviewPDF
        '
        Me.aVATClosePreviewPDF.Caption = "Preview PDF"
        Me.aVATClosePreviewPDF.ConfirmationMessage = Nothing
        Me.aVATClosePreviewPDF.Id = "aVATClosePreviewPDF"
        Me.aVATClosePreviewPDF.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aVATClosePreviewPDF.TargetObjectsCriteria = "isnull(GLClosingTime)=False"
        Me.aVATClosePreviewPDF.TargetObjectType = GetType(VATReport)
        Me.aVATClosePreviewPDF.ToolTip = Nothing
        '
        'aVATCloseBack
        '
        Me.aVATCloseBack.Caption = "VAT Close Back"
        Me.aVATCloseBack.ConfirmationMessage = "Do you want to execute command ?"
        Me.aVATCloseBack.Id = "aVATCloseBack"
        Me.aVATCloseBack.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aVATCloseBack.TargetObjectType = GetType(VATReport)
        Me.aVATCloseBack.ToolTip = Nothing
        '
        'aVATClose
        '
        Me.aVATClose.Caption = "VAT Close"
        Me.aVATClose.ConfirmationMessage = "Do you want to execute command ?"
        Me.aVATClose.Id = "aVATClose"
        Me.aVATClose.TargetObjectType = GetType(VATReport)
        Me.aVATClose.ToolTip = Nothing
        '
        'aGenerateVATCompare
        '
        Me.aGenerateVATCompare.Caption = "aGenerate VATCompare"
        Me.aGenerateVATCompare.ConfirmationMessage = Nothing
        Me.aGenerateVATCompare.Id = "aGenerateVATCompare"
        Me.aGenerateVATCompare.TargetObjectType = GetType(VATCompare)
        Me.aGenerateVATCompare.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aGenerateVATCompare.ToolTip = Nothing
        Me.aGenerateVATCompare.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aViewAttachments_VATCompareDetail
        '
        Me.aViewAttachments_VATCompareDetail.Caption = "View attachments"
        Me.aViewAttachments_VATCompareDetail.ConfirmationMessage = Nothing
        Me.aViewAttachments_VATCompareDetail.Id = "aViewAttachments_VATCompareDetail"
        Me.aViewAttachments_VATCompareDetail.ImageName = "printer_view"
        Me.aViewAttachments_VATCompareDetail.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewAttachments_VATCompareDetail.TargetObjectType = GetType(VATCompareDetail)
        Me.aViewAttachments_VATCompareDetail.TargetViewId = ""
        Me.aViewAttachments_VATCompareDetail.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aViewAttachments_VATCompareDetail.ToolTip = Nothing
        Me.aViewAttachments_VATCompareDetail.TypeOfView = GetType(DevExpress.ExpressApp.ListView)

    End Sub
    ''' <summary>
    ''' WithEvents lets handlers bind to these actions with Handles clauses.
    ''' </summary>
    Friend WithEvents aGenerateVATReport As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewRegistry_VAT As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewAttachments_VAT As DevExpress.ExpressApp.Actions.SimpleAction
    ''' <summary>
    ''' The NoPay registry and attachment actions target the no-pay detail list view, while the two
    ''' actions above target the regular detail list view.
    ''' </summary>
    Friend WithEvents aViewRegistry_VATNoPay As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aVATReportPrint As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewAttachments_VATNoPay As DevExpress.ExpressApp.Actions.SimpleAction
    ''' <summary>
    ''' Enabled only for a single selected VATReport whose GLClosingTime is set, per
    ''' TargetObjectsCriteria.
    ''' </summary>
    Friend WithEvents aVATClosePreviewPDF As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aVATCloseBack As DevExpress.ExpressApp.Actions.SimpleAction
    ''' <summary>
    ''' Unlike the close-back action, no single-object selection rule is set here.
    ''' </summary>
    Friend WithEvents aVATClose As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGenerateVATCompare As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewAttachments_VATCompareDetail As DevExpress.ExpressApp.Actions.SimpleAction
End Class

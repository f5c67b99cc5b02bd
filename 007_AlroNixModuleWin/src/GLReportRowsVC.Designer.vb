<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GLReportRowsVC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    'Control overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.aViewPivotDetail = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewRegistry_GLReportRows = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewAttacments_GLReportRows = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGLReportRows_ChangeParam = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aGLReportRows_DivideRows = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aViewPivotDetail_2 = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewPCID_GLReportRows = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewPivotDetail_3 = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewRegistry_GLReportRowsCostHolder = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewAttacments_GLReportRowsCostHolder = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewPCID_GLReportRowsCostHolder = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aDivide_GLReportRowsCostHolder = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aViewPivotDetail
        '
        Me.aViewPivotDetail.Caption = "aView Pivot Detail"
        Me.aViewPivotDetail.ConfirmationMessage = Nothing
        Me.aViewPivotDetail.Id = "aViewPivotDetail"
        Me.aViewPivotDetail.ImageName = Nothing
        Me.aViewPivotDetail.Shortcut = Nothing
        Me.aViewPivotDetail.Tag = Nothing
        Me.aViewPivotDetail.TargetObjectsCriteria = Nothing
        Me.aViewPivotDetail.TargetObjectType = GetType(AlroNix.Module.GLReportRows)
        Me.aViewPivotDetail.TargetViewId = "GLReport_GLReportRows_ListView_Pivot"
        Me.aViewPivotDetail.ToolTip = Nothing
        Me.aViewPivotDetail.TypeOfView = Nothing
        '
        'aViewRegistry_GLReportRows
        '
        Me.aViewRegistry_GLReportRows.Caption = "View registry"
        Me.aViewRegistry_GLReportRows.ConfirmationMessage = Nothing
        Me.aViewRegistry_GLReportRows.Id = "aViewRegistry_GLReportRows"
        Me.aViewRegistry_GLReportRows.ImageName = "document_pinned"
        Me.aViewRegistry_GLReportRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewRegistry_GLReportRows.Shortcut = Nothing
        Me.aViewRegistry_GLReportRows.Tag = Nothing
        Me.aViewRegistry_GLReportRows.TargetObjectsCriteria = Nothing
        Me.aViewRegistry_GLReportRows.TargetObjectType = GetType(AlroNix.Module.GLReportRows)
        Me.aViewRegistry_GLReportRows.TargetViewId = ""
        Me.aViewRegistry_GLReportRows.ToolTip = Nothing
        Me.aViewRegistry_GLReportRows.TypeOfView = Nothing
        '
        'aViewAttacments_GLReportRows
        '
        Me.aViewAttacments_GLReportRows.Caption = "View registry"
        Me.aViewAttacments_GLReportRows.ConfirmationMessage = Nothing
        Me.aViewAttacments_GLReportRows.Id = "aViewAttacments_GLReportRows"
        Me.aViewAttacments_GLReportRows.ImageName = "document_pinned"
        Me.aViewAttacments_GLReportRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewAttacments_GLReportRows.Shortcut = Nothing
        Me.aViewAttacments_GLReportRows.Tag = Nothing
        Me.aViewAttacments_GLReportRows.TargetObjectsCriteria = Nothing
        Me.aViewAttacments_GLReportRows.TargetObjectType = GetType(AlroNix.Module.GLReportRows)
        Me.aViewAttacments_GLReportRows.TargetViewId = ""
        Me.aViewAttacments_GLReportRows.ToolTip = Nothing
        Me.aViewAttacments_GLReportRows.TypeOfView = Nothing
        '
        'aGLReportRows_ChangeParam
        '
        Me.aGLReportRows_ChangeParam.AcceptButtonCaption = Nothing
        Me.aGLReportRows_ChangeParam.CancelButtonCaption = Nothing
        Me.aGLReportRows_ChangeParam.Caption = "Change parameters"
        Me.aGLReportRows_ChangeParam.ConfirmationMessage = Nothing
        Me.aGLReportRows_ChangeParam.Id = "aGLReportRows_ChangeParam"
        Me.aGLReportRows_ChangeParam.ImageName = "index_preferences"
        Me.aGLReportRows_ChangeParam.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aGLReportRows_ChangeParam.Shortcut = Nothing
        Me.aGLReportRows_ChangeParam.Tag = Nothing
        Me.aGLReportRows_ChangeParam.TargetObjectsCriteria = Nothing
        Me.aGLReportRows_ChangeParam.TargetObjectType = GetType(AlroNix.Module.GLReportRows)
        Me.aGLReportRows_ChangeParam.TargetViewId = ""
        Me.aGLReportRows_ChangeParam.ToolTip = Nothing
        Me.aGLReportRows_ChangeParam.TypeOfView = Nothing
        '
        'aGLReportRows_DivideRows
        '
        Me.aGLReportRows_DivideRows.AcceptButtonCaption = Nothing
        Me.aGLReportRows_DivideRows.CancelButtonCaption = Nothing
        Me.aGLReportRows_DivideRows.Caption = "Divide rows"
        Me.aGLReportRows_DivideRows.Category = "Edit"
        Me.aGLReportRows_DivideRows.ConfirmationMessage = Nothing
        Me.aGLReportRows_DivideRows.Id = "aGLReportRows_DivideRows"
        Me.aGLReportRows_DivideRows.ImageName = "row_add_after"
        Me.aGLReportRows_DivideRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aGLReportRows_DivideRows.Shortcut = Nothing
        Me.aGLReportRows_DivideRows.Tag = Nothing
        Me.aGLReportRows_DivideRows.TargetObjectsCriteria = Nothing
        Me.aGLReportRows_DivideRows.TargetObjectType = GetType(AlroNix.Module.GLReportRows)
        Me.aGLReportRows_DivideRows.TargetViewId = ""
        Me.aGLReportRows_DivideRows.ToolTip = Nothing
        Me.aGLReportRows_DivideRows.TypeOfView = Nothing
        '
        'aViewPivotDetail_2
        '
        Me.aViewPivotDetail_2.Caption = "aViewPivotDetail_2"
        Me.aViewPivotDetail_2.ConfirmationMessage = Nothing
        Me.aViewPivotDetail_2.Id = "aViewPivotDetail_2"
        Me.aViewPivotDetail_2.ImageName = Nothing
        Me.aViewPivotDetail_2.Shortcut = Nothing
        Me.aViewPivotDetail_2.Tag = Nothing
        Me.aViewPivotDetail_2.TargetObjectsCriteria = Nothing
        Me.aViewPivotDetail_2.TargetObjectType = GetType(AlroNix.Module.GLReportRows)
        Me.aViewPivotDetail_2.TargetViewId = "GLReport_GLReportRows_ListView_Pivot_2"
        Me.aViewPivotDetail_2.ToolTip = Nothing
        Me.aViewPivotDetail_2.TypeOfView = Nothing
        '
        'aViewPCID_GLReportRows
        '
        Me.aViewPCID_GLReportRows.Caption = "aViewPCIDGroup"
        Me.aViewPCID_GLReportRows.ConfirmationMessage = Nothing
        Me.aViewPCID_GLReportRows.Id = "aViewPCID_GLReportRows"
        Me.aViewPCID_GLReportRows.ImageName = Nothing
        Me.aViewPCID_GLReportRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewPCID_GLReportRows.Shortcut = Nothing
        Me.aViewPCID_GLReportRows.Tag = Nothing
        Me.aViewPCID_GLReportRows.TargetObjectsCriteria = Nothing
        Me.aViewPCID_GLReportRows.TargetObjectType = GetType(AlroNix.Module.GLReportRows)
        Me.aViewPCID_GLReportRows.TargetViewId = ""
        Me.aViewPCID_GLReportRows.ToolTip = Nothing
        Me.aViewPCID_GLReportRows.TypeOfView = Nothing
        '
        'aViewPivotDetail_3
        '
        Me.aViewPivotDetail_3.Caption = "aViewPivotDetail_3"
        Me.aViewPivotDetail_3.ConfirmationMessage = Nothing
        Me.aViewPivotDetail_3.Id = "aViewPivotDetail_3"
        Me.aViewPivotDetail_3.ImageName = Nothing
        Me.aViewPivotDetail_3.Shortcut = Nothing
        Me.aViewPivotDetail_3.Tag = Nothing
        Me.aViewPivotDetail_3.TargetObjectsCriteria = Nothing
        Me.aViewPivotDetail_3.TargetObjectType = GetType(AlroNix.Module.GLReportRowsCostHolder)
        Me.aViewPivotDetail_3.TargetViewId = "GLReport_GLReportRowsCostHolder_ListView_PivotGrid"
        Me.aViewPivotDetail_3.ToolTip = Nothing
        Me.aViewPivotDetail_3.TypeOfView = Nothing
        '
        'aViewRegistry_GLReportRowsCostHolder
        '
        Me.aViewRegistry_GLReportRowsCostHolder.Caption = "View registry"
        Me.aViewRegistry_GLReportRowsCostHolder.ConfirmationMessage = Nothing
        Me.aViewRegistry_GLReportRowsCostHolder.Id = "aViewRegistry_GLReportRowsCostHolder"
        Me.aViewRegistry_GLReportRowsCostHolder.ImageName = "document_pinned"
        Me.aViewRegistry_GLReportRowsCostHolder.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewRegistry_GLReportRowsCostHolder.Shortcut = Nothing
        Me.aViewRegistry_GLReportRowsCostHolder.Tag = Nothing
        Me.aViewRegistry_GLReportRowsCostHolder.TargetObjectsCriteria = Nothing
        Me.aViewRegistry_GLReportRowsCostHolder.TargetObjectType = GetType(AlroNix.Module.GLReportRowsCostHolder)
        Me.aViewRegistry_GLReportRowsCostHolder.TargetViewId = ""
        Me.aViewRegistry_GLReportRowsCostHolder.ToolTip = Nothing
        Me.aViewRegistry_GLReportRowsCostHolder.TypeOfView = Nothing
        '
        'aViewAttacments_GLReportRowsCostHolder
        '
        Me.aViewAttacments_GLReportRowsCostHolder.Caption = "View atachments"
        Me.aViewAttacments_GLReportRowsCostHolder.ConfirmationMessage = Nothing
        Me.aViewAttacments_GLReportRowsCostHolder.Id = "aViewAttacments_GLReportRowsCostHolder"
        Me.aViewAttacments_GLReportRowsCostHolder.ImageName = "document_pinned"
        Me.aViewAttacments_GLReportRowsCostHolder.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewAttacments_GLReportRowsCostHolder.Shortcut = Nothing
        Me.aViewAttacments_GLReportRowsCostHolder.Tag = Nothing
        Me.aViewAttacments_GLReportRowsCostHolder.TargetObjectsCriteria = Nothing
        Me.aViewAttacments_GLReportRowsCostHolder.TargetObjectType = GetType(AlroNix.Module.GLReportRowsCostHolder)
        Me.aViewAttacments_GLReportRowsCostHolder.TargetViewId = ""
        Me.aViewAttacments_GLReportRowsCostHolder.ToolTip = Nothing
        Me.aViewAttacments_GLReportRowsCostHolder.TypeOfView = Nothing
        '
        'aViewPCID_GLReportRowsCostHolder
        '
        Me.aViewPCID_GLReportRowsCostHolder.Caption = "aViewPCIDGroup"
        Me.aViewPCID_GLReportRowsCostHolder.ConfirmationMessage = Nothing
        Me.aViewPCID_GLReportRowsCostHolder.Id = "aViewPCID_GLReportRowsCostHolder"
        Me.aViewPCID_GLReportRowsCostHolder.ImageName = Nothing
        Me.aViewPCID_GLReportRowsCostHolder.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewPCID_GLReportRowsCostHolder.Shortcut = Nothing
        Me.aViewPCID_GLReportRowsCostHolder.Tag = Nothing
        Me.aViewPCID_GLReportRowsCostHolder.TargetObjectsCriteria = Nothing
        Me.aViewPCID_GLReportRowsCostHolder.TargetObjectType = GetType(AlroNix.Module.GLReportRowsCostHolder)
        Me.aViewPCID_GLReportRowsCostHolder.TargetViewId = ""
        Me.aViewPCID_GLReportRowsCostHolder.ToolTip = Nothing
        Me.aViewPCID_GLReportRowsCostHolder.TypeOfView = Nothing
        '
        'aDivide_GLReportRowsCostHolder
        '
        Me.aDivide_GLReportRowsCostHolder.AcceptButtonCaption = Nothing
        Me.aDivide_GLReportRowsCostHolder.CancelButtonCaption = Nothing
        Me.aDivide_GLReportRowsCostHolder.Caption = "aDivide_GLReportRowsCostHolder"
        Me.aDivide_GLReportRowsCostHolder.ConfirmationMessage = Nothing
        Me.aDivide_GLReportRowsCostHolder.Id = "aDivide_GLReportRowsCostHolder"
        Me.aDivide_GLReportRowsCostHolder.ImageName = Nothing
        Me.aDivide_GLReportRowsCostHolder.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aDivide_GLReportRowsCostHolder.Shortcut = Nothing
        Me.aDivide_GLReportRowsCostHolder.Tag = Nothing
        Me.aDivide_GLReportRowsCostHolder.TargetObjectsCriteria = Nothing
        Me.aDivide_GLReportRowsCostHolder.TargetObjectType = GetType(AlroNix.Module.GLReportRowsCostHolder)
        Me.aDivide_GLReportRowsCostHolder.TargetViewId = Nothing
        Me.aDivide_GLReportRowsCostHolder.ToolTip = Nothing
        Me.aDivide_GLReportRowsCostHolder.TypeOfView = Nothing

    End Sub
    Friend WithEvents aViewPivotDetail As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewRegistry_GLReportRows As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewAttacments_GLReportRows As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGLReportRows_ChangeParam As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aGLReportRows_DivideRows As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aViewPivotDetail_2 As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewPCID_GLReportRows As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewPivotDetail_3 As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewRegistry_GLReportRowsCostHolder As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewAttacments_GLReportRowsCostHolder As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewPCID_GLReportRowsCostHolder As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aDivide_GLReportRowsCostHolder As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class

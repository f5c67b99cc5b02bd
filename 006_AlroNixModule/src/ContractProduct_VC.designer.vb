<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ContractProduct_VC
    Inherits DevExpress.ExpressApp.ViewController

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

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
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aTotable_ConProd_Receivables = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aTotable_ConProd_Payabels = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aBackToRowEdit_ConProd_Receivables = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aBackToRowEdit_ConProd_Payabels = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aTotableD_ConProd_Payabels = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aDown_ContractProductRows = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aUp_ContractProductRows = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aNewContractProductHeader = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aFinalizeContractProduct = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aSendBackToEditContractProduct = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aTotableD_ConProd_Receivables = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aPrintContractProduct = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aTotable_ConProd_Receivables
        '
        Me.aTotable_ConProd_Receivables.Caption = "Add row"
        Me.aTotable_ConProd_Receivables.Category = "aTotable_ConProd_Receivables"
        Me.aTotable_ConProd_Receivables.ConfirmationMessage = Nothing
        Me.aTotable_ConProd_Receivables.Id = "aTotable_ConProd_Receivables"
        Me.aTotable_ConProd_Receivables.ImageName = "table_add"
        Me.aTotable_ConProd_Receivables.Shortcut = Nothing
        Me.aTotable_ConProd_Receivables.Tag = Nothing
        Me.aTotable_ConProd_Receivables.TargetObjectsCriteria = Nothing
        Me.aTotable_ConProd_Receivables.TargetViewId = ""
        Me.aTotable_ConProd_Receivables.ToolTip = Nothing
        Me.aTotable_ConProd_Receivables.TypeOfView = Nothing
        '
        'aTotable_ConProd_Payabels
        '
        Me.aTotable_ConProd_Payabels.Caption = "Add row"
        Me.aTotable_ConProd_Payabels.Category = "aTotable_ConProd_Payabels"
        Me.aTotable_ConProd_Payabels.ConfirmationMessage = Nothing
        Me.aTotable_ConProd_Payabels.Id = "aTotable_ConProd_Payabels"
        Me.aTotable_ConProd_Payabels.ImageName = "table_add"
        Me.aTotable_ConProd_Payabels.Shortcut = Nothing
        Me.aTotable_ConProd_Payabels.Tag = Nothing
        Me.aTotable_ConProd_Payabels.TargetObjectsCriteria = Nothing
        Me.aTotable_ConProd_Payabels.TargetViewId = ""
        Me.aTotable_ConProd_Payabels.ToolTip = Nothing
        Me.aTotable_ConProd_Payabels.TypeOfView = Nothing
        '
        'aBackToRowEdit_ConProd_Receivables
        '
        Me.aBackToRowEdit_ConProd_Receivables.Caption = "Edit row"
        Me.aBackToRowEdit_ConProd_Receivables.Category = "aBackToRowEdit_ConProd_Receivables"
        Me.aBackToRowEdit_ConProd_Receivables.ConfirmationMessage = Nothing
        Me.aBackToRowEdit_ConProd_Receivables.Id = "aBackToRowEdit_ConProd_Receivables"
        Me.aBackToRowEdit_ConProd_Receivables.ImageName = "table_refresh"
        Me.aBackToRowEdit_ConProd_Receivables.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aBackToRowEdit_ConProd_Receivables.Shortcut = Nothing
        Me.aBackToRowEdit_ConProd_Receivables.Tag = Nothing
        Me.aBackToRowEdit_ConProd_Receivables.TargetObjectsCriteria = Nothing
        Me.aBackToRowEdit_ConProd_Receivables.TargetViewId = ""
        Me.aBackToRowEdit_ConProd_Receivables.ToolTip = Nothing
        Me.aBackToRowEdit_ConProd_Receivables.TypeOfView = GetType(DevExpress.ExpressApp.View)
        '
        'aBackToRowEdit_ConProd_Payabels
        '
        Me.aBackToRowEdit_ConProd_Payabels.Caption = "Edit row"
        Me.aBackToRowEdit_ConProd_Payabels.Category = "aBackToRowEdit_ConProd_Payabels"
        Me.aBackToRowEdit_ConProd_Payabels.ConfirmationMessage = Nothing
        Me.aBackToRowEdit_ConProd_Payabels.Id = "aBackToRowEdit_ConProd_Payabels"
        Me.aBackToRowEdit_ConProd_Payabels.ImageName = "table_refresh"
        Me.aBackToRowEdit_ConProd_Payabels.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aBackToRowEdit_ConProd_Payabels.Shortcut = Nothing
        Me.aBackToRowEdit_ConProd_Payabels.Tag = Nothing
        Me.aBackToRowEdit_ConProd_Payabels.TargetObjectsCriteria = Nothing
        Me.aBackToRowEdit_ConProd_Payabels.TargetViewId = ""
        Me.aBackToRowEdit_ConProd_Payabels.ToolTip = Nothing
        Me.aBackToRowEdit_ConProd_Payabels.TypeOfView = GetType(DevExpress.ExpressApp.View)
        '
        'aTotableD_ConProd_Payabels
        '
        Me.aTotableD_ConProd_Payabels.Caption = "Delete row"
        Me.aTotableD_ConProd_Payabels.Category = "aTotableD_ConProd_Payabels"
        Me.aTotableD_ConProd_Payabels.ConfirmationMessage = Nothing
        Me.aTotableD_ConProd_Payabels.Id = "aTotableD_ConProd_Payabels"
        Me.aTotableD_ConProd_Payabels.ImageName = "table_delete"
        Me.aTotableD_ConProd_Payabels.Shortcut = Nothing
        Me.aTotableD_ConProd_Payabels.Tag = Nothing
        Me.aTotableD_ConProd_Payabels.TargetObjectsCriteria = Nothing
        Me.aTotableD_ConProd_Payabels.TargetViewId = ""
        Me.aTotableD_ConProd_Payabels.ToolTip = Nothing
        Me.aTotableD_ConProd_Payabels.TypeOfView = Nothing
        '
        'aDown_ContractProductRows
        '
        Me.aDown_ContractProductRows.Caption = "Down"
        Me.aDown_ContractProductRows.Category = "RecordsNavigation"
        Me.aDown_ContractProductRows.ConfirmationMessage = Nothing
        Me.aDown_ContractProductRows.Id = "aDown_ContractProductRows"
        Me.aDown_ContractProductRows.ImageName = "arrow_down_green"
        Me.aDown_ContractProductRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aDown_ContractProductRows.Shortcut = Nothing
        Me.aDown_ContractProductRows.Tag = Nothing
        Me.aDown_ContractProductRows.TargetObjectsCriteria = Nothing
        Me.aDown_ContractProductRows.TargetViewId = Nothing
        Me.aDown_ContractProductRows.ToolTip = Nothing
        Me.aDown_ContractProductRows.TypeOfView = Nothing
        '
        'aUp_ContractProductRows
        '
        Me.aUp_ContractProductRows.Caption = "Up"
        Me.aUp_ContractProductRows.Category = "RecordsNavigation"
        Me.aUp_ContractProductRows.ConfirmationMessage = Nothing
        Me.aUp_ContractProductRows.Id = "aUp_ContractProductRows"
        Me.aUp_ContractProductRows.ImageName = "arrow_up_green"
        Me.aUp_ContractProductRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aUp_ContractProductRows.Shortcut = Nothing
        Me.aUp_ContractProductRows.Tag = Nothing
        Me.aUp_ContractProductRows.TargetObjectsCriteria = Nothing
        Me.aUp_ContractProductRows.TargetViewId = Nothing
        Me.aUp_ContractProductRows.ToolTip = Nothing
        Me.aUp_ContractProductRows.TypeOfView = Nothing
        '
        'aNewContractProductHeader
        '
        Me.aNewContractProductHeader.AcceptButtonCaption = Nothing
        Me.aNewContractProductHeader.CancelButtonCaption = Nothing
        Me.aNewContractProductHeader.Caption = "New Contract Product Header"
        Me.aNewContractProductHeader.Category = "ObjectsCreation"
        Me.aNewContractProductHeader.ConfirmationMessage = Nothing
        Me.aNewContractProductHeader.Id = "aNewContractProductHeader"
        Me.aNewContractProductHeader.ImageName = Nothing
        Me.aNewContractProductHeader.Shortcut = Nothing
        Me.aNewContractProductHeader.Tag = Nothing
        Me.aNewContractProductHeader.TargetObjectsCriteria = Nothing
        Me.aNewContractProductHeader.TargetViewId = Nothing
        Me.aNewContractProductHeader.ToolTip = Nothing
        Me.aNewContractProductHeader.TypeOfView = Nothing
        '
        'aFinalizeContractProduct
        '
        Me.aFinalizeContractProduct.Caption = "Finalize Contract Product"
        Me.aFinalizeContractProduct.Category = "Edit"
        Me.aFinalizeContractProduct.ConfirmationMessage = Nothing
        Me.aFinalizeContractProduct.Id = "aFinalizeContractProduct"
        Me.aFinalizeContractProduct.ImageName = Nothing
        Me.aFinalizeContractProduct.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aFinalizeContractProduct.Shortcut = Nothing
        Me.aFinalizeContractProduct.Tag = Nothing
        Me.aFinalizeContractProduct.TargetObjectsCriteria = "State in (0)"
        Me.aFinalizeContractProduct.TargetViewId = Nothing
        Me.aFinalizeContractProduct.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aFinalizeContractProduct.ToolTip = Nothing
        Me.aFinalizeContractProduct.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aSendBackToEditContractProduct
        '
        Me.aSendBackToEditContractProduct.Caption = "SendBackToEditContractProduct"
        Me.aSendBackToEditContractProduct.Category = "Edit"
        Me.aSendBackToEditContractProduct.ConfirmationMessage = Nothing
        Me.aSendBackToEditContractProduct.Id = "aSendBackToEditContractProduct"
        Me.aSendBackToEditContractProduct.ImageName = Nothing
        Me.aSendBackToEditContractProduct.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aSendBackToEditContractProduct.Shortcut = Nothing
        Me.aSendBackToEditContractProduct.Tag = Nothing
        Me.aSendBackToEditContractProduct.TargetObjectsCriteria = "State in (1)"
        Me.aSendBackToEditContractProduct.TargetViewId = Nothing
        Me.aSendBackToEditContractProduct.ToolTip = Nothing
        Me.aSendBackToEditContractProduct.TypeOfView = Nothing
        '
        'aTotableD_ConProd_Receivables
        '
        Me.aTotableD_ConProd_Receivables.AcceptButtonCaption = Nothing
        Me.aTotableD_ConProd_Receivables.CancelButtonCaption = Nothing
        Me.aTotableD_ConProd_Receivables.Caption = "aTotableD_ConProd_Receivables"
        Me.aTotableD_ConProd_Receivables.Category = "aTotableD_ConProd_Receivables"
        Me.aTotableD_ConProd_Receivables.ConfirmationMessage = Nothing
        Me.aTotableD_ConProd_Receivables.Id = "aTotableD_ConProd_Receivables"
        Me.aTotableD_ConProd_Receivables.ImageName = "table_delete"
        Me.aTotableD_ConProd_Receivables.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aTotableD_ConProd_Receivables.Shortcut = Nothing
        Me.aTotableD_ConProd_Receivables.Tag = Nothing
        Me.aTotableD_ConProd_Receivables.TargetObjectsCriteria = Nothing
        Me.aTotableD_ConProd_Receivables.TargetViewId = Nothing
        Me.aTotableD_ConProd_Receivables.ToolTip = Nothing
        Me.aTotableD_ConProd_Receivables.TypeOfView = Nothing
        '
        'aPrintContractProduct
        '
        Me.aPrintContractProduct.Caption = "aPrint Contract Product"
        Me.aPrintContractProduct.ConfirmationMessage = Nothing
        Me.aPrintContractProduct.Id = "aPrintContractProduct"
        Me.aPrintContractProduct.ImageName = Nothing
        Me.aPrintContractProduct.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aPrintContractProduct.Shortcut = Nothing
        Me.aPrintContractProduct.Tag = Nothing
        Me.aPrintContractProduct.TargetObjectsCriteria = Nothing
        Me.aPrintContractProduct.TargetObjectType = GetType(Global.AlroNix.Module.ContractProductHeader)
        Me.aPrintContractProduct.TargetViewId = Nothing
        Me.aPrintContractProduct.ToolTip = Nothing
        Me.aPrintContractProduct.TypeOfView = Nothing

    End Sub
    Friend WithEvents aTotable_ConProd_Receivables As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aTotable_ConProd_Payabels As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aBackToRowEdit_ConProd_Receivables As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aBackToRowEdit_ConProd_Payabels As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aTotableD_ConProd_Payabels As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aDown_ContractProductRows As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aUp_ContractProductRows As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aNewContractProductHeader As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aFinalizeContractProduct As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aSendBackToEditContractProduct As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aTotableD_ConProd_Receivables As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aPrintContractProduct As DevExpress.ExpressApp.Actions.SimpleAction

End Class

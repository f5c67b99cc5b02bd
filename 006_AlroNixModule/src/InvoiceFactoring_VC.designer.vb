Partial Class InvoiceFactoring_VC
    Inherits DevExpress.ExpressApp.ViewController

    'Required by the Visual Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Visual Component Designer
    'It can be modified using the Visual Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Visual Component Designer support
        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Visual Component Designer
    'It can be modified using the Visual Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.aFactoringSet = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aFactoringSendToBank = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(components)
        Me.aFactoringBackFromBank = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aFactoringCreate = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(components)
        Me.aFactoringDestroy = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aFactoringSendToBankPrintPreview = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        '
        'aFactoringSet
        '
        Me.aFactoringSet.Caption = "aFactoring Set"
        Me.aFactoringSet.Category = "RecordEdit"
        Me.aFactoringSet.ConfirmationMessage = Nothing
        Me.aFactoringSet.Id = "aFactoringSet"
        Me.aFactoringSet.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aFactoringSet.TargetViewId = "InvoiceHeader_ListView"
        Me.aFactoringSet.ToolTip = Nothing
        '
        'aFactoringSendToBank
        '
        Me.aFactoringSendToBank.AcceptButtonCaption = Nothing
        Me.aFactoringSendToBank.CancelButtonCaption = Nothing
        Me.aFactoringSendToBank.Caption = "aFactoring Send To Bank"
        Me.aFactoringSendToBank.Category = "RecordEdit"
        Me.aFactoringSendToBank.ConfirmationMessage = Nothing
        Me.aFactoringSendToBank.Id = "aFactoringSendToBank"
        Me.aFactoringSendToBank.TargetViewId = "InvoiceHeader_ListView_Factoring_Not_Send"
        Me.aFactoringSendToBank.ToolTip = Nothing
        '
        'aFactoringBackFromBank
        '
        Me.aFactoringBackFromBank.Caption = "aFactoring Back From Bank"
        Me.aFactoringBackFromBank.Category = "RecordEdit"
        Me.aFactoringBackFromBank.ConfirmationMessage = Nothing
        Me.aFactoringBackFromBank.Id = "aFactoringBackFromBank"
        Me.aFactoringBackFromBank.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aFactoringBackFromBank.TargetViewId = "InvoiceFactoringBank_ListView"
        Me.aFactoringBackFromBank.ToolTip = Nothing
        '
        'aFactoringCreate
        '
        Me.aFactoringCreate.AcceptButtonCaption = Nothing
        Me.aFactoringCreate.CancelButtonCaption = Nothing
        Me.aFactoringCreate.Caption = "aFactoring Create"
        Me.aFactoringCreate.Category = "ObjectsCreation"
        Me.aFactoringCreate.ConfirmationMessage = Nothing
        Me.aFactoringCreate.Id = "aFactoringCreate"
        Me.aFactoringCreate.TargetViewId = "InvoiceHeader_ListView_Factoring_Sended"
        Me.aFactoringCreate.ToolTip = Nothing
        '
        'aFactoringDestroy
        '
        Me.aFactoringDestroy.Caption = "aFactoring Destroy"
        Me.aFactoringDestroy.Category = "ObjectsCreation"
        Me.aFactoringDestroy.ConfirmationMessage = Nothing
        Me.aFactoringDestroy.Id = "aFactoringDestroy"
        Me.aFactoringDestroy.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aFactoringDestroy.TargetViewId = "InvoiceFactoringHeader_ListView"
        Me.aFactoringDestroy.ToolTip = Nothing
        '
        'aFactoringSendToBankPrintPreview
        '
        Me.aFactoringSendToBankPrintPreview.Caption = "aFactoring Send To Bank Print Preview"
        Me.aFactoringSendToBankPrintPreview.Category = "View"
        Me.aFactoringSendToBankPrintPreview.ConfirmationMessage = Nothing
        Me.aFactoringSendToBankPrintPreview.Id = "aFactoringSendToBankPrintPreview"
        Me.aFactoringSendToBankPrintPreview.ImageName = "Action_Printing_Print"
        Me.aFactoringSendToBankPrintPreview.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aFactoringSendToBankPrintPreview.TargetObjectType = GetType(AlroNix.Module.InvoiceFactoringBank)
        Me.aFactoringSendToBankPrintPreview.TargetViewType = DevExpress.ExpressApp.ViewType.Any
        Me.aFactoringSendToBankPrintPreview.ToolTip = Nothing
        Me.aFactoringSendToBankPrintPreview.TypeOfView = GetType(DevExpress.ExpressApp.ObjectView)

    End Sub
    Friend WithEvents aFactoringSet As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFactoringSendToBank As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aFactoringBackFromBank As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFactoringCreate As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aFactoringDestroy As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFactoringSendToBankPrintPreview As DevExpress.ExpressApp.Actions.SimpleAction
End Class

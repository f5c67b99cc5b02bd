Partial Class SOLLADORTelecomVC
    Inherits DevExpress.ExpressApp.ViewController

    'SOLLADORTelecomVC overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aSOLLADORTelecomImports = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aSOLLADORCreateInvoice = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aFinalizeInvoices = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aPrintInvoices = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aPrinttoPdfInvoices = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewOriginalWithAttachment = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aExportPDFtoOutputDirectory = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aSOLLADORTelecomImports
        '
        Me.aSOLLADORTelecomImports.Caption = "Imoprt from file"
        Me.aSOLLADORTelecomImports.ConfirmationMessage = "Do you want to execute command ?"
        Me.aSOLLADORTelecomImports.Id = "aSOLLADORTelecomImports"
        Me.aSOLLADORTelecomImports.ImageName = "document_into"
        Me.aSOLLADORTelecomImports.Shortcut = Nothing
        Me.aSOLLADORTelecomImports.Tag = Nothing
        Me.aSOLLADORTelecomImports.TargetObjectsCriteria = Nothing
        Me.aSOLLADORTelecomImports.TargetViewId = "SOLLADORImportHeader_DetailView"
        Me.aSOLLADORTelecomImports.ToolTip = Nothing
        Me.aSOLLADORTelecomImports.TypeOfView = Nothing
        '
        'aSOLLADORCreateInvoice
        '
        Me.aSOLLADORCreateInvoice.AcceptButtonCaption = Nothing
        Me.aSOLLADORCreateInvoice.CancelButtonCaption = Nothing
        Me.aSOLLADORCreateInvoice.Caption = "Create invoice"
        Me.aSOLLADORCreateInvoice.ConfirmationMessage = Nothing
        Me.aSOLLADORCreateInvoice.Id = "aSOLLADORCreateInvoice"
        Me.aSOLLADORCreateInvoice.ImageName = "document_lock"
        Me.aSOLLADORCreateInvoice.Shortcut = Nothing
        Me.aSOLLADORCreateInvoice.Tag = Nothing
        Me.aSOLLADORCreateInvoice.TargetObjectsCriteria = Nothing
        Me.aSOLLADORCreateInvoice.TargetViewId = "SOLLADORImportHeader_DetailView"
        Me.aSOLLADORCreateInvoice.ToolTip = Nothing
        Me.aSOLLADORCreateInvoice.TypeOfView = Nothing
        '
        'aFinalizeInvoices
        '
        Me.aFinalizeInvoices.Caption = "aFinalize Invoices"
        Me.aFinalizeInvoices.Category = "ObjectsCreation"
        Me.aFinalizeInvoices.ConfirmationMessage = "Do you want to execute a command?"
        Me.aFinalizeInvoices.Id = "aFinalizeInvoices"
        Me.aFinalizeInvoices.ImageName = Nothing
        Me.aFinalizeInvoices.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aFinalizeInvoices.Shortcut = Nothing
        Me.aFinalizeInvoices.Tag = Nothing
        Me.aFinalizeInvoices.TargetObjectsCriteria = Nothing
        Me.aFinalizeInvoices.TargetViewId = "SOLLADORImportHeader_SOLLADORGeneratedInvoice_ListView"
        Me.aFinalizeInvoices.ToolTip = Nothing
        Me.aFinalizeInvoices.TypeOfView = GetType(DevExpress.ExpressApp.View)
        '
        'aPrintInvoices
        '
        Me.aPrintInvoices.Caption = "aPrint Invoices"
        Me.aPrintInvoices.Category = "ObjectsCreation"
        Me.aPrintInvoices.ConfirmationMessage = "Do you want to execute a command?"
        Me.aPrintInvoices.Id = "aPrintInvoices"
        Me.aPrintInvoices.ImageName = Nothing
        Me.aPrintInvoices.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aPrintInvoices.Shortcut = Nothing
        Me.aPrintInvoices.Tag = Nothing
        Me.aPrintInvoices.TargetObjectsCriteria = Nothing
        Me.aPrintInvoices.TargetViewId = "SOLLADORImportHeader_SOLLADORGeneratedInvoice_ListView"
        Me.aPrintInvoices.ToolTip = Nothing
        Me.aPrintInvoices.TypeOfView = Nothing
        '
        'aPrinttoPdfInvoices
        '
        Me.aPrinttoPdfInvoices.Caption = "aPrinttoPdfInvoices"
        Me.aPrinttoPdfInvoices.Category = "ObjectsCreation"
        Me.aPrinttoPdfInvoices.ConfirmationMessage = "Do you want to execute a command?"
        Me.aPrinttoPdfInvoices.Id = "aPrinttoPdfInvoices"
        Me.aPrinttoPdfInvoices.ImageName = Nothing
        Me.aPrinttoPdfInvoices.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aPrinttoPdfInvoices.Shortcut = Nothing
        Me.aPrinttoPdfInvoices.Tag = Nothing
        Me.aPrinttoPdfInvoices.TargetObjectsCriteria = Nothing
        Me.aPrinttoPdfInvoices.TargetViewId = "SOLLADORImportHeader_SOLLADORGeneratedInvoice_ListView"
        Me.aPrinttoPdfInvoices.ToolTip = Nothing
        Me.aPrinttoPdfInvoices.TypeOfView = Nothing
        '
        'aViewOriginalWithAttachment
        '
        Me.aViewOriginalWithAttachment.Caption = "aViewOriginalWithAttachment"
        Me.aViewOriginalWithAttachment.Category = "ObjectsCreation"
        Me.aViewOriginalWithAttachment.ConfirmationMessage = "Do you want to execute a command?"
        Me.aViewOriginalWithAttachment.Id = "aViewOriginalWithAttachment"
        Me.aViewOriginalWithAttachment.ImageName = Nothing
        Me.aViewOriginalWithAttachment.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewOriginalWithAttachment.Shortcut = Nothing
        Me.aViewOriginalWithAttachment.Tag = Nothing
        Me.aViewOriginalWithAttachment.TargetObjectsCriteria = Nothing
        Me.aViewOriginalWithAttachment.TargetViewId = "SOLLADORImportHeader_SOLLADORGeneratedInvoice_ListView"
        Me.aViewOriginalWithAttachment.ToolTip = Nothing
        Me.aViewOriginalWithAttachment.TypeOfView = Nothing
        '
        'aExportPDFtoOutputDirectory
        '
        Me.aExportPDFtoOutputDirectory.AcceptButtonCaption = Nothing
        Me.aExportPDFtoOutputDirectory.CancelButtonCaption = Nothing
        Me.aExportPDFtoOutputDirectory.Caption = "aExport PDFto Output Directory"
        Me.aExportPDFtoOutputDirectory.ConfirmationMessage = Nothing
        Me.aExportPDFtoOutputDirectory.Id = "aExportPDFtoOutputDirectory"
        Me.aExportPDFtoOutputDirectory.ImageName = Nothing
        Me.aExportPDFtoOutputDirectory.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aExportPDFtoOutputDirectory.Shortcut = Nothing
        Me.aExportPDFtoOutputDirectory.Tag = Nothing
        Me.aExportPDFtoOutputDirectory.TargetObjectsCriteria = Nothing
        Me.aExportPDFtoOutputDirectory.TargetViewId = "SOLLADORImportHeader_SOLLADORGeneratedInvoice_ListView"
        Me.aExportPDFtoOutputDirectory.ToolTip = Nothing
        Me.aExportPDFtoOutputDirectory.TypeOfView = Nothing

    End Sub

    Friend WithEvents aSOLLADORTelecomImports As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aSOLLADORCreateInvoice As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aFinalizeInvoices As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aPrintInvoices As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aPrinttoPdfInvoices As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewOriginalWithAttachment As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aExportPDFtoOutputDirectory As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class

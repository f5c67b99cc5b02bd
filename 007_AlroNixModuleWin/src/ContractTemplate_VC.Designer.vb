Partial Class ContractTemplate_VC
    Inherits AlroNix.Module.ContractTemplate_VC

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Friend WithEvents aContractTemplate_InsertDocVariable As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aContractTemplate_InsertAPCSheetDocVariable As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aInsertRTFText As DevExpress.ExpressApp.Actions.SimpleAction

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aContractTemplate_InsertDocVariable = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aContractTemplate_InsertAPCSheetDocVariable = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aInsertRTFText = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aContractTemplate_InsertDocVariable
        '
        Me.aContractTemplate_InsertDocVariable.Caption = "aContractTemplate_InsertDocVariable"
        Me.aContractTemplate_InsertDocVariable.Category = "aContractTemplate_InsertDocVariable"
        Me.aContractTemplate_InsertDocVariable.ConfirmationMessage = Nothing
        Me.aContractTemplate_InsertDocVariable.Id = "aContractTemplate_InsertDocVariable"
        Me.aContractTemplate_InsertDocVariable.ImageName = Nothing
        Me.aContractTemplate_InsertDocVariable.Shortcut = Nothing
        Me.aContractTemplate_InsertDocVariable.Tag = Nothing
        Me.aContractTemplate_InsertDocVariable.TargetObjectsCriteria = Nothing
        Me.aContractTemplate_InsertDocVariable.TargetObjectType = GetType(ContractTemplate)
        Me.aContractTemplate_InsertDocVariable.TargetViewId = Nothing
        Me.aContractTemplate_InsertDocVariable.ToolTip = Nothing
        Me.aContractTemplate_InsertDocVariable.TypeOfView = Nothing
        '
        'aContractTemplate_InsertAPCSheetDocVariable
        '
        Me.aContractTemplate_InsertAPCSheetDocVariable.Caption = "aContractTemplate_InsertAPCSheetDocVariable"
        Me.aContractTemplate_InsertAPCSheetDocVariable.Category = "aContractTemplate_InsertAPCSheetDocVariable"
        Me.aContractTemplate_InsertAPCSheetDocVariable.ConfirmationMessage = Nothing
        Me.aContractTemplate_InsertAPCSheetDocVariable.Id = "aContractTemplate_InsertAPCSheetDocVariable"
        Me.aContractTemplate_InsertAPCSheetDocVariable.ImageName = Nothing
        Me.aContractTemplate_InsertAPCSheetDocVariable.Shortcut = Nothing
        Me.aContractTemplate_InsertAPCSheetDocVariable.Tag = Nothing
        Me.aContractTemplate_InsertAPCSheetDocVariable.TargetObjectsCriteria = Nothing
        Me.aContractTemplate_InsertAPCSheetDocVariable.TargetObjectType = GetType(ContractTemplate)
        Me.aContractTemplate_InsertAPCSheetDocVariable.TargetViewId = Nothing
        Me.aContractTemplate_InsertAPCSheetDocVariable.ToolTip = Nothing
        Me.aContractTemplate_InsertAPCSheetDocVariable.TypeOfView = Nothing
        '
        'aInsertRTFText
        '
        Me.aInsertRTFText.Caption = "aInsert RTFText"
        Me.aInsertRTFText.Category = "aInsertRTFText"
        Me.aInsertRTFText.ConfirmationMessage = Nothing
        Me.aInsertRTFText.Id = "aInsertRTFText"
        Me.aInsertRTFText.ImageName = Nothing
        Me.aInsertRTFText.Shortcut = Nothing
        Me.aInsertRTFText.Tag = Nothing
        Me.aInsertRTFText.TargetObjectsCriteria = Nothing
        Me.aInsertRTFText.TargetViewId = Nothing
        Me.aInsertRTFText.ToolTip = Nothing
        Me.aInsertRTFText.TypeOfView = Nothing

    End Sub
End Class

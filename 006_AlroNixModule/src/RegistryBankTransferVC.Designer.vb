Partial Class RegistryBankTransferVC

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()
        Container.Add(Me)
    End Sub

    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    ''' <summary> 
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Component Designer generated code"

    ''' <summary> 
    ''' Required method for Designer support - do not modify 
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aBlockBankTransfer = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aBlockBankTransfer
        '
        Me.aBlockBankTransfer.Caption = "Block"
        Me.aBlockBankTransfer.ConfirmationMessage = "Do you want to execute command ?"
        Me.aBlockBankTransfer.Id = "aBlockBankTransfer"
        Me.aBlockBankTransfer.ImageName = Nothing
        Me.aBlockBankTransfer.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aBlockBankTransfer.Shortcut = Nothing
        Me.aBlockBankTransfer.Tag = Nothing
        Me.aBlockBankTransfer.TargetObjectsCriteria = Nothing
        Me.aBlockBankTransfer.TargetViewId = Nothing
        Me.aBlockBankTransfer.ToolTip = Nothing
        Me.aBlockBankTransfer.TypeOfView = Nothing
    End Sub

#End Region

#Region " Declare SimpleAction "
    Friend WithEvents aBlockBankTransfer As DevExpress.ExpressApp.Actions.SimpleAction
#End Region

End Class

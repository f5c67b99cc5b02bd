<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControllingVC
    Inherits DevExpress.ExpressApp.ViewController

    'Component overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aReCreateControlling = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGenerateControllingfromChartOfAccounts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aReCreateControlling
        '
        Me.aReCreateControlling.Caption = "aRe Create Controlling"
        Me.aReCreateControlling.ConfirmationMessage = "Do you want to execute command ?"
        Me.aReCreateControlling.Id = "aReCreateControlling"
        Me.aReCreateControlling.ImageName = Nothing
        Me.aReCreateControlling.Shortcut = Nothing
        Me.aReCreateControlling.Tag = Nothing
        Me.aReCreateControlling.TargetObjectsCriteria = Nothing
        Me.aReCreateControlling.TargetViewId = "Controlling_ListView"
        Me.aReCreateControlling.ToolTip = Nothing
        Me.aReCreateControlling.TypeOfView = Nothing
        '
        'aGenerateControllingfromChartOfAccounts
        '
        Me.aGenerateControllingfromChartOfAccounts.Caption = "aGenerate Controllingfrom Chart Of Accounts"
        Me.aGenerateControllingfromChartOfAccounts.ConfirmationMessage = "Do you want to execute ?"
        Me.aGenerateControllingfromChartOfAccounts.Id = "aGenerateControllingfromChartOfAccounts"
        Me.aGenerateControllingfromChartOfAccounts.ImageName = Nothing
        Me.aGenerateControllingfromChartOfAccounts.Shortcut = Nothing
        Me.aGenerateControllingfromChartOfAccounts.Tag = Nothing
        Me.aGenerateControllingfromChartOfAccounts.TargetObjectsCriteria = Nothing
        Me.aGenerateControllingfromChartOfAccounts.TargetObjectType = GetType(AlroNix.Module.Controlling)
        Me.aGenerateControllingfromChartOfAccounts.TargetViewId = Nothing
        Me.aGenerateControllingfromChartOfAccounts.ToolTip = Nothing
        Me.aGenerateControllingfromChartOfAccounts.TypeOfView = Nothing

    End Sub
    Friend WithEvents aReCreateControlling As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aGenerateControllingfromChartOfAccounts As DevExpress.ExpressApp.Actions.SimpleAction
End Class

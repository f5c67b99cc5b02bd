Partial Class ImmovablesVC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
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

    'Required by the Controller Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Controller Designer
    'It can be modified using the Controller Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aIRentGetContracts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aIRentGetContracts
        '
        Me.aIRentGetContracts.Caption = "aIRent Get Contracts"
        Me.aIRentGetContracts.ConfirmationMessage = Nothing
        Me.aIRentGetContracts.Id = "aIRentGetContracts"
        Me.aIRentGetContracts.ImageName = Nothing
        Me.aIRentGetContracts.Shortcut = Nothing
        Me.aIRentGetContracts.Tag = Nothing
        Me.aIRentGetContracts.TargetObjectsCriteria = Nothing
        Me.aIRentGetContracts.TargetViewId = "Immovables_ListView_Rent_Query"
        Me.aIRentGetContracts.ToolTip = Nothing
        Me.aIRentGetContracts.TypeOfView = Nothing

    End Sub
    Friend WithEvents aIRentGetContracts As DevExpress.ExpressApp.Actions.SimpleAction
End Class

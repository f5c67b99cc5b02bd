Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraGrid.Views.Grid

Public Class LiquidAssetsReturnVC
    Inherits AlroNix.Module.LiquidAssetsReturnVC
    Dim _WaitFormClass As New WaitFormClass
    Dim _GridListEditor As GridListEditor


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

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()

        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        RegisterActions(Components)


        'Add any initialization after the InitializeComponent() call.

    End Sub
    Protected Overrides Sub OnActivated()
        ' Add the OnActivated() method implementation here.
        MyBase.OnActivated()
        ' Same wait-form wiring as the balance controller, but on every view this controller
        ' activates for.
        AddHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork

    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Add the OnDeactivated() method implementation here.
        MyBase.OnDeactivated()
        ' Removing the same instance methods undoes the subscriptions above, so each activation
        ' leaves exactly one set of handlers.
        RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        ' Access and customize the target View control.
        MyBase.OnViewControlsCreated()

    End Sub
End Class

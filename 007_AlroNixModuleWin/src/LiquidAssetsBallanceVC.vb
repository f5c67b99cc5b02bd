' Windows layer over the module's LiquidAssetsBallanceVC that adds two behaviours while active. On
' the detail view LiquidAssetsBallanceHeader_DetailView_Cassa it switches the frame's
' WinModificationsController to Confirmation mode, so the user is prompted about unsaved changes,
' and sets it to AutoCommit on deactivation. On every view it connects the base class's DoWork,
' InitWork and FinalWork events to a WaitFormClass instance and disconnects them again when
' deactivated.
Imports DevExpress.ExpressApp

Public Class LiquidAssetsBallanceVC
    Inherits AlroNix.Module.LiquidAssetsBallanceVC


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
    Dim worker As DevExpress.ExpressApp.Win.SystemModule.WinModificationsController
    ''' <summary>
    ''' One instance per controller, so the handlers removed in OnDeactivated are the same ones
    ''' added in OnActivated.
    ''' </summary>
    Dim _WaitFormClass As New WaitFormClass


    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        If View.Id = "LiquidAssetsBallanceHeader_DetailView_Cassa" Then
            worker = Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.WinModificationsController)()
            worker.ModificationsHandlingMode = DevExpress.ExpressApp.SystemModule.ModificationsHandlingMode.Confirmation
        End If
        ' Added on each activation and removed on each deactivation, so repeated activations do
        ' not attach the handlers twice.
        AddHandler DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "LiquidAssetsBallanceHeader_DetailView_Cassa" Then
            worker = Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.WinModificationsController)()
            ' Leaving the cassa view puts the controller into AutoCommit mode, so pending changes
            ' are committed without asking.
            worker.ModificationsHandlingMode = DevExpress.ExpressApp.SystemModule.ModificationsHandlingMode.AutoCommit
        End If
        RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub
End Class

' Extends the module's PricingActionVC for Windows and routes the base class's DoWork, InitWork
' and FinalWork events to one WaitFormClass instance. The handlers are attached on activation and
' removed on deactivation, so repeated activations do not stack duplicate handlers.
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Actions

Public Class PricingActionVC
    Inherits Global.AlroNix.[Module].PricingActionVC

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' One instance per controller, shared by all three event handlers.
    ''' </summary>
    Dim _WaitFormClass As New WaitFormClass

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Runs this class's parameterless constructor first, so InitializeComponent and
        ' RegisterActions happen before the component joins the container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        AddHandler DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler FinalWork, AddressOf _WaitFormClass.FinalWork

    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork

    End Sub

End Class

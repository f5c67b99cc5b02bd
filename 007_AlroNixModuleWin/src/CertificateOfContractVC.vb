' Windows-side subclass of the certificate-of-contract controller that routes the base
' controller's DoWork, InitWork and FinalWork events to a WaitFormClass instance while the
' controller is active. OnActivated subscribes the three handlers and OnDeactivated removes them
' before the base deactivation runs.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Xpo

Public Class CertificateOfContractVC
    Inherits AlroNix.[Module].CertificateOfContractVC
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' One instance per controller, used for both AddHandler and RemoveHandler, so the delegates
    ''' match and unsubscribing really detaches them.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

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

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Register the Actions controls created using Visual Studio to the Controller.
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Subscribed on each activation and paired with the removals in OnDeactivated, so handlers
        ' never pile up across activations.
        AddHandler DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub
    Protected Overrides Sub OnDeactivated()
        RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork
        MyBase.OnDeactivated()
    End Sub
End Class

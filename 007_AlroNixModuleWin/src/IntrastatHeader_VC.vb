' Windows-side subclass of the module's IntrastatHeader_VC that attaches a WaitFormClass to the
' base controller's DoWork, InitWork and FinalWork events while the controller is active. It adds
' no actions of its own: InitializeComponent only creates the container that RegisterActions
' receives.
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Utils
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Scheduler.Win
Imports DevExpress.XtraScheduler
Imports DevExpress.ExpressApp.Actions

Public Class IntrastatHeader_VC
    Inherits AlroNix.Module.IntrastatHeader_VC

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Delegates to the parameterless constructor so that setup is complete before the designer
        ' container adds this instance.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The owned container is disposed only on explicit disposal.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' A separate wait form handler per controller instance.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        'Specify a wait form class
        AddHandler DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        'Un-specify a wait form class
        RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
        ' Mirrors OnActivated exactly, so the base events hold no handlers while the controller is
        ' inactive.
        RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub

End Class

''' <summary>
''' Windows version of the shared repair registry controller. Its only addition here is a wait form
''' around the base controller's work events.
''' </summary>
Public Class RepairRegistryVC

    Inherits AlroNix.Module.RepairRegistryVC


    ''' <summary>
    ''' A single wait form object per controller, so the init, work and final handlers all act on
    ''' the same instance.
    ''' </summary>
    Dim _WaitFormClass As New WaitFormClass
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
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        RegisterActions(Me.components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' DoWork, InitWork and FinalWork are events of the base controller. They get their
        ' handlers each time the controller activates.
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

' Attaches the base PCICheckerVC controller's DoWork, InitWork and FinalWork events to the
' handlers of one WaitFormClass object on activation, and detaches them on deactivation, adding
' nothing else to the inherited behaviour.
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils

Public Class PCICheckerVC
    Inherits AlroNix.Module.PCICheckerVC

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Disposes the component container only on an explicit dispose, not from a finalizer, then
    ''' lets the base class clean up.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (Not components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Component Designer generated code"

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

    Private _WaitFormClass As WaitFormClass
    Public Sub New()
        _WaitFormClass = New WaitFormClass

        InitializeComponent()
        ' Target required Views (via the TargetXXX properties) and create their Actions.
        RegisterActions(components)
    End Sub
    ''' <summary>
    ''' Each activation adds exactly one handler per event; OnDeactivated must remove them to keep
    ''' the count at one.
    ''' </summary>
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

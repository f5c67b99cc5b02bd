' Adds a wait form around the long-running work of the module-level OrderOutVC. On every
' activation, without any view ID check, the helper's InitWork, DoWork and FinalWork handlers are
' attached to the base class's events of the same names. On deactivation they are detached.
Imports DevExpress.ExpressApp
Imports AlroNix.Module
Imports System.ComponentModel

Public Class OrderOutVC
    Inherits AlroNix.Module.OrderOutVC


    ''' <summary>
    ''' Adding and removing with the same helper instance keeps the delegates equal, so
    ''' RemoveHandler detaches exactly what OnActivated added.
    ''' </summary>
    Dim _WaitFormClass As New WaitFormClass

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As IContainer)
        Me.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Component Designer generated code"

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region
    Public Sub New()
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

        ' Detaching happens after the base deactivation, so handlers exist only between activation
        ' and deactivation.
        RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork


    End Sub

End Class

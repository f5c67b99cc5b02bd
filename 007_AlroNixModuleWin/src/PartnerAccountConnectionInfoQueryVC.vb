' Adapts the module's PartnerAccountConnectionInfoQueryVC for the Windows client by wiring its
' DoWork, InitWork and FinalWork events to a WaitFormClass owned by this controller. The
' subscription lasts only from OnActivated to OnDeactivated. Construction prepares the component
' container before actions are registered against it.
Imports AlroNix.Module
Imports System.ComponentModel
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports System.Data.OleDb
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Win
Imports DevExpress.XtraEditors
Public Class PartnerAccountConnectionInfoQueryVC
	Inherits AlroNix.Module.PartnerAccountConnectionInfoQueryVC

	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New(ByVal Container As System.ComponentModel.IContainer)
		Me.New()
		' Runs the parameterless constructor first, then lets the supplied container own this
		' controller for disposal.
		Container.Add(Me)
	End Sub

	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso (Not components Is Nothing) Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	#Region " Component Designer generated code "

		'Required by the Component Designer 
		Private components As System.ComponentModel.IContainer

		<System.Diagnostics.DebuggerStepThrough()> _
		Private Sub InitializeComponent()
			components = New System.ComponentModel.Container()
		End Sub
#End Region

	Public Sub New()
		MyBase.New()
		InitializeComponent()
		RegisterActions(components)
	End Sub
	''' <summary>
	''' Created with the controller and not reassigned here, so AddHandler and RemoveHandler refer
	''' to the same handlers.
	''' </summary>
	Dim _WaitFormClass As New WaitFormClass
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

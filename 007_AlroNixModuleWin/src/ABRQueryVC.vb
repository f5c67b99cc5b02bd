' Specialises the module's ABRQueryVC for the Windows client by attaching one WaitFormClass
' instance to the controller's DoWork, InitWork and FinalWork events while the controller is
' active. The constructor builds the component container before it registers actions.
' OnDeactivated removes exactly the handlers that OnActivated added.
Imports AlroNix.Module
Imports System.ComponentModel
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports System.Data.OleDb
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Win
Imports DevExpress.XtraEditors
Public Class ABRQueryVC
	Inherits AlroNix.Module.ABRQueryVC

	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New(ByVal Container As System.ComponentModel.IContainer)
		Me.New()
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
		' InitializeComponent must run first, because it creates the container that is handed to
		' RegisterActions here.
		RegisterActions(components)

	End Sub
	Dim _WaitFormClass As New WaitFormClass
	Protected Overrides Sub OnActivated()
		MyBase.OnActivated()
		AddHandler DoWork, AddressOf _WaitFormClass.DoWork
		AddHandler InitWork, AddressOf _WaitFormClass.Initwork
		AddHandler FinalWork, AddressOf _WaitFormClass.FinalWork
	End Sub
	Protected Overrides Sub OnDeactivated()
		MyBase.OnDeactivated()
		' Removal succeeds because each delegate points at the same _WaitFormClass instance that
		' was subscribed.
		RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
		RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
		RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork
	End Sub

End Class

' Windows-client version of the module's PCIVC controller. While it is active, its DoWork,
' InitWork and FinalWork events are handled by a single WaitFormClass kept for the controller's
' lifetime. Handlers are added on activation and removed on deactivation, so repeated activations
' do not stack duplicate subscriptions.
Imports AlroNix.Module
Imports System.ComponentModel
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports System.Data.OleDb
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Win
Imports DevExpress.XtraEditors
Public Class PCIVC
	Inherits AlroNix.Module.PCIVC

	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New(ByVal Container As System.ComponentModel.IContainer)
		Me.New()
		Container.Add(Me)
	End Sub

	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		' Managed components are released only on an explicit Dispose(True), before the base class
		' cleans up.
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
		' This follows InitializeComponent, so the container passed here is already created.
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
		RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
		RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
		RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork
	End Sub
End Class

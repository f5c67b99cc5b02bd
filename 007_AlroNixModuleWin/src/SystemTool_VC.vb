' Windows subclass of SystemTool_VC that routes the base controller's DoWork, InitWork and
' FinalWork events to handlers on one WaitFormClass instance while the controller is active.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl

Partial Class SystemTool_VC
    Inherits AlroNix.Module.SystemTool_VC

    Dim _WaitFormClass As New WaitFormClass
    Public Sub New()
        ' This call is required by the Component Designer.
        InitializeComponent()
        RegisterActions(components)

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        AddHandler DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Handlers are removed on deactivation to mirror OnActivated; without this, each
        ' reactivation would add another subscription and the handlers would run more than once
        ' per event.
        RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub
End Class

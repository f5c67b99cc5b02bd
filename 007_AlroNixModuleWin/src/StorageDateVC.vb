Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.XtraEditors

Partial Public Class StorageDateVC
    Inherits AlroNix.Module.StorageDateVC
    Sub New()
        MyBase.New()
        InitializeComponent()
        ' Register the actions in this controller in the Outlook Inspired and Pers-Action UI Elements 
        ' You can override this behavior by moving controllers into arbitrary XtraTabPages in the DesignTimeTabs.xml file. 
        ' For more information, follow the URL:
        ' http://documentation.devexpress.com/#Xaf/CustomDocument3078
        Me.RegisterActions(components)
    End Sub 
    Private _WaitFormClass As WaitFormClass
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' A new helper is made on every activation. OnDeactivated removes the handlers from this
        ' same instance, so it must not be replaced between the two.
        _WaitFormClass = New WaitFormClass
        AddHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Handlers are removed before the base deactivation runs.
        RemoveHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork
        ' Perform various tasks depending on the target View.
        MyBase.OnDeactivated()
    End Sub
End Class

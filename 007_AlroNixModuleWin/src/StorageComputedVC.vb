Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.XtraEditors

Partial Public Class StorageComputedVC
    Inherits AlroNix.Module.StorageComputedVC
    Sub New()
        MyBase.New()
        InitializeComponent()
        ' Register the actions in this controller in the Outlook Inspired and Pers-Action UI Elements 
        ' You can override this behavior by moving controllers into arbitrary XtraTabPages in the DesignTimeTabs.xml file. 
        ' For more information, follow the URL:
        ' http://documentation.devexpress.com/#Xaf/CustomDocument3078
        Me.RegisterActions(components)
    End Sub 
    ''' <summary>
    ''' One progress helper serves the controller for its whole life and shows the progress window
    ''' when the base class raises InitWork, DoWork and FinalWork.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' These handlers are removed again in OnDeactivated, so a reactivated controller never
        ' drives the window twice.
        AddHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        RemoveHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork
        ' Perform various tasks depending on the target View.
    End Sub
End Class

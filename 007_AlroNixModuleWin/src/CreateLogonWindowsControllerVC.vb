Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.SystemModule

''' <summary>
''' Controller of the logon window. After a database change (WinChangeDatabaseHelper.SkipLogonDialog)
''' it fills the logon parameters from LogOnDB.Logon, once, and logs on without waiting for the user.
''' </summary>
Public Class CreateLogonWindowsControllerVC
    Inherits WindowController

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        If Frame.Context <> TemplateContext.LogonWindow Then Return
        If Not WinChangeDatabaseHelper.SkipLogonDialog OrElse LogOnDB.Logon Is Nothing Then Return

        Dim _ChangeLogon As ChangeLogon = TryCast(Application.Security.Authentication.LogonParameters, ChangeLogon)
        If _ChangeLogon Is Nothing Then Return
        _ChangeLogon.UserName = LogOnDB.Logon.UserName
        _ChangeLogon.Password = LogOnDB.Logon.Password
        _ChangeLogon.Company = LogOnDB.Logon.Company
        _ChangeLogon.DBConnection = LogOnDB.Logon.DBConnection
        _ChangeLogon.SQLServer = LogOnDB.Logon.SQLServer
        _ChangeLogon.SQLType = LogOnDB.Logon.SQLType
        ' Used once: a later logon window (after log off) asks again.
        LogOnDB.Logon = Nothing
        Frame.GetController(Of DialogController)().AcceptAction.DoExecute()
    End Sub
End Class

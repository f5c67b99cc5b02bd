Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Win

''' <summary>
''' Changes the database of the running program. The user picks the company and database and
''' retypes the password; this application ends, and Program.Main runs NewApplication, which logs
''' the same user on to the new database with these parameters.
''' </summary>
Public Class LogOnDB
    Inherits WindowController

    Public Shared Property NewApplication As WinApplication
    Public Shared Property Logon As ChangeLogon

    Private WithEvents aChangeDatabase As PopupWindowShowAction

    Public Sub New()
        TargetWindowType = WindowType.Main
        aChangeDatabase = New PopupWindowShowAction(Me, "aChangeDatabase", "Tools")
        aChangeDatabase.Caption = "Change database"
    End Sub

    Private Sub aChangeDatabase_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aChangeDatabase.CustomizePopupWindowParams
        Dim os As IObjectSpace = Application.CreateObjectSpace()
        Dim _ChangeLogon As New ChangeLogon()
        _ChangeLogon.UserName = SecuritySystem.CurrentUserName
        _ChangeLogon.Company = GLOBAL_Company
        _ChangeLogon.DBConnection = GLOBAL_SQLDatabase
        _ChangeLogon.SQLServer = GLOBAL_SQLServer
        _ChangeLogon.SQLType = GLOBAL_SQLType
        e.View = Application.CreateDetailView(os, _ChangeLogon)
    End Sub

    Private Sub aChangeDatabase_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aChangeDatabase.Execute
        Logon = CType(e.PopupWindowViewCurrentObject, ChangeLogon)
        NewApplication = CType(Application, IApplicationFactory).CreateApplication()
        WinChangeDatabaseHelper.SkipLogonDialog = True
        WinChangeDatabaseHelper.AuthenticatedUserLogonFailed = False
        AddHandler NewApplication.LogonFailed, Sub(s, args) WinChangeDatabaseHelper.AuthenticatedUserLogonFailed = True
        Application.MainWindow.Close()
    End Sub
End Class

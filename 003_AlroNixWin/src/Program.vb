' Runs the Windows application and can restart it. Each loop pass either takes the application
' object waiting in LogOnDB.NewApplication or creates a new one. It then wires the audit, model
' store and logon settings handlers, sets the application up and starts it. The pass ends by
' disposing that application. If another application object is waiting at that point, the loop
' runs it next. Saved logon settings hold the user name plus the global database, server, company
' and SQL type values.
Imports DevExpress.ExpressApp.Win.Utils
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Win
Imports DevExpress.ExpressApp.Xpo
Imports System.Security.Permissions
Imports DevExpress.ExpressApp.Win.Core
Imports DevExpress.ExpressApp.Security
Imports DevExpress.XtraEditors
Imports DevExpress.Persistent.AuditTrail
Imports AlroNix.Module
Imports AlroNix.Module.Win

Friend NotInheritable Class Program
    Private Sub New()
    End Sub

    <STAThread()>
    Public Shared Sub Main(ByVal arguments As String())
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        ' Model editing is granted only while a debugger is attached.
        If System.Diagnostics.Debugger.IsAttached Then
            DevExpress.ExpressApp.Security.EditModelPermission.AlwaysGranted = True
        Else
            DevExpress.ExpressApp.Security.EditModelPermission.AlwaysGranted = False
        End If

        Do
            Dim winApplication As AlroNixWindowsFormsApplication
            If AlroNix.Module.Win.LogOnDB.NewApplication Is Nothing Then
                winApplication = AlroNixWindowsFormsApplication.CreateApplication()
            Else
                winApplication = CType(AlroNix.Module.Win.LogOnDB.NewApplication, AlroNixWindowsFormsApplication)
                ' The waiting object is cleared once taken, so the loop ends unless the run sets
                ' it again.
                AlroNix.Module.Win.LogOnDB.NewApplication = Nothing
            End If

            Try
                AddHandler AuditTrailService.Instance.SaveAuditTrailData, AddressOf Instance_SaveAuditTrailData
                AddHandler winApplication.CreateCustomUserModelDifferenceStore, AddressOf winApplication_CreateCustomUserModelDifferenceStore
                AddHandler winApplication.LastLogonParametersWriting, AddressOf winApplication_LastLogonParametersWriting

                winApplication.DelayedViewItemsInitialization = True

                winApplication.SplashScreen = New DevExpress.ExpressApp.Win.Utils.DXSplashScreen()

                AuditTrailService.Instance.ObjectAuditingMode = ObjectAuditingMode.Lightweight

                winApplication.Setup()

                winApplication.Start()

                ' After a failed automatic logon, the application starts again with the logon
                ' dialog shown.
                If WinChangeDatabaseHelper.AuthenticatedUserLogonFailed Then
                    WinChangeDatabaseHelper.SkipLogonDialog = False
                    winApplication.Start()
                End If
            Catch e As Exception
                winApplication.HandleException(e)
            End Try
            ' Disposal happens even after a handled exception, before the loop checks for a
            ' waiting application.
            winApplication.Dispose()
        Loop While (Not AlroNix.Module.Win.LogOnDB.NewApplication Is Nothing)
    End Sub

#Region "modeldifferencestore"
    Public Shared Sub winApplication_CreateCustomUserModelDifferenceStore(ByVal sender As Object, ByVal e As CreateCustomModelDifferenceStoreEventArgs)
        ' The sender is cast to WinApplication, so any other sender type throws; the per-user
        ' model differences go to a UserStore.
        e.Store = New UserStore(CType(sender, DevExpress.ExpressApp.Win.WinApplication))
        e.Handled = True
    End Sub
#End Region
#Region "AuditTrail BugFix"
    Private Shared Sub Instance_SaveAuditTrailData(ByVal sender As Object, ByVal e As SaveAuditTrailDataEventArgs)
        If Not GLOBAL_HAS_Audit Then
            ' With auditing globally off, marking the event handled stops the audit data from
            ' being saved.
            e.Handled = True
        End If
    End Sub
#End Region
    Public Shared Sub winApplication_LastLogonParametersWriting(ByVal sender As Object, ByVal e As LastLogonParametersWritingEventArgs)
        ' The logon object must be standard logon parameters, or the cast throws; each option uses
        ' an empty section name.
        e.SettingsStorage.SaveOption("", "UserName", CType(e.LogonObject, DevExpress.ExpressApp.Security.AuthenticationStandardLogonParameters).UserName)
        e.SettingsStorage.SaveOption("", "DBConnection", GLOBAL_SQLDatabase)
        e.SettingsStorage.SaveOption("", "SQLServer", GLOBAL_SQLServer)
        e.SettingsStorage.SaveOption("", "Company", GLOBAL_Company)

        ' A SQL type outside these three writes no SQLType option.
        Select Case GLOBAL_SQLType
            Case eSQLType.MSSQL
                e.SettingsStorage.SaveOption("", "SQLType", "MSSQL")
            Case eSQLType.MySQL
                e.SettingsStorage.SaveOption("", "SQLType", "MySQL")
            Case eSQLType.PostgreSQL
                e.SettingsStorage.SaveOption("", "SQLType", "PostgreSQL")
        End Select

        ' Marked handled so the framework skips its default writing of logon parameters.
        e.Handled = True
    End Sub

    Private Shared Sub Application_Idle(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

End Class

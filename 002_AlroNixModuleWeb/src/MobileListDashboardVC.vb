' Opens the dashboard attached to the selected mobile dashboards record in a separate browser
' window. The Execute handler writes the business directory's stored dashboard file to the temp
' folder. It then copies the file path, server, database, credentials and an SQL type label into
' GeneralFunction fields. Finally it registers a startup script that opens
' Controls/DashboardViewer.aspx. Nothing happens when the record or its business directory is
' missing.
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Web.SystemModule
Imports System.IO
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Web
Imports DevExpress.ExpressApp.DC
Imports AlroNix.Module

Public Class MobileListDashboardVC
    Inherits MobileListDashboardsVC

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Adding the controller to the given container ties its disposal to that container's disposal.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    End Sub

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Private Sub aViewDashboardBase_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewDashboardBase.Execute
        Dim _objspace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' Only the first selected record is used, whatever else is selected.
        Dim objMobileListDashboards As MobileListDashboards = TryCast(View.SelectedObjects(0), MobileListDashboards)
        If objMobileListDashboards IsNot Nothing Then
            If objMobileListDashboards.BusinessDirectory IsNot Nothing Then
                Dim strPath As String = Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetTempPath(), Path.GetFileName(objMobileListDashboards.BusinessDirectory.FileData.FileName))
                ' FileMode.Create overwrites a file of the same name left by an earlier run.
                Dim file As Stream = New FileStream(strPath, FileMode.Create, FileAccess.Write)
                objMobileListDashboards.BusinessDirectory.FileData.SaveToStream(file)
                file.Close()
                If System.IO.File.Exists(strPath) Then
                    GeneralFunction.GLOBAL_DASHBOARD_XML_DashboardXmlFile = strPath
                    GeneralFunction.GLOBAL_DASHBOARD_XML_UserName = objMobileListDashboards.BusinessDirectory.DashBoard_UserName
                    GeneralFunction.GLOBAL_DASHBOARD_XML_Password = objMobileListDashboards.BusinessDirectory.DashBoard_Password
                    GeneralFunction.GLOBAL_DASHBOARD_XML_ServerName = objMobileListDashboards.BusinessDirectory.DashBoard_Server
                    GeneralFunction.GLOBAL_DASHBOARD_XML_DatabaseName = objMobileListDashboards.BusinessDirectory.DashBoard_Database
                    ' Maps the enum to the labels MSSQL, MYSQL and PSQL. Any other value leaves
                    ' the label from the previous run in the field.
                    Select Case objMobileListDashboards.BusinessDirectory.SQLType
                        Case eSQLType.MSSQL
                            GeneralFunction.GLOBAL_DASHBOARD_XML_SQLType = "MSSQL"
                        Case eSQLType.MySQL
                            GeneralFunction.GLOBAL_DASHBOARD_XML_SQLType = "MYSQL"
                        Case eSQLType.PostgreSQL
                            GeneralFunction.GLOBAL_DASHBOARD_XML_SQLType = "PSQL"
                    End Select

                    ' The script runs when the response reaches the browser and opens the viewer
                    ' page in a new window.
                    DevExpress.ExpressApp.Web.WebWindow.CurrentRequestWindow.RegisterStartupScript("ShowCustomFormScriptKey" _
                                                                                                       , String.Format("window.open('{0}');", "Controls/DashboardViewer.aspx"))


                End If
            End If
        End If
    End Sub
End Class

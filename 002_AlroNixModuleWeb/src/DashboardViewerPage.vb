Imports System.Web.UI
Imports DevExpress.DashboardWeb
Imports DevExpress.DataAccess.ConnectionParameters
Imports DevExpress.DataAccess.Sql

''' <summary>
''' The page Controls/DashboardViewer.aspx of the sites, which the dashboard actions open: shows the
''' dashboard file handed over in GLOBAL_DASHBOARD_XML_DashboardXmlFile in the dashboard viewer, its data
''' sources connected with the server, database and user handed over with it.
''' </summary>
Public Class DashboardViewerPage
    Inherits Page

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Dim viewer As New ASPxDashboardViewer()
        viewer.DashboardXmlFile = GLOBAL_DASHBOARD_XML_DashboardXmlFile
        AddHandler viewer.ConfigureDataConnection, AddressOf Viewer_ConfigureDataConnection
        Controls.Add(viewer)
    End Sub

    Private Sub Viewer_ConfigureDataConnection(ByVal sender As Object, ByVal e As ConfigureDataConnectionEventArgs)
        Dim parameters As ServerDataConnectionParametersBase
        Select Case GLOBAL_DASHBOARD_XML_SQLType
            Case "MSSQL"
                parameters = New MsSqlConnectionParameters()
            Case "MYSQL"
                parameters = New MySqlConnectionParameters()
            Case "PSQL"
                parameters = New PostgreSqlConnectionParameters()
            Case Else
                Return
        End Select
        parameters.ServerName = GLOBAL_DASHBOARD_XML_ServerName
        parameters.DatabaseName = GLOBAL_DASHBOARD_XML_DatabaseName
        parameters.UserName = GLOBAL_DASHBOARD_XML_UserName
        parameters.Password = GLOBAL_DASHBOARD_XML_Password
        e.ConnectionParameters = parameters
    End Sub
End Class

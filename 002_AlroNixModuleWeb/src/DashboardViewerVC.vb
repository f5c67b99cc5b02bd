' Shows a stored Dashboard record in the web detail view by writing its XML to a temporary file
' and pointing the hosted ASPxDashboardViewer at that file. OnActivated subscribes to
' ControlCreated of the DashboardViewer item. Once the property editor builds its viewer, the
' handler attaches the connection handler, writes the file and sets the viewer's path and size.
' The connection handler reads SQL type, server, database and credentials from the current record
' on each request. One temp file path is tracked in a field; that file is deleted before a new one
' is written and again on deactivation.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Web
Imports DevExpress.ExpressApp.Web
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Base
Imports DevExpress.XtraScheduler
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Xpo
Imports AlroNix.Module
Imports DevExpress.Web.ASPxScheduler
Imports DevExpress.XtraReports.UI
Imports DevExpress.DashboardWeb
Imports DevExpress.DashboardCommon
Imports System.Web.UI.WebControls
Imports DevExpress.DashboardCommon.Native
Imports System.IO
Imports DevExpress.XtraEditors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.DataAccess.ConnectionParameters
Imports DevExpress.DataAccess.Sql
Partial Public Class DashboardViewerVC
    Inherits ViewController
    ''' <summary>
    ''' Path of the temporary dashboard file currently given to the viewer, or Nothing when none is
    ''' outstanding.
    ''' </summary>
    Private _strTempDashboardPath As String
    Public Sub New()
        InitializeComponent()
        Me.RegisterActions(components)
    End Sub
    ' Override the ViewController.OnActivated method, where you can place 
    ' your initialization code for actions and event handlers. 
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' The cast to DetailView below relies on this id belonging to a detail view, because its
        ' result is used without a check.
        If View.Id = "Dashboard_DetailView" Then
            Dim objDashboard As Dashboard = TryCast(View.SelectedObjects(0), Dashboard)
            Dim _DetailView As DetailView = TryCast(MyBase.View, DetailView)
            Dim _DashboardViewerItem As ViewItem = _DetailView.FindItem("DashboardViewer")
            ' The item can be missing from the layout, in which case the viewer is never set up.
            If _DashboardViewerItem IsNot Nothing Then
                AddHandler _DashboardViewerItem.ControlCreated, AddressOf _DashboardViewer_ViewItem_ControlCreated
            End If
        End If
    End Sub
    Private Sub _DashboardViewer_ViewItem_ControlCreated(ByVal sender As Object, ByVal e As System.EventArgs)
        ' If the sender is not this editor type, the whole setup is skipped.
        Dim _DashboardViewerPropertyEditor As DashboardViewerPropertyEditor = TryCast(sender, DashboardViewerPropertyEditor)
        If _DashboardViewerPropertyEditor IsNot Nothing Then
            AddHandler _DashboardViewerPropertyEditor.ASPxDashboardViewer.ConfigureDataConnection, AddressOf _DashboardViewerPropertyEditor_ASPxDashboardViewer_ConfigureDataConnection
            Dim objDashboard As Dashboard = TryCast(View.SelectedObjects(0), Dashboard)
            ' Removes a file left by an earlier control creation, so repeated ControlCreated
            ' events leave only the latest file.
            DeleteTempDashboardFile()
            ' Prefixes a 32-hex-digit GUID to the stored file name to keep names unique per
            ' creation. For example, sales.xml becomes 32 hex digits, then an underscore, then
            ' sales.xml, inside the temp folder.
            Dim strPath As String = Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & "_" & Path.GetFileName(objDashboard.XMLFileData.FileName))
            ' Recorded before the file is opened, so the path is still tracked for deletion if the
            ' save below throws.
            _strTempDashboardPath = strPath
            Dim file As Stream = New FileStream(strPath, FileMode.Create, FileAccess.Write)
            objDashboard.XMLFileData.SaveToStream(file)
            file.Close()
            With _DashboardViewerPropertyEditor.ASPxDashboardViewer
                .DashboardXmlFile = strPath
                .Width = 800
                .Height = 600
            End With
        End If
    End Sub
    ''' <summary>
    ''' Runs on each connection request and builds parameters from the record selected at that
    ''' moment. Nothing is set if the selection holds no Dashboard or the SQL type name matches no
    ''' case label.
    ''' </summary>
    Private Sub _DashboardViewerPropertyEditor_ASPxDashboardViewer_ConfigureDataConnection(ByVal sender As Object, ByVal e As DevExpress.DataAccess.Sql.ConfigureDataConnectionEventArgs)
        Dim objDashboard As Dashboard = TryCast(View.SelectedObjects(0), Dashboard)
        If objDashboard IsNot Nothing Then
            Select Case objDashboard.SQLType.ToString
                Case "MSSQL"
                    Dim _SQLConnectionParameters As DevExpress.DataAccess.ConnectionParameters.MsSqlConnectionParameters = New DevExpress.DataAccess.ConnectionParameters.MsSqlConnectionParameters()
                    _SQLConnectionParameters.UserName = objDashboard.UserName
                    _SQLConnectionParameters.Password = objDashboard.Password
                    _SQLConnectionParameters.DatabaseName = objDashboard.Database
                    _SQLConnectionParameters.ServerName = objDashboard.SQLServer
                    e.ConnectionParameters = _SQLConnectionParameters
                Case "MySQL"
                    Dim _SQLConnectionParameters As DevExpress.DataAccess.ConnectionParameters.MySqlConnectionParameters = New DevExpress.DataAccess.ConnectionParameters.MySqlConnectionParameters()
                    _SQLConnectionParameters.UserName = objDashboard.UserName
                    _SQLConnectionParameters.Password = objDashboard.Password
                    _SQLConnectionParameters.DatabaseName = objDashboard.Database
                    _SQLConnectionParameters.ServerName = objDashboard.SQLServer
                    e.ConnectionParameters = _SQLConnectionParameters
                Case "PostgerSQL"
                    Dim _SQLConnectionParameters As DevExpress.DataAccess.ConnectionParameters.PostgreSqlConnectionParameters = New DevExpress.DataAccess.ConnectionParameters.PostgreSqlConnectionParameters()
                    _SQLConnectionParameters.UserName = objDashboard.UserName
                    _SQLConnectionParameters.Password = objDashboard.Password
                    _SQLConnectionParameters.DatabaseName = objDashboard.Database
                    _SQLConnectionParameters.ServerName = objDashboard.SQLServer
                    e.ConnectionParameters = _SQLConnectionParameters
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Deletes the file while the path is still known, so files do not pile up in the temp folder
    ''' across activations.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        DeleteTempDashboardFile()
        MyBase.OnDeactivated()
    End Sub
    ''' <summary>
    ''' An IOException, such as a file still held open, is swallowed and the path is cleared anyway.
    ''' Other exception types propagate before the field is cleared.
    ''' </summary>
    Private Sub DeleteTempDashboardFile()
        If Not String.IsNullOrEmpty(_strTempDashboardPath) Then
            Try
                System.IO.File.Delete(_strTempDashboardPath)
            Catch ex As IOException
            End Try
            _strTempDashboardPath = Nothing
        End If
    End Sub
    Private Sub _DashboardViewerPropertyEditor_ASPxDashboardViewer_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
End Class

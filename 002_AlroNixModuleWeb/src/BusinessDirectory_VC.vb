' Adds a dashboard-opening action to views of BusinessDirectory entries. The action writes the
' first selected entry's stored file to the temp folder. It then copies that path, the entry's
' connection details and its SQL type into fields reached through GeneralFunction, and asks the
' browser to open the dashboard viewer page.
Imports System
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.[Module]

Partial Public Class BusinessDirectory_VC
    Inherits ViewController

    Public Sub New()
        MyBase.New()

        'Cet appel est requis par le concepteur de composants.
        InitializeComponent()

        'Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Me.RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub

    ''' <summary>
    ''' When nothing is selected, or the selection is not a BusinessDirectory, BD stays Nothing and
    ''' the action does nothing.
    ''' </summary>
    Private Sub aOpenDashboardforView_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aOpenDashboardforView.Execute
        Dim OS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim BD As BusinessDirectory = TryCast(If(View.SelectedObjects.Count > 0, View.SelectedObjects.Item(0), Nothing), BusinessDirectory)


        If BD Is Nothing = False Then


            ' Only the file name part of FileName is kept, so any folder in it is dropped, and
            ' FileMode.Create overwrites an existing temp file with the same name.
            Dim xmlfile As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetTempPath(), System.IO.Path.GetFileName(BD.FileData.FileName))


            Dim stream As System.IO.Stream = New System.IO.FileStream(xmlfile, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            BD.FileData.SaveToStream(stream)
            ' The stream is closed before the existence check, so the file is complete by the time
            ' the viewer page can open it.
            stream.Close()

            If System.IO.File.Exists(xmlfile) Then
                GeneralFunction.GLOBAL_DASHBOARD_XML_DashboardXmlFile = xmlfile
                GeneralFunction.GLOBAL_DASHBOARD_XML_UserName = BD.DashBoard_UserName
                GeneralFunction.GLOBAL_DASHBOARD_XML_Password = BD.DashBoard_Password
                GeneralFunction.GLOBAL_DASHBOARD_XML_ServerName = BD.DashBoard_Server
                GeneralFunction.GLOBAL_DASHBOARD_XML_DatabaseName = BD.DashBoard_Database
                ' An SQLType outside these three cases leaves the previous SQL type text in place.
                Select Case BD.SQLType
                    Case AlroNix.[Module].eSQLType.MSSQL
                        GeneralFunction.GLOBAL_DASHBOARD_XML_SQLType = "MSSQL"
                    Case AlroNix.[Module].eSQLType.MYSQL
                        GeneralFunction.GLOBAL_DASHBOARD_XML_SQLType = "MYSQL"
                    Case AlroNix.[Module].eSQLType.PostgreSQL
                        GeneralFunction.GLOBAL_DASHBOARD_XML_SQLType = "PSQL"
                End Select
                ' The script runs in the browser when the response is rendered and opens the
                ' viewer page in a new window.
                DevExpress.ExpressApp.Web.WebWindow.CurrentRequestWindow.RegisterStartupScript("ShowCustomFormScriptKey", String.Format("window.open('{0}');", "Controls/DashboardViewer.aspx"))

            End If


        End If
    End Sub


End Class

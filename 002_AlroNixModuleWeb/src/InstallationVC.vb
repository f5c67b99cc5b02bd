' Hides the Edit action while one support list view of installation documentations is active, and
' opens a dashboard viewer for a selected documentation. The action saves the record's attached
' file to the server temp folder, copies its connection settings into shared GeneralFunction
' fields, then has the browser open the viewer page.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Web
Imports DevExpress.ExpressApp.Web.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Actions
Imports System.IO


Partial Public Class InstallationVC
    Inherits ViewController

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        If View.Id Like "Installation_InstallationDocumentations_ListView_Support" Then
            Dim controller As ListViewController = Frame.GetController(Of ListViewController)()
            ' OnDeactivated sets this same key back to True, so Edit stays hidden only while this
            ' view is active.
            controller.EditAction.Active.SetItemValue("", False)
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        If View.Id Like "Installation_InstallationDocumentations_ListView_Support" Then
            Dim controller As ListViewController = Frame.GetController(Of ListViewController)()
            controller.EditAction.Active.SetItemValue("", True)
        End If

    End Sub

    Private Sub aInstallationDocumentations_OpenDashboardWithViewer_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aInstallationDocumentations_OpenDashboardWithViewer.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' Only the first selected object is used; a selection of another type ends the method
        ' without effect.
        Dim selectedDocumentation As InstallationDocumentations = TryCast(View.SelectedObjects(0), InstallationDocumentations)
        If Not selectedDocumentation Is Nothing Then

            Dim tmp As String = System.IO.Path.GetTempPath

            ' The second part is an absolute path, so Path.Combine restarts from it and the result
            ' is the temp folder plus the bare file name; FileMode.Create overwrites an earlier
            ' file of that name.
            Dim m_fullpath As String = System.IO.Path.Combine(tmp, System.IO.Path.GetTempPath, System.IO.Path.GetFileName(selectedDocumentation.File.FileName))
            Dim saveFileStream As New FileStream(m_fullpath, FileMode.Create, FileAccess.Write)
            selectedDocumentation.File.SaveToStream(saveFileStream)
            saveFileStream.Close()
            If File.Exists(m_fullpath) Then
                GeneralFunction.GLOBAL_DASHBOARD_XML_DashboardXmlFile = m_fullpath
                GeneralFunction.GLOBAL_DASHBOARD_XML_UserName = selectedDocumentation.XML_UserName
                GeneralFunction.GLOBAL_DASHBOARD_XML_Password = selectedDocumentation.XML_Password
                GeneralFunction.GLOBAL_DASHBOARD_XML_ServerName = selectedDocumentation.XML_ServerName
                GeneralFunction.GLOBAL_DASHBOARD_XML_DatabaseName = selectedDocumentation.XML_DatabaseName

                ' Any XML_SqlType outside these three cases leaves the shared SQL type as it was.
                Select Case selectedDocumentation.XML_SqlType
                    Case eSQLType.MSSQL : GeneralFunction.GLOBAL_DASHBOARD_XML_SQLType = "MSSQL"
                    Case eSQLType.MYSQL : GeneralFunction.GLOBAL_DASHBOARD_XML_SQLType = "MYSQL"
                    Case eSQLType.PostgreSQL : GeneralFunction.GLOBAL_DASHBOARD_XML_SQLType = "PSQL"
                End Select

                Dim url As String = "Controls/DashboardViewer.aspx"

                ' The script runs when this response loads in the browser and opens the page in a
                ' new window.
                WebWindow.CurrentRequestWindow.RegisterStartupScript("ShowCustomFormScriptKey", String.Format("window.open('{0}');", url))
            End If

        End If
    End Sub
End Class

Imports System.Configuration
Imports DevExpress.ExpressApp.Web

''' <summary>
''' The subcontractor site's start: each browser session gets its own AlroNixContractorAspNetApplication, connected
''' to the database named by the ConnectionString setting of Web.config, set up and started.
''' </summary>
Public Class [Global]
    Inherits System.Web.HttpApplication

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        Dim application As New AlroNixContractorAspNetApplication()
        WebApplication.SetInstance(Session, application)
        Dim setting As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("ConnectionString")
        If setting IsNot Nothing Then application.ConnectionString = setting.ConnectionString
        application.Setup()
        application.Start()
    End Sub
End Class

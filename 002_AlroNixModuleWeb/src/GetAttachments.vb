Imports System.Web
Imports DevExpress.ExpressApp.Web
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' The sites' GetAttachments.ashx, where PCIGroupVC's aViewBill redirects: sends the stored file
''' (FileData) whose Oid is the id parameter. Only a logged-on session of the site gets files.
''' </summary>
Public Class GetAttachments
    Implements IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim application As WebApplication = WebApplication.Instance
        Dim id As Guid
        If application Is Nothing OrElse Not application.IsLoggedOn OrElse Not Guid.TryParse(context.Request.QueryString("id"), id) Then
            context.Response.StatusCode = 404
            Return
        End If
        Using os As DevExpress.ExpressApp.IObjectSpace = application.CreateObjectSpace()
            Dim file As FileData = os.GetObjectByKey(Of FileData)(id)
            If file Is Nothing Then
                context.Response.StatusCode = 404
                Return
            End If
            context.Response.ContentType = MimeMapping.GetMimeMapping(file.FileName)
            context.Response.AddHeader("Content-Disposition", "inline; filename=""" & file.FileName & """")
            file.SaveToStream(context.Response.OutputStream)
        End Using
    End Sub
End Class

<%@ Page Inherits="DevExpress.ExpressApp.Web.XafPage" %>

<%@ Page Inherits="AlroNix.Module.Web.DashboardViewerPage" %>

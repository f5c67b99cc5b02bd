<%@ WebHandler Class="AlroNix.Module.Web.GetAttachments" %>

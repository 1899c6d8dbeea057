<%@ Application Inherits="UI.OffSet.Web.Global_asax" Language="C#" %>

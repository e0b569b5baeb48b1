<%@ Application Inherits="CylaTia.Web.IIS.Global" %>

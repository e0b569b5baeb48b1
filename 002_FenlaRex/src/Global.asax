<%@ Application Inherits="FenlaRex.Global" %>

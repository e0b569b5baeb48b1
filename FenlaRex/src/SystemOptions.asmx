<%@ WebService Language="VB" Class="FenlaRex.SystemOptions" %>

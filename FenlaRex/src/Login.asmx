<%@ WebService Language="VB" Class="FenlaRex.Login" %>

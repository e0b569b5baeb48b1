<%@ WebService Language="VB" Class="FenlaRex.Domain" %>

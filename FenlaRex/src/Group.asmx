<%@ WebService Language="VB" Class="FenlaRex.Group" %>

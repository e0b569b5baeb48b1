<%@ WebService Language="VB" Class="FenlaRex.List" %>

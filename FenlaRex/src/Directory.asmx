<%@ WebService Language="VB" Class="FenlaRex.Directory" %>

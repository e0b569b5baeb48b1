<%@ WebService Language="VB" Class="FenlaRex.ListMember" %>

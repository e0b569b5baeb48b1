<%@ WebService Language="VB" Class="FenlaRex.GroupMember" %>

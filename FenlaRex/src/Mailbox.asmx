<%@ WebService Language="VB" Class="FenlaRex.Mailbox" %>

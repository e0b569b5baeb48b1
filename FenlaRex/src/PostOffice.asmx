<%@ WebService Language="VB" Class="FenlaRex.PostOffice" %>

<%@ WebService Language="VB" Class="FenlaRex.AddressMap" %>

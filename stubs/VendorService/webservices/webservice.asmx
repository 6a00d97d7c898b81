<%@ WebService Language="VB" Class="VendorService.FENSAREXWebService, VendorService" %>

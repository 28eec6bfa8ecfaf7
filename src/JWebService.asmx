<%@ WebService Language="VB" CodeBehind="JWebService.asmx.vb" Class="easmobileWS.easmobileWS" %>

<%@ WebService Language="VB" CodeBehind="WebService1.asmx.vb" Class="WebPhoto.WebService1" %>

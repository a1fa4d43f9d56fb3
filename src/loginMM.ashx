<%@ WebHandler Language="VB" CodeBehind="loginMM.ashx.vb" Class="WebPhoto.loginMM" %>

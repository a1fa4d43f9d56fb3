<%@ WebHandler Language="VB" CodeBehind="photoWeb.vb" Class="WebPhoto.photoWeb" %>

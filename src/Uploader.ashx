<%@ WebHandler Language="VB" CodeBehind="Uploader.ashx.vb" Class="WebPhoto.Uploader" %>

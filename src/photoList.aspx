<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="photoList.aspx.vb" Inherits="WebPhoto.photoList" %>
<%-- Language is C# only for the class that ASP.NET generates from this markup: Mono has no VB compiler for pages. The code-behind is VB. --%>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>photoList</title>
</head>
<body>
    <form id="form1" runat="server">
    </form>
</body>
</html>

<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="photoList.aspx.vb" Inherits="WebPhoto.photoList" %>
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

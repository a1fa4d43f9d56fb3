<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="WebForm1.aspx.vb" Inherits="WebPhoto.WebForm1" %>
<%-- Language is C# only for the class that ASP.NET generates from this markup: Mono has no VB compiler for pages. The code-behind is VB. --%>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>BasicFit</title>
</head>
<body>
    <form id="form1" runat="server" enctype="multipart/form-data">
        <p><asp:Label ID="lblOScode" runat="server" Text="编号" /> <asp:TextBox ID="txtOScode" runat="server" /></p>
        <p><asp:Label ID="lblOScode0" runat="server" Text="描述" /> <asp:TextBox ID="ImgTip" runat="server" /></p>
        <p><asp:Label ID="lblOScode1" runat="server" Text="体型" /> <asp:TextBox ID="ImgFace" runat="server" /></p>
        <p><asp:Label ID="lblOScode2" runat="server" Text="性别" /> <asp:TextBox ID="ImgSex" runat="server" /></p>
        <p><asp:Label ID="lblOScode3" runat="server" Text="年龄" /> <asp:TextBox ID="FitAge" runat="server" /></p>
        <p><asp:Label ID="lblOScode4" runat="server" Text="状态" /> <asp:TextBox ID="FitState" runat="server" /></p>
        <p><asp:Label ID="lblOScode5" runat="server" Text="线条" /> <asp:TextBox ID="FitLine" runat="server" /></p>
        <p>
            <asp:Button ID="Button1" runat="server" Text="添加" />
            <asp:Button ID="Button2" runat="server" Text="修改" />
            <asp:Button ID="Button3" runat="server" Text="查询" />
        </p>
        <p>
            <asp:Label ID="lblmp" runat="server" Text="图片" /> <asp:FileUpload ID="FileUp1" runat="server" />
            <asp:Button ID="btnMpic" runat="server" Text="量体图片" />
            <asp:Button ID="btnSmallFabric" runat="server" Text="缩略图片" />
            <asp:Button ID="btnSmallDetail" runat="server" Text="工艺小图片" />
        </p>
        <asp:Image ID="Image1" runat="server" Visible="false" />
    </form>
</body>
</html>

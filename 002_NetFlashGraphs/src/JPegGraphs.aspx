<%@ Page AutoEventWireup="false" Inherits="NetFlashGraphs.JPegGraphs" %>
<%@ Register TagPrefix="cc1" Namespace="NetFlashGraphControls" Assembly="NetFlashGraphControls" %>
<!DOCTYPE html>
<html>
<head>
    <title>JPEG Graphs</title>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Label id="Label1" runat="server">JPEG Graphs</asp:Label>
        <asp:HyperLink id="HyperLink1" runat="server" NavigateUrl="Default.aspx">Flash Graphs</asp:HyperLink>
        <asp:HyperLink id="HyperLink2" runat="server" NavigateUrl="JPegGraphs.aspx">JPEG Graphs</asp:HyperLink>
        <cc1:NetGraph id="NetGraph1" runat="server" GraphType="JpgLine" BackColor="White" LineColor="Navy" FillColor="SteelBlue" FillOpacity="50"></cc1:NetGraph>
        <cc1:NetGraph id="NetGraph2" runat="server" GraphType="JpgBar" BackColor="White"></cc1:NetGraph>
        <cc1:NetGraph id="NetGraph3" runat="server" GraphType="JpgPie" BackColor="White"></cc1:NetGraph>
        <cc1:NetGraph id="NetGraph4" runat="server" GraphType="JpgLine" BackColor="White" LineColor="Navy" FillColor="SteelBlue" FillOpacity="50"></cc1:NetGraph>
        <cc1:NetGraph id="NetGraph5" runat="server" GraphType="JpgBar" BackColor="White"></cc1:NetGraph>
        <cc1:NetGraph id="NetGraph6" runat="server" GraphType="JpgPie" BackColor="White"></cc1:NetGraph>
        <asp:HyperLink id="Hyperlink3" runat="server" NavigateUrl="Default.aspx">Flash Graphs</asp:HyperLink>
        <asp:HyperLink id="Hyperlink4" runat="server" NavigateUrl="JPegGraphs.aspx">JPEG Graphs</asp:HyperLink>
    </form>
</body>
</html>

<%@ Page AutoEventWireup="false" Inherits="NetFlashGraphs.Tests.Hooks" %>
<%@ Register TagPrefix="cc1" Namespace="NetFlashGraphControls" Assembly="NetFlashGraphControls" %>
<!DOCTYPE html>
<html>
<body>
    <form id="Form1" method="post" runat="server">
        <cc1:NetGraph id="Replaced" runat="server" GraphType="JpgBar" BackColor="White"></cc1:NetGraph>
        <cc1:NetGraph id="Best" runat="server" GraphType="JpgBar" BackColor="White" GraphQuality="Best"></cc1:NetGraph>
        <cc1:NetGraph id="Lowest" runat="server" GraphType="JpgBar" BackColor="White" GraphQuality="Lowest"></cc1:NetGraph>
        <cc1:NetGraph id="LineGraph" runat="server" GraphType="JpgLine" FillColor="SteelBlue"></cc1:NetGraph>
        <cc1:NetGraph id="PieGraph" runat="server"></cc1:NetGraph>
    </form>
</body>
</html>

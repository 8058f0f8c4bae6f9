<%@ Page AutoEventWireup="false" Inherits="_Default" %>
<%@ Register Assembly="CrystalDecisions" Namespace="CrystalDecisions.Web" TagPrefix="CR" %>
<html>
<head runat="server"><title id="PageCaption" runat="server">Printare</title></head>
<body>
    <form id="form1" runat="server">
        <asp:Label ID="Label2" runat="server" />
        <asp:Label ID="l_mesaj" runat="server" />
        <asp:Label ID="l_parametrii" runat="server" />
        <asp:Label ID="l_session_id" runat="server" Visible="false" />
        <asp:Label ID="l_numeraport" runat="server" Visible="false" />
        <asp:Label ID="l_info" runat="server" Visible="false" />
        <asp:Label ID="l_decript" runat="server" Visible="false" />
        <CR:CrystalReportViewer ID="CrystalReportViewer1" runat="server" />
    </form>
</body>
</html>

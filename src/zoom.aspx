<%@ Page AutoEventWireup="false" Inherits="zoom" %>
<html>
<body>
    <form id="form1" runat="server">
        <div id="DIV1" runat="server">
            <asp:Label ID="Label8" runat="server" Visible="false" />
            <asp:GridView ID="GridView2" runat="server" AutoGenerateColumns="false" AllowPaging="true"
                OnPageIndexChanging="paginare" OnSelectedIndexChanged="selraport">
                <Columns>
                    <asp:BoundField DataField="Name" HeaderText="Raport" />
                    <asp:CommandField ShowSelectButton="true" SelectText="Alege" />
                </Columns>
            </asp:GridView>
        </div>
        <input type="hidden" id="zoom_printare_info" runat="server" />
        <input type="hidden" id="sessions_id" runat="server" />
        <input type="hidden" id="zoom_printare_raport" runat="server" />
    </form>
</body>
</html>

<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="FrmActPayeePay.aspx.vb" Inherits="UI.OTPay.Web.FrmActPayeePay" %>

<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>應付金額</title>
</head>
<body>
    <script type="text/javascript">
        // Hands the session key of the chosen rows to the screen that opened this dialog.
        function fnGetInfo() {
            window.opener.fnGetInfo(document.getElementById('ctl_SessionID').value);
        }
    </script>
    <form id="form1" runat="server">
        <table id="Table1" runat="server">
            <tr>
                <td>批號</td>
                <td>
                    <asp:TextBox ID="ctl_AceWordNum" runat="server" />
                    <asp:Button ID="btnList" runat="server" Text="查詢" />
                    <asp:Button ID="btnOK" runat="server" Text="確定" />
                    <input type="hidden" id="ctl_SessionID" runat="server" />
                </td>
            </tr>
        </table>
        <asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="false">
            <Columns>
                <asp:TemplateField HeaderText="選取">
                    <ItemTemplate><asp:CheckBox ID="CBdgSelect" runat="server" /></ItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="科目年度別">
                    <ItemTemplate><asp:TextBox ID="TBdgAcvOutlayYear" runat="server" ReadOnly="true" Text='<%# Eval("科目年度別") %>' /></ItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="經費歸屬單位">
                    <ItemTemplate><asp:TextBox ID="TBdgAcvBgtDepCode" runat="server" ReadOnly="true" Text='<%# Eval("部門代碼") %>' /> <%# Eval("部門名稱") %></ItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="計畫">
                    <ItemTemplate><asp:TextBox ID="TBdgAcvPlanCode" runat="server" ReadOnly="true" Text='<%# Eval("計畫代碼") %>' /> <%# Eval("計畫名稱") %></ItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="用途別">
                    <ItemTemplate><asp:TextBox ID="TBdgAcvOutlayCode" runat="server" ReadOnly="true" Text='<%# Eval("用途別代碼") %>' /> <%# Eval("用途別名稱") %></ItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="應付金額">
                    <ItemTemplate><asp:Label ID="LBdgAcvMoney" runat="server" Text='<%# Eval("應付金額", "{0:#,0.##}") %>' /></ItemTemplate>
                </asp:TemplateField>
            </Columns>
        </asp:GridView>
    </form>
</body>
</html>

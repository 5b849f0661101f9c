<%@ Page Language="vb" AutoEventWireup="true" %>
<%@ Import Namespace="MySessionTools" %>
<%-- Example page. It stands in for the larger system's sign-in (it keeps a working year in the
     session) and for the screen that opens the payee dialog: it opens FrmActPayeePay.aspx with
     a query string, and its fnGetInfo(key) shows the table that the dialog stored under key. --%>
<script runat="server">
    Protected Sub Page_Load(sender As Object, e As EventArgs)
        If Request("year") IsNot Nothing Then SessionManager.Default_Year = CInt(Request("year"))
        If Request("key") IsNot Nothing Then
            gvResult.DataSource = Session(Request("key"))
            gvResult.DataBind()
        End If
    End Sub
</script>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>UIOTPayWeb example</title>
    <script type="text/javascript">
        function fnOpen() {
            window.open('FrmActPayeePay.aspx?' + document.getElementById('query').value, 'payee', 'width=1000,height=600');
        }
        function fnGetInfo(key) {
            location.href = 'Default.aspx?key=' + encodeURIComponent(key);
        }
    </script>
</head>
<body>
    <form method="get" action="Default.aspx">
        年度 <input name="year" value="<%= SessionManager.Default_Year %>" /> <input type="submit" value="登入" />
    </form>
    <p>
        <input id="query" size="90" value="sessionID=&amp;acmYear=115&amp;acmNo=1&amp;acmNo1=0&amp;acpPayYear=115&amp;acpPayNo=1&amp;type=1" />
        <input type="button" value="開啟" onclick="fnOpen();" />
    </p>
    <form runat="server"><asp:GridView ID="gvResult" runat="server" /></form>
</body>
</html>

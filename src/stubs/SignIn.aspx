<%-- Stand-in for the portal's sign-in service, which this project doesn't hold: it checks no password, only sets the portal session. --%>
<%@ Page Language="VB" %>
<script runat="server">
    Protected Sub btnSignIn_Click(ByVal sender As Object, ByVal e As EventArgs)
        If txtUserCode.Text.Trim() = "" Then
            lblMessage.Text = "Enter a portal user code."
            Return
        End If
        Session("PortalUserCode") = txtUserCode.Text.Trim()
        Session("HoCode") = txtHoCode.Text.Trim()
        Response.Redirect(If(Request.QueryString("ReturnUrl"), "~/PP/PaymentHistory.aspx"))
    End Sub
</script>
<html>
<head><title>Sign in</title></head>
<body>
    <form id="form1" runat="server">
        <h2>Sign in</h2>
        <p>Portal user code <asp:TextBox ID="txtUserCode" runat="server" /></p>
        <p>Hospital code <asp:TextBox ID="txtHoCode" runat="server" /></p>
        <asp:Button ID="btnSignIn" runat="server" Text="Sign in" OnClick="btnSignIn_Click" />
        <asp:Label ID="lblMessage" runat="server" ForeColor="Red" />
    </form>
</body>
</html>

<%@ Page Language="VB" %>
<%-- Stand-in for the hospital system's sign-in, which is not part of this project: it asks for no password,
     keeps no users, stores the user code and hospital code in the session and returns to ReturnUrl. --%>
<script runat="server">
    Protected Sub BtnSignIn_Click(ByVal sender As Object, ByVal e As EventArgs)
        Session("UserCode") = TxtUserCode.Text.Trim()
        Session("HoCode") = TxtHoCode.Text.Trim().ToUpper()
        Response.Redirect(If(Request.QueryString("ReturnUrl"), "~/"))
    End Sub
</script>
<html>
<head><title>Sign in (stand-in)</title></head>
<body>
    <form id="LoginForm" runat="server">
        <p>Sign-in stand-in: no password.</p>
        <p>User code <asp:TextBox ID="TxtUserCode" runat="server" /></p>
        <p>Hospital code <asp:TextBox ID="TxtHoCode" runat="server" MaxLength="2" placeholder="KN" /></p>
        <asp:Button ID="BtnSignIn" runat="server" Text="Sign in" OnClick="BtnSignIn_Click" />
    </form>
</body>
</html>

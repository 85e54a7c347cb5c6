<%@ Page Language="VB" %>
<%-- Sign-in stand-in: the real sign-in lies outside this code. It puts the store and hospital
     codes typed here into the session, as the page expects, and opens Indent Conversion. --%>
<script runat="server">
    Protected Sub cmdSignIn_Click(ByVal sender As Object, ByVal e As EventArgs)
        Session("StoreCounter") = Trim(txtStore.Text)
        Session("HoCode") = Trim(txtHospital.Text)
        Response.Redirect("~/PharmacyStore/IndentConversion.aspx")
    End Sub
</script>
<html>
<head><title>Sign in</title></head>
<body>
    <form id="form1" runat="server">
        Store code <asp:TextBox ID="txtStore" runat="server" />
        Hospital code <asp:TextBox ID="txtHospital" runat="server" />
        <asp:Button ID="cmdSignIn" runat="server" Text="Sign in" OnClick="cmdSignIn_Click" />
    </form>
</body>
</html>

<%-- Sign-in stand-in: the hospital system's sign-in is not part of this site. It checks no password; it keeps
     the hospital code, user code and user name in the session and goes back to ReturnUrl. The start script
     copies it to ~/Login.aspx. --%>
<%@ Page Language="VB" %>
<script runat="server">
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Request.HttpMethod = "POST" Then
            Session("HOCODE") = Request.Form("hocode")
            Session("UserCode") = Request.Form("usercode")
            Session("UserName") = Request.Form("username")
            Response.Redirect(If(Request("ReturnUrl"), "~/NS/NS_DischargeRequisition.aspx"))
        End If
    End Sub
</script>
<!DOCTYPE html>
<html>
<head><title>Sign in</title></head>
<body>
    <h3>Sign in (stand-in)</h3>
    <form method="post">
        <p>Hospital code <input name="hocode" /></p>
        <p>User code <input name="usercode" /></p>
        <p>User name <input name="username" /></p>
        <input type="submit" value="Sign in" />
    </form>
</body>
</html>

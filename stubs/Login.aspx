<%@ Page Language="VB" %>
<%-- Sign-in stand-in: the hospital's sign-in is not rebuilt. This plain page takes a user code,
     user name and hospital code, puts them into the session and returns to ReturnUrl. --%>
<script runat="server">
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Request.HttpMethod = "POST" Then
            Session("UserCode") = Request.Form("UserCode")
            Session("UserName") = Request.Form("UserName")
            Session("HoCode") = Request.Form("HoCode")
            Response.Redirect(If(Request.QueryString("ReturnUrl"), "~/EMR/OPConsultation.aspx"))
        End If
    End Sub
</script>
<!DOCTYPE html>
<html>
<head><title>Sign in (stand-in)</title></head>
<body>
    <form method="post">
        <p>User code <input name="UserCode" /></p>
        <p>User name <input name="UserName" /></p>
        <p>Hospital code <input name="HoCode" /></p>
        <p><button type="submit">Sign in</button></p>
    </form>
</body>
</html>

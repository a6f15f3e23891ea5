<%@ Page Language="VB" %>
<%-- Stand-in for the hospital system's sign-in, which is not part of this project: keeps the user code given in the session. --%>
<script runat="server">
    Sub Page_Load()
        If Request("UserCode") <> "" Then
            Session("UserCode") = Request("UserCode")
            Response.Redirect(If(Request("ReturnUrl"), "~/"))
        End If
    End Sub
</script>
<form>
    User code <input name="UserCode" />
    <input type="hidden" name="ReturnUrl" value="<%= HttpUtility.HtmlAttributeEncode(Request("ReturnUrl")) %>" />
    <button>Sign in</button>
</form>

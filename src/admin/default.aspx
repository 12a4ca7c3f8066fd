<%@ Page Language="VB" %>
<script runat="server">
' A logged-in user goes on to the upload files list, anyone else to the login page
Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
    Response.Redirect(If(CStr(Session("Travel_System_Centralized_Status_UserName")) <> "", "UploadFileslist.aspx", "login.aspx"))
End Sub
</script>

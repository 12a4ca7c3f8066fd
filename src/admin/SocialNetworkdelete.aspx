<%@ Page Language="VB" MasterPageFile="masterpage.master" Inherits="ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED.SocialNetworkdelete" CodePage="65001" %>
<asp:Content ID="Content1" ContentPlaceHolderID="Content" Runat="Server">
<script type="text/javascript">
<!--
var SocialNetwork_delete = new ew_FormObj("SocialNetwork_delete", "delete");

// -->
</script>
<script type="text/javascript">

SocialNetwork_delete.ValidateRequired = true; // uses JavaScript validation
//-->
</script>
<% ' Load recordset
SocialNetwork_delete.Recordset = SocialNetwork_delete.LoadRecordset()
If SocialNetwork_delete.TotalRecs <= 0 Then ' No record found, exit
if not SocialNetwork_delete.Recordset Is Nothing Then
	SocialNetwork_delete.Recordset.Close()
	SocialNetwork_delete.Recordset.Dispose()
end if
SocialNetwork_delete.Page_Terminate("SocialNetworklist.aspx") ' Return to list
End If
%>
<p class="aspnetmaker ewTitle"><%= Language.Phrase("Delete") %>&nbsp;<%= Language.Phrase("TblTypeTABLE") %><%= SocialNetwork.TableCaption %></p>
<p class="aspnetmaker"><a href="<%= SocialNetwork.ReturnUrl %>"><%= Language.Phrase("GoBack") %></a></p>
<% SocialNetwork_delete.ShowPageHeader() %><% SocialNetwork_delete.ShowMessage() %>
<form method="post">
<p />
<input type="hidden" name="t" id="t" value="SocialNetwork" />
<input type="hidden" name="a_delete" id="a_delete" value="D" />
<% Dim keyvalue As String
For Each key As Object In SocialNetwork_delete.RecKeys
	If IsArray(key) Then
		keyvalue = String.Join(",", DirectCast(key, String()))
	Else
		keyvalue = Convert.ToString(key)
	End If
%>
<input type="hidden" name="key_m" id="key_m" value="<%= ew_HtmlEncode(keyvalue) %>" />
<% Next %>
<table class="ewGrid"><tr><td class="ewGridContent">
<div class="ewGridMiddlePanel">
<table cellspacing="0" class="ewTable ewTableSeparate">
<%= SocialNetwork.TableCustomInnerHtml %>
	<thead>
	<tr class="ewTableHeader">
		<td valign="top"><%= SocialNetwork.SocialNetworkName.FldCaption %></td>
	</tr>
	</thead>
	<tbody>
<%
SocialNetwork_delete.RecCnt = 0
Do While SocialNetwork_delete.Recordset.Read()
	SocialNetwork_delete.RecCnt += 1

	' Set row properties
	SocialNetwork.ResetAttrs()
	SocialNetwork.RowType = EW_ROWTYPE_VIEW ' View

	' Get the field contents
	SocialNetwork_delete.LoadRowValues(SocialNetwork_delete.Recordset)

	' Render row
	SocialNetwork_delete.RenderRow()
%>
	<tr<%= SocialNetwork.RowAttributes %>>
		<td<%= SocialNetwork.SocialNetworkName.CellAttributes %>>
<div<%= SocialNetwork.SocialNetworkName.ViewAttributes %>>
<% If ew_NotEmpty(SocialNetwork.SocialNetworkName.LinkAttributes) Then %>
<a<%= SocialNetwork.SocialNetworkName.LinkAttributes %>><%= SocialNetwork.SocialNetworkName.ListViewValue %></a>
<% Else %><%= SocialNetwork.SocialNetworkName.ListViewValue %>
<% End If %>
</div>
</td>
	</tr>
<%
Loop
SocialNetwork_delete.Recordset.Close()
SocialNetwork_delete.Recordset.Dispose()
%>
	</tbody>
</table>
</div>
</td></tr></table>
<p />
<input type="submit" name="Action" id="Action" value="<%= ew_BtnCaption(Language.Phrase("DeleteBtn")) %>" />
</form>
<% SocialNetwork_delete.ShowPageFooter() %>
<script language="JavaScript" type="text/javascript">
<!--
// Write your table-specific startup script here
// document.write("page loaded");
//-->
</script>
</asp:Content>

<%@ Page Language="vb" ValidateRequest="false" AutoEventWireup="false" Inherits="ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED.CompanyRequestRegeisterview" MasterPageFile="masterpage.master" %>

<asp:Content ContentPlaceHolderID="Content" Runat="Server">
<% If ew_Empty(CompanyRequestRegeister.Export) Then %>
<script Language="JavaScript" type="text/javascript">
<!--
var CompanyRequestRegeister_view = new ew_Form("CompanyRequestRegeister_view");
CompanyRequestRegeister_view.ValidateRequired = true; // uses JavaScript validation
// -->
</script>
<% End If %>
<p class="aspnetmaker ewTitle"><%= Language.Phrase("View") %>&nbsp;<%=Language.Phrase("TblTypeTABLE")%><%= CompanyRequestRegeister.TableCaption %>
&nbsp;&nbsp;<% CompanyRequestRegeister_view.ExportOptions.Render("body")%>
</p>
<% If ew_Empty(CompanyRequestRegeister.Export) Then %>
<p class="aspnetmaker">
<a href="<%= CompanyRequestRegeister_view.ListUrl %>"><%= Language.Phrase("BackToList") %></a>&nbsp;
<% If Security.CanAdd Then %>
<a href="<%= CompanyRequestRegeister_view.AddUrl %>"><%= Language.Phrase("ViewPageAddLink") %></a>&nbsp;
<% End If %>
<% If Security.CanEdit  Then %>
<a href="<%= CompanyRequestRegeister_view.EditUrl %>"><%= Language.Phrase("ViewPageEditLink") %></a>&nbsp;
<% End If %>
<% If Security.CanDelete Then %>
<a href="<%= CompanyRequestRegeister_view.DeleteUrl %>"><%= Language.Phrase("ViewPageDeleteLink") %></a>&nbsp;
<% End If %>
<% End If %>
</p>
<% CompanyRequestRegeister_view.ShowPageHeader()%>
<% CompanyRequestRegeister_view.ShowMessage%>
<p />
<table cellspacing="0" class="ewGrid"><tr><td class="ewGridContent">
<div class="ewGridMiddlePanel">
<table cellspacing="0" class="ewTable">
<% If CompanyRequestRegeister.CompanyName.Visible Then %>
	<tr id="r_CompanyName"<%= CompanyRequestRegeister.RowAttributes %>>
		<td class="ewTableHeader"><%= CompanyRequestRegeister.CompanyName.FldCaption %></td>
		<td<%=CompanyRequestRegeister.CompanyName.CellAttributes%>>
<div<%= CompanyRequestRegeister.CompanyName.ViewAttributes %>>
<% If ew_NotEmpty(CompanyRequestRegeister.CompanyName.LinkAttributes) Then%>
<a<%=CompanyRequestRegeister.CompanyName.LinkAttributes%>><%= CompanyRequestRegeister.CompanyName.ViewValue%></a>
<% Else %>
<%= CompanyRequestRegeister.CompanyName.ViewValue%>
<% End If %>
</div>
</td>
	</tr>
<% End If %>
<% If CompanyRequestRegeister.CompanyMail.Visible Then %>
	<tr id="r_CompanyMail"<%= CompanyRequestRegeister.RowAttributes %>>
		<td class="ewTableHeader"><%= CompanyRequestRegeister.CompanyMail.FldCaption %></td>
		<td<%=CompanyRequestRegeister.CompanyMail.CellAttributes%>>
<div<%= CompanyRequestRegeister.CompanyMail.ViewAttributes %>>
<% If ew_NotEmpty(CompanyRequestRegeister.CompanyMail.LinkAttributes) Then%>
<a<%=CompanyRequestRegeister.CompanyMail.LinkAttributes%>><%= CompanyRequestRegeister.CompanyMail.ViewValue%></a>
<% Else %>
<%= CompanyRequestRegeister.CompanyMail.ViewValue%>
<% End If %>
</div>
</td>
	</tr>
<% End If %>
<% If CompanyRequestRegeister.CompanyPhone.Visible Then %>
	<tr id="r_CompanyPhone"<%= CompanyRequestRegeister.RowAttributes %>>
		<td class="ewTableHeader"><%= CompanyRequestRegeister.CompanyPhone.FldCaption %></td>
		<td<%=CompanyRequestRegeister.CompanyPhone.CellAttributes%>>
<div<%= CompanyRequestRegeister.CompanyPhone.ViewAttributes %>><%= CompanyRequestRegeister.CompanyPhone.ViewValue%></div>
</td>
	</tr>
<% End If %>
<% If CompanyRequestRegeister.CompnyAddress.Visible Then %>
	<tr id="r_CompnyAddress"<%= CompanyRequestRegeister.RowAttributes %>>
		<td class="ewTableHeader"><%= CompanyRequestRegeister.CompnyAddress.FldCaption %></td>
		<td<%=CompanyRequestRegeister.CompnyAddress.CellAttributes%>>
<div<%= CompanyRequestRegeister.CompnyAddress.ViewAttributes %>><%= CompanyRequestRegeister.CompnyAddress.ViewValue%></div>
</td>
	</tr>
<% End If %>
<% If CompanyRequestRegeister.CompanyPassword.Visible Then %>
	<tr id="r_CompanyPassword"<%= CompanyRequestRegeister.RowAttributes %>>
		<td class="ewTableHeader"><%= CompanyRequestRegeister.CompanyPassword.FldCaption %></td>
		<td<%=CompanyRequestRegeister.CompanyPassword.CellAttributes%>>
<div<%= CompanyRequestRegeister.CompanyPassword.ViewAttributes %>><%= CompanyRequestRegeister.CompanyPassword.ViewValue%></div>
</td>
	</tr>
<% End If %>
<% If CompanyRequestRegeister.IsConfirmed.Visible Then %>
	<tr id="r_IsConfirmed"<%= CompanyRequestRegeister.RowAttributes %>>
		<td class="ewTableHeader"><%= CompanyRequestRegeister.IsConfirmed.FldCaption %></td>
		<td<%=CompanyRequestRegeister.IsConfirmed.CellAttributes%>>
<% If Convert.ToString(CompanyRequestRegeister.IsConfirmed.CurrentValue) = "1" Then %>
<input type="checkbox" value="<%= CompanyRequestRegeister.IsConfirmed.ViewValue%>" checked onclick="this.form.reset();" disabled="disabled" />
<% Else %>
<input type="checkbox" value="<%= CompanyRequestRegeister.IsConfirmed.ViewValue%>" onclick="this.form.reset();" disabled="disabled" />
<% End If %></td>
	</tr>
<% End If %>
<% If CompanyRequestRegeister.RegisterDate.Visible Then %>
	<tr id="r_RegisterDate"<%= CompanyRequestRegeister.RowAttributes %>>
		<td class="ewTableHeader"><%= CompanyRequestRegeister.RegisterDate.FldCaption %></td>
		<td<%=CompanyRequestRegeister.RegisterDate.CellAttributes%>>
<div<%= CompanyRequestRegeister.RegisterDate.ViewAttributes %>><%= CompanyRequestRegeister.RegisterDate.ViewValue%></div>
</td>
	</tr>
<% End If %>
<% If CompanyRequestRegeister.UserID_Add.Visible Then %>
	<tr id="r_UserID_Add"<%= CompanyRequestRegeister.RowAttributes %>>
		<td class="ewTableHeader"><%= CompanyRequestRegeister.UserID_Add.FldCaption %></td>
		<td<%=CompanyRequestRegeister.UserID_Add.CellAttributes%>>
<div<%= CompanyRequestRegeister.UserID_Add.ViewAttributes %>><%= CompanyRequestRegeister.UserID_Add.ViewValue%></div>
</td>
	</tr>
<% End If %>
<% If CompanyRequestRegeister.Date_Add.Visible Then %>
	<tr id="r_Date_Add"<%= CompanyRequestRegeister.RowAttributes %>>
		<td class="ewTableHeader"><%= CompanyRequestRegeister.Date_Add.FldCaption %></td>
		<td<%=CompanyRequestRegeister.Date_Add.CellAttributes%>>
<div<%= CompanyRequestRegeister.Date_Add.ViewAttributes %>><%= CompanyRequestRegeister.Date_Add.ViewValue%></div>
</td>
	</tr>
<% End If %>
<% If CompanyRequestRegeister.UserID_Edit.Visible Then %>
	<tr id="r_UserID_Edit"<%= CompanyRequestRegeister.RowAttributes %>>
		<td class="ewTableHeader"><%= CompanyRequestRegeister.UserID_Edit.FldCaption %></td>
		<td<%=CompanyRequestRegeister.UserID_Edit.CellAttributes%>>
<div<%= CompanyRequestRegeister.UserID_Edit.ViewAttributes %>><%= CompanyRequestRegeister.UserID_Edit.ViewValue%></div>
</td>
	</tr>
<% End If %>
<% If CompanyRequestRegeister.Date_Edit.Visible Then %>
	<tr id="r_Date_Edit"<%= CompanyRequestRegeister.RowAttributes %>>
		<td class="ewTableHeader"><%= CompanyRequestRegeister.Date_Edit.FldCaption %></td>
		<td<%=CompanyRequestRegeister.Date_Edit.CellAttributes%>>
<div<%= CompanyRequestRegeister.Date_Edit.ViewAttributes %>><%= CompanyRequestRegeister.Date_Edit.ViewValue%></div>
</td>
	</tr>
<% End If %>
</table>
</div>
</td></tr></table>
<p />
<% CompanyRequestRegeister_view.ShowPageFooter()%>
<% If ew_Empty(CompanyRequestRegeister.Export) Then %>
<script language="JavaScript" type="text/javascript">
<!--
// Write your table-specific startup script here
// document.write("page loaded");
//-->
</script>
<% End If %>
</asp:Content>

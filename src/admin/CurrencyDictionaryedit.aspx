<%@ Page Language="VB" AutoEventWireup="true" Inherits="ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED.CurrencyDictionaryedit" ClassName="CurrencyDictionaryedit" MasterPageFile="masterpage.master" CodePage="65001" %>
<%@ Import Namespace="AspNetMaker9_Travel_System_Centralized" %>
<asp:Content ID="EWContent" ContentPlaceHolderID="Content" Runat="Server">
<!-- Begin Main Content -->
<script type="text/javascript">

// Create Ajax object
var EW_UseJavaScript = false;
var CurrencyDictionary_edit = new ew_Page();

// Page properties
CurrencyDictionary_edit.PageID = "edit"; // Page ID
var EW_PAGE_ID = CurrencyDictionary_edit.PageID; // For backward compatibility

// Form object
var fCurrencyDictionaryedit = new ew_Form("fCurrencyDictionaryedit");

// Validate form
fCurrencyDictionaryedit.Validate = function(fobj)
{
	var elm, felm, uelm;
	if (this.PreSaveFunc && !this.PreSaveFunc()) return false;
	var infix = "";
	elm = fobj.elements["x" + infix + "_CurrencyID"];
	if (elm && elm.type != "hidden" && !ew_CheckInteger(elm.value)) // skip hidden field
		return ew_OnError(this, elm, "<%= ew_JsEncode2(CurrencyDictionary.CurrencyID.FldErrMsg) %>");
		elm = fobj.elements["x" + infix + "_LanguageID"];
		if (elm && elm.type != "hidden" && !ew_CheckInteger(elm.value)) // skip hidden field
			return ew_OnError(this, elm, "<%= ew_JsEncode2(CurrencyDictionary.LanguageID.FldErrMsg) %>");
		elm = fobj.elements["x" + infix + "_UserID_Add"];
		if (elm && elm.type != "hidden" && !ew_CheckInteger(elm.value)) // skip hidden field
			return ew_OnError(this, elm, "<%= ew_JsEncode2(CurrencyDictionary.UserID_Add.FldErrMsg) %>");
		elm = fobj.elements["x" + infix + "_UserID_Edit"];
		if (elm && elm.type != "hidden" && !ew_CheckInteger(elm.value)) // skip hidden field
			return ew_OnError(this, elm, "<%= ew_JsEncode2(CurrencyDictionary.UserID_Edit.FldErrMsg) %>");

	// Call Form Custom Validate event
	if (!this.Form_CustomValidate(fobj))
		return false;
	return true;
}

// Form_CustomValidate event
fCurrencyDictionaryedit.Form_CustomValidate = 
 function(fobj) { // DO NOT CHANGE THIS LINE!

 	// Your custom validation code here, return false if invalid.
 	return true;
 }

CurrencyDictionary_edit.ValidateRequired = true; // uses JavaScript validation
</script>
<script type="text/javascript">
var ew_UseJavaScriptWhenAjax = true;
EW_UseJavaScript = true; // DO NOT CHANGE, NEEDED FOR CALENDAR
</script>
<p class="ewTitle"><%= Language.Phrase("Edit") %>&nbsp;<%= Language.Phrase("TblTypeVIEW") %><%= CurrencyDictionary.TableCaption %></p>
<p class="aspnetmaker"><a href="<%= CurrencyDictionary.ReturnUrl %>"><%= Language.Phrase("GoBack") %></a></p>
<% CurrencyDictionary_edit.ShowPageHeader() %>
<% CurrencyDictionary_edit.ShowMessage() %>
<form name="fCurrencyDictionaryedit" id="fCurrencyDictionaryedit" action="<%= ew_CurrentPage %>" method="post" onsubmit="return window.fCurrencyDictionaryedit.Validate(this)">
<p>
<input type="hidden" name="t" id="t" value="CurrencyDictionary" />
<input type="hidden" name="a_edit" id="a_edit" value="U" />
<table cellspacing="0" class="ewGrid"><tr><td>
<table id="tbl_CurrencyDictionaryedit" cellspacing="0" class="ewTable">
<% If CurrencyDictionary.DictionaryID.Visible Then ' DictionaryID %>
	<tr id="r_DictionaryID"<%= CurrencyDictionary.RowAttributes %>>
		<td class="ewTableHeader"><%= CurrencyDictionary.DictionaryID.FldCaption %></td>
		<td<%= CurrencyDictionary.DictionaryID.CellAttributes %>><span id="el_DictionaryID">
<div<%= CurrencyDictionary.DictionaryID.ViewAttributes %>><%= CurrencyDictionary.DictionaryID.EditValue %></div>
<input type="hidden" name="x_DictionaryID" id="x_DictionaryID" value="<%= ew_HtmlEncode(CurrencyDictionary.DictionaryID.CurrentValue) %>" />
</span><%= CurrencyDictionary.DictionaryID.CustomMsg %></td>
	</tr>
<% End If %>
<% If CurrencyDictionary.CurrencyID.Visible Then ' CurrencyID %>
	<tr id="r_CurrencyID"<%= CurrencyDictionary.RowAttributes %>>
		<td class="ewTableHeader"><%= CurrencyDictionary.CurrencyID.FldCaption %></td>
		<td<%= CurrencyDictionary.CurrencyID.CellAttributes %>><span id="el_CurrencyID">
<input type="text" name="x_CurrencyID" id="x_CurrencyID" size="30" value="<%= CurrencyDictionary.CurrencyID.EditValue %>"<%= CurrencyDictionary.CurrencyID.EditAttributes %> />
</span><%= CurrencyDictionary.CurrencyID.CustomMsg %></td>
	</tr>
<% End If %>
<% If CurrencyDictionary.zName.Visible Then ' zName %>
	<tr id="r_zName"<%= CurrencyDictionary.RowAttributes %>>
		<td class="ewTableHeader"><%= CurrencyDictionary.zName.FldCaption %></td>
		<td<%= CurrencyDictionary.zName.CellAttributes %>><span id="el_zName">
<textarea name="x_zName" id="x_zName" cols="35" rows="4"<%= CurrencyDictionary.zName.EditAttributes %>><%= CurrencyDictionary.zName.EditValue %></textarea>
</span><%= CurrencyDictionary.zName.CustomMsg %></td>
	</tr>
<% End If %>
<% If CurrencyDictionary.LanguageID.Visible Then ' LanguageID %>
	<tr id="r_LanguageID"<%= CurrencyDictionary.RowAttributes %>>
		<td class="ewTableHeader"><%= CurrencyDictionary.LanguageID.FldCaption %></td>
		<td<%= CurrencyDictionary.LanguageID.CellAttributes %>><span id="el_LanguageID">
<input type="text" name="x_LanguageID" id="x_LanguageID" size="30" value="<%= CurrencyDictionary.LanguageID.EditValue %>"<%= CurrencyDictionary.LanguageID.EditAttributes %> />
</span><%= CurrencyDictionary.LanguageID.CustomMsg %></td>
	</tr>
<% End If %>
<% If CurrencyDictionary.UserID_Add.Visible Then ' UserID_Add %>
	<tr id="r_UserID_Add"<%= CurrencyDictionary.RowAttributes %>>
		<td class="ewTableHeader"><%= CurrencyDictionary.UserID_Add.FldCaption %></td>
		<td<%= CurrencyDictionary.UserID_Add.CellAttributes %>><span id="el_UserID_Add">
<input type="text" name="x_UserID_Add" id="x_UserID_Add" size="30" value="<%= CurrencyDictionary.UserID_Add.EditValue %>"<%= CurrencyDictionary.UserID_Add.EditAttributes %> />
</span><%= CurrencyDictionary.UserID_Add.CustomMsg %></td>
	</tr>
<% End If %>
<% If CurrencyDictionary.Date_Add.Visible Then ' Date_Add %>
	<tr id="r_Date_Add"<%= CurrencyDictionary.RowAttributes %>>
		<td class="ewTableHeader"><%= CurrencyDictionary.Date_Add.FldCaption %></td>
		<td<%= CurrencyDictionary.Date_Add.CellAttributes %>><span id="el_Date_Add">
<input type="text" name="x_Date_Add" id="x_Date_Add" value="<%= CurrencyDictionary.Date_Add.EditValue %>"<%= CurrencyDictionary.Date_Add.EditAttributes %> />
</span><%= CurrencyDictionary.Date_Add.CustomMsg %></td>
	</tr>
<% End If %>
<% If CurrencyDictionary.UserID_Edit.Visible Then ' UserID_Edit %>
	<tr id="r_UserID_Edit"<%= CurrencyDictionary.RowAttributes %>>
		<td class="ewTableHeader"><%= CurrencyDictionary.UserID_Edit.FldCaption %></td>
		<td<%= CurrencyDictionary.UserID_Edit.CellAttributes %>><span id="el_UserID_Edit">
<input type="text" name="x_UserID_Edit" id="x_UserID_Edit" size="30" value="<%= CurrencyDictionary.UserID_Edit.EditValue %>"<%= CurrencyDictionary.UserID_Edit.EditAttributes %> />
</span><%= CurrencyDictionary.UserID_Edit.CustomMsg %></td>
	</tr>
<% End If %>
<% If CurrencyDictionary.Date_Edit.Visible Then ' Date_Edit %>
	<tr id="r_Date_Edit"<%= CurrencyDictionary.RowAttributes %>>
		<td class="ewTableHeader"><%= CurrencyDictionary.Date_Edit.FldCaption %></td>
		<td<%= CurrencyDictionary.Date_Edit.CellAttributes %>><span id="el_Date_Edit">
<input type="text" name="x_Date_Edit" id="x_Date_Edit" value="<%= CurrencyDictionary.Date_Edit.EditValue %>"<%= CurrencyDictionary.Date_Edit.EditAttributes %> />
</span><%= CurrencyDictionary.Date_Edit.CustomMsg %></td>
	</tr>
<% End If %>
</table>
</div>
</td></tr></table>
<p />
<input type="submit" name="btnAction" id="btnAction" value="<%= ew_BtnCaption(Language.Phrase("EditBtn")) %>" />
</form>
<% CurrencyDictionary_edit.ShowPageFooter() %>
<script language="JavaScript" type="text/javascript">
<!--
// Write your table-specific startup script here
// document.write("page loaded");
//-->
</script>
<!-- End Main Content -->
</asp:Content>

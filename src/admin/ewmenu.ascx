<%@ Control Language="VB" AutoEventWireup="false" Inherits="ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED._ewmenu" %>
<% Dim lang As AspNetMaker9_Travel_System_Centralized.cLanguage = CType(Page, AspNetMaker9_Travel_System_Centralized).Language %>
<input type="hidden" id="hMenu" runat="server" />
<p class="aspnetmaker ewMenu">
<a href="UploadFileslist.aspx"><%= lang.TablePhrase("UploadFiles", "TblCaption") %></a>&nbsp;&nbsp;
<a href="ClientContactadd.aspx"><%= lang.TablePhrase("ClientContact", "TblCaption") %></a>
</p>

Imports System.Resources
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED.Security
Imports ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED.crFunctions

Partial Public Class _masterpage
    Inherits System.Web.UI.MasterPage
 
End Class

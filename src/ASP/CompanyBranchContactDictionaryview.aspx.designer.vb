Option Strict On
Option Explicit On

Imports ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED
Imports System.Web
Imports System.Web.Caching
Imports System.Web.SessionState
Imports System.Web.Security
Imports System.Web.Profile
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebParts
Imports System.Web.UI.HtmlControls

Namespace Global.ASP
    
    Partial Public Class CompanyBranchContactDictionaryview
    End Class
End Namespace

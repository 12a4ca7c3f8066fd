Imports ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED
Imports System.Web
Imports System.Web.UI

Namespace Global.ASP
    Public Class _login
        Inherits Global.ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED._login

        ''' <summary>
        ''' Shared across all instances of the page type, so the string resource and the dependency
        ''' list are built by the first constructed instance and then reused by every later one.
        ''' </summary>
        Private Shared __initialized As Boolean

        ''' <summary>
        ''' Loaded once by the first instance. FrameworkInitialize then points each instance at it,
        ''' so RenderContent can write slices of it by offset and length.
        ''' </summary>
        Private Shared __stringResource As Object

        ''' <summary>
        ''' Built once from the six paths listed in the constructor, then attached to every instance
        ''' in FrameworkInitialize.
        ''' </summary>
        Private Shared __fileDependencies As Object

        Public Sub New()
            AppRelativeVirtualPath = "~/admin/login.aspx"
            If Not __initialized Then
                __stringResource = ReadStringResource()
                ' The bound 5 gives six slots, indexes 0 through 5, one for each path assigned
                ' below.
                Dim dependencies(5) As String
                dependencies(0) = "~/admin/login.aspx"
                dependencies(1) = "~/admin/ewmenu.ascx"
                dependencies(2) = "~/admin/ewmenu.ascx.vb"
                dependencies(3) = "~/admin/masterpage.master"
                dependencies(4) = "~/admin/masterpage.master.vb"
                dependencies(5) = "~/admin/login.aspx.vb"
                __fileDependencies = GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' Runs for every instance, not only the first, so each request gets this script
            ' timeout in seconds.
            Server.ScriptTimeout = 30000000
        End Sub

        Private Sub BuildControlContent(ByVal ctrl As Control)
            ' The placeholder gets no child controls; its output comes entirely from RenderContent
            ' writing straight to the writer.
            ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf RenderContent))
        End Sub

        ''' <summary>
        ''' Produces the master page's Content region at render time. It mixes resource slices,
        ''' literal markup and values from login, so Page_Load must already have created login and
        ''' Page_Main must have settled sUsername and sLoginType.
        ''' </summary>
        Private Sub RenderContent(ByVal w As HtmlTextWriter, ByVal parameterContainer As Control)
            ' Writes the 932-character slice of the shared string resource that starts at offset
            ' 4997.
            WriteUTF8ResourceString(w, 4997, 932, True)
            w.Write(vbCrLf & "login.ValidateRequired = true;" & vbCrLf)
            w.Write(vbCrLf & "//-->" & vbCrLf & "</script>" & vbCrLf & "<p class=""aspnetmaker ewTitle"">")
            w.Write(Language.Phrase("LoginPage"))
            w.Write("</p>" & vbCrLf)
            login.ShowPageHeader()
            login.ShowMessage()
            w.Write(vbCrLf & "<form method=""post"" onsubmit=""return login.ValidateForm(this);"">" & vbCrLf & "<table border=""0"" cellspacing=""0"" cellpadding=""4"">" & vbCrLf & vbTab & "<tr>" & vbCrLf & vbTab & vbTab & "<td><span class=""aspnetmaker"">")
            w.Write(Language.Phrase("Username"))
            w.Write("</span></td>" & vbCrLf & vbTab & vbTab & "<td><span class=""aspnetmaker""><input type=""text"" name=""username"" id=""username"" size=""20"" value=""")
            ' Pre-fills the name box with whatever Page_Main settled on: the name posted by the
            ' user, the name held in session during a pending login, or the name restored from
            ' cookies.
            w.Write(login.sUsername)
            w.Write(""" /></span></td>" & vbCrLf & vbTab & "</tr>" & vbCrLf & vbTab & "<tr>" & vbCrLf & vbTab & vbTab & "<td><span class=""aspnetmaker"">")
            w.Write(Language.Phrase("Password"))
            WriteUTF8ResourceString(w, 5929, 265, True)
            ' The three radio buttons share one name, and sLoginType picks which one is checked.
            ' Because sLoginType has no initializer, a Nothing value compares equal to "" in VB,
            ' so "always ask" is checked in that case.
            If login.sLoginType = "a" Then w.Write(" checked=""checked""")
            w.Write(" />")
            w.Write(Language.Phrase("AutoLogin"))
            w.Write("</label><br />" & vbCrLf & vbTab & vbTab & "<label><input type=""radio"" name=""rememberme"" id=""rememberme"" value=""u""")
            If login.sLoginType = "u" Then w.Write("  checked=""checked""")
            w.Write(" />")
            w.Write(Language.Phrase("SaveUserName"))
            w.Write("</label><br />" & vbCrLf & vbTab & vbTab & "<label><input type=""radio"" name=""rememberme"" id=""rememberme"" value=""""")
            If login.sLoginType = "" Then w.Write(" checked=""checked""")
            w.Write(" />")
            w.Write(Language.Phrase("AlwaysAsk"))
            w.Write("</label>" & vbCrLf & vbTab & vbTab & "</span></td>" & vbCrLf & vbTab & "</tr>" & vbCrLf & vbTab & "<tr>" & vbCrLf & vbTab & vbTab & "<td colspan=""2"" align=""center""><span class=""aspnetmaker""><input type=""submit"" name=""submit"" id=""submit"" value=""")
            w.Write(ew_BtnCaption(Language.Phrase("Login")))
            w.Write(""" /></span></td>" & vbCrLf & vbTab & "</tr>" & vbCrLf & "</table>" & vbCrLf & "</form>" & vbCrLf & "<br />" & vbCrLf & "<p class=""aspnetmaker"">" & vbCrLf & "</p>" & vbCrLf)
            login.ShowPageFooter()
            w.Write(vbCrLf & "<script language=""JavaScript"" type=""text/javascript"">" & vbCrLf & "<!--" & vbCrLf & "// Write your startup script here" & vbCrLf & "// document.write(""page loaded"");" & vbCrLf & "//-->" & vbCrLf & "</script>" & vbCrLf)
        End Sub

        Private Sub BuildControlTree(ByVal ctrl As _login)
            ' Code page 65001 is UTF-8, which matches the UTF-8 resource writes in RenderContent.
            ctrl.CodePage = 65001
            ctrl.MasterPageFile = "masterpage.master"
            InitializeCulture()
            ' Binds BuildControlContent to the master page region named "Content".
            AddContentTemplate("Content", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf BuildControlContent)))
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        End Sub

        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' Runs before BuildControlTree, so the resource pointer is set before any rendering
            ' reads from it.
            SetStringResourcePointer(__stringResource, 0)
            BuildControlTree(Me)
            AddWrappedFileDependencies(__fileDependencies)
        End Sub

        Public Overrides Function GetTypeHashCode() As Integer
            Return 1607372299
        End Function

        Public Overrides Sub ProcessRequest(ByVal ctx As HttpContext)
            MyBase.ProcessRequest(ctx)
        End Sub
    End Class
End Namespace

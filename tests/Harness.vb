Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web

' A browser session on the running site (the test command starts it; SITE_URL points at admin/).
Public Class Browser
    Public Shared ReadOnly SiteUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/admin/")
    Public Cookies As New CookieContainer()
    Public Status As Integer
    Public Location As String = ""
    Public Body As String = ""

    ' GET or POST one URL without following redirects
    Public Function Request(ByVal url As String, Optional ByVal form As String(,) = Nothing) As Browser
        Dim req As HttpWebRequest = CType(WebRequest.Create(If(url.StartsWith("http"), url, SiteUrl & url)), HttpWebRequest)
        req.CookieContainer = Cookies
        req.AllowAutoRedirect = False
        If form IsNot Nothing Then
            Dim data As New StringBuilder()
            For i As Integer = 0 To form.GetLength(0) - 1
                If data.Length > 0 Then data.Append("&")
                data.Append(HttpUtility.UrlEncode(form(i, 0)) & "=" & HttpUtility.UrlEncode(form(i, 1)))
            Next
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(data.ToString())
            req.Method = "POST"
            req.ContentType = "application/x-www-form-urlencoded"
            Using s As Stream = req.GetRequestStream()
                s.Write(bytes, 0, bytes.Length)
            End Using
        End If
        Dim resp As HttpWebResponse
        Try
            resp = CType(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            resp = CType(ex.Response, HttpWebResponse)
        End Try
        Using resp
            Status = CInt(resp.StatusCode)
            Location = If(resp.Headers("Location"), "")
            Using r As New StreamReader(resp.GetResponseStream())
                Body = r.ReadToEnd()
            End Using
        End Using
        Return Me
    End Function

    ' GET or POST, then follow redirects; returns the last page
    Public Function Open(ByVal url As String, Optional ByVal form As String(,) = Nothing) As Browser
        Request(url, form)
        Dim n As Integer = 0
        While Status >= 300 AndAlso Status < 400 AndAlso n < 5
            Request(New Uri(New Uri(SiteUrl), Location).ToString())
            n += 1
        End While
        Return Me
    End Function

    ' A logged-in session of a new user of its own level (returned in level) with perm on table, and a parent user
    Public Shared Function UserWith(ByVal table As String, ByVal perm As Integer, Optional ByVal parent As Object = Nothing, Optional ByRef level As Integer = 0) As Browser
        level = New Random().Next(1000000, 9999999)
        Dim name As String = "u" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Db.Exec("INSERT INTO [dbo].[UserLevelPermissions] VALUES (@p0, @p1, @p2)", level, table, perm)
        Db.Exec("INSERT INTO [dbo].[Users] ([UserName], [Password], [UserLevel], [ParentUserID]) VALUES (@p0, 'pw', @p1, @p2)", name, level, parent)
        Return New Browser().Login(name, "pw")
    End Function

    Public Function Login(ByVal user As String, ByVal pwd As String, Optional ByVal rememberme As String = "") As Browser
        Return Open("login.aspx", New String(,) {{"username", user}, {"password", pwd}, {"rememberme", rememberme}, {"submit", "Login"}})
    End Function

    ' Text of the page without tags
    Public ReadOnly Property Text() As String
        Get
            Return HttpUtility.HtmlDecode(Regex.Replace(Body, "<[^>]+>", " "))
        End Get
    End Property
End Class

' The site's database, through the connection settings of src/web.config
Public Class Db
    Public Shared Function ConnectionString() As String
        Dim cfg As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "src", "web.config"))
        Dim v As Func(Of String, String) = Function(k) Regex.Match(cfg, "key=""" & k & """ value=""([^""]*)""").Groups(1).Value
        Return "Data Source=" & v("DbHost") & "," & v("DbPort") & ";" & v("DbConnection")
    End Function

    Public Shared Function Query(ByVal sql As String, ParamArray args As Object()) As DataTable
        Using cn As New SqlConnection(ConnectionString()), cmd As New SqlCommand(sql, cn)
            For i As Integer = 0 To args.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(args(i), DBNull.Value))
            Next
            cn.Open()
            Dim t As New DataTable()
            t.Load(cmd.ExecuteReader())
            Return t
        End Using
    End Function

    Public Shared Function Scalar(ByVal sql As String, ParamArray args As Object()) As Object
        Dim t As DataTable = Query(sql, args)
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0))
    End Function

    ' Runs a statement; returns the new identity for an INSERT
    Public Shared Function Exec(ByVal sql As String, ParamArray args As Object()) As Integer
        Using cn As New SqlConnection(ConnectionString()), cmd As New SqlCommand(sql, cn)
            For i As Integer = 0 To args.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(args(i), DBNull.Value))
            Next
            cn.Open()
            cmd.ExecuteNonQuery()
            cmd.CommandText = "SELECT @@IDENTITY"
            cmd.Parameters.Clear()
            Dim id As Object = cmd.ExecuteScalar()
            Return If(IsDBNull(id) OrElse id Is Nothing, 0, CInt(id))
        End Using
    End Function
End Class

' A request context for rule tests that call the framework directly (no server)
Public Class Web
    Public Shared ReadOnly SrcPath As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "src"))

    ' System.Web, once started, swaps in its own configuration system, after which ConfigurationManager
    ' no longer reads App.config (the connection's settings): start it, then put App.config's back
    Shared Sub New()
        Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(HttpRuntime).TypeHandle)
        Dim cm As Type = GetType(Global.System.Configuration.ConfigurationManager)
        cm.GetMethod("ChangeConfigurationSystem", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing,
            {Activator.CreateInstance(cm.Assembly.GetType("System.Configuration.ClientConfigurationSystem"), True)})
    End Sub

    ' Sets HttpContext.Current to a GET of admin/<page>?<query> with an empty session
    Public Shared Function NewContext(Optional ByVal page As String = "default.aspx", Optional ByVal query As String = "") As HttpContext
        AppDomain.CurrentDomain.SetData(".appPath", SrcPath & Path.DirectorySeparatorChar)
        Dim ctx As New HttpContext(New HttpRequest(page, "http://127.0.0.1/admin/" & page, query), New HttpResponse(New StringWriter()))
        SessionState.SessionStateUtility.AddHttpSessionStateToContext(ctx, New SessionState.HttpSessionStateContainer("test",
            New SessionState.SessionStateItemCollection(), New HttpStaticObjectsCollection(), 20, True,
            HttpCookieMode.UseCookies, SessionState.SessionStateMode.InProc, False))
        HttpContext.Current = ctx
        Return ctx
    End Function

    ' A page object on a new base page, as the pages create theirs
    Public Shared Function NewPageObject(Optional ByVal page As String = "default.aspx", Optional ByVal query As String = "") As AspNetMaker9_Travel_System_Centralized.AspNetMakerPage
        NewContext(page, query)
        Dim p As New AspNetMaker9_Travel_System_Centralized.AspNetMakerPage()
        ' The base page without its Page constructor, which needs the hosted web configuration
        p.m_ParentPage = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(AspNetMaker9_Travel_System_Centralized)), AspNetMaker9_Travel_System_Centralized)
        p.Language = New AspNetMaker9_Travel_System_Centralized.cLanguage(p)
        p.Conn = New AspNetMaker9_Travel_System_Centralized.cConnection()
        Return p
    End Function
End Class

Imports System.IO
Imports System.Net
Imports ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED.AspNetMaker9_Travel_System_Centralized

' Log in (admin/login.aspx), and the cookies it leaves for the next session
Public Class LoginTests

    ' A user of level 1 (may list upload files), unique to this test
    Private Shared Function NewUser() As String
        ' The FrameworkTests seeding shows level 1 may list and view UploadFiles, which is the
        ' page these tests reach.
        Dim name As String = "login" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Db.Exec("INSERT INTO [dbo].[Users] ([UserName], [Password], [FullName], [UserLevel]) VALUES (@p0, 'pw1', 'Login test', 1)", name)
        Return name
    End Function

    Private Shared Function LoginForm(ByVal usr As String, ByVal pwd As String, ByVal rememberme As String) As String(,)
        ' The same fields as Browser.Login. Callers use Request here, so the redirect after the
        ' post can be inspected.
        Return New String(,) {{"username", usr}, {"password", pwd}, {"rememberme", rememberme}, {"submit", "Login"}}
    End Function

    ' A new session holding only the cookies b was given (the checksum replaced when one is passed)
    Private Shared Function NewSession(ByVal b As Browser, ByVal checksum As String) As Browser
        Dim n As New Browser()
        ' The session id cookie is not copied, so only the persistent login cookies carry over to
        ' the new session.
        For Each c As Cookie In b.Cookies.GetCookies(New Uri(Browser.SiteUrl))
            ' A non-empty argument overwrites the checksum cookie, to show a tampered value is
            ' refused.
            If c.Name = "checksum" AndAlso checksum <> "" Then c.Value = checksum
            If c.Name <> "ASP.NET_SessionId" Then n.Cookies.Add(c)
        Next
        Return n
    End Function

    <Fact>
    Public Sub LogInReachesTheListAndReturnsToTheSavedPage()
        Dim name As String = NewUser()
        Dim b As New Browser()
        ' Splitting on the attribute gives one more piece than it has occurrences, so three
        ' rememberme inputs are expected.
        Assert.Equal(3, b.Open("login.aspx").Body.Split(New String() {"name=""rememberme"""}, StringSplitOptions.None).Length - 1)
        ' A login with no saved page goes to default.aspx.
        Assert.EndsWith("default.aspx", b.Request("login.aspx", LoginForm(name, "pw1", "")).Location)
        ' Following default.aspx leads to the upload files list, the table this level may list.
        Assert.Contains("UploadFiles_list", b.Open("default.aspx").Body)
        ' Each login writes a tab-separated line with the user name and "login" to the audit log.
        Assert.Contains(vbTab & name & vbTab & "login", File.ReadAllText(Path.Combine(Web.SrcPath, "App_Data", "audittrail.log")))

        ' A protected page first: to the login page, and after login back to that page
        b = New Browser()
        ' The protected URL, query included, is what the login later returns to.
        Assert.EndsWith("login.aspx", b.Request("UploadFileslist.aspx?start=1").Location)
        Assert.EndsWith("UploadFileslist.aspx?start=1", b.Request("login.aspx", LoginForm(name, "pw1", "")).Location)
        ' After that login the page opens directly, with no redirect.
        Assert.Equal(200, b.Request("UploadFileslist.aspx?start=1").Status)
    End Sub

    <Fact>
    Public Sub WrongPasswordAndEmptyUserNameAreRefused()
        Dim b As New Browser()
        ' Only the password's case differs, so the check is case-sensitive.
        Assert.Contains("Incorrect user ID or password", b.Login("admin", "Admin").Text)
        Assert.Contains("Please enter user ID", b.Login("", "admin").Text)
        ' After both refusals the session is still logged out, so the list redirects.
        Assert.Equal(302, b.Request("UploadFileslist.aspx").Status)
    End Sub

    <Fact>
    Public Sub AutoLoginCookiesLogInANewSessionOnlyWithTheRightChecksum()
        Dim b As New Browser()
        ' Option "a" asks for auto login on later sessions.
        b.Request("login.aspx", LoginForm(NewUser(), "pw1", "a"))
        ' The password cookie does not give the password back
        Dim pwd As String = b.Cookies.GetCookies(New Uri(Browser.SiteUrl))("password").Value
        ' Neither the raw cookie nor its decryption with the site key contains the password.
        Assert.DoesNotContain("pw1", cTEA.Decrypt(pwd, "YOUR_RANDOM_KEY") & pwd)
        ' The copied cookies alone log in a new session.
        Assert.Equal(200, NewSession(b, "").Request("UploadFileslist.aspx").Status)
        ' A changed checksum makes the same cookies fail.
        Assert.Equal(302, NewSession(b, "1").Request("UploadFileslist.aspx").Status)
    End Sub

    <Fact>
    Public Sub RememberedUserNameIsShownAgainButNotLoggedIn()
        Dim name As String = NewUser()
        Dim b As New Browser()
        ' Option "u" keeps only the user name.
        b.Request("login.aspx", LoginForm(name, "pw1", "u"))
        Dim n As Browser = NewSession(b, "")
        ' The remembered name is not a login.
        Assert.Equal(302, n.Request("UploadFileslist.aspx").Status)
        Assert.Contains("value=""" & name & """", n.Request("login.aspx").Body)
        ' The "u" option is pre-selected, written with two spaces before checked.
        Assert.Contains("value=""u""  checked", n.Body)
        ' If the checksum does not match, the name is not filled in.
        Assert.DoesNotContain(name, NewSession(b, "1").Request("login.aspx").Body)
    End Sub
End Class

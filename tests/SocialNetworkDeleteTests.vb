Imports System.Collections.Specialized
Imports System.Data
Imports System.IO
Imports System.Reflection
Imports System.Web
Imports ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED.AspNetMaker9_Travel_System_Centralized

' Delete social network records (admin/SocialNetworkdelete.aspx)
Public Class SocialNetworkDeleteTests

    <Fact>
    Public Sub DeleteShowsTheRowThenRemovesThePostedRowsAndTheirIcons()
        Dim tag As String = "sn" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The icons are files under admin/uploads, named by the tag so this run owns them.
        Dim dir As String = Path.Combine(Web.SrcPath, "admin", "uploads")
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, tag & "a.png"), "a")
        File.WriteAllText(Path.Combine(dir, tag & "b.png"), "b")
        Dim sIns As String = "INSERT INTO [dbo].[SocialNetwork] ([SocialNetworkName], [SocialNetworkIcon]) VALUES (@p0, @p1)"
        Dim a As Integer = Db.Exec(sIns, tag & "A", tag & "a.png")
        Dim b As Integer = Db.Exec(sIns, tag & "B", tag & "b.png")
        ' C has no icon file, so deleting it must not need one.
        Dim c As Integer = Db.Exec(sIns, tag & "C", Nothing) ' no icon
        ' Two key_m fields select A and C; B is kept.
        Dim form As String(,) = {{"t", "SocialNetwork"}, {"a_delete", "D"}, {"key_m", a}, {"key_m", c}, {"Action", "Delete"}}
        ' Lists this run's remaining names, sorted and comma-joined, for a compact check.
        Dim names = Function() String.Join(",", Db.Query("SELECT [SocialNetworkName] FROM [dbo].[SocialNetwork] WHERE [SocialNetworkName] LIKE @p0 ORDER BY 1", tag & "%").Rows.Cast(Of DataRow)().Select(Function(r) r(0)))

        ' Not logged in: login page; no delete permission: the list, and nothing is deleted
        Assert.EndsWith("/login.aspx", New Browser().Request("SocialNetworkdelete.aspx?SocialNetworkID=" & a).Location)
        ' 40 is list plus view, without delete.
        Dim u As Browser = Browser.UserWith("SocialNetwork", 40)
        Assert.EndsWith("/SocialNetworklist.aspx", u.Request("SocialNetworkdelete.aspx?SocialNetworkID=" & a).Location)
        ' The post is refused too, not only the confirm page.
        Assert.EndsWith("/SocialNetworklist.aspx", u.Request("SocialNetworkdelete.aspx", form).Location)
        ' All three rows are still present.
        Assert.Equal(tag & "A," & tag & "B," & tag & "C", names())

        Dim adm As Browser = New Browser().Login("admin", "admin")
        adm.Request("SocialNetworkdelete.aspx?SocialNetworkID=" & a)
        ' The confirm page links the row's icon from /admin/uploads/ in a new window.
        Assert.Contains("<a href=""/admin/uploads/" & tag & "a.png"" target=""_blank"">" & tag & "A</a>", adm.Body)
        ' Each row on the confirm page carries its key in a key_m field, which the post sends
        ' back.
        Assert.Contains("name=""key_m"" id=""key_m"" value=""" & a & """", adm.Body)

        ' Two keys in one post (C has no icon): both rows and A's icon go; B and its icon stay
        Assert.EndsWith("/SocialNetworklist.aspx", adm.Request("SocialNetworkdelete.aspx", form).Location)
        ' A and C are gone; only B is left.
        Assert.Equal(tag & "B", names())
        ' A's icon file is removed along with its row.
        Assert.False(File.Exists(Path.Combine(dir, tag & "a.png")))
        Assert.True(File.Exists(Path.Combine(dir, tag & "b.png")))
        ' The delete message shows on the next request, here B's confirm page.
        Assert.Contains("Delete succeeded", adm.Request("SocialNetworkdelete.aspx?SocialNetworkID=" & b).Text)

        ' No key, or a key of no row: back to the list
        Assert.EndsWith("/SocialNetworklist.aspx", adm.Request("SocialNetworkdelete.aspx").Location)
        ' A's row no longer exists, so its key finds nothing.
        Assert.EndsWith("/SocialNetworklist.aspx", adm.Request("SocialNetworkdelete.aspx?SocialNetworkID=" & a).Location)
    End Sub

    <Fact>
    Public Sub PostedKeysAreOredAndOverrideTheQueryKeyAndBadKeysMatchNothing()
        ' Sets up a request whose query asks for row 9.
        Web.NewContext("SocialNetworkdelete.aspx", "SocialNetworkID=9")
        Dim sn As New cSocialNetwork(New AspNetMakerPage())
        ' With no posted keys, the query key alone forms the filter.
        Assert.Equal("([SocialNetworkID] = 9)", sn.GetKeyFilter())
        Dim f As NameValueCollection = HttpContext.Current.Request.Form
        ' A request's Form is read-only, so reflection clears IsReadOnly to let the test add
        ' fields.
        GetType(NameObjectCollectionBase).GetProperty("IsReadOnly", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, False)
        ' " 3 " is trimmed to 3. "1e30", "NaN" and the text with a parenthesis are not integers.
        For Each k As String In {"2", " 3 ", "1e30", "NaN", "1) OR (1=1"}
            f.Add("key_m", k)
        Next
        ' The posted keys replace the query key 9 and are joined with OR. Each non-integer key
        ' becomes (0=1), which matches no row.
        Assert.Equal("([SocialNetworkID] = 2) OR ([SocialNetworkID] = 3) OR (0=1) OR (0=1) OR (0=1)", sn.GetKeyFilter())
    End Sub
End Class

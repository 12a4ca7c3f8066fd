Imports System.Text.RegularExpressions

' List upload files (admin/UploadFileslist.aspx). The UploadFiles table belongs to these tests.
Public Class UploadFilesListTests
    Const Page As String = "UploadFileslist.aspx"

    ' n rows inserted out of title order: row i has Title "ULT <i*7 mod 45>" (00..44), Upload "ult_<i>.txt"
    Private Shared Sub Seed(ByVal n As Integer)
        ' Emptying the table first keeps record counts and title orders exact, whatever earlier
        ' tests left behind.
        Db.Exec("DELETE FROM [UploadFiles]")
        For i As Integer = 1 To n
            ' Because 7 and 45 share no factor, 45 rows get every title from 00 to 44 exactly
            ' once. Insertion order begins 07, 14, 21, so it never matches title order.
            Db.Exec("INSERT INTO [UploadFiles] ([Upload], [Title]) VALUES (@p0, @p1)", "ult_" & i & ".txt", "ULT " & ((i * 7) Mod 45).ToString("00"))
        Next
    End Sub

    Private Shared Function Admin() As Browser
        Return New Browser().Login("admin", "admin")
    End Function

    ' "from-to/of" of the pager's record line
    Private Shared Function Recs(ByVal b As Browser) As String
        ' The record line uses &nbsp; between words; if it is missing, every group is empty and
        ' the result is "-/".
        Dim m As Match = Regex.Match(b.Body, "Records&nbsp;(\d+)&nbsp;to&nbsp;(\d+)&nbsp;of&nbsp;(\d+)")
        Return m.Groups(1).Value & "-" & m.Groups(2).Value & "/" & m.Groups(3).Value
    End Function

    ' Titles of the rows shown, joined
    Private Shared Function Titles(ByVal b As Browser) As String
        Return String.Join(",", Regex.Matches(b.Body, "<div>ULT (\d+)</div>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value))
    End Function

    <Fact>
    Public Sub AdminListsFirstPageAndPrintView()
        Seed(45)
        Dim b As Browser = Admin().Open(Page)
        Assert.Equal(200, b.Status)
        ' With 45 rows and the default page size of 20, the first page shows rows 1-20.
        Assert.Equal("1-20/45", Recs(b))
        Assert.Equal(20, Titles(b).Split(","c).Length)
        Assert.Contains("<a href=""/admin/uploads/ult_1.txt"" target=""_blank"">ult_1.txt</a>", b.Body)
        Assert.Contains("<div>ULT 07</div>", b.Body)
        Assert.Contains("href=""" & Page & "?start=21""><img src=""aspximages/next.gif""", b.Body)
        Assert.Contains("href=""" & Page & "?start=41""><img src=""aspximages/last.gif""", b.Body)
        ' The ID is read back from the database, and the closing quote after it in each link stops
        ' a longer ID that begins with the same digits from matching.
        Dim id As Object = Db.Scalar("SELECT [UploadID] FROM [UploadFiles] WHERE [Upload] = 'ult_1.txt'")
        For Each u As String In {"UploadFilesview.aspx?UploadID=", "UploadFilesedit.aspx?UploadID=", "UploadFilesdelete.aspx?UploadID="}
            Assert.Contains(u & id & """", b.Body)
        Next
        Assert.Contains("href=""UploadFilesadd.aspx""", b.Body)
        Assert.Contains("ewMenu", b.Body)
        Assert.Contains("Printer Friendly", b.Body)
        ' Printer friendly: every row, no menu, export links, pager or row links
        b.Open(Page & "?export=print")
        Assert.Equal(45, Titles(b).Split(","c).Length)
        For Each s As String In {"ewMenu", "Printer Friendly", "ewpagerform", "ewRowLink", "ew_Sort("}
            Assert.DoesNotContain(s, b.Body)
        Next
    End Sub

    <Fact>
    Public Sub PagingSnapsToPageStarts()
        Seed(45)
        Dim b As Browser = Admin()
        ' start=27 snaps to 21, the start of the page holding row 27. An empty query reuses the
        ' position kept from the previous request. Out-of-range start and pageno clamp to the last
        ' page (41), start=0 goes to the first page, and pageno=2 goes to 21.
        For Each c As String() In {({"pageno=3", "41-45/45"}), ({"start=27", "21-40/45"}), ({"", "21-40/45"}), ({"start=999", "41-45/45"}),
                                  ({"pageno=99", "41-45/45"}), ({"start=0", "1-20/45"}), ({"pageno=2&RecPerPage=20", "21-40/45"})}
            Assert.Equal(c(1), Recs(b.Open(Page & "?" & c(0))))
        Next
        ' The last page links back to 21 and has no next button.
        Assert.Contains("?start=21""><img src=""aspximages/prev.gif""", b.Open(Page & "?start=41").Body)
        Assert.DoesNotContain("next.gif", b.Body)
        ' After the table is emptied, a stored start of 41 still yields the empty message and no
        ' table body.
        Seed(0)
        Assert.Contains("No records found", b.Open(Page & "?start=41").Text)
        Assert.DoesNotContain("<tbody>", b.Body)
    End Sub

    <Fact>
    Public Sub RecordsPerPageIsKeptInSession()
        Seed(45)
        Dim b As Browser = Admin()
        b.Open(Page & "?start=21")
        ' 50 rows per page holds all 45, so the list restarts at row 1 even though start=21 was
        ' stored before.
        Assert.Equal("1-45/45", Recs(b.Open(Page & "?RecPerPage=50")))
        Assert.Contains("<option value=""50"" selected=""selected"">", b.Body)
        Assert.Equal("1-45/45", Recs(b.Open(Page)))
        ' An unreadable page size falls back to 20, while "all" below shows every row.
        Assert.Equal("1-20/45", Recs(b.Open(Page & "?RecPerPage=xyz")))
        Assert.Equal("1-45/45", Recs(b.Open(Page & "?RecPerPage=all")))
        Assert.Equal(45, Titles(b.Open(Page)).Split(","c).Length)
        ' With 10 per page, start=35 snaps to 31.
        Assert.Equal("31-40/45", Recs(b.Open(Page & "?RecPerPage=10&start=35")))
    End Sub

    <Fact>
    Public Sub HeaderSortsAscendingThenDescendingAndResets()
        Seed(45)
        Dim b As Browser = Admin().Open(Page & "?start=21")
        ' Resetting the sort gives insertion order, which starts 07, 14, 21 from the seed formula.
        Dim defaultOrder As String = Titles(b.Open(Page & "?cmd=resetsort"))
        Assert.StartsWith("07,14,21", defaultOrder)
        ' The helper finds the ew_Sort link for the named field in the page last opened and
        ' follows it, so each click depends on the body left by the previous call.
        Dim click As Func(Of String, String) = Function(f) Titles(b.Open(Regex.Match(b.Body, "ew_Sort\(event,'([^']*order=" & f & "&[^']*)'").Groups(1).Value))
        Assert.StartsWith("00,01,02", click("Title"))
        Assert.Contains("sortup.gif", b.Body)
        Assert.StartsWith("44,43,42", click("Title"))
        Assert.Contains("sortdown.gif", b.Body)
        ' The chosen sort is kept in the session and reapplied when no order is given.
        Assert.StartsWith("44,43,42", Titles(b.Open(Page)))
        Assert.StartsWith("00,01,02", Titles(b.Open(Page & "?order=Title"))) ' no ordertype: toggles
        Assert.StartsWith("07,25,32", click("zUpload")) ' ult_1, ult_10, ult_11 ... by name
        Assert.StartsWith("18,11,04", click("zUpload")) ' ult_9, ult_8, ult_7 ...
        ' Reset brings back the insertion order and removes the sort indicator.
        Assert.Equal(defaultOrder, Titles(b.Open(Page & "?cmd=resetsort")))
        Assert.DoesNotContain("sortdown.gif", b.Body)
    End Sub

    <Fact>
    Public Sub PermissionsGateRowLinksAndList()
        Seed(3)
        ' Leftovers from earlier runs are removed so the inserts below do not duplicate the user
        ' or its permission row.
        Db.Exec("DELETE FROM [Users] WHERE [UserName] = 'ult_limited'")
        Db.Exec("DELETE FROM [UserLevelPermissions] WHERE [UserLevelID] = 9108")
        Db.Exec("INSERT INTO [Users] ([UserName], [Password], [FullName], [UserLevel]) VALUES ('ult_limited', 'ult_pw', 'ULT Limited', 9108)")
        Db.Exec("INSERT INTO [UserLevelPermissions] VALUES (9108, 'UploadFiles', 40)") ' list + view
        Dim b As Browser = New Browser().Login("ult_limited", "ult_pw").Open(Page)
        Assert.Equal("1-3/3", Recs(b))
        ' With list and view rights only, view links appear while edit, delete and add links are
        ' hidden.
        Assert.Contains("UploadFilesview.aspx?", b.Body)
        For Each s As String In {"UploadFilesedit.aspx", "UploadFilesdelete.aspx", "UploadFilesadd.aspx"}
            Assert.DoesNotContain(s, b.Body)
        Next
        Db.Exec("UPDATE [UserLevelPermissions] SET [Permission] = 15 WHERE [UserLevelID] = 9108") ' add, delete, edit, list
        b.Open(Page)
        Assert.DoesNotContain("UploadFilesview.aspx", b.Body)
        For Each s As String In {"UploadFilesedit.aspx?", "UploadFilesdelete.aspx?", "UploadFilesadd.aspx"}
            Assert.Contains(s, b.Body)
        Next
        Db.Exec("UPDATE [UserLevelPermissions] SET [Permission] = 32 WHERE [UserLevelID] = 9108") ' view only
        ' Without list permission the page answers with a 302 redirect to the login page, and a
        ' browser that is not logged in gets the same redirect.
        b.Request(Page)
        Assert.Equal(302, b.Status)
        Assert.EndsWith("login.aspx", b.Location)
        Assert.EndsWith("login.aspx", New Browser().Request(Page).Location)
    End Sub
End Class

' View a company branch contact dictionary record (admin/CompanyBranchContactDictionaryview.aspx)
Public Class CompanyBranchContactDictionaryViewTests

    <Fact>
    Public Sub ViewShowsTheRecordWithLinksByPermissionAndPrintsWithoutThem()
        ' A random eight-hex-digit tag makes this run's rows unique, so matches on the page text
        ' cannot hit rows left by other runs.
        Dim tag As String = "cb" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim sIns As String = "INSERT INTO [dbo].[CompanyBranchContactDictionary] ([BranchID], [Title], [Show], [UserID_Add], [Date_Add]) VALUES (7, @p0, @p1, 1, '2024-01-02 03:04:05')"
        ' Two rows with the same title, one with Show = 1 and one with Show = 0; Exec returns each
        ' new identity.
        Dim id As Integer = Db.Exec(sIns, tag, 1)
        Dim off As Integer = Db.Exec(sIns, tag, 0)
        Dim pg As String = "CompanyBranchContactDictionary", url As String = pg & "view.aspx?DictionaryID="
        ' Request does not follow redirects, so an anonymous visit is seen as a redirect whose
        ' Location is the login page.
        Assert.EndsWith("/login.aspx", New Browser().Request(url & id).Location)

        Dim adm As Browser = New Browser().Login("admin", "admin")
        Dim t As String = adm.Request(url & id).Text
        ' Text turns each tag into a space, so a caption and its value are separated only by
        ' whitespace; the trailing \s stops a value from matching as a prefix of a longer one.
        ' User id 1 shows as Administrator, and the date shows as yyyy/mm/dd hh:mm:ss.
        For Each s As String() In {({"Branch ID", "7"}), ({"Title", tag}), ({"User ID Add", "Administrator"}), ({"Date Add", "2024/01/02 03:04:05"})}
            Assert.Matches(s(0) & "\s+" & s(1) & "\s", t)
        Next
        ' Each entry ends in the closing quote of the href and the link text, so the whole target
        ' URL must match, key included.
        For Each s As String In {"list.aspx"">Back to List", "add.aspx"">Add", "edit.aspx?DictionaryID=" & id & """>Edit", "delete.aspx?DictionaryID=" & id & """>Delete", "export=print"">Printer Friendly"}
            Assert.Contains(s, adm.Body)
        Next
        Assert.Contains("value=""Y"" checked onclick=""this.form.reset();"" disabled=""disabled""", adm.Body)
        Assert.Contains("value=""N"" onclick=""this.form.reset();"" disabled=""disabled""", adm.Request(url & off).Body)

        ' Print: the record without menu, links and page scripts
        adm.Request(url & id & "&export=print")
        Assert.Contains(tag, adm.Body)
        Assert.DoesNotContain("<a ", adm.Body)
        Assert.DoesNotContain("ewMenu", adm.Body)
        Assert.DoesNotContain(pg & "_view", adm.Body)

        ' Missing key or row: the list, with the no-record message shown next
        Assert.EndsWith("/" & pg & "list.aspx", adm.Request(pg & "view.aspx").Location)
        Assert.EndsWith("/" & pg & "list.aspx", adm.Request(url & "0").Location)
        ' The message from the failed lookup shows on this session's next request, even though
        ' this row exists.
        Assert.Contains("No records found", adm.Request(url & id).Text)

        ' View and edit only: the edit link alone; without view: sent to the list
        Dim level As Integer
        ' In the seeded levels checked in FrameworkTests, 32 gives view, 8 list, 4 edit and 1 add,
        ' so 36 is view plus edit.
        Dim u As Browser = Browser.UserWith("CompanyBranchContactDictionary", 36, Nothing, level)
        Assert.Contains("edit.aspx?DictionaryID=" & id, u.Request(url & id).Body)
        Assert.DoesNotContain(pg & "add.aspx", u.Body)
        Assert.DoesNotContain(pg & "delete.aspx", u.Body)
        ' Only list (8) is left. The session that logged in earlier is refused on its next
        ' request, so no new login is needed for the change to apply.
        Db.Exec("UPDATE [dbo].[UserLevelPermissions] SET [Permission] = 8 WHERE [UserLevelID] = @p0", level)
        Assert.EndsWith("/" & pg & "list.aspx", u.Request(url & id).Location)
    End Sub
End Class

Imports System.Collections.Specialized
Imports T = ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED.AspNetMaker9_Travel_System_Centralized

' Rules of the table, field and pager classes, called in-process
Public Class TableTests

    ' "current/count from-to first,prev,next,last starts (+ enabled)"
    Private Shared Function Pager(ByVal start As Integer, ByVal size As Integer, ByVal total As Integer) As String
        ' Each button prints as its Start value, with "+" added only when it is enabled, so a
        ' whole pager state fits in one string that can be compared.
        Dim p As New T.cPrevNextPager(start, size, total)
        Dim btn As Func(Of T.cPrevNextPager.cPagerItem, String) = Function(i) i.Start & If(i.Enabled, "+", "")
        Return p.CurrentPage & "/" & p.PageCount & " " & p.FromIndex & "-" & p.ToIndex & " " &
            String.Join(",", {btn(p.FirstButton), btn(p.PrevButton), btn(p.NextButton), btn(p.LastButton)})
    End Function

    <Fact>
    Public Sub PagerButtonsAndIndexes()
        ' Start 1, size 20 and total 60 give page 1 of 3 showing rows 1-20; first and prev both
        ' point at 1 and are disabled, while next (21) and last (41) are enabled.
        Assert.Equal("1/3 1-20 1,1,21+,41+", Pager(1, 20, 60)) ' first page
        Assert.Equal("2/3 21-40 1+,1+,41+,41+", Pager(21, 20, 60)) ' middle page
        ' On the last page, next points past the end at 61 and is disabled, and last stays at its
        ' own start, 41, also disabled.
        Assert.Equal("3/3 41-60 1+,21+,61,41", Pager(41, 20, 60)) ' last page
        Assert.Equal("3/3 41-45 1+,21+,61,41", Pager(41, 20, 45)) ' partial last page
        ' Seven rows with a page size of 20 make a single page showing rows 1-7; next still
        ' reports start 21 but is disabled, and last is 1.
        Assert.Equal("1/1 1-7 1,1,21,1", Pager(1, 20, 7)) ' one partial page
    End Sub

    <Fact>
    Public Sub KeyFilterRefusesNonNumericKey()
        Dim tbl As New T.cUploadFiles(Web.NewPageObject("UploadFileslist.aspx"))
        tbl.UploadID.CurrentValue = "12"
        Assert.Equal("[UploadID] = 12", tbl.KeyFilter)
        ' Text that would change the SQL condition, an empty string, Nothing and a trailing quote
        ' all fail the numeric check, and the filter becomes "0=1", which matches no row.
        For Each k As Object In {"1 OR 1=1", "", Nothing, "12'"}
            tbl.UploadID.CurrentValue = k
            Assert.Equal("0=1", tbl.KeyFilter)
        Next
        ' The delete page's keys from the query string go through the same check
        Dim sn As New T.cSocialNetwork(Web.NewPageObject("SocialNetworkdelete.aspx", "SocialNetworkID=3;DELETE"))
        ' The query-string key "3;DELETE" is not purely numeric, so the whole filter collapses to
        ' "(0=1)" instead of keeping the 3.
        Assert.Equal("(0=1)", sn.GetKeyFilter())
        sn = New T.cSocialNetwork(Web.NewPageObject("SocialNetworkdelete.aspx", "SocialNetworkID=3"))
        Assert.Equal("([SocialNetworkID] = 3)", sn.GetKeyFilter())
    End Sub

    <Fact>
    Public Sub SetDbValueDefaultsEmptyAndSkips()
        Dim tbl As New T.cUploadFiles(Web.NewPageObject("UploadFileslist.aspx"))
        Dim rs As New OrderedDictionary
        tbl.zUpload.SetDbValue(rs, "  ", DBNull.Value, False) ' column name, not field var
        ' A Nothing value is replaced by the supplied default, so CompanyID is stored as 0; the
        ' whitespace-only value above likewise becomes DBNull.
        tbl.CompanyID.SetDbValue(rs, Nothing, 0, False)
        tbl.Title.SetDbValue(rs, "x", DBNull.Value, True) ' skipped (read-only)
        ' The string "0" and the Boolean False are not treated as empty, so both are stored
        ' unchanged and no default is applied.
        tbl.UserID_Add.SetDbValue(rs, "0", DBNull.Value, False)
        tbl.UserID_Edit.SetDbValue(rs, False, DBNull.Value, False)
        Assert.Equal(DBNull.Value, rs("Upload"))
        Assert.Equal(0, rs("CompanyID"))
        Assert.False(rs.Contains("Title"))
        Assert.Equal("0", rs("UserID_Add"))
        Assert.Equal(False, rs("UserID_Edit"))
    End Sub

    <Fact>
    Public Sub SortUrlTogglesAscDesc()
        Dim tbl As New T.cUploadFiles(Web.NewPageObject("UploadFileslist.aspx"))
        Assert.EndsWith("?order=Title&ordertype=ASC", tbl.SortUrl(tbl.Title))
        tbl.CurrentOrder = "Title"
        ' Each pair is the order type set before the update and the sort expected afterwards; the
        ' field's Sort carries over between iterations. An empty type toggles the previous
        ' direction (ASC to DESC, then back to ASC), and "desc" is upper-cased.
        For Each c As String() In {({"ASC", "ASC"}), ({"", "DESC"}), ({"", "ASC"}), ({"desc", "DESC"})}
            tbl.CurrentOrderType = c(0)
            ' Updating zUpload first shows that a field not named by CurrentOrder has its Sort
            ' cleared (checked below), while Title takes the new direction.
            tbl.UpdateSort(tbl.zUpload)
            tbl.UpdateSort(tbl.Title)
            Assert.Equal(c(1), tbl.Title.Sort)
            Assert.Equal("[Title] " & c(1), tbl.SessionOrderBy)
            Assert.Equal("", tbl.zUpload.Sort)
            ' The header link always offers the opposite of the current direction.
            Assert.EndsWith("ordertype=" & If(c(1) = "ASC", "DESC", "ASC"), tbl.SortUrl(tbl.Title))
        Next
        Assert.EndsWith("order=zUpload&ordertype=ASC", tbl.SortUrl(tbl.zUpload))
        ' In print export, SortUrl returns an empty string, so no sort links are rendered.
        tbl.Export = "print"
        Assert.Equal("", tbl.SortUrl(tbl.Title))
    End Sub
End Class

Imports System.Web
Imports System.Text.RegularExpressions

' Edit a currency dictionary record (admin/CurrencyDictionaryedit.aspx)
Public Class CurrencyDictionaryEditTests

    ' A new row named tag; its DictionaryID
    Private Shared Function NewRow(ByVal tag As String) As Integer
        ' Fixed ids and audit values give Row a known snapshot. The identity of the insert is
        ' returned.
        Return Db.Exec("INSERT INTO [dbo].[CurrencyDictionary] ([CurrencyID], [Name], [LanguageID], [UserID_Add], [Date_Add], [UserID_Edit], [Date_Edit]) VALUES (10, @p0, 1, 5, '2024-01-02 03:04:05', 6, '2024-02-03 04:05:06')", tag)
    End Function

    Private Shared Function Row(ByVal id As Integer) As Object()
        ' The whole row as an array, in table column order, so Assert.Equal compares every column,
        ' audit columns included.
        Return Db.Query("SELECT * FROM [dbo].[CurrencyDictionary] WHERE [DictionaryID] = @p0", id).Rows(0).ItemArray
    End Function

    ' The edit form as the page rendered it, with CurrencyID, Name and LanguageID replaced
    Private Shared Function Form(ByVal body As String, ByVal cur As String, ByVal name As String, ByVal lang As String) As String(,)
        ' Reads the value attribute of input x_<f> and HTML-decodes it. If no input matches,
        ' Groups(1).Value is an empty string.
        Dim v = Function(f As String) HttpUtility.HtmlDecode(Regex.Match(body, "name=""x_" & f & """[^>]* value=""([^""]*)""").Groups(1).Value)
        ' The posted fields are in page order. Key and audit fields echo what the page rendered,
        ' and only the three editable fields come from the arguments.
        Return {{"t", "CurrencyDictionary"}, {"a_edit", "U"}, {"x_DictionaryID", v("DictionaryID")}, {"x_CurrencyID", cur}, {"x_zName", name}, {"x_LanguageID", lang},
            {"x_UserID_Add", v("UserID_Add")}, {"x_Date_Add", v("Date_Add")}, {"x_UserID_Edit", v("UserID_Edit")}, {"x_Date_Edit", v("Date_Edit")}, {"btnAction", "Edit"}}
    End Function

    <Fact>
    Public Sub EditShowsTheRowAndUpdatesOnlyThePostedColumns()
        Dim tag As String = "cd" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The name includes an ampersand and double quotes, to test HTML encoding in the textarea
        ' and the round trip back.
        Dim id As Integer = NewRow(tag & " & ""q""")
        Dim old As Object() = Row(id)
        Assert.EndsWith("/login.aspx", New Browser().Request("CurrencyDictionaryedit.aspx?DictionaryID=" & id).Location)
        ' 40 is list plus view without edit, so the edit page sends this user to the list.
        Dim u As Browser = Browser.UserWith("CurrencyDictionary", 40)
        Assert.EndsWith("/CurrencyDictionarylist.aspx", u.Request("CurrencyDictionaryedit.aspx?DictionaryID=" & id).Location)

        ' 4 grants edit alone, which is enough to open the form. Open follows redirects, so Body
        ' is the form itself.
        Dim b As Browser = Browser.UserWith("CurrencyDictionary", 4).Open("CurrencyDictionaryedit.aspx?DictionaryID=" & id)
        Assert.Matches("<div>" & id & "</div>\s*<input type=""hidden"" name=""x_DictionaryID""", b.Body)
        ' The value comes back HTML-encoded inside the textarea.
        Assert.Contains(">" & tag & " &amp; &quot;q&quot;</textarea>", b.Body)
        Assert.Matches("name=""x_Date_Add"" id=""x_Date_Add"" value=""[^""]*2024[^""]*""", b.Body)

        ' Unchanged: nothing changes; then the three fields
        Assert.EndsWith("/CurrencyDictionarylist.aspx", b.Request("CurrencyDictionaryedit.aspx", Form(b.Body, "10", tag & " & ""q""", "1")).Location)
        ' Posting back the same values leaves every column, including UserID_Edit and Date_Edit,
        ' exactly as before.
        Assert.Equal(old, Row(id))
        b.Open("CurrencyDictionaryedit.aspx?DictionaryID=" & id)
        Assert.Contains("Update succeeded", b.Text)
        Assert.EndsWith("/CurrencyDictionarylist.aspx", b.Request("CurrencyDictionaryedit.aspx", Form(b.Body, "11", tag & "x", "2")).Location)
        ' Positions 1 to 3 hold CurrencyID, Name and LanguageID. Every other column must still
        ' match the snapshot.
        old(1) = 11 : old(2) = tag & "x" : old(3) = 2
        Assert.Equal(old, Row(id))

        ' No key, or a key of no row: the list
        Assert.EndsWith("/CurrencyDictionarylist.aspx", b.Request("CurrencyDictionaryedit.aspx").Location)
        ' An id 100000 past the new one is expected to have no row.
        Assert.EndsWith("/CurrencyDictionarylist.aspx", b.Request("CurrencyDictionaryedit.aspx?DictionaryID=" & (id + 100000)).Location)
        Assert.Contains("No records found", b.Open("CurrencyDictionaryedit.aspx?DictionaryID=" & id).Text)
    End Sub

    <Fact>
    Public Sub NonIntegerIdsAreRefusedAndNothingIsSaved()
        Dim tag As String = "cd" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim id As Integer = NewRow(tag)
        Dim old As Object() = Row(id)
        Dim b As Browser = Browser.UserWith("CurrencyDictionary", 4).Open("CurrencyDictionaryedit.aspx?DictionaryID=" & id)
        ' "1x" and "2.5" fail the integer check, while the name is valid.
        b.Request("CurrencyDictionaryedit.aspx", Form(b.Body, "1x", tag & "y", "2.5"))
        ' There is no redirect: the form is shown again with status 200.
        Assert.Equal(200, b.Status)
        ' Both errors appear in field order, joined by <br /> as ew_AddMessage does.
        Assert.Contains("<p class=""ewErrorMessage"">Incorrect integer - Currency ID<br />Incorrect integer - Language ID</p>", b.Body)
        ' The rejected input is shown back as typed, so the user can correct it.
        Assert.Contains("name=""x_CurrencyID"" id=""x_CurrencyID"" size=""30"" value=""1x""", b.Body)
        Assert.Contains("name=""x_LanguageID"" id=""x_LanguageID"" size=""30"" value=""2.5""", b.Body)
        Assert.Contains(">" & tag & "y</textarea>", b.Body)
        ' One invalid field blocks the whole update, including the valid name.
        Assert.Equal(old, Row(id))
    End Sub
End Class

' Add a client contact (admin/ClientContactadd.aspx)
Public Class ClientContactAddTests

    ' New application, client and contact type rows named tag & "App"/"Client"/"Type"; their IDs
    Private Shared Function Lookups(ByVal tag As String) As String()
        ' Db.Exec returns each insert's identity, and the array's order (application, client,
        ' type) must match Selects, Names and the ids positions in Form.
        Return {Db.Exec("INSERT INTO [dbo].[Application] ([ApplicationName]) VALUES (@p0)", tag & "App"),
            Db.Exec("INSERT INTO [dbo].[Client] ([ClientName]) VALUES (@p0)", tag & "Client"),
            Db.Exec("INSERT INTO [dbo].[ClientContactType] ([TypeName]) VALUES (@p0)", tag & "Type")}
    End Function

    ''' <summary>
    ''' Indexed in step with Lookups' ids: entry i names the select that lists id i.
    ''' </summary>
    Private Shared ReadOnly Selects As String() = {"RegisteredFromApplicationID", "ClientID", "ClientContactTypeID"}
    ''' <summary>
    ''' Entry i is the suffix after tag in the display text of row i's option.
    ''' </summary>
    Private Shared ReadOnly Names As String() = {"App", "Client", "Type"}

    Private Shared Function Form(ByVal ids As String(), ByVal contact As String, ByVal sort As String) As String(,)
        ' Each row is a {name, value} pair that Browser.Request URL-encodes in order; row 6 is
        ' x_IsActive, which the first test overwrites to post "No".
        Return {{"t", "ClientContact"}, {"a_add", "A"}, {"x_RegisteredFromApplicationID", ids(0)}, {"x_ClientID", ids(1)},
            {"x_ClientContactTypeID", ids(2)}, {"x_Contact", contact}, {"x_IsActive", "1"}, {"x_Sort", sort}, {"btnAction", "Add"}}
    End Function

    Private Shared Function Count(ByVal contact As String) As Integer
        ' The tag is unique per test from a GUID, so the count sees only rows this test posted.
        Return CInt(Db.Scalar("SELECT COUNT(*) FROM [dbo].[ClientContact] WHERE [Contact] = @p0", contact))
    End Function

    <Fact>
    Public Sub AddShowsTheFormAndInsertsARowOfTheParentCompany()
        Dim tag As String = "cc" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim ids As String() = Lookups(tag)
        ' Request does not follow redirects, so the Location header shows where an anonymous GET
        ' is sent.
        Assert.EndsWith("/login.aspx", New Browser().Request("ClientContactadd.aspx").Location)
        ' A user with permission 40 is sent to the list, and the next assertion requires that
        ' nothing was inserted.
        Assert.EndsWith("/ClientContactlist.aspx", Browser.UserWith("ClientContact", 40).Request("ClientContactadd.aspx", Form(ids, tag, "1")).Location)
        Assert.Equal(0, Count(tag))

        ' The random parent becomes the user's ParentUserID, and the added row's CompanyID must
        ' equal it.
        Dim parent As Integer = New Random().Next(100000, 999999)
        Dim b As Browser = Browser.UserWith("ClientContact", 1, parent).Open("ClientContactadd.aspx")
        For i As Integer = 0 To 2
            ' Each of the three selects must open with an empty "Please select" option that is
            ' selected.
            Assert.Matches("<select id=""x_" & Selects(i) & """ name=""x_" & Selects(i) & """>\s*<option value="""" selected=""selected"">\s*Please select\s*</option>", b.Body)
            Assert.Matches("<option value=""" & ids(i) & """>\s*" & tag & Names(i) & "\s*</option>", b.Body)
        Next
        ' A blank add form shows IsActive unchecked and Sort defaulting to 1.
        Assert.Contains("<input type=""checkbox"" name=""x_IsActive"" id=""x_IsActive"" value=""1"" />", b.Body)
        Assert.Contains("id=""x_Sort"" size=""30"" value=""1""", b.Body)

        Assert.EndsWith("/ClientContactlist.aspx", b.Request("ClientContactadd.aspx", Form(ids, tag, "5")).Location)
        Dim r As DataRow = Db.Query("SELECT * FROM [dbo].[ClientContact] WHERE [Contact] = @p0", tag).Rows(0)
        ' The ids are strings, so the row's IDs are compared through ToString; e.g. Sort posted as
        ' "5" must be stored as 5.
        Assert.Equal({parent, ids(0), ids(1), ids(2), True, 5}, {r("CompanyID"), r("RegisteredFromApplicationID").ToString(), r("ClientID").ToString(), r("ClientContactTypeID").ToString(), r("IsActive"), r("Sort")})
        ' CreateDate must fall within the two minutes before the test's clock reads now.
        Assert.InRange(CDate(r("CreateDate")), DateTime.Now.AddMinutes(-2), DateTime.Now)
        ' Text strips the tags, so the message is matched without markup.
        Assert.Contains("Add succeeded", b.Open("ClientContactadd.aspx").Text)

        ' The "No" option posts 0: an inactive contact
        Dim f As String(,) = Form(ids, tag & "0", "1")
        ' Row 6, column 1 is the value of x_IsActive.
        f(6, 1) = "0"
        b.Request("ClientContactadd.aspx", f)
        ' Scalar returns Nothing when no row matches, so the assertion also fails if the add was
        ' refused.
        Assert.Equal(False, Db.Scalar("SELECT [IsActive] FROM [dbo].[ClientContact] WHERE [Contact] = @p0", tag & "0"))
    End Sub

    <Fact>
    Public Sub InvalidPostsInsertNothingAndShowEveryMessageWithThePostedValues()
        Dim tag As String = "cc" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim ids As String() = Lookups(tag)
        Dim b As Browser = Browser.UserWith("ClientContact", 1)
        ' The post has an empty application, a Contact containing double quotes and a non-integer
        ' Sort.
        b.Request("ClientContactadd.aspx", Form({"", ids(1), ids(2)}, tag & " ""q""", "1x"))
        ' A 200 with no redirect means the form was shown again and not saved.
        Assert.Equal(200, b.Status)
        Assert.Contains("<p class=""ewErrorMessage"">Please enter required field - Registered From Application<br />Incorrect integer - Sort</p>", b.Body)
        Assert.Matches("<option value=""" & ids(1) & """ selected=""selected"">\s*" & tag & "Client", b.Body)
        ' The posted quotes come back HTML-encoded inside the value attribute.
        Assert.Contains("value=""" & tag & " &quot;q&quot;""", b.Body)
        Assert.Contains("id=""x_Sort"" size=""30"" value=""1x""", b.Body)
        Assert.Contains("checked=""checked""", b.Body)

        ' The other required fields; an empty Sort passes
        b.Request("ClientContactadd.aspx", Form({ids(0), "", ""}, " ", ""))
        ' A Contact of one space counts as missing, and an empty Sort adds no message.
        Assert.Contains("Please enter required field - Client<br />Please enter required field - Client Contact Type<br />Please enter required field - Contact</p>", b.Body)
        Assert.Equal(0, Count(tag & " ""q"""))
    End Sub

    <Fact>
    Public Sub CopyFillsTheFormAndAMissingRowGoesBackToTheList()
        Dim tag As String = "cc" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim ids As String() = Lookups(tag)
        ' Sort 9 and IsActive 1 make the copied values easy to tell apart from the form defaults
        ' of 1 and unchecked.
        Dim id As Integer = Db.Exec("INSERT INTO [dbo].[ClientContact] ([RegisteredFromApplicationID], [ClientID], [ClientContactTypeID], [Contact], [IsActive], [Sort]) VALUES (@p0, @p1, @p2, @p3, 1, 9)", ids(0), ids(1), ids(2), tag)
        ' Opening the add page with ClientContactID prefills the form from that row.
        Dim b As Browser = Browser.UserWith("ClientContact", 1).Open("ClientContactadd.aspx?ClientContactID=" & id)
        For i As Integer = 0 To 2
            Assert.Matches("<option value=""" & ids(i) & """ selected=""selected"">\s*" & tag & Names(i), b.Body)
        Next
        Assert.Contains("id=""x_Contact"" size=""80"" maxlength=""500"" value=""" & tag & """", b.Body)
        Assert.Contains("value=""1"" checked=""checked""", b.Body)
        Assert.Contains("id=""x_Sort"" size=""30"" value=""9""", b.Body)

        ' A key of no row: the list; a form posted after it still adds
        Assert.EndsWith("/ClientContactlist.aspx", b.Request("ClientContactadd.aspx?ClientContactID=" & (id + 100000)).Location)
        Assert.EndsWith("/ClientContactlist.aspx", b.Request("ClientContactadd.aspx", Form(ids, tag & "2", "1")).Location)
        Assert.Equal(1, Count(tag & "2"))
        ' After the missing-key request and the add, the next opened add page must still show "No
        ' records found".
        Assert.Contains("No records found", b.Open("ClientContactadd.aspx").Text)
    End Sub
End Class

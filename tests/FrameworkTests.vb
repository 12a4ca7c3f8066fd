Imports System.Collections.Specialized
Imports System.Data.SqlClient
Imports ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED.AspNetMaker9_Travel_System_Centralized

' Rules of the shared page framework, and the site's connection through the SQL Server stand-in
Public Class FrameworkTests

    <Fact>
    Public Sub TeaRoundTripsAndTheChecksumIsCrc32OfMd5()
        ' The inputs range from one character to a non-ASCII name.
        For Each s As String In {"a", "admin", "12345678", "Ünïcode user"}
            Dim enc As String = cTEA.Encrypt(s, "YOUR_RANDOM_KEY")
            ' The result uses only letters, digits, '_' and '-', so it needs no escaping as a
            ' cookie value.
            Assert.Matches("^[A-Za-z0-9_-]+$", enc) ' fits in a cookie
            Assert.Equal(s, cTEA.Decrypt(enc, "YOUR_RANDOM_KEY"))
            ' Decrypting with a different key does not give the plaintext back.
            Assert.NotEqual(s, cTEA.Decrypt(enc, "another key"))
        Next
        ' 0xCBF43926 is the standard CRC-32 check value for "123456789".
        Assert.Equal(&HCBF43926UI, CRC32("123456789"))
        ' MD5 returns the digest as 32 lowercase hex digits.
        Assert.Equal("e10adc3949ba59abbe56e057f20f883e", MD5("123456"))
    End Sub

    <Fact>
    Public Sub DateFormats8And11RoundTrip()
        ' A leap day and an afternoon hour catch an invalid date or a 12-hour clock in the round
        ' trip.
        Dim dt As New DateTime(2024, 2, 29, 13, 5, 9)
        For Each f As Integer In {8, 11}
            Dim s As String = ew_FormatDateTime(dt, f)
            Assert.StartsWith("2024/02/29", s)
            ' Comparing as Object checks that the unformatted value is a DateTime equal to dt, not
            ' a string.
            Assert.Equal(Of Object)(dt, ew_UnformatDateTime(s, f))
        Next
        ' Empty input stays an empty string rather than becoming a date or Nothing.
        Assert.Equal(Of Object)("", ew_UnformatDateTime("", 11))
    End Sub

    <Fact>
    Public Sub CheckIntegerAddMessageAndAdjustSql()
        ' Signs are accepted, and an empty string passes, so a blank field is not flagged as a bad
        ' integer.
        Assert.True(ew_CheckInteger("42") AndAlso ew_CheckInteger("-7") AndAlso ew_CheckInteger(""))
        Assert.False(ew_CheckInteger("4.2") OrElse ew_CheckInteger("abc") OrElse ew_CheckInteger("12a"))
        Dim msg As String = ""
        ' Empty messages are skipped, so the separator appears only between non-empty ones.
        ew_AddMessage(msg, "a") : ew_AddMessage(msg, "") : ew_AddMessage(msg, "b")
        Assert.Equal("a<br />b", msg)
        ' Each single quote is doubled for use in a SQL literal.
        Assert.Equal("O''Brien''s", ew_AdjustSql("O'Brien's"))
    End Sub

    ' Add, Delete, Edit, List, View as letters
    Private Shared Function Rights(ByVal s As cAdvancedSecurity, ByVal table As String) As String
        ' The level for this table must be loaded before the Can* properties are read.
        s.LoadCurrentUserLevel(table)
        Return If(s.CanAdd, "A", "-") & If(s.CanDelete, "D", "-") & If(s.CanEdit, "E", "-") & If(s.CanList, "L", "-") & If(s.CanView, "V", "-")
    End Function

    <Fact>
    Public Sub PermissionsPerTableForALimitedUserAndTheAdministrator()
        Dim name As String = "fw" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Db.Exec("INSERT INTO [dbo].[Users] ([UserName], [Password], [UserLevel]) VALUES (@p0, 'pw', 1)", name)
        Dim p As AspNetMakerPage = Web.NewPageObject()
        Dim sec As New cAdvancedSecurity(p)
        ' Before any login, every right on the table is false.
        Assert.Equal("-----", Rights(sec, "ClientContact")) ' anonymous
        ' The password check is case-sensitive, and a failed check leaves the session logged out.
        Assert.False(sec.ValidateUser(name, "PW", False) OrElse sec.IsLoggedIn())
        Assert.True(sec.ValidateUser(name, "pw", False))
        ' Level 1 as seeded: 41, 44, 40, 40, 32, and no row for Users
        For Each t As String() In {({"ClientContact", "A--LV"}), ({"CurrencyDictionary", "--ELV"}), ({"UploadFiles", "---LV"}),
                                   ({"CompanyRequestRegeister", "----V"}), ({"Users", "-----"})}
            ' From the strings: 41 is add, list and view; 44 is edit, list and view; 40 is list
            ' and view; 32 is view only. A table with no row grants nothing.
            Assert.Equal(t(1), Rights(sec, t(0)))
        Next
        Assert.True(sec.ValidateUser("admin", "admin", False))
        ' The administrator gets all five rights, even on Users, where level 1 has none.
        Assert.Equal("ADELV", Rights(sec, "Users"))
        p.Conn.Dispose()
    End Sub

    ' The site's cConnection through the stand-in
    <Fact>
    Public Sub ConnectionReadsWritesAndRollsBackThroughTheStandIn()
        Dim name As String = "fw" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim c As cConnection = Web.NewPageObject().Conn
        Dim dt As New DateTime(2024, 5, 6, 7, 8, 9)
        Dim ins As String = "INSERT INTO [dbo].[CompanyRequestRegeister] ([CompanyName], [IsConfirmed], [RegisterDate], [UserID_Add], [CompanyMail]) VALUES (@p0, @p1, @p2, @p3, @p4)"
        ' The OrderedDictionary keeps the parameters in order. Nothing should be stored as NULL.
        Dim prm As New OrderedDictionary From {{"@p0", name}, {"@p1", True}, {"@p2", dt}, {"@p3", 7}, {"@p4", Nothing}}
        Dim count As String = "SELECT COUNT(*) FROM [dbo].[CompanyRequestRegeister] WHERE [CompanyName] = '" & name & "'"
        ' Execute returns the number of affected rows.
        Assert.Equal(1, c.Execute(ins, prm))
        Dim id As Integer = CInt(c.GetLastInsertId())
        Dim row As OrderedDictionary = c.GetRows("SELECT * FROM [dbo].[CompanyRequestRegeister] WHERE [RequestID] = " & id)(0)
        ' Values come back keyed by column name and typed: Boolean, DateTime and Integer stay as
        ' they were, and the Nothing parameter reads as DBNull.Value.
        For Each v As Object() In {({"RequestID", id}), ({"CompanyName", name}), ({"IsConfirmed", True}), ({"RegisterDate", dt}), ({"UserID_Add", 7}), ({"CompanyMail", DBNull.Value})}
            Assert.Equal(v(1), row(v(0)))
        Next

        ' Rolled back, then committed
        c.BeginTrans() : c.Execute(ins, prm)
        ' The count runs inside the open transaction and sees its uncommitted insert.
        Assert.Equal(2, CInt(c.ExecuteScalar(count)))
        c.RollbackTrans()
        Assert.Equal(1, CInt(c.ExecuteScalar(count)))
        c.BeginTrans() : c.Execute(ins, prm) : c.CommitTrans()
        ' After the commit, two rows with this name exist.
        Assert.Equal(2, CInt(c.ExecuteScalar(count)))

        ' A reader kept open on the main connection while the temp reader looks up
        Using dr As SqlDataReader = c.GetDataReader("SELECT [RequestID] FROM [dbo].[CompanyRequestRegeister] WHERE [CompanyName] = '" & name & "'")
            Assert.True(dr.Read())
            Dim t As SqlDataReader = c.GetTempDataReader(count)
            ' The temp reader counts the same two rows while dr is still mid-read.
            Assert.True(t.Read() AndAlso CInt(t(0)) = 2)
            ' Opening another temp reader closes the previous one.
            Assert.True(c.GetTempDataReader(count).Read() AndAlso t.IsClosed)
            ' The main reader is unaffected and reads its second row.
            Assert.True(dr.Read())
        End Using
        ' A query on an unknown table raises SqlException, with the backend's message.
        Assert.Contains("no such table", Assert.Throws(Of SqlException)(Function() c.ExecuteScalar("SELECT * FROM [dbo].[NoSuchTable]")).Message)
        ' Removes this test's rows so reruns start clean.
        c.Execute("DELETE FROM [dbo].[CompanyRequestRegeister] WHERE [CompanyName] = @p0", New OrderedDictionary From {{"@p0", name}})
        c.Dispose()
    End Sub
End Class

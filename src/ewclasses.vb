Imports System.Xml
Imports System.Data.SqlClient
Imports System.Collections.Specialized
Imports System.Configuration

Partial Public Class AspNetMaker9_Travel_System_Centralized

    '
    ' Connection class (main connection, and a second one for the temp reader)
    '
    Public Class cConnection
        Implements IDisposable

        Private DbConn As SqlConnection
        Private TempConn As SqlConnection
        Private TempReader As SqlDataReader
        Private Trans As SqlTransaction

        Public Sub New()
            DbConn = New SqlConnection(ConnectionString())
            DbConn.Open()
        End Sub

        Private Shared Function ConnectionString() As String
            Dim cfg As NameValueCollection = ConfigurationManager.AppSettings
            Return "Data Source=" & cfg("DbHost") & "," & cfg("DbPort") & ";" & cfg("DbConnection")
        End Function

        ' Command on the main connection (joins the open transaction); params: name -> value
        Public Function GetCommand(ByVal sql As String, Optional ByVal params As OrderedDictionary = Nothing) As SqlCommand
            Dim cmd As New SqlCommand(sql, DbConn, Trans)
            If params IsNot Nothing Then
                For Each p As DictionaryEntry In params
                    cmd.Parameters.AddWithValue(Convert.ToString(p.Key), If(p.Value, DBNull.Value))
                Next
            End If
            Return cmd
        End Function

        ' Execute a non-query, return the affected row count
        Public Function Execute(ByVal sql As String, Optional ByVal params As OrderedDictionary = Nothing) As Integer
            Return GetCommand(sql, params).ExecuteNonQuery()
        End Function

        ' Execute a query, return the first column of the first row
        Public Function ExecuteScalar(ByVal sql As String) As Object
            Return GetCommand(sql).ExecuteScalar()
        End Function

        ' Data reader on the main connection
        Public Function GetDataReader(ByVal sql As String) As SqlDataReader
            Return GetCommand(sql).ExecuteReader()
        End Function

        ' Temp data reader on the second connection (closes the previous one)
        Public Function GetTempDataReader(ByVal sql As String) As SqlDataReader
            CloseTempDataReader()
            If TempConn Is Nothing Then
                TempConn = New SqlConnection(ConnectionString())
                TempConn.Open()
            End If
            TempReader = New SqlCommand(sql, TempConn).ExecuteReader()
            Return TempReader
        End Function

        Public Sub CloseTempDataReader()
            If TempReader IsNot Nothing Then TempReader.Close()
            TempReader = Nothing
        End Sub

        ' Current row as name -> value (Nothing when the reader has no row)
        Public Function GetRow(ByVal dr As SqlDataReader) As OrderedDictionary
            If dr Is Nothing OrElse dr.IsClosed OrElse Not dr.HasRows Then Return Nothing
            Dim row As New OrderedDictionary
            For i As Integer = 0 To dr.FieldCount - 1
                row(dr.GetName(i)) = dr(i)
            Next
            Return row
        End Function

        ' Remaining rows of a reader
        Public Function GetRows(ByVal dr As SqlDataReader) As ArrayList
            Dim rows As New ArrayList
            Do While dr.Read()
                rows.Add(GetRow(dr))
            Loop
            Return rows
        End Function

        ' All rows of a query
        Public Function GetRows(ByVal sql As String) As ArrayList
            Using dr As SqlDataReader = GetDataReader(sql)
                Return GetRows(dr)
            End Using
        End Function

        Public Sub BeginTrans()
            Trans = DbConn.BeginTransaction()
        End Sub

        Public Sub CommitTrans()
            Trans.Commit()
            Trans = Nothing
        End Sub

        Public Sub RollbackTrans()
            Trans.Rollback()
            Trans = Nothing
        End Sub

        ' Identity of the last insert on the main connection
        Public Function GetLastInsertId() As Object
            Return ExecuteScalar("SELECT @@IDENTITY")
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            CloseTempDataReader()
            If TempConn IsNot Nothing Then TempConn.Close()
            DbConn.Close()
        End Sub
    End Class

    '
    ' Language class (phrases from admin/lang/english.xml)
    '
    Public Class cLanguage
        Private Shared Doc As XmlDocument

        Public Sub New(ByVal APage As Object)
            If Doc Is Nothing Then
                Dim d As New XmlDocument
                d.Load(ew_MapPath("admin/lang/english.xml"))
                Doc = d
            End If
        End Sub

        ' Global phrase
        Public Function Phrase(ByVal id As String) As String
            Return Value("global/phrase[@id='" & id & "']")
        End Function

        ' Table phrase (e.g. TblCaption)
        Public Function TablePhrase(ByVal tblVar As String, ByVal id As String) As String
            Return Value("project/table[@id='" & tblVar & "']/phrase[@id='" & id & "']")
        End Function

        ' Field phrase (e.g. FldCaption, FldErrMsg)
        Public Function FieldPhrase(ByVal tblVar As String, ByVal fldVar As String, ByVal id As String) As String
            Return Value("project/table[@id='" & tblVar & "']/field[@id='" & fldVar & "']/phrase[@id='" & id & "']")
        End Function

        Private Function Value(ByVal xpath As String) As String
            Dim node As XmlElement = Doc.DocumentElement.SelectSingleNode(xpath)
            If node Is Nothing Then Return ""
            Return node.GetAttribute("value")
        End Function
    End Class

    '
    ' Advanced security class (users, user levels and table permissions)
    '
    Public Class cAdvancedSecurity
        Private Const KEY As String = "YOUR_RANDOM_KEY"
        Private Const PREFIX As String = "Travel_System_Centralized_Status"
        Private Const ALLOW_ADD As Integer = 1, ALLOW_DELETE As Integer = 2, ALLOW_EDIT As Integer = 4, ALLOW_LIST As Integer = 8, ALLOW_VIEW As Integer = 32

        Private m_Page As AspNetMakerPage
        Private m_UserLevel As Integer = -2 ' Anonymous
        Private m_Permission As Integer

        Public Sub New(ByVal APage As AspNetMakerPage)
            m_Page = APage
        End Sub

        ' Logged in
        Public Function IsLoggedIn() As Boolean
            Return ew_SameStr(ew_Session(PREFIX), "login")
        End Function

        ' Logging in (login in progress)
        Public Function IsLoggingIn() As Boolean
            Return ew_SameStr(ew_Session(PREFIX), "loggingin")
        End Function

        ' Validate user name and password against the Users table
        Public Function ValidateUser(ByVal usr As String, ByVal pwd As String, ByVal autologin As Boolean) As Boolean
            Dim row As OrderedDictionary = GetUser(usr)
            ' Auto login passes the hash kept in the password cookie, not the password
            If row Is Nothing OrElse Not ew_SameStr(If(autologin, PasswordHash(usr, row("Password")), row("Password")), pwd) Then Return False
            ew_Session(PREFIX) = "login"
            ew_Session(PREFIX & "_UserName") = row("UserName")
            SetUser(row)
            Return True
        End Function

        ' Auto login from the cookies written by the login page
        Public Function AutoLogin() As Boolean
            If ew_Cookie("autologin") <> "autologin" OrElse Not ew_SameStr(ew_Cookie("checksum"), CRC32(MD5(KEY))) Then Return False
            Return ValidateUser(cTEA.Decrypt(ew_Cookie("username"), KEY), ew_Cookie("password"), True)
        End Function

        ' One-way hash of a user's password for the auto login cookie
        Public Shared Function PasswordHash(ByVal usr As String, ByVal pwd As String) As String
            Using h As New System.Security.Cryptography.HMACSHA256(System.Text.Encoding.UTF8.GetBytes(KEY & usr))
                Return BitConverter.ToString(h.ComputeHash(System.Text.Encoding.UTF8.GetBytes(Convert.ToString(pwd)))).Replace("-", "")
            End Using
        End Function

        ' Last URL (to return to after login)
        Public Sub SaveLastUrl()
            ew_Session("Travel_System_Centralized_LastUrl") = ew_CurrentUrl()
        End Sub

        Public ReadOnly Property LastUrl() As String
            Get
                Return Convert.ToString(ew_Session("Travel_System_Centralized_LastUrl"))
            End Get
        End Property

        ' Load the user level of the current user (-1 = administrator)
        Public Sub LoadUserLevel()
            m_UserLevel = -2
            If IsLoggedIn() AndAlso ew_NotEmpty(ew_Session(PREFIX & "_UserLevel")) Then m_UserLevel = CInt(ew_Session(PREFIX & "_UserLevel"))
        End Sub

        ' Load the permissions of the current user level on a table
        Public Sub LoadCurrentUserLevel(ByVal table As String)
            LoadUserLevel()
            m_Permission = 0
            Dim params As New OrderedDictionary
            params("@p0") = m_UserLevel
            params("@p1") = table
            Dim perm As Object = m_Page.Conn.GetCommand("SELECT [Permission] FROM [dbo].[UserLevelPermissions] WHERE [UserLevelID] = @p0 AND [TableName] = @p1", params).ExecuteScalar()
            If ew_NotEmpty(perm) Then m_Permission = CInt(perm)
        End Sub

        ' Load user ID and parent user ID of the current user
        Public Sub LoadUserID()
            Dim row As OrderedDictionary = GetUser(Convert.ToString(ew_Session(PREFIX & "_UserName")))
            If row IsNot Nothing Then SetUser(row)
        End Sub

        Private Function GetUser(ByVal usr As String) As OrderedDictionary
            If ew_Empty(usr) Then Return Nothing
            Dim params As New OrderedDictionary
            params("@p0") = usr
            Using dr As SqlDataReader = m_Page.Conn.GetCommand("SELECT [UserID], [UserName], [Password], [UserLevel], [ParentUserID] FROM [dbo].[Users] WHERE [UserName] = @p0", params).ExecuteReader()
                If dr.Read() Then Return m_Page.Conn.GetRow(dr)
            End Using
            Return Nothing
        End Function

        Private Sub SetUser(ByVal row As OrderedDictionary)
            ew_Session(PREFIX & "_UserID") = row("UserID")
            ew_Session(PREFIX & "_ParentUserID") = row("ParentUserID")
            ew_Session(PREFIX & "_UserLevel") = row("UserLevel")
        End Sub

        Private Function Allow(ByVal bit As Integer) As Boolean
            Return m_UserLevel = -1 OrElse (m_Permission And bit) = bit
        End Function

        Public ReadOnly Property CanAdd() As Boolean
            Get
                Return Allow(ALLOW_ADD)
            End Get
        End Property

        Public ReadOnly Property CanDelete() As Boolean
            Get
                Return Allow(ALLOW_DELETE)
            End Get
        End Property

        Public ReadOnly Property CanEdit() As Boolean
            Get
                Return Allow(ALLOW_EDIT)
            End Get
        End Property

        Public ReadOnly Property CanList() As Boolean
            Get
                Return Allow(ALLOW_LIST)
            End Get
        End Property

        Public ReadOnly Property CanView() As Boolean
            Get
                Return Allow(ALLOW_VIEW)
            End Get
        End Property

        ' Table Permission Loading event
        Public Sub TablePermission_Loading()
        End Sub

        ' Table Permission Loaded event
        Public Sub TablePermission_Loaded()
        End Sub

        ' User ID Loading event
        Public Sub UserID_Loading()
        End Sub

        ' User ID Loaded event
        Public Sub UserID_Loaded()
        End Sub
    End Class

    '
    ' Form object (posted values; Index >= 0 reads "x_Foo" as "x<Index>_Foo")
    '
    Public Class cFormObj
        Public Index As Integer = -1

        Private Function FormName(ByVal name As String) As String
            If Index >= 0 AndAlso name.StartsWith("x_") Then Return "x" & Index & name.Substring(1)
            Return name
        End Function

        Public Function GetValue(ByVal name As String) As String
            Return Convert.ToString(HttpContext.Current.Request.Form(FormName(name)))
        End Function

        Public Function HasValue(ByVal name As String) As Boolean
            Return HttpContext.Current.Request.Form(FormName(name)) IsNot Nothing
        End Function
    End Class
End Class

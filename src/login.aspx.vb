Imports System.Web
Imports System.Data.Common
Imports System.Collections.Specialized

Partial Class _login
    Inherits AspNetMaker9_Travel_System_Centralized
    Implements System.Web.SessionState.IRequiresSessionState

	''' <summary>
	''' Created fresh for each request in Page_Load, read by the render code, and disposed in
	''' Page_Unload. The Nothing check on unload covers a request where Page_Load never assigned it.
	''' </summary>
	Public login As clogin

    '
    ' Page Load
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Page init
        login = New clogin(Me)
        CurrentPage = login
        ' Page_Init creates the security object that Page_Main relies on, so it must run first.
        login.Page_Init()

        ' Buffer output
        Response.Buffer = True

        ' Page main processing
        ew_Header(False)
        ' Page_Main may end the request early through Page_Terminate with a redirect, either after
        ' a successful login or when the user is already logged in.
        login.Page_Main()

    End Sub

    '
    ' Page Unload
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Page unload
        If Not login Is Nothing Then login.Dispose()

    End Sub

    '
    ' Page class
    '
    Public Class clogin
        Inherits AspNetMakerPage
        Implements IDisposable

        ' Used by system generated functions
        Private RsWrk As ArrayList

        Private drWrk As DbDataReader

        Private sSqlWrk As String

        Private sWhereWrk As String

        Private sFilterWrk As String

        Private arwrk() As String

        Private alwrk As ArrayList

        Private odwrk As OrderedDictionary

        Private armultiwrk() As String

        ' Page header / footer
        Public PageHeader As String = ""

        Public PageFooter As String = ""

        ''' <summary>
        ''' Starts as "" so the form shows an empty name box when no posted, session or cookie value
        ''' supplies one.
        ''' </summary>
        Public sUsername As String = ""

        Public sLoginType As String

        ' Message
        Public Property Message() As String
            Get
                Return ew_Session("Travel_System_Centralized_Message")
            End Get
            Set(ByVal value As String)
                ' The setter appends instead of replacing. It reads the current session text
                ' (Convert.ToString turns a missing value into ""), merges the new text in with
                ' ew_AddMessage, and writes the result back, so two assignments keep both texts.
                Dim msg As String = Convert.ToString(ew_Session("Travel_System_Centralized_Message"))
                ew_AddMessage(msg, value)
                ew_Session("Travel_System_Centralized_Message") = msg
            End Set
        End Property

        ' Failure message
        Public Property FailureMessage() As String
            Get
                Return ew_Session("Travel_System_Centralized_Failure_Message")
            End Get
            Set(ByVal value As String)
                ' Accumulates the same way as Message. This is why Page_Main checks for an empty
                ' value before setting its own failure text.
                Dim msg As String = Convert.ToString(ew_Session("Travel_System_Centralized_Failure_Message"))
                ew_AddMessage(msg, value)
                ew_Session("Travel_System_Centralized_Failure_Message") = msg
            End Set
        End Property

        ' Success message
        Public Property SuccessMessage() As String
            Get
                Return ew_Session("Travel_System_Centralized_Success_Message")
            End Get
            Set(ByVal value As String)
                Dim msg As String = Convert.ToString(ew_Session("Travel_System_Centralized_Success_Message"))
                ew_AddMessage(msg, value)
                ew_Session("Travel_System_Centralized_Success_Message") = msg
            End Set
        End Property

        ' Show message
        Public Sub ShowMessage()
            ' Each of the three session messages goes through the Message_Showing hook, which may
            ' change it, and is written in its own CSS class. It is then blanked in session so it
            ' shows only once.
            Dim sMessage As String = Message
            Message_Showing(sMessage, "")
            If ew_NotEmpty(sMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewMessage"">" & sMessage & "</p>")
                ew_Session("Travel_System_Centralized_Message") = "" ' Clear message in Session
            End If

            ' Success message
            Dim sSuccessMessage As String = SuccessMessage
            Message_Showing(sSuccessMessage, "success")
            If ew_NotEmpty(sSuccessMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewSuccessMessage"">" & sSuccessMessage & "</p>")
                ew_Session("Travel_System_Centralized_Success_Message") = "" ' Clear message in Session
            End If

            ' Failure message
            Dim sErrorMessage As String = FailureMessage
            Message_Showing(sErrorMessage, "failure")
            If ew_NotEmpty(sErrorMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewErrorMessage"">" & sErrorMessage & "</p>")
                ew_Session("Travel_System_Centralized_Failure_Message") = "" ' Clear message in Session
            End If
        End Sub

        ' Page URL
        Public ReadOnly Property PageUrl() As String
            Get
                ' Ends with "?" so callers can append query pairs straight after it.
                Dim sUrl As String = ew_CurrentPage() & "?"
                Return sUrl
            End Get
        End Property

        ' Show page header
        Public Sub ShowPageHeader()
            Dim sHeader As String = PageHeader
            If ew_NotEmpty(sHeader) Then ew_Write("<p class=""aspnetmaker"">" & sHeader & "</p>")
        End Sub

        ' Show page footer
        Public Sub ShowPageFooter()
            Dim sFooter As String = PageFooter
            ' The footer is passed by reference, so the hook can change or blank it before the
            ' emptiness check.
            Page_DataRendered(sFooter)
            If ew_NotEmpty(sFooter) Then ew_Write("<p class=""aspnetmaker"">" & sFooter & "</p>")
        End Sub

        ' Validate page request
        Public Function IsPageRequest() As Boolean
            Return True
        End Function

        Public ReadOnly Property AspNetPage() As _login
            Get
                Return CType(m_ParentPage, _login)
            End Get
        End Property

        ' Users
        Public Property Users() As cUsers
            Get
                ' Delegates to the parent page, so the page object and the parent share one Users
                ' table object.
                Return ParentPage.Users
            End Get
            Set(ByVal value As cUsers)
                ParentPage.Users = value
            End Set
        End Property

        '
        ' Page class constructor
        '
        Public Sub New(ByRef APage As AspNetMaker9_Travel_System_Centralized)
            ' Language, Users and Conn are created only when the parent has none yet, so any
            ' existing objects are reused.
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "login"
            m_PageObjName = "login"
            m_PageObjTypeName = "clogin"

            ' Initialize language object
            If Language Is Nothing Then Language = New cLanguage(Me)

            ' Initialize table object
            If Users Is Nothing Then Users = New cUsers(Me)

            ' Open connection
            If Conn Is Nothing Then Conn = New cConnection()
        End Sub

        '
        ' Page_Init
        '
        Public Sub Page_Init()
            Security = New cAdvancedSecurity(Me)

            ' Global page loading event
            ParentPage.Page_Loading()

            ' Page load event
            Page_Load()
        End Sub

        '
        ' Class terminate
        '
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Passes an empty URL, so disposal runs the unload events and closes resources without
            ' redirecting.
            Page_Terminate("")
        End Sub

        '
        ' Page_Terminate
        '
        Public Sub Page_Terminate(ByVal url As String)

            ' Page unload event
            Page_Unload()

            ' Global page unloaded event
            ParentPage.Page_Unloaded()
            Dim sRedirectUrl As String = url
            ' The hook can rewrite the URL by reference. An empty result skips the redirect below.
            Page_Redirecting(sRedirectUrl)

            ' Close connection
            Conn.Dispose()
            Users.Dispose()

            ' Go to URL if specified
            If ew_NotEmpty(sRedirectUrl) Then
                ' Output is buffered (Page_Load sets Response.Buffer), so clearing here discards
                ' any markup already written before the redirect.
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.Redirect(sRedirectUrl)
            End If
        End Sub

        '
        ' Page main
        '
        Public Sub Page_Main()
            Dim bValidate As Boolean, bValidPwd As Boolean
            Dim sLastUrl As String
            Dim sPassword As String = ""
            ' Falls back to default.aspx when no last URL is recorded. For example, an empty
            ' LastUrl sends a successful login to default.aspx.
            sLastUrl = Security.LastUrl ' Get last URL
            If ew_Empty(sLastUrl) Then sLastUrl = "default.aspx"
            ' If a login is already pending, the credentials staged in session are validated
            ' instead of reading the form. The session copies are cleared only when validation
            ' succeeds.
            If Security.IsLoggingIn() Then
                sUsername = ew_Session("Travel_System_Centralized_Status_UserProfile_UserName")
                sPassword = ew_Session("Travel_System_Centralized_Status_UserProfile_Password")
                sLoginType = ew_Session("Travel_System_Centralized_Status_UserProfile_LoginType")
                bValidPwd = Security.ValidateUser(sUsername, sPassword, False)
                If bValidPwd Then
                    ew_Session("Travel_System_Centralized_Status_UserProfile_UserName") = ""
                    ew_Session("Travel_System_Centralized_Status_UserProfile_Password") = ""
                    ew_Session("Travel_System_Centralized_Status_UserProfile_LoginType") = ""
                End If
            Else
                ' Auto login is tried only when the user is not already logged in, and it runs
                ' before the user level is loaded.
                If Not Security.IsLoggedIn() Then Security.AutoLogin()
                Security.LoadUserLevel() ' Load user level
                If HttpContext.Current.Request.RequestType = "POST" Then

                    ' Setup variables
                    sUsername = ew_RemoveXSS(ew_Post("Username"))
                    sPassword = ew_Post("Password")
                    sLoginType = ew_Post("rememberme").ToLower()
                    ' A failed check stores the form errors as the failure message. The name and
                    ' login type are saved to session even when validation fails.
                    bValidate = ValidateForm(sUsername, sPassword)
                    If Not bValidate Then FailureMessage = gsFormError
                    ew_Session("Travel_System_Centralized_Status_UserProfile_UserName") = sUsername ' Save login user name
                    ew_Session("Travel_System_Centralized_Status_UserProfile_LoginType") = sLoginType ' Save login type
                Else
                    ' On a plain GET, a logged-in user with no pending failure message is sent
                    ' back to the last page.
                    If Security.IsLoggedIn() AndAlso FailureMessage = "" Then Page_Terminate(sLastUrl) ' Redirect to last page
                    bValidate = False

                    ' Restore settings
                    sUsername = ew_Cookie("username")
                    ' The username cookie is decrypted only when the checksum cookie matches.
                    ' Otherwise the raw cookie text is kept as the name.
                    If ew_SameStr(ew_Cookie("checksum"), CRC32(MD5("YOUR_RANDOM_KEY"))) Then sUsername = cTEA.Decrypt(ew_Cookie("username"), "YOUR_RANDOM_KEY")
                    ' Maps the stored cookie to a radio choice: "autologin" gives "a",
                    ' "rememberusername" gives "u", and anything else gives "".
                    If ew_Cookie("autologin") = "autologin" Then
                        sLoginType = "a"
                    ElseIf ew_Cookie("autologin") = "rememberusername" Then
                        sLoginType = "u"
                    Else
                        sLoginType = ""
                    End If
                End If
                ' Only the POST path can reach manual validation. A GET always leaves bValidPwd
                ' False here.
                bValidPwd = False
                If bValidate Then

                    ' Call loggin in event
                    bValidPwd = False
                    ' The hook can veto the login. Its default returns True, so validation
                    ' proceeds.
                    bValidate = User_LoggingIn(sUsername, sPassword)
                    If bValidate Then
                        bValidPwd = Security.ValidateUser(sUsername, sPassword, False) ' Manual login
                        ' A failure message that is already set takes precedence over the generic
                        ' invalid-credentials text.
                        If Not bValidPwd AndAlso FailureMessage = "" Then FailureMessage = Language.Phrase("InvalidUidPwd") ' Invalid user id/password
                    Else
                        If FailureMessage = "" Then FailureMessage = Language.Phrase("LoginCancelled") ' Login cancelled
                    End If
                End If
            End If
            ' On success, cookies are written according to the login type, then the logged-in
            ' event and audit entry run, and the user is redirected to the last URL.
            If bValidPwd Then

                ' Write cookies
                If sLoginType = "a" Then ' Auto login
                    ew_Cookie("autologin") = "autologin" ' Set up autologin cookies
                    ew_Cookie("username") = cTEA.Encrypt(sUsername, "YOUR_RANDOM_KEY") ' Set up user name cookies
                    ew_Cookie("password") = cAdvancedSecurity.PasswordHash(sUsername, sPassword) ' Set up password cookies (a one-way hash, not the password)
                    ew_Cookie("checksum") = Convert.ToString(CRC32(MD5("YOUR_RANDOM_KEY")))
                ElseIf sLoginType = "u" Then ' Remember user name
                    ew_Cookie("autologin") = "rememberusername" ' Set up remember user name cookies
                    ew_Cookie("username") = cTEA.Encrypt(sUsername, "YOUR_RANDOM_KEY") ' Set up user name cookies
                    ew_Cookie("checksum") = Convert.ToString(CRC32(MD5("YOUR_RANDOM_KEY")))
                Else
                    ' Only the autologin cookie is blanked here. The username, password and
                    ' checksum cookies are not touched on this path.
                    ew_Cookie("autologin") = "" ' Clear autologin cookies
                End If

                ' Call loggedin event
                User_LoggedIn(sUsername)
                ew_WriteAuditTrailOnLogInOut(Language.Phrase("AuditTrailLogin"), sUsername)
                Page_Terminate(sLastUrl) ' Return to last accessed URL
            ElseIf sUsername <> "" And sPassword <> "" Then

                ' Call user login error event
                User_LoginError(sUsername, sPassword)
            End If
        End Sub

        '
        ' Validate form
        '
        Public Function ValidateForm(ByVal usr As String, ByVal pwd As String) As Boolean

            ' Initialize form error message
            gsFormError = ""

            ' Check if validation required
            If usr = "" Then ew_AddMessage(gsFormError, Language.Phrase("EnterUid"))
            ' Both checks run, so an empty name and an empty password together add two messages to
            ' gsFormError.
            If pwd = "" Then ew_AddMessage(gsFormError, Language.Phrase("EnterPwd"))

            ' Return validate result
            ValidateForm = (gsFormError = "")

            ' Call Form Custom Validate event
            Dim sFormCustomError As String = ""
            ' AndAlso skips the custom hook when the built-in checks already failed. For example,
            ' usr="" and pwd="x" give False without calling Form_CustomValidate.
            ValidateForm = ValidateForm AndAlso Form_CustomValidate(sFormCustomError)
            If sFormCustomError <> "" Then
                ' The custom error is appended only when the hook ran and returned text, and it is
                ' added to any earlier messages.
                ew_AddMessage(gsFormError, sFormCustomError)
            End If
        End Function

        ' Page Load event
        Public Sub Page_Load()
        End Sub

        ' Page Unload event
        Public Sub Page_Unload()
        End Sub

        ' Page Redirecting event
        Public Sub Page_Redirecting(ByRef url As String)
        End Sub

        ' Message Showing event
        Public Sub Message_Showing(ByRef msg As String, ByVal type As String)
        End Sub

        ' Page Data Rendered event
        Public Sub Page_DataRendered(ByRef footer As String)
        End Sub

        ' User Logging In event
        Public Function User_LoggingIn(ByVal usr As String, ByVal pwd As String) As Boolean
            ' Allows every login attempt to continue to credential validation.
            Return True
        End Function

        ' User Logged In event
        Public Sub User_LoggedIn(ByVal usr As String)
        End Sub

        ' User Login Error event
        Public Sub User_LoginError(ByVal usr As String, ByVal pwd As String)
        End Sub

        ' Form Custom Validate event
        Public Function Form_CustomValidate(ByRef CustomError As String) As Boolean
            ' Adds no extra validation, so the result depends only on the empty-field checks.
            Return True
        End Function
    End Class
End Class

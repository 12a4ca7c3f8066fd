' Lets a logged-in user with edit permission edit one CurrencyDictionary record, chosen by the
' DictionaryID query string value. Page_Load builds the inner page object. Its Page_Init checks
' login and permissions and may redirect away. Page_Main then either displays the record (action
' "I") or, when the form posts a_edit, validates and writes it through EditRow (action "U"), and
' finally renders the row in edit mode. General, success and failure messages collect in three
' session keys until ShowMessage writes them out. Page_Terminate releases the connection and table
' objects and redirects when given a URL.
Imports System.Web

Partial Public Class CurrencyDictionaryedit
    Inherits AspNetMaker9_Travel_System_Centralized
    ''' <summary>
    ''' Page-scoped worker that holds all the edit logic for the request; it is created in Page_Load
    ''' and disposed in Page_Unload.
    ''' </summary>
    Public CurrencyDictionary_edit As cCurrencyDictionary_edit

    '
    ' Page load
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The constructor attaches the table objects, language and connection to this page, so it
        ' must run before Page_Init; setting CurrentPage lets shared helpers reach the page
        ' object.
        CurrencyDictionary_edit = New cCurrencyDictionary_edit(Me)
        CurrentPage = CurrencyDictionary_edit
        ' Page_Init must come before Page_Main, because it creates ObjForm, which Page_Main reads,
        ' and it sends away users who are not logged in or cannot edit.
        CurrencyDictionary_edit.Page_Init()
        ' Buffering output lets Page_Terminate clear anything already written before it redirects.
        Response.Buffer = True

        ew_Header(False)

        ' Page main
        CurrencyDictionary_edit.Page_Main()
    End Sub

    '
    ' Page unload
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The null check covers a request where Page_Load never created the page object. Dispose
        ' calls Page_Terminate with an empty URL, so it cleans up without redirecting.
        If CurrencyDictionary_edit IsNot Nothing Then
            CurrencyDictionary_edit.Dispose()
        End If
    End Sub

    '
    ' Page class
    '
    Public Class cCurrencyDictionary_edit
        Inherits AspNetMakerPage
        Implements IDisposable

        Private RsWrk As ArrayList
        Private drWrk As Data.Common.DbDataReader
        Private sSqlWrk As String
        Private sWhereWrk As String
        Private sFilterWrk As String
        Private arwrk() As String
        Private alwrk As ArrayList
        Private odwrk As Specialized.OrderedDictionary
        Private armultiwrk() As String

        ''' <summary>
        ''' Header and footer text pass through the Page_DataRendering and Page_DataRendered hooks
        ''' before output; if the result is empty, nothing is written.
        ''' </summary>
        Public PageHeader As String = ""
        Public PageFooter As String = ""

        ' Master/Detail
        Public DbMasterFilter As String
        Public DbDetailFilter As String

        '
        ' Message
        '
        Public Property [Message]() As String
            Get
                ' Returns the raw session value, which is Nothing until something has been stored
                ' under this key.
                Return ew_Session("Travel_System_Centralized_Message")
            End Get
            Set(ByVal Value As String)
                ' The setter appends rather than replaces: it reads the stored text, ew_AddMessage
                ' joins Value onto it, and the result is written back, so several assignments in
                ' one request build up.
                Dim sMessage As String = Convert.ToString(ew_Session("Travel_System_Centralized_Message"))
                ew_AddMessage(sMessage, Value)
                ew_Session("Travel_System_Centralized_Message") = sMessage
            End Set
        End Property

        ''' <summary>
        ''' Failure text has its own session key, so ShowMessage can give it a separate CSS class;
        ''' it appends in the same way as Message.
        ''' </summary>
        Public Property FailureMessage() As String
            Get
                Return ew_Session("Travel_System_Centralized_Failure_Message")
            End Get
            Set(ByVal Value As String)
                Dim sMessage As String = Convert.ToString(ew_Session("Travel_System_Centralized_Failure_Message"))
                ew_AddMessage(sMessage, Value)
                ew_Session("Travel_System_Centralized_Failure_Message") = sMessage
            End Set
        End Property

        ''' <summary>
        ''' Success text is kept in session so it survives the redirect that Page_Main makes after a
        ''' good update and shows on the page it returns to.
        ''' </summary>
        Public Property SuccessMessage() As String
            Get
                Return ew_Session("Travel_System_Centralized_Success_Message")
            End Get
            Set(ByVal Value As String)
                Dim sMessage As String = Convert.ToString(ew_Session("Travel_System_Centralized_Success_Message"))
                ew_AddMessage(sMessage, Value)
                ew_Session("Travel_System_Centralized_Success_Message") = sMessage
            End Set
        End Property

        ' Show message
        Public Sub ShowMessage()
            ' Each of the three kinds is read in turn (general, then success, then failure) and
            ' passed through the Message_Showing hook, which may rewrite it. If the result is not
            ' empty it is written inside a styled paragraph.
            Dim sMessage As String = [Message]
            Message_Showing(sMessage, "")
            If ew_NotEmpty(sMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewMessage"">" & sMessage & "</p>")
                ' The session entry is cleared only after the text is written, so a message shows
                ' exactly once, even across a redirect.
                ew_Session("Travel_System_Centralized_Message") = "" ' Clear message in Session
            End If
            Dim sSuccessMessage As String = SuccessMessage
            Message_Showing(sSuccessMessage, "success")
            If ew_NotEmpty(sSuccessMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewSuccessMessage"">" & sSuccessMessage & "</p>")
                ew_Session("Travel_System_Centralized_Success_Message") = "" ' Clear message in Session
            End If
            Dim sFailureMessage As String = FailureMessage
            Message_Showing(sFailureMessage, "failure")
            If ew_NotEmpty(sFailureMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewErrorMessage"">" & sFailureMessage & "</p>")
                ew_Session("Travel_System_Centralized_Failure_Message") = "" ' Clear message in Session
            End If
        End Sub

        Public ReadOnly Property PageUrl() As String
            Get
                ' The URL ends in "?" or "&" so callers can append parameters directly. With the
                ' token on, the result is the current page followed by "?t=" plus TableVar and
                ' "&".
                Dim sUrl As String = ew_CurrentPage() & "?"
                If CurrencyDictionary.UseTokenInUrl Then sUrl += "t=" & CurrencyDictionary.TableVar & "&" ' Add page token
                Return sUrl
            End Get
        End Property

        ' Show Page Header
        Public Sub ShowPageHeader()
            Dim sHeader As String = Me.PageHeader
            Page_DataRendering(sHeader)
            If ew_NotEmpty(sHeader) Then ' Header exists, display
                ew_Write("<p class=""aspnetmaker"">" & sHeader & "</p>")
            End If
        End Sub

        ' Show Page Footer
        Public Sub ShowPageFooter()
            Dim sFooter As String = Me.PageFooter
            Page_DataRendered(sFooter)
            If ew_NotEmpty(sFooter) Then ' Footer exists, display
                ew_Write("<p class=""aspnetmaker"">" & sFooter & "</p>")
            End If
        End Sub

        '
        ' Validate page request
        '
        Public Function IsPageRequest() As Boolean
            ' With the URL token on, a query-string "t" takes precedence over a posted "t", and
            ' the request is invalid when neither matches TableVar; with the token off, every
            ' request passes.
            If Me.CurrencyDictionary.UseTokenInUrl Then
                Dim bValidRequest As Boolean = False
                If Me.ObjForm IsNot Nothing Then
                    bValidRequest = (CurrencyDictionary.TableVar = Me.ObjForm.GetValue("t"))
                End If
                If ew_Get("t") <> "" Then
                    bValidRequest = (CurrencyDictionary.TableVar = ew_Get("t"))
                End If
                Return bValidRequest
            Else
                Return True
            End If
        End Function

        ' Parent page
        Public ReadOnly Property AspNetPage() As CurrencyDictionaryedit
            Get
                ' Returns the hosting page stored by the constructor.
                Return m_ParentPage
            End Get
        End Property

        ' Table object (CurrencyDictionary)
        Public Property CurrencyDictionary() As cCurrencyDictionary
            Get
                ' Table objects live on the parent page, so every page object in the request
                ' shares them; the constructor creates them only when none exist yet.
                Return ParentPage.CurrencyDictionary
            End Get
            Set(ByVal Value As cCurrencyDictionary)
                ParentPage.CurrencyDictionary = Value
            End Set
        End Property

        ' Table object (Users)
        Public Property Users() As cUsers
            Get
                Return ParentPage.Users
            End Get
            Set(ByVal Value As cUsers)
                ParentPage.Users = Value
            End Set
        End Property

        '
        ' Page Class constructor
        '
        Public Sub New(ByRef APage As AspNetMaker9_Travel_System_Centralized)
            ' These identity fields (page id "edit", object and type names) are read by the base
            ' page class.
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "edit"
            m_PageObjName = "CurrencyDictionary_edit"
            m_PageObjTypeName = "cCurrencyDictionary_edit"

            ' Language object
            If Language Is Nothing Then
                ' The language, table and user objects are each created only when the parent page
                ' has none, so an existing one is reused.
                Language = New cLanguage(Me)
            End If

            ' Table object (CurrencyDictionary)
            If CurrencyDictionary Is Nothing Then
                CurrencyDictionary = New cCurrencyDictionary(Me)
            End If

            ' Table object (Users)
            If Users Is Nothing Then
                Users = New cUsers(Me)
            End If

            ' Table name
            m_TableName = "CurrencyDictionary"

            ' Initialize table object
            m_Table = CurrencyDictionary

            ' Current table
            CurrentTable = CurrencyDictionary

            ' Open connection
            If Conn Is Nothing Then
                ' The connection is opened at most once per request and closed in Page_Terminate.
                Conn = New cConnection()
            End If
        End Sub

        '
        ' Page Class initialize
        '
        Public Sub Page_Init()

            ' Security
            Security = New cAdvancedSecurity(Me)
            ' Auto-login is tried before deciding to send the user to the login page. SaveLastUrl
            ' records this page so the user can be sent back here after logging in.
            If Not Security.IsLoggedIn() Then Security.AutoLogin()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                ' Response.Redirect with a single argument ends the response, so when this
                ' redirect happens nothing after it in the request runs.
                Page_Terminate("login.aspx")
            End If

            ' Initialize table permission & user level
            Security.TablePermission_Loading()
            ' Permissions for this table load between the Loading and Loaded hooks; the CanEdit
            ' check below depends on them.
            Security.LoadCurrentUserLevel(Me.TableName)
            Security.TablePermission_Loaded()

            ' Check if Valid User ID
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If

            ' Check permission level
            If Not Security.CanEdit Then
                ' Logged-in users without edit permission are sent to the list page instead of the
                ' login page.
                Security.SaveLastUrl()
                Page_Terminate("CurrencyDictionarylist.aspx")
            End If
            Security.UserID_Loading()
            ' A user ID is loaded only for a logged-in session; the two hooks run either way.
            If Security.IsLoggedIn() Then Security.LoadUserID()
            Security.UserID_Loaded()

            ' Create form object
            ObjForm = New cFormObj()
            ' The global page hook runs after the form object exists and before this page's own
            ' Page_Load hook.
            ParentPage.Page_Loading()

            ' Page Load event
            Page_Load()
        End Sub

        '
        ' Page_Terminate
        '
        Public Sub Page_Terminate(ByVal url As String)

            ' Page Unload event
            Page_Unload()

            ' Global Page Unloaded event (in userfn7.vb)
            ParentPage.Page_Unloaded()

            ' Page Redirecting event
            Dim sUrl As String = url
            ' The Page_Redirecting hook may change or blank the URL; an empty URL means cleanup
            ' only, with no redirect.
            Page_Redirecting(sUrl)

            ' Close connection
            Conn.Dispose()

            ' Close recordsets
            CurrencyDictionary.Dispose()
            ' Resources are released before the redirect, because the redirect ends the response.
            Users.Dispose()

            ' Go to URL if specified
            If ew_NotEmpty(sUrl) Then
                ' Clearing throws away buffered output so only the redirect reaches the browser.
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.Redirect(sUrl)
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' An empty URL makes Page_Terminate run its unload hooks and release resources without
            ' redirecting.
            Page_Terminate("")
        End Sub

        '
        ' Page main
        '
        Public Sub Page_Main()

            ' Load key from QueryString
            If ew_Get("DictionaryID") <> "" Then
                ' The record key comes from the query string. On a post-back, LoadFormValues later
                ' also copies the posted x_DictionaryID into the field.
                CurrencyDictionary.DictionaryID.QueryStringValue = ew_Get("DictionaryID")
            End If

            ' Process form if post back
            If ObjForm.GetValue("a_edit") <> "" Then
                ' A post-back is recognised by a non-empty a_edit field, whose value becomes the
                ' action code; "U" is handled as an update below.
                CurrencyDictionary.CurrentAction = ObjForm.GetValue("a_edit") ' Get action
                LoadFormValues() ' Load form values

                ' Validate form
                If Not ValidateForm() Then
                    ' On a validation error the action is cleared, so neither Select branch runs.
                    ' The page re-renders with the error and the user's input.
                    CurrencyDictionary.CurrentAction = "" ' Form error, reset action
                    FailureMessage = gsFormError
                    CurrencyDictionary.EventCancelled = True
                    ' Brings back the submitted values over the stored row so the user does not
                    ' lose their edits.
                    RestoreFormValues()
                End If
            Else
                ' A request without a_edit just shows the record.
                CurrencyDictionary.CurrentAction = "I" ' Default action is display
            End If

            ' Check if valid key
            If ew_Empty(CurrencyDictionary.DictionaryID.CurrentValue) Then
                ' With no key there is no record to edit, so the user returns to the list.
                Page_Terminate("CurrencyDictionarylist.aspx") ' Invalid key, go back to list
            End If

            ' Perform action based on action code
            Select Case CurrencyDictionary.CurrentAction
                Case "I" ' Display form
                    ' For display, LoadRow fills the fields from the database; it returns False
                    ' when no row matches the key or the query fails.
                    If Not LoadRow() Then
                        FailureMessage = Language.Phrase("NoRecord") ' No record found

                        Page_Terminate("CurrencyDictionarylist.aspx") ' No matching record, return to list
                    End If
                Case "U" ' Update
                    ' The SendEmail flag is set before the update, for the table object to act on.
                    CurrencyDictionary.SendEmail = True ' Send email on update

                    ' On success the message is stored in session and the user is redirected to
                    ' ReturnUrl, where ShowMessage will display it.
                    If EditRow() Then ' Update record based on key
                        SuccessMessage = Language.Phrase("UpdateSuccess") ' Update success

                        Page_Terminate(CurrencyDictionary.ReturnUrl) ' Return to caller
                    Else
                        ' EditRow has already set a failure message when it has one; restoring the
                        ' form values keeps the user's input on the re-rendered form.
                        CurrencyDictionary.EventCancelled = True
                        RestoreFormValues() ' Restore form values if update failed
                    End If
            End Select

            ' Render the record
            CurrencyDictionary.RowType = EW_ROWTYPE_EDIT ' Render as Edit
            ' Rendering runs on every path that stays on this page, including after errors; the
            ' edit row type selects the edit branch in RenderRow.
            CurrencyDictionary.ResetAttrs()
            RenderRow()
        End Sub

        '
        ' Get upload files
        '
        Public Sub GetUploadFiles()
            Dim bValidForm As Boolean

            ' Get upload data
            Dim index As Integer = ObjForm.Index ' Save form index
            ' The form index is saved, set to 0 to read a_confirm, then restored, so the caller's
            ' position in the form is unchanged.
            ObjForm.Index = 0
            bValidForm = ew_NotEmpty(ObjForm.GetValue("a_confirm"))
            ObjForm.Index = index ' Restore form index
        End Sub

        '
        ' Load form values
        '
        Public Sub LoadFormValues()

            ' Load from form
            ' DictionaryID

            If Not CurrencyDictionary.DictionaryID.FldIsDetailKey Then
                ' Each field is loaded only when it is not a detail key, so a value fixed by a
                ' master/detail link is not overwritten by the post.
                CurrencyDictionary.DictionaryID.FormValue = ObjForm.GetValue("x_DictionaryID")
            End If

            ' CurrencyID
            If Not CurrencyDictionary.CurrencyID.FldIsDetailKey Then
                CurrencyDictionary.CurrencyID.FormValue = ObjForm.GetValue("x_CurrencyID")
            End If

            ' zName
            If Not CurrencyDictionary.zName.FldIsDetailKey Then
                CurrencyDictionary.zName.FormValue = ObjForm.GetValue("x_zName")
            End If

            ' LanguageID
            If Not CurrencyDictionary.LanguageID.FldIsDetailKey Then
                CurrencyDictionary.LanguageID.FormValue = ObjForm.GetValue("x_LanguageID")
            End If

            ' UserID_Add
            If Not CurrencyDictionary.UserID_Add.FldIsDetailKey Then
                CurrencyDictionary.UserID_Add.FormValue = ObjForm.GetValue("x_UserID_Add")
            End If

            ' Date_Add
            If Not CurrencyDictionary.Date_Add.FldIsDetailKey Then
                CurrencyDictionary.Date_Add.FormValue = ObjForm.GetValue("x_Date_Add")
                If ObjForm.HasValue("x_Date_Add") Then
                    ' A posted date is turned back into a stored value with ew_UnformatDateTime
                    ' and format code 8. This happens only when the field was actually posted.
                    CurrencyDictionary.Date_Add.CurrentValue = ew_UnformatDateTime(CurrencyDictionary.Date_Add.CurrentValue, 8)
                End If
            End If

            ' UserID_Edit
            If Not CurrencyDictionary.UserID_Edit.FldIsDetailKey Then
                CurrencyDictionary.UserID_Edit.FormValue = ObjForm.GetValue("x_UserID_Edit")
            End If

            ' Date_Edit
            If Not CurrencyDictionary.Date_Edit.FldIsDetailKey Then
                CurrencyDictionary.Date_Edit.FormValue = ObjForm.GetValue("x_Date_Edit")
                If ObjForm.HasValue("x_Date_Edit") Then
                    CurrencyDictionary.Date_Edit.CurrentValue = ew_UnformatDateTime(CurrencyDictionary.Date_Edit.CurrentValue, 8)
                End If
            End If
        End Sub

        '
        ' Restore form values
        '
        Public Sub RestoreFormValues()
            ' LoadRow runs first and each CurrentValue is overwritten afterwards; in the reverse
            ' order, the database values would replace the user's input.
            LoadRow()
            CurrencyDictionary.DictionaryID.CurrentValue = CurrencyDictionary.DictionaryID.FormValue
            CurrencyDictionary.CurrencyID.CurrentValue = CurrencyDictionary.CurrencyID.FormValue
            CurrencyDictionary.zName.CurrentValue = CurrencyDictionary.zName.FormValue
            CurrencyDictionary.LanguageID.CurrentValue = CurrencyDictionary.LanguageID.FormValue
            CurrencyDictionary.UserID_Add.CurrentValue = CurrencyDictionary.UserID_Add.FormValue
            CurrencyDictionary.Date_Add.CurrentValue = CurrencyDictionary.Date_Add.FormValue
            ' Here the dates are unformatted every time, unlike LoadFormValues, which does so only
            ' when the field was posted.
            CurrencyDictionary.Date_Add.CurrentValue = ew_UnformatDateTime(CurrencyDictionary.Date_Add.CurrentValue, 8)
            CurrencyDictionary.UserID_Edit.CurrentValue = CurrencyDictionary.UserID_Edit.FormValue
            CurrencyDictionary.Date_Edit.CurrentValue = CurrencyDictionary.Date_Edit.FormValue
            CurrencyDictionary.Date_Edit.CurrentValue = ew_UnformatDateTime(CurrencyDictionary.Date_Edit.CurrentValue, 8)
        End Sub

        '
        ' Load row based on key values
        '
        Public Function LoadRow() As Boolean
            Dim sSql As String
            Dim dr As Data.SqlClient.SqlDataReader = Nothing
            ' The filter starts from the record key, and the Row_Selecting hook may change it
            ' before it is applied.
            Dim sFilter As String = CurrencyDictionary.KeyFilter

            ' Call Row Selecting event
            CurrencyDictionary.Row_Selecting(sFilter)

            ' Load SQL based on filter
            CurrencyDictionary.CurrentFilter = sFilter
            ' The table's SQL is built from CurrentFilter, so the filter must be set first.
            sSql = CurrencyDictionary.SQL

            Try
                ' The temporary reader is closed in Finally on every path. An exception returns
                ' False with its message as the failure message.
                dr = Conn.GetTempDataReader(sSql)
                ' An empty result returns False with no message; Page_Main then sets the
                ' "NoRecord" failure text itself.
                If Not dr.Read() Then
                    Return False
                End If

                ' Load row values
                LoadRowValues(dr)
                Return True
            Catch ex As Exception
                FailureMessage = ex.Message
                Return False
            Finally
                Conn.CloseTempDataReader()
            End Try
        End Function

        '
        ' Load row values from recordset
        '
        Public Sub LoadRowValues(ByRef dr As Data.SqlClient.SqlDataReader)
            ' A null reader is ignored and leaves the field values unchanged.
            If dr Is Nothing Then Exit Sub

            ' Get the field contents
            Dim row As Specialized.OrderedDictionary = Conn.GetRow(dr)

            ' Call Row Selected event
            CurrencyDictionary.Row_Selected(row)
            ' Row_Selected sees the row before its values are copied into the fields; the column
            ' "Name" feeds the zName field.
            CurrencyDictionary.DictionaryID.DbValue = row("DictionaryID")
            CurrencyDictionary.CurrencyID.DbValue = row("CurrencyID")
            CurrencyDictionary.zName.DbValue = row("Name")
            CurrencyDictionary.LanguageID.DbValue = row("LanguageID")
            CurrencyDictionary.UserID_Add.DbValue = row("UserID_Add")
            CurrencyDictionary.Date_Add.DbValue = row("Date_Add")
            CurrencyDictionary.UserID_Edit.DbValue = row("UserID_Edit")
            CurrencyDictionary.Date_Edit.DbValue = row("Date_Edit")
        End Sub

        '
        ' Render row values based on field settings
        '
        Public Sub RenderRow()

            ' Call Row_Rendering event
            CurrencyDictionary.Row_Rendering()

            '
            '  View  Row
            ' 

            If CurrencyDictionary.RowType = EW_ROWTYPE_VIEW Then ' View row

                ' DictionaryID
                CurrencyDictionary.DictionaryID.ViewValue = CurrencyDictionary.DictionaryID.CurrentValue
                ' Page_Main sets EW_ROWTYPE_EDIT before calling RenderRow, so on this page the
                ' edit branch below is the one reached from Page_Main.
                CurrencyDictionary.DictionaryID.ViewCustomAttributes = ""

                ' CurrencyID
                CurrencyDictionary.CurrencyID.ViewValue = CurrencyDictionary.CurrencyID.CurrentValue
                CurrencyDictionary.CurrencyID.ViewCustomAttributes = ""

                ' zName
                CurrencyDictionary.zName.ViewValue = CurrencyDictionary.zName.CurrentValue
                CurrencyDictionary.zName.ViewCustomAttributes = ""

                ' LanguageID
                CurrencyDictionary.LanguageID.ViewValue = CurrencyDictionary.LanguageID.CurrentValue
                CurrencyDictionary.LanguageID.ViewCustomAttributes = ""

                ' UserID_Add
                CurrencyDictionary.UserID_Add.ViewValue = CurrencyDictionary.UserID_Add.CurrentValue
                CurrencyDictionary.UserID_Add.ViewCustomAttributes = ""

                ' Date_Add
                CurrencyDictionary.Date_Add.ViewValue = CurrencyDictionary.Date_Add.CurrentValue
                CurrencyDictionary.Date_Add.ViewCustomAttributes = ""

                ' UserID_Edit
                CurrencyDictionary.UserID_Edit.ViewValue = CurrencyDictionary.UserID_Edit.CurrentValue
                CurrencyDictionary.UserID_Edit.ViewCustomAttributes = ""

                ' Date_Edit
                CurrencyDictionary.Date_Edit.ViewValue = CurrencyDictionary.Date_Edit.CurrentValue
                CurrencyDictionary.Date_Edit.ViewCustomAttributes = ""

                ' View refer script

                ' DictionaryID
                CurrencyDictionary.DictionaryID.LinkCustomAttributes = ""
                CurrencyDictionary.DictionaryID.HrefValue = ""
                CurrencyDictionary.DictionaryID.TooltipValue = ""

                ' CurrencyID
                CurrencyDictionary.CurrencyID.LinkCustomAttributes = ""
                CurrencyDictionary.CurrencyID.HrefValue = ""
                CurrencyDictionary.CurrencyID.TooltipValue = ""

                ' zName
                CurrencyDictionary.zName.LinkCustomAttributes = ""
                CurrencyDictionary.zName.HrefValue = ""
                CurrencyDictionary.zName.TooltipValue = ""

                ' LanguageID
                CurrencyDictionary.LanguageID.LinkCustomAttributes = ""
                CurrencyDictionary.LanguageID.HrefValue = ""
                CurrencyDictionary.LanguageID.TooltipValue = ""

                ' UserID_Add
                CurrencyDictionary.UserID_Add.LinkCustomAttributes = ""
                CurrencyDictionary.UserID_Add.HrefValue = ""
                CurrencyDictionary.UserID_Add.TooltipValue = ""

                ' Date_Add
                CurrencyDictionary.Date_Add.LinkCustomAttributes = ""
                CurrencyDictionary.Date_Add.HrefValue = ""
                CurrencyDictionary.Date_Add.TooltipValue = ""

                ' UserID_Edit
                CurrencyDictionary.UserID_Edit.LinkCustomAttributes = ""
                CurrencyDictionary.UserID_Edit.HrefValue = ""
                CurrencyDictionary.UserID_Edit.TooltipValue = ""

                ' Date_Edit
                CurrencyDictionary.Date_Edit.LinkCustomAttributes = ""
                CurrencyDictionary.Date_Edit.HrefValue = ""
                CurrencyDictionary.Date_Edit.TooltipValue = ""
            ElseIf CurrencyDictionary.RowType = EW_ROWTYPE_EDIT Then ' Edit row

                ' DictionaryID
                CurrencyDictionary.DictionaryID.EditCustomAttributes = ""
                ' The key and date fields take CurrentValue unchanged, while the other fields are
                ' HTML-encoded for display in input controls.
                CurrencyDictionary.DictionaryID.EditValue = CurrencyDictionary.DictionaryID.CurrentValue
                CurrencyDictionary.DictionaryID.ViewCustomAttributes = ""

                ' CurrencyID
                CurrencyDictionary.CurrencyID.EditCustomAttributes = ""
                CurrencyDictionary.CurrencyID.EditValue = ew_HtmlEncode(CurrencyDictionary.CurrencyID.CurrentValue)

                ' zName
                CurrencyDictionary.zName.EditCustomAttributes = ""
                CurrencyDictionary.zName.EditValue = ew_HtmlEncode(CurrencyDictionary.zName.CurrentValue)

                ' LanguageID
                CurrencyDictionary.LanguageID.EditCustomAttributes = ""
                CurrencyDictionary.LanguageID.EditValue = ew_HtmlEncode(CurrencyDictionary.LanguageID.CurrentValue)

                ' UserID_Add
                CurrencyDictionary.UserID_Add.EditCustomAttributes = ""
                CurrencyDictionary.UserID_Add.EditValue = ew_HtmlEncode(CurrencyDictionary.UserID_Add.CurrentValue)

                ' Date_Add
                CurrencyDictionary.Date_Add.EditCustomAttributes = ""
                CurrencyDictionary.Date_Add.EditValue = CurrencyDictionary.Date_Add.CurrentValue

                ' UserID_Edit
                CurrencyDictionary.UserID_Edit.EditCustomAttributes = ""
                CurrencyDictionary.UserID_Edit.EditValue = ew_HtmlEncode(CurrencyDictionary.UserID_Edit.CurrentValue)

                ' Date_Edit
                CurrencyDictionary.Date_Edit.EditCustomAttributes = ""
                CurrencyDictionary.Date_Edit.EditValue = CurrencyDictionary.Date_Edit.CurrentValue

                ' Edit refer script

                ' DictionaryID
                CurrencyDictionary.DictionaryID.HrefValue = ""

                ' CurrencyID
                CurrencyDictionary.CurrencyID.HrefValue = ""

                ' zName
                CurrencyDictionary.zName.HrefValue = ""

                ' LanguageID
                CurrencyDictionary.LanguageID.HrefValue = ""

                ' UserID_Add
                CurrencyDictionary.UserID_Add.HrefValue = ""

                ' Date_Add
                CurrencyDictionary.Date_Add.HrefValue = ""

                ' UserID_Edit
                CurrencyDictionary.UserID_Edit.HrefValue = ""

                ' Date_Edit
                CurrencyDictionary.Date_Edit.HrefValue = ""
            End If
            ' Field titles are set up only for add, edit and search rows.
            If CurrencyDictionary.RowType = EW_ROWTYPE_ADD _
                OrElse CurrencyDictionary.RowType = EW_ROWTYPE_EDIT _
                OrElse CurrencyDictionary.RowType = EW_ROWTYPE_SEARCH Then ' Add / Edit / Search row

                ' Field titles are prepared only for add, edit and search rows.
                CurrencyDictionary.SetupFieldTitles()
            End If

            ' Call Row Rendered event
            If CurrencyDictionary.RowType <> EW_ROWTYPE_AGGREGATEINIT Then
                ' Row_Rendered is skipped only for aggregate-init rows.
                CurrencyDictionary.Row_Rendered()
            End If
        End Sub

        '
        ' Validate form
        '
        Public Function ValidateForm() As Boolean
            ' Initialize form error message
            gsFormError = ""

            ' Each integer check that fails appends its field's error to gsFormError, so one post
            ' can report several errors; for example, letters in both CurrencyID and LanguageID
            ' give two messages.
            If Not ew_CheckInteger(CurrencyDictionary.CurrencyID.FormValue) Then
                ew_AddMessage(gsFormError, CurrencyDictionary.CurrencyID.FldErrMsg)
            End If
            If Not ew_CheckInteger(CurrencyDictionary.LanguageID.FormValue) Then
                ew_AddMessage(gsFormError, CurrencyDictionary.LanguageID.FldErrMsg)
            End If
            If Not ew_CheckInteger(CurrencyDictionary.UserID_Add.FormValue) Then
                ew_AddMessage(gsFormError, CurrencyDictionary.UserID_Add.FldErrMsg)
            End If
            If Not ew_CheckInteger(CurrencyDictionary.UserID_Edit.FormValue) Then
                ew_AddMessage(gsFormError, CurrencyDictionary.UserID_Edit.FldErrMsg)
            End If

            ' Return validate result
            ValidateForm = ew_Empty(gsFormError)

            ' Call Form_CustomValidate event
            Dim sFormCustomError As String = ""
            ' Because of AndAlso, the custom validation runs only when the built-in checks passed.
            ' Its error text, which stays empty if it did not run, is appended either way.
            ValidateForm = ValidateForm AndAlso Form_CustomValidate(sFormCustomError)
            ew_AddMessage(gsFormError, sFormCustomError)
        End Function

        '
        ' Update record based on key values
        '
        Public Function EditRow() As Boolean
            Dim bUpdateRow As Boolean = False
            Dim dr As Data.SqlClient.SqlDataReader = Nothing
            Dim rsnew As New Specialized.OrderedDictionary
            Dim rsold As Specialized.OrderedDictionary = Nothing

            ' Load old row
            Dim sFilter As String = CurrencyDictionary.KeyFilter
            ' The stored row is read again by key so the Row_Updating and Row_Updated hooks get
            ' the old values.
            CurrencyDictionary.CurrentFilter = sFilter
            Dim sSql As String = CurrencyDictionary.SQL
            Try
                dr = Conn.GetDataReader(sSql)
            Catch ex As Exception
                FailureMessage = ex.Message
                ' If GetDataReader throws, dr is still Nothing, so the Close is skipped.
                If dr IsNot Nothing Then dr.Close()
                Return False
            End Try
            ' A key that matches no row returns False with no message.
            If Not dr.Read() Then
                dr.Close()
                Return False
            Else
                Try
                    rsold = Conn.GetRow(dr)
                    ' rsnew is built from the current field values, with 0 as the default for
                    ' CurrencyID and DBNull for the rest. Each field's ReadOnly flag is passed to
                    ' SetDbValue. DictionaryID is not included, so the key itself is never
                    ' changed.
                    CurrencyDictionary.CurrencyID.SetDbValue(rsnew, CurrencyDictionary.CurrencyID.CurrentValue, 0, CurrencyDictionary.CurrencyID.ReadOnly)
                    CurrencyDictionary.zName.SetDbValue(rsnew, CurrencyDictionary.zName.CurrentValue, DBNull.Value, CurrencyDictionary.zName.ReadOnly)
                    CurrencyDictionary.LanguageID.SetDbValue(rsnew, CurrencyDictionary.LanguageID.CurrentValue, DBNull.Value, CurrencyDictionary.LanguageID.ReadOnly)
                    CurrencyDictionary.UserID_Add.SetDbValue(rsnew, CurrencyDictionary.UserID_Add.CurrentValue, DBNull.Value, CurrencyDictionary.UserID_Add.ReadOnly)
                    CurrencyDictionary.Date_Add.SetDbValue(rsnew, CurrencyDictionary.Date_Add.CurrentValue, DBNull.Value, CurrencyDictionary.Date_Add.ReadOnly)
                    CurrencyDictionary.UserID_Edit.SetDbValue(rsnew, CurrencyDictionary.UserID_Edit.CurrentValue, DBNull.Value, CurrencyDictionary.UserID_Edit.ReadOnly)
                    CurrencyDictionary.Date_Edit.SetDbValue(rsnew, CurrencyDictionary.Date_Edit.CurrentValue, DBNull.Value, CurrencyDictionary.Date_Edit.ReadOnly)
                Catch ex As Exception
                    FailureMessage = ex.Message
                    dr.Close()
                    Return False
                End Try
                ' The reader is closed before the update runs.
                dr.Close()

                ' Call Row Updating event
                If CurrencyDictionary.Row_Updating(rsold, rsnew) Then
                    Try
                        If rsnew.Count > 0 Then
                            ' An update counts as successful only when Update reports at least one
                            ' affected row. An empty rsnew counts as success without calling
                            ' Update.
                            bUpdateRow = (CurrencyDictionary.Update(rsnew) > 0)
                        Else
                            bUpdateRow = True
                        End If
                    Catch ex As Exception
                        FailureMessage = ex.Message
                        Return False
                    End Try
                Else
                    ' A cancel message from Row_Updating is shown once and then cleared; otherwise
                    ' a generic "UpdateCancelled" phrase is used.
                    If CurrencyDictionary.CancelMessage <> "" Then
                        FailureMessage = CurrencyDictionary.CancelMessage
                        CurrencyDictionary.CancelMessage = ""
                    Else
                        FailureMessage = Language.Phrase("UpdateCancelled")
                    End If
                    bUpdateRow = False
                End If
                If bUpdateRow Then
                    ' Row_Updated runs only after a successful update, with the same old and new
                    ' dictionaries that Row_Updating saw.
                    CurrencyDictionary.Row_Updated(rsold, rsnew)
                End If
                Return bUpdateRow
            End If
        End Function

        '
        ' Page Load event
        '
        Sub Page_Load()
        End Sub

        '
        ' Page Unload event
        '
        Sub Page_Unload()
        End Sub

        '
        ' Page Redirecting event
        '
        Sub Page_Redirecting(ByRef url As String)
        End Sub

        '
        ' Message Showing event
        ' Type = '' | 'success' | 'failure'
        '
        Sub Message_Showing(ByRef msg As String, ByVal type As String)
        End Sub

        '
        ' Page Data Rendering event
        '
        Sub Page_DataRendering(ByRef header As String)
        End Sub

        '
        ' Page Data Rendered event
        '
        Sub Page_DataRendered(ByRef footer As String)
        End Sub

        '
        ' Form Custom Validate event
        '
        Function Form_CustomValidate(ByRef CustomError As String) As Boolean

            ' Return error message in CustomError
            Return True
        End Function
    End Class

End Class

' Handles adding one ClientContact row. The outer page class creates a cClientContact_add helper
' on load. The helper checks login and add rights, then uses the posted a_add value or a
' ClientContactID in the query string to choose between a blank form, a copy of an existing row,
' and an insert, and finally prepares field values for display. All field state lives on the
' ClientContact table object held by the parent page, and each method reads or writes its
' CurrentValue, FormValue, DbValue, ViewValue and EditValue slots. The record key passes between
' requests through ClientContact.SetKey and GetKey, and messages pass through three session
' entries that ShowMessage prints once and then clears. Page_Init must run before Page_Main, and
' Page_Terminate disposes the connection and table objects and, when given a URL, clears the
' buffered response and redirects.
Imports System.Collections.Specialized
Imports System.Data.SqlClient
Imports System.Web

''' <summary>
''' Code-behind for the add page: it holds one helper instance and hands page load and unload to it.
''' </summary>
Public Class ClientContactadd
    Inherits AspNetMaker9_Travel_System_Centralized

    ''' <summary>
    ''' A new helper is created on each Page_Load, and Page_Unload checks it for Nothing before
    ''' disposing it.
    ''' </summary>
    Public ClientContact_add As cClientContact_add

    '
    ' Page load
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ClientContact_add = New cClientContact_add(Me)
        CurrentPage = ClientContact_add
        ' Page_Init runs the login and permission checks first. A failed check calls
        ' Page_Terminate with a URL, and Response.Redirect with one argument ends the response, so
        ' the header output and Page_Main below do not run.
        ClientContact_add.Page_Init()
        ' Buffering holds output in the response, which lets Page_Terminate clear what was already
        ' written before it redirects after a successful add.
        Response.Buffer = True
        ew_Header(False)
        ClientContact_add.Page_Main()
    End Sub

    '
    ' Page unload
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Dispose calls Page_Terminate with an empty URL, so unloading runs the unload events and
        ' disposals without redirecting.
        If Not ClientContact_add Is Nothing Then ClientContact_add.Dispose()
    End Sub

    '
    ' Class for ClientContact_add
    '
    Public Class cClientContact_add
        Inherits AspNetMakerPage
        Implements IDisposable

        ' Working variables
        Dim RsWrk As ArrayList
        ''' <summary>
        ''' Reader for one lookup query at a time; RenderRow closes it through
        ''' Conn.CloseTempDataReader before it starts the next lookup.
        ''' </summary>
        Dim drWrk As System.Data.Common.DbDataReader
        Dim sSqlWrk As String
        Dim sWhereWrk As String
        Dim sFilterWrk As String
        Dim arwrk As String()
        ''' <summary>
        ''' Holds the option rows of one drop-down before they are assigned to a field's EditValue;
        ''' RenderRow reassigns it for each list, so a later list never alters an earlier one.
        ''' </summary>
        Dim alwrk As ArrayList
        Dim odwrk As OrderedDictionary
        Dim armultiwrk As String()

        ''' <summary>
        ''' Text printed by ShowPageHeader and ShowPageFooter; an empty string prints nothing.
        ''' </summary>
        Public PageHeader As String = ""
        Public PageFooter As String = ""
        Public DbMasterFilter As String
        Public DbDetailFilter As String
        Public Priv As Integer
        ''' <summary>
        ''' Reader opened by LoadOldRecord on the stored key's row. Page_Main passes it to
        ''' Conn.GetRow to build RsOld for AddRow, and it is Nothing when no key was stored.
        ''' </summary>
        Public OldRecordset As SqlDataReader = Nothing
        ''' <summary>
        ''' Set by Page_Main: on first load it is true when a ClientContactID is in the query
        ''' string, and on post-back it is the result of LoadOldRecord.
        ''' </summary>
        Public CopyRecord As Boolean

        ''' <summary>
        ''' Assigning adds to the stored text instead of replacing it. The setter reads the session
        ''' value into msg, passes msg and the new text to ew_AddMessage, and stores msg back under
        ''' the same key. The getter returns the session entry as it is, and only ShowMessage
        ''' empties it.
        ''' </summary>
        Public Property Message() As String
            Get
                Return ew_Session("Travel_System_Centralized_Message")
            End Get
            Set(ByVal v As String)
                Dim msg As String = Convert.ToString(ew_Session("Travel_System_Centralized_Message"))
                ew_AddMessage(msg, v)
                ew_Session("Travel_System_Centralized_Message") = msg
            End Set
        End Property

        ''' <summary>
        ''' Uses the same read, add and store-back pattern as Message, under the failure key.
        ''' Validation errors from gsFormError and errors caught in LoadRow and AddRow all arrive
        ''' here.
        ''' </summary>
        Public Property FailureMessage() As String
            Get
                Return ew_Session("Travel_System_Centralized_Failure_Message")
            End Get
            Set(ByVal v As String)
                Dim msg As String = Convert.ToString(ew_Session("Travel_System_Centralized_Failure_Message"))
                ew_AddMessage(msg, v)
                ew_Session("Travel_System_Centralized_Failure_Message") = msg
            End Set
        End Property

        ''' <summary>
        ''' Uses the same pattern under the success key. Page_Main sets it after an insert just
        ''' before redirecting, so the text stays in session across the redirect.
        ''' </summary>
        Public Property SuccessMessage() As String
            Get
                Return ew_Session("Travel_System_Centralized_Success_Message")
            End Get
            Set(ByVal v As String)
                Dim msg As String = Convert.ToString(ew_Session("Travel_System_Centralized_Success_Message"))
                ew_AddMessage(msg, v)
                ew_Session("Travel_System_Centralized_Success_Message") = msg
            End Set
        End Property

        ' Show message
        Sub ShowMessage()
            Dim sMessage As String
            ' Each of the three channels is read and passed by reference to Message_Showing with
            ' its type (empty, success or failure). A non-empty message is written in its own CSS
            ' class and then blanked in session, so it is printed once.
            sMessage = Message
            Message_Showing(sMessage, "")
            If ew_NotEmpty(sMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewMessage"">" & sMessage & "</p>")
                ew_Session("Travel_System_Centralized_Message") = "" ' Clear message in Session
            End If
            sMessage = SuccessMessage
            Message_Showing(sMessage, "success")
            If ew_NotEmpty(sMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewSuccessMessage"">" & sMessage & "</p>")
                ew_Session("Travel_System_Centralized_Success_Message") = "" ' Clear message in Session
            End If
            sMessage = FailureMessage
            Message_Showing(sMessage, "failure")
            If ew_NotEmpty(sMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewErrorMessage"">" & sMessage & "</p>")
                ew_Session("Travel_System_Centralized_Failure_Message") = "" ' Clear message in Session
            End If
        End Sub

        ' Page URL
        Public ReadOnly Property PageUrl() As String
            Get
                ' Builds the current page name followed by ?. With a URL token it also adds
                ' t=TableVar&, so for TableVar ClientContact the result ends in ?t=ClientContact&,
                ' ready for more parameters to be appended.
                PageUrl = ew_CurrentPage() & "?"
                If ClientContact.UseTokenInUrl Then PageUrl &= "t=" & ClientContact.TableVar & "&" ' Add page token
                Return PageUrl
            End Get
        End Property

        ' Show Page Header
        Sub ShowPageHeader()
            Dim sHeader As String
            sHeader = Me.PageHeader
            ' Page_DataRendering receives the header by reference and may change or blank it
            ' before the empty check.
            Page_DataRendering(sHeader)
            If ew_NotEmpty(sHeader) Then ' Header exists, display
                ew_Write("<p class=""aspnetmaker"">" & sHeader & "</p>")
            End If
        End Sub

        ' Show Page Footer
        Sub ShowPageFooter()
            Dim sFooter As String
            sFooter = Me.PageFooter
            ' Page_DataRendered may rewrite the footer by reference, and only a non-empty result
            ' is written.
            Page_DataRendered(sFooter)
            If ew_NotEmpty(sFooter) Then ' Footer exists, display
                ew_Write("<p class=""aspnetmaker"">" & sFooter & "</p>")
            End If
        End Sub

        ' Is page request
        Public Function IsPageRequest() As Boolean
            ' Without URL tokens every request counts as this page's. With them, the posted t is
            ' compared first and a non-empty query-string t overrides it. For example, a post
            ' carrying t=ClientContact while the query string has t=Other gives False.
            If ClientContact.UseTokenInUrl Then
                Dim bResult As Boolean = False
                If Not ObjForm Is Nothing Then
                    bResult = (ClientContact.TableVar = ObjForm.GetValue("t"))
                End If
                If ew_Get("t") <> "" Then
                    bResult = (ClientContact.TableVar = ew_Get("t"))
                End If
                Return bResult
            Else
                Return True
            End If
        End Function

        Public ReadOnly Property AspNetPage() As ClientContactadd
            Get
                Return m_ParentPage
            End Get
        End Property

        ''' <summary>
        ''' The table object is stored on the parent page, not on this helper, so the constructor's
        ''' Nothing check reuses any instance already set on the parent.
        ''' </summary>
        Public Property ClientContact() As cClientContact
            Get
                Return ParentPage.ClientContact
            End Get
            Set(ByVal v As cClientContact)
                ParentPage.ClientContact = v
            End Set
        End Property

        Public Property Users() As cUsers
            Get
                Return ParentPage.Users
            End Get
            Set(ByVal v As cUsers)
                ParentPage.Users = v
            End Set
        End Property

        '
        ' Class initialize
        '
        Sub New(ByRef APage As AspNetMaker9_Travel_System_Centralized)
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "add"
            m_PageObjName = "ClientContact_add"
            m_PageObjTypeName = "cClientContact_add"

            ' Initialize Language object if necessary
            If Me.Language Is Nothing Then Me.Language = New cLanguage(Me)

            ' Initialize table object
            If ClientContact Is Nothing Then ClientContact = New cClientContact(Me)
            ' Users is created the same way as ClientContact, only when the parent has none, and
            ' Page_Terminate disposes it together with ClientContact.
            If Users Is Nothing Then Users = New cUsers(Me)

            ' Table name
            m_TableName = "ClientContact"

            ' Table object (ClientContact)
            m_Table = ClientContact
            ' CurrentTable and m_Table point at the same ClientContact instance, so a change made
            ' through either is seen through the other.
            CurrentTable = ClientContact

            ' Connect to database
            If Conn Is Nothing Then Conn = New cConnection
        End Sub

        ' Page_Init
        Sub Page_Init()
            ' Page Security
            Security = New cAdvancedSecurity(Me)
            ' A visitor who is not logged in gets one AutoLogin attempt. If that fails, the
            ' current URL is saved and the visitor is sent to login.aspx.
            If Not Security.IsLoggedIn() Then Security.AutoLogin()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' The permission events surround the loading of the user level for this table's name,
            ' and the login check is repeated afterwards.
            Security.TablePermission_Loading()
            Security.LoadCurrentUserLevel(Me.TableName)
            Security.TablePermission_Loaded()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' A logged-in user without add rights is sent to the list page rather than to the
            ' login page, again with the current URL saved.
            If Not Security.CanAdd Then  ' Add not allowed
                Security.SaveLastUrl()
                Page_Terminate("ClientContactlist.aspx")
            End If
            Security.UserID_Loading()
            ' The user ID is loaded only for a logged-in user, with the loading and loaded events
            ' around it.
            If Security.IsLoggedIn() Then Security.LoadUserID()
            Security.UserID_Loaded()

            ' Create form object
            ObjForm = New cFormObj

            ' Global page loading event
            Me.ParentPage.Page_Loading()

            ' Page Load event
            Page_Load()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Dispose is Page_Terminate with no URL, so it runs the unload events and disposals
            ' but never redirects.
            Page_Terminate("")
        End Sub

        '
        ' Page Terminate
        '
        Sub Page_Terminate(ByVal url As String)
            ' Page Unload event
            Page_Unload()

            ' Global page unloaded event (in userfn*.vb)
            Me.ParentPage.Page_Unloaded()

            ' Go to URL if specified
            Dim sRedirectUrl As String = url
            ' Page_Redirecting may change or blank the target URL by reference before the
            ' disposals run.
            Page_Redirecting(sRedirectUrl)
            ' The connection and both table objects are disposed before any redirect, because
            ' Redirect with one argument ends the response and code after it would not run.
            Conn.Dispose()
            ClientContact.Dispose()
            Users.Dispose()
            If ew_NotEmpty(sRedirectUrl) Then
                ' Clearing drops whatever the buffered response already holds, so only the
                ' redirect is sent.
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.Redirect(sRedirectUrl)
            End If

        End Sub

        ' -----------------
        '  Page Main
        '
        Sub Page_Main()

            ' Process form if post back
            If ew_NotEmpty(ObjForm.GetValue("a_add")) Then
                ' The posted a_add value becomes the action code; a post with a_add set to A leads
                ' to AddRow in the Select below.
                ClientContact.CurrentAction = ObjForm.GetValue("a_add") ' Get form action
                ' LoadOldRecord rereads the row whose key SetKey stored on the earlier request,
                ' and it runs before LoadFormValues reads the posted fields.
                CopyRecord = LoadOldRecord() ' Load old recordset
                LoadFormValues() ' Load form values
                ' Validate form
                If Not ValidateForm() Then
                    ' A validation failure forces action I, so the Select performs no insert. The
                    ' form is shown again with the posted values and with gsFormError as the
                    ' failure message.
                    ClientContact.CurrentAction = "I" ' Form error, reset action
                    ClientContact.EventCancelled = True ' Event cancelled
                    RestoreFormValues() ' Restore form values
                    FailureMessage = gsFormError
                End If
            Else ' Not post back
                CopyRecord = True
                ' On first load, a ClientContactID in the query string selects the row to copy and
                ' is stored with SetKey so the next post-back's LoadOldRecord can find it. Without
                ' one, the stored key is cleared and a blank form follows.
                If ew_Get("ClientContactID") <> "" Then
                    ClientContact.ClientContactID.QueryStringValue = ew_Get("ClientContactID")
                    ClientContact.SetKey("ClientContactID", ClientContact.ClientContactID.CurrentValue) ' Set up key
                Else
                    ClientContact.SetKey("ClientContactID", "") ' Clear key
                    CopyRecord = False
                End If
                If CopyRecord Then
                    ClientContact.CurrentAction = "C" ' Copy record
                Else
                    ClientContact.CurrentAction = "I" ' Display blank record
                    ' Only a blank form gets default values; a copied form gets its values from
                    ' LoadRow in the Select below.
                    LoadDefaultValues() ' Load default values
                End If
            End If

            ' Perform action based on action code
            Select Case ClientContact.CurrentAction
                Case "I" ' Blank record, no action required
                Case "C" ' Copy an existing record
                    ' LoadRow uses the key set above. When it finds no row or hits a database
                    ' error, a failure message is set and the user is sent to the list page.
                    If Not LoadRow() Then ' Load record based on key
                        FailureMessage = Language.Phrase("NoRecord") ' No record found
                        Page_Terminate("ClientContactlist.aspx") ' Clean up and return
                    End If
                Case "A" ' Add new record
                    ClientContact.SendEmail = True ' Send email on add success
                    ' RsOld is built from the reader that LoadOldRecord left in OldRecordset,
                    ' which is Nothing when no key was stored.
                    If AddRow(Conn.GetRow(OldRecordset)) Then ' Add successful
                        SuccessMessage = Language.Phrase("AddSuccess") ' Set up success message
                        Dim sReturnUrl As String = ClientContact.ReturnUrl
                        ' When the return page is the view page, ViewUrl is used instead so the
                        ' view page opens on the record.
                        If ew_GetPageName(sReturnUrl) = "ClientContactview.aspx" Then sReturnUrl = ClientContact.ViewUrl ' View page, return to view page with key url directly
                        Page_Terminate(sReturnUrl) ' Clean up and return
                    Else
                        ' A failed or vetoed insert leaves the action at A, marks the event
                        ' cancelled and puts the posted values back so the form is shown again.
                        ClientContact.EventCancelled = True ' Event cancelled
                        RestoreFormValues() ' Add failed, restore form values
                    End If
            End Select

            ' Render row based on row type
            ClientContact.RowType = EW_ROWTYPE_ADD ' Render add type

            ' Render row
            ClientContact.ResetAttrs()
            ' Page_Main sets RowType to EW_ROWTYPE_ADD just before this call, so rendering from
            ' here takes RenderRow's add branch.
            RenderRow()
        End Sub

        ' Get upload files
        Sub GetUploadFiles()
            ' ObjForm.Index is saved and restored, so reading a_confirm at index 0 leaves the
            ' caller's form index unchanged.
            Dim index As Integer = ObjForm.Index
            ObjForm.Index = 0
            Dim bPostBack As Boolean = ew_NotEmpty(ObjForm.GetValue("a_confirm"))
            ObjForm.Index = index
        End Sub

        ' Load default values
        Sub LoadDefaultValues()
            ' Each field starts as DBNull with its OldValue mirrored from CurrentValue. Sort alone
            ' starts at 1, and only its CurrentValue is assigned.
            ClientContact.CompanyID.CurrentValue = System.DBNull.Value
            ClientContact.CompanyID.OldValue = ClientContact.CompanyID.CurrentValue
            ClientContact.RegisteredFromApplicationID.CurrentValue = System.DBNull.Value
            ClientContact.RegisteredFromApplicationID.OldValue = ClientContact.RegisteredFromApplicationID.CurrentValue
            ClientContact.ClientID.CurrentValue = System.DBNull.Value
            ClientContact.ClientID.OldValue = ClientContact.ClientID.CurrentValue
            ClientContact.ClientContactTypeID.CurrentValue = System.DBNull.Value
            ClientContact.ClientContactTypeID.OldValue = ClientContact.ClientContactTypeID.CurrentValue
            ClientContact.Contact.CurrentValue = System.DBNull.Value
            ClientContact.Contact.OldValue = ClientContact.Contact.CurrentValue
            ClientContact.IsActive.CurrentValue = System.DBNull.Value
            ClientContact.IsActive.OldValue = ClientContact.IsActive.CurrentValue
            ClientContact.Sort.CurrentValue = 1
            ClientContact.CreateDate.CurrentValue = System.DBNull.Value
            ClientContact.CreateDate.OldValue = ClientContact.CreateDate.CurrentValue
        End Sub

        ' Load form values
        Sub LoadFormValues()

            ' Load from form
            If Not ClientContact.CompanyID.FldIsDetailKey Then
                ' Posted inputs are named x_ plus the field name. A field flagged FldIsDetailKey
                ' is not read from the form and keeps its existing value.
                ClientContact.CompanyID.FormValue = ObjForm.GetValue("x_CompanyID")
            End If
            If Not ClientContact.RegisteredFromApplicationID.FldIsDetailKey Then
                ClientContact.RegisteredFromApplicationID.FormValue = ObjForm.GetValue("x_RegisteredFromApplicationID")
            End If
            If Not ClientContact.ClientID.FldIsDetailKey Then
                ClientContact.ClientID.FormValue = ObjForm.GetValue("x_ClientID")
            End If
            If Not ClientContact.ClientContactTypeID.FldIsDetailKey Then
                ClientContact.ClientContactTypeID.FormValue = ObjForm.GetValue("x_ClientContactTypeID")
            End If
            If Not ClientContact.Contact.FldIsDetailKey Then
                ClientContact.Contact.FormValue = ObjForm.GetValue("x_Contact")
            End If
            If Not ClientContact.IsActive.FldIsDetailKey Then
                ClientContact.IsActive.FormValue = ObjForm.GetValue("x_IsActive")
            End If
            If Not ClientContact.Sort.FldIsDetailKey Then
                ClientContact.Sort.FormValue = ObjForm.GetValue("x_Sort")
            End If
            If Not ClientContact.CreateDate.FldIsDetailKey Then
                ClientContact.CreateDate.FormValue = ObjForm.GetValue("x_CreateDate")
                If ObjForm.HasValue("x_CreateDate") Then
                    ' CreateDate is unformatted with format code 11 only when the form actually
                    ' posted x_CreateDate; RestoreFormValues and the view rendering use the same
                    ' code.
                    ClientContact.CreateDate.CurrentValue = ew_UnformatDateTime(ClientContact.CreateDate.CurrentValue, 11)
                End If
            End If
        End Sub

        ' Restore form values
        Sub RestoreFormValues()
            ' LoadOldRecord runs first, reloading the stored row. The assignments below then
            ' overwrite each field's CurrentValue with its FormValue, including ClientContactID.
            LoadOldRecord()
            ClientContact.CompanyID.CurrentValue = ClientContact.CompanyID.FormValue
            ClientContact.RegisteredFromApplicationID.CurrentValue = ClientContact.RegisteredFromApplicationID.FormValue
            ClientContact.ClientID.CurrentValue = ClientContact.ClientID.FormValue
            ClientContact.ClientContactTypeID.CurrentValue = ClientContact.ClientContactTypeID.FormValue
            ClientContact.Contact.CurrentValue = ClientContact.Contact.FormValue
            ClientContact.IsActive.CurrentValue = ClientContact.IsActive.FormValue
            ClientContact.Sort.CurrentValue = ClientContact.Sort.FormValue
            ClientContact.CreateDate.CurrentValue = ClientContact.CreateDate.FormValue
            ' The posted date goes through the same format-11 unformatting as in LoadFormValues,
            ' but here it happens whether or not the field was posted.
            ClientContact.CreateDate.CurrentValue = ew_UnformatDateTime(ClientContact.CreateDate.CurrentValue, 11)
            ClientContact.ClientContactID.CurrentValue = ClientContact.ClientContactID.FormValue
        End Sub

        ' Load row based on key values
        Function LoadRow() As Boolean
            Dim rs As SqlDataReader = Nothing
            ' The filter starts as the key filter, and Row_Selecting may rewrite it by reference
            ' before it becomes CurrentFilter; ClientContact.SQL is read only after that
            ' assignment.
            Dim sFilter As String = ClientContact.KeyFilter

            ' Call Row Selecting event
            ClientContact.Row_Selecting(sFilter)

            ' Load SQL based on filter
            ClientContact.CurrentFilter = sFilter
            Dim sSql As String = ClientContact.SQL
            Try
                rs = Conn.GetTempDataReader(sSql)
                ' Returns True only when the query gives at least one row, and only that first row
                ' is loaded.
                If Not rs.Read Then
                    LoadRow = False
                Else
                    LoadRowValues(rs)
                    LoadRow = True
                End If
            Catch ex As Exception
                ' A database error returns False with its message as the failure message.
                FailureMessage = ex.Message
                LoadRow = False
            Finally
                ' The temporary reader is closed on a match, on no match and on an error alike.
                Conn.CloseTempDataReader()
            End Try
        End Function

        ' Load row values from recordset
        Sub LoadRowValues(ByRef dr As SqlDataReader)
            Dim row As OrderedDictionary
            ' A Nothing reader leaves every field as it was.
            If dr Is Nothing Then
                Exit Sub
            Else
                row = Conn.GetRow(dr)
            End If

            ' Call Row Selected event
            ClientContact.Row_Selected(row)
            ClientContact.ClientContactID.DbValue = row("ClientContactID")
            ClientContact.CompanyID.DbValue = row("CompanyID")
            ClientContact.RegisteredFromApplicationID.DbValue = row("RegisteredFromApplicationID")
            ClientContact.ClientID.DbValue = row("ClientID")
            ClientContact.ClientContactTypeID.DbValue = row("ClientContactTypeID")
            ClientContact.Contact.DbValue = row("Contact")
            ' IsActive is stored as the text 1 or 0 through ew_ConvertToBool. These are the same
            ' codes the add-row radio list and the view rendering compare against.
            ClientContact.IsActive.DbValue = IIf(ew_ConvertToBool(row("IsActive")), "1", "0")
            ClientContact.Sort.DbValue = row("Sort")
            ClientContact.CreateDate.DbValue = row("CreateDate")
        End Sub

        ' Load old record
        Function LoadOldRecord() As Boolean

            ' Load key values from Session
            Dim bValidKey As Boolean = True
            ' The key comes from what SetKey stored on an earlier request, not from the posted
            ' form, and an empty stored key skips the query.
            If ew_NotEmpty(ClientContact.GetKey("ClientContactID")) Then
                ClientContact.ClientContactID.CurrentValue = ClientContact.GetKey("ClientContactID") ' ClientContactID
            Else
                bValidKey = False
            End If

            ' Load old recordset
            If bValidKey Then
                ClientContact.CurrentFilter = ClientContact.KeyFilter
                Dim sSql As String = ClientContact.SQL
                ' The reader is not closed here, because Page_Main later passes it to Conn.GetRow
                ' to build RsOld.
                OldRecordset = Conn.GetTempDataReader(sSql)
                If Not OldRecordset Is Nothing AndAlso OldRecordset.Read Then
                    LoadRowValues(OldRecordset) ' Load row values
                    Return True
                End If
            Else
                OldRecordset = Nothing
            End If
            ' False when no key was stored or no row matched it
            Return False
        End Function

        ' Render row values based on field settings
        Sub RenderRow()

            ' Call Row_Rendering event
            ClientContact.Row_Rendering()

            ' Common render codes for all row types
            ' CompanyID
            ' RegisteredFromApplicationID
            ' ClientID
            ' ClientContactTypeID
            ' Contact
            ' IsActive
            ' Sort
            ' CreateDate

            If ClientContact.RowType = EW_ROWTYPE_VIEW Then ' View row

                ' CompanyID
                If ew_NotEmpty(ClientContact.CompanyID.CurrentValue) Then
                    ' In a view row, each ID is shown as a name from a lookup query. For example,
                    ' a CompanyID whose adjusted text is 5 gives SELECT [Name_Unused] FROM
                    ' [dbo].[Company] WHERE ([CompanyID] = 5). With no matching row the raw ID is
                    ' shown, and an empty ID shows DBNull without any query.
                    sFilterWrk = "[CompanyID] = " & ew_AdjustSql(ClientContact.CompanyID.CurrentValue) & ""
                    sSqlWrk = "SELECT [Name_Unused] FROM [dbo].[Company]"
                    sWhereWrk = ""
                    ' sWhereWrk starts empty, so the AND join is skipped and the WHERE clause is
                    ' just the filter in parentheses.
                    If sFilterWrk <> "" Then
                        If sWhereWrk <> "" Then sWhereWrk = sWhereWrk & " AND "
                        sWhereWrk = sWhereWrk & "(" & sFilterWrk & ")"
                    End If
                    If sWhereWrk <> "" Then
                        sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
                    End If
                    drWrk = Conn.GetTempDataReader(sSqlWrk)
                    If drWrk.Read() Then
                        ClientContact.CompanyID.ViewValue = drWrk("Name_Unused")
                    Else
                        ClientContact.CompanyID.ViewValue = ClientContact.CompanyID.CurrentValue
                    End If
                    Conn.CloseTempDataReader()
                Else
                    ClientContact.CompanyID.ViewValue = System.DBNull.Value
                End If
                ClientContact.CompanyID.ViewCustomAttributes = ""

                ' RegisteredFromApplicationID
                If ew_NotEmpty(ClientContact.RegisteredFromApplicationID.CurrentValue) Then
                    ' Same lookup pattern, matching ApplicationID and showing ApplicationName.
                    sFilterWrk = "[ApplicationID] = " & ew_AdjustSql(ClientContact.RegisteredFromApplicationID.CurrentValue) & ""
                    sSqlWrk = "SELECT [ApplicationName] FROM [dbo].[Application]"
                    sWhereWrk = ""
                    If sFilterWrk <> "" Then
                        If sWhereWrk <> "" Then sWhereWrk = sWhereWrk & " AND "
                        sWhereWrk = sWhereWrk & "(" & sFilterWrk & ")"
                    End If
                    If sWhereWrk <> "" Then
                        sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
                    End If
                    drWrk = Conn.GetTempDataReader(sSqlWrk)
                    If drWrk.Read() Then
                        ClientContact.RegisteredFromApplicationID.ViewValue = drWrk("ApplicationName")
                    Else
                        ClientContact.RegisteredFromApplicationID.ViewValue = ClientContact.RegisteredFromApplicationID.CurrentValue
                    End If
                    Conn.CloseTempDataReader()
                Else
                    ClientContact.RegisteredFromApplicationID.ViewValue = System.DBNull.Value
                End If
                ClientContact.RegisteredFromApplicationID.ViewCustomAttributes = ""

                ' ClientID
                If ew_NotEmpty(ClientContact.ClientID.CurrentValue) Then
                    ' Same lookup pattern against Client. The ORDER BY is appended after the
                    ' WHERE, and only the first row returned is read.
                    sFilterWrk = "[ClientID] = " & ew_AdjustSql(ClientContact.ClientID.CurrentValue) & ""
                    sSqlWrk = "SELECT [ClientName] FROM [dbo].[Client]"
                    sWhereWrk = ""
                    If sFilterWrk <> "" Then
                        If sWhereWrk <> "" Then sWhereWrk = sWhereWrk & " AND "
                        sWhereWrk = sWhereWrk & "(" & sFilterWrk & ")"
                    End If
                    If sWhereWrk <> "" Then
                        sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
                    End If
                    sSqlWrk = sSqlWrk & " ORDER BY [ClientName] Asc"
                    drWrk = Conn.GetTempDataReader(sSqlWrk)
                    If drWrk.Read() Then
                        ClientContact.ClientID.ViewValue = drWrk("ClientName")
                    Else
                        ClientContact.ClientID.ViewValue = ClientContact.ClientID.CurrentValue
                    End If
                    Conn.CloseTempDataReader()
                Else
                    ClientContact.ClientID.ViewValue = System.DBNull.Value
                End If
                ClientContact.ClientID.ViewCustomAttributes = ""

                ' ClientContactTypeID
                If ew_NotEmpty(ClientContact.ClientContactTypeID.CurrentValue) Then
                    ' Same lookup pattern for the contact type, showing TypeName.
                    sFilterWrk = "[ClientContactTypeID] = " & ew_AdjustSql(ClientContact.ClientContactTypeID.CurrentValue) & ""
                    sSqlWrk = "SELECT [TypeName] FROM [dbo].[ClientContactType]"
                    sWhereWrk = ""
                    If sFilterWrk <> "" Then
                        If sWhereWrk <> "" Then sWhereWrk = sWhereWrk & " AND "
                        sWhereWrk = sWhereWrk & "(" & sFilterWrk & ")"
                    End If
                    If sWhereWrk <> "" Then
                        sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
                    End If
                    sSqlWrk = sSqlWrk & " ORDER BY [TypeName] Asc"
                    drWrk = Conn.GetTempDataReader(sSqlWrk)
                    If drWrk.Read() Then
                        ClientContact.ClientContactTypeID.ViewValue = drWrk("TypeName")
                    Else
                        ClientContact.ClientContactTypeID.ViewValue = ClientContact.ClientContactTypeID.CurrentValue
                    End If
                    Conn.CloseTempDataReader()
                Else
                    ClientContact.ClientContactTypeID.ViewValue = System.DBNull.Value
                End If
                ClientContact.ClientContactTypeID.ViewCustomAttributes = ""

                ' Contact
                ClientContact.Contact.ViewValue = ClientContact.Contact.CurrentValue
                ClientContact.Contact.ViewCustomAttributes = ""

                ' IsActive
                If Convert.ToString(ClientContact.IsActive.CurrentValue) = "1" Then
                    ' The stored code 1 shows the field's first tag caption and any other value
                    ' shows its second; when a caption is empty, Y or N is shown instead.
                    ClientContact.IsActive.ViewValue = IIf(ClientContact.IsActive.FldTagCaption(1) <> "", ClientContact.IsActive.FldTagCaption(1), "Y")
                Else
                    ClientContact.IsActive.ViewValue = IIf(ClientContact.IsActive.FldTagCaption(2) <> "", ClientContact.IsActive.FldTagCaption(2), "N")
                End If
                ClientContact.IsActive.ViewCustomAttributes = ""

                ' Sort
                ClientContact.Sort.ViewValue = ClientContact.Sort.CurrentValue
                ClientContact.Sort.ViewCustomAttributes = ""

                ' CreateDate
                ClientContact.CreateDate.ViewValue = ClientContact.CreateDate.CurrentValue
                ' CreateDate is formatted with format code 11, the same code LoadFormValues uses
                ' to unformat it.
                ClientContact.CreateDate.ViewValue = ew_FormatDateTime(ClientContact.CreateDate.ViewValue, 11)
                ClientContact.CreateDate.ViewCustomAttributes = ""

                ' CompanyID
                ClientContact.CompanyID.LinkCustomAttributes = ""
                ' View fields get no link, custom link attributes or tooltip.
                ClientContact.CompanyID.HrefValue = ""
                ClientContact.CompanyID.TooltipValue = ""

                ' RegisteredFromApplicationID
                ClientContact.RegisteredFromApplicationID.LinkCustomAttributes = ""
                ClientContact.RegisteredFromApplicationID.HrefValue = ""
                ClientContact.RegisteredFromApplicationID.TooltipValue = ""

                ' ClientID
                ClientContact.ClientID.LinkCustomAttributes = ""
                ClientContact.ClientID.HrefValue = ""
                ClientContact.ClientID.TooltipValue = ""

                ' ClientContactTypeID
                ClientContact.ClientContactTypeID.LinkCustomAttributes = ""
                ClientContact.ClientContactTypeID.HrefValue = ""
                ClientContact.ClientContactTypeID.TooltipValue = ""

                ' Contact
                ClientContact.Contact.LinkCustomAttributes = ""
                ClientContact.Contact.HrefValue = ""
                ClientContact.Contact.TooltipValue = ""

                ' IsActive
                ClientContact.IsActive.LinkCustomAttributes = ""
                ClientContact.IsActive.HrefValue = ""
                ClientContact.IsActive.TooltipValue = ""

                ' Sort
                ClientContact.Sort.LinkCustomAttributes = ""
                ClientContact.Sort.HrefValue = ""
                ClientContact.Sort.TooltipValue = ""

                ' CreateDate
                ClientContact.CreateDate.LinkCustomAttributes = ""
                ClientContact.CreateDate.HrefValue = ""
                ClientContact.CreateDate.TooltipValue = ""

            ElseIf ClientContact.RowType = EW_ROWTYPE_ADD Then ' Add row

                ' RegisteredFromApplicationID
                ClientContact.RegisteredFromApplicationID.EditCustomAttributes = ""
                ' With sFilterWrk empty no WHERE clause is added, so every Application row becomes
                ' an option.
                sFilterWrk = ""
                sSqlWrk = "SELECT [ApplicationID], [ApplicationName] AS [DispFld], '' AS [Disp2Fld], '' AS [Disp3Fld], '' AS [Disp4Fld], '' AS [SelectFilterFld] FROM [dbo].[Application]"
                sWhereWrk = ""
                If sFilterWrk <> "" Then
                    If sWhereWrk <> "" Then sWhereWrk = sWhereWrk & " AND "
                    sWhereWrk = sWhereWrk & "(" & sFilterWrk & ")"
                End If
                If sWhereWrk <> "" Then
                    sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
                End If
                alwrk = Conn.GetRows(sSqlWrk)
                ' A first option is inserted whose value (key 0) is empty and whose text (key 1)
                ' is the PleaseSelect phrase. Leaving it selected posts an empty value, which
                ' ValidateForm reports as a missing required field.
                alwrk.Insert(0, New OrderedDictionary)
                alwrk(0)("0") = ""
                alwrk(0)("1") = Language.Phrase("PleaseSelect")
                ClientContact.RegisteredFromApplicationID.EditValue = alwrk

                ' ClientID
                ClientContact.ClientID.EditCustomAttributes = ""
                sFilterWrk = ""
                sSqlWrk = "SELECT [ClientID], [ClientName] AS [DispFld], '' AS [Disp2Fld], '' AS [Disp3Fld], '' AS [Disp4Fld], '' AS [SelectFilterFld] FROM [dbo].[Client]"
                sWhereWrk = ""
                If sFilterWrk <> "" Then
                    If sWhereWrk <> "" Then sWhereWrk = sWhereWrk & " AND "
                    sWhereWrk = sWhereWrk & "(" & sFilterWrk & ")"
                End If
                If sWhereWrk <> "" Then
                    sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
                End If
                sSqlWrk = sSqlWrk & " ORDER BY [ClientName] Asc"
                ' Clients are listed in name order, with the same PleaseSelect entry first.
                alwrk = Conn.GetRows(sSqlWrk)
                alwrk.Insert(0, New OrderedDictionary)
                alwrk(0)("0") = ""
                alwrk(0)("1") = Language.Phrase("PleaseSelect")
                ClientContact.ClientID.EditValue = alwrk

                ' ClientContactTypeID
                ClientContact.ClientContactTypeID.EditCustomAttributes = ""
                sFilterWrk = ""
                sSqlWrk = "SELECT [ClientContactTypeID], [TypeName] AS [DispFld], '' AS [Disp2Fld], '' AS [Disp3Fld], '' AS [Disp4Fld], '' AS [SelectFilterFld] FROM [dbo].[ClientContactType]"
                sWhereWrk = ""
                If sFilterWrk <> "" Then
                    If sWhereWrk <> "" Then sWhereWrk = sWhereWrk & " AND "
                    sWhereWrk = sWhereWrk & "(" & sFilterWrk & ")"
                End If
                If sWhereWrk <> "" Then
                    sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
                End If
                sSqlWrk = sSqlWrk & " ORDER BY [TypeName] Asc"
                ' Contact types are listed by TypeName, again with the PleaseSelect entry first.
                alwrk = Conn.GetRows(sSqlWrk)
                alwrk.Insert(0, New OrderedDictionary)
                alwrk(0)("0") = ""
                alwrk(0)("1") = Language.Phrase("PleaseSelect")
                ClientContact.ClientContactTypeID.EditValue = alwrk

                ' Contact
                ClientContact.Contact.EditCustomAttributes = ""
                ' A free-text field's current value is HTML-encoded to become its edit value.
                ClientContact.Contact.EditValue = ew_HtmlEncode(ClientContact.Contact.CurrentValue)

                ' IsActive
                ClientContact.IsActive.EditCustomAttributes = ""
                alwrk = New ArrayList
                odwrk = New OrderedDictionary
                ' IsActive offers two options with the stored codes 1 and 0. Their captions are
                ' the field's tag captions, or Yes and No when those are empty, and the codes
                ' match what LoadRowValues produces.
                odwrk.Add("0", "1")
                odwrk.Add("1", IIf(ew_NotEmpty(ClientContact.IsActive.FldTagCaption(1)), ClientContact.IsActive.FldTagCaption(1), "Yes"))
                alwrk.Add(odwrk)
                odwrk = New OrderedDictionary
                odwrk.Add("0", "0")
                odwrk.Add("1", IIf(ew_NotEmpty(ClientContact.IsActive.FldTagCaption(2)), ClientContact.IsActive.FldTagCaption(2), "No"))
                alwrk.Add(odwrk)
                ClientContact.IsActive.EditValue = alwrk

                ' Sort
                ClientContact.Sort.EditCustomAttributes = ""
                ' Sort's current value, 1 on a blank form from LoadDefaultValues, is HTML-encoded
                ' as its edit value.
                ClientContact.Sort.EditValue = ew_HtmlEncode(ClientContact.Sort.CurrentValue)

                ' CompanyID
                ClientContact.CompanyID.HrefValue = ""

                ' RegisteredFromApplicationID
                ClientContact.RegisteredFromApplicationID.HrefValue = ""

                ' ClientID
                ClientContact.ClientID.HrefValue = ""

                ' ClientContactTypeID
                ClientContact.ClientContactTypeID.HrefValue = ""

                ' Contact
                ClientContact.Contact.HrefValue = ""

                ' IsActive
                ClientContact.IsActive.HrefValue = ""

                ' Sort
                ClientContact.Sort.HrefValue = ""

                ' CreateDate
                ClientContact.CreateDate.HrefValue = ""
            End If
            ' Field titles are set up for any add, edit or search row, not just for this page's
            ' add row.
            If ClientContact.RowType = EW_ROWTYPE_ADD OrElse ClientContact.RowType = EW_ROWTYPE_EDIT OrElse ClientContact.RowType = EW_ROWTYPE_SEARCH Then ' Add/Edit/Search row
                ClientContact.SetupFieldTitles()
            End If

            ' Call Row Rendered event
            If ClientContact.RowType <> EW_ROWTYPE_AGGREGATEINIT Then
                ' Row_Rendered runs for every row type except EW_ROWTYPE_AGGREGATEINIT.
                ClientContact.Row_Rendered()
            End If
        End Sub

        ' Validate form
        Function ValidateForm() As Boolean

            ' Initialize form error message
            gsFormError = ""

            ' Four fields are required and Sort must pass ew_CheckInteger. Each failure adds a
            ' line to gsFormError, so several errors are reported together.
            If ew_Empty(ClientContact.RegisteredFromApplicationID.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & ClientContact.RegisteredFromApplicationID.FldCaption)
            End If
            If ew_Empty(ClientContact.ClientID.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & ClientContact.ClientID.FldCaption)
            End If
            If ew_Empty(ClientContact.ClientContactTypeID.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & ClientContact.ClientContactTypeID.FldCaption)
            End If
            If ew_Empty(ClientContact.Contact.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & ClientContact.Contact.FldCaption)
            End If
            If Not ew_CheckInteger(ClientContact.Sort.FormValue) Then
                ew_AddMessage(gsFormError, ClientContact.Sort.FldErrMsg)
            End If

            ' Return validate result
            ValidateForm = ew_Empty(gsFormError)

            ' Call Form Custom Validate event
            Dim sFormCustomError As String = ""
            ' Because of AndAlso, Form_CustomValidate runs only when the built-in checks passed;
            ' otherwise sFormCustomError stays empty and the last line adds nothing. On failure,
            ' Page_Main copies gsFormError into FailureMessage.
            ValidateForm = ValidateForm AndAlso Form_CustomValidate(sFormCustomError)
            ew_AddMessage(gsFormError, sFormCustomError)
        End Function

        ' Add record
        Function AddRow(ByVal RsOld As OrderedDictionary) As Boolean
            Dim bInsertRow As Boolean = False
            Dim RsNew As New OrderedDictionary
            Dim sFilter As String = ""
            Dim rsChk As SqlDataReader = Nothing

            ' Get new row
            Try
                ' CompanyID is not taken from the form but from CurrentParentUserID(). Likewise
                ' CreateDate below comes from ew_CurrentDateTime(), so a posted x_CreateDate does
                ' not reach the insert.
                ClientContact.CompanyID.DbValue = CurrentParentUserID()
                RsNew("CompanyID") = ClientContact.CompanyID.DbValue
                ' SetDbValue puts each field's CurrentValue into RsNew, with DBNull passed as the
                ' default argument. IsActive goes in as the Boolean from ew_ConvertToBool rather
                ' than as the text code.
                ClientContact.RegisteredFromApplicationID.SetDbValue(RsNew, ClientContact.RegisteredFromApplicationID.CurrentValue, System.DBNull.Value, False)
                ClientContact.ClientID.SetDbValue(RsNew, ClientContact.ClientID.CurrentValue, System.DBNull.Value, False)
                ClientContact.ClientContactTypeID.SetDbValue(RsNew, ClientContact.ClientContactTypeID.CurrentValue, System.DBNull.Value, False)
                ClientContact.Contact.SetDbValue(RsNew, ClientContact.Contact.CurrentValue, System.DBNull.Value, False)
                ClientContact.IsActive.SetDbValue(RsNew, ew_ConvertToBool(ClientContact.IsActive.CurrentValue), System.DBNull.Value, False)
                ClientContact.Sort.SetDbValue(RsNew, ClientContact.Sort.CurrentValue, System.DBNull.Value, False)
                ClientContact.CreateDate.DbValue = ew_CurrentDateTime()
                RsNew("CreateDate") = ClientContact.CreateDate.DbValue
            Catch ex As Exception
                ' An error while building the new row returns before Row_Inserting and Insert run,
                ' with the exception text as the failure message.
                FailureMessage = ex.Message
                Return False
            End Try

            ' Call Row Inserting event
            bInsertRow = ClientContact.Row_Inserting(RsOld, RsNew)
            If bInsertRow Then
                Try
                    ClientContact.Insert(RsNew)
                    AddRow = True
                Catch ex As Exception
                    FailureMessage = ex.Message
                    AddRow = False
                End Try
            Else
                ' On a veto, the table's CancelMessage takes priority over the generic
                ' InsertCancelled phrase, and it is cleared after use so it cannot carry into a
                ' later insert.
                If ClientContact.CancelMessage <> "" Then
                    FailureMessage = ClientContact.CancelMessage
                    ClientContact.CancelMessage = ""
                Else
                    FailureMessage = Language.Phrase("InsertCancelled")
                End If
                AddRow = False
            End If
            If AddRow Then
                ' The new key is read with Conn.GetLastInsertId right after Insert and stored both
                ' on the field and in RsNew, so Row_Inserted receives the row together with its
                ' key.
                ClientContact.ClientContactID.DbValue = Conn.GetLastInsertId()
                RsNew("ClientContactID") = ClientContact.ClientContactID.DbValue
            End If

            ' Call Row Inserted event
            If AddRow Then
                ClientContact.Row_Inserted(RsOld, RsNew)
            End If
        End Function

#Region "Page Class Event"
        ' Page Load event
        Sub Page_Load()
        End Sub

        ' Page Unload event
        Sub Page_Unload()
        End Sub

        ' Page Redirecting event
        Sub Page_Redirecting(ByRef url As String)
        End Sub

        ' Message Showing event
        Sub Message_Showing(ByRef msg As String, ByVal [type] As String)
        End Sub

        ' Page Data Rendering event
        Sub Page_DataRendering(ByRef header As String)
        End Sub

        ' Page Data Rendered event
        Sub Page_DataRendered(ByRef footer As String)
        End Sub

        ' Form Custom Validate event
        Function Form_CustomValidate(ByRef CustomError As String) As Boolean

            ' Return error message in CustomError
            Return True
        End Function
#End Region
    End Class
End Class

' Serves a paged, sortable list of upload records and guards it with login and per-table
' permissions. Page_Load creates a cUploadFiles_list and makes it CurrentPage. It then runs
' Page_Init, which covers security, export mode and option setup, turns on response buffering,
' writes the header and calls Page_Main. Page_Main settles rows per page, sort order and the
' filter saved to session. The nested class shares its UploadFiles and Users table objects with
' the parent page and reuses working fields that RenderRow refreshes for each row before
' RenderListOptions builds that row's links. Page_Unload disposes the page object, which closes
' the connection and both table objects.
Partial Public Class UploadFileslist
    Inherits AspNetMaker9_Travel_System_Centralized

    '
    ' Page class
    '
    Public UploadFiles_list As cUploadFiles_list

    ''' <summary>
    ''' Page_Init must run before Page_Main, because the security checks, export mode and option
    ''' lists it sets up are read there.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Create page object
        UploadFiles_list = New cUploadFiles_list(Me)
        CurrentPage = UploadFiles_list

        ' Page init processing
        UploadFiles_list.Page_Init()

        ' Buffer response
        Response.Buffer = True

        ' Output
        ew_Header(False)
        ' Page_Main only decides rows per page, sort order and the saved filter; it writes no
        ' markup itself.
        UploadFiles_list.Page_Main()
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The guard skips disposal when Page_Load never got as far as creating the page object,
        ' for example if the constructor threw.
        If Not UploadFiles_list Is Nothing Then UploadFiles_list.Dispose()
    End Sub

#Region "Page Class"
    '
    ' Page class
    '
    Public Class cUploadFiles_list
        Inherits AspNetMakerPage
        Implements System.IDisposable

        Dim RsWrk As ArrayList
        ''' <summary>
        ''' RenderRow reuses these fields for its lookups.
        ''' </summary>
        Dim drWrk As System.Data.Common.DbDataReader
        ''' <summary>
        ''' Holds the lookup SELECT that RenderRow builds for each related field before it opens a
        ''' temporary reader on it.
        ''' </summary>
        Dim sSqlWrk As String
        ''' <summary>
        ''' Built fresh for each lookup by joining the optional table filter and the key filter with
        ''' AND.
        ''' </summary>
        Dim sWhereWrk As String
        Dim sFilterWrk As String
        Dim arwrk() As String
        Dim alwrk As ArrayList
        Dim odwrk As System.Collections.Specialized.OrderedDictionary
        Dim armultiwrk() As String
        ''' <summary>
        ''' Extra condition used only by the company lookup in RenderRow, where it is placed before
        ''' the key filter.
        ''' </summary>
        Dim sLookupTblFilter As String

        Public AddUrl As String = ""
        Public EditUrl As String = ""
        Public CopyUrl As String = ""
        Public DeleteUrl As String = ""
        Public ViewUrl As String = ""
        Public ListUrl As String = ""
        Public ExportPrintUrl As String = ""
        Public ExportHtmlUrl As String = ""
        Public ExportExcelUrl As String = ""
        Public ExportWordUrl As String = ""
        Public ExportXmlUrl As String = ""
        Public ExportCsvUrl As String = ""
        Public ExportPdfUrl As String = ""
        Public InlineAddUrl As String = ""
        Public InlineCopyUrl As String = ""
        Public InlineEditUrl As String = ""
        Public GridAddUrl As String = ""
        Public GridEditUrl As String = ""
        Public MultiDeleteUrl As String = ""
        Public MultiUpdateUrl As String = ""
        ''' <summary>
        ''' Rows per page: -1 means show all rows, and 0 makes SetUpStartRec return without touching
        ''' the start position; Page_Main falls back to 20.
        ''' </summary>
        Public DisplayRecs As Integer
        ''' <summary>
        ''' One-based number of the first row on the current page, which SetUpStartRec keeps on a
        ''' page boundary and mirrors into UploadFiles.StartRecordNumber.
        ''' </summary>
        Public StartRec As Integer
        Public StopRec As Integer
        ''' <summary>
        ''' Filled by LoadRecordset; -1 means the count query failed and no rows could be counted.
        ''' </summary>
        Public TotalRecs As Integer
        Public RecRange As Integer
        Public SearchWhere As String
        Public RecCnt As Integer
        Public EditRowCnt As Integer
        Public RowCnt As Integer
        Public RowIndex As Object
        Public KeyCount As Integer = 0
        Public RowAction As String = ""
        Public RowOldKey As String = ""
        Public RecPerRow As Integer
        Public ColCnt As Integer
        Public DbMasterFilter As String
        Public DbDetailFilter As String
        Public MasterRecordExists As Boolean
        Public ListOptions As cListOptions
        Public ExportOptions As cListOptions
        Public MultiSelectKey As String
        Public RestoreSearch As Boolean
        Public Priv As Integer
        Public Recordset As System.Data.SqlClient.SqlDataReader
        ''' <summary>
        ''' Set by LoadOldRecord to the reader holding the row whose key is in session, or to
        ''' Nothing when no key is present.
        ''' </summary>
        Public OldRecordset As System.Data.SqlClient.SqlDataReader
        Public Pager As Object

        ''' <summary>
        ''' The getter returns the raw session value, while the setter appends to it through
        ''' ew_AddMessage instead of replacing it.
        ''' </summary>
        Public Property Message() As String
            Get
                Return ew_Session("Travel_System_Centralized_Message")
            End Get
            Set(ByVal v As String)
                ' Convert.ToString turns a missing session entry into an empty string, so the
                ' first message starts from nothing rather than from Nothing.
                Dim sMsg As String = Convert.ToString(ew_Session("Travel_System_Centralized_Message"))
                ' The combined text ends up in sMsg, which the next line stores back, so setting
                ' the property twice in one request accumulates both messages.
                ew_AddMessage(sMsg, v)
                ew_Session("Travel_System_Centralized_Message") = sMsg
            End Set
        End Property

        ''' <summary>
        ''' Same append-on-set behaviour as Message, but kept under a separate session key for
        ''' failure text.
        ''' </summary>
        Public Property FailureMessage() As String
            Get
                Return ew_Session("Travel_System_Centralized_Failure_Message")
            End Get
            Set(ByVal v As String)
                Dim sMsg As String = Convert.ToString(ew_Session("Travel_System_Centralized_Failure_Message"))
                ew_AddMessage(sMsg, v)
                ew_Session("Travel_System_Centralized_Failure_Message") = sMsg
            End Set
        End Property

        ''' <summary>
        ''' Same append-on-set behaviour as Message, but kept under a separate session key for
        ''' success text.
        ''' </summary>
        Public Property SuccessMessage() As String
            Get
                Return ew_Session("Travel_System_Centralized_Success_Message")
            End Get
            Set(ByVal v As String)
                Dim sMsg As String = Convert.ToString(ew_Session("Travel_System_Centralized_Success_Message"))
                ew_AddMessage(sMsg, v)
                ew_Session("Travel_System_Centralized_Success_Message") = sMsg
            End Set
        End Property

        ''' <summary>
        ''' Writes up to three messages in a fixed order: plain, then success, then failure. Each
        ''' passes through the Message_Showing hook first, and each is cleared from session once
        ''' shown so it appears on exactly one page.
        ''' </summary>
        Sub ShowMessage()
            Dim sMessage, sSuccessMessage, sErrorMessage As String
            sMessage = Me.Message
            ' Plain messages reach the hook with an empty type string, so a hook that tests only
            ' for "success" or "failure" leaves them alone.
            Me.Message_Showing(sMessage, "")
            If (ew_NotEmpty(sMessage)) Then ' Message in Session, display
                ew_Write("<p class=""ewMessage"">" & sMessage & "</p>")
                ' The session entry is cleared directly instead of through the Message setter,
                ' because the setter appends and could not empty it.
                ew_Session("Travel_System_Centralized_Message") = "" ' Clear message in Session
            End If
            sSuccessMessage = Me.SuccessMessage
            Me.Message_Showing(sSuccessMessage, "success")
            If (ew_NotEmpty(sSuccessMessage)) Then ' Message in Session, display
                ew_Write("<p class=""ewSuccessMessage"">" & sSuccessMessage & "</p>")
                ew_Session("Travel_System_Centralized_Success_Message") = "" ' Clear message in Session
            End If
            sErrorMessage = Me.FailureMessage
            Me.Message_Showing(sErrorMessage, "failure")
            If (ew_NotEmpty(sErrorMessage)) Then ' Message in Session, display
                ew_Write("<p class=""ewErrorMessage"">" & sErrorMessage & "</p>")
                ew_Session("Travel_System_Centralized_Failure_Message") = "" ' Clear message in Session
            End If
        End Sub

        '
        ' Page URL
        '
        Public ReadOnly Property PageUrl() As String
            Get
                ' The result always ends in "?" or "&", so callers append "name=value" without a
                ' separator; with tokens off and a current page of UploadFileslist.aspx,
                ' ExportPrintUrl becomes UploadFileslist.aspx?export=print.
                Dim sUrl As String = ew_CurrentPage() & "?"
                If (UploadFiles.UseTokenInUrl) Then sUrl = sUrl & "t=" & UploadFiles.TableVar & "&" ' Add page token
                Return sUrl
            End Get
        End Property

        ' Show Page Header
        Public PageHeader As String = ""

        ''' <summary>
        ''' Page_DataRendering receives the header by reference and may replace or blank it; an
        ''' empty result writes nothing.
        ''' </summary>
        Sub ShowPageHeader()

            Dim sHeader As String
            sHeader = Me.PageHeader
            Me.Page_DataRendering(sHeader)
            If (ew_NotEmpty(sHeader)) Then ' Header exists, display
                ew_Write("<p class=""aspnetmaker"">" & sHeader & "</p>")
            End If
        End Sub

        ' Show Page Footer
        Public PageFooter As String = ""

        ''' <summary>
        ''' Page_DataRendered receives the footer by reference and may replace or blank it; an empty
        ''' result writes nothing.
        ''' </summary>
        Sub ShowPageFooter()

            Dim sFooter As String
            sFooter = Me.PageFooter
            Me.Page_DataRendered(sFooter)
            If (ew_NotEmpty(sFooter)) Then ' Footer exists, display
                ew_Write("<p class=""aspnetmaker"">" & sFooter & "</p>")
            End If
        End Sub

        '
        ' Validate page request
        '
        Public Function IsPageRequest() As Boolean
            ' With URL tokens on, the request counts as this page's only when its "t" value equals
            ' TableVar. A query-string "t" overrides a posted one, and if neither is present the
            ' result is False. With tokens off every request qualifies.
            If (UploadFiles.UseTokenInUrl) Then
                Dim bResult As Boolean = False
                If (ObjForm IsNot Nothing) Then
                    bResult = (UploadFiles.TableVar = ObjForm.GetValue("t"))
                End If
                If (ew_Get("t") <> "") Then
                    bResult = (UploadFiles.TableVar = ew_Get("t"))
                End If
                Return bResult
            Else
                Return True
            End If
        End Function

        ' AspNet page object
        Public ReadOnly Property AspNetPage() As UploadFileslist
            Get
                ' m_ParentPage is the page passed to the constructor, so this cast matches only
                ' when the object was built by UploadFileslist.
                Return CType(m_ParentPage, UploadFileslist)
            End Get
        End Property

        ' UploadFiles
        Public Property UploadFiles() As AspNetMaker9_Travel_System_Centralized.cUploadFiles
            Get
                ' The table object lives on the parent page, so every page object built from that
                ' parent sees the same instance; the constructor creates it only when the parent
                ' has none yet.
                Return ParentPage.UploadFiles
            End Get
            Set(ByVal v As AspNetMaker9_Travel_System_Centralized.cUploadFiles)
                ParentPage.UploadFiles = v
            End Set
        End Property

        ' Users
        Public Property Users() As AspNetMaker9_Travel_System_Centralized.cUsers
            Get
                ' Shared with the parent page in the same way as UploadFiles, and supplies the
                ' Users table object that Page_Terminate disposes.
                Return ParentPage.Users
            End Get
            Set(ByVal v As AspNetMaker9_Travel_System_Centralized.cUsers)
                ParentPage.Users = v
            End Set
        End Property

        '
        ' Page_Load event
        '
        Sub Page_Load()

            'Response.Write("Page Load")
        End Sub

        '
        ' Page_Unload event
        '
        Sub Page_Unload()

            'Response.Write("Page Unload")
        End Sub

        '
        ' Page_Redirecting event
        '
        Sub Page_Redirecting(ByRef url As String)

            'url = newurl
        End Sub

        '
        ' Message Showing event
        '
        ' Parameters:
        '   msg - type = String, message text to show
        '   type - type = String, either "success" or "failure"
        Sub Message_Showing(ByRef msg As String, ByVal Type As String)

        End Sub

        '
        ' Page_DataRendering event
        '
        Sub Page_DataRendering(ByRef Header As String)
            ' Example: 
            ' Header = "your header"

        End Sub

        '
        ' Page_DataRendered event
        '
        Sub Page_DataRendered(ByRef Footer As String)
            ' Example: 
            ' Footer = "your footer"

        End Sub

        '
        ' Form_CustomValidate event
        '
        Public Function Form_CustomValidate(ByRef CustomError As String) As Boolean

            'Return error message in CustomError
            Return True
        End Function

        '
        ' ListOptions Load event
        '
        Sub ListOptions_Load()

            ' Example: 
            ' ListOptions.Add("new")
        End Sub

        '
        ' ListOptions Rendered event
        '
        Sub ListOptions_Rendered()

            ' Example: 
            ' ListOptions.Items("new").Body = "xxx"
        End Sub

#Region "Page class constructor & destructor"
        ''' <summary>
        ''' The parent page is stored first so that the table properties used later in the
        ''' constructor have a parent to read from and write to.
        ''' </summary>
        Sub New(ByRef APage As AspNetMaker9_Travel_System_Centralized)
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "list"
            m_PageObjName = "UploadFiles_list"
            m_PageObjTypeName = "cUploadFiles_list"

            ' Initialize language
            If Me.Language Is Nothing Then Me.Language = New cLanguage(Me)

            ' Initialize table object
            If Me.UploadFiles Is Nothing Then Me.UploadFiles = New AspNetMaker9_Travel_System_Centralized.cUploadFiles(Me)

            ' Initialize table object
            If Me.Users Is Nothing Then Me.Users = New AspNetMaker9_Travel_System_Centralized.cUsers(Me)

            ' Table name
            m_TableName = "UploadFiles"

            ' Table object
            m_Table = UploadFiles
            ' CurrentTable is set alongside m_Table so that code outside this class can reach the
            ' table this page lists.
            CurrentTable = UploadFiles ' Save ref to current table object

            ' Export url
            ExportPrintUrl = PageUrl & "export=print"
            ' Each export link reuses PageUrl, which already ends in a separator, and differs only
            ' in the export value that Page_Init later reads back from the query string.
            ExportExcelUrl = PageUrl & "export=excel"
            ExportWordUrl = PageUrl & "export=word"
            ExportHtmlUrl = PageUrl & "export=html"
            ExportXmlUrl = PageUrl & "export=xml"
            ExportCsvUrl = PageUrl & "export=csv"
            ExportPdfUrl = PageUrl & "export=pdf"

            ' Table level urls
            AddUrl = "UploadFilesadd.aspx"
            ' Inline and grid actions return to this same list page with an "a" parameter, while
            ' add, delete and update go to their own pages.
            InlineAddUrl = PageUrl & "a=add"
            GridAddUrl = PageUrl & "a=gridadd"
            GridEditUrl = PageUrl & "a=gridedit"
            MultiDeleteUrl = "UploadFilesdelete.aspx"
            MultiUpdateUrl = "UploadFilesupdate.aspx"

            ' Connect to Db
            If Me.Conn Is Nothing Then Me.Conn = New cConnection()

            ' List options
            ListOptions = New cListOptions()

            ' Export options
            ExportOptions = New cListOptions()
            ' Export links are wrapped in span tags and separated by two non-breaking spaces,
            ' unlike the row options, which keep the cListOptions defaults.
            ExportOptions.Tag = "span"
            ExportOptions.Separator = "&nbsp;&nbsp;"
        End Sub

        '
        ' Page_Init
        '
        Sub Page_Init()

            ' User profile / security
            Security = New cAdvancedSecurity(Me)
            ' An automatic login is tried first, so a returning user is not sent to the login page
            ' needlessly.
            If Not Security.IsLoggedIn() Then Security.AutoLogin()
            ' Response.Redirect with a single argument ends the response, so the steps after this
            ' check run only for a logged-in user.
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' The loading and loaded hooks bracket the load of this table's user level, so
            ' permission changes made in them take effect before CanList is tested.
            Security.TablePermission_Loading()
            Security.LoadCurrentUserLevel(TableName)
            Security.TablePermission_Loaded()
            ' Login is checked again after the user level loads, in case the hooks or the load
            ' changed the login state.
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' A user without list permission is also sent to the login page, and the saved last
            ' URL brings them back here after they sign in.
            If Not Security.CanList Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            Security.UserID_Loading()
            ' The user ID is loaded only for a logged-in user, while both hooks around it always
            ' run.
            If Security.IsLoggedIn() Then Security.LoadUserID()
            Security.UserID_Loaded()

            ' Get export parameters
            If ew_Get("export") <> "" Then
                ' An export value in the query string takes precedence over a posted exporttype;
                ' the return URL is recorded only when no export is requested.
                UploadFiles.Export = ew_Get("export")
            ElseIf ew_Post("exporttype") <> "" Then
                UploadFiles.Export = ew_Post("exporttype")
            Else
                UploadFiles.ExportReturnUrl = ew_CurrentUrl()
            End If
            gsExport = UploadFiles.Export ' Get export parameter, used in header
            gsExportFile = UploadFiles.TableVar ' Get export file, used in header
            Dim sCharset As String = IIf(ew_NotEmpty("utf-8"), ";charset=utf-8", "") ' Charset used in header

            ' Get grid add count
            Dim nGridAddCnt As Integer = ew_ConvertToInt(ew_Get("gridaddcnt"))
            ' Only a positive count overrides the table's grid-add row count, so zero or a
            ' negative value leaves it unchanged.
            If nGridAddCnt > 0 Then UploadFiles.GridAddRowCount = nGridAddCnt

            ' Set up list options
            SetupListOptions()

            ' Set up export options
            SetupExportOptions()

            ' Global page loading event
            ParentPage.Page_Loading()

            ' Page load event
            Page_Load()
        End Sub

        Public Sub Dispose() Implements System.IDisposable.Dispose
            ' Disposal runs the normal termination with an empty URL, which closes the connection
            ' and table objects without redirecting.
            Page_Terminate("")
        End Sub

        '
        ' Page_Terminate
        '
        Sub Page_Terminate(ByVal url As String)

            ' Page unload event
            Page_Unload()

            ' Global page unloaded event
            ParentPage.Page_Unloaded()

            Dim sRedirectUrl As String = url
            ' Page_Redirecting receives the target by reference, so it can change it or blank it;
            ' a blank target cancels the redirect.
            Page_Redirecting(sRedirectUrl)

            ' Close connection and table objects
            Conn.Dispose()
            ' Both table objects are disposed with the connection, so no row rendering may follow
            ' termination.
            UploadFiles.Dispose()
            Users.Dispose()

            ' Go to URL if specified
            If ew_NotEmpty(sRedirectUrl) Then
                ' Buffered output is discarded so that the redirect response carries none of the
                ' page's markup.
                System.Web.HttpContext.Current.Response.Clear()
                System.Web.HttpContext.Current.Response.Redirect(sRedirectUrl)
            End If
        End Sub
#End Region

#Region "Page main"
        '
        ' Page main
        '
        Sub Page_Main()

            ' Set up records per page
            DisplayRecs = 20
            ' RecRange is set here but is not read by any of the methods in this class.
            RecRange = 10

            RecCnt = 0
            Dim sFilter As String
            Dim sSrchAdvanced As String = ""
            Dim sSrchBasic As String = ""
            sFilter = ""

            ' Master/Detail
            DbMasterFilter = ""
            DbDetailFilter = ""

            ' For a request that belongs to another table's token, the paging, reset and sort
            ' parameters are ignored, but values already saved in session still apply below.
            If (IsPageRequest()) Then

                ' Set up number of records displayed per page
                SetUpDisplayRecs()

                ' Handle reset command
                ResetCmd()

                ' Hide all options
                If (ew_NotEmpty(UploadFiles.Export) OrElse UploadFiles.CurrentAction = "gridadd" OrElse UploadFiles.CurrentAction = "gridedit") Then
                    ' Row options and export links are hidden during export and grid add or edit,
                    ' so those outputs contain data only.
                    ListOptions.HideAllOptions()
                    ExportOptions.HideAllOptions()
                End If

                ' Set up sorting order
                SetUpSortOrder()
            End If

            ' Set up records per page
            If (UploadFiles.RecordsPerPage = -1 OrElse UploadFiles.RecordsPerPage > 0) Then
                ' Session values of -1 (all rows) or any positive count are restored; 0 or any
                ' other negative number falls back to 20.
                DisplayRecs = UploadFiles.RecordsPerPage ' Restore from Session
            Else
                DisplayRecs = 20 ' Load default
            End If

            ' Load Sorting Order
            LoadSortOrder()

            ' Build filter
            sFilter = ""
            ' "(0=1)" matches no rows, so even if the permission redirect in Page_Init were
            ' bypassed, the list would come back empty.
            If (Not Me.Security.CanList) Then sFilter = "(0=1)" ' Filter all records

            ew_AddFilter(sFilter, DbDetailFilter)

            '
            '  Search criteria
            '

            ew_AddFilter(sFilter, SearchWhere)

            ' Save search criteria
            UploadFiles.SessionWhere = sFilter
            ' The combined filter is kept in SessionWhere, while CurrentFilter is emptied so that
            ' it carries no leftover key or search condition.
            UploadFiles.CurrentFilter = ""

        End Sub

        '
        ' Set up number of records displayed per page
        '
        Sub SetUpDisplayRecs()
            ' RecPerPage=50 gives 50, "all" gives -1, and "abc" gives 20. Any change sends the
            ' list back to the first row, because the old page boundaries no longer apply.
            Dim sWrk As String = ew_Get("RecPerPage")
            If (sWrk <> "") Then
                If (IsNumeric(sWrk)) Then
                    DisplayRecs = ew_ConvertToInt(sWrk)
                Else
                    If (ew_SameText(sWrk, "all")) Then ' Display all records
                        DisplayRecs = -1
                    Else
                        DisplayRecs = 20 ' Non-numeric, load default
                    End If
                End If
                UploadFiles.RecordsPerPage = DisplayRecs ' Save to Session

                ' Reset start position (reset command)
                StartRec = 1
                UploadFiles.StartRecordNumber = StartRec
            End If
        End Sub

        '
        ' Set up sorting order
        '
        Sub SetUpSortOrder()
            ' The requested order and its direction are stored on the table, then each of the two
            ' sortable fields is passed to UpdateSort. Paging restarts at the first row so that
            ' the new order begins at its top.
            If (ew_Get("order") <> "") Then
                UploadFiles.CurrentOrder = ew_Get("order")
                UploadFiles.CurrentOrderType = ew_Get("ordertype")

                ' Field 1
                UploadFiles.UpdateSort(UploadFiles.zUpload)

                ' Field 2
                UploadFiles.UpdateSort(UploadFiles.Title)

                ' Reset start position
                UploadFiles.StartRecordNumber = 1
            End If
        End Sub

        '
        ' Load Sorting Order
        '
        Sub LoadSortOrder()
            ' A sort saved in session wins; the table's default ORDER BY is used and saved only
            ' when the session has none.
            Dim sOrderBy As String = UploadFiles.SessionOrderBy
            If (sOrderBy = "") Then
                If (UploadFiles.SqlOrderBy <> "") Then
                    sOrderBy = UploadFiles.SqlOrderBy
                    UploadFiles.SessionOrderBy = sOrderBy
                End If
            End If
        End Sub

        '
        ' Reset command
        ' - cmd=resetsort (Reset sort parameters)
        '
        Sub ResetCmd()

            ' Check if reset command
            If (ew_Get("cmd") <> "") Then
                ' Any non-empty cmd resets paging to the first row, even when it is not
                ' "resetsort".
                Dim sCmd As String = ew_Get("cmd")

                ' Reset sort
                If (ew_SameText(sCmd, "resetsort")) Then
                    ' Clearing the session order and both field sort states makes LoadSortOrder
                    ' fall back to the table's default order on this request.
                    UploadFiles.SessionOrderBy = ""
                    UploadFiles.zUpload.Sort = ""
                    UploadFiles.Title.Sort = ""
                End If

                ' Reset start position
                StartRec = 1
                UploadFiles.StartRecordNumber = StartRec
            End If
        End Sub

        '
        ' Set up list options
        '
        Sub SetupListOptions()

            ' "view"
            Dim oListOpt As AspNetMaker9_Travel_System_Centralized.cListOption
            ' The view, edit and delete options all sit on the right, with nowrap keeping each
            ' link on one line; each is visible only when the user holds the matching permission.
            oListOpt = ListOptions.Add("view")
            oListOpt.CssStyle = "white-space: nowrap;"
            oListOpt.Visible = Me.Security.CanView
            oListOpt.OnLeft = False

            ' "edit"
            oListOpt = ListOptions.Add("edit")
            oListOpt.CssStyle = "white-space: nowrap;"
            oListOpt.Visible = Me.Security.CanEdit
            oListOpt.OnLeft = False

            ' "delete"
            oListOpt = ListOptions.Add("delete")
            oListOpt.CssStyle = "white-space: nowrap;"
            oListOpt.Visible = Me.Security.CanDelete
            oListOpt.OnLeft = False
            ' The hook runs after the three standard options exist, so it can add to them or
            ' change them.
            ListOptions_Load()
        End Sub

        '
        ' Render list options
        '
        Sub RenderListOptions()
            ' Called for each row. LoadDefault resets the options, and the bodies below use the
            ' ViewUrl, EditUrl and DeleteUrl fields, so RenderRow must run for the same row first.
            ListOptions.LoadDefault()

            ' "view"
            Dim oListOpt As cListOption
            ' A body is filled only when the permission still holds and the option was not hidden,
            ' for example by HideAllOptions during export.
            If (Me.Security.CanView AndAlso ListOptions.GetItem("view").Visible) Then
                oListOpt = ListOptions.GetItem("view")
                oListOpt.Body = "<a class=""ewRowLink"" href=""" & ViewUrl & """>" & Me.Language.Phrase("ViewLink") & "</a>"
            End If

            ' "edit"
            If (Me.Security.CanEdit AndAlso ListOptions.GetItem("edit").Visible) Then
                oListOpt = ListOptions.GetItem("edit")
                oListOpt.Body = "<a class=""ewRowLink"" href=""" & EditUrl & """>" & Me.Language.Phrase("EditLink") & "</a>"
            End If

            ' "delete"
            If (Me.Security.CanDelete AndAlso ListOptions.GetItem("delete").Visible) Then
                oListOpt = ListOptions.GetItem("delete")
                oListOpt.Body = "<a class=""ewRowLink"" href=""" & DeleteUrl & """>" & Me.Language.Phrase("DeleteLink") & "</a>"
            End If

            ' Render list options (ext)
            RenderListOptionsExt()
            ListOptions_Rendered()
        End Sub

        '
        ' Render list options (ext)
        '
        Sub RenderListOptionsExt()
        End Sub

        '
        ' Set up starting record parameters
        '
        Sub SetUpStartRec()
            ' With zero rows per page there is no page size to divide by, so the start position is
            ' left as is.
            If (DisplayRecs = 0) Then Exit Sub

            ' Check for a START parameter
            If (IsPageRequest()) Then
                ' A "start" parameter takes priority over "pageno", and non-numeric values of
                ' either are ignored.
                If (ew_Get("start") <> "" AndAlso IsNumeric(ew_Get("start"))) Then
                    StartRec = ew_ConvertToInt(ew_Get("start"))
                    UploadFiles.StartRecordNumber = StartRec
                ElseIf (ew_Get("pageno") <> "" AndAlso IsNumeric(ew_Get("pageno"))) Then
                    Dim iPageNo As Integer = ew_ConvertToInt(ew_Get("pageno"))
                    ' Page numbers map to first rows: pageno=3 with 20 rows per page gives
                    ' (3-1)*20+1 = 41.
                    StartRec = (iPageNo - 1) * DisplayRecs + 1
                    If (StartRec <= 0) Then
                        StartRec = 1
                    ElseIf (StartRec >= ((TotalRecs - 1) \ DisplayRecs) * DisplayRecs + 1) Then
                        StartRec = ((TotalRecs - 1) \ DisplayRecs) * DisplayRecs + 1
                    End If
                    UploadFiles.StartRecordNumber = StartRec
                End If
            End If

            ' The value is reread from the table, so a request without paging parameters resumes
            ' at the position saved by an earlier request.
            StartRec = UploadFiles.StartRecordNumber

            ' Check if correct start record counter
            If (StartRec <= 0) Then ' Avoid invalid start record counter
                StartRec = 1 ' Reset start record counter
                UploadFiles.StartRecordNumber = StartRec
            ElseIf (StartRec > TotalRecs) Then ' Avoid starting record > total records
                ' This uses TotalRecs, so LoadRecordset must run before this method; StartRec=60
                ' with 45 rows and 20 per page becomes 41.
                StartRec = ((TotalRecs - 1) \ DisplayRecs) * DisplayRecs + 1 ' Point to last page first record
                UploadFiles.StartRecordNumber = StartRec
            ElseIf ((StartRec - 1) Mod DisplayRecs <> 0) Then
                ' A start that is not on a page boundary is moved back to one: StartRec=27 with 20
                ' per page becomes (26\20)*20+1 = 21.
                StartRec = ((StartRec - 1) \ DisplayRecs) * DisplayRecs + 1 ' Point to page boundary
                UploadFiles.StartRecordNumber = StartRec
            End If
        End Sub

        '
        ' Load recordset
        '
        Public Function LoadRecordset() As System.Data.SqlClient.SqlDataReader

            ' Call the Recordset Selecting event
            Dim sFilter As String = UploadFiles.CurrentFilter
            ' The selecting hook may rewrite the filter by reference, and its result is stored
            ' back before ListSQL is read.
            UploadFiles.Recordset_Selecting(sFilter)
            UploadFiles.CurrentFilter = sFilter

            ' Load list page SQL
            Dim sSql As String = UploadFiles.ListSQL

            ' Set up Get record count SQL
            TotalRecs = -1
            ' Any failure of the count query leaves TotalRecs at -1 instead of throwing.
            Try
                Dim sCntSql As String = UploadFiles.SelectCountSQL
                TotalRecs = Me.Conn.ExecuteScalar(sCntSql)
            Catch ex As Exception
                TotalRecs = -1
            End Try

            ' Load recordset
            Dim rs As System.Data.SqlClient.SqlDataReader = Me.Conn.GetDataReader(sSql)

            ' Get total records by looping recordset
            If (TotalRecs < 0 AndAlso rs IsNot Nothing AndAlso rs.HasRows) Then
                ' With no count available, the rows are counted by reading to the end, and then
                ' the reader is reopened, because a data reader can only move forward. When the
                ' query returns no rows, TotalRecs stays -1.
                TotalRecs = 0
                Do While rs.Read()
                    TotalRecs = TotalRecs + 1
                Loop
                rs.Close()
                rs = Me.Conn.GetDataReader(sSql)
            End If

            ' Call Recordset Selected event
            UploadFiles.Recordset_Selected(rs)
            Return rs
        End Function

        '
        ' Load row based on key values
        '
        Function LoadRow() As Boolean
            ' The row is chosen by the table's key filter, which the Row_Selecting hook may
            ' rewrite before the SQL is built.
            Dim sFilter As String = UploadFiles.KeyFilter

            ' Call Row Selecting event
            UploadFiles.Row_Selecting(sFilter)
            UploadFiles.CurrentFilter = sFilter
            Dim sSql As String = UploadFiles.SQL
            Dim dr As SqlClient.SqlDataReader = Nothing

            ' The result is False when no row matches or when any exception occurs; in every case
            ' the Finally block closes the temporary reader.
            Try
                dr = Me.Conn.GetTempDataReader(sSql)
                If Not dr.Read() Then
                    Return False
                End If
                LoadRowValues(dr)
                Return True
            Catch
                Return False
            Finally
                Me.Conn.CloseTempDataReader()
            End Try
        End Function

        '
        ' Load row values from recordset
        '
        Sub LoadRowValues(ByRef dr As SqlClient.SqlDataReader)
            ' A Nothing reader is ignored, so callers need not check for one before calling.
            If dr Is Nothing Then Exit Sub

            ' Call Row Selected event
            Dim Row As System.Collections.Specialized.OrderedDictionary = Conn.GetRow(dr)
            ' Row_Selected receives the row dictionary before the field values are assigned from
            ' it.
            UploadFiles.Row_Selected(Row)
            UploadFiles.UploadID.DbValue = Row("UploadID")
            UploadFiles.CompanyID.DbValue = Row("CompanyID")
            ' The stored file name goes into the upload helper's DbValue rather than the field's
            ' own DbValue, and RenderRow reads it from there.
            UploadFiles.zUpload.Upload.DbValue = Row("Upload")
            UploadFiles.Title.DbValue = Row("Title")
            UploadFiles.UserID_Add.DbValue = Row("UserID_Add")
            UploadFiles.Date_Add.DbValue = Row("Date_Add")
            UploadFiles.UserID_Edit.DbValue = Row("UserID_Edit")
            UploadFiles.Date_Edit.DbValue = Row("Date_Edit")
        End Sub

        '
        ' Load old record
        '
        Function LoadOldRecord() As Boolean

            ' Load key values from Session
            Dim bValidKey As Boolean = True
            ' The key comes from GetKey("UploadID"); when it is empty, the method returns False
            ' and sets OldRecordset to Nothing.
            If (ew_NotEmpty(UploadFiles.GetKey("UploadID"))) Then
                UploadFiles.UploadID.CurrentValue = UploadFiles.GetKey("UploadID") ' UploadID
            Else
                bValidKey = False
            End If

            ' Load old recordset
            If (bValidKey) Then
                UploadFiles.CurrentFilter = UploadFiles.KeyFilter
                Dim sSql As String = UploadFiles.SQL
                ' The reader is kept in OldRecordset so the loaded row stays available to later
                ' code on this page.
                OldRecordset = Me.Conn.GetTempDataReader(sSql)
                If OldRecordset IsNot Nothing AndAlso OldRecordset.Read() Then
                    LoadRowValues(OldRecordset) ' Load row values
                    Return True
                End If
            Else
                OldRecordset = Nothing
            End If
            Return False
        End Function

        '
        ' Render row values based on field settings
        '
        Sub RenderRow()

            ' Initialize URLs
            ViewUrl = UploadFiles.ViewUrl
            ' The URLs are copied from the table for each row, so the links built by
            ' RenderListOptions point at the row that was just loaded.
            EditUrl = UploadFiles.EditUrl
            InlineEditUrl = UploadFiles.InlineEditUrl
            CopyUrl = UploadFiles.CopyUrl
            InlineCopyUrl = UploadFiles.InlineCopyUrl
            DeleteUrl = UploadFiles.DeleteUrl

            ' Call Row_Rendering event
            UploadFiles.Row_Rendering()

            ' Common render codes
            ' UploadID
            UploadFiles.UploadID.CellCssStyle = "white-space: nowrap;"

            ' -----------
            '  View  Row
            ' -----------

            If (UploadFiles.RowType = EW_ROWTYPE_VIEW) Then ' View row

                ' UploadID
                UploadFiles.UploadID.ViewValue = UploadFiles.UploadID.CurrentValue
                UploadFiles.UploadID.ViewCustomAttributes = ""

                ' CompanyID
                If (ew_NotEmpty(UploadFiles.CompanyID.CurrentValue)) Then
                    ' The company name is looked up by ID, limited to CompanyID >= 0; for ID 7 the
                    ' query becomes SELECT [Name_Unused] FROM [dbo].[Company] WHERE ([CompanyID]
                    ' >= 0) AND ([CompanyID] = 7) ORDER BY [Name_Unused] Asc.
                    sFilterWrk = "[CompanyID] = " & ew_AdjustSql(UploadFiles.CompanyID.CurrentValue) & ""
                    sSqlWrk = "SELECT [Name_Unused] FROM [dbo].[Company]"
                    sWhereWrk = ""
                    sLookupTblFilter = "[CompanyID] >= 0"
                    If (ew_NotEmpty(sLookupTblFilter)) Then
                        If (sWhereWrk <> "") Then sWhereWrk = sWhereWrk & " AND "
                        sWhereWrk = sWhereWrk & "(" & sLookupTblFilter & ")"
                    End If
                    If (sFilterWrk <> "") Then
                        If (sWhereWrk <> "") Then sWhereWrk = sWhereWrk & " AND "
                        sWhereWrk = sWhereWrk & "(" & sFilterWrk & ")"
                    End If
                    If (sWhereWrk <> "") Then
                        sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
                    End If
                    sSqlWrk = sSqlWrk & " ORDER BY [Name_Unused] Asc"
                    ' The temporary reader is shared by all lookups, so each one is closed before
                    ' the next lookup opens it again.
                    drWrk = Conn.GetTempDataReader(sSqlWrk)
                    If (drWrk.Read()) Then
                        UploadFiles.CompanyID.ViewValue = drWrk("Name_Unused")
                    Else
                        ' When no company matches, the raw ID is shown instead of a name.
                        UploadFiles.CompanyID.ViewValue = UploadFiles.CompanyID.CurrentValue
                    End If
                    Conn.CloseTempDataReader()
                Else
                    ' An empty company ID is shown as DBNull, and no lookup query is run.
                    UploadFiles.CompanyID.ViewValue = System.DBNull.Value
                End If
                UploadFiles.CompanyID.ViewCustomAttributes = ""

                ' Upload
                If (Not IsDBNull(UploadFiles.zUpload.Upload.DbValue)) Then
                    ' The view value is the stored file name, and the link below is built from it.
                    UploadFiles.zUpload.ViewValue = UploadFiles.zUpload.Upload.DbValue
                Else
                    UploadFiles.zUpload.ViewValue = ""
                End If
                UploadFiles.zUpload.ViewCustomAttributes = ""

                ' Title
                UploadFiles.Title.ViewValue = UploadFiles.Title.CurrentValue
                UploadFiles.Title.ViewCustomAttributes = ""

                ' UserID_Add
                If (ew_NotEmpty(UploadFiles.UserID_Add.CurrentValue)) Then
                    ' The user's full name is looked up by ID with no extra filter; for ID 3 the
                    ' query becomes SELECT [FullName] FROM [dbo].[Users] WHERE ([UserID] = 3).
                    sFilterWrk = "[UserID] = " & ew_AdjustSql(UploadFiles.UserID_Add.CurrentValue) & ""
                    sSqlWrk = "SELECT [FullName] FROM [dbo].[Users]"
                    sWhereWrk = ""
                    If (sFilterWrk <> "") Then
                        If (sWhereWrk <> "") Then sWhereWrk = sWhereWrk & " AND "
                        sWhereWrk = sWhereWrk & "(" & sFilterWrk & ")"
                    End If
                    If (sWhereWrk <> "") Then
                        sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
                    End If
                    drWrk = Conn.GetTempDataReader(sSqlWrk)
                    If (drWrk.Read()) Then
                        UploadFiles.UserID_Add.ViewValue = drWrk("FullName")
                    Else
                        UploadFiles.UserID_Add.ViewValue = UploadFiles.UserID_Add.CurrentValue
                    End If
                    Conn.CloseTempDataReader()
                Else
                    UploadFiles.UserID_Add.ViewValue = System.DBNull.Value
                End If
                UploadFiles.UserID_Add.ViewCustomAttributes = ""

                ' Date_Add
                UploadFiles.Date_Add.ViewValue = UploadFiles.Date_Add.CurrentValue
                ' Both the added and edited dates are formatted with ew_FormatDateTime using the
                ' same style code, 11.
                UploadFiles.Date_Add.ViewValue = ew_FormatDateTime(UploadFiles.Date_Add.ViewValue, 11)
                UploadFiles.Date_Add.ViewCustomAttributes = ""

                ' UserID_Edit
                If (ew_NotEmpty(UploadFiles.UserID_Edit.CurrentValue)) Then
                    ' Works the same way as the UserID_Add lookup, falling back to the raw ID when
                    ' no user matches.
                    sFilterWrk = "[UserID] = " & ew_AdjustSql(UploadFiles.UserID_Edit.CurrentValue) & ""
                    sSqlWrk = "SELECT [FullName] FROM [dbo].[Users]"
                    sWhereWrk = ""
                    If (sFilterWrk <> "") Then
                        If (sWhereWrk <> "") Then sWhereWrk = sWhereWrk & " AND "
                        sWhereWrk = sWhereWrk & "(" & sFilterWrk & ")"
                    End If
                    If (sWhereWrk <> "") Then
                        sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
                    End If
                    drWrk = Conn.GetTempDataReader(sSqlWrk)
                    If (drWrk.Read()) Then
                        UploadFiles.UserID_Edit.ViewValue = drWrk("FullName")
                    Else
                        UploadFiles.UserID_Edit.ViewValue = UploadFiles.UserID_Edit.CurrentValue
                    End If
                    Conn.CloseTempDataReader()
                Else
                    UploadFiles.UserID_Edit.ViewValue = System.DBNull.Value
                End If
                UploadFiles.UserID_Edit.ViewCustomAttributes = ""

                ' Date_Edit
                UploadFiles.Date_Edit.ViewValue = UploadFiles.Date_Edit.CurrentValue
                UploadFiles.Date_Edit.ViewValue = ew_FormatDateTime(UploadFiles.Date_Edit.ViewValue, 11)
                UploadFiles.Date_Edit.ViewCustomAttributes = ""

                ' Upload
                UploadFiles.zUpload.LinkCustomAttributes = ""
                If (Not IsDBNull(UploadFiles.zUpload.Upload.DbValue)) Then
                    ' The link is the upload path followed by the view value, or by the current
                    ' value when the view value is empty. It opens in a new window and is set only
                    ' when a file name is stored.
                    UploadFiles.zUpload.HrefValue = ew_UploadPathEx(False, UploadFiles.zUpload.UploadPath) & IIf(ew_NotEmpty(UploadFiles.zUpload.ViewValue), Convert.ToString(UploadFiles.zUpload.ViewValue), Convert.ToString(UploadFiles.zUpload.CurrentValue)) ' Add prefix/suffix
                    UploadFiles.zUpload.LinkAttrs("target") = "_blank" ' Add target
                    ' During export the link is made into a full URL, so it still resolves outside
                    ' this site's pages.
                    If (UploadFiles.Export <> "") Then UploadFiles.zUpload.HrefValue = ew_ConvertFullUrl(Convert.ToString(UploadFiles.zUpload.HrefValue))
                Else
                    UploadFiles.zUpload.HrefValue = ""
                End If
                UploadFiles.zUpload.TooltipValue = ""

                ' Title
                UploadFiles.Title.LinkCustomAttributes = ""
                UploadFiles.Title.HrefValue = ""
                UploadFiles.Title.TooltipValue = ""
            End If

            ' Call Row_Rendered event
            If (UploadFiles.RowType <> EW_ROWTYPE_AGGREGATEINIT) Then
                UploadFiles.Row_Rendered()
            End If
        End Sub

        '
        ' Setup export options
        '
        Sub SetupExportOptions()

            ' Printer friendly
            Dim item As AspNetMaker9_Travel_System_Centralized.cListOption
            ' Only the printer-friendly link starts out visible; the other export formats and
            ' email are added but hidden.
            item = ExportOptions.Add("print")
            item.Body = "<a href=""" & ExportPrintUrl & """>" & Me.Language.Phrase("PrinterFriendly") & "</a>"
            item.Visible = True

            ' Excel
            item = ExportOptions.Add("excel")
            item.Body = "<a href=""" & ExportExcelUrl & """>" & Me.Language.Phrase("ExportToExcel") & "</a>"
            item.Visible = False

            ' Word
            item = ExportOptions.Add("word")
            item.Body = "<a href=""" & ExportWordUrl & """>" & Me.Language.Phrase("ExportToWord") & "</a>"
            item.Visible = False

            ' Html
            item = ExportOptions.Add("html")
            item.Body = "<a href=""" & ExportHtmlUrl & """>" & Me.Language.Phrase("ExportToHtml") & "</a>"
            item.Visible = False

            ' Xml
            item = ExportOptions.Add("xml")
            item.Body = "<a href=""" & ExportXmlUrl & """>" & Me.Language.Phrase("ExportToXml") & "</a>"
            item.Visible = False

            ' Csv
            item = ExportOptions.Add("csv")
            item.Body = "<a href=""" & ExportCsvUrl & """>" & Me.Language.Phrase("ExportToCsv") & "</a>"
            item.Visible = False

            ' Pdf
            item = ExportOptions.Add("pdf")
            item.Body = "<a href=""" & ExportPdfUrl & """>" & Me.Language.Phrase("ExportToPDF") & "</a>"
            item.Visible = False

            ' Email
            item = ExportOptions.Add("email")
            ' The email option opens a dialog in the browser for the list form instead of linking
            ' to a URL.
            item.Body = "<a name=""emf_UploadFiles"" id=""emf_UploadFiles"" href=""javascript:void(0)"" onclick=""ew_EmailDialogShow({lnk:'emf_UploadFiles',hdr:ewLanguage.Phrase('ExportToEmail'),f:ew_GetForm('fUploadFileslist'),sel:false})"">" & Me.Language.Phrase("ExportToEmail") & "</a>"
            item.Visible = False

            ' Hide options for export/action
            If (ew_NotEmpty(UploadFiles.Export) OrElse ew_NotEmpty(UploadFiles.CurrentAction)) Then
                ExportOptions.HideAllOptions()
            End If
        End Sub

        '
        ' Export PDF
        '
        Sub ExportPDF(ByVal html As String)

            ' Delete all temp images
            ew_DeleteTmpImages()
            ew_Write("Missing PDF Export extension.")
            ew_End()
        End Sub
#End Region
    End Class
#End Region
End Class

Imports System.Data.SqlClient

''' <summary>
''' Code-behind of the view page: Page_Load builds the page object, runs Page_Init then Page_Main,
''' and Page_Unload disposes it.
''' </summary>
Public Class CompanyBranchContactDictionaryview
    Inherits AspNetMaker9_Travel_System_Centralized

    ''' <summary>
    ''' Created fresh in each Page_Load and Nothing until then, which Page_Unload checks before
    ''' disposing.
    ''' </summary>
    Public CompanyBranchContactDictionary_view As cCompanyBranchContactDictionary_view

    '
    ' Page_Load
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Page init
        CompanyBranchContactDictionary_view = New cCompanyBranchContactDictionary_view(Me)
        ' CurrentPage is set before Page_Init so code reaching through the parent page finds the
        ' active page object.
        CurrentPage = CompanyBranchContactDictionary_view
        ' Page_Init must come first: it checks login and permission, and its Page_Terminate
        ' redirects end the request, so Page_Main only runs for a user allowed to view.
        CompanyBranchContactDictionary_view.Page_Init()

        ' Page main processing
        Response.Buffer = True
        ' Called after Page_Init because it reads gsExport, which Page_Init sets from the export
        ' parameter.
        ew_Header(False)
        CompanyBranchContactDictionary_view.Page_Main()
    End Sub

    '
    ' Page_Unload
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Page UnLoad
        If CompanyBranchContactDictionary_view IsNot Nothing Then
            ' Dispose calls Page_Terminate with no URL, which disposes the connection and table
            ' objects without redirecting.
            CompanyBranchContactDictionary_view.Dispose()
        End If
    End Sub

    Public Class cCompanyBranchContactDictionary_view
        Inherits AspNetMakerPage
        Implements IDisposable

        ''' <summary>
        ''' Working reader and SQL for the user lookups in UserViewValue.
        ''' </summary>
        Private drWrk As System.Data.Common.DbDataReader
        Private sSqlWrk As String

        ''' <summary>
        ''' Where Page_Main sends the user when the key or the record is missing.
        ''' </summary>
        Public ListUrl As String = "CompanyBranchContactDictionarylist.aspx"
        Public AddUrl As String = "CompanyBranchContactDictionaryadd.aspx"
        ''' <summary>
        ''' The edit, delete and print URLs stay empty until Page_Main builds them from the loaded
        ''' key.
        ''' </summary>
        Public EditUrl As String = ""
        Public DeleteUrl As String = ""
        Public ExportPrintUrl As String = ""
        Public ExportOptions As cListOptions

        ' Message
        Public Property Message() As String
            Get
                ' Nothing when no message has been stored in the session.
                Return ew_Session("Travel_System_Centralized_Message")
            End Get
            Set(ByVal v As String)
                ' Setting appends rather than replaces: with "A" stored, setting "Saved" stores
                ' "A<br />Saved". Setting "" changes nothing, so ShowMessage clears by writing the
                ' session key directly.
                Dim sMessage As String = Convert.ToString(ew_Session("Travel_System_Centralized_Message"))
                ew_AddMessage(sMessage, v)
                ew_Session("Travel_System_Centralized_Message") = sMessage
            End Set
        End Property

        ' Failure Message
        Public Property FailureMessage() As String
            Get
                Return ew_Session("Travel_System_Centralized_Failure_Message")
            End Get
            Set(ByVal v As String)
                Dim sMessage As String = Convert.ToString(ew_Session("Travel_System_Centralized_Failure_Message"))
                ew_AddMessage(sMessage, v)
                ew_Session("Travel_System_Centralized_Failure_Message") = sMessage
            End Set
        End Property

        ' Success Message
        Public Property SuccessMessage() As String
            Get
                Return ew_Session("Travel_System_Centralized_Success_Message")
            End Get
            Set(ByVal v As String)
                Dim sMessage As String = Convert.ToString(ew_Session("Travel_System_Centralized_Success_Message"))
                ew_AddMessage(sMessage, v)
                ew_Session("Travel_System_Centralized_Success_Message") = sMessage
            End Set
        End Property

        ' Show Message
        Public Sub ShowMessage()
            ' Each of the three messages passes through Message_Showing, which may change it. It
            ' is written only when non-empty and is then cleared from the session, so it shows
            ' once.
            Dim sMessage As String = Message
            Message_Showing(sMessage, "")
            If ew_NotEmpty(sMessage) Then
                ew_Write("<p class=""ewMessage"">" & sMessage & "</p>")
                ew_Session("Travel_System_Centralized_Message") = "" ' Clear message in Session
            End If
            Dim sSuccessMessage As String = SuccessMessage
            Message_Showing(sSuccessMessage, "success")
            If ew_NotEmpty(sSuccessMessage) Then
                ew_Write("<p class=""ewSuccessMessage"">" & sSuccessMessage & "</p>")
                ew_Session("Travel_System_Centralized_Success_Message") = "" ' Clear message in Session
            End If
            Dim sFailureMessage As String = FailureMessage
            Message_Showing(sFailureMessage, "failure")
            If ew_NotEmpty(sFailureMessage) Then
                ew_Write("<p class=""ewErrorMessage"">" & sFailureMessage & "</p>")
                ew_Session("Travel_System_Centralized_Failure_Message") = "" ' Clear message in Session
            End If
        End Sub

        ' Page URL
        Public ReadOnly Property PageUrl() As String
            Get
                ' Ends in "?" or "&" so a parameter can be appended directly. With the token on,
                ' it is the current page name followed by "?t=", the TableVar and "&".
                Dim sUrl As String = ew_CurrentPage() & "?"
                If CompanyBranchContactDictionary.UseTokenInUrl Then sUrl = sUrl & "t=" & CompanyBranchContactDictionary.TableVar & "&"
                Return sUrl
            End Get
        End Property

        ' Show Page Header
        Public Sub ShowPageHeader()
            ' Page_DataRendering may change the header before it is written; an empty header
            ' writes nothing.
            Dim sHeader As String = PageHeader
            Page_DataRendering(sHeader)
            If ew_NotEmpty(sHeader) Then ' Header exists, display
                ew_Write("<p class=""aspnetmaker"">" & sHeader & "</p>")
            End If
        End Sub

        ' Show Page Footer
        Public Sub ShowPageFooter()
            ' The footer passes through Page_DataRendered the same way.
            Dim sFooter As String = PageFooter
            Page_DataRendered(sFooter)
            If ew_NotEmpty(sFooter) Then ' Footer exists, display
                ew_Write("<p class=""aspnetmaker"">" & sFooter & "</p>")
            End If
        End Sub

        ''' <summary>
        ''' Empty unless an event sets them, so ShowPageHeader and ShowPageFooter write nothing by
        ''' default.
        ''' </summary>
        Public PageHeader As String = ""
        Public PageFooter As String = ""

        ' Reference to the Table object
        Public Property CompanyBranchContactDictionary() As cCompanyBranchContactDictionary
            Get
                ' Stored on the parent page, so the constructor's Nothing check reuses a table
                ' object already created there.
                Return Me.ParentPage.CompanyBranchContactDictionary
            End Get
            Set(ByVal v As cCompanyBranchContactDictionary)
                Me.ParentPage.CompanyBranchContactDictionary = v
            End Set
        End Property

        ' Reference to the Table object
        Public Property Users() As cUsers
            Get
                Return Me.ParentPage.Users
            End Get
            Set(ByVal v As cUsers)
                Me.ParentPage.Users = v
            End Set
        End Property

        ' Constructor
        Public Sub New(ByRef APage As AspNetMaker9_Travel_System_Centralized)
            ' m_ParentPage is set first because Language, the table properties and Conn below all
            ' read and write through it.
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "view"
            m_PageObjName = "CompanyBranchContactDictionary_view"
            m_PageObjTypeName = "cCompanyBranchContactDictionary_view"

            ' Language object
            If Language Is Nothing Then Language = New cLanguage(Me)

            ' Table object (CompanyBranchContactDictionary)
            If CompanyBranchContactDictionary Is Nothing Then CompanyBranchContactDictionary = New cCompanyBranchContactDictionary(Me)

            ' Table object (Users)
            If Users Is Nothing Then Users = New cUsers(Me)

            ' Table name
            m_TableName = "CompanyBranchContactDictionary"

            ' Initialize table object
            m_Table = CompanyBranchContactDictionary
            ' Both point to this page's single table.
            CurrentTable = CompanyBranchContactDictionary

            ' Open connection
            If Conn Is Nothing Then Conn = New cConnection()

            ' Export options
            ExportOptions = New cListOptions()
            ' ExportOptions holds the export links; SetupExportOptions adds the print link to it.
            ExportOptions.Tag = "span"
            ExportOptions.Separator = "&nbsp;&nbsp;"
        End Sub

        ' Initialize page object
        Public Sub Page_Init()

            ' Security
            Security = New cAdvancedSecurity(Me)
            ' AutoLogin is tried only when no login exists. A user still not logged in has the
            ' current URL saved and is sent to the login page, and the redirect ends the request.
            If Not Security.IsLoggedIn() Then Security.AutoLogin()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' The user level for this table is loaded between the two permission events.
            Security.TablePermission_Loading()
            Security.LoadCurrentUserLevel(TableName)
            Security.TablePermission_Loaded()
            ' Login is checked again after the user level is loaded.
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' A signed-in user who cannot view goes to the list page instead of the login page.
            If Not Security.CanView Then
                Security.SaveLastUrl()
                Page_Terminate("CompanyBranchContactDictionarylist.aspx")
            End If
            ' The user ID is loaded only for a logged-in user.
            Security.UserID_Loading()
            If Security.IsLoggedIn() Then Security.LoadUserID()
            Security.UserID_Loaded()

            ' Get export parameters
            If ew_Get("export") <> "" Then CompanyBranchContactDictionary.Export = ew_Get("export")
            ' A non-empty export parameter overrides the table's Export, and both values are
            ' copied to the thread globals for ew_Header. With export=csv the response becomes
            ' text/csv, downloaded as the TableVar plus .csv.
            gsExport = CompanyBranchContactDictionary.Export ' Get export parameter, used in header
            gsExportFile = CompanyBranchContactDictionary.TableVar ' Get export file, used in header

            ' Common Page Loading event (in userfn*.vb)
            ParentPage.Page_Loading()

            ' Page Load event
            Page_Load()
        End Sub

        ' Page terminate
        Public Sub Dispose() Implements IDisposable.Dispose
            Page_Terminate("")
        End Sub

        ' Page Unload
        Public Sub Page_Terminate(ByVal url As String)
            ' Order of steps: the unload events run first, then Page_Redirecting may change the
            ' target, then the connection and table objects are disposed, and the redirect comes
            ' last.
            Page_Unload()

            ' Global Page Unloaded event (in userfn*.vb)
            ParentPage.Page_Unloaded()

            ' Page_Redirecting gets the URL by reference; setting it to "" cancels the redirect.
            Dim sRedirectUrl As String = url
            Page_Redirecting(sRedirectUrl)

            ' Close Connection
            Conn.Dispose()
            CompanyBranchContactDictionary.Dispose()
            Users.Dispose()

            ' Go to URL if specified
            If ew_NotEmpty(sRedirectUrl) Then
                ' Buffered output is cleared so only the redirect goes out. Response.Redirect ends
                ' the request, so the caller's code after Page_Terminate does not run.
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.Redirect(sRedirectUrl)
            End If
        End Sub

        '
        ' Page main processing
        '
        Public Sub Page_Main()

            ' Load key from QueryString
            If ew_Get("DictionaryID") <> "" Then
                ' Only a non-empty DictionaryID parameter is copied into the field; the check
                ' below tests the field's CurrentValue.
                CompanyBranchContactDictionary.DictionaryID.QueryStringValue = ew_Get("DictionaryID")
            End If

            ' A missing key or a missing record goes back to the list page with the no-record message.
            If ew_Empty(CompanyBranchContactDictionary.DictionaryID.CurrentValue) OrElse Not LoadRow() Then
                ' FailureMessage is appended in the session for the list page to show after the
                ' redirect.
                FailureMessage = Language.Phrase("NoRecord") ' No record found
                Page_Terminate(ListUrl) ' Return to list
            End If

            ' Record urls
            Dim sKeyUrl As String = "DictionaryID=" & HttpUtility.UrlEncode(Convert.ToString(CompanyBranchContactDictionary.DictionaryID.CurrentValue))
            ' The key is URL-encoded first. With DictionaryID 5, the key part is "DictionaryID=5",
            ' giving CompanyBranchContactDictionaryedit.aspx?DictionaryID=5 and, for printing,
            ' PageUrl followed by DictionaryID=5&export=print.
            EditUrl = "CompanyBranchContactDictionaryedit.aspx?" & sKeyUrl
            DeleteUrl = "CompanyBranchContactDictionarydelete.aspx?" & sKeyUrl
            ' ExportPrintUrl must be set before SetupExportOptions, which puts it into the print
            ' link.
            ExportPrintUrl = PageUrl & sKeyUrl & "&export=print"

            ' Set up export options
            SetupExportOptions()

            ' Render the record
            CompanyBranchContactDictionary.RowType = EW_ROWTYPE_VIEW
            ' Attributes are reset before RenderRow fills the view values.
            CompanyBranchContactDictionary.ResetAttrs()
            RenderRow()
        End Sub

        ' Load row based on key values
        Public Function LoadRow() As Boolean
            Dim dr As SqlDataReader = Nothing

            ' Call Row Selecting event
            Dim sFilter As String = CompanyBranchContactDictionary.KeyFilter
            ' Row_Selecting gets the key filter by reference and may change it before it becomes
            ' CurrentFilter, from which SQL is built.
            CompanyBranchContactDictionary.Row_Selecting(sFilter)

            ' Load SQL based on filter
            CompanyBranchContactDictionary.CurrentFilter = sFilter
            Dim sSql As String = CompanyBranchContactDictionary.SQL
            Try
                ' Only the first row is used; no row returns False, which Page_Main treats as a
                ' missing record.
                dr = Conn.GetTempDataReader(sSql) ' Recordset
                If Not dr.Read() Then Return False
                LoadRowValues(dr) ' Load row values
                Return True
            Catch ex As Exception
                ' With debugging on, the error propagates. Otherwise its text goes to
                ' FailureMessage and the record counts as not found.
                If EW_DEBUG_ENABLED Then
                    Throw
                Else
                    FailureMessage = ex.Message
                    Return False
                End If
            Finally
                ' Runs on every path, including the Returns above, so the connection's temporary
                ' reader is closed.
                Conn.CloseTempDataReader()
            End Try
        End Function

        ' Load row values from recordset
        Public Sub LoadRowValues(ByRef dr As SqlDataReader)
            If dr Is Nothing Then Exit Sub
            ' GetRow copies the current record into a dictionary keyed by column name. The fields
            ' are filled from it after Row_Selected, so any changes that event makes to the
            ' dictionary are what the fields get.
            Dim orow As System.Collections.Specialized.OrderedDictionary = Conn.GetRow(dr)

            ' Call Row Selected event
            CompanyBranchContactDictionary.Row_Selected(orow)
            CompanyBranchContactDictionary.DictionaryID.DbValue = orow("DictionaryID")
            CompanyBranchContactDictionary.BranchID.DbValue = orow("BranchID")
            CompanyBranchContactDictionary.LanguageID.DbValue = orow("LanguageID")
            CompanyBranchContactDictionary.Title.DbValue = orow("Title")
            CompanyBranchContactDictionary.Details.DbValue = orow("Details")
            CompanyBranchContactDictionary.Sort.DbValue = orow("Sort")
            ' Show is normalised to the strings "1" and "0", as the view's checkbox tests for "1".
            CompanyBranchContactDictionary.Show.DbValue = IIf(ew_ConvertToBool(orow("Show")), "1", "0")
            CompanyBranchContactDictionary.UserID_Add.DbValue = orow("UserID_Add")
            CompanyBranchContactDictionary.Date_Add.DbValue = orow("Date_Add")
            CompanyBranchContactDictionary.UserID_Edit.DbValue = orow("UserID_Edit")
            CompanyBranchContactDictionary.Date_Edit.DbValue = orow("Date_Edit")
        End Sub

        ' Look up a user's full name in Users; the raw ID when no user matches, DBNull when empty
        Private Function UserViewValue(ByVal v As Object) As Object
            ' Empty IDs give DBNull without a query.
            If Not ew_NotEmpty(v) Then Return System.DBNull.Value
            ' The ID goes into the SQL text through ew_AdjustSql: for 7 the query is SELECT
            ' [FullName] FROM [dbo].[Users] WHERE ([UserID] = 7).
            sSqlWrk = "SELECT [FullName] FROM [dbo].[Users] WHERE ([UserID] = " & ew_AdjustSql(v) & ")"
            ' Uses the connection's temporary reader and closes it before returning. The two calls
            ' in RenderRow therefore run one after the other, after LoadRow has closed its own
            ' reader.
            drWrk = Conn.GetTempDataReader(sSqlWrk)
            ' Gives the full name of the first matching user, or else the raw ID.
            If drWrk.Read() Then UserViewValue = drWrk("FullName") Else UserViewValue = v
            Conn.CloseTempDataReader()
        End Function

        ' Render row values based on field settings
        Public Sub RenderRow()

            ' Call Row Rendering event
            CompanyBranchContactDictionary.Row_Rendering()

            ' View values are filled only for view rows; other row types go straight to
            ' Row_Rendered.
            If CompanyBranchContactDictionary.RowType = EW_ROWTYPE_VIEW Then ' View row
                With CompanyBranchContactDictionary

                    ' BranchID
                    .BranchID.ViewValue = .BranchID.CurrentValue
                    .BranchID.ViewCustomAttributes = ""

                    ' LanguageID
                    .LanguageID.ViewValue = .LanguageID.CurrentValue
                    .LanguageID.ViewCustomAttributes = ""

                    ' Title
                    .Title.ViewValue = .Title.CurrentValue
                    .Title.ViewCustomAttributes = ""

                    ' Details
                    .Details.ViewValue = .Details.CurrentValue
                    .Details.ViewCustomAttributes = ""

                    ' Sort
                    .Sort.ViewValue = .Sort.CurrentValue
                    .Sort.ViewCustomAttributes = ""

                    ' Show
                    If Convert.ToString(.Show.CurrentValue) = "1" Then
                        .Show.ViewValue = IIf(.Show.FldTagCaption(1) <> "", .Show.FldTagCaption(1), "Y")
                    Else
                        .Show.ViewValue = IIf(.Show.FldTagCaption(2) <> "", .Show.FldTagCaption(2), "N")
                    End If
                    .Show.ViewCustomAttributes = ""

                    ' UserID_Add
                    .UserID_Add.ViewValue = UserViewValue(.UserID_Add.CurrentValue)
                    .UserID_Add.ViewCustomAttributes = ""

                    ' Date_Add
                    .Date_Add.ViewValue = ew_FormatDateTime(.Date_Add.CurrentValue, 11)
                    .Date_Add.ViewCustomAttributes = ""

                    ' UserID_Edit
                    .UserID_Edit.ViewValue = UserViewValue(.UserID_Edit.CurrentValue)
                    .UserID_Edit.ViewCustomAttributes = ""

                    ' Date_Edit
                    .Date_Edit.ViewValue = ew_FormatDateTime(.Date_Edit.CurrentValue, 11)
                    .Date_Edit.ViewCustomAttributes = ""
                End With
            End If

            ' Call Row Rendered event
            If CompanyBranchContactDictionary.RowType <> EW_ROWTYPE_AGGREGATEINIT Then
                CompanyBranchContactDictionary.Row_Rendered()
            End If
        End Sub

        ' Setup export options
        Sub SetupExportOptions()

            ' Printer friendly
            Dim item As cListOption = ExportOptions.Add("print")
            ' The print link uses ExportPrintUrl, so Page_Main must have built it first; its text
            ' is the PrinterFriendly phrase.
            item.Body = "<a href=""" & ExportPrintUrl & """>" & Language.Phrase("PrinterFriendly") & "</a>"
            ' The link is made visible here, but all options are hidden below while an export is
            ' in progress, so exported output carries no export links.
            item.Visible = True

            ' Hide options for export
            If ew_NotEmpty(CompanyBranchContactDictionary.Export) Then ExportOptions.HideAllOptions()
        End Sub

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
        ' type = ""|"success"|"failure"
        Public Sub Message_Showing(ByRef msg As String, ByVal type As String)
        End Sub

        ' Page Data Rendering event
        Public Sub Page_DataRendering(ByRef header As String)
        End Sub

        ' Page Data Rendered event
        Public Sub Page_DataRendered(ByRef footer As String)
        End Sub
    End Class
End Class

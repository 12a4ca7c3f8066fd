Imports System.Data.SqlClient

Public Class CompanyRequestRegeisterview
    Inherits AspNetMaker9_Travel_System_Centralized

    ''' <summary>
    ''' The page object is created on each load and disposed on unload; it stays Nothing until
    ''' Page_Load runs, which is why Page_Unload checks it.
    ''' </summary>
    Public CompanyRequestRegeister_view As cCompanyRequestRegeister_view

    '
    ' Page_Load
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Page init
        CompanyRequestRegeister_view = New cCompanyRequestRegeister_view(Me)
        ' CurrentPage must point to this page object before Page_Init runs the sign-in and
        ' permission checks.
        CurrentPage = CompanyRequestRegeister_view
        ' Page_Init may send the user to the login or list page. Response.Redirect by default ends
        ' the response, so Page_Main is then not reached.
        CompanyRequestRegeister_view.Page_Init()

        ' Page main processing
        Response.Buffer = True
        ew_Header(False)
        ' Page_Main loads the record named by the RequestID query value, builds its links and
        ' prepares its view values.
        CompanyRequestRegeister_view.Page_Main()
    End Sub

    '
    ' Page_Unload
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload

        ' Page UnLoad
        If CompanyRequestRegeister_view IsNot Nothing Then
            ' Dispose terminates the page object with an empty URL, so the connection and table
            ' objects are closed without a redirect.
            CompanyRequestRegeister_view.Dispose()
        End If
    End Sub

    Public Class cCompanyRequestRegeister_view
        Inherits AspNetMakerPage
        Implements IDisposable

        ''' <summary>
        ''' drWrk and sSqlWrk are scratch values used only by UserViewValue for its Users lookups;
        ''' after rendering they hold the last lookup.
        ''' </summary>
        Private drWrk As System.Data.Common.DbDataReader
        Private sSqlWrk As String

        ''' <summary>
        ''' ListUrl is also where Page_Main returns the user when the key is missing or no record
        ''' matches.
        ''' </summary>
        Public ListUrl As String = "CompanyRequestRegeisterlist.aspx"
        Public AddUrl As String = "CompanyRequestRegeisteradd.aspx"
        ''' <summary>
        ''' EditUrl, DeleteUrl and ExportPrintUrl stay empty until Page_Main builds them from the
        ''' loaded record's key.
        ''' </summary>
        Public EditUrl As String = ""
        Public DeleteUrl As String = ""
        Public ExportPrintUrl As String = ""
        ''' <summary>
        ''' The export links are created in the constructor with span tags and a double
        ''' non-breaking-space separator, then filled by SetupExportOptions.
        ''' </summary>
        Public ExportOptions As cListOptions

        ' Message
        Public Property Message() As String
            Get
                ' The three message properties use session keys, so a message set before a
                ' redirect is shown by the next page that calls ShowMessage.
                Return ew_Session("Travel_System_Centralized_Message")
            End Get
            Set(ByVal v As String)
                Dim sMessage As String = Convert.ToString(ew_Session("Travel_System_Centralized_Message"))
                ' Convert.ToString turns a missing session entry into "", and the setter merges
                ' the new text into the stored text through ew_AddMessage instead of replacing it.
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
            ' Each message kind goes to Message_Showing by reference, which may change or empty
            ' it. Its session entry is cleared only when something was written, so each message
            ' appears once.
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
                Dim sUrl As String = ew_CurrentPage() & "?"
                ' With the token on, the result is the current page followed by "?t=<TableVar>&";
                ' with it off, only "?" is added. Page_Main appends the key and the export flag to
                ' this.
                If CompanyRequestRegeister.UseTokenInUrl Then sUrl = sUrl & "t=" & CompanyRequestRegeister.TableVar & "&"
                Return sUrl
            End Get
        End Property

        ' Show Page Header
        Public Sub ShowPageHeader()
            ' Page_DataRendering receives the header by reference and may change or empty it
            ' before it is written.
            Dim sHeader As String = PageHeader
            Page_DataRendering(sHeader)
            If ew_NotEmpty(sHeader) Then ' Header exists, display
                ew_Write("<p class=""aspnetmaker"">" & sHeader & "</p>")
            End If
        End Sub

        ' Show Page Footer
        Public Sub ShowPageFooter()
            Dim sFooter As String = PageFooter
            Page_DataRendered(sFooter)
            If ew_NotEmpty(sFooter) Then ' Footer exists, display
                ew_Write("<p class=""aspnetmaker"">" & sFooter & "</p>")
            End If
        End Sub

        Public PageHeader As String = ""
        Public PageFooter As String = ""

        ' Reference to the Table object
        Public Property CompanyRequestRegeister() As cCompanyRequestRegeister
            Get
                ' The table objects live on the parent page, so this page object and the parent
                ' share one instance.
                Return Me.ParentPage.CompanyRequestRegeister
            End Get
            Set(ByVal v As cCompanyRequestRegeister)
                Me.ParentPage.CompanyRequestRegeister = v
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
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "view"
            m_PageObjName = "CompanyRequestRegeister_view"
            m_PageObjTypeName = "cCompanyRequestRegeister_view"

            ' Language object
            If Language Is Nothing Then Language = New cLanguage(Me)

            ' Table object (CompanyRequestRegeister)
            If CompanyRequestRegeister Is Nothing Then CompanyRequestRegeister = New cCompanyRequestRegeister(Me)

            ' Table object (Users)
            If Users Is Nothing Then Users = New cUsers(Me)

            ' Table name
            m_TableName = "CompanyRequestRegeister"

            ' Initialize table object
            m_Table = CompanyRequestRegeister
            ' CurrentTable and m_Table both point at the same shared table object.
            CurrentTable = CompanyRequestRegeister

            ' Open connection
            If Conn Is Nothing Then Conn = New cConnection()

            ' Export options
            ExportOptions = New cListOptions()
            ExportOptions.Tag = "span"
            ExportOptions.Separator = "&nbsp;&nbsp;"
        End Sub

        ' Initialize page object
        Public Sub Page_Init()

            ' Security
            Security = New cAdvancedSecurity(Me)
            ' An automatic sign-in is tried before the user is sent to the login page.
            If Not Security.IsLoggedIn() Then Security.AutoLogin()
            If Not Security.IsLoggedIn() Then
                ' The current URL is saved so the user can be brought back here after signing in.
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            Security.TablePermission_Loading()
            ' The user level for this table must be loaded before CanView is read below.
            Security.LoadCurrentUserLevel(TableName)
            Security.TablePermission_Loaded()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' A signed-in user who cannot view goes to the list page instead of the login page.
            If Not Security.CanView Then
                Security.SaveLastUrl()
                Page_Terminate("CompanyRequestRegeisterlist.aspx")
            End If
            Security.UserID_Loading()
            ' The user ID is loaded only for a signed-in user.
            If Security.IsLoggedIn() Then Security.LoadUserID()
            Security.UserID_Loaded()

            ' Get export parameters
            If ew_Get("export") <> "" Then CompanyRequestRegeister.Export = ew_Get("export")
            ' Without an "export" query value, Export keeps whatever the table object already
            ' holds. For example, "?export=print" sets both Export and gsExport to "print".
            gsExport = CompanyRequestRegeister.Export ' Get export parameter, used in header
            gsExportFile = CompanyRequestRegeister.TableVar ' Get export file, used in header

            ' Common Page Loading event (in userfn*.vb)
            ParentPage.Page_Loading()

            ' Page Load event
            Page_Load()
        End Sub

        ' Page terminate
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Page_Terminate with an empty URL runs the unload events and closes the connection
            ' and table objects, but skips the redirect.
            Page_Terminate("")
        End Sub

        ' Page Unload
        Public Sub Page_Terminate(ByVal url As String)
            ' The unload events run before the connection and table objects are closed.
            Page_Unload()

            ' Global Page Unloaded event (in userfn*.vb)
            ParentPage.Page_Unloaded()

            Dim sRedirectUrl As String = url
            ' Page_Redirecting receives the URL by reference and may change or clear it. An empty
            ' result means no redirect happens.
            Page_Redirecting(sRedirectUrl)

            ' Close Connection
            Conn.Dispose()
            CompanyRequestRegeister.Dispose()
            Users.Dispose()

            ' Go to URL if specified
            If ew_NotEmpty(sRedirectUrl) Then
                ' Buffered output is discarded so that only the redirect is sent. This relies on
                ' Response.Buffer being set in Page_Load.
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.Redirect(sRedirectUrl)
            End If
        End Sub

        '
        ' Page main processing
        '
        Public Sub Page_Main()

            ' Load key from QueryString
            If ew_Get("RequestID") <> "" Then
                ' The key comes only from the query string, because this page reads no posted
                ' form.
                CompanyRequestRegeister.RequestID.QueryStringValue = ew_Get("RequestID")
            End If

            ' A missing key or a missing record goes back to the list page with the no-record message.
            If ew_Empty(CompanyRequestRegeister.RequestID.CurrentValue) OrElse Not LoadRow() Then
                FailureMessage = Language.Phrase("NoRecord") ' No record found
                Page_Terminate(ListUrl) ' Return to list
            End If

            ' Record urls
            Dim sKeyUrl As String = "RequestID=" & HttpUtility.UrlEncode(Convert.ToString(CompanyRequestRegeister.RequestID.CurrentValue))
            EditUrl = "CompanyRequestRegeisteredit.aspx?" & sKeyUrl
            DeleteUrl = "CompanyRequestRegeisterdelete.aspx?" & sKeyUrl
            ' With the token on, this becomes "<current
            ' page>?t=<TableVar>&RequestID=42&export=print". It must be built before
            ' SetupExportOptions, which puts it into the print link.
            ExportPrintUrl = PageUrl & sKeyUrl & "&export=print"

            ' Set up export options
            SetupExportOptions()

            ' Render the record
            CompanyRequestRegeister.RowType = EW_ROWTYPE_VIEW
            ' RowType is set to view before ResetAttrs and RenderRow, because RenderRow fills view
            ' values only for view rows.
            CompanyRequestRegeister.ResetAttrs()
            RenderRow()
        End Sub

        ' Load row based on key values
        Public Function LoadRow() As Boolean
            Dim dr As SqlDataReader = Nothing

            ' Call Row Selecting event
            Dim sFilter As String = CompanyRequestRegeister.KeyFilter
            CompanyRequestRegeister.Row_Selecting(sFilter)

            ' Load SQL based on filter
            CompanyRequestRegeister.CurrentFilter = sFilter
            Dim sSql As String = CompanyRequestRegeister.SQL
            Try
                ' The temporary reader is closed in Finally on every path, and only the first row
                ' read is used.
                dr = Conn.GetTempDataReader(sSql) ' Recordset
                If Not dr.Read() Then Return False
                LoadRowValues(dr) ' Load row values
                Return True
            Catch ex As Exception
                ' With debugging on, the exception propagates. Otherwise its message becomes a
                ' failure message, and Page_Main then adds the NoRecord phrase and returns to the
                ' list.
                If EW_DEBUG_ENABLED Then
                    Throw
                Else
                    FailureMessage = ex.Message
                    Return False
                End If
            Finally
                Conn.CloseTempDataReader()
            End Try
        End Function

        ' Load row values from recordset
        Public Sub LoadRowValues(ByRef dr As SqlDataReader)
            ' A missing reader leaves all current field values unchanged.
            If dr Is Nothing Then Exit Sub
            ' GetRow copies the current reader row into an ordered dictionary keyed by column
            ' name, and Row_Selected receives it before any field is set.
            Dim orow As System.Collections.Specialized.OrderedDictionary = Conn.GetRow(dr)

            ' Call Row Selected event
            CompanyRequestRegeister.Row_Selected(orow)
            CompanyRequestRegeister.RequestID.DbValue = orow("RequestID")
            CompanyRequestRegeister.CompanyName.DbValue = orow("CompanyName")
            CompanyRequestRegeister.CompanyMail.DbValue = orow("CompanyMail")
            CompanyRequestRegeister.CompanyPhone.DbValue = orow("CompanyPhone")
            CompanyRequestRegeister.CompnyAddress.DbValue = orow("CompnyAddress")
            CompanyRequestRegeister.CompanyPassword.DbValue = orow("CompanyPassword")
            ' IsConfirmed is normalised to the strings "1" and "0", as the view's checkbox tests for "1".
            CompanyRequestRegeister.IsConfirmed.DbValue = IIf(ew_ConvertToBool(orow("IsConfirmed")), "1", "0")
            CompanyRequestRegeister.RegisterDate.DbValue = orow("RegisterDate")
            CompanyRequestRegeister.UserID_Add.DbValue = orow("UserID_Add")
            CompanyRequestRegeister.Date_Add.DbValue = orow("Date_Add")
            CompanyRequestRegeister.UserID_Edit.DbValue = orow("UserID_Edit")
            CompanyRequestRegeister.Date_Edit.DbValue = orow("Date_Edit")
        End Sub

        ' Look up a user's full name in Users; the raw ID when no user matches, DBNull when empty
        Private Function UserViewValue(ByVal v As Object) As Object
            ' An empty value skips the query entirely, so an empty UserID_Add is shown as DBNull.
            If Not ew_NotEmpty(v) Then Return System.DBNull.Value
            ' Only the FullName of the first matching Users row is read.
            sSqlWrk = "SELECT [FullName] FROM [dbo].[Users] WHERE ([UserID] = " & ew_AdjustSql(v) & ")"
            drWrk = Conn.GetTempDataReader(sSqlWrk)
            ' When no user matches, the ID itself is shown. For example, UserID 7 with no Users
            ' row displays 7.
            If drWrk.Read() Then UserViewValue = drWrk("FullName") Else UserViewValue = v
            ' The temporary reader is closed right after the single read, before the next field is
            ' rendered.
            Conn.CloseTempDataReader()
        End Function

        ' Render row values based on field settings
        Public Sub RenderRow()

            ' Call Row Rendering event
            CompanyRequestRegeister.Row_Rendering()

            ' View values are filled only for the view row type; other row types only pass through
            ' the Row_Rendering and Row_Rendered events.
            If CompanyRequestRegeister.RowType = EW_ROWTYPE_VIEW Then ' View row
                With CompanyRequestRegeister

                    ' CompanyName
                    .CompanyName.ViewValue = .CompanyName.CurrentValue
                    ' The text fields show CurrentValue unchanged, with no lookup or formatting,
                    ' and empty custom attributes.
                    .CompanyName.ViewCustomAttributes = ""

                    ' CompanyMail
                    .CompanyMail.ViewValue = .CompanyMail.CurrentValue
                    .CompanyMail.ViewCustomAttributes = ""

                    ' CompanyPhone
                    .CompanyPhone.ViewValue = .CompanyPhone.CurrentValue
                    .CompanyPhone.ViewCustomAttributes = ""

                    ' CompnyAddress
                    .CompnyAddress.ViewValue = .CompnyAddress.CurrentValue
                    .CompnyAddress.ViewCustomAttributes = ""

                    ' CompanyPassword
                    .CompanyPassword.ViewValue = .CompanyPassword.CurrentValue
                    .CompanyPassword.ViewCustomAttributes = ""

                    ' IsConfirmed
                    If Convert.ToString(.IsConfirmed.CurrentValue) = "1" Then
                        ' FldTagCaption(1) captions the "1" value and FldTagCaption(2) every other
                        ' value; without a caption, "Y" or "N" is shown. For example, IsConfirmed
                        ' "1" with an empty caption shows "Y".
                        .IsConfirmed.ViewValue = IIf(.IsConfirmed.FldTagCaption(1) <> "", .IsConfirmed.FldTagCaption(1), "Y")
                    Else
                        .IsConfirmed.ViewValue = IIf(.IsConfirmed.FldTagCaption(2) <> "", .IsConfirmed.FldTagCaption(2), "N")
                    End If
                    .IsConfirmed.ViewCustomAttributes = ""

                    ' RegisterDate
                    .RegisterDate.ViewValue = ew_FormatDateTime(.RegisterDate.CurrentValue, 11)
                    ' RegisterDate, Date_Add and Date_Edit are all displayed through
                    ' ew_FormatDateTime with format code 11.
                    .RegisterDate.ViewCustomAttributes = ""

                    ' UserID_Add
                    .UserID_Add.ViewValue = UserViewValue(.UserID_Add.CurrentValue)
                    ' UserViewValue runs its own Users query for UserID_Add and again for
                    ' UserID_Edit, so one view can make up to two lookups besides the row load.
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

                    ' View refer script: CompanyName and CompanyMail are shown without a link
                    .CompanyName.LinkCustomAttributes = ""
                    .CompanyName.HrefValue = ""
                    .CompanyName.TooltipValue = ""
                    .CompanyMail.LinkCustomAttributes = ""
                    .CompanyMail.HrefValue = ""
                    .CompanyMail.TooltipValue = ""
                End With
            End If

            ' Call Row Rendered event
            If CompanyRequestRegeister.RowType <> EW_ROWTYPE_AGGREGATEINIT Then
                ' Row_Rendered runs for every row type except aggregate init.
                CompanyRequestRegeister.Row_Rendered()
            End If
        End Sub

        ' Setup export options
        Sub SetupExportOptions()

            ' Printer friendly
            Dim item As cListOption = ExportOptions.Add("print")
            ' The link text is the PrinterFriendly language phrase and its target is
            ' ExportPrintUrl, so this must run after Page_Main sets that URL.
            item.Body = "<a href=""" & ExportPrintUrl & """>" & Language.Phrase("PrinterFriendly") & "</a>"
            ' When the page is itself being exported, all options, this one included, are hidden
            ' by the next step.
            item.Visible = True

            ' Hide options for export
            If ew_NotEmpty(CompanyRequestRegeister.Export) Then ExportOptions.HideAllOptions()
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

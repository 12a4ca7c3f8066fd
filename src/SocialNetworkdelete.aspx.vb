' Implements the delete-confirmation page for SocialNetwork records: the outer page class builds
' an inner page object on load and disposes it on unload, and the inner object does all the work.
' Page_Init checks login and delete permission, loads the user ID and then runs the Page_Load
' hook, before the outer page calls Page_Main. Page_Main turns the request keys into the table's
' CurrentFilter, which LoadRecordset, LoadRow and DeleteRows all read. DeleteRows runs
' Row_Deleting for the rows, deletes them inside one transaction and calls Row_Deleted only after
' commit. Messages pass between requests through session keys that ShowMessage prints once and
' then clears.
Imports System.Data.SqlClient

Public Class SocialNetworkdelete
    Inherits AspNetMaker9_Travel_System_Centralized

    Public SocialNetwork_delete As cSocialNetwork_delete

    Protected Overloads ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return DirectCast(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Overloads ReadOnly Property ApplicationInstance() As System.Web.HttpApplication
        Get
            Return Me.Context.ApplicationInstance
        End Get
    End Property

    '
    ' Page_Load
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Page init
        SocialNetwork_delete = New cSocialNetwork_delete(Me)
        ' Published as CurrentPage before Page_Init so that shared helpers called during
        ' initialisation see this page object.
        CurrentPage = SocialNetwork_delete
        SocialNetwork_delete.Page_Init()

        ' Page main processing
        Response.Buffer = True
        ' Buffering is switched on before the header and main processing, so a later redirect from
        ' Page_Terminate can still clear the response before anything reaches the client.
        ew_Header(False)
        SocialNetwork_delete.Page_Main()

    End Sub
    '
    ' Page_Unload
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Page UnLoad
        If SocialNetwork_delete IsNot Nothing Then
            ' Dispose runs Page_Terminate with an empty URL, which closes the connection and
            ' disposes the table objects without redirecting.
            SocialNetwork_delete.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Page object that does the delete page's processing; the outer page creates it, then calls
    ''' Page_Init and Page_Main in that order, and disposes it on unload.
    ''' </summary>
    Public Class cSocialNetwork_delete
        Inherits AspNetMakerPage
        Implements IDisposable

        Private RsWrk As ArrayList
        ''' <summary>
        ''' Reader and SQL work fields reused by RenderRow for both user-name lookups; each lookup
        ''' overwrites the values of the previous one.
        ''' </summary>
        Private drWrk As System.Data.Common.DbDataReader
        Private sSqlWrk As String
        Private sWhereWrk As String
        Private sFilterWrk As String
        Private arwrk As String()
        Private alwrk As ArrayList
        Private odwrk As System.Collections.Specialized.OrderedDictionary
        Private armultiwrk As String()

        ' Message
        Public Property Message() As String ' Message
            Get
                ' Returns whatever text is held under the session key; nothing here clears it,
                ' which is left to ShowMessage.
                Return ew_Session("Travel_System_Centralized_Message")
            End Get
            Set(ByVal v As String)
                ' Assigning does not simply replace the text: the current session value and the
                ' new text both go to ew_AddMessage, and the sMessage it leaves is stored back, so
                ' several assignments within one request build on each other.
                Dim sMessage As String = Convert.ToString(ew_Session("Travel_System_Centralized_Message"))
                AspNetMaker9_Travel_System_Centralized.ew_AddMessage(sMessage, v)
                ew_Session("Travel_System_Centralized_Message") = sMessage
            End Set
        End Property

        ' Failure Message
        Public Property FailureMessage() As String ' Failure Message
            Get
                Return ew_Session("Travel_System_Centralized_Failure_Message")
            End Get
            Set(ByVal v As String)
                ' Same accumulate-and-store pattern as Message, kept under its own session key so
                ' failures display separately.
                Dim sMessage As String = Convert.ToString(ew_Session("Travel_System_Centralized_Failure_Message"))
                AspNetMaker9_Travel_System_Centralized.ew_AddMessage(sMessage, v)
                ew_Session("Travel_System_Centralized_Failure_Message") = sMessage
            End Set
        End Property

        ' Success Message
        Public Property SuccessMessage() As String ' Success Message
            Get
                Return ew_Session("Travel_System_Centralized_Success_Message")
            End Get
            Set(ByVal v As String)
                ' Same pattern again for success text; Page_Main sets this just before
                ' redirecting, so it is shown on the next page.
                Dim sMessage As String = Convert.ToString(ew_Session("Travel_System_Centralized_Success_Message"))
                AspNetMaker9_Travel_System_Centralized.ew_AddMessage(sMessage, v)
                ew_Session("Travel_System_Centralized_Success_Message") = sMessage
            End Set
        End Property

        ' Show Message
        Public Sub ShowMessage()
            Dim sErrorMessage As String

            ' Message
            Dim sMessage As String = Message
            ' The hook receives the text ByRef and may change or blank it; the emptiness test that
            ' follows sees the result, so a blanked message is neither written nor cleared.
            Message_Showing(sMessage, "")
            If ew_NotEmpty(sMessage) Then
                ew_Write("<p class=""ewMessage"">" & sMessage & "</p>")
                ' Clearing the session key after writing makes each message appear once; a message
                ' that was never written stays stored for a later page.
                ew_Session("Travel_System_Centralized_Message") = "" ' Clear message in Session
            End If

            ' Success message
            Dim sSuccessMessage As String = SuccessMessage
            Message_Showing(sSuccessMessage, "success")
            If ew_NotEmpty(sSuccessMessage) Then
                ew_Write("<p class=""ewSuccessMessage"">" & sSuccessMessage & "</p>")
                ew_Session("Travel_System_Centralized_Success_Message") = "" ' Clear message in Session
            End If

            ' Failure message
            sErrorMessage = FailureMessage
            Message_Showing(sErrorMessage, "failure")
            If ew_NotEmpty(sErrorMessage) Then
                ew_Write("<p class=""ewErrorMessage"">" & sErrorMessage & "</p>")
                ew_Session("Travel_System_Centralized_Failure_Message") = "" ' Clear message in Session
            End If
        End Sub

        ' Page URL
        Public ReadOnly Property PageUrl() As String
            Get
                ' The URL always ends in "?" or "&", so callers can append "name=value" directly;
                ' with tokens on, the result is the current page followed by "?t=", the TableVar
                ' and "&".
                Dim sUrl As String = ew_CurrentPage() & "?"
                If SocialNetwork.UseTokenInUrl Then sUrl = sUrl & "t=" & SocialNetwork.TableVar & "&"
                Return sUrl
            End Get
        End Property

        ' Show Page Header
        Public Sub ShowPageHeader()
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

        ' Validate Page request
        Public Function IsPageRequest() As Boolean
            ' With tokens off, every request counts as valid. With tokens on, the form's "t" is
            ' checked first and a non-empty query-string "t" overrides it; if neither is present
            ' the result stays False.
            If (SocialNetwork.UseTokenInUrl) Then
                Dim bValidRequest As Boolean = False
                If (ObjForm IsNot Nothing) Then
                    bValidRequest = (SocialNetwork.TableVar = ObjForm.GetValue("t"))
                End If
                If (ew_Get("t") <> "") Then
                    bValidRequest = (SocialNetwork.TableVar = ew_Get("t"))
                End If
                Return bValidRequest
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' TotalRecs is set by LoadRecordset, where -1 means the count could not be found; RecKeys
        ''' holds the keys Page_Main reads at its start.
        ''' </summary>
        Public TotalRecs As Integer
        Public RecCnt As Integer
        Public RecKeys As ArrayList
        Public Recordset As SqlDataReader

        ' Reference to the host page
        Public ReadOnly Property AspNetPage() As SocialNetworkdelete
            Get
                ' m_ParentPage holds the host page passed to the constructor, so this cast only
                ' works when that host is a SocialNetworkdelete.
                Return DirectCast(m_ParentPage, SocialNetworkdelete)
            End Get
        End Property

        ' Reference to the Table object
        Public Property SocialNetwork() As AspNetMaker9_Travel_System_Centralized.cSocialNetwork
            Get
                ' Table objects live on the parent page, so they are shared with the host page
                ' rather than held by this object.
                Return Me.ParentPage.SocialNetwork
            End Get
            Set(ByVal v As AspNetMaker9_Travel_System_Centralized.cSocialNetwork)
                Me.ParentPage.SocialNetwork = v
            End Set
        End Property

        ' Reference to the Table object
        Public Property Users() As AspNetMaker9_Travel_System_Centralized.cUsers
            Get
                Return Me.ParentPage.Users
            End Get
            Set(ByVal v As AspNetMaker9_Travel_System_Centralized.cUsers)
                Me.ParentPage.Users = v
            End Set
        End Property

        ' Constructor
        Public Sub New(ByRef APage As AspNetMaker9_Travel_System_Centralized)
            ' The parent must be set before anything else, because the SocialNetwork and Users
            ' properties read and write through ParentPage.
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "delete"
            m_PageObjName = "SocialNetwork_delete"
            m_PageObjTypeName = "cSocialNetwork_delete"

            ' Language object
            If (Language Is Nothing) Then
                ' Language and table objects are created only when absent, so any instance the
                ' host page already has is reused.
                Language = New AspNetMaker9_Travel_System_Centralized.cLanguage(Me)
            End If

            ' Table object (SocialNetwork)
            If (SocialNetwork Is Nothing) Then
                SocialNetwork = New AspNetMaker9_Travel_System_Centralized.cSocialNetwork(Me)
            End If

            ' Table object (Users)
            If (Users Is Nothing) Then
                Users = New AspNetMaker9_Travel_System_Centralized.cUsers(Me)
            End If

            ' Table name (for backward compatibility only)
            m_TableName = "SocialNetwork"

            ' Initialize table object
            m_Table = SocialNetwork
            ' CurrentTable is pointed at the SocialNetwork table so later shared code acts on it.
            CurrentTable = SocialNetwork

            ' Open connection
            If Conn Is Nothing Then
                ' The connection is also created only when missing; Page_Terminate disposes it at
                ' the end of the request.
                Conn = New AspNetMaker9_Travel_System_Centralized.cConnection
            End If
        End Sub

        ' Initialize page object
        Public Sub Page_Init()

            ' Security
            Security = New AspNetMaker9_Travel_System_Centralized.cAdvancedSecurity(Me)
            ' An automatic login is tried first; if the user is still not logged in, the last URL
            ' is saved so login can return here.
            If (Not Security.IsLoggedIn()) Then Security.AutoLogin()
            If (Not Security.IsLoggedIn()) Then
                Security.SaveLastUrl()
                ' Page_Terminate with a URL ends in Response.Redirect, which stops the current
                ' response, so the steps below run only for a logged-in user.
                Page_Terminate("login.aspx")
            End If
            Security.TablePermission_Loading()
            ' Permissions are loaded for this table before CanDelete is read; the login test is
            ' repeated because loading can change the session's state.
            Security.LoadCurrentUserLevel(TableName)
            Security.TablePermission_Loaded()
            If (Not Security.IsLoggedIn()) Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            If (Not Security.CanDelete) Then
                Security.SaveLastUrl()
                ' Users without delete permission are sent back to the list page instead of the
                ' login page, with the URL saved first.
                Page_Terminate("SocialNetworklist.aspx")
            End If
            Security.UserID_Loading()
            ' The user ID is loaded only for a logged-in user, between the two user-ID events.
            If Security.IsLoggedIn() Then Security.LoadUserID()
            Security.UserID_Loaded()

            ' Common Page Loading event (in userfn*.vb)
            ParentPage.Page_Loading()

            ' The page's own Page_Load hook runs last, after security and the common loading
            ' event.
            Page_Load()
        End Sub

        ' Page terminate
        Public Sub Dispose() _
            Implements IDisposable.Dispose
            Page_Terminate("")
        End Sub

        ' Page Unload
        Public Sub Page_Terminate(ByVal url As String)
            ' Order matters: the unload hooks run first, then the redirect hook may change the
            ' target URL, and only after that are the connection and tables disposed.
            Page_Unload()

            ' Global Page Unloaded event (in userfn*.vb)
            ParentPage.Page_Unloaded()

            Dim sRedirectUrl As String = url
            Page_Redirecting(sRedirectUrl)

            ' Close Connection
            Conn.Dispose()
            SocialNetwork.Dispose()
            Users.Dispose()

            ' Go to URL if specified
            If ew_NotEmpty(sRedirectUrl) Then
                HttpContext.Current.Response.Clear()
                ' Response.Redirect ends the response here; when the URL is empty the method just
                ' returns after cleanup.
                HttpContext.Current.Response.Redirect(sRedirectUrl)
            End If
            Return
        End Sub

        ' 
        '  Page main processing
        ' 
        Public Sub Page_Main()
            ' Key values come from the request through the table object; an empty key filter means
            ' no valid record was named.
            RecKeys = SocialNetwork.GetRecordKeys() ' Get record keys
            ' Load Key Parameters

            Dim sKey As String = SocialNetwork.GetKeyFilter()

            If ew_Empty(sKey) Then
                Page_Terminate("SocialNetworklist.aspx") ' Invalid key, exit
            End If

            ' Set up filter (Sql Where Clause) and get Return Sql
            ' Sql constructor in SocialNetwork class, SocialNetworkinfo.vb

            SocialNetwork.CurrentFilter = sKey

            ' A posted a_delete value sets the action; a first visit has none and defaults to "I",
            ' which only displays the records.
            If ew_Post("a_delete") <> "" Then
                SocialNetwork.CurrentAction = ew_Post("a_delete") ' Get delete action
            Else
                SocialNetwork.CurrentAction = "I" ' Display record
            End If
            Select Case SocialNetwork.CurrentAction
                ' Only "D" changes data; on success the success text is stored in session and the
                ' user goes to ReturnUrl, while on failure FailureMessage is set and the page
                ' stays to show it.
                Case "D" ' Delete
                    SocialNetwork.SendEmail = True ' Send email on delete success
                    If (DeleteRows()) Then ' Delete rows
                        SuccessMessage = Language.Phrase("DeleteSuccess") ' Set up success message
                        Page_Terminate(SocialNetwork.ReturnUrl) ' Return to caller
                    End If
            End Select

        End Sub

        ' Load recordset
        Public Function LoadRecordset() As SqlDataReader

            ' Call Recordset Selecting event
            SocialNetwork.Recordset_Selecting(SocialNetwork.CurrentFilter)

            ' Load list page SQL
            Dim sSql As String = SocialNetwork.ListSQL

            ' Load total count
            TotalRecs = -1
            ' The count query is tried first; any exception leaves TotalRecs at -1 instead of
            ' failing the page.
            Try
                Dim sCountSql As String = SocialNetwork.SelectCountSQL
                If EW_DEBUG_ENABLED Then ew_SetDebugMsg(sCountSql)
                TotalRecs = Me.Conn.ExecuteScalar(sCountSql)
            Catch
                TotalRecs = -1 ' Unable to get count, set to -1
            End Try
            Dim rs As SqlDataReader = Me.Conn.GetDataReader(sSql)
            ' Fallback count: a data reader is forward-only, so counting its rows uses it up and
            ' it must be closed and opened again. Example: the count query throws and three rows
            ' match, so TotalRecs becomes 3 and a fresh reader is returned. With no rows,
            ' TotalRecs stays -1.
            If TotalRecs < 0 AndAlso rs IsNot Nothing AndAlso rs.HasRows Then
                TotalRecs = 0
                Do While rs.Read
                    TotalRecs += 1
                Loop
                rs.Close()

                ' Reopen datareader
                rs = Me.Conn.GetDataReader(sSql)
            End If

            ' Call Recordset Selected event
            SocialNetwork.Recordset_Selected(rs)
            Return rs
        End Function

        ' Load row based on key values
        Public Function LoadRow() As Boolean
            Dim dr As SqlDataReader = Nothing

            ' Call Row Selecting event
            Dim sFilter As String = SocialNetwork.KeyFilter
            ' Row_Selecting takes the key filter ByRef and may change it before it becomes
            ' CurrentFilter and the SQL is built.
            SocialNetwork.Row_Selecting(sFilter)

            ' Load SQL based on filter
            SocialNetwork.CurrentFilter = sFilter
            Dim sSql As String = SocialNetwork.SQL
            Try
                dr = Me.Conn.GetTempDataReader(sSql) ' Recordset
                ' Only the first matching row is loaded; no row gives False with nothing loaded.
                If Not dr.Read() Then Return False
                LoadRowValues(dr) ' Load row values
                Return True
            Catch
                If EW_DEBUG_ENABLED Then
                    ' Debug builds rethrow the error, others just report False; either way Finally
                    ' closes the temporary reader.
                    Throw
                Else
                    Return False
                End If
            Finally
                Me.Conn.CloseTempDataReader()
            End Try
        End Function

        ' Load row values from recordset
        Public Sub LoadRowValues(ByRef dr As SqlDataReader)
            ' A missing reader leaves all field values unchanged, and Row_Selected is not raised.
            If dr Is Nothing Then Exit Sub
            Dim orow As System.Collections.Specialized.OrderedDictionary = Me.Conn.GetRow(dr)

            ' Call Row Selected event
            SocialNetwork.Row_Selected(orow)
            SocialNetwork.SocialNetworkID.DbValue = orow("SocialNetworkID")
            SocialNetwork.SocialNetworkName.DbValue = orow("SocialNetworkName")
            ' The icon column goes to the upload helper's DbValue; RenderRow and the link use this
            ' to tell whether an icon file exists.
            SocialNetwork.SocialNetworkIcon.Upload.DbValue = orow("SocialNetworkIcon")
            SocialNetwork.UserID_Add.DbValue = orow("UserID_Add")
            SocialNetwork.Date_Add.DbValue = orow("Date_Add")
            SocialNetwork.UserID_Edit.DbValue = orow("UserID_Edit")
            SocialNetwork.Date_Edit.DbValue = orow("Date_Edit")
        End Sub

        ' Render row values based on field settings
        Public Sub RenderRow()

            ' Call Row Rendering event
            SocialNetwork.Row_Rendering()

            '   
            '  Render view codes
            '   

            If SocialNetwork.RowType = EW_ROWTYPE_VIEW Then ' View row

                ' SocialNetworkName
                SocialNetwork.SocialNetworkName.ViewValue = SocialNetwork.SocialNetworkName.CurrentValue
                ' Only view rows are rendered; other row types skip straight to the Row_Rendered
                ' event.
                SocialNetwork.SocialNetworkName.ViewCustomAttributes = ""

                ' SocialNetworkIcon
                If Not IsDBNull(SocialNetwork.SocialNetworkIcon.Upload.DbValue) Then
                    SocialNetwork.SocialNetworkIcon.ViewValue = SocialNetwork.SocialNetworkIcon.Upload.DbValue
                Else
                    SocialNetwork.SocialNetworkIcon.ViewValue = ""
                End If
                SocialNetwork.SocialNetworkIcon.ViewCustomAttributes = ""

                ' UserID_Add
                If ew_NotEmpty(SocialNetwork.UserID_Add.CurrentValue) Then
                    ' Turns the stored user ID into a display name: for an ID of 5 the query
                    ' becomes SELECT [FullName] FROM [dbo].[Users] WHERE ([UserID] = 5). The
                    ' WHERE-building steps only add the clause when the filter text is not empty.
                    sFilterWrk = "[UserID] = " & ew_AdjustSql(SocialNetwork.UserID_Add.CurrentValue) & ""
                    sSqlWrk = "SELECT [FullName] FROM [dbo].[Users]"
                    sWhereWrk = ""
                    If sFilterWrk <> "" Then
                        If sWhereWrk <> "" Then
                            sWhereWrk = sWhereWrk & " AND "
                        End If
                        sWhereWrk = sWhereWrk & "(" & sFilterWrk & ")"
                    End If
                    If sWhereWrk <> "" Then
                        sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
                    End If
                    drWrk = Me.Conn.GetTempDataReader(sSqlWrk)
                    If (drWrk.Read()) Then
                        SocialNetwork.UserID_Add.ViewValue = drWrk("FullName")
                    Else
                        ' When no user matches, the raw ID is shown instead of a name.
                        SocialNetwork.UserID_Add.ViewValue = SocialNetwork.UserID_Add.CurrentValue
                    End If
                    Me.Conn.CloseTempDataReader()
                Else
                    ' An empty creator ID is shown as a database null, and no lookup runs.
                    SocialNetwork.UserID_Add.ViewValue = System.DBNull.Value
                End If
                SocialNetwork.UserID_Add.ViewCustomAttributes = ""

                ' Date_Add
                SocialNetwork.Date_Add.ViewValue = SocialNetwork.Date_Add.CurrentValue
                SocialNetwork.Date_Add.ViewValue = ew_FormatDateTime(SocialNetwork.Date_Add.ViewValue, 11)
                SocialNetwork.Date_Add.ViewCustomAttributes = ""

                ' UserID_Edit
                If ew_NotEmpty(SocialNetwork.UserID_Edit.CurrentValue) Then
                    ' Same lookup for the last editor's ID, reusing the shared work fields.
                    sFilterWrk = "[UserID] = " & ew_AdjustSql(SocialNetwork.UserID_Edit.CurrentValue) & ""
                    sSqlWrk = "SELECT [FullName] FROM [dbo].[Users]"
                    sWhereWrk = ""
                    If sFilterWrk <> "" Then
                        If sWhereWrk <> "" Then
                            sWhereWrk = sWhereWrk & " AND "
                        End If
                        sWhereWrk = sWhereWrk & "(" & sFilterWrk & ")"
                    End If
                    If sWhereWrk <> "" Then
                        sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
                    End If
                    drWrk = Me.Conn.GetTempDataReader(sSqlWrk)
                    If (drWrk.Read()) Then
                        SocialNetwork.UserID_Edit.ViewValue = drWrk("FullName")
                    Else
                        SocialNetwork.UserID_Edit.ViewValue = SocialNetwork.UserID_Edit.CurrentValue
                    End If
                    Me.Conn.CloseTempDataReader()
                Else
                    SocialNetwork.UserID_Edit.ViewValue = System.DBNull.Value
                End If
                SocialNetwork.UserID_Edit.ViewCustomAttributes = ""

                ' Date_Edit
                SocialNetwork.Date_Edit.ViewValue = SocialNetwork.Date_Edit.CurrentValue
                SocialNetwork.Date_Edit.ViewValue = ew_FormatDateTime(SocialNetwork.Date_Edit.ViewValue, 11)
                SocialNetwork.Date_Edit.ViewCustomAttributes = ""

                '   
                '  View refer script
                '   

                ' SocialNetworkName
                SocialNetwork.SocialNetworkName.LinkCustomAttributes = ""
                If Not IsDBNull(SocialNetwork.SocialNetworkIcon.Upload.DbValue) Then
                    ' When an icon exists, the name links to the icon file: the upload path plus
                    ' the icon's view value, or its current value if the view value is empty. It
                    ' opens in a new window and becomes a full URL when exporting.
                    SocialNetwork.SocialNetworkName.HrefValue = ew_UploadPathEx(False, SocialNetwork.SocialNetworkIcon.UploadPath) & IIf(ew_NotEmpty(SocialNetwork.SocialNetworkIcon.ViewValue), Convert.ToString(SocialNetwork.SocialNetworkIcon.ViewValue), Convert.ToString(SocialNetwork.SocialNetworkIcon.CurrentValue)) ' Add prefix/suffix
                    SocialNetwork.SocialNetworkName.LinkAttrs.Item("target") = "_blank" ' Add target
                    If SocialNetwork.Export <> "" Then SocialNetwork.SocialNetworkName.HrefValue = ew_ConvertFullUrl(Convert.ToString(SocialNetwork.SocialNetworkName.HrefValue))
                Else
                    ' Without an icon, the name gets no link.
                    SocialNetwork.SocialNetworkName.HrefValue = ""
                End If
                SocialNetwork.SocialNetworkName.TooltipValue = ""
            End If

            ' Call Row Rendered event
            If SocialNetwork.RowType <> EW_ROWTYPE_AGGREGATEINIT Then
                SocialNetwork.Row_Rendered()
            End If
        End Sub

        ' Delete records based on current filter
        Public Function DeleteRows() As Boolean
            Dim bDeleteRows As Boolean = True
            Dim sKey As String = ""
            Dim dr As SqlDataReader = Nothing, dr2 As SqlDataReader = Nothing
            Try
                ' The rows to delete are whatever the table's SQL returns for the CurrentFilter
                ' set in Page_Main.
                Dim sSql As String = SocialNetwork.SQL
                dr = Me.Conn.GetDataReader(sSql)
                ' A missing reader gives False with no failure message; a reader with no rows sets
                ' the "NoRecord" message and is closed first.
                If dr Is Nothing Then Return False
                If Not dr.HasRows Then
                    FailureMessage = Language.Phrase("NoRecord")
                    dr.Close()
                    dr.Dispose()
                    Return False
                End If
            Catch ex As Exception
                ' Debug builds rethrow; otherwise the exception text becomes the failure message.
                If EW_DEBUG_ENABLED Then
                    Throw
                Else
                    FailureMessage = ex.Message
                    Return False
                End If
            End Try
            ' Delete permission is checked again here, after the rows are found and before any
            ' change.
            If Not Security.CanDelete Then
                FailureMessage = Language.Phrase("NoDeletePermission") ' No delete permission
                Return False
            End If

            ' Clone old rows
            Dim rsold As ArrayList = Me.Conn.GetRows(dr)

            ' Close dr
            dr.Close()
            dr.Dispose()

            ' Clean upload path if any
            Dim orow As System.Collections.Specialized.OrderedDictionary

            ' Begin transaction
            Me.Conn.BeginTrans()

            ' Call row deleting event
            If bDeleteRows Then
                ' Every row must pass Row_Deleting; the first False stops the loop and cancels the
                ' whole batch before anything is deleted.
                For Each orow In rsold
                    bDeleteRows = SocialNetwork.Row_Deleting(orow)
                    If Not bDeleteRows Then Exit For
                Next
            End If
            If bDeleteRows Then
                sKey = ""
                For Each orow In rsold
                    Dim sThisKey As String = ""
                    If ew_NotEmpty(sThisKey) Then sThisKey &= ","
                    ' sThisKey starts empty on each pass, so it holds just this row's ID; sKey
                    ' gathers them, for example "4, 9" after rows 4 and 9.
                    sThisKey &= Convert.ToString(orow("SocialNetworkID"))
                    If ew_NotEmpty(orow("SocialNetworkIcon")) Then
                        ' The stored icon file is deleted from the upload folder before its row is
                        ' deleted.
                        ew_DeleteFile(ew_UploadPathEx(True, SocialNetwork.SocialNetworkIcon.UploadPath) & orow("SocialNetworkIcon"))
                    End If
                    Try
                        SocialNetwork.Delete(orow)
                    Catch ex As Exception
                        If EW_DEBUG_ENABLED Then
                            Throw
                        Else
                            FailureMessage = ex.Message
                            ' A failed delete ends the loop, and the rollback below undoes the row
                            ' deletes made earlier in this transaction.
                            bDeleteRows = False ' Roll back the rows already deleted
                            Exit For
                        End If
                    End Try
                    If ew_NotEmpty(sKey) Then sKey &= ", "
                    sKey &= sThisKey
                Next
            Else

                ' Set up error message
                If ew_NotEmpty(SocialNetwork.CancelMessage) Then
                    FailureMessage = SocialNetwork.CancelMessage
                    ' The cancel text is cleared once copied, so it cannot carry over to a later
                    ' operation; without one, a generic "DeleteCancelled" phrase is used.
                    SocialNetwork.CancelMessage = ""
                Else
                    FailureMessage = Language.Phrase("DeleteCancelled")
                End If
            End If
            If bDeleteRows Then
                ' Row_Deleted runs only after a successful commit, once for each copied row, so it
                ' never sees rows that were rolled back.
                Me.Conn.CommitTrans() ' Commit the changes

                ' Call Row Deleted event
                For Each orow In rsold
                    SocialNetwork.Row_Deleted(orow)
                Next
            Else
                Me.Conn.RollbackTrans() ' Rollback changes
            End If
            ' The result decides whether Page_Main sets a success message and redirects.
            Return bDeleteRows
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

Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.Data.Common
Imports System.Globalization
Imports System.Text

Partial Public Class AspNetMaker9_Travel_System_Centralized

    '
    ' Table base class: what all the table objects share
    '
    Public Class cTable
        ''' <summary>
        ''' The page supplies the shared connection (Conn) used by Insert, Update and Delete, and
        ''' the Language used for captions.
        ''' </summary>
        Protected m_Page As AspNetMakerPage
        Protected m_TableVar As String
        ''' <summary>
        ''' This field is the one that KeyFilter, KeyUrl, Update and Delete use; each derived table
        ''' sets it in its constructor.
        ''' </summary>
        Protected m_KeyField As cField ' Key field (single numeric identity key)
        ''' <summary>
        ''' Holds every field created through AddField, in the order it was created; ResetAttrs and
        ''' SetupFieldTitles loop over this list.
        ''' </summary>
        Private m_Fields As New List(Of cField)

        Public RowType As Integer
        Public RowAttrs As New cAttributes
        Public CssClass As String = ""
        Public TableCustomInnerHtml As String = ""
        Public CurrentFilter As String = ""
        Public CurrentAction As String = ""
        Public CurrentOrder As String = ""
        Public CurrentOrderType As String = ""
        Public Export As String = ""
        Public ExportAll As Boolean = True
        Public ExportReturnUrl As String = ""
        Public GridAddRowCount As Integer = 5
        Public AllowAddDeleteRow As Boolean = True
        Public EventCancelled As Boolean = False
        Public SendEmail As Boolean = False
        Public CancelMessage As String = ""
        Public UseTokenInUrl As Boolean = False
        ''' <summary>
        ''' ListOrderBy uses this only while SessionOrderBy is empty; SQL always uses it.
        ''' </summary>
        Public SqlOrderBy As String = "" ' Default ORDER BY (used when no sort is saved)

        Public Sub New(ByVal APage As AspNetMakerPage, ByVal TblVar As String)
            m_Page = APage
            m_TableVar = TblVar
        End Sub

        ' Add a field (column name defaults to the field variable)
        Protected Function AddField(ByVal FldVar As String, Optional ByVal FldName As String = Nothing) As cField
            ' The column name falls back to the variable name, so AddField("zUpload", "Upload")
            ' gives FldVar zUpload and FldName Upload, while AddField("Title") gives Title for
            ' both.
            Dim fld As New cField(Me, FldVar, IIf(FldName Is Nothing, FldVar, FldName))
            m_Fields.Add(fld)
            Return fld
        End Function

        Public ReadOnly Property TableVar() As String
            Get
                Return m_TableVar
            End Get
        End Property

        Public ReadOnly Property TableName() As String
            Get
                ' TableName returns the same value as TableVar, so the table variable is also the
                ' name placed in [dbo].[...] in every generated statement.
                Return m_TableVar
            End Get
        End Property

        Friend ReadOnly Property Language() As cLanguage
            Get
                Return m_Page.Language
            End Get
        End Property

        Public ReadOnly Property TableCaption() As String
            Get
                ' cLanguage.Value returns "" when the language file has no matching phrase, so a
                ' missing caption renders as an empty string.
                Return Language.TablePhrase(TableVar, "TblCaption")
            End Get
        End Property

        ' Row attributes (class from CssClass, then RowAttrs)
        Public ReadOnly Property RowAttributes() As String
            Get
                Dim s As String = ""
                ' CssClass is inserted without encoding, while RowAttrs encodes its values;
                ' CssClass "odd" plus RowAttrs("title") = "a" gives ' class="odd" title="a"'.
                If CssClass <> "" Then s = " class=""" & CssClass & """"
                Return s & RowAttrs.ToString()
            End Get
        End Property

        ' Reset row and field attributes
        Public Sub ResetAttrs()
            CssClass = ""
            ' Rendering a new row starts from a clean state because the row's own attributes and
            ' each field's attributes are cleared together.
            RowAttrs.Clear()
            For Each fld As cField In m_Fields
                fld.ResetAttrs()
            Next
        End Sub

        ' Field titles (edit attribute "title") from the language file
        Public Sub SetupFieldTitles()
            For Each fld As cField In m_Fields
                fld.FldTitle = Language.FieldPhrase(TableVar, fld.FldVar, "FldTitle")
            Next
        End Sub

        '
        ' SQL
        '
        Private ReadOnly Property SqlSelect() As String
            Get
                Return "SELECT * FROM [dbo].[" & TableName & "]"
            End Get
        End Property

        ' Order by in use: the saved sort, else the default
        Private ReadOnly Property ListOrderBy() As String
            Get
                ' A sort saved by UpdateSort overrides the default; clearing SessionOrderBy brings
                ' SqlOrderBy back into use.
                If SessionOrderBy <> "" Then Return SessionOrderBy
                Return SqlOrderBy
            End Get
        End Property

        Private Function BuildSql(ByVal sSelect As String, ByVal sWhere As String, ByVal sOrderBy As String) As String
            Dim sSql As String = sSelect
            ' Empty parts are left out, so BuildSql(sel, "", "") returns only sel, and a filter
            ' alone gives "sel WHERE filter".
            If sWhere <> "" Then sSql &= " WHERE " & sWhere
            If sOrderBy <> "" Then sSql &= " ORDER BY " & sOrderBy
            Return sSql
        End Function

        ' Where clause of the list (session where and current filter)
        Private ReadOnly Property ListWhere() As String
            Get
                Dim sWhere As String = SessionWhere
                ' CurrentFilter is merged into the saved session where through ew_AddFilter, so
                ' ListSQL and SelectCountSQL both apply the same condition.
                ew_AddFilter(sWhere, CurrentFilter)
                Return sWhere
            End Get
        End Property

        ' SQL of the current filter (one record by key)
        Public ReadOnly Property SQL() As String
            Get
                ' Unlike ListSQL, this ignores SessionWhere and the saved sort, using only
                ' CurrentFilter and the default SqlOrderBy.
                Return BuildSql(SqlSelect, CurrentFilter, SqlOrderBy)
            End Get
        End Property

        Public ReadOnly Property ListSQL() As String
            Get
                Return BuildSql(SqlSelect, ListWhere, ListOrderBy)
            End Get
        End Property

        Public ReadOnly Property SelectCountSQL() As String
            Get
                ' The count shares ListWhere with ListSQL but has no ORDER BY, so it counts
                ' exactly the rows the list query returns.
                Return BuildSql("SELECT COUNT(*) FROM [dbo].[" & TableName & "]", ListWhere, "")
            End Get
        End Property

        '
        ' Key
        '
        ' Key filter: a non-numeric key matches nothing
        Public ReadOnly Property KeyFilter() As String
            Get
                Dim d As Decimal
                ' TryParse with NumberStyles.Float and the invariant culture accepts surrounding
                ' spaces, a sign, a decimal point and an exponent; "abc", "" or Nothing give
                ' "0=1", which matches no row. Re-rendering the parsed decimal means only a plain
                ' number reaches the SQL, so " 1.5e1 " becomes "[SocialNetworkID] = 15".
                If Not Decimal.TryParse(Convert.ToString(m_KeyField.CurrentValue), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return "0=1"
                Return "[" & m_KeyField.FldName & "] = " & d.ToString(CultureInfo.InvariantCulture)
            End Get
        End Property

        ' Key as URL parameter
        Private ReadOnly Property KeyUrl() As String
            Get
                ' The key value is URL-encoded; a Nothing value gives an empty parameter such as
                ' "SocialNetworkID=".
                Return m_KeyField.FldVar & "=" & HttpUtility.UrlEncode(Convert.ToString(m_KeyField.CurrentValue))
            End Get
        End Property

        Public ReadOnly Property AddUrl() As String
            Get
                Return TableVar & "add.aspx"
            End Get
        End Property

        Public ReadOnly Property ViewUrl() As String
            Get
                ' With TableVar "SocialNetwork" and key 7 this gives
                ' "SocialNetworkview.aspx?SocialNetworkID=7"; the edit, copy and delete URLs
                ' follow the same pattern.
                Return TableVar & "view.aspx?" & KeyUrl
            End Get
        End Property

        Public ReadOnly Property EditUrl() As String
            Get
                Return TableVar & "edit.aspx?" & KeyUrl
            End Get
        End Property

        Public ReadOnly Property CopyUrl() As String
            Get
                ' Copy opens the add page with the source record's key, so it differs from AddUrl
                ' only by that parameter.
                Return TableVar & "add.aspx?" & KeyUrl
            End Get
        End Property

        Public ReadOnly Property DeleteUrl() As String
            Get
                Return TableVar & "delete.aspx?" & KeyUrl
            End Get
        End Property

        Public ReadOnly Property InlineEditUrl() As String
            Get
                ' Inline edit and inline copy post back to the current page, and the a parameter
                ' selects the action.
                Return ew_CurrentPage() & "?a=edit&" & KeyUrl
            End Get
        End Property

        Public ReadOnly Property InlineCopyUrl() As String
            Get
                Return ew_CurrentPage() & "?a=copy&" & KeyUrl
            End Get
        End Property

        '
        ' Session-backed settings ("Travel_System_Centralized_<TableVar>_<name>")
        '
        Friend Property SessionValue(ByVal name As String) As Object
            Get
                ' Values are stored per table within the user's session, for example
                ' "Travel_System_Centralized_SocialNetwork_Where", so two tables never share
                ' settings.
                Return ew_Session("Travel_System_Centralized_" & TableVar & "_" & name)
            End Get
            Set(ByVal value As Object)
                ew_Session("Travel_System_Centralized_" & TableVar & "_" & name) = value
            End Set
        End Property

        Public Property SessionWhere() As String
            Get
                Return Convert.ToString(SessionValue("Where"))
            End Get
            Set(ByVal value As String)
                SessionValue("Where") = value
            End Set
        End Property

        Public Property SessionOrderBy() As String
            Get
                Return Convert.ToString(SessionValue("OrderBy"))
            End Get
            Set(ByVal value As String)
                SessionValue("OrderBy") = value
            End Set
        End Property

        ' Records per page (-1 = all, 0 = not set)
        Public Property RecordsPerPage() As Integer
            Get
                Return ew_ConvertToInt(SessionValue("RecPerPage"))
            End Get
            Set(ByVal value As Integer)
                SessionValue("RecPerPage") = value
            End Set
        End Property

        Public Property StartRecordNumber() As Integer
            Get
                Return ew_ConvertToInt(SessionValue("start"))
            End Get
            Set(ByVal value As Integer)
                SessionValue("start") = value
            End Set
        End Property

        ' Return URL (default: the list page)
        Public Property ReturnUrl() As String
            Get
                Dim s As String = Convert.ToString(SessionValue("ReturnUrl"))
                ' An empty or missing stored URL falls back to the table's list page, for example
                ' "SocialNetworklist.aspx".
                If s <> "" Then Return s
                Return TableVar & "list.aspx"
            End Get
            Set(ByVal value As String)
                SessionValue("ReturnUrl") = value
            End Set
        End Property

        Public Function GetKey(ByVal name As String) As Object
            ' GetKey and SetKey use the same session names as the settings above, so a name such
            ' as "Where" or "OrderBy" reads or overwrites those settings.
            Return SessionValue(name)
        End Function

        Public Sub SetKey(ByVal name As String, ByVal value As Object)
            SessionValue(name) = value
        End Sub

        '
        ' Sort
        '
        ' Update a field's sort from CurrentOrder/CurrentOrderType (ASC/DESC, else toggle)
        Public Sub UpdateSort(ByVal fld As cField)
            If CurrentOrder = fld.FldVar Then
                ' The order type is compared without regard to case, and anything other than ASC
                ' or DESC toggles the stored sort: "ASC" becomes "DESC", while "" or "DESC"
                ' becomes "ASC".
                Dim sSort As String = CurrentOrderType.ToUpper()
                If sSort <> "ASC" AndAlso sSort <> "DESC" Then sSort = IIf(fld.Sort = "ASC", "DESC", "ASC")
                fld.Sort = sSort
                ' Only one sort column is kept, and this ORDER BY text replaces any earlier one.
                SessionOrderBy = "[" & fld.FldName & "] " & sSort
            Else
                ' Clearing every other field's sort means only the ordered field shows a
                ' direction; this relies on UpdateSort being called once for each sortable field.
                fld.Sort = ""
            End If
        End Sub

        ' Sort URL: current page with order=<field var>&ordertype=<next direction> ("" on export)
        Public Function SortUrl(ByVal fld As cField) As String
            If Export <> "" Then Return ""
            ' A field stored as "ASC" links to ordertype=DESC, and an unsorted field links to ASC;
            ' during export no sort link is produced.
            Return ew_CurrentPage() & "?order=" & HttpUtility.UrlEncode(fld.FldVar) & "&ordertype=" & IIf(fld.Sort = "ASC", "DESC", "ASC")
        End Function

        '
        ' Insert/Update/Delete (values as parameters)
        '
        Public Function Insert(ByVal rs As OrderedDictionary) As Integer
            Dim ps As New OrderedDictionary, sCols As String = "", sVals As String = ""
            For Each e As DictionaryEntry In rs
                ' Parameter names are numbered from ps.Count so that @p0, @p1 and so on follow the
                ' order of rs; {Title: "a", CompanyID: 3} gives "([Title],[CompanyID]) VALUES
                ' (@p0,@p1)".
                Dim p As String = "@p" & ps.Count
                sCols &= IIf(sCols = "", "", ",") & "[" & e.Key & "]"
                sVals &= IIf(sVals = "", "", ",") & p
                ps.Add(p, e.Value)
            Next
            ' The result is the affected row count, not the new identity;
            ' cConnection.GetLastInsertId on the same connection reads the identity value.
            Return m_Page.Conn.Execute("INSERT INTO [dbo].[" & TableName & "] (" & sCols & ") VALUES (" & sVals & ")", ps)
        End Function

        ' Update on the key field's current value; returns the affected row count
        Public Function Update(ByVal rs As OrderedDictionary) As Integer
            Dim ps As New OrderedDictionary, sSet As String = ""
            For Each e As DictionaryEntry In rs
                Dim p As String = "@p" & ps.Count
                ' The SET clause keeps the order of rs, for example "[Title] = @p0, [CompanyID] =
                ' @p1".
                sSet &= IIf(sSet = "", "", ", ") & "[" & e.Key & "] = " & p
                ps.Add(p, e.Value)
            Next
            ' The @k0 name cannot clash with the @pN names, and the WHERE clause uses the key
            ' field's CurrentValue, which must already point at the target row.
            ps.Add("@k0", m_KeyField.CurrentValue)
            Return m_Page.Conn.Execute("UPDATE [dbo].[" & TableName & "] SET " & sSet & " WHERE [" & m_KeyField.FldName & "] = @k0", ps)
        End Function

        ' Delete the row by its key
        Public Function Delete(ByVal row As OrderedDictionary) As Integer
            Dim ps As New OrderedDictionary
            ' Delete takes the key from the row by its column name rather than from CurrentValue,
            ' so the row must contain the key column, as a row from cConnection.GetRow does.
            ps.Add("@k0", row(m_KeyField.FldName))
            Return m_Page.Conn.Execute("DELETE FROM [dbo].[" & TableName & "] WHERE [" & m_KeyField.FldName & "] = @k0", ps)
        End Function

        ' Nothing is held open by a table object
        Public Sub Dispose()
        End Sub

        '
        ' Row events
        '
        Public Sub Recordset_Selecting(ByRef filter As String)
        End Sub

        ''' <summary>
        ''' These event hooks do nothing here, and the Boolean ones always return True.
        ''' </summary>
        Public Sub Recordset_Selected(ByVal rs As DbDataReader)
        End Sub

        Public Sub Row_Selecting(ByRef filter As String)
        End Sub

        Public Sub Row_Selected(ByVal row As OrderedDictionary)
        End Sub

        Public Sub Row_Rendering()
        End Sub

        Public Sub Row_Rendered()
        End Sub

        Public Function Row_Inserting(ByVal rsold As OrderedDictionary, ByVal rsnew As OrderedDictionary) As Boolean
            Return True
        End Function

        Public Sub Row_Inserted(ByVal rsold As OrderedDictionary, ByVal rsnew As OrderedDictionary)
        End Sub

        Public Function Row_Updating(ByVal rsold As OrderedDictionary, ByVal rsnew As OrderedDictionary) As Boolean
            Return True
        End Function

        Public Sub Row_Updated(ByVal rsold As OrderedDictionary, ByVal rsnew As OrderedDictionary)
        End Sub

        Public Function Row_Deleting(ByVal row As OrderedDictionary) As Boolean
            Return True
        End Function

        Public Sub Row_Deleted(ByVal row As OrderedDictionary)
        End Sub
    End Class

    '
    ' Field class
    '
    Public Class cField
        Private m_Table As cTable
        Public FldVar As String ' Field variable (x_<FldVar> in forms)
        Public FldName As String ' Column name
        ''' <summary>
        ''' KeyFilter, KeyUrl and Update read this value; it can be set directly or through DbValue,
        ''' FormValue or QueryStringValue.
        ''' </summary>
        Public CurrentValue As Object
        Public OldValue As Object
        Public ViewValue As Object
        Public EditValue As Object
        Public FldIsDetailKey As Boolean = False
        Public Visible As Boolean = True
        Public [ReadOnly] As Boolean = False
        Public CustomMsg As String = ""
        Public FldTitle As String = ""
        Public ViewCustomAttributes As String = ""
        Public EditCustomAttributes As String = ""
        Public LinkCustomAttributes As String = ""
        Public CellCssStyle As String = ""
        Public LinkAttrs As New cAttributes
        Public HrefValue As String = ""
        Public TooltipValue As String = ""
        Public Upload As New cUpload
        ''' <summary>
        ''' The table constructors set this to a folder path, for example "uploads/".
        ''' </summary>
        Public UploadPath As String = ""
        Private m_DbValue As Object
        Private m_FormValue As String
        Private m_QueryStringValue As String

        Public Sub New(ByVal tbl As cTable, ByVal sFldVar As String, ByVal sFldName As String)
            m_Table = tbl
            FldVar = sFldVar
            FldName = sFldName
        End Sub

        ' Setting DbValue, FormValue or QueryStringValue also sets CurrentValue
        Public Property DbValue() As Object
            Get
                Return m_DbValue
            End Get
            Set(ByVal value As Object)
                m_DbValue = value
                ' Each of the three setters overwrites CurrentValue, so whichever one ran last
                ' determines it, while the other backing values stay as they were.
                CurrentValue = value
            End Set
        End Property

        Public Property FormValue() As String
            Get
                Return m_FormValue
            End Get
            Set(ByVal value As String)
                m_FormValue = value
                CurrentValue = value
            End Set
        End Property

        Public Property QueryStringValue() As String
            Get
                Return m_QueryStringValue
            End Get
            Set(ByVal value As String)
                m_QueryStringValue = value
                CurrentValue = value
            End Set
        End Property

        ' Sort ("ASC", "DESC" or ""), kept in Session
        Public Property Sort() As String
            Get
                ' The sort is kept in the session under the table's prefix, for example
                ' "..._SocialNetwork_Sort_Title", so it persists across requests.
                Return Convert.ToString(m_Table.SessionValue("Sort_" & FldVar))
            End Get
            Set(ByVal value As String)
                m_Table.SessionValue("Sort_" & FldVar) = value
            End Set
        End Property

        ' View value for lists (empty shows a non-breaking space)
        Public ReadOnly Property ListViewValue() As Object
            Get
                ' Both Nothing and "" render as &nbsp;, so an empty list cell still has content.
                If Convert.ToString(ViewValue) = "" Then Return "&nbsp;"
                Return ViewValue
            End Get
        End Property

        Public ReadOnly Property FldCaption() As String
            Get
                Return m_Table.Language.FieldPhrase(m_Table.TableVar, FldVar, "FldCaption")
            End Get
        End Property

        Public ReadOnly Property FldErrMsg() As String
            Get
                Return m_Table.Language.FieldPhrase(m_Table.TableVar, FldVar, "FldErrMsg")
            End Get
        End Property

        ' Tag caption (1 = yes, 2 = no); "" if the language file has none
        Public ReadOnly Property FldTagCaption(ByVal i As Integer) As String
            Get
                ' Passing i = 1 looks up the phrase id "FldTagCaption1".
                Return m_Table.Language.FieldPhrase(m_Table.TableVar, FldVar, "FldTagCaption" & i)
            End Get
        End Property

        Private Shared Function Attr(ByVal name As String, ByVal value As String) As String
            ' An empty value leaves the attribute out entirely instead of writing name="".
            If value = "" Then Return ""
            Return " " & name & "=""" & HttpUtility.HtmlAttributeEncode(value) & """"
        End Function

        Private Shared Function Custom(ByVal s As String) As String
            If s = "" Then Return ""
            ' Custom attribute text is inserted as raw markup, only trimmed and given a leading
            ' space.
            Return " " & s.Trim()
        End Function

        Public ReadOnly Property CellAttributes() As String
            Get
                Return Attr("style", CellCssStyle)
            End Get
        End Property

        Public ReadOnly Property ViewAttributes() As String
            Get
                Return Attr("title", TooltipValue) & Custom(ViewCustomAttributes)
            End Get
        End Property

        Public ReadOnly Property EditAttributes() As String
            Get
                Return Attr("title", FldTitle) & Custom(EditCustomAttributes)
            End Get
        End Property

        ' Link attributes ("" when there is no link)
        Public ReadOnly Property LinkAttributes() As String
            Get
                ' Without an HrefValue, the LinkAttrs and custom link attributes are dropped as
                ' well.
                If Convert.ToString(HrefValue) = "" Then Return ""
                Return Attr("href", HrefValue) & LinkAttrs.ToString() & Custom(LinkCustomAttributes)
            End Get
        End Property

        ' Reset the per-row attributes
        Public Sub ResetAttrs()
            ViewCustomAttributes = ""
            EditCustomAttributes = ""
            LinkCustomAttributes = ""
            CellCssStyle = ""
            LinkAttrs.Clear()
        End Sub

        ' Put value (default if empty) into rs(column) unless skipped
        Public Sub SetDbValue(ByVal rs As OrderedDictionary, ByVal value As Object, ByVal [default] As Object, ByVal skip As Boolean)
            If skip Then Exit Sub
            ' Nothing, DBNull or a blank string is replaced by the default, so "  " with default
            ' DBNull.Value stores DBNull.Value; non-string values such as 0 are kept as they are.
            If value Is Nothing OrElse IsDBNull(value) OrElse (TypeOf value Is String AndAlso CStr(value).Trim() = "") Then value = [default]
            ' The dictionary key is the column name, which Insert and Update then use as the
            ' bracketed column; with skip set, the column is left out of the statement.
            rs(FldName) = value
        End Sub
    End Class

    '
    ' Upload object of a field
    '
    Public Class cUpload
        Public DbValue As Object = DBNull.Value
    End Class

    '
    ' Attributes (name/value pairs written as  name="value")
    '
    Public Class cAttributes
        Private m_Items As New OrderedDictionary

        Default Public Property Item(ByVal name As String) As String
            Get
                ' A name that was never set reads as "", because Convert.ToString(Nothing) returns
                ' "".
                Return Convert.ToString(m_Items(name))
            End Get
            Set(ByVal value As String)
                ' Setting an existing name replaces its value and keeps its original position in
                ' the output.
                m_Items(name) = value
            End Set
        End Property

        Public Sub Clear()
            m_Items.Clear()
        End Sub

        ' Non-empty values only
        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder
            For Each e As DictionaryEntry In m_Items
                ' Empty values are skipped, so setting a name to "" removes it from the output;
                ' {class: "a", title: ""} gives ' class="a"'.
                If Convert.ToString(e.Value) <> "" Then sb.Append(" " & e.Key & "=""" & HttpUtility.HtmlAttributeEncode(e.Value) & """")
            Next
            Return sb.ToString()
        End Function
    End Class

    '
    ' List options (row links of a list, export links of a title)
    '
    Public Class cListOptions
        Public Items As New OrderedDictionary ' Name -> cListOption
        Public Tag As String = "" ' Set: options rendered as <Tag>Body</Tag> joined by Separator
        Public Separator As String = ""

        Public Function Add(ByVal name As String) As cListOption
            Dim opt As New cListOption
            ' Adding a name that already exists replaces that option and keeps its original
            ' position.
            Items(name) = opt
            Return opt
        End Function

        Public Function GetItem(ByVal name As String) As cListOption
            ' An unknown name returns Nothing.
            Return Items(name)
        End Function

        Public Sub HideAllOptions()
            For Each opt As cListOption In Items.Values
                ' Render skips hidden options, and LoadDefault does not make them visible again.
                opt.Visible = False
            Next
        End Sub

        ' Clear the bodies before a row is rendered
        Public Sub LoadDefault()
            For Each opt As cListOption In Items.Values
                ' Only Body is reset; visibility, placement and style carry over from row to row.
                opt.Body = ""
            Next
        End Sub

        ' Write the visible options: with Tag, the bodies joined by Separator; else one cell per
        ' option on the given side (pos "left"/"right"), empty in the header
        Public Sub Render(ByVal part As String, Optional ByVal pos As String = "")
            Dim sb As New StringBuilder
            For Each opt As cListOption In Items.Values
                If Not opt.Visible Then Continue For
                If Tag <> "" Then
                    ' In Tag mode the part and pos arguments are ignored, and the visible bodies
                    ' are joined by Separator with no cell markup.
                    If sb.Length > 0 Then sb.Append(Separator)
                    sb.Append("<" & Tag & ">" & opt.Body & "</" & Tag & ">")
                ElseIf pos = "" OrElse opt.OnLeft = (pos = "left") Then
                    sb.Append("<td")
                    ' CssStyle is written without encoding.
                    If opt.CssStyle <> "" Then sb.Append(" style=""" & opt.CssStyle & """")
                    ' Header cells always contain &nbsp;, whatever the option body holds.
                    sb.Append(">" & IIf(part = "header", "&nbsp;", opt.Body) & "</td>")
                End If
            Next
            ew_Write(sb.ToString())
        End Sub
    End Class

    Public Class cListOption
        Public CssStyle As String = ""
        Public Visible As Boolean = True
        Public OnLeft As Boolean = False
        Public Body As String = ""
    End Class

    '
    ' Previous/next pager (record numbers are 1-based)
    '
    Public Class cPrevNextPager
        Public FirstButton As New cPagerItem
        Public PrevButton As New cPagerItem
        Public NextButton As New cPagerItem
        Public LastButton As New cPagerItem
        Public CurrentPage As Integer
        Public PageCount As Integer
        Public FromIndex As Integer
        Public ToIndex As Integer
        Public RecordCount As Integer
        Private PageSize As Integer

        Public Class cPagerItem
            Public Start As Integer
            Public Enabled As Boolean
        End Class

        Public Sub New(ByVal StartRec As Integer, ByVal DisplayRecs As Integer, ByVal TotalRecs As Integer)
            RecordCount = TotalRecs
            ' A DisplayRecs of 0 or less (for example -1 for all records) puts every record on one
            ' page; the minimum of 1 keeps the integer divisions below from dividing by zero.
            PageSize = IIf(DisplayRecs > 0, DisplayRecs, Math.Max(TotalRecs, 1))
            ' A StartRec below 1 is treated as 1.
            If StartRec < 1 Then StartRec = 1
            FromIndex = StartRec
            ' Worked example: StartRec 21, DisplayRecs 10 and TotalRecs 45 give ToIndex 30,
            ' CurrentPage 3, PageCount 5, Prev 11, Next 31 and Last 41.
            ToIndex = Math.Min(StartRec + PageSize - 1, TotalRecs)
            ' A start that does not fall on a page boundary still maps to a page, so StartRec 15
            ' with PageSize 10 gives page 2.
            CurrentPage = (StartRec - 1) \ PageSize + 1
            ' With TotalRecs 0, (0 - 1) \ 10 is 0 because integer division truncates, so PageCount
            ' is 1 and ToIndex is 0.
            PageCount = Math.Max((TotalRecs - 1) \ PageSize + 1, 1)
            FirstButton.Start = 1
            PrevButton.Start = Math.Max(StartRec - PageSize, 1)
            ' NextButton.Start can pass RecordCount on the last page; its Enabled flag is what
            ' keeps it from being used there.
            NextButton.Start = StartRec + PageSize
            LastButton.Start = (PageCount - 1) * PageSize + 1
            FirstButton.Enabled = CurrentPage > 1
            PrevButton.Enabled = CurrentPage > 1
            NextButton.Enabled = CurrentPage < PageCount
            LastButton.Enabled = CurrentPage < PageCount
        End Sub
    End Class
End Class

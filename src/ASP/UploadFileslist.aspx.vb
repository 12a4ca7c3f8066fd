' Renders an ASP.NET list page for the UploadFiles table inside the "Content" placeholder of
' masterpage.master. The constructor caches a string resource and file dependencies once in shared
' fields; FrameworkInitialize then points the page at that resource and builds the control tree.
' The tree sets __RenderContent as the render delegate for the content area. __RenderContent
' writes the HTML directly: a title with export options, an upper pager, a sortable header, one
' row per record in the current page window, and a lower pager. Paging state (StartRec, StopRec,
' RecCnt, RowCnt, DisplayRecs, TotalRecs) lives on UploadFiles_list and is read and updated in a
' fixed order during rendering.
Imports ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED
Namespace Global.ASP

    <System.Runtime.CompilerServices.CompilerGlobalScopeAttribute()> _
    Public Class UploadFileslist
        Inherits Global.ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED.UploadFileslist

        ''' <summary>
        ''' Shared flag so the resource read and the dependency list are built only by the first
        ''' instance in the application domain; later instances reuse the shared fields below.
        ''' </summary>
        Private Shared __initialized As Boolean

        ''' <summary>
        ''' Holds the result of ReadStringResource; FrameworkInitialize hands it to
        ''' SetStringResourcePointer so the WriteUTF8ResourceString calls in __RenderContent can
        ''' read from it.
        ''' </summary>
        Private Shared __stringResource As Object

        ''' <summary>
        ''' Wrapped list of the page, menu control, master page and their code files, attached to
        ''' every instance in FrameworkInitialize.
        ''' </summary>
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub New()
            MyBase.New()
            ' Set on every instance, outside the one-time block, because it is per-instance state
            ' rather than shared.
            Me.AppRelativeVirtualPath = "~/admin/UploadFileslist.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' In Visual Basic the bound 5 gives six slots, indexes 0 through 5, matching the
                ' six paths assigned below.
                Dim dependencies(5) As String
                dependencies(0) = "~/admin/UploadFileslist.aspx"
                dependencies(1) = "~/admin/ewmenu.ascx"
                dependencies(2) = "~/admin/ewmenu.ascx.vb"
                dependencies(3) = "~/admin/masterpage.master"
                dependencies(4) = "~/admin/masterpage.master.vb"
                dependencies(5) = "~/admin/UploadFileslist.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' ScriptTimeout is measured in seconds. It is set on every construction, so each
            ' request to this page gets the very large limit, not only the first one.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Private Sub __BuildControlContent(ByVal __ctrl As System.Web.UI.Control)
            __ctrl.SetRenderMethodDelegate(New System.Web.UI.RenderMethod(AddressOf Me.__RenderContent))
        End Sub

        ''' <summary>
        ''' Produces the whole content area in one pass. Later sections depend on values set
        ''' earlier, such as StartRec and DisplayRecs set before the pager and StopRec set before
        ''' the row loop. The recordset opened here is closed before the lower pager is written.
        ''' </summary>
        Private Sub __RenderContent(ByVal __w As System.Web.UI.HtmlTextWriter, ByVal parameterContainer As System.Web.UI.Control)
            __w.Write(vbCrLf)
            ' Export is empty for normal browsing, so the client script blocks and the
            ' ValidateRequired flag are written only then; an export gets plain markup.
            If ew_Empty(UploadFiles.Export) Then
                Me.WriteUTF8ResourceString(__w, 13702, 544, True)
                __w.Write(vbCrLf & "UploadFiles_list.ValidateRequired = true; // uses JavaScript validation" & vbCrLf)
                Me.WriteUTF8ResourceString(__w, 14246, 426, True)
            End If
            ' The recordset is loaded before paging is set up; the row loop later reads it
            ' forward-only from the first row.
            UploadFiles_list.Recordset = UploadFiles_list.LoadRecordset()
            ' Paging starts at record 1 by default; SetUpStartRec below may move it.
            UploadFiles_list.StartRec = 1
            ' A non-positive page size means show everything. For example, DisplayRecs 0 with
            ' TotalRecs 37 becomes a page size of 37.
            If UploadFiles_list.DisplayRecs <= 0 Then UploadFiles_list.DisplayRecs = UploadFiles_list.TotalRecs
            ' SetUpStartRec is skipped only when ExportAll is true and Export is non-empty, so a
            ' full export keeps StartRec at 1 and later covers every record.
            If Not UploadFiles.ExportAll OrElse Not ew_NotEmpty(UploadFiles.Export) Then UploadFiles_list.SetUpStartRec()
            __w.Write(vbCrLf & "<p class=""aspnetmaker ewTitle"" style=""white-space: nowrap;"">")
            __w.Write(Language.Phrase("TblTypeTABLE"))
            __w.Write(UploadFiles.TableCaption)
            __w.Write(vbCrLf & "&nbsp;&nbsp;")
            ' Export links are rendered next to the table caption inside the title paragraph.
            UploadFiles_list.ExportOptions.Render("body")
            __w.Write(vbCrLf & "</p>" & vbCrLf)
            UploadFiles_list.ShowPageHeader()
            UploadFiles_list.ShowMessage()
            ' Opens the outer ewGrid table; it is closed right after the lower panel, near the end
            ' of the method.
            __w.Write(vbCrLf & "<br />" & vbCrLf & "<table cellspacing=""0"" class=""ewGrid""><tr><td class=""ewGridContent"">" & vbCrLf)
            If ew_Empty(UploadFiles.Export) Then
                __w.Write(vbCrLf & "<div class=""ewGridUpperPanel"">" & vbCrLf)
                ' The pager form is left out while the grid is in gridadd or gridedit mode, so the
                ' user cannot page away from rows being edited.
                If UploadFiles.CurrentAction <> "gridadd" AndAlso UploadFiles.CurrentAction <> "gridedit" Then
                    __w.Write(vbCrLf & "<form name=""ewpagerform"" id=""ewpagerform"" class=""ewForm"">" & vbCrLf & "<table border=""0"" cellspacing=""0"" cellpadding=""0"" class=""ewPager"">" & vbCrLf & vbTab & "<tr>" & vbCrLf & vbTab & vbTab & "<td>" & vbCrLf)
                    ' The pager is built lazily from StartRec, DisplayRecs and TotalRecs, so those
                    ' values must already be final at this point. The lower pager reuses this
                    ' object if it was created here.
                    If UploadFiles_list.Pager Is Nothing Then UploadFiles_list.Pager = New cPrevNextPager(UploadFiles_list.StartRec, UploadFiles_list.DisplayRecs, UploadFiles_list.TotalRecs)
                    If UploadFiles_list.Pager.RecordCount > 0 Then
                        __w.Write(vbCrLf & vbTab & "<table border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td><span class=""aspnetmaker"">")
                        __w.Write(Language.Phrase("Page"))
                        __w.Write("&nbsp;</span></td>" & vbCrLf & "<!--first page button-->" & vbCrLf & vbTab)
                        ' Each of the four navigation buttons becomes either a link or a greyed
                        ' image, depending on the pager's Enabled flag for that button.
                        If UploadFiles_list.Pager.FirstButton.Enabled Then
                            __w.Write(vbCrLf & vbTab & "<td><a href=""")
                            ' The href is PageUrl followed directly by "start=" and the button's
                            ' start record. PageUrl therefore has to end in a query separator for
                            ' the parameter to parse.
                            __w.Write(UploadFiles_list.PageUrl)
                            __w.Write("start=")
                            __w.Write(UploadFiles_list.Pager.FirstButton.Start)
                            __w.Write("""><img src=""aspximages/first.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerFirst"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                        Else
                            __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/firstdisab.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerFirst"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                        End If
                        __w.Write(vbCrLf & "<!--previous page button-->" & vbCrLf & vbTab)
                        If UploadFiles_list.Pager.PrevButton.Enabled Then
                            __w.Write(vbCrLf & vbTab & "<td><a href=""")
                            __w.Write(UploadFiles_list.PageUrl)
                            __w.Write("start=")
                            __w.Write(UploadFiles_list.Pager.PrevButton.Start)
                            __w.Write("""><img src=""aspximages/prev.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerPrevious"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                        Else
                            __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/prevdisab.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerPrevious"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                        End If
                        ' The pageno text box sits inside ewpagerform. Submitting that form sends
                        ' the typed page number to the same URL.
                        __w.Write(vbCrLf & "<!--current page number-->" & vbCrLf & vbTab & "<td><input type=""text"" name=""")
                        __w.Write("pageno")
                        __w.Write(""" id=""")
                        __w.Write("pageno")
                        __w.Write(""" value=""")
                        __w.Write(UploadFiles_list.Pager.CurrentPage)
                        __w.Write(""" size=""4"" /></td>" & vbCrLf & "<!--next page button-->" & vbCrLf & vbTab)
                        If UploadFiles_list.Pager.NextButton.Enabled Then
                            __w.Write(vbCrLf & vbTab & "<td><a href=""")
                            __w.Write(UploadFiles_list.PageUrl)
                            __w.Write("start=")
                            __w.Write(UploadFiles_list.Pager.NextButton.Start)
                            __w.Write("""><img src=""aspximages/next.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerNext"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                        Else
                            __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/nextdisab.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerNext"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                        End If
                        __w.Write(vbCrLf & "<!--last page button-->" & vbCrLf & vbTab)
                        If UploadFiles_list.Pager.LastButton.Enabled Then
                            __w.Write(vbCrLf & vbTab & "<td><a href=""")
                            __w.Write(UploadFiles_list.PageUrl)
                            __w.Write("start=")
                            __w.Write(UploadFiles_list.Pager.LastButton.Start)
                            __w.Write("""><img src=""aspximages/last.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerLast"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbTab & vbCrLf & vbTab)
                        Else
                            __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/lastdisab.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerLast"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                        End If
                        ' The total page count follows the "Of" phrase, giving text such as "Page
                        ' [n] of 3".
                        __w.Write(vbCrLf & vbTab & "<td><span class=""aspnetmaker"">&nbsp;")
                        __w.Write(Language.Phrase("Of"))
                        __w.Write("&nbsp;")
                        __w.Write(UploadFiles_list.Pager.PageCount)
                        __w.Write("</span></td>" & vbCrLf & vbTab & "</tr></table>" & vbCrLf & vbTab & "</td>" & vbTab & vbCrLf & vbTab & "<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>" & vbCrLf & vbTab & "<td>" & vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                        __w.Write(Language.Phrase("Record"))
                        __w.Write("&nbsp;")
                        ' Writes the record range as Record, FromIndex, To, ToIndex, Of,
                        ' RecordCount; for a second page of 20 rows out of 45 this would read
                        ' "Record 21 to 40 of 45".
                        __w.Write(UploadFiles_list.Pager.FromIndex)
                        __w.Write("&nbsp;")
                        __w.Write(Language.Phrase("To"))
                        __w.Write("&nbsp;")
                        __w.Write(UploadFiles_list.Pager.ToIndex)
                        __w.Write("&nbsp;")
                        __w.Write(Language.Phrase("Of"))
                        __w.Write("&nbsp;")
                        __w.Write(UploadFiles_list.Pager.RecordCount)
                        __w.Write("</span>" & vbCrLf)
                    Else
                        ' With no records, one of three messages is shown. A user without list
                        ' permission gets NoPermission. A SearchWhere of exactly "0=101" gets
                        ' EnterSearchCriteria. Any other case gets NoRecord.
                        If Security.CanList Then
                            If UploadFiles_list.SearchWhere = "0=101" Then
                                __w.Write(vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                                __w.Write(Language.Phrase("EnterSearchCriteria"))
                                __w.Write("</span>" & vbCrLf & vbTab)
                            Else
                                __w.Write(vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                                __w.Write(Language.Phrase("NoRecord"))
                                __w.Write("</span>" & vbCrLf & vbTab)
                            End If
                        Else
                            __w.Write(vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                            __w.Write(Language.Phrase("NoPermission"))
                            __w.Write("</span>" & vbCrLf & vbTab)
                        End If
                    End If
                    __w.Write(vbCrLf & vbTab & vbTab & "</td>" & vbCrLf)
                    ' The records-per-page selector appears only when there is at least one
                    ' record.
                    If UploadFiles_list.TotalRecs > 0 Then
                        __w.Write(vbCrLf & vbTab & vbTab & "<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>" & vbCrLf & vbTab & vbTab & "<td><table border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td>")
                        __w.Write(Language.Phrase("RecordsPerPage"))
                        ' The hidden input t carries the table name UploadFiles along with
                        ' RecPerPage when the pager form is submitted.
                        __w.Write("&nbsp;</td><td>" & vbCrLf & "<input type=""hidden"" id=""t"" name=""t"" value=""UploadFiles"" />" & vbCrLf & "<select name=""")
                        __w.Write("RecPerPage")
                        __w.Write(""" id=""")
                        __w.Write("RecPerPage")
                        ' Choosing an option submits ewpagerform immediately. That form has no
                        ' method or action, so it is sent by GET to the current URL.
                        __w.Write(""" onchange=""this.form.submit();"" class=""aspnetmaker"">" & vbCrLf & "<option value=""20""")
                        ' An option is marked selected only when DisplayRecs is exactly 20, 50 or
                        ' 100. A size of 37 taken from the show-all rule leaves none selected, so
                        ' the browser displays the first option, 20.
                        If UploadFiles_list.DisplayRecs = 20 Then __w.Write(" selected=""selected""")
                        __w.Write(">20</option>" & vbCrLf & "<option value=""50""")
                        If UploadFiles_list.DisplayRecs = 50 Then __w.Write(" selected=""selected""")
                        __w.Write(">50</option>" & vbCrLf & "<option value=""100""")
                        If UploadFiles_list.DisplayRecs = 100 Then __w.Write(" selected=""selected""")
                        __w.Write(">100</option>" & vbCrLf & "</select></td></tr></table>" & vbCrLf & vbTab & vbTab & "</td>" & vbCrLf)
                    End If
                    __w.Write(vbCrLf & vbTab & "</tr>" & vbCrLf & "</table>" & vbCrLf & "</form>" & vbCrLf)
                End If
                __w.Write(vbCrLf & "<div class=""aspnetmaker"">" & vbCrLf)
                ' The Add link is written only when Security.CanAdd is true; its target comes from
                ' AddUrl.
                If Security.CanAdd Then
                    __w.Write(vbCrLf & "<a class=""ewGridLink"" href=""")
                    __w.Write(UploadFiles_list.AddUrl)
                    __w.Write(""">")
                    __w.Write(Language.Phrase("AddLink"))
                    __w.Write("</a>&nbsp;&nbsp;" & vbCrLf)
                End If
                __w.Write(vbCrLf & "</div>" & vbCrLf & "</div>" & vbCrLf)
            End If
            ' The main grid form posts back to the same URL. It is written even when there are no
            ' records, so the page structure stays the same.
            __w.Write(vbCrLf & "<form name=""fUploadFileslist"" id=""fUploadFileslist"" class=""ewForm"" method=""post"">" & vbCrLf & "<input type=""hidden"" name=""t"" id=""t"" value=""UploadFiles"" />" & vbCrLf & "<div id=""gmp_UploadFiles"" class=""ewGridMiddlePanel"">" & vbCrLf)
            ' The data table, its header and the row loop are emitted only when TotalRecs is
            ' positive.
            If UploadFiles_list.TotalRecs > 0 Then
                __w.Write(vbCrLf & "<table cellspacing=""0"" data-rowhighlightclass=""ewTableHighlightRow"" data-rowselectclass=""ewTableSelectRow"" data-roweditclass=""ewTableEditRow"" class=""ewTable ewTableSeparate"">" & vbCrLf)
                __w.Write(UploadFiles.TableCustomInnerHtml)
                __w.Write(vbCrLf & "<thead><!-- Table header -->" & vbCrLf & vbTab & "<tr class=""ewTableHeader"">" & vbCrLf)
                ' List options are rendered before the header so that ListOptions has header
                ' content for both its left and right columns, which bracket the field headers.
                UploadFiles_list.RenderListOptions()
                UploadFiles_list.ListOptions.Render("header", "left")
                ' Each field column appears only when its Visible flag is set. The header cells,
                ' data cells and their order must match between the thead and the row loop.
                If UploadFiles.zUpload.Visible Then
                    ' An empty SortUrl gives a plain caption. Otherwise the caption becomes a
                    ' clickable block that calls ew_Sort with that URL. An arrow image is added
                    ' only when Sort is exactly "ASC" or "DESC".
                    If UploadFiles.SortUrl(UploadFiles.zUpload) = "" Then
                        __w.Write(vbCrLf & vbTab & vbTab & "<td>")
                        __w.Write(UploadFiles.zUpload.FldCaption)
                        __w.Write("</td>" & vbCrLf & vbTab)
                    Else
                        __w.Write(vbCrLf & vbTab & vbTab & "<td><div class=""ewPointer"" onmousedown=""ew_Sort(event,'")
                        __w.Write(UploadFiles.SortUrl(UploadFiles.zUpload))
                        __w.Write("',1);"">" & vbCrLf & vbTab & vbTab & vbTab & "<table cellspacing=""0"" class=""ewTableHeaderBtn""><thead><tr><td>")
                        __w.Write(UploadFiles.zUpload.FldCaption)
                        __w.Write("</td><td style=""width: 10px;"">")
                        If UploadFiles.zUpload.Sort = "ASC" Then
                            __w.Write("<img src=""aspximages/sortup.gif"" width=""10"" height=""9"" border=""0"">")
                        ElseIf UploadFiles.zUpload.Sort = "DESC" Then
                            __w.Write("<img src=""aspximages/sortdown.gif"" width=""10"" height=""9"" border=""0"">")
                        End If
                        __w.Write("</td></tr></thead></table>" & vbCrLf & vbTab & vbTab & "</div></td>" & vbCrLf & vbTab)
                    End If
                End If
                ' Same header logic as the zUpload column, applied to Title.
                If UploadFiles.Title.Visible Then
                    If UploadFiles.SortUrl(UploadFiles.Title) = "" Then
                        __w.Write(vbCrLf & vbTab & vbTab & "<td>")
                        __w.Write(UploadFiles.Title.FldCaption)
                        __w.Write("</td>" & vbCrLf & vbTab)
                    Else
                        __w.Write(vbCrLf & vbTab & vbTab & "<td><div class=""ewPointer"" onmousedown=""ew_Sort(event,'")
                        __w.Write(UploadFiles.SortUrl(UploadFiles.Title))
                        __w.Write("',1);"">" & vbCrLf & vbTab & vbTab & vbTab & "<table cellspacing=""0"" class=""ewTableHeaderBtn""><thead><tr><td>")
                        __w.Write(UploadFiles.Title.FldCaption)
                        __w.Write("</td><td style=""width: 10px;"">")
                        If UploadFiles.Title.Sort = "ASC" Then
                            __w.Write("<img src=""aspximages/sortup.gif"" width=""10"" height=""9"" border=""0"">")
                        ElseIf UploadFiles.Title.Sort = "DESC" Then
                            __w.Write("<img src=""aspximages/sortdown.gif"" width=""10"" height=""9"" border=""0"">")
                        End If
                        __w.Write("</td></tr></thead></table>" & vbCrLf & vbTab & vbTab & "</div></td>" & vbCrLf & vbTab)
                    End If
                End If
                UploadFiles_list.ListOptions.Render("header", "right")
                __w.Write(vbCrLf & vbTab & "</tr>" & vbCrLf & "</thead>" & vbCrLf & "<tbody><!-- Table body -->" & vbCrLf)
                ' A full export (ExportAll with non-empty Export) runs to the last record;
                ' otherwise the window ends at StartRec + DisplayRecs - 1, capped at TotalRecs.
                If UploadFiles.ExportAll AndAlso ew_NotEmpty(UploadFiles.Export) Then
                    UploadFiles_list.StopRec = UploadFiles_list.TotalRecs
                Else
                    ' Example: StartRec 21 and DisplayRecs 20 give an end of 40. With TotalRecs 45
                    ' the stop is 40; with TotalRecs 35 it is 35.
                    If UploadFiles_list.TotalRecs > UploadFiles_list.StartRec + UploadFiles_list.DisplayRecs - 1 Then
                        UploadFiles_list.StopRec = UploadFiles_list.StartRec + UploadFiles_list.DisplayRecs - 1
                    Else
                        UploadFiles_list.StopRec = UploadFiles_list.TotalRecs
                    End If
                End If
                Dim atEnd As Boolean
                Dim i As Integer
                ' Forward-only skip: StartRec - 1 rows are read and discarded so the next Read
                ' lands on the first row of the page. RecCnt grows only for reads that succeed, so
                ' StartRec 21 raises it by at most 20.
                If UploadFiles_list.Recordset IsNot Nothing AndAlso UploadFiles_list.Recordset.HasRows Then
                    For i = 1 To UploadFiles_list.StartRec - 1
                        If UploadFiles_list.Recordset.Read() Then
                            UploadFiles_list.RecCnt += 1
                        End If
                    Next
                ElseIf Not UploadFiles.AllowAddDeleteRow AndAlso UploadFiles_list.StopRec = 0 Then
                    UploadFiles_list.StopRec = UploadFiles.GridAddRowCount
                End If
                ' The row is rendered once as an aggregate-init row before any data row. RowCnt
                ' restarts at 0, so the first data row gets the anchor suffix _row_1.
                UploadFiles.RowType = EW_ROWTYPE_AGGREGATEINIT
                ' Attributes are cleared before the aggregate-init render so no earlier values
                ' leak into it.
                UploadFiles.ResetAttrs()
                UploadFiles_list.RenderRow()
                UploadFiles_list.RowCnt = 0
                atEnd = False
                ' Each pass advances RecCnt by one until it reaches StopRec. Because the skip loop
                ' already moved RecCnt up to StartRec - 1, every pass normally renders one row.
                Do While UploadFiles_list.RecCnt < UploadFiles_list.StopRec
                    ' No read is made in gridadd mode. Once Read returns False, atEnd stays True
                    ' and later passes stop calling Read, while RecCnt still advances so the loop
                    ' ends at StopRec.
                    If UploadFiles.CurrentAction <> "gridadd" AndAlso Not atEnd Then atEnd = Not UploadFiles_list.Recordset.Read()
                    UploadFiles_list.RecCnt += 1
                    ' This test ignores records still before the page start, for instance when the
                    ' skip loop counted fewer rows than StartRec - 1.
                    If UploadFiles_list.RecCnt >= UploadFiles_list.StartRec Then
                        UploadFiles_list.RowCnt += 1
                        ' KeyCount follows RowIndex for each rendered row, converted with
                        ' ew_ConvertToInt.
                        UploadFiles_list.KeyCount = ew_ConvertToInt(UploadFiles_list.RowIndex)
                        ' Attributes and CssClass are reset per row so styling from the previous
                        ' row does not carry over.
                        UploadFiles.ResetAttrs()
                        UploadFiles.CssClass = ""
                        ' Values are loaded from the current reader position only outside gridadd;
                        ' in gridadd the row is rendered without loading from the recordset.
                        If UploadFiles.CurrentAction <> "gridadd" Then
                            UploadFiles_list.LoadRowValues(UploadFiles_list.Recordset)
                        End If
                        UploadFiles.RowType = EW_ROWTYPE_VIEW
                        ' Adds client mouse-over, mouse-out and click handlers to each data row,
                        ' used with the data-row*class attributes on the table for highlighting.
                        ew_SetAttr(UploadFiles.RowAttrs, New String(,) {{"onmouseover", "ew_MouseOver(event, this);"}, {"onmouseout", "ew_MouseOut(event, this);"}, {"onclick", "ew_Click(event, this);"}})
                        UploadFiles_list.RenderRow()
                        ' List options are rendered after RenderRow so their content reflects the
                        ' row just loaded.
                        UploadFiles_list.RenderListOptions()
                        __w.Write(vbCrLf & vbTab & "<tr")
                        __w.Write(UploadFiles.RowAttributes)
                        __w.Write(">" & vbCrLf)
                        UploadFiles_list.ListOptions.Render("body", "left")
                        If UploadFiles.zUpload.Visible Then
                            __w.Write(vbCrLf & vbTab & vbTab & "<td")
                            __w.Write(UploadFiles.zUpload.CellAttributes)
                            __w.Write(">" & vbCrLf)
                            ' When link attributes exist, the upload value is wrapped in an
                            ' anchor. A DBNull value writes a non-breaking space instead, except
                            ' when CurrentAction is "I", "edit" or "gridedit", where nothing is
                            ' written.
                            If ew_NotEmpty(UploadFiles.zUpload.LinkAttributes) Then
                                If Not IsDBNull(UploadFiles.zUpload.Upload.DbValue) Then
                                    __w.Write(vbCrLf & "<a")
                                    __w.Write(UploadFiles.zUpload.LinkAttributes)
                                    __w.Write(">")
                                    __w.Write(UploadFiles.zUpload.ListViewValue)
                                    __w.Write("</a>" & vbCrLf)
                                ElseIf UploadFiles.CurrentAction <> "I" AndAlso UploadFiles.CurrentAction <> "edit" AndAlso UploadFiles.CurrentAction <> "gridedit" Then
                                    __w.Write(vbCrLf & "&nbsp;" & vbCrLf)
                                End If
                            Else
                                ' Same null handling as above, without the anchor.
                                If Not IsDBNull(UploadFiles.zUpload.Upload.DbValue) Then
                                    __w.Write(UploadFiles.zUpload.ListViewValue)
                                    __w.Write(vbCrLf)
                                ElseIf UploadFiles.CurrentAction <> "I" AndAlso UploadFiles.CurrentAction <> "edit" AndAlso UploadFiles.CurrentAction <> "gridedit" Then
                                    __w.Write(vbCrLf & "&nbsp;" & vbCrLf)
                                End If
                            End If
                            ' Each row gets a named anchor built from PageObjName, "_row_" and
                            ' RowCnt, so the third rendered row ends in "_row_3". It is written
                            ' only when the zUpload column is visible.
                            __w.Write(vbCrLf & "<a name=""")
                            __w.Write(UploadFiles_list.PageObjName & "_row_" & UploadFiles_list.RowCnt)
                            __w.Write(""" id=""")
                            __w.Write(UploadFiles_list.PageObjName & "_row_" & UploadFiles_list.RowCnt)
                            __w.Write("""></a></td>" & vbCrLf & vbTab)
                        End If
                        ' Title is written through its view attributes and list view value, with
                        ' no null check of its own.
                        If UploadFiles.Title.Visible Then
                            __w.Write(vbCrLf & vbTab & vbTab & "<td")
                            __w.Write(UploadFiles.Title.CellAttributes)
                            __w.Write(">" & vbCrLf & "<div")
                            __w.Write(UploadFiles.Title.ViewAttributes)
                            __w.Write(">")
                            __w.Write(UploadFiles.Title.ListViewValue)
                            __w.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab)
                        End If
                        UploadFiles_list.ListOptions.Render("body", "right")
                        __w.Write(vbCrLf & vbTab & "</tr>" & vbCrLf)
                    End If
                Loop
                __w.Write(vbCrLf & "</tbody>" & vbCrLf & "</table>" & vbCrLf)
            End If
            __w.Write(vbCrLf & "</div>" & vbCrLf & "</form>" & vbCrLf)
            ' The recordset is closed and disposed once the rows are written; the lower pager
            ' below needs only the Pager object and the counts.
            If UploadFiles_list.Recordset IsNot Nothing Then
                UploadFiles_list.Recordset.Close()
                UploadFiles_list.Recordset.Dispose()
            End If
            ' Unlike the upper panel, the lower pager and Add link appear only when TotalRecs is
            ' positive and Export is empty.
            If UploadFiles_list.TotalRecs > 0 Then
                If ew_Empty(UploadFiles.Export) Then
                    __w.Write(vbCrLf & "<div class=""ewGridLowerPanel"">" & vbCrLf)
                    If UploadFiles.CurrentAction <> "gridadd" AndAlso UploadFiles.CurrentAction <> "gridedit" Then
                        __w.Write(vbCrLf & "<form name=""ewpagerform"" id=""ewpagerform"" class=""ewForm"">" & vbCrLf & "<table border=""0"" cellspacing=""0"" cellpadding=""0"" class=""ewPager"">" & vbCrLf & vbTab & "<tr>" & vbCrLf & vbTab & vbTab & "<td>" & vbCrLf)
                        ' Reuses the Pager built by the upper panel when one exists, so both
                        ' pagers show the same numbers.
                        If UploadFiles_list.Pager Is Nothing Then UploadFiles_list.Pager = New cPrevNextPager(UploadFiles_list.StartRec, UploadFiles_list.DisplayRecs, UploadFiles_list.TotalRecs)
                        ' Same button, page-number and record-range markup as the upper pager, so
                        ' a change to one pager's markup has to be repeated in the other.
                        If UploadFiles_list.Pager.RecordCount > 0 Then
                            __w.Write(vbCrLf & vbTab & "<table border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td><span class=""aspnetmaker"">")
                            __w.Write(Language.Phrase("Page"))
                            __w.Write("&nbsp;</span></td>" & vbCrLf & "<!--first page button-->" & vbCrLf & vbTab)
                            If UploadFiles_list.Pager.FirstButton.Enabled Then
                                __w.Write(vbCrLf & vbTab & "<td><a href=""")
                                __w.Write(UploadFiles_list.PageUrl)
                                __w.Write("start=")
                                __w.Write(UploadFiles_list.Pager.FirstButton.Start)
                                __w.Write("""><img src=""aspximages/first.gif"" alt=""")
                                __w.Write(Language.Phrase("PagerFirst"))
                                __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                            Else
                                __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/firstdisab.gif"" alt=""")
                                __w.Write(Language.Phrase("PagerFirst"))
                                __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                            End If
                            __w.Write(vbCrLf & "<!--previous page button-->" & vbCrLf & vbTab)
                            If UploadFiles_list.Pager.PrevButton.Enabled Then
                                __w.Write(vbCrLf & vbTab & "<td><a href=""")
                                __w.Write(UploadFiles_list.PageUrl)
                                __w.Write("start=")
                                __w.Write(UploadFiles_list.Pager.PrevButton.Start)
                                __w.Write("""><img src=""aspximages/prev.gif"" alt=""")
                                __w.Write(Language.Phrase("PagerPrevious"))
                                __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                            Else
                                __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/prevdisab.gif"" alt=""")
                                __w.Write(Language.Phrase("PagerPrevious"))
                                __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                            End If
                            __w.Write(vbCrLf & "<!--current page number-->" & vbCrLf & vbTab & "<td><input type=""text"" name=""")
                            __w.Write("pageno")
                            __w.Write(""" id=""")
                            __w.Write("pageno")
                            __w.Write(""" value=""")
                            __w.Write(UploadFiles_list.Pager.CurrentPage)
                            __w.Write(""" size=""4"" /></td>" & vbCrLf & "<!--next page button-->" & vbCrLf & vbTab)
                            If UploadFiles_list.Pager.NextButton.Enabled Then
                                __w.Write(vbCrLf & vbTab & "<td><a href=""")
                                __w.Write(UploadFiles_list.PageUrl)
                                __w.Write("start=")
                                __w.Write(UploadFiles_list.Pager.NextButton.Start)
                                __w.Write("""><img src=""aspximages/next.gif"" alt=""")
                                __w.Write(Language.Phrase("PagerNext"))
                                __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                            Else
                                __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/nextdisab.gif"" alt=""")
                                __w.Write(Language.Phrase("PagerNext"))
                                __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                            End If
                            __w.Write(vbCrLf & "<!--last page button-->" & vbCrLf & vbTab)
                            If UploadFiles_list.Pager.LastButton.Enabled Then
                                __w.Write(vbCrLf & vbTab & "<td><a href=""")
                                __w.Write(UploadFiles_list.PageUrl)
                                __w.Write("start=")
                                __w.Write(UploadFiles_list.Pager.LastButton.Start)
                                __w.Write("""><img src=""aspximages/last.gif"" alt=""")
                                __w.Write(Language.Phrase("PagerLast"))
                                __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbTab & vbCrLf & vbTab)
                            Else
                                __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/lastdisab.gif"" alt=""")
                                __w.Write(Language.Phrase("PagerLast"))
                                __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                            End If
                            __w.Write(vbCrLf & vbTab & "<td><span class=""aspnetmaker"">&nbsp;")
                            __w.Write(Language.Phrase("Of"))
                            __w.Write("&nbsp;")
                            __w.Write(UploadFiles_list.Pager.PageCount)
                            __w.Write("</span></td>" & vbCrLf & vbTab & "</tr></table>" & vbCrLf & vbTab & "</td>" & vbTab & vbCrLf & vbTab & "<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>" & vbCrLf & vbTab & "<td>" & vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                            __w.Write(Language.Phrase("Record"))
                            __w.Write("&nbsp;")
                            __w.Write(UploadFiles_list.Pager.FromIndex)
                            __w.Write("&nbsp;")
                            __w.Write(Language.Phrase("To"))
                            __w.Write("&nbsp;")
                            __w.Write(UploadFiles_list.Pager.ToIndex)
                            __w.Write("&nbsp;")
                            __w.Write(Language.Phrase("Of"))
                            __w.Write("&nbsp;")
                            __w.Write(UploadFiles_list.Pager.RecordCount)
                            __w.Write("</span>" & vbCrLf)
                        Else
                            ' Mirrors the upper pager's choice of NoPermission,
                            ' EnterSearchCriteria or NoRecord.
                            If Security.CanList Then
                                If UploadFiles_list.SearchWhere = "0=101" Then
                                    __w.Write(vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                                    __w.Write(Language.Phrase("EnterSearchCriteria"))
                                    __w.Write("</span>" & vbCrLf & vbTab)
                                Else
                                    __w.Write(vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                                    __w.Write(Language.Phrase("NoRecord"))
                                    __w.Write("</span>" & vbCrLf & vbTab)
                                End If
                            Else
                                __w.Write(vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                                __w.Write(Language.Phrase("NoPermission"))
                                __w.Write("</span>" & vbCrLf & vbTab)
                            End If
                        End If
                        __w.Write(vbCrLf & vbTab & vbTab & "</td>" & vbCrLf)
                        If UploadFiles_list.TotalRecs > 0 Then
                            __w.Write(vbCrLf & vbTab & vbTab & "<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>" & vbCrLf & vbTab & vbTab & "<td><table border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td>")
                            __w.Write(Language.Phrase("RecordsPerPage"))
                            __w.Write("&nbsp;</td><td>" & vbCrLf & "<input type=""hidden"" id=""t"" name=""t"" value=""UploadFiles"" />" & vbCrLf & "<select name=""")
                            __w.Write("RecPerPage")
                            __w.Write(""" id=""")
                            __w.Write("RecPerPage")
                            __w.Write(""" onchange=""this.form.submit();"" class=""aspnetmaker"">" & vbCrLf & "<option value=""20""")
                            ' Same selection rule as the upper selector: only sizes 20, 50 and 100
                            ' can be marked selected.
                            If UploadFiles_list.DisplayRecs = 20 Then __w.Write(" selected=""selected""")
                            __w.Write(">20</option>" & vbCrLf & "<option value=""50""")
                            If UploadFiles_list.DisplayRecs = 50 Then __w.Write(" selected=""selected""")
                            __w.Write(">50</option>" & vbCrLf & "<option value=""100""")
                            If UploadFiles_list.DisplayRecs = 100 Then __w.Write(" selected=""selected""")
                            __w.Write(">100</option>" & vbCrLf & "</select></td></tr></table>" & vbCrLf & vbTab & vbTab & "</td>" & vbCrLf)
                        End If
                        __w.Write(vbCrLf & vbTab & "</tr>" & vbCrLf & "</table>" & vbCrLf & "</form>" & vbCrLf)
                    End If
                    __w.Write(vbCrLf & "<div class=""aspnetmaker"">" & vbCrLf)
                    ' Add link repeated under the grid, under the same CanAdd rule.
                    If Security.CanAdd Then
                        __w.Write(vbCrLf & "<a class=""ewGridLink"" href=""")
                        __w.Write(UploadFiles_list.AddUrl)
                        __w.Write(""">")
                        __w.Write(Language.Phrase("AddLink"))
                        __w.Write("</a>&nbsp;&nbsp;" & vbCrLf)
                    End If
                    __w.Write(vbCrLf & "</div>" & vbCrLf & "</div>" & vbCrLf)
                End If
            End If
            ' Closes the outer ewGrid table opened before the upper panel; the page footer is
            ' written after it.
            __w.Write(vbCrLf & "</td></tr></table>" & vbCrLf)
            UploadFiles_list.ShowPageFooter()
            ' The startup script block is written only for normal browsing, not for exports.
            If ew_Empty(UploadFiles.Export) Then __w.Write(vbCrLf & "<script language=""JavaScript"" type=""text/javascript"">" & vbCrLf & "<!--" & vbCrLf & "// Write your table-specific startup script here" & vbCrLf & "// document.write(""page loaded"");" & vbCrLf & "//-->" & vbCrLf & "</script>" & vbCrLf)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Private Sub __BuildControlTree(ByVal __ctrl As UploadFileslist)
            __ctrl.CodePage = 65001
            __ctrl.MasterPageFile = "masterpage.master"
            Me.InitializeCulture()
            Me.AddContentTemplate("Content", New System.Web.UI.CompiledTemplateBuilder(New System.Web.UI.BuildTemplateMethod(AddressOf Me.__BuildControlContent)))
            ' A single line break is added as the page's only direct child; all visible content
            ' comes from the master page and the Content template.
            Dim parser As System.Web.UI.IParserAccessor = __ctrl
            parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.SetStringResourcePointer(__stringResource, 0)
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overrides Function GetTypeHashCode() As Integer
            Return 1715848662
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub

    End Class

End Namespace

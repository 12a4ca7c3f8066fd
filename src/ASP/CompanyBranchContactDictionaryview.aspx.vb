' Renders the read-only detail view of a single CompanyBranchContactDictionary record inside the
' admin master page. The constructor loads a string resource and a file-dependency list once into
' shared fields and reuses them for every later instance. FrameworkInitialize then attaches the
' master page and registers a "Content" template whose render delegate, __RenderContent, writes
' the page markup. That markup is a title, navigation links gated by Security permissions, a
' two-column table with one row per visible field, and footer output. When the table's Export
' value is non-empty, the script blocks and navigation links are left out.
Imports ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED
Imports System.Web
Imports System.Web.UI

Namespace Global.ASP
''' <summary>
''' Page class for the record view. It inherits the record loading, Language, Security and the
''' CompanyBranchContactDictionary objects from the base class, and only adds markup construction
''' here.
''' </summary>
<System.Runtime.CompilerServices.CompilerGlobalScope()>
Public Class CompanyBranchContactDictionaryview
    Inherits Global.ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED.CompanyBranchContactDictionaryview

    ''' <summary>
    ''' Shared across all instances. It is set only after __stringResource and __fileDependencies
    ''' are filled, so later constructors skip the loading work.
    ''' </summary>
    Private Shared __initialized As Boolean
    ''' <summary>
    ''' Holds the page's static HTML text. __RenderContent reads byte slices of it through
    ''' WriteUTF8ResourceString after FrameworkInitialize points the page at it.
    ''' </summary>
    Private Shared __stringResource As Object
    ''' <summary>
    ''' Wrapped form of the six dependency paths. Each instance passes it to
    ''' AddWrappedFileDependencies, so a change to any of those files marks the page as changed.
    ''' </summary>
    Private Shared __fileDependencies As Object

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        ' Set before the shared initialisation so that ReadStringResource and
        ' GetWrappedFileDependencies run against this page's path.
        Me.AppRelativeVirtualPath = "~/admin/CompanyBranchContactDictionaryview.aspx"
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            ' Dim with upper bound 5 gives six slots, indexes 0 through 5, which matches the six
            ' assignments below.
            Dim dependencies(5) As String
            dependencies(0) = "~/admin/CompanyBranchContactDictionaryview.aspx"
            dependencies(1) = "~/admin/ewmenu.ascx"
            dependencies(2) = "~/admin/ewmenu.ascx.vb"
            dependencies(3) = "~/admin/masterpage.master"
            dependencies(4) = "~/admin/masterpage.master.vb"
            dependencies(5) = "~/admin/CompanyBranchContactDictionaryview.aspx.vb"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
        ' ScriptTimeout is in seconds and is assigned on every construction, outside the one-time
        ' block, so each request gets the long timeout.
        Me.Server.ScriptTimeout = 30000000
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControlContent(ByVal __ctrl As Control)
        ' Renders the content placeholder by calling __RenderContent instead of rendering child
        ' controls.
        __ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf __RenderContent))
    End Sub

    ''' <summary>
    ''' Writes the whole content region in document order. The field objects must already hold their
    ''' captions, attributes and ViewValue values, because this method only reads them.
    ''' </summary>
    Private Sub __RenderContent(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
        __w.Write(vbCrLf)
        ' An empty Export value means an interactive view, so the validation script is emitted.
        ' Any export format skips it.
        If AspNetMaker9_Travel_System_Centralized.ew_Empty(CompanyBranchContactDictionary.Export) Then
            ' Writes bytes 0 to 677 of the resource, then the inline validation line, then the
            ' next 380 bytes starting at offset 677. The two slices are contiguous and frame the
            ' inserted script line.
            Me.WriteUTF8ResourceString(__w, 0, 677, True)
            __w.Write(vbCrLf & "CompanyBranchContactDictionary_view.ValidateRequired = true; // uses JavaScript validation" & vbCrLf)
            Me.WriteUTF8ResourceString(__w, 677, 380, True)
        End If
        __w.Write(vbCrLf & "<p class=""aspnetmaker ewTitle"">")
        __w.Write(Language.Phrase("View"))
        __w.Write("&nbsp;")
        __w.Write(Language.Phrase("TblTypeTABLE"))
        __w.Write(CompanyBranchContactDictionary.TableCaption)
        __w.Write(vbCrLf & "&nbsp;&nbsp;")
        ' Takes no writer. Its output is produced by the export options object itself at this
        ' point in the sequence.
        CompanyBranchContactDictionary_view.ExportOptions.Render("body")
        __w.Write(vbCrLf & "</p>" & vbCrLf)
        ' The navigation links only make sense in the interactive page, so they are suppressed
        ' during export.
        If AspNetMaker9_Travel_System_Centralized.ew_Empty(CompanyBranchContactDictionary.Export) Then
            __w.Write(vbCrLf & "<p class=""aspnetmaker"">" & vbCrLf & "<a href=""")
            __w.Write(CompanyBranchContactDictionary_view.ListUrl)
            __w.Write(""">")
            __w.Write(Language.Phrase("BackToList"))
            __w.Write("</a>&nbsp;" & vbCrLf)
            ' Each action link is written only when the matching Security permission is granted. A
            ' user with only view rights sees just "BackToList".
            If Security.CanAdd Then
                __w.Write(vbCrLf & "<a href=""")
                __w.Write(CompanyBranchContactDictionary_view.AddUrl)
                __w.Write(""">")
                __w.Write(Language.Phrase("ViewPageAddLink"))
                __w.Write("</a>&nbsp;" & vbCrLf)
            End If
            If Security.CanEdit Then
                __w.Write(vbCrLf & "<a href=""")
                __w.Write(CompanyBranchContactDictionary_view.EditUrl)
                __w.Write(""">")
                __w.Write(Language.Phrase("ViewPageEditLink"))
                __w.Write("</a>&nbsp;" & vbCrLf)
            End If
            If Security.CanDelete Then
                __w.Write(vbCrLf & "<a href=""")
                __w.Write(CompanyBranchContactDictionary_view.DeleteUrl)
                __w.Write(""">")
                __w.Write(Language.Phrase("ViewPageDeleteLink"))
                __w.Write("</a>&nbsp;" & vbCrLf)
            End If
        End If
        __w.Write(vbCrLf & "</p>" & vbCrLf)
        ' Header and message output comes after the title and link bar and before the data table.
        CompanyBranchContactDictionary_view.ShowPageHeader()
        CompanyBranchContactDictionary_view.ShowMessage()
        ' Outer ewGrid table and middle panel wrap the inner ewTable that holds one row per field.
        __w.Write(vbCrLf & "<p />" & vbCrLf & "<table cellspacing=""0"" class=""ewGrid""><tr><td class=""ewGridContent"">" & vbCrLf & "<div class=""ewGridMiddlePanel"">" & vbCrLf & "<table cellspacing=""0"" class=""ewTable"">" & vbCrLf)
        ' Every field row follows the same pattern: caption in a header cell, then ViewValue
        ' inside a div carrying the field's ViewAttributes. The row is omitted entirely when
        ' Visible is false. All rows share the table-level RowAttributes.
        If CompanyBranchContactDictionary.BranchID.Visible Then
            __w.Write(vbCrLf & vbTab & "<tr id=""r_BranchID""")
            __w.Write(CompanyBranchContactDictionary.RowAttributes)
            __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
            __w.Write(CompanyBranchContactDictionary.BranchID.FldCaption)
            __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
            __w.Write(CompanyBranchContactDictionary.BranchID.CellAttributes)
            __w.Write(">" & vbCrLf & "<div")
            __w.Write(CompanyBranchContactDictionary.BranchID.ViewAttributes)
            __w.Write(">")
            __w.Write(CompanyBranchContactDictionary.BranchID.ViewValue)
            __w.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
        End If
        If CompanyBranchContactDictionary.LanguageID.Visible Then
            __w.Write(vbCrLf & vbTab & "<tr id=""r_LanguageID""")
            __w.Write(CompanyBranchContactDictionary.RowAttributes)
            __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
            __w.Write(CompanyBranchContactDictionary.LanguageID.FldCaption)
            __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
            __w.Write(CompanyBranchContactDictionary.LanguageID.CellAttributes)
            __w.Write(">" & vbCrLf & "<div")
            __w.Write(CompanyBranchContactDictionary.LanguageID.ViewAttributes)
            __w.Write(">")
            __w.Write(CompanyBranchContactDictionary.LanguageID.ViewValue)
            __w.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
        End If
        If CompanyBranchContactDictionary.Title.Visible Then
            __w.Write(vbCrLf & vbTab & "<tr id=""r_Title""")
            __w.Write(CompanyBranchContactDictionary.RowAttributes)
            __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
            __w.Write(CompanyBranchContactDictionary.Title.FldCaption)
            __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
            __w.Write(CompanyBranchContactDictionary.Title.CellAttributes)
            __w.Write(">" & vbCrLf & "<div")
            __w.Write(CompanyBranchContactDictionary.Title.ViewAttributes)
            __w.Write(">")
            __w.Write(CompanyBranchContactDictionary.Title.ViewValue)
            __w.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
        End If
        If CompanyBranchContactDictionary.Details.Visible Then
            __w.Write(vbCrLf & vbTab & "<tr id=""r_Details""")
            __w.Write(CompanyBranchContactDictionary.RowAttributes)
            __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
            __w.Write(CompanyBranchContactDictionary.Details.FldCaption)
            __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
            __w.Write(CompanyBranchContactDictionary.Details.CellAttributes)
            __w.Write(">" & vbCrLf & "<div")
            __w.Write(CompanyBranchContactDictionary.Details.ViewAttributes)
            __w.Write(">")
            __w.Write(CompanyBranchContactDictionary.Details.ViewValue)
            __w.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
        End If
        If CompanyBranchContactDictionary.Sort.Visible Then
            __w.Write(vbCrLf & vbTab & "<tr id=""r_Sort""")
            __w.Write(CompanyBranchContactDictionary.RowAttributes)
            __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
            __w.Write(CompanyBranchContactDictionary.Sort.FldCaption)
            __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
            __w.Write(CompanyBranchContactDictionary.Sort.CellAttributes)
            __w.Write(">" & vbCrLf & "<div")
            __w.Write(CompanyBranchContactDictionary.Sort.ViewAttributes)
            __w.Write(">")
            __w.Write(CompanyBranchContactDictionary.Sort.ViewValue)
            __w.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
        End If
        ' Show is rendered as a checkbox rather than as text. The checkbox value attribute carries
        ' ViewValue and the checked state comes from CurrentValue.
        If CompanyBranchContactDictionary.Show.Visible Then
            __w.Write(vbCrLf & vbTab & "<tr id=""r_Show""")
            __w.Write(CompanyBranchContactDictionary.RowAttributes)
            __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
            __w.Write(CompanyBranchContactDictionary.Show.FldCaption)
            __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
            __w.Write(CompanyBranchContactDictionary.Show.CellAttributes)
            __w.Write(">" & vbCrLf)
            ' The string comparison decides the checked state. For example, 1 converts to "1" and
            ' is checked, while Nothing gives an empty string and True gives "True", and both
            ' render unchecked.
            If Convert.ToString(CompanyBranchContactDictionary.Show.CurrentValue) = "1" Then
                __w.Write(vbCrLf & "<input type=""checkbox"" value=""")
                __w.Write(CompanyBranchContactDictionary.Show.ViewValue)
                ' Disabled, and the onclick form reset reverts any toggle, so the box stays
                ' display-only.
                __w.Write(""" checked onclick=""this.form.reset();"" disabled=""disabled"" />" & vbCrLf)
            Else
                __w.Write(vbCrLf & "<input type=""checkbox"" value=""")
                __w.Write(CompanyBranchContactDictionary.Show.ViewValue)
                __w.Write(""" onclick=""this.form.reset();"" disabled=""disabled"" />" & vbCrLf)
            End If
            __w.Write("</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
        End If
        If CompanyBranchContactDictionary.UserID_Add.Visible Then
            __w.Write(vbCrLf & vbTab & "<tr id=""r_UserID_Add""")
            __w.Write(CompanyBranchContactDictionary.RowAttributes)
            __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
            __w.Write(CompanyBranchContactDictionary.UserID_Add.FldCaption)
            __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
            __w.Write(CompanyBranchContactDictionary.UserID_Add.CellAttributes)
            __w.Write(">" & vbCrLf & "<div")
            __w.Write(CompanyBranchContactDictionary.UserID_Add.ViewAttributes)
            __w.Write(">")
            __w.Write(CompanyBranchContactDictionary.UserID_Add.ViewValue)
            __w.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
        End If
        If CompanyBranchContactDictionary.Date_Add.Visible Then
            __w.Write(vbCrLf & vbTab & "<tr id=""r_Date_Add""")
            __w.Write(CompanyBranchContactDictionary.RowAttributes)
            __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
            __w.Write(CompanyBranchContactDictionary.Date_Add.FldCaption)
            __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
            __w.Write(CompanyBranchContactDictionary.Date_Add.CellAttributes)
            __w.Write(">" & vbCrLf & "<div")
            __w.Write(CompanyBranchContactDictionary.Date_Add.ViewAttributes)
            __w.Write(">")
            __w.Write(CompanyBranchContactDictionary.Date_Add.ViewValue)
            __w.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
        End If
        If CompanyBranchContactDictionary.UserID_Edit.Visible Then
            __w.Write(vbCrLf & vbTab & "<tr id=""r_UserID_Edit""")
            __w.Write(CompanyBranchContactDictionary.RowAttributes)
            __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
            __w.Write(CompanyBranchContactDictionary.UserID_Edit.FldCaption)
            __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
            __w.Write(CompanyBranchContactDictionary.UserID_Edit.CellAttributes)
            __w.Write(">" & vbCrLf & "<div")
            __w.Write(CompanyBranchContactDictionary.UserID_Edit.ViewAttributes)
            __w.Write(">")
            __w.Write(CompanyBranchContactDictionary.UserID_Edit.ViewValue)
            __w.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
        End If
        If CompanyBranchContactDictionary.Date_Edit.Visible Then
            __w.Write(vbCrLf & vbTab & "<tr id=""r_Date_Edit""")
            __w.Write(CompanyBranchContactDictionary.RowAttributes)
            __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
            __w.Write(CompanyBranchContactDictionary.Date_Edit.FldCaption)
            __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
            __w.Write(CompanyBranchContactDictionary.Date_Edit.CellAttributes)
            __w.Write(">" & vbCrLf & "<div")
            __w.Write(CompanyBranchContactDictionary.Date_Edit.ViewAttributes)
            __w.Write(">")
            __w.Write(CompanyBranchContactDictionary.Date_Edit.ViewValue)
            __w.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
        End If
        ' Closes the inner table, the panel div and the outer grid table opened before the field
        ' rows.
        __w.Write(vbCrLf & "</table>" & vbCrLf & "</div>" & vbCrLf & "</td></tr></table>" & vbCrLf & "<p />" & vbCrLf)
        CompanyBranchContactDictionary_view.ShowPageFooter()
        ' The startup script block is appended only for the interactive view, matching the
        ' validation script condition at the top.
        If AspNetMaker9_Travel_System_Centralized.ew_Empty(CompanyBranchContactDictionary.Export) Then __w.Write(vbCrLf & "<script language=""JavaScript"" type=""text/javascript"">" & vbCrLf & "<!--" & vbCrLf & "// Write your table-specific startup script here" & vbCrLf & "// document.write(""page loaded"");" & vbCrLf & "//-->" & vbCrLf & "</script>" & vbCrLf)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As CompanyBranchContactDictionaryview)
        ' The code page is set before the master page and culture so that the rest of the build
        ' uses it.
        __ctrl.CodePage = 65001
        __ctrl.MasterPageFile = "masterpage.master"
        Me.InitializeCulture()
        ' Binds the master page's "Content" placeholder to __BuildControlContent, which installs
        ' the render delegate.
        Me.AddContentTemplate("Content", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControlContent)))
        Dim parser As IParserAccessor = __ctrl
        ' Adds a single line break literal as the page's own child, outside the content template.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.SetStringResourcePointer(__stringResource, 0)
        __BuildControlTree(Me)
        Me.AddWrappedFileDependencies(__fileDependencies)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        Return 1707335573
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace

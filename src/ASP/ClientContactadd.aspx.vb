' Renders the admin page for adding a client contact record, as a content page inside a master
' page. The constructor fills shared resource and dependency data once per application domain.
' FrameworkInitialize then points the page at that string resource, sets the master page, and
' registers a content template whose builder attaches __RenderContent as the render delegate.
' __RenderContent writes the client-side validation script, a heading and back link, one form row
' per visible field, and the submit button. Field captions, values and lookup lists come from the
' inherited ClientContact object, and page messages come from ClientContact_add.
Imports ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED
Imports System.Web
Imports System.Web.UI

Namespace Global.ASP

    ''' <summary>
    ''' Page class that adds only rendering and setup; field values, lookups and messages come from
    ''' the inherited base page, whose members are read but never assigned here.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class ClientContactadd
        Inherits Global.ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED.ClientContactadd

        ''' <summary>
        ''' Shared across all instances; False until the first constructor run has filled the two
        ''' shared fields below.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Handle to the page's embedded string resource, from which the WriteUTF8ResourceString
        ''' calls copy their static markup slices.
        ''' </summary>
        Private Shared __stringResource As Object
        ''' <summary>
        ''' Wrapped list of the files this page depends on, built once and reattached to each
        ''' instance in FrameworkInitialize.
        ''' </summary>
        Private Shared __fileDependencies As Object

        ''' <summary>
        ''' Sets the page's virtual path on every instance, but reads the string resource and builds
        ''' the dependency list only for the first instance in the application domain.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            MyBase.New()
            Me.AppRelativeVirtualPath = "~/admin/ClientContactadd.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' Dim (5) in Visual Basic gives six slots, indexes 0 through 5, which matches the
                ' six paths assigned below.
                Dim dependencies(5) As String
                dependencies(0) = "~/admin/ClientContactadd.aspx"
                dependencies(1) = "~/admin/ewmenu.ascx"
                dependencies(2) = "~/admin/ewmenu.ascx.vb"
                dependencies(3) = "~/admin/masterpage.master"
                dependencies(4) = "~/admin/masterpage.master.vb"
                dependencies(5) = "~/admin/ClientContactadd.aspx.vb"
                ' The six paths are the page, its code file, the menu control and the master page
                ' with their code files, so a change to any of them can invalidate the compiled
                ' page.
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' Runs for every instance, outside the one-time block. HttpServerUtility.ScriptTimeout
            ' is measured in seconds, so this value effectively removes the request time limit for
            ' the page.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Template build callback registered for the "Content" placeholder. It creates no child
        ''' controls; it only makes __RenderContent draw the container's output.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlContent(ByVal __ctrl As Control)
            __ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf __RenderContent))
        End Sub

        ''' <summary>
        ''' Writes the whole content area in a fixed order: the validation script, the title and
        ''' back link, the header and message, the field rows, and the submit button and footer.
        ''' Each field row appears only when that field's Visible flag is set, so hidden fields
        ''' produce no markup at all.
        ''' </summary>
        Private Sub __RenderContent(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
            ' Copies a fixed block of markup from the shared string resource, here the start of
            ' the validation script, given by a byte offset and length. These offsets only match
            ' the resource loaded in the constructor.
            Me.WriteUTF8ResourceString(__w, 19797, 852, True)
            ' Captions are inserted into JavaScript string literals, so they go through
            ' ew_JsEncode2 rather than HTML encoding. This keeps a quote in a caption from ending
            ' the literal early.
            __w.Write(AspNetMaker9_Travel_System_Centralized.ew_JsEncode2(ClientContact.RegisteredFromApplicationID.FldCaption))
            __w.Write(""");" & vbCrLf & vbTab & vbTab & "elm = fobj.elements[""x"" + infix + ""_ClientID""];" & vbCrLf & vbTab & vbTab & "if (elm && !ew_HasValue(elm))" & vbCrLf & vbTab & vbTab & vbTab & "return ew_OnError(this, elm, ewLanguage.Phrase(""EnterRequiredField"") + "" - ")
            __w.Write(AspNetMaker9_Travel_System_Centralized.ew_JsEncode2(ClientContact.ClientID.FldCaption))
            __w.Write(""");" & vbCrLf & vbTab & vbTab & "elm = fobj.elements[""x"" + infix + ""_ClientContactTypeID""];" & vbCrLf & vbTab & vbTab & "if (elm && !ew_HasValue(elm))" & vbCrLf & vbTab & vbTab & vbTab & "return ew_OnError(this, elm, ewLanguage.Phrase(""EnterRequiredField"") + "" - ")
            __w.Write(AspNetMaker9_Travel_System_Centralized.ew_JsEncode2(ClientContact.ClientContactTypeID.FldCaption))
            __w.Write(""");" & vbCrLf & vbTab & vbTab & "elm = fobj.elements[""x"" + infix + ""_Contact""];" & vbCrLf & vbTab & vbTab & "if (elm && !ew_HasValue(elm))" & vbCrLf & vbTab & vbTab & vbTab & "return ew_OnError(this, elm, ewLanguage.Phrase(""EnterRequiredField"") + "" - ")
            __w.Write(AspNetMaker9_Travel_System_Centralized.ew_JsEncode2(ClientContact.Contact.FldCaption))
            ' Sort is not required but must parse as an integer, and the check is skipped when the
            ' element is a hidden input. Its message comes from Sort.FldErrMsg instead of the
            ' required-field phrase.
            __w.Write(""");" & vbCrLf & vbTab & vbTab & "elm = fobj.elements[""x"" + infix + ""_Sort""];" & vbCrLf & vbTab & vbTab & "if (elm && elm.type != ""hidden"" && !ew_CheckInteger(elm.value)) // skip hidden field" & vbCrLf & vbTab & vbTab & vbTab & "return ew_OnError(this, elm, """)
            __w.Write(AspNetMaker9_Travel_System_Centralized.ew_JsEncode2(ClientContact.Sort.FldErrMsg))
            ' Resource slice that ends the validation function and continues the script up to the
            ' ValidateRequired assignment written next.
            Me.WriteUTF8ResourceString(__w, 20649, 1113, True)
            ' Turns on the script's required-field checks for this form object; the checks written
            ' above run only when this flag is true.
            __w.Write(vbCrLf & "ClientContact_add.ValidateRequired = true; // uses JavaScript validation" & vbCrLf)
            ' Resource slice that finishes the script and opens the heading paragraph, whose text
            ' is built from the "Add" phrase, the table-type phrase and the table caption.
            Me.WriteUTF8ResourceString(__w, 21762, 793, True)
            __w.Write(Language.Phrase("Add"))
            __w.Write("&nbsp;")
            __w.Write(Language.Phrase("TblTypeTABLE"))
            __w.Write(ClientContact.TableCaption)
            __w.Write("</p>" & vbCrLf & "<p class=""aspnetmaker""><a href=""")
            ' ReturnUrl is written into the href as is, with no encoding in this method.
            __w.Write(ClientContact.ReturnUrl)
            __w.Write(""">")
            __w.Write(Language.Phrase("GoBack"))
            __w.Write("</a></p>" & vbCrLf)
            ' Called between the back link and the form, so the page header and any pending
            ' message appear above the field table. These calls take no writer argument.
            ClientContact_add.ShowPageHeader()
            ClientContact_add.ShowMessage()
            ' Resource slice that opens the form and the field table that the visible rows below
            ' fill in.
            Me.WriteUTF8ResourceString(__w, 22555, 431, True)
            ' Each lookup field follows the same pattern: caption plus required indicator, a
            ' select element, and one option per lookup entry. The first four fields carry
            ' FieldRequiredIndicator, matching the four required checks in the script.
            If ClientContact.RegisteredFromApplicationID.Visible Then
                __w.Write(vbCrLf & vbTab & "<tr id=""r_RegisteredFromApplicationID""")
                __w.Write(ClientContact.RowAttributes)
                __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
                __w.Write(ClientContact.RegisteredFromApplicationID.FldCaption)
                __w.Write(Language.Phrase("FieldRequiredIndicator"))
                __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
                __w.Write(ClientContact.RegisteredFromApplicationID.CellAttributes)
                __w.Write("><span id=""el_RegisteredFromApplicationID"">" & vbCrLf & "<select id=""x_RegisteredFromApplicationID"" name=""x_RegisteredFromApplicationID""")
                __w.Write(ClientContact.RegisteredFromApplicationID.EditAttributes)
                __w.Write(">" & vbCrLf)
                ' emptywrk, alwrk, odwrk and selwrk are not declared in this class. emptywrk
                ' becomes False only when some option matches the current value.
                emptywrk = True
                ' When EditValue is not an ArrayList, no options are written and the select is
                ' rendered empty.
                If AspNetMaker9_Travel_System_Centralized.ew_IsArrayList(ClientContact.RegisteredFromApplicationID.EditValue) Then
                    alwrk = CType(ClientContact.RegisteredFromApplicationID.EditValue, ArrayList)
                    ' Each entry is an OrderedDictionary read by position: index 0 is the option
                    ' value and index 1 is the display text. For example, entries ("3","A") and
                    ' ("5","B") with CurrentValue "5" produce two options, and only the second is
                    ' selected.
                    For applicationIndex As Integer = 0 To alwrk.Count - 1
                        odwrk = CType(alwrk(applicationIndex), System.Collections.Specialized.OrderedDictionary)
                        ' ew_SameStr compares the lookup key with the current value, so a
                        ' previously posted value stays selected when the form is shown again.
                        If AspNetMaker9_Travel_System_Centralized.ew_SameStr(odwrk(0), ClientContact.RegisteredFromApplicationID.CurrentValue) Then
                            selwrk = " selected=""selected"""
                            emptywrk = False
                        Else
                            selwrk = ""
                        End If
                        __w.Write(vbCrLf & "<option value=""")
                        __w.Write(AspNetMaker9_Travel_System_Centralized.ew_HtmlEncode(odwrk(0)))
                        __w.Write("""")
                        __w.Write(selwrk)
                        __w.Write(">" & vbCrLf)
                        ' Unlike the value attribute two writes earlier, the display text is
                        ' written without ew_HtmlEncode.
                        __w.Write(odwrk(1))
                        __w.Write(vbCrLf & "</option>" & vbCrLf)
                    Next
                End If
                __w.Write(vbCrLf & "</select>" & vbCrLf & "</span>")
                __w.Write(ClientContact.RegisteredFromApplicationID.CustomMsg)
                __w.Write("</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
            End If
            ' Same select-rendering loop as the previous field, driven by ClientID's EditValue
            ' list and CurrentValue.
            If ClientContact.ClientID.Visible Then
                __w.Write(vbCrLf & vbTab & "<tr id=""r_ClientID""")
                __w.Write(ClientContact.RowAttributes)
                __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
                __w.Write(ClientContact.ClientID.FldCaption)
                __w.Write(Language.Phrase("FieldRequiredIndicator"))
                __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
                __w.Write(ClientContact.ClientID.CellAttributes)
                __w.Write("><span id=""el_ClientID"">" & vbCrLf & "<select id=""x_ClientID"" name=""x_ClientID""")
                __w.Write(ClientContact.ClientID.EditAttributes)
                __w.Write(">" & vbCrLf)
                emptywrk = True
                If AspNetMaker9_Travel_System_Centralized.ew_IsArrayList(ClientContact.ClientID.EditValue) Then
                    alwrk = CType(ClientContact.ClientID.EditValue, ArrayList)
                    For clientIndex As Integer = 0 To alwrk.Count - 1
                        odwrk = CType(alwrk(clientIndex), System.Collections.Specialized.OrderedDictionary)
                        If AspNetMaker9_Travel_System_Centralized.ew_SameStr(odwrk(0), ClientContact.ClientID.CurrentValue) Then
                            selwrk = " selected=""selected"""
                            emptywrk = False
                        Else
                            selwrk = ""
                        End If
                        __w.Write(vbCrLf & "<option value=""")
                        __w.Write(AspNetMaker9_Travel_System_Centralized.ew_HtmlEncode(odwrk(0)))
                        __w.Write("""")
                        __w.Write(selwrk)
                        __w.Write(">" & vbCrLf)
                        __w.Write(odwrk(1))
                        __w.Write(vbCrLf & "</option>" & vbCrLf)
                    Next
                End If
                __w.Write(vbCrLf & "</select>" & vbCrLf & "</span>")
                __w.Write(ClientContact.ClientID.CustomMsg)
                __w.Write("</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
            End If
            ' Same select-rendering loop again, for the contact type lookup.
            If ClientContact.ClientContactTypeID.Visible Then
                __w.Write(vbCrLf & vbTab & "<tr id=""r_ClientContactTypeID""")
                __w.Write(ClientContact.RowAttributes)
                __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
                __w.Write(ClientContact.ClientContactTypeID.FldCaption)
                __w.Write(Language.Phrase("FieldRequiredIndicator"))
                __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
                __w.Write(ClientContact.ClientContactTypeID.CellAttributes)
                __w.Write("><span id=""el_ClientContactTypeID"">" & vbCrLf & "<select id=""x_ClientContactTypeID"" name=""x_ClientContactTypeID""")
                __w.Write(ClientContact.ClientContactTypeID.EditAttributes)
                __w.Write(">" & vbCrLf)
                emptywrk = True
                If AspNetMaker9_Travel_System_Centralized.ew_IsArrayList(ClientContact.ClientContactTypeID.EditValue) Then
                    alwrk = CType(ClientContact.ClientContactTypeID.EditValue, ArrayList)
                    For typeIndex As Integer = 0 To alwrk.Count - 1
                        odwrk = CType(alwrk(typeIndex), System.Collections.Specialized.OrderedDictionary)
                        If AspNetMaker9_Travel_System_Centralized.ew_SameStr(odwrk(0), ClientContact.ClientContactTypeID.CurrentValue) Then
                            selwrk = " selected=""selected"""
                            emptywrk = False
                        Else
                            selwrk = ""
                        End If
                        __w.Write(vbCrLf & "<option value=""")
                        __w.Write(AspNetMaker9_Travel_System_Centralized.ew_HtmlEncode(odwrk(0)))
                        __w.Write("""")
                        __w.Write(selwrk)
                        __w.Write(">" & vbCrLf)
                        __w.Write(odwrk(1))
                        __w.Write(vbCrLf & "</option>" & vbCrLf)
                    Next
                End If
                __w.Write(vbCrLf & "</select>" & vbCrLf & "</span>")
                __w.Write(ClientContact.ClientContactTypeID.CustomMsg)
                __w.Write("</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
            End If
            ' Free-text field rendered as an input whose maxlength of 500 is enforced only in the
            ' browser. Its required check lives in the validation script above.
            If ClientContact.Contact.Visible Then
                __w.Write(vbCrLf & vbTab & "<tr id=""r_Contact""")
                __w.Write(ClientContact.RowAttributes)
                __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
                __w.Write(ClientContact.Contact.FldCaption)
                __w.Write(Language.Phrase("FieldRequiredIndicator"))
                __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
                __w.Write(ClientContact.Contact.CellAttributes)
                __w.Write("><span id=""el_Contact"">" & vbCrLf & "<input type=""text"" name=""x_Contact"" id=""x_Contact"" size=""80"" maxlength=""500"" value=""")
                ' EditValue is placed inside the quoted value attribute exactly as the field
                ' object supplies it.
                __w.Write(ClientContact.Contact.EditValue)
                __w.Write("""")
                __w.Write(ClientContact.Contact.EditAttributes)
                __w.Write(" />" & vbCrLf & "</span>")
                __w.Write(ClientContact.Contact.CustomMsg)
                __w.Write("</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
            End If
            ' Checkbox row with no required indicator. An unchecked box posts no x_IsActive value,
            ' so only "1" ever arrives from this control.
            If ClientContact.IsActive.Visible Then
                __w.Write(vbCrLf & vbTab & "<tr id=""r_IsActive""")
                __w.Write(ClientContact.RowAttributes)
                __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
                __w.Write(ClientContact.IsActive.FldCaption)
                __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
                __w.Write(ClientContact.IsActive.CellAttributes)
                __w.Write("><span id=""el_IsActive"">" & vbCrLf)
                ' The box is pre-checked only when CurrentValue compares equal to "1". Any other
                ' value, including empty, leaves it unchecked.
                If AspNetMaker9_Travel_System_Centralized.ew_SameStr(ClientContact.IsActive.CurrentValue, "1") Then
                    selwrk = " checked=""checked"""
                Else
                    selwrk = ""
                End If
                __w.Write(vbCrLf & "<input type=""checkbox"" name=""x_IsActive"" id=""x_IsActive"" value=""1""")
                __w.Write(selwrk)
                __w.Write(ClientContact.IsActive.EditAttributes)
                __w.Write(" />" & vbCrLf & "</span>")
                __w.Write(ClientContact.IsActive.CustomMsg)
                __w.Write("</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
            End If
            ' Optional numeric field. Its integer check is done client-side by the script written
            ' at the top of this method.
            If ClientContact.Sort.Visible Then
                __w.Write(vbCrLf & vbTab & "<tr id=""r_Sort""")
                __w.Write(ClientContact.RowAttributes)
                __w.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
                __w.Write(ClientContact.Sort.FldCaption)
                __w.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
                __w.Write(ClientContact.Sort.CellAttributes)
                __w.Write("><span id=""el_Sort"">" & vbCrLf & "<input type=""text"" name=""x_Sort"" id=""x_Sort"" size=""30"" value=""")
                __w.Write(ClientContact.Sort.EditValue)
                __w.Write("""")
                __w.Write(ClientContact.Sort.EditAttributes)
                __w.Write(" />" & vbCrLf & "</span>")
                __w.Write(ClientContact.Sort.CustomMsg)
                __w.Write("</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
            End If
            ' Closes the field table and wrappers, then starts the single submit button, named
            ' btnAction, that posts the form.
            __w.Write(vbCrLf & "</table>" & vbCrLf & "</div>" & vbCrLf & "</td></tr></table>" & vbCrLf & "<p />" & vbCrLf & "<input type=""submit"" name=""btnAction"" id=""btnAction"" value=""")
            __w.Write(AspNetMaker9_Travel_System_Centralized.ew_BtnCaption(Language.Phrase("AddBtn")))
            __w.Write(""" />" & vbCrLf & "</form>" & vbCrLf)
            ' Runs after the form is closed, so the footer appears below the submit button.
            ClientContact_add.ShowPageFooter()
            ' Empty startup script block: it contains only commented-out sample code, so nothing
            ' runs on load.
            __w.Write(vbCrLf & "<script language=""JavaScript"" type=""text/javascript"">" & vbCrLf & "<!--" & vbCrLf & "// Write your table-specific startup script here" & vbCrLf & "// document.write(""page loaded"");" & vbCrLf & "//-->" & vbCrLf & "</script>" & vbCrLf)
        End Sub

        ''' <summary>
        ''' Sets up the page before its controls load. The master page must be assigned at this
        ''' stage, because the content template only takes effect inside the master's placeholder.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As ClientContactadd)
            ' Code page 65001 is UTF-8, the same encoding the WriteUTF8ResourceString calls write.
            __ctrl.CodePage = 65001
            __ctrl.MasterPageFile = "masterpage.master"
            ' Sets the request culture before any content is built, so culture-dependent
            ' formatting applies to the render.
            Me.InitializeCulture()
            ' Attaches the render builder to the master page's "Content" placeholder. The literal
            ' added next sits outside any placeholder.
            Me.AddContentTemplate("Content", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControlContent)))
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        End Sub

        ''' <summary>
        ''' The order matters: the string resource pointer must be set before rendering can read
        ''' resource slices, and the dependencies are added once the control tree exists.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' Uses the handle loaded once by the constructor; offset 0 is the base that the slice
            ' offsets in __RenderContent count from.
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            ' Attaches the shared dependency list built in the constructor to this instance.
            Me.AddWrappedFileDependencies(__fileDependencies)
        End Sub

        ''' <summary>
        ''' Fixed hash that identifies this page type to the ASP.NET runtime; it must stay the same
        ''' for the same page.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 468655477
        End Function

        ''' <summary>
        ''' Passes the request straight to the base page's processing pipeline without changing it.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub

    End Class

End Namespace

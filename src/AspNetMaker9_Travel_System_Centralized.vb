Imports System.IO
Imports System.Globalization
Imports System.Collections.Specialized
Imports System.Text.RegularExpressions

'
' Base page class: page-level objects, global settings and shared functions
'
Partial Public Class AspNetMaker9_Travel_System_Centralized
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ' Row types
    Public Const EW_ROWTYPE_VIEW As Integer = 1
    Public Const EW_ROWTYPE_ADD As Integer = 2
    Public Const EW_ROWTYPE_EDIT As Integer = 3
    Public Const EW_ROWTYPE_SEARCH As Integer = 4
    Public Const EW_ROWTYPE_AGGREGATEINIT As Integer = 6

    ' Debug
    Public Const EW_DEBUG_ENABLED As Boolean = False

    ' Date/time format of formats 8 and 11
    Public Const EW_DATETIME_FORMAT As String = "yyyy/MM/dd HH:mm:ss"

    ' Global variables (one set per request thread, reset for each page)
    <ThreadStatic()> Public Shared gsFormError As String
    ''' <summary>
    ''' Set by a page object's Page_Init from its table's Export value, where a non-empty export
    ''' query parameter overrides it, and read by ew_Header to pick the content type. ThreadStatic
    ''' keeps each request thread's value apart.
    ''' </summary>
    <ThreadStatic()> Public Shared gsExport As String
    ''' <summary>
    ''' Base name of the download: ew_Header appends the extension, so "Users" with export "csv"
    ''' becomes the attachment name Users.csv.
    ''' </summary>
    <ThreadStatic()> Public Shared gsExportFile As String

    ' Table objects
    Public Property Users As cUsers
    Public Property SocialNetwork As cSocialNetwork
    Public Property CurrencyDictionary As cCurrencyDictionary
    Public Property ClientContact As cClientContact
    Public Property UploadFiles As cUploadFiles
    ''' <summary>
    ''' Each table object starts as Nothing. A page object's constructor creates the ones it needs
    ''' and stores them here, so every page object of one page shares a single instance.
    ''' </summary>
    Public Property CompanyBranchContactDictionary As cCompanyBranchContactDictionary
    Public Property CompanyRequestRegeister As cCompanyRequestRegeister

    ' Current page object, language, security and connection
    Public CurrentPage As AspNetMakerPage
    ''' <summary>
    ''' Language, Security and Conn are reached through AspNetMakerPage's forwarding properties, so
    ''' a value set from any page object is stored here on the parent page.
    ''' </summary>
    Public Language As cLanguage
    Public Security As cAdvancedSecurity
    Public Conn As cConnection

    ' Working variables (used by the compiled pages)
    Public alwrk As ArrayList
    Public odwrk As OrderedDictionary
    Public selwrk As String
    Public emptywrk As Boolean

    ''' <summary>
    ''' Resets the per-thread globals for each new page. Request threads are reused, so without this
    ''' an export setting from an earlier request on the same thread would reach ew_Header.
    ''' </summary>
    Public Sub New()
        gsFormError = ""
        gsExport = ""
        gsExportFile = ""
    End Sub

    ' Global Page Loading event
    Public Sub Page_Loading()
    End Sub

    ' Global Page Unloaded event
    Public Sub Page_Unloaded()
    End Sub

    '
    ' Write HTTP header
    '
    Public Shared Sub ew_Header(ByVal cache As Boolean)
        Dim r As HttpResponse = HttpContext.Current.Response
        ' Uncached pages are marked no-cache and no-store and given an expiry one day in the past,
        ' so neither browsers nor proxies reuse them.
        If Not cache Then ' No caching
            r.Cache.SetCacheability(HttpCacheability.NoCache)
            r.Cache.SetNoStore()
            r.Cache.SetExpires(DateTime.Now.AddDays(-1))
        End If
        ' HTML in UTF-8 is the default; the export cases below override the content type.
        r.ContentType = "text/html"
        r.Charset = "utf-8"

        ' Export
        Dim sExt As String
        ' The export type picks the content type and file extension. "html" keeps text/html, and
        ' any other value, empty included, leaves the response inline with no Content-Disposition
        ' header.
        Select Case gsExport
            Case "excel" : r.ContentType = "application/vnd.ms-excel" : sExt = ".xls"
            Case "word" : r.ContentType = "application/vnd.ms-word" : sExt = ".doc"
            Case "csv" : r.ContentType = "text/csv" : sExt = ".csv"
            Case "xml" : r.ContentType = "text/xml" : sExt = ".xml"
            Case "html" : sExt = ".html"
            Case Else : Exit Sub
        End Select
        ' Sent as an attachment so the browser downloads the export instead of showing it.
        r.AppendHeader("Content-Disposition", "attachment; filename=" & gsExportFile & sExt)
    End Sub

    ' Session value
    Public Shared Property ew_Session(ByVal name As String) As Object
        Get
            ' Works from any class during a request because pages implement IRequiresSessionState;
            ' a name never set reads as Nothing.
            Return HttpContext.Current.Session(name)
        End Get
        Set(ByVal value As Object)
            HttpContext.Current.Session(name) = value
        End Set
    End Property

    ' Cookie value (read from the request, written to the response, expires in a year)
    Public Shared Property ew_Cookie(ByVal name As String) As String
        Get
            ' A missing cookie reads as "", so callers can compare without a null check.
            Dim c As HttpCookie = HttpContext.Current.Request.Cookies(name)
            If c Is Nothing Then Return ""
            Return c.Value
        End Get
        Set(ByVal value As String)
            ' The new cookie goes on the response, replacing any cookie of that name already set
            ' there, and lasts one year from now.
            Dim c As New HttpCookie(name, value)
            c.Expires = DateTime.Now.AddYears(1)
            HttpContext.Current.Response.Cookies.Set(c)
        End Set
    End Property

    ' Add message (messages joined by "<br />")
    Public Shared Sub ew_AddMessage(ByRef msg As String, ByVal msgtoadd As String)
        ' Blank additions are dropped. Starting from "", adding "A" then "B" gives "A<br />B".
        If ew_Empty(msgtoadd) Then Exit Sub
        If ew_NotEmpty(msg) Then msg &= "<br />"
        msg &= msgtoadd
    End Sub

    ' Write to response
    Public Shared Sub ew_Write(ByVal value As Object)
        HttpContext.Current.Response.Write(Convert.ToString(value))
    End Sub

    ' End response
    Public Shared Sub ew_End()
        ' Response.End stops the request, so code after a call to this does not run.
        HttpContext.Current.Response.End()
    End Sub

    ' Check if empty (Nothing, DBNull or blank)
    Public Shared Function ew_Empty(ByVal value As Object) As Boolean
        ' Whitespace counts as empty: "  " is empty, while 0 is not, since it converts to "0".
        Return value Is Nothing OrElse IsDBNull(value) OrElse Convert.ToString(value).Trim() = ""
    End Function

    ' Check if not empty
    Public Shared Function ew_NotEmpty(ByVal value As Object) As Boolean
        Return Not ew_Empty(value)
    End Function

    ' Current page file name
    Public Shared Function ew_CurrentPage() As String
        ' Only the file name of the requested path, without folders or query string.
        Return Path.GetFileName(HttpContext.Current.Request.FilePath)
    End Function

    ' Current URL (path and query string)
    Public Shared Function ew_CurrentUrl() As String
        Return HttpContext.Current.Request.RawUrl
    End Function

    ' Page name of a URL
    Public Shared Function ew_GetPageName(ByVal url As String) As String
        ' Drops the query string, then keeps what follows the last "/": "admin/list.aspx?id=1"
        ' gives "list.aspx". With no "/", LastIndexOf is -1 and the whole path is kept.
        Dim sPath As String = Convert.ToString(url).Split("?"c)(0)
        Return sPath.Substring(sPath.LastIndexOf("/") + 1)
    End Function

    ' Full URL of a URL relative to the current request
    Public Shared Function ew_ConvertFullUrl(ByVal url As String) As String
        ' Empty values and values that already carry a scheme come back unchanged. Others resolve
        ' against the current request URL, so a bare page name lands in the current page's folder.
        If ew_Empty(url) OrElse url.Contains("://") Then Return url
        Return New Uri(HttpContext.Current.Request.Url, url).AbsoluteUri
    End Function

    ' Query string value
    Public Shared Function ew_Get(ByVal name As String) As String
        ' Missing parameters read as "", which is what the pages compare against.
        Return If(HttpContext.Current.Request.QueryString(name), "")
    End Function

    ' Form value
    Public Shared Function ew_Post(ByVal name As String) As String
        Return If(HttpContext.Current.Request.Form(name), "")
    End Function

    ' Physical path of a path relative to the site root
    Public Shared Function ew_MapPath(ByVal relative As String) As String
        ' The root is the application's physical folder.
        Return Path.Combine(HttpRuntime.AppDomainAppPath, relative)
    End Function

    ' Upload path (URL path, or physical path with the folder created)
    Public Shared Function ew_UploadPathEx(ByVal physical As Boolean, ByVal sPath As String) As String
        ' The physical form creates the folder under admin/ if needed (CreateDirectory does
        ' nothing when it exists). It ends the path with a separator so a file name can be
        ' appended.
        If physical Then
            Dim sDir As String = ew_MapPath("admin/" & sPath)
            Directory.CreateDirectory(sDir)
            If Not sDir.EndsWith(Path.DirectorySeparatorChar) Then sDir &= Path.DirectorySeparatorChar
            Return sDir
        End If
        ' The URL form starts from the application's virtual path: "/" gives "/admin/" & sPath,
        ' and "/app" gives "/app/admin/" & sPath.
        Dim sUrl As String = HttpRuntime.AppDomainAppVirtualPath
        If Not sUrl.EndsWith("/") Then sUrl &= "/"
        Return sUrl & "admin/" & sPath
    End Function

    ' Delete file
    Public Shared Sub ew_DeleteFile(ByVal sFile As String)
        ' An absent file is skipped rather than raising an error.
        If File.Exists(sFile) Then File.Delete(sFile)
    End Sub

    ' Delete temporary images (export)
    Public Shared Sub ew_DeleteTmpImages()
        ' Only files directly in admin/uploads/tmp are deleted. Subfolders stay, and a missing
        ' folder is a no-op.
        Dim sDir As String = ew_MapPath("admin/uploads/tmp")
        If Not Directory.Exists(sDir) Then Exit Sub
        For Each sFile As String In Directory.GetFiles(sDir)
            File.Delete(sFile)
        Next
    End Sub

    ' Debug message (to the ASP.NET trace)
    Public Shared Sub ew_SetDebugMsg(ByVal msg As String)
        ' Trace output appears only when ASP.NET tracing is enabled.
        HttpContext.Current.Trace.Write("ew_SetDebugMsg", msg)
    End Sub

    ' Audit trail of login/logout
    Public Shared Sub ew_WriteAuditTrailOnLogInOut(ByVal action As String, ByVal usr As String)
        ' Writes one tab-separated line per event: invariant-culture timestamp, user, action.
        ' AppendAllText creates the log file on first use.
        File.AppendAllText(ew_MapPath("App_Data/audittrail.log"), DateTime.Now.ToString(EW_DATETIME_FORMAT, CultureInfo.InvariantCulture) & vbTab & usr & vbTab & action & Environment.NewLine)
    End Sub

    ' Remove XSS (tags, event handlers, script URLs, control characters)
    Public Shared Function ew_RemoveXSS(ByVal val As String) As String
        ' Pass one removes any tag and every control character other than tab, line feed and
        ' carriage return. The closing ">" is optional, so an unclosed "<" removes the rest of the
        ' text: "a<b>c" gives "ac" and "1 < 2" gives "1 ".
        Dim s As String = Regex.Replace(Convert.ToString(val), "[\x00-\x08\x0b\x0c\x0e-\x1f]|<[^>]*>?", "")
        ' Pass two removes event-handler attributes such as "onclick=", in any case and with
        ' spaces before the "=".
        s = Regex.Replace(s, "\bon[a-z]+\s*=", "", RegexOptions.IgnoreCase)
        ' Pass three removes "javascript:" and "vbscript:" prefixes, in any case and with any
        ' spaces before the colon.
        Return Regex.Replace(s, "(javascript|vbscript)\s*:", "", RegexOptions.IgnoreCase)
    End Function

    ' Compare as strings
    Public Shared Function ew_SameStr(ByVal v1 As Object, ByVal v2 As Object) As Boolean
        ' Nothing and "" compare equal, as both convert to "".
        Return Convert.ToString(v1) = Convert.ToString(v2)
    End Function

    ' Compare as strings, case-insensitive
    Public Shared Function ew_SameText(ByVal v1 As Object, ByVal v2 As Object) As Boolean
        Return String.Equals(Convert.ToString(v1), Convert.ToString(v2), StringComparison.OrdinalIgnoreCase)
    End Function

    ' Adjust SQL value (double single quotes)
    Public Shared Function ew_AdjustSql(ByVal value As Object) As String
        ' Doubles single quotes for a value placed in a single-quoted SQL literal: O'Brien becomes
        ' O''Brien.
        Return Convert.ToString(value).Replace("'", "''")
    End Function

    ' Add filter (AND)
    Public Shared Sub ew_AddFilter(ByRef filter As String, ByVal newfilter As String)
        ' Blank filters are ignored. "" plus "A=1" gives "A=1"; adding "B=2 OR C=3" then gives
        ' "(A=1) AND (B=2 OR C=3)", the parentheses keeping each filter's own OR inside it.
        If ew_Empty(newfilter) Then Exit Sub
        If ew_NotEmpty(filter) Then
            filter = "(" & filter & ") AND (" & newfilter & ")"
        Else
            filter = newfilter
        End If
    End Sub

    ' Format date/time (formats 8 and 11: yyyy/MM/dd HH:mm:ss); other values unchanged
    Public Shared Function ew_FormatDateTime(ByVal value As Object, ByVal fmt As Integer) As Object
        Dim dt As DateTime
        ' DateTime values are used directly. Strings are parsed with the current culture, and
        ' empty or unparseable input comes back unchanged.
        If TypeOf value Is DateTime Then
            dt = value
        ElseIf ew_Empty(value) OrElse Not DateTime.TryParse(Convert.ToString(value), dt) Then
            Return value
        End If
        ' Any value reaching here is written as yyyy/MM/dd HH:mm:ss in the invariant culture.
        Return dt.ToString(EW_DATETIME_FORMAT, CultureInfo.InvariantCulture)
    End Function

    ' Unformat date/time (formatted text to DateTime); empty or invalid values unchanged
    Public Shared Function ew_UnformatDateTime(ByVal value As Object, ByVal fmt As Integer) As Object
        Dim dt As DateTime
        Dim s As String = Convert.ToString(value).Trim()
        ' DateTime input is returned as is.
        If TypeOf value Is DateTime Then Return value
        ' The two invariant formats are tried first, so text made by ew_FormatDateTime, or a bare
        ' yyyy/MM/dd date, parses the same under any culture. Other text falls back to a
        ' current-culture parse, which is skipped for empty text.
        If DateTime.TryParseExact(s, New String() {EW_DATETIME_FORMAT, "yyyy/MM/dd"}, CultureInfo.InvariantCulture, DateTimeStyles.None, dt) _
            OrElse (s <> "" AndAlso DateTime.TryParse(s, dt)) Then Return dt
        ' Text that neither parse accepts is returned unchanged rather than raising an error.
        Return value
    End Function

    ' Current date/time
    Public Shared Function ew_CurrentDateTime() As DateTime
        Return DateTime.Now
    End Function

    ' Check integer (empty passes)
    Public Shared Function ew_CheckInteger(ByVal value As String) As Boolean
        ' Blank input passes; otherwise only an optional sign followed by digits passes: "+12"
        ' passes, while "1.5" and "1e3" fail.
        Return ew_Empty(value) OrElse Regex.IsMatch(value.Trim(), "^[+-]?[0-9]+$")
    End Function

    ' Convert to Boolean
    Public Shared Function ew_ConvertToBool(ByVal value As Object) As Boolean
        If ew_Empty(value) Then Return False
        If TypeOf value Is Boolean Then Return value
        ' Numeric text is true when non-zero ("2" true, "0" false). Other text is true only for
        ' true, yes, y or on, in any case.
        Dim s As String = Convert.ToString(value).Trim().ToLower()
        Dim d As Double
        If Double.TryParse(s, d) Then Return d <> 0
        Return s = "true" OrElse s = "yes" OrElse s = "y" OrElse s = "on"
    End Function

    ' Convert to Integer (0 if not numeric)
    Public Shared Function ew_ConvertToInt(ByVal value As Object) As Integer
        Dim d As Double
        ' Fix truncates toward zero: "3.9" gives 3 and "-3.9" gives -3. Non-numeric text and
        ' values beyond the Integer range give 0.
        If Double.TryParse(Convert.ToString(value), d) AndAlso Math.Abs(d) <= Integer.MaxValue Then Return CInt(Fix(d))
        Return 0
    End Function

    ' Check if ArrayList
    Public Shared Function ew_IsArrayList(ByVal value As Object) As Boolean
        Return TypeOf value Is ArrayList
    End Function

    ' HTML encode
    Public Shared Function ew_HtmlEncode(ByVal value As Object) As String
        Return HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function

    ' Encode for a double-quoted JavaScript string
    Public Shared Function ew_JsEncode2(ByVal value As Object) As String
        ' Backslashes are escaped first so the backslashes added for quotes and line breaks are
        ' not doubled: a"b becomes a\"b.
        Return Convert.ToString(value).Replace("\", "\\").Replace("""", "\""").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n")
    End Function

    ' Button caption (attribute value)
    Public Shared Function ew_BtnCaption(ByVal caption As String) As String
        ' Captions go into an attribute value, so they are HTML-encoded.
        Return ew_HtmlEncode(caption)
    End Function

    ' Set attributes from name/value pairs
    Public Shared Sub ew_SetAttr(ByVal attrs As cAttributes, ByVal pairs As String(,))
        ' Each row of pairs is one attribute: column 0 holds the name and column 1 the value.
        For i As Integer = 0 To pairs.GetUpperBound(0)
            attrs(pairs(i, 0)) = pairs(i, 1)
        Next
    End Sub

    ' CRC32 (IEEE) of the UTF-8 text
    Public Shared Function CRC32(ByVal value As Object) As UInteger
        ' Reflected CRC-32, computed bit by bit. It starts with all ones, folds in each byte, and
        ' shifts eight times, XORing in the polynomial whenever the low bit is set. The result is
        ' complemented at the end, so empty text gives 0.
        Dim c As UInteger = &HFFFFFFFFUI
        For Each b As Byte In System.Text.Encoding.UTF8.GetBytes(Convert.ToString(value))
            c = c Xor b
            For i As Integer = 1 To 8
                c = If((c And 1UI) <> 0UI, (c >> 1) Xor &HEDB88320UI, c >> 1)
            Next
        Next
        Return Not c
    End Function

    ' MD5 (lowercase hex) of the UTF-8 text
    Public Shared Function MD5(ByVal value As String) As String
        Using h As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
            ' Gives 32 lowercase hex characters: BitConverter yields dash-separated uppercase
            ' pairs, and the dashes are removed and the text lowered.
            Return BitConverter.ToString(h.ComputeHash(System.Text.Encoding.UTF8.GetBytes(Convert.ToString(value)))).Replace("-", "").ToLower()
        End Using
    End Function

    ' Current user ID
    Public Shared Function CurrentUserID() As Object
        ' Nothing when the session holds no user ID.
        Return ew_Session("Travel_System_Centralized_Status_UserID")
    End Function

    ' Current parent user ID
    Public Shared Function CurrentParentUserID() As Object
        Return ew_Session("Travel_System_Centralized_Status_ParentUserID")
    End Function

    '
    ' Base class of the page objects
    '
    Public Class AspNetMakerPage
        ''' <summary>
        ''' The page instance owning this object. The forwarding properties below read and write
        ''' through it, so it must be set before any of them is used.
        ''' </summary>
        Public m_ParentPage As AspNetMaker9_Travel_System_Centralized
        Public m_Page As AspNetMakerPage
        Public m_PageID As String
        Public m_PageObjName As String
        Public m_PageObjTypeName As String
        Public m_TableName As String
        ''' <summary>
        ''' m_Table and CurrentTable are set by a page object's constructor to the table it works
        ''' on.
        ''' </summary>
        Public m_Table As cTable
        Public CurrentTable As cTable
        Public ObjForm As cFormObj

        Public ReadOnly Property ParentPage() As AspNetMaker9_Travel_System_Centralized
            Get
                Return m_ParentPage
            End Get
        End Property

        Public ReadOnly Property TableName() As String
            Get
                Return m_TableName
            End Get
        End Property

        Public ReadOnly Property PageObjName() As String
            Get
                Return m_PageObjName
            End Get
        End Property

        Public ReadOnly Property PageID() As String
            Get
                Return m_PageID
            End Get
        End Property

        ' Language, security and connection are the parent page's
        Public Property Language() As cLanguage
            Get
                ' Stored on the parent page, not on this object, so all page objects of one page
                ' share it.
                Return m_ParentPage.Language
            End Get
            Set(ByVal value As cLanguage)
                m_ParentPage.Language = value
            End Set
        End Property

        Public Property Security() As cAdvancedSecurity
            Get
                Return m_ParentPage.Security
            End Get
            Set(ByVal value As cAdvancedSecurity)
                m_ParentPage.Security = value
            End Set
        End Property

        Public Property Conn() As cConnection
            Get
                Return m_ParentPage.Conn
            End Get
            Set(ByVal value As cConnection)
                m_ParentPage.Conn = value
            End Set
        End Property
    End Class

    '
    ' Base class of the user controls
    '
    Public Class AspNetMakerControl
        Inherits System.Web.UI.UserControl
    End Class

    '
    ' TEA (Tiny Encryption Algorithm), key = MD5 of the key text, output URL-safe Base64
    '
    Public Class cTEA
        ''' <summary>
        ''' Long arithmetic masked with M keeps every value within 32 unsigned bits, so additions
        ''' wrap and subtractions borrow as with 32-bit integers.
        ''' </summary>
        Private Const M As Long = &HFFFFFFFFL
        ''' <summary>
        ''' The TEA round constant, added to sum once per round.
        ''' </summary>
        Private Const DELTA As Long = &H9E3779B9L

        Public Shared Function Encrypt(ByVal data As String, ByVal key As String) As String
            Dim b As Byte() = System.Text.Encoding.UTF8.GetBytes(Convert.ToString(data))
            ' Pads to a multiple of 8 with n bytes of value n, where n runs from 1 to 8. Five
            ' bytes get three bytes of 3, and eight bytes get a full block of 8s, so the last byte
            ' always says how much to strip.
            Dim n As Integer = 8 - b.Length Mod 8 ' Padding (1 to 8 bytes of value n)
            Array.Resize(b, b.Length + n)
            For i As Integer = b.Length - n To b.Length - 1
                b(i) = CByte(n)
            Next
            Code(b, key, True)
            ' URL-safe Base64: "=" is removed and "+" and "/" are replaced, so the text fits in a
            ' query string. Eight bytes give 11 characters.
            Return Convert.ToBase64String(b).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
        End Function

        Public Shared Function Decrypt(ByVal data As String, ByVal key As String) As String
            Try
                ' Undoes the URL-safe alphabet and restores the padding: 11 characters get (4 - 3)
                ' Mod 4 = 1 "=", and 12 get none.
                Dim s As String = Convert.ToString(data).Replace("-"c, "+"c).Replace("_"c, "/"c)
                Dim b As Byte() = Convert.FromBase64String(s.PadRight(s.Length + (4 - s.Length Mod 4) Mod 4, "="c))
                ' Only whole 8-byte blocks can be decrypted; anything else gives "".
                If b.Length = 0 OrElse b.Length Mod 8 <> 0 Then Return ""
                Code(b, key, False)
                ' Strips as many bytes as the last byte says. A count larger than the data makes
                ' GetString throw, which the Catch turns into "".
                Return System.Text.Encoding.UTF8.GetString(b, 0, b.Length - b(b.Length - 1))
            Catch
                Return "" ' Not valid encrypted text
            End Try
        End Function

        ' Encrypt/decrypt the 8-byte blocks in place
        Private Shared Sub Code(ByVal b As Byte(), ByVal key As String, ByVal encrypt As Boolean)
            ' The key is the MD5 of the key text, read as four 32-bit words in the machine's byte
            ' order.
            Dim h As Byte() = System.Security.Cryptography.MD5.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(Convert.ToString(key)))
            Dim k(3) As Long
            For i As Integer = 0 To 3
                k(i) = BitConverter.ToUInt32(h, i * 4)
            Next
            ' Each 8-byte block is split into two 32-bit halves, y and z. They go through 32
            ' rounds and are written back in place.
            For p As Integer = 0 To b.Length - 8 Step 8
                Dim y As Long = BitConverter.ToUInt32(b, p), z As Long = BitConverter.ToUInt32(b, p + 4)
                ' Decryption starts from the sum reached after 32 encryption rounds and runs the
                ' rounds backwards, undoing z before y.
                Dim sum As Long = If(encrypt, 0L, (DELTA * 32) And M)
                For r As Integer = 1 To 32
                    If encrypt Then
                        sum = (sum + DELTA) And M
                        y = (y + F(z, sum, k(0), k(1))) And M
                        z = (z + F(y, sum, k(2), k(3))) And M
                    Else
                        z = (z - F(y, sum, k(2), k(3))) And M
                        y = (y - F(z, sum, k(0), k(1))) And M
                        sum = (sum - DELTA) And M
                    End If
                Next
                BitConverter.GetBytes(CUInt(y)).CopyTo(b, p)
                BitConverter.GetBytes(CUInt(z)).CopyTo(b, p + 4)
            Next
        End Sub

        Private Shared Function F(ByVal x As Long, ByVal sum As Long, ByVal ka As Long, ByVal kb As Long) As Long
            ' Round function: (x << 4) + ka, x + sum and (x >> 5) + kb, each masked to 32 bits,
            ' XORed together.
            Return ((((x << 4) And M) + ka) And M) Xor ((x + sum) And M) Xor (((x >> 5) + kb) And M)
        End Function
    End Class
End Class

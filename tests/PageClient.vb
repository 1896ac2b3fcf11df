''' <summary>Drives the served page as a browser's form does: keeps the session cookie, reads the form's
''' fields from each response and posts them back with the clicked control.</summary>
Public Class PageClient
    ''' <summary>
    ''' The BASE_URL environment variable overrides the default server address.
    ''' </summary>
    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("BASE_URL"), "http://127.0.0.1:8080")
    Public Const PagePath As String = "/src/DressMakingRequestTailor.aspx"
    Private ReadOnly _http As HttpClient
    Private _url As String
    Public Html As String
    Public Fields As New Dictionary(Of String, String)

    Public Sub New(Optional userCode As String = "U01", Optional hoCode As String = "HO1")
        ' The cookie container keeps the session cookie across requests. Redirects are not
        ' followed, so a test can see the 302 that a missing session produces.
        _http = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = False})
        ' The GET to the stub calling page signs the session in. Passing Nothing skips it and
        ' leaves the session empty.
        If userCode IsNot Nothing Then Fetch(_http.GetAsync($"{BaseUrl}/stubs/CallingPage.aspx?UserCode={userCode}&HoCode={hoCode}"))
    End Sub

    Public Function Open(Optional query As String = "") As HttpResponseMessage
        ' The URL is kept so that Click posts back to the same page and query string.
        _url = BaseUrl & PagePath & query
        Return Fetch(_http.GetAsync(_url))
    End Function

    ''' <summary>Posts the form back as a click on the named button, image button (x/y) or link (__EVENTTARGET).</summary>
    Public Function Click(name As String, Optional changes As Dictionary(Of String, String) = Nothing) As String
        ' A copy, so that changes do not alter Fields before the response replaces them.
        Dim form As New Dictionary(Of String, String)(Fields)
        If changes IsNot Nothing Then
            For Each pair In changes : form(Resolve(pair.Key)) = pair.Value : Next
        End If
        name = Resolve(name)
        ' The kind of control is recognised from the markup: image buttons post name.x and name.y,
        ' links post back through __EVENTTARGET (ASP.NET writes the quotes as &#39;), and submit
        ' buttons post their own name.
        If Html.Contains($"type=""image"" name=""{name}""") Then
            form(name & ".x") = "5" : form(name & ".y") = "5"
        ElseIf Html.Contains($"__doPostBack(&#39;{name}&#39;") Then
            form("__EVENTTARGET") = name
        Else
            form(name) = ""
        End If
        ' Fetch blocks and rebuilds Html and Fields from the reply, so the page's new state is
        ' returned.
        Fetch(_http.PostAsync(_url, New FormUrlEncodedContent(form)))
        Return Html
    End Function

    ''' <summary>The full name of a field: as given, or the one ending in $name (repeater footer, rows).</summary>
    Public Function Resolve(name As String) As String
        ' Full names and hidden fields such as __EVENTTARGET are used as they are given.
        If Fields.ContainsKey(name) OrElse name.StartsWith("__") Then Return name
        ' The last match wins. For example, "ctl01$lnkEdit" resolves to
        ' "rptItemSelection$ctl01$lnkEdit", and a short name found in both the rows and the footer
        ' resolves to whichever comes later in the page.
        Dim m = Regex.Matches(Html, "name=""([^""]*\$" & Regex.Escape(name) & ")""").LastOrDefault()
        If m IsNot Nothing Then Return m.Groups(1).Value
        ' LinkButtons render without a name attribute, so their targets are looked up in
        ' __doPostBack calls. An unresolved name comes back unchanged.
        Dim link = Regex.Match(Html, "__doPostBack\(&#39;([^&]*\$" & Regex.Escape(name) & ")&#39;")
        Return If(link.Success, link.Groups(1).Value, name)
    End Function

    Public Function Value(name As String) As String
        Dim found As String = Nothing
        ' Nothing for an absent field, so a test can tell a missing field from an empty one.
        Return If(Fields.TryGetValue(Resolve(name), found), found, Nothing)
    End Function

    ''' <summary>The messages the response shows through ShowError, as "Kind: text".</summary>
    Public Function Messages() As List(Of String)
        ' Regex.Unescape turns escaped characters in the script's quoted argument back into plain
        ' text, for example \' into '.
        Return Regex.Matches(Html, "ShowError\('(\w+)','((?:[^'\\]|\\.)*)'\)").Select(Function(m) m.Groups(1).Value & ": " & Regex.Unescape(m.Groups(2).Value)).ToList()
    End Function

    Private Function Fetch(request As Task(Of HttpResponseMessage)) As HttpResponseMessage
        ' .Result blocks; test parallelization is disabled for the assembly.
        Dim response = request.Result
        Html = response.Content.ReadAsStringAsync().Result
        ' Like a browser, every response replaces the whole set of fields.
        Fields.Clear()
        For Each input As Match In Regex.Matches(Html, "<input\b[^>]*>")
            Dim name = Regex.Match(input.Value, "\bname=""([^""]*)""")
            Dim type = Regex.Match(input.Value, "\btype=""([^""]*)""").Groups(1).Value
            ' Buttons are left out because a browser sends only the clicked one, and Click adds
            ' that one itself.
            If name.Success AndAlso type <> "submit" AndAlso type <> "image" AndAlso type <> "button" Then
                Fields(name.Groups(1).Value) = WebUtility.HtmlDecode(Regex.Match(input.Value, "\bvalue=""([^""]*)""").Groups(1).Value)
            End If
        Next
        For Each area As Match In Regex.Matches(Html, "<textarea\b[^>]*\bname=""([^""]*)""[^>]*>([^<]*)</textarea>")
            ' TrimStart drops the line break that ASP.NET writes after the opening textarea tag,
            ' which browsers also ignore.
            Fields(area.Groups(1).Value) = WebUtility.HtmlDecode(area.Groups(2).Value).TrimStart(ChrW(13), ChrW(10))
        Next
        For Each sel As Match In Regex.Matches(Html, "<select\b[^>]*\bname=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            ' The selected option wins, otherwise the first one, as a browser posts a single
            ' select. A select with no options is not posted.
            Dim opt = Regex.Match(sel.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            If Not opt.Success Then opt = Regex.Match(sel.Groups(2).Value, "<option\b[^>]*value=""([^""]*)""")
            If opt.Success Then Fields(sel.Groups(1).Value) = WebUtility.HtmlDecode(opt.Groups(1).Value)
        Next
        Return response
    End Function

    ''' <summary>A value read from the application's database.</summary>
    Public Shared Function Scalar(sql As String) As Object
        ' The CAS_DB environment variable overrides the default connection string.
        Using connection As New Npgsql.NpgsqlConnection(If(Environment.GetEnvironmentVariable("CAS_DB"), "Host=127.0.0.1;Database=laundry;Username=laundry;Password=laundry"))
            connection.Open()
            ' Returns the first column of the first row; Using closes the connection once the
            ' value has been read.
            Return New Npgsql.NpgsqlCommand(sql, connection).ExecuteScalar()
        End Using
    End Function
End Class

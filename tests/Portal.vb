Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Script.Serialization
Imports Mono.Data.Sqlite

''' <summary>
''' The running site (SITE_URL) and its folder (SITE_ROOT) with the database, the mail and the
''' log; site.sh test starts it on a fresh copy.
''' </summary>
Public Module Site
    ''' <summary>
    ''' Used when SITE_URL is not set.
    ''' </summary>
    Public ReadOnly Url As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8099")
    ''' <summary>
    ''' The database, the schema and the mail folder are all found under this folder.
    ''' </summary>
    Public ReadOnly Root As String = Environment.GetEnvironmentVariable("SITE_ROOT")

    Public Function DbFile() As String
        Return Path.Combine(Root, "App_Data", "portal.db")
    End Function

    ''' <summary>Back to the seed, without mail: the site makes the database again at its next query.</summary>
    Public Sub ResetDb()
        ' File.Delete does not fail when the file is already gone, so a reset can run twice.
        File.Delete(DbFile())
        If Directory.Exists(MailFolder) Then Directory.Delete(MailFolder, True)
    End Sub

    Private ReadOnly Property MailFolder As String
        Get
            Return Path.Combine(Root, "App_Data", "Mail")
        End Get
    End Property

    Public Function Query(ByVal sql As String, ByVal ParamArray args As Object()) As DataTable
        If Not File.Exists(DbFile()) Then
            ' Opening an SQLite connection on a missing file creates the file.
            Using con As New SqliteConnection("Data Source=" & DbFile() & ";Version=3"), cmd = con.CreateCommand()
                con.Open()
                cmd.CommandText = File.ReadAllText(Path.Combine(Root, "App_Data", "schema.sql"))
                cmd.ExecuteNonQuery()
            End Using
        End If
        Using con As New SqliteConnection("Data Source=" & DbFile() & ";Version=3"), cmd = con.CreateCommand()
            con.Open()
            cmd.CommandText = sql
            For i As Integer = 0 To args.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, args(i))
            Next
            Dim dt As New DataTable
            dt.Load(cmd.ExecuteReader())
            Return dt
        End Using
    End Function

    ''' <summary>
    ''' Runs a statement through Query and discards the table.
    ''' </summary>
    Public Sub Exec(ByVal sql As String, ByVal ParamArray args As Object())
        Query(sql, args)
    End Sub

    ''' <summary>The mail written since the seed was laid.</summary>
    Public Function Mails() As String()
        ' ResetDb deletes the folder, so a missing folder means no mail has been written since the
        ' reset.
        If Not Directory.Exists(MailFolder) Then Return {}
        ' Each file holds one mail. The text is returned in the order Directory.GetFiles lists the
        ' files.
        Return Directory.GetFiles(MailFolder).Select(Function(f) File.ReadAllText(f)).ToArray()
    End Function

    ''' <summary>A day from today as the page writes it (dd/MM/yyyy).</summary>
    Public Function Day(ByVal offset As Integer) As String
        ' With the invariant culture, "/" stays a slash whatever the machine's date separator is.
        Return Date.Today.AddDays(offset).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
    End Function
End Module

''' <summary>A browser session on the site: sign-in, the page, its postbacks and page methods.</summary>
Public Class Portal
    ''' <summary>
    ''' One client per Portal. Its cookie container holds the site's session cookie, so every call
    ''' from a Portal shares one session.
    ''' </summary>
    Private ReadOnly _client As HttpClient
    ''' <summary>
    ''' The last full page, set by Open and PostBack. Fields, Options, Selected and Value read it.
    ''' </summary>
    Public Html As String = ""

    Public Sub New()
        ' Redirects are not followed, so tests can assert on a 302 and its Location.
        _client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = False}) With {.BaseAddress = New Uri(Site.Url)}
    End Sub

    Public Shared Function SignedIn() As Portal
        Dim p As New Portal
        ' A right sign-in answers 302 to the New Appointment page. A wrong one answers 403.
        Dim r = p.Send(HttpMethod.Post, "/Login.aspx", New FormUrlEncodedContent(New Dictionary(Of String, String) From {{"uname", "ravi"}, {"pwd", "ravi@123"}}))
        Assert.AreEqual(HttpStatusCode.Found, r.StatusCode, "sign-in")
        ' Opening the page fills Html, so the fields are there for the first postback.
        p.Open()
        Return p
    End Function

    Public Function Send(ByVal method As HttpMethod, ByVal url As String, Optional ByVal content As HttpContent = Nothing, Optional ByVal headers As Dictionary(Of String, String) = Nothing) As HttpResponseMessage
        Dim req As New HttpRequestMessage(method, url) With {.Content = content}
        If headers IsNot Nothing Then
            For Each h In headers
                req.Headers.Add(h.Key, h.Value)
            Next
        End If
        ' Blocks on the task so that tests stay synchronous.
        Return _client.SendAsync(req).Result
    End Function

    Public Function Open() As String
        Dim r = Send(HttpMethod.Get, "/PP/NewAppointment.aspx")
        Assert.AreEqual(HttpStatusCode.OK, r.StatusCode)
        Html = r.Content.ReadAsStringAsync().Result
        Return Html
    End Function

    ''' <summary>The form's fields as a browser posts them: inputs, checked boxes, selected options.</summary>
    Public Function Fields() As Dictionary(Of String, String)
        ' Collects what a browser would post. Inputs without a name, buttons, submits and
        ' unchecked checkboxes are skipped. A later field with the same name overwrites an earlier
        ' one.
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim type = Attr(m.Value, "type").ToLower()
            Dim name = Attr(m.Value, "name")
            If name = "" OrElse type = "button" OrElse type = "submit" OrElse (type = "checkbox" AndAlso Not m.Value.Contains("checked")) Then Continue For
            form(name) = Attr(m.Value, "value")
        Next
        For Each m As Match In Regex.Matches(Html, "<select\b[^>]*>.*?</select>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim opts = Regex.Matches(m.Value, "<option\b[^>]*>", RegexOptions.IgnoreCase).Cast(Of Match)()
            ' A list posts its option marked selected="selected". Without one it posts its first
            ' option, and an empty list posts "".
            Dim chosen = opts.FirstOrDefault(Function(o) o.Value.Contains("selected=""selected"""))
            If chosen Is Nothing Then chosen = opts.FirstOrDefault()
            form(Attr(m.Value, "name")) = If(chosen Is Nothing, "", Attr(chosen.Value, "value"))
        Next
        Return form
    End Function

    ''' <summary>A full postback raised by target (an autopostback list) with the changed fields.</summary>
    Public Function PostBack(ByVal target As String, ByVal changes As Dictionary(Of String, String)) As String
        ' Html is replaced by the new page, so later reads see the state after the postback.
        Html = Submit(target, changes, False)
        Return Html
    End Function

    ''' <summary>The UpdatePanel's async postback raised by target; answers the delta.</summary>
    Public Function AsyncPostBack(ByVal target As String, ByVal changes As Dictionary(Of String, String)) As String
        ' Html is left as it was. Only the returned delta shows the change.
        Return Submit(target, changes, True)
    End Function

    Private Function Submit(ByVal target As String, ByVal changes As Dictionary(Of String, String), ByVal async As Boolean) As String
        Dim form = Fields()
        For Each c In changes
            ' Changed fields override the values collected from the page.
            form(c.Key) = c.Value
        Next
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = ""
        Dim headers As Dictionary(Of String, String) = Nothing
        If async Then
            ' These fields and the X-MicrosoftAjax header make the page answer with an ASP.NET
            ' AJAX partial-rendering delta instead of a full page.
            form("ScriptManager1") = "UpdatePanle1|" & target
            form("__ASYNCPOST") = "true"
            headers = New Dictionary(Of String, String) From {{"X-MicrosoftAjax", "Delta=true"}}
        End If
        Dim r = Send(HttpMethod.Post, "/PP/NewAppointment.aspx", New FormUrlEncodedContent(form), headers)
        Assert.AreEqual(HttpStatusCode.OK, r.StatusCode)
        Return r.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>A page method called as the page's script calls it; answers "d".</summary>
    Public Function PageMethod(ByVal name As String, ByVal data As Dictionary(Of String, String)) As Object
        Dim r = PageCall(name, data)
        Dim text = r.Content.ReadAsStringAsync().Result
        ' The response text is the failure message, so a server error is shown in the test output.
        Assert.AreEqual(HttpStatusCode.OK, r.StatusCode, text)
        ' "d" is a Dictionary(Of String, Object) when the method answers an object, or a string
        ' such as "Error". Callers index it late-bound.
        Return New JavaScriptSerializer().DeserializeObject(text)("d")
    End Function

    Public Function PageCall(ByVal name As String, ByVal data As Dictionary(Of String, String)) As HttpResponseMessage
        ' The page method takes one parameter named Data. The body is {"Data": {...}}, posted as
        ' JSON to the page path followed by "/" and the method name.
        Dim body As New StringContent(New JavaScriptSerializer().Serialize(New Dictionary(Of String, Object) From {{"Data", data}}), System.Text.Encoding.UTF8, "application/json")
        Return Send(HttpMethod.Post, "/PP/NewAppointment.aspx/" & name, body)
    End Function

    ''' <summary>The options of a list: value -> text.</summary>
    Public Function Options(ByVal id As String, Optional ByVal source As String = Nothing) As Dictionary(Of String, String)
        ' Takes the list with this id up to its first closing tag. Each option's value becomes a
        ' key and its decoded text the value. Two options with the same value would make
        ' ToDictionary throw.
        Dim m = Regex.Match(If(source, Html), "<select\b[^>]*id=""" & id & """[^>]*>(.*?)</select>", RegexOptions.Singleline)
        Assert.IsTrue(m.Success, "list " & id)
        Return Regex.Matches(m.Groups(1).Value, "<option\b([^>]*)>([^<]*)</option>").Cast(Of Match)().
            ToDictionary(Function(o) Attr(o.Groups(1).Value, "value"), Function(o) HttpUtility.HtmlDecode(o.Groups(2).Value))
    End Function

    Public Function Selected(ByVal id As String, Optional ByVal source As String = Nothing) As String
        ' Matches only an option written as selected="selected" followed by its value, and returns
        ' "" when there is none.
        Dim m = Regex.Match(If(source, Html), "<select\b[^>]*id=""" & id & """[^>]*>.*?<option selected=""selected"" value=""([^""]*)""", RegexOptions.Singleline)
        Return If(m.Success, m.Groups(1).Value, "")
    End Function

    Public Function Value(ByVal id As String, Optional ByVal source As String = Nothing) As String
        ' With no matching input, m.Value is "", so the result is "".
        Dim m = Regex.Match(If(source, Html), "<input\b[^>]*id=""" & id & """[^>]*>")
        Return Attr(m.Value, "value")
    End Function

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        ' Reads a double-quoted attribute, ignoring case, and HTML-decodes it. A missing attribute
        ' gives "".
        Dim m = Regex.Match(tag, "\b" & name & "=""([^""]*)""", RegexOptions.IgnoreCase)
        Return If(m.Success, HttpUtility.HtmlDecode(m.Groups(1).Value), "")
    End Function
End Class

' The tests share one staged site (counters, Config.txt, the licence), so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' A visitor of the site that test.sh serves at SITE_URL from the folder SITE_DIR: it follows the
' session cookie and posts each page's form back with its hidden fields.
Public Class Visitor
    Public Shared ReadOnly SiteDir As String = Environment.GetEnvironmentVariable("SITE_DIR")
    Private ReadOnly client As New HttpClient(New HttpClientHandler() With {.CookieContainer = New CookieContainer()}) With {
        .BaseAddress = New Uri(Environment.GetEnvironmentVariable("SITE_URL")), .Timeout = TimeSpan.FromMinutes(3)}
    Public Property Status As HttpStatusCode
    Public Property ContentType As String = ""
    Public Property Text As String = ""

    Public Function Open(path As String) As String
        Return Send(New HttpRequestMessage(HttpMethod.Get, path))
    End Function

    ' Posts the last page's form as a click on the content button; fields are "TextBox1=value".
    Public Function Click(button As String, ParamArray fields() As String) As String
        Dim form As New Dictionary(Of String, String)
        For Each hidden As Match In Regex.Matches(Text, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            form(hidden.Groups(1).Value) = WebUtility.HtmlDecode(hidden.Groups(2).Value)
        Next
        For Each field As String In fields
            form("ctl00$ContentPlaceHolder1$" & field.Split("="c)(0)) = field.Substring(field.IndexOf("="c) + 1)
        Next
        form("ctl00$ContentPlaceHolder1$" & button) = button
        Dim action As String = WebUtility.HtmlDecode(Regex.Match(Text, "<form method=""post"" action=""([^""]+)""").Groups(1).Value)
        Return Send(New HttpRequestMessage(HttpMethod.Post, action) With {.Content = New FormUrlEncodedContent(form)})
    End Function

    Public Function SignIn(button As String, idOrPin As String, password As String) As String
        Open("Default.aspx")
        Return Click(button, "TextBox1=" & idOrPin, "TextBox2=" & password)
    End Function

    ' The text of a content label, as the page sends it.
    Public Function Label(id As String) As String
        Dim found As Match = Regex.Match(Text, "id=""ctl00_ContentPlaceHolder1_" & id & """>([^<]*)</span>")
        Assert.True(found.Success, id & " is not on the page")
        Return found.Groups(1).Value
    End Function

    ' The rows of a grid: each row's cells, and whether it is drawn in red.
    Public Function Rows(grid As String) As List(Of (Cells As String(), Red As Boolean))
        Dim table As String = Regex.Match(Text, "id=""ctl00_ContentPlaceHolder1_" & grid & """.*?</table>", RegexOptions.Singleline).Value
        Dim result As New List(Of (Cells As String(), Red As Boolean))
        For Each row As Match In Regex.Matches(table, "<tr( style=""color:Red;"")?>(.*?)</tr>", RegexOptions.Singleline)
            Dim cells = Regex.Matches(row.Groups(2).Value, "<td>(.*?)</td>").Select(Function(c) c.Groups(1).Value).ToArray()
            If cells.Length > 0 Then result.Add((cells, row.Groups(1).Success))
        Next
        Return result
    End Function

    Private Function Send(request As HttpRequestMessage) As String
        Using response As HttpResponseMessage = client.SendAsync(request).Result
            Status = response.StatusCode
            ContentType = If(response.Content.Headers.ContentType?.MediaType, "")
            Text = Encoding.UTF8.GetString(response.Content.ReadAsByteArrayAsync().Result)
        End Using
        Return Text
    End Function

    ' The PDF's lines, as the report stand-in writes them: "(text) '".
    Public Function PdfLines() As List(Of String)
        Assert.Equal("application/pdf", ContentType.ToLowerInvariant())
        Return Regex.Matches(Text, "^\((.*)\) '$", RegexOptions.Multiline).Select(Function(m) m.Groups(1).Value.Replace("\(", "(").Replace("\)", ")").Replace("\\", "\")).ToList()
    End Function

    ' The PDF's data rows: the lines whose values the stand-in joins with " | ".
    Public Shared Function PdfRows(pdfLines As List(Of String)) As List(Of String)
        Return pdfLines.Where(Function(l) l.Contains(" | ")).ToList()
    End Function

    ' Replaces a file of the staged site while the action runs.
    Public Shared Sub WithSiteFile(name As String, content As String, action As Action)
        Dim path As String = IO.Path.Combine(SiteDir, name)
        Dim original As String = File.ReadAllText(path)
        File.WriteAllText(path, content)
        Try
            action()
        Finally
            File.WriteAllText(path, original)
        End Try
    End Sub

    ' A value read straight from the staged site's transcripts data file with sqlite3.
    Public Shared Function Data(sql As String) As String
        Dim sqlite As New Diagnostics.ProcessStartInfo("sqlite3", {IO.Path.Combine(SiteDir, "transcriptsweb67.accdb"), sql}) With {.RedirectStandardOutput = True}
        Using run As Diagnostics.Process = Diagnostics.Process.Start(sqlite)
            Dim output As String = run.StandardOutput.ReadToEnd().Trim()
            run.WaitForExit()
            Return output
        End Using
    End Function
End Class

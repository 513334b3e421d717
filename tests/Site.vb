' Serves a copy of src/ through run.sh, with Criteria.aspx beside it, while the tests run.
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' The port must match the PORT value given to run.sh below.
    ''' </summary>
    Public Const Root As String = "http://127.0.0.1:8190/"
    ''' <summary>
    ''' The random name under the temp folder keeps each run's copy separate. Dispose deletes it.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly server As Process

    Public Sub New()
        ' This climbs four folders up from the test binaries to the repository root.
        Dim repository = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../.."))
        ' The folder does not exist yet, so cp -r makes it a copy of src. Criteria.aspx is then
        ' added to the copy only, and src is left as it is.
        Process.Start("cp", {"-r", Path.Combine(repository, "src"), folder}).WaitForExit()
        File.Copy(Path.Combine(repository, "tests", "Criteria.aspx"), Path.Combine(folder, "Criteria.aspx"))
        Dim start As New ProcessStartInfo(Path.Combine(repository, "run.sh"), folder)
        start.Environment("PORT") = "8190"
        server = Process.Start(start)
        Using client As New HttpClient()
            ' The loop polls up to 120 times, one second apart, until Criteria.aspx answers with a
            ' success status.
            For tries = 1 To 120
                ' While the server is still starting, the refused connection reaches here wrapped
                ' in an AggregateException by .Result. That attempt just waits and tries again.
                Try
                    If client.GetAsync(Root & "Criteria.aspx").Result.IsSuccessStatusCode Then Return
                Catch ex As AggregateException
                End Try
                Threading.Thread.Sleep(1000)
            Next
        End Using
        ' The server is stopped and the copy removed before the timeout is thrown.
        Dispose()
        Throw New TimeoutException("run.sh served nothing at " & Root)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' kill sends the default signal to the process run.sh started. Waiting for that process to
        ' end comes before the folder is deleted.
        Process.Start("kill", server.Id.ToString()).WaitForExit()
        server.WaitForExit()
        Directory.Delete(folder, True)
    End Sub
End Class

' Posts back as a browser does: the session cookie, the form's fields as the page rendered them, and what the user changed.
Public Class Browser
    ''' <summary>
    ''' HttpClient's default handler keeps cookies. Because Open, Post and Session share this one
    ''' client, they share one session.
    ''' </summary>
    Private ReadOnly client As New HttpClient()
    Private url As String
    Public Html As String

    Public Function Open(datafields As String) As String
        url = Site.Root & "UserControls/SearchAdvanced.aspx?Datafields=" & datafields
        Html = client.GetStringAsync(url).Result
        Return Html
    End Function

    Public Function Post(ParamArray changes() As String) As String
        ' __EVENTTARGET is present even when the page renders no such input. It stays empty unless
        ' the page or the changes set it.
        Dim form As New Dictionary(Of String, String) From {{"__EVENTTARGET", ""}}
        For Each input As Match In Regex.Matches(Html, "<input type=""(?:hidden|text)""[^>]*>")
            ' An input without a value attribute is posted as an empty string.
            form(Regex.Match(input.Value, "name=""([^""]+)""").Groups(1).Value) = WebUtility.HtmlDecode(Regex.Match(input.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        For Each list As Match In Regex.Matches(Html, "<select name=""([^""]+)"".*?</select>", RegexOptions.Singleline)
            ' This pattern finds a selected option only when selected comes before value.
            Dim chosen = Regex.Match(list.Value, "selected=""selected"" value=""([^""]*)""")
            ' When no option is selected, the first option is sent, as a browser would send it.
            If Not chosen.Success Then chosen = Regex.Match(list.Value, "<option value=""([^""]*)""")
            form(list.Groups(1).Value) = WebUtility.HtmlDecode(chosen.Groups(1).Value)
        Next
        ' The changes are name and value pairs. They are applied last, so they override whatever
        ' the page rendered.
        For change = 0 To changes.Length - 1 Step 2
            form(changes(change)) = changes(change + 1)
        Next
        ' The post goes to the same url, query string included. Html is replaced, so the next Post
        ' starts from this response.
        Html = client.PostAsync(url, New FormUrlEncodedContent(form)).Result.Content.ReadAsStringAsync().Result
        Return Html
    End Function

    ' The texts of the options of the list named name, joined with "|".
    Public Function Options(name As String) As String
        Dim list = Regex.Match(Html, "<select name=""" & name & """.*?</select>", RegexOptions.Singleline).Value
        ' If no list by that name is rendered, the result is an empty string.
        Return String.Join("|", From item As Match In Regex.Matches(list, "value=""[^""]*"">([^<]*)</option>") Select WebUtility.HtmlDecode(item.Groups(1).Value))
    End Function

    ' What Criteria.aspx writes out: Session("globalSearchCriteria") & "|" & Session("TotalItems").
    Public Function Session() As String
        ' TrimEnd drops trailing whitespace after the row count.
        Return client.GetStringAsync(Site.Root & "Criteria.aspx").Result.TrimEnd()
    End Function
End Class

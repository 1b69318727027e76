' Builds the site, copies it into a temporary folder with its own database (the schema and data.sql),
' serves it there with the start command on a free port, and stops it at the end.
Public Class Site
    Implements IDisposable

    Public ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../.."))
    Public ReadOnly Folder As String = Directory.CreateTempSubdirectory("site").FullName
    Public ReadOnly Port As Integer
    Private ReadOnly Server As Process

    Public Sub New()
        Run("dotnet", "build", "src/App.vbproj", "-nologo", "-v", "q")
        Run("cp", "-r", "src/.", Folder)
        File.Delete(Path.Combine(Folder, "App_Data/app.db"))
        Sql(".read src/App_Data/schema.sql")
        Sql(".read tests/data.sql")
        Dim Listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Port = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
        Dim Start As New ProcessStartInfo("bash", {"-c", "exec ./start ""$1"" > ""$1/start.log"" 2>&1", "bash", Folder}) With {.WorkingDirectory = Root}
        Start.Environment("PORT") = Port.ToString()
        Server = Process.Start(Start)
        Dim Client As New HttpClient()
        For Attempt As Integer = 1 To 240
            Try
                If Client.GetAsync("http://127.0.0.1:" & Port & "/signin.axd").Result.IsSuccessStatusCode Then Return
            Catch ex As AggregateException
            End Try
            Threading.Thread.Sleep(500)
        Next
        Throw New Exception("The site did not answer: " & File.ReadAllText(Path.Combine(Folder, "start.log")))
    End Sub

    ' Runs the SQL on the test database and answers what sqlite3 prints.
    Public Function Sql(ByVal Statement As String) As String
        Return Run("sqlite3", Path.Combine(Folder, "App_Data/app.db"), Statement).Trim()
    End Function

    Private Function Run(ByVal Command As String, ByVal ParamArray Arguments() As String) As String
        Using Child As Process = Process.Start(New ProcessStartInfo(Command, Arguments) With {.WorkingDirectory = Root, .RedirectStandardOutput = True})
            Dim Output As String = Child.StandardOutput.ReadToEnd()
            Child.WaitForExit()
            If Child.ExitCode <> 0 Then Throw New Exception(Command & " " & String.Join(" ", Arguments) & " failed")
            Return Output
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Run("kill", Server.Id.ToString())
        If Not Server.WaitForExit(10000) Then Server.Kill(True)
        Directory.Delete(Folder, True)
    End Sub

End Class

' Acts as a browser: keeps the session cookie, follows redirects, and posts a page back with its hidden fields.
Public Class Browser

    Private ReadOnly Client As HttpClient
    Public Html As String
    Public Url As Uri

    Public Sub New(ByVal Site As Site)
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri("http://127.0.0.1:" & Site.Port)}
    End Sub

    Public Function [Get](ByVal PathAndQuery As String) As String
        Return Answer(Client.GetAsync(PathAndQuery).Result)
    End Function

    ' Signs in through the sign-in stand-in with the query's values, and opens the page.
    Public Function SignIn(ByVal Query As String) As String
        Return [Get]("/signin.axd?" & Query)
    End Function

    ' Posts the page back: its hidden fields, then the fields given as name, value, name, value, ...
    Public Function Post(ByVal ParamArray Fields() As String) As String
        Dim Form As New List(Of KeyValuePair(Of String, String))
        Dim Given As New List(Of String)
        For i As Integer = 0 To Fields.Length - 1 Step 2
            Form.Add(New KeyValuePair(Of String, String)(Fields(i), Fields(i + 1)))
            Given.Add(Fields(i))
        Next
        For Each Hidden As Match In Regex.Matches(Html, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            If Not Given.Contains(Hidden.Groups(1).Value) Then Form.Add(New KeyValuePair(Of String, String)(Hidden.Groups(1).Value, WebUtility.HtmlDecode(Hidden.Groups(2).Value)))
        Next
        Return Answer(Client.PostAsync(Url, New FormUrlEncodedContent(Form)).Result)
    End Function

    ' The options of a list, each as it is written in the page, entities decoded.
    Public Function Options(ByVal ListName As String) As List(Of String)
        Dim List As String = Regex.Match(Html, "<select name=""" & ListName & """.*?</select>", RegexOptions.Singleline).Value
        Return Regex.Matches(List, "<option.*?</option>", RegexOptions.Singleline).Select(Function(m) WebUtility.HtmlDecode(Regex.Replace(m.Value, "\s+", " "))).ToList()
    End Function

    ' The text of each option of a list.
    Public Function Texts(ByVal ListName As String) As List(Of String)
        Return Options(ListName).Select(Function(o) Regex.Replace(o, "<[^>]*>", "").Trim()).ToList()
    End Function

    ' The index that the browser posts for the option that shows the text.
    Public Function Index(ByVal ListName As String, ByVal Text As String) As String
        Return Texts(ListName).IndexOf(Text).ToString()
    End Function

    ' The input element of that name, as it is written in the page.
    Public Function Input(ByVal Name As String) As String
        Return Regex.Match(Html, "<input ([^>""]|""[^""]*"")*name=""" & Name & """([^>""]|""[^""]*"")*>").Value
    End Function

    Private Function Answer(ByVal Response As HttpResponseMessage) As String
        Url = Response.RequestMessage.RequestUri
        Html = Response.Content.ReadAsStringAsync().Result
        Assert.True(Response.IsSuccessStatusCode, Html)
        Return Html
    End Function

End Class

''' <summary>Serves copies of src as start.sh does, each on its own port and database with the test rows, and stops them.</summary>
Public Class Sites
    Implements IDisposable

    Public Shared ReadOnly Root As String = Path.GetFullPath(AppDomain.CurrentDomain.BaseDirectory & "/../../../..")
    Public ReadOnly SignedIn As String = Start(8181)
    Public ReadOnly SignedOut As String = Start(8183, "<add key=""UserID"" value=""1"" />", "")
    Public ReadOnly Passive As String = Start(8185, "value=""False", "value=""True", "</appSettings>",
        "<add key=""RequestAccessTreePath"" value=""\Servers"" /><add key=""RequestAccessPasswordList"" value=""Databases"" /></appSettings>")

    ' Copies src to /tmp/site{port} with the text of web.config replaced pairwise.
    Private Shared Function Start(port As Integer, ParamArray replace() As String) As String
        Dim site = "/tmp/site" & port
        Run($"pkill -f {site}; rm -rf {site}; cp -r src {site}; rm -rf {site}/App_Data")
        Dim config = File.ReadAllText(site & "/web.config")
        For i = 0 To replace.Length - 2 Step 2
            config = config.Replace(replace(i), replace(i + 1))
        Next
        File.WriteAllText(site & "/web.config", config)
        Run($"SITE={site} PORT={port} ./start.sh >/dev/null")
        Sql(site, "INSERT INTO PasswordLists VALUES (1, 'Web', '\'), (2, 'Databases', '\Servers'), (3, 'Mail', '\Servers\Linux');
            INSERT INTO Passwords VALUES (1, 1, 'Intranet', 'admin', 'Web server'), (2, 1, 'Router', NULL, ''), (3, 3, 'Mailbox', 'postmaster', 'Mail''s [box] 100%');
            WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 20)
            INSERT INTO Passwords (PasswordListID, Title, UserName, Description) SELECT 2, printf('db%02d', i), 'sa', 'Database ' || i FROM n;")
        Dim url = $"http://127.0.0.1:{port}/"
        For i = 1 To 120
            Try
                Call New Browser(url).Open()
                Return url
            Catch ex As AggregateException
                Threading.Thread.Sleep(500)
            End Try
        Next
    End Function

    ''' <summary>Runs SQL on the database of the site at the address or folder given, and returns what sqlite3 prints.</summary>
    Public Shared Function Sql(site As String, text As String) As String
        Return Run($"sqlite3 /tmp/site{Regex.Match(site, "\d{4}").Value}/App_Data/passwords.db <<'END'{vbLf}{text}{vbLf}END").Trim()
    End Function

    Public Shared Function Run(command As String) As String
        Dim shell = Process.Start(New ProcessStartInfo("sh") With {.WorkingDirectory = Root, .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        shell.StandardInput.Write(command)
        shell.StandardInput.Close()
        Return shell.StandardOutput.ReadToEnd()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Run("pkill -f /tmp/site818")
    End Sub
End Class

<CollectionDefinition("Sites")>
Public Class SitesCollection
    Implements ICollectionFixture(Of Sites)
End Class

''' <summary>A browser session: keeps its cookie, and posts the page's form back as a browser does.</summary>
Public Class Browser
    Private ReadOnly Client As HttpClient
    Public Status As Integer
    Public Page As String

    Public Sub New(site As String)
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(site)}
        Client.DefaultRequestHeaders.UserAgent.ParseAdd("Mozilla/5.0 Chrome/120.0")
    End Sub

    Public Function Open(Optional path As String = "requestpasswordssearch.aspx", Optional form As Dictionary(Of String, String) = Nothing) As String
        Dim response = If(form Is Nothing, Client.GetAsync(path), Client.PostAsync(path, New FormUrlEncodedContent(form))).Result
        Status = response.StatusCode
        Page = response.Content.ReadAsStringAsync().Result
        Return Page
    End Function

    ''' <summary>Posts the form with its inputs' values and its lists' selected options, and with the names and values given in pairs.</summary>
    Public Function Post(ParamArray fields() As String) As String
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Page, "<input [^>]*name=""([^""]+)""[^>]*? value=""([^""]*)""|<select name=""([^""]+)"".*?<option value=""([^""]*)"" selected", RegexOptions.Singleline)
            form(m.Groups(1).Value & m.Groups(3).Value) = WebUtility.HtmlDecode(m.Groups(2).Value & m.Groups(4).Value)
        Next
        For i = 0 To fields.Length - 2 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Return Open(, form)
    End Function

    Public ReadOnly Property Rows As Integer
        Get
            Return Regex.Matches(Page, "<tr class=""rgRow""").Count
        End Get
    End Property
End Class

''' <summary>Serves copies of src as start.sh does, each on its own port and database with the test rows, and stops them.</summary>
Public Class Sites
    Implements IDisposable

    ''' <summary>
    ''' Run uses this as its working directory, so the relative src and ./start.sh in Start resolve
    ''' against it.
    ''' </summary>
    Public Shared ReadOnly Root As String = IO.Path.GetFullPath(AppDomain.CurrentDomain.BaseDirectory & "/../../../..")
    ''' <summary>
    ''' Field initializers run in order, so the four sites start one after another, each waiting
    ''' until it answers. An empty sed script leaves web.config unchanged.
    ''' </summary>
    Public ReadOnly SignedIn As Integer = Start(8181, "")
    ''' <summary>
    ''' This deletes every web.config line that mentions "UserID". SessionWithoutUserIsRefused
    ''' expects a 401 from this site.
    ''' </summary>
    Public ReadOnly SignedOut As Integer = Start(8183, "/""UserID""/d")
    Public ReadOnly NoFields As Integer = Start(8187, "s/False:False:False//")
    ''' <summary>
    ''' This turns every value="False into value="True. Through &amp; in the replacement, it also
    ''' puts two settings before the matched &lt;/appSettings&gt;.
    ''' </summary>
    Public ReadOnly Passive As Integer = Start(8185, "s/value=""False/value=""True/; s|</appSettings>|<add key=""RequestAccessTreePath"" value=""\\Servers"" /><add key=""RequestAccessPasswordList"" value=""Databases"" />&|")

    ' Serves a copy of src, with the sed script run on its web.config.
    Private Shared Function Start(port As Integer, sed As String) As Integer
        Dim site = "/tmp/site" & port
        ' pkill ends a server left running on the same folder, and removing the copied App_Data
        ' means no database file is carried over from src.
        Run($"pkill -f {site}; rm -rf {site}; cp -r src {site}; rm -rf {site}/App_Data; sed -i '{sed}' {site}/web.config; SITE={site} PORT={port} ./start.sh >/dev/null")
        ' This seeds 23 records: three named ones, plus db01 to db20 in list 2, zero-padded so
        ' text order matches number order.
        Sql(port, "INSERT INTO PasswordLists VALUES (1, 'Web', '\'), (2, 'Databases', '\Servers'), (3, 'Mail', '\Servers\Linux');
            INSERT INTO Passwords VALUES (1, 1, 'Intranet', 'admin', 'Web server'), (2, 1, 'Router', NULL, ''), (3, 3, 'Mailbox', 'postmaster', 'Mail''s [box] 100%');
            WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 20)
            INSERT INTO Passwords (PasswordListID, Title, UserName, Description) SELECT 2, printf('db%02d', i), 'sa', 'Database ' || i FROM n;")
        For i = 1 To 120
            Try
                ' Each try waits 500 ms, for up to 60 seconds. A 502 or a failed connection
                ' (raised as AggregateException by .Result) means the site is not ready yet.
                If New Browser(port).Status <> 502 Then Return port
            Catch ex As AggregateException
            End Try
            Threading.Thread.Sleep(500)
        Next
    End Function

    Public Shared Function Sql(port As Integer, text As String) As String
        ' The quoted END stops the shell expanding $ or backslashes inside the SQL. Trim drops the
        ' trailing newline, so a single value compares as, say, "20".
        Return Run($"sqlite3 /tmp/site{port}/App_Data/passwords.db <<'END'{vbLf}{text}{vbLf}END").Trim()
    End Function

    Public Shared Function Run(command As String) As String
        Dim shell = Process.Start(New ProcessStartInfo("sh") With {.WorkingDirectory = Root, .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        shell.StandardInput.Write(command)
        shell.StandardInput.Close()
        ' Closing standard input ends the script that sh reads. ReadToEnd returns only when every
        ' process holding the output pipe has closed it.
        Return shell.StandardOutput.ReadToEnd()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Run("pkill -f /tmp/site818")
    End Sub
End Class

''' <summary>A browser session on the page.</summary>
Public Class Browser
    Private ReadOnly Client As HttpClient
    Public Status As Integer
    Public Page As String

    Public Sub New(port As Integer)
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri($"http://127.0.0.1:{port}/")}
        Client.DefaultRequestHeaders.UserAgent.ParseAdd("Mozilla/5.0 Chrome/120.0")
        Open()
    End Sub

    Public Function Open(Optional path As String = "requestpasswordssearch.aspx", Optional form As Dictionary(Of String, String) = Nothing) As String
        Dim response = If(form Is Nothing, Client.GetAsync(path), Client.PostAsync(path, New FormUrlEncodedContent(form))).Result
        Status = response.StatusCode
        Page = response.Content.ReadAsStringAsync().Result
        Return Page
    End Function

    ''' <summary>Posts the form as shown, with the names and values given in pairs.</summary>
    Public Function Post(ParamArray fields() As String) As String
        Dim form As New Dictionary(Of String, String)
        ' This collects each input's name and value and each select's selected option, as a
        ' browser would submit them. Only one pair of groups matches, so joining both pairs yields
        ' that pair, HTML-decoded.
        For Each m As Match In Regex.Matches(Page, "<input [^>]*name=""([^""]+)""[^>]*? value=""([^""]*)""|<select name=""([^""]+)"".*?<option value=""([^""]*)"" selected", RegexOptions.Singleline)
            form(m.Groups(1).Value & m.Groups(3).Value) = WebUtility.HtmlDecode(m.Groups(2).Value & m.Groups(4).Value)
        Next
        For i = 0 To fields.Length - 2 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Return Open(, form)
    End Function

    Public Function Grid(argument As String, ParamArray fields() As String) As String
        Return Post(fields.Concat({"__EVENTTARGET", "RadGrid1", "__EVENTARGUMENT", argument}).ToArray())
    End Function

    Public Function Rows() As Integer
        ' Header and filter rows have no rgRow class, so only data rows are counted.
        Return Regex.Matches(Page, "<tr class=""rgRow""").Count
    End Function
End Class

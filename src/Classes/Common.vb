Namespace Passwordstate
    Public Class Common
        ''' <summary>Ends the request with status 401 where the session has no signed-in user.</summary>
        Public Shared Sub QuerySessionStatus(ByVal PagePath As String)
            ' Only the presence of a UserID in the session is checked. Response.End stops the rest
            ' of the request, so a page that calls this first renders nothing for a signed-out
            ' session.
            If HttpContext.Current.Session("UserID") Is Nothing Then
                HttpContext.Current.Response.StatusCode = 401
                HttpContext.Current.Response.End()
            End If
        End Sub

        Public Shared Function ReturnCSSStyling() As String
            Return "<link href=""/styles/site.css"" rel=""stylesheet"" />"
        End Function

        ''' <summary>Runs SQL on the site's database with the values as @p0, @p1, ...</summary>
        Friend Shared Function QueryDatabase(ByVal Sql As String, ByVal ParamArray Values() As Object) As DataTable
            ' The provider factory comes from the providerName of the Passwords connection string,
            ' so the SQL text must be in that provider's dialect.
            Dim Settings = ConfigurationManager.ConnectionStrings("Passwords")
            Using Connection = DbProviderFactories.GetFactory(Settings.ProviderName).CreateConnection(), Command = Connection.CreateCommand()
                Connection.ConnectionString = Settings.ConnectionString
                Connection.Open()
                Command.CommandText = Sql
                For i = 0 To Values.Length - 1
                    Dim Parameter = Command.CreateParameter()
                    Parameter.ParameterName = "@p" & i
                    Parameter.Value = Values(i)
                    Command.Parameters.Add(Parameter)
                Next
                Dim dt As New DataTable()
                ' Load reads every row before Using closes the connection, so the table stays
                ' usable afterwards. A statement with no result set, such as an INSERT, gives an
                ' empty table.
                dt.Load(Command.ExecuteReader())
                Return dt
            End Using
        End Function
    End Class
End Namespace

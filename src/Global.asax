<%@ Application Language="VB" %>
<%-- Stand-in for the sign-in of the full program, which fills the session: copies every appSettings entry of web.config into a new session. --%>
<script runat="server">
    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        For Each Key As String In System.Web.Configuration.WebConfigurationManager.AppSettings
            Session(Key) = System.Web.Configuration.WebConfigurationManager.AppSettings(Key)
        Next
    End Sub
</script>

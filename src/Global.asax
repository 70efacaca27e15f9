<%@ Application Language="VB" %>
<%-- Stand-in for the sign-in that fills the session: copies the appSettings of web.config into each new session. --%>
<script runat="server">
    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        For Each Key As String In System.Web.Configuration.WebConfigurationManager.AppSettings
            Session(Key) = System.Web.Configuration.WebConfigurationManager.AppSettings(Key)
        Next
    End Sub
</script>

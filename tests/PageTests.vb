Public Class PageTests
    Implements IClassFixture(Of Sites)
    Private ReadOnly Sites As Sites

    Public Sub New(sites As Sites)
        Me.Sites = sites
        sites.Sql(sites.SignedIn, "DELETE FROM GridSettings")
    End Sub

    <Fact>
    Public Sub OpensWithStylesheetSavedPageSizeAndPrefillUsedOnce()
        Sites.Sql(Sites.Passive, "INSERT OR REPLACE INTO GridSettings VALUES (1, 'SearchPassword', '1920x1080', 5)")
        Dim browser As New Browser(Sites.Passive)
        Assert.Equal(200, browser.Status)
        Assert.Matches("<link href=""/styles/site.css""[^<]*<script src=""/searching/clientside.js""(.|\n)*</head>", browser.Page)
        Assert.Contains("value=""\Servers""", browser.Page)
        Assert.Contains("value=""Databases""", browser.Page)
        Assert.Equal(5, browser.Rows)
        Assert.Contains("WebForm_AutoFocus('PasswordSearch')", browser.Page)
        Assert.DoesNotContain("value=""\Servers""", browser.Open())
    End Sub

    <Fact>
    Public Sub SessionWithoutUserIsRefused()
        Assert.Equal(401, New Browser(Sites.SignedOut).Status)
    End Sub

    <Fact>
    Public Sub PassiveNodeDisablesGridActions()
        Assert.Matches("<select name=""GridActionsComboBox""[^>]* disabled", New Browser(Sites.Passive).Page)
        Assert.DoesNotMatch("<select name=""GridActionsComboBox""[^>]* disabled", New Browser(Sites.SignedIn).Page)
    End Sub

    <Fact>
    Public Sub SearchListsJustTheMatchingRecords()
        Dim browser As New Browser(Sites.SignedIn)
        Assert.Contains("<td>\Web</td><td>Intranet</td>", browser.Page)
        browser.Post("TreePathSearch", "servers", "PasswordListSearch", "MAIL", "PasswordSearch", "postmaster", "__EVENTTARGET", "SearchButton")
        Assert.Equal(1, browser.Rows)
        Assert.Contains("<td>\Servers\Linux\Mail</td><td>Mailbox</td><td>postmaster</td><td>Mail&#39;s [box] 100%</td>", browser.Page)
        Assert.Contains("HideLoadingAnimation();", browser.Page)
        browser.Post("PasswordSearch", "no such record", "__EVENTTARGET", "SearchButton")
        Assert.Equal(0, browser.Rows)
    End Sub

    <Fact>
    Public Sub HideFieldFollowsTheSessionSetting()
        Dim page As New passwords_shared_requestpasswordssearch()
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://localhost/", ""), New HttpResponse(Nothing))
        SessionStateUtility.AddHttpSessionStateToContext(HttpContext.Current, New HttpSessionStateContainer("", New SessionStateItemCollection(), Nothing, 20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False))
        page.Session("HideFieldsRequestAccess") = "True:False:True"
        Assert.Equal({False, True, False, True}, {page.HideField("UserName"), page.HideField("description"), page.HideField("Notes"), page.HideField("Password")})
        page.Session("HideFieldsRequestAccess") = ""
        Assert.Equal({False, False}, {page.HideField("UserName"), page.HideField("Description")})
        Assert.Contains(">UserName<", New Browser(Sites.SignedIn).Page)
        Assert.DoesNotContain(">UserName<", New Browser(Sites.Passive).Page)
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheTextBoxesOnTheClient()
        Assert.Contains("onclick=""javascript:HideClearButton();return ClearAllTextBoxes(&#39;all&#39;);""", New Browser(Sites.SignedIn).Page)
        Assert.Equal("false,,hidden", Sites.Run("node -e ""var boxes = [{type: 'text', value: 'a'}, {type: 'hidden', value: 'hidden'}], document = {getElementsByTagName: () => boxes};
            eval(require('fs').readFileSync('src/searching/clientside.js', 'utf8')); console.log([ClearAllTextBoxes('all'), boxes[0].value, boxes[1].value].join())""").Trim())
    End Sub

    <Fact>
    Public Sub PagesSortsAndFiltersTheResult()
        Dim browser As New Browser(Sites.SignedIn)
        Assert.Equal(11, Regex.Matches(Regex.Match(browser.Page, "RadGrid1\$fTitle.*?</select>").Value, "<option").Count)
        Assert.DoesNotContain("IsNull", browser.Page)
        browser.Post("PasswordListSearch", "Databases", "__EVENTTARGET", "SearchButton")
        Assert.Matches("(?s)db01.*db10.*Page\$1", browser.Page)
        Assert.DoesNotContain("db10", browser.Grid("Page$1"))
        Assert.Matches("(?s)db11.*db20", browser.Page)
        browser.Grid("Sort$Title")
        Assert.Matches("(?s)db10.*db01", browser.Grid("Sort$Title"))
        browser.Grid("Filter", "RadGrid1$vTitle", "db1", "RadGrid1$fTitle", "StartsWith")
        Assert.Matches("(?s)db19.*db10", browser.Page)
        Assert.Equal(10, browser.Rows)
    End Sub

    <Fact>
    Public Sub FilterValueWithQuoteAndBracketsAndNoFilter()
        Dim browser As New Browser(Sites.SignedIn)
        browser.Grid("Filter", "RadGrid1$vDescription", "l's [box] 100%", "RadGrid1$fDescription", "Contains")
        Assert.Equal(1, browser.Rows)
        browser.Grid("Filter", "RadGrid1$fDescription", "NoFilter")
        Assert.Equal(10, browser.Rows)
    End Sub

    <Fact>
    Public Sub ChosenRowCountIsShownSavedAndLoadedOnTheNextVisit()
        Dim browser As New Browser(Sites.SignedIn)
        Assert.Contains("displayPopupMessage('Grid Settings Successfully Saved.');", browser.Post("GridActionsComboBox", "15"))
        Assert.Equal(15, browser.Rows)
        Assert.Equal(15, New Browser(Sites.SignedIn).Rows)
    End Sub

    <Fact>
    Public Sub ShowAllIsSavedAsPagingOffAndSaveKeepsTheLayout()
        Dim browser As New Browser(Sites.SignedIn)
        browser.Post("GridActionsComboBox", "20")
        browser.Post("GridActionsComboBox", "Save")
        Assert.Equal("20", Sites.Sql(Sites.SignedIn, "SELECT PageSize FROM GridSettings"))
        browser.Post("GridActionsComboBox", "0")
        browser.Post("GridActionsComboBox", "Save")
        Assert.Equal("0", Sites.Sql(Sites.SignedIn, "SELECT PageSize FROM GridSettings"))
        browser = New Browser(Sites.SignedIn)
        Assert.DoesNotContain("rgPager", browser.Page)
        Assert.Equal(23, browser.Rows)
    End Sub
End Class

<Collection("Sites")>
Public Class OpenPageTests
    Private ReadOnly Sites As Sites

    Public Sub New(sites As Sites)
        Me.Sites = sites
    End Sub

    <Fact>
    Public Sub OpensWithStylesheetSavedPageSizeAndPrefillUsedOnce()
        Sites.Sql(Sites.Passive, "INSERT OR REPLACE INTO GridSettings VALUES (1, 'SearchPassword', '1920x1080', 5)")
        Dim browser As New Browser(Sites.Passive)
        Dim page = browser.Open()
        Assert.Equal(200, browser.Status)
        Assert.Matches("<link href=""/styles/site.css""[^<]*<script src=""/searching/clientside.js""(.|\n)*</head>", page)
        Assert.Contains("value=""\Servers""", page)
        Assert.Contains("value=""Databases""", page)
        Assert.Equal(5, browser.Rows)
        Assert.Contains("WebForm_AutoFocus('PasswordSearch')", page)
        Assert.DoesNotContain("value=""\Servers""", browser.Open())
    End Sub

    <Fact>
    Public Sub SessionWithoutUserIsRefused()
        Dim browser As New Browser(Sites.SignedOut)
        browser.Open()
        Assert.Equal(401, browser.Status)
    End Sub

    <Fact>
    Public Sub PassiveNodeDisablesGridActions()
        Assert.Matches("<select name=""GridActionsComboBox""[^>]* disabled", New Browser(Sites.Passive).Open())
        Assert.DoesNotMatch("<select name=""GridActionsComboBox""[^>]* disabled", New Browser(Sites.SignedIn).Open())
    End Sub
End Class

<Collection("Sites")>
Public Class SearchTests
    Private ReadOnly Sites As Sites

    Public Sub New(sites As Sites)
        Me.Sites = sites
    End Sub

    <Fact>
    Public Sub SearchListsJustTheMatchingRecords()
        Dim browser As New Browser(Sites.SignedIn)
        browser.Open()
        Dim page = browser.Post("TreePathSearch", "servers", "PasswordListSearch", "MAIL", "PasswordSearch", "postmaster", "__EVENTTARGET", "SearchButton")
        Assert.Equal(1, browser.Rows)
        Assert.Contains("<td>\Servers\Linux\Mail</td><td>Mailbox</td><td>postmaster</td><td>Mail&#39;s [box] 100%</td>", page)
        Assert.Contains("HideLoadingAnimation();", page)
        browser.Post("PasswordSearch", "no such record", "__EVENTTARGET", "SearchButton")
        Assert.Equal(0, browser.Rows)
    End Sub

    <Fact>
    Public Sub TreePathAtTheRootAndBelowIt()
        Assert.Equal("\Web", passwords_shared_requestpasswordssearch.ReturnTreePath("Web", "\"))
        Assert.Equal("\Servers\Web", passwords_shared_requestpasswordssearch.ReturnTreePath("Web", "\Servers"))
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
        Assert.Contains(">UserName<", New Browser(Sites.SignedIn).Open())
        Assert.DoesNotContain(">UserName<", New Browser(Sites.Passive).Open())
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheTextBoxesOnTheClient()
        Assert.Contains("onclick=""javascript:HideClearButton();return ClearAllTextBoxes(&#39;all&#39;);""", New Browser(Sites.SignedIn).Open())
        Assert.Equal("false,,hidden", Sites.Run("node -e ""var boxes = [{type: 'text', value: 'a'}, {type: 'hidden', value: 'hidden'}], document = {getElementsByTagName: () => boxes};
            eval(require('fs').readFileSync('src/searching/clientside.js', 'utf8')); console.log([ClearAllTextBoxes('all'), boxes[0].value, boxes[1].value].join())""").Trim())
    End Sub
End Class

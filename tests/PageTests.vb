''' <summary>
''' xUnit tests drive the password search page over HTTP, each through Browser sessions on the sites
''' that one shared Sites fixture starts with different web.config settings. xUnit builds a new
''' PageTests for every test, so the constructor empties GridSettings on the signed-in site before
''' each one and no saved page size carries over. The passive site's table is not cleared there.
''' Assertions match the rendered HTML with regular expressions and count rows through Browser.Rows.
''' They therefore rely on the grid's markup, such as rgRow, rgPager and the $v and $f filter field
''' names.
''' </summary>
Public Class PageTests
    Implements IClassFixture(Of Sites)
    Private ReadOnly Sites As Sites

    Public Sub New(sites As Sites)
        Me.Sites = sites
        sites.Sql(sites.SignedIn, "DELETE FROM GridSettings")
    End Sub

    <Fact>
    Public Sub OpensWithStylesheetSavedPageSizeAndPrefillUsedOnce()
        ' The column order is user, grid, resolution, page size, so user 1 opens the grid with 5
        ' rows to a page.
        Sites.Sql(Sites.Passive, "INSERT OR REPLACE INTO GridSettings VALUES (1, 'SearchPassword', '1920x1080', 5)")
        Dim browser As New Browser(Sites.Passive)
        Assert.Matches("<link href=""/styles/site.css""[^<]*<script src=""/searching/clientside.js""(.|\n)*</head>", browser.Page)
        Assert.Contains("value=""\Servers""", browser.Page)
        Assert.Contains("value=""Databases""", browser.Page)
        Assert.Equal(5, browser.Rows)
        Assert.Contains("WebForm_AutoFocus('PasswordSearch')", browser.Page)
        ' A second load in the same session no longer carries the tree path prefill.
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
        ' Matching is case-insensitive, so servers, MAIL and postmaster all hit the one Mailbox
        ' record.
        browser.Post("TreePathSearch", "servers", "PasswordListSearch", "MAIL", "PasswordSearch", "postmaster", "__EVENTTARGET", "SearchButton")
        Assert.Equal(1, browser.Rows)
        Assert.Contains("<td>\Servers\Linux\Mail</td><td>Mailbox</td><td>postmaster</td><td>Mail&#39;s [box] 100%</td>", browser.Page)
        Assert.Contains("HideLoadingAnimation();", browser.Page)
        browser.Post("PasswordSearch", "no such record", "__EVENTTARGET", "SearchButton")
        Assert.Equal(0, browser.Rows)
    End Sub

    <Fact>
    Public Sub HideFieldFollowsTheSessionSetting()
        Assert.Matches("^(?!.*>UserName<).*>Description<", New Browser(Sites.Passive).Page.Replace(vbLf, ""))
        Assert.DoesNotMatch(">(UserName|Description)<", New Browser(Sites.NoFields).Page)
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheTextBoxesOnTheClient()
        Assert.Equal("false,,hidden", Sites.Run("node -e ""var boxes = [{type: 'text', value: 'a'}, {type: 'hidden', value: 'hidden'}], document = {getElementsByTagName: () => boxes};
            eval(require('fs').readFileSync('src/searching/clientside.js', 'utf8')); console.log([ClearAllTextBoxes('all'), boxes[0].value, boxes[1].value].join())""").Trim())
    End Sub

    <Fact>
    Public Sub PagesSortsAndFiltersTheResult()
        Dim browser As New Browser(Sites.SignedIn)
        ' The filter menu lists NoFilter, ten applied functions and three more. The page drops
        ' those three, leaving 11 options.
        Assert.Equal(11, Regex.Matches(Regex.Match(browser.Page, "RadGrid1\$fTitle.*?</select>").Value, "<option").Count)
        browser.Post("PasswordListSearch", "Databases", "__EVENTTARGET", "SearchButton")
        Assert.Matches("(?s)db01.*db10.*Page\$1", browser.Page)
        Assert.DoesNotContain("db10", browser.Grid("Page$1"))
        Assert.Matches("(?s)db11.*db20", browser.Page)
        ' Two sort clicks give descending titles while the grid stays on page 2, which then holds
        ' db10 down to db01.
        browser.Grid("Sort$Title")
        Assert.Matches("(?s)db10.*db01", browser.Grid("Sort$Title"))
        browser.Grid("Filter", "RadGrid1$vTitle", "db1", "RadGrid1$fTitle", "StartsWith")
        ' The filter sends the grid back to page 1 and keeps the descending sort, so the rows run
        ' from db19 to db10.
        Assert.Matches("(?s)db19.*db10", browser.Page)
        Assert.Equal(10, browser.Rows)
        ' With the list search cleared, all 23 records return. The quote, brackets and percent
        ' sign are matched literally, so only Mailbox remains.
        browser.Grid("Filter", "PasswordListSearch", "", "RadGrid1$fTitle", "NoFilter", "RadGrid1$vDescription", "l's [box] 100%", "RadGrid1$fDescription", "Contains")
        Assert.Equal(1, browser.Rows)
    End Sub

    <Fact>
    Public Sub ChosenRowCountIsShownSavedAndLoadedOnTheNextVisit()
        Dim browser As New Browser(Sites.SignedIn)
        Assert.Contains("displayPopupMessage('Grid Settings Successfully Saved.');", browser.Post("GridActionsComboBox", "15"))
        Assert.Equal(15, browser.Rows)
        ' A new Browser is a new session for the same user, and that session reads the saved 15.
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
        ' The 23 rows are all the seeded records: 3 named ones plus db01 to db20.
        Assert.Equal(23, browser.Rows)
    End Sub

    <Fact>
    Public Sub RowMenuRequestsAccessToTheListOrTheRecord()
        Dim browser As New Browser(Sites.SignedIn)
        Assert.Contains("data-Title=""Intranet"" data-Description=""Web server"" data-PasswordList=""Web""", browser.Page)
        For Each request In {"0|575|the whole list|View (V)", "1|590|Intranet - Web server|Modify (M)"}
            Dim parts = request.Split("|"c)
            Assert.Contains($"requestaccesspopup.aspx', 665, {parts(1)});", browser.Post("__EVENTTARGET", "RadMenu1", "__EVENTARGUMENT", parts(0), "RadMenu1$value", "1¿Intranet¿Web server¿1¿Web"))
            Assert.Matches($"List: Web<(.|\n)*: {parts(2)}<(.|\n)*: {Regex.Escape(parts(3))}<", browser.Open("passwords/shared/requestaccesspopup.aspx"))
            ' This returns to the search page so the next Post reads its form.
            browser.Open()
        Next
    End Sub
End Class

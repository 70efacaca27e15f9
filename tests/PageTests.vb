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

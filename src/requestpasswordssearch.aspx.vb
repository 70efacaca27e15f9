' A search page lets a user find password records and password lists, then ask for access to them.
' The first page load sets up styling and saved grid settings, and pre-fills the filter boxes from
' values another page left in session. Searching rebinds the grid, and the grid's data event runs
' the query on the three filter boxes. A menu click splits the chosen row's packed value into
' session keys and opens the access-request popup, which reads those keys. Column visibility for
' UserName and Description follows a colon-separated session setting.
Imports System.Web.UI
Imports Telerik.Web.UI
Imports Passwordstate

Partial Public Class passwords_shared_requestpasswordssearch
    Inherits System.Web.UI.Page

    Protected WithEvents litHead As System.Web.UI.WebControls.Literal
    Protected WithEvents RadCodeBlock1 As Telerik.Web.UI.RadCodeBlock
    Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents RadScriptManager1 As Telerik.Web.UI.RadScriptManager
    Protected WithEvents RadAjaxManager1 As Telerik.Web.UI.RadAjaxManager
    Protected WithEvents Image2 As System.Web.UI.WebControls.Image
    Protected WithEvents TreePathSearch As Telerik.Web.UI.RadTextBox
    Protected WithEvents PasswordListSearch As Telerik.Web.UI.RadTextBox
    Protected WithEvents PasswordSearch As Telerik.Web.UI.RadTextBox
    Protected WithEvents SearchButton As System.Web.UI.WebControls.LinkButton
    Protected WithEvents ClearButton As System.Web.UI.WebControls.LinkButton
    Protected WithEvents SearchLoadingImage As System.Web.UI.WebControls.Image
    Protected WithEvents RadGrid1 As Telerik.Web.UI.RadGrid
    Protected WithEvents GridActionsComboBox As Telerik.Web.UI.RadComboBox
    Protected WithEvents GridActions As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents MainPanel As Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Page.IsPostBack = False Then
            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = System.Environment.NewLine + Common.ReturnCSSStyling()

            GridSetting.LoadGridSettings("SearchPassword", Session("ScreenResolution"), RadGrid1)

            ' The tree path and list name handed over in session are used once and removed, so
            ' later visits start with empty filters.
            If Not Session("RequestAccessTreePath") Is Nothing Then
                TreePathSearch.Text = CType(Session("RequestAccessTreePath"), String)
                PasswordListSearch.Text = CType(Session("RequestAccessPasswordList"), String)

                Session.Remove("RequestAccessTreePath")
                Session.Remove("RequestAccessPasswordList")
            End If

            PasswordSearch.Focus()

            ' Passive sessions can see the grid but cannot change or save its layout.
            If Session("PassiveNode") = True Then
                GridActionsComboBox.Enabled = False
            End If
        End If
    End Sub

    Protected Sub RadMenu1_ItemClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadMenuEventArgs)
        Dim SelectedValue As String = e.Item.Value

        Dim RequestAccessArray As String()

        ' The item value packs five fields joined by this character: record ID, title,
        ' description, list ID and list name, in that order.
        Dim MultiDelimiters As Char() = New Char(0) {"¿"c}

        ' Split the string at the character
        RequestAccessArray = SelectedValue.Split(MultiDelimiters)

        Session("RA_PasswordListID") = RequestAccessArray(3)
        Session("RA_PasswordID") = RequestAccessArray(0)
        Session("RA_Title") = RequestAccessArray(1)
        Session("RA_Description") = RequestAccessArray(2)
        Session("PasswordList") = RequestAccessArray(4) ' PasswordList

        ' A list request reuses the same popup with view permission and record ID "0", so the
        ' popup treats it as a list rather than a record. A record request asks for modify
        ' permission.
        Select Case e.Item.Text
            Case "Request Access to Password List"
                Session("RA_Permissions") = "V"
                Session("RA_PasswordID") = "0"

                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "RequestPL", "top.openMyRadWindow('/passwords/shared/requestaccesspopup.aspx', 665, 575);", True)
            Case "Request Access to Password Record"
                Session("RA_Permissions") = "M"

                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "RequestP", "top.openMyRadWindow('/passwords/shared/requestaccesspopup.aspx', 665, 590);", True)
        End Select
    End Sub

    ''' <summary>
    ''' Avoids a doubled separator at the root, for example ("Web", "\") gives "\Web" while ("Web",
    ''' "\IT") gives "\IT\Web".
    ''' </summary>
    Public Shared Function ReturnTreePath(ByVal PasswordList As String, ByVal TreePath As String) As String
        Dim s As String = ""

        If TreePath = "\" Then
            s = TreePath + PasswordList
        Else
            s = TreePath + "\" + PasswordList
        End If

        Return s
    End Function

    ''' <summary>
    ''' The grid raises this on first bind and on every Rebind, so the search always uses the
    ''' current filter box text.
    ''' </summary>
    Protected Sub RadGrid1_NeedDataSource(source As Object, e As GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource
        SearchRecords()

        ' Hides the client-side loading indicator once data has been supplied.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavaScript", "HideLoadingAnimation();", True)
    End Sub

    Sub SearchRecords()
        Dim dt As DataTable = Password.QueryPasswords_RequestPasswordsSearch(TreePathSearch.Text, PasswordListSearch.Text, PasswordSearch.Text)

        RadGrid1.DataSource = dt

        ' With no rows, the columns are first reset to visible so that a column hidden by an
        ' earlier search is judged again by HideField.
        If dt.Rows.Count = 0 Then
            RadGrid1.MasterTableView.GetColumn("Title").Visible = True
            RadGrid1.MasterTableView.GetColumn("UserName").Visible = True
            RadGrid1.MasterTableView.GetColumn("Description").Visible = True

            RadGrid1.MasterTableView.GetColumn("UserName").Visible = HideField("UserName")
            RadGrid1.MasterTableView.GetColumn("Description").Visible = HideField("Description")
        Else
            ' With rows present, a column is only ever switched off here, never back on, and every
            ' pass of the loop gives the same result as the first.
            For Each dr As DataRow In dt.Rows
                If RadGrid1.MasterTableView.GetColumn("UserName").Visible = True Then
                    RadGrid1.MasterTableView.GetColumn("UserName").Visible = HideField("UserName")
                End If
                If RadGrid1.MasterTableView.GetColumn("Description").Visible = True Then
                    RadGrid1.MasterTableView.GetColumn("Description").Visible = HideField("Description")
                End If
            Next
        End If

        dt.Dispose()
    End Sub

    Private Sub RadGrid1_Init(sender As Object, e As System.EventArgs) Handles RadGrid1.Init
        Dim menu As Telerik.Web.UI.GridFilterMenu = RadGrid1.FilterMenu
        Dim i As Integer = 0

        ' RemoveAt shifts the later items down one place, so the index moves forward only when an
        ' item is kept. Only these eleven filter options stay in the menu.
        While (i < menu.Items.Count)
            If menu.Items(i).Text = "NoFilter" Or menu.Items(i).Text = "Contains" Or menu.Items(i).Text = "DoesNotContain" Or menu.Items(i).Text = "StartsWith" Or menu.Items(i).Text = "EndsWith" _
                    Or menu.Items(i).Text = "EqualTo" Or menu.Items(i).Text = "NotEqualTo" Or menu.Items(i).Text = "GreaterThan" Or menu.Items(i).Text = "LessThan" Or menu.Items(i).Text = "GreaterThanOrEqualTo" Or menu.Items(i).Text = "LessThanOrEqualTo" Then
                i = i + 1
            Else
                menu.Items.RemoveAt(i)
            End If
        End While
    End Sub

    Protected Sub GridActionsComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As RadComboBoxSelectedIndexChangedEventArgs) Handles GridActionsComboBox.SelectedIndexChanged
        Dim PageSize As String = GridActionsComboBox.SelectedValue

        ' "0" turns paging off. "Save" keeps the current paging and stores the grid's current page
        ' size. Any other value is taken as a numeric page size.
        If PageSize = "0" Then
            RadGrid1.AllowPaging = False
        ElseIf PageSize = "Save" Then
            PageSize = RadGrid1.PageSize
        Else
            RadGrid1.AllowPaging = True
            RadGrid1.PageSize = PageSize
        End If

        ' The page size is saved together with the grid layout under the same key and resolution
        ' that Page_Load reads.
        GridSetting.SaveGridSettings("SearchPassword", Session("ScreenResolution"), RadGrid1, PageSize)

        RadGrid1.CurrentPageIndex = 0
        RadGrid1.Rebind()

        ' Puts the combo back on its prompt so that choosing the same action again still raises a
        ' change.
        GridActionsComboBox.SelectedValue = "Grid Layout Actions..."

        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "runJavaScript", "displayPopupMessage('Grid Settings Successfully Saved.');", True)
    End Sub

    Private Sub SearchButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchButton.Click
        ' Going back to the first page keeps a new, possibly shorter result from opening on a page
        ' past its end.
        RadGrid1.CurrentPageIndex = 0
        RadGrid1.Rebind()
    End Sub

    ''' <summary>
    ''' Returns whether the column should be shown. The session setting holds flags in the order
    ''' UserName:Description:Notes, so "True:False:False" hides UserName (False) and shows
    ''' Description (True). Field names are matched without regard to case. Any other name is shown
    ''' while the setting is non-empty.
    ''' </summary>
    Function HideField(ByVal FieldName As String) As Boolean
        Dim ReturnValue As Boolean = True

        If Not Session("HideFieldsRequestAccess").ToString = "" Then
            Dim SecurityArray As String()
            SecurityArray = Session("HideFieldsRequestAccess").Split(New Char(0) {":"c})

            If LCase(FieldName) = LCase("UserName") Then
                If SecurityArray(0) = True Then
                    ReturnValue = False
                End If
            End If

            If LCase(FieldName) = LCase("Description") Then
                If SecurityArray(1) = True Then
                    ReturnValue = False
                End If
            End If

            If LCase(FieldName) = LCase("Notes") Then
                If SecurityArray(2) = True Then
                    ReturnValue = False
                End If
            End If
        Else
            ' An empty setting hides every field asked about.
            ReturnValue = False
        End If

        Return ReturnValue
    End Function

End Class

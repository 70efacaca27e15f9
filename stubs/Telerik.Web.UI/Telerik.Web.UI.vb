' Stand-in for the Telerik.Web.UI control library, which no registry serves: only the controls and members that the page uses, rendered as plain HTML.
Public Class RadCodeBlock
    Inherits PlaceHolder
End Class

Public Class RadScriptManager
    Inherits ScriptManager
End Class

''' <summary>
''' This class is empty in this stub, so no request goes through AJAX and every postback reloads the
''' whole page. Telerik's RadAjaxManager turns the postbacks of its configured controls into AJAX
''' requests that update only chosen controls.
''' </summary>
Public Class RadAjaxManager
    Inherits Control
End Class

''' <summary>
''' This is a plain Panel here, rendered as a div with full postbacks. Telerik's RadAjaxPanel sends
''' postbacks from inside it as AJAX requests and refreshes only its own content.
''' </summary>
Public Class RadAjaxPanel
    Inherits Panel
End Class

Public Class RadTextBox
    Inherits TextBox
End Class

Public Class RadComboBoxItem
    Public Property Text As String
    Public Property Value As String
    Public Property Enabled As Boolean = True
End Class

''' <summary>
''' This carries no data in this stub, whereas Telerik's version gives the handler the new and old
''' text and value.
''' </summary>
Public Class RadComboBoxSelectedIndexChangedEventArgs
    Inherits EventArgs
End Class

<ParseChildren(True)>
Public Class RadComboBox
    Inherits WebControl
    Implements IPostBackDataHandler

    Public Event SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs)
    Public ReadOnly Property Items As New List(Of RadComboBoxItem)
    Public Property AutoPostBack As Boolean

    ' A value that no item has selects none.
    Public Property SelectedValue As String
        Get
            Return If(ViewState("SelectedValue"), "")
        End Get
        Set(value As String)
            ViewState("SelectedValue") = If(Items.Any(Function(i) i.Value = value), value, Nothing)
        End Set
    End Property

    ' With none selected, the first item shows.
    Protected Overrides Sub Render(w As HtmlTextWriter)
        Dim selected = Math.Max(0, Items.FindIndex(Function(i) i.Value = SelectedValue))
        w.Write("<select name=""{0}"" style=""width:{1}""{2}{3}>", UniqueID, Width, If(Enabled, "", " disabled"), If(AutoPostBack, " onchange=""this.form.submit()""", ""))
        For n = 0 To Items.Count - 1
            w.Write("<option value=""{0}""{1}{2}>{3}</option>", HtmlAttributeEncode(Items(n).Value),
                    If(n = selected, " selected", ""), If(Items(n).Enabled, "", " disabled"), HtmlEncode(Items(n).Text))
        Next
        w.Write("</select>")
    End Sub

    Public Function LoadPostData(key As String, values As Collections.Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
        If values(key) = SelectedValue Then Return False
        SelectedValue = values(key)
        Return True
    End Function

    Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs())
    End Sub
End Class

Public Class RadMenuItem
    Public Property Text As String
    Public Property Value As String
End Class

Public Class RadMenuEventArgs
    Inherits EventArgs
    Public Property Item As RadMenuItem
End Class

' Hidden until the client shows it; a click on an item raises ItemClick with the value that the client put into the menu.
<ParseChildren(True)>
Public Class RadContextMenu
    Inherits WebControl
    Implements IPostBackEventHandler

    Public Event ItemClick(sender As Object, e As RadMenuEventArgs)
    Public ReadOnly Property Items As New List(Of RadMenuItem)

    Protected Overrides Sub Render(w As HtmlTextWriter)
        w.Write("<div id=""{0}"" style=""display:none;position:absolute;background:#fff""><input type=""hidden"" name=""{1}$value"" />", ClientID, UniqueID)
        For n = 0 To Items.Count - 1
            w.Write("<a href=""{0}"">{1}</a><br />", Page.ClientScript.GetPostBackClientHyperlink(Me, n), HtmlEncode(Items(n).Text))
        Next
        w.Write("</div>")
    End Sub

    Public Sub RaisePostBackEvent(argument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        Dim item = Items(argument)
        item.Value = Page.Request.Form(UniqueID & "$value")
        RaiseEvent ItemClick(Me, New RadMenuEventArgs With {.Item = item})
    End Sub
End Class

''' <summary>
''' This is empty in this stub, whereas Telerik's version tells the handler why the rebind happened
''' through RebindReason.
''' </summary>
Public Class GridNeedDataSourceEventArgs
    Inherits EventArgs
End Class

Public Class GridColumn
    Public Property UniqueName As String
    Public Property HeaderText As String
    Public Property DataField As String
    Public Property SortExpression As String
    Public Property Visible As Boolean = True
End Class

Public Class GridBoundColumn
    Inherits GridColumn
    Public Property HtmlEncode As Boolean
End Class

Public Class GridTemplateColumn
    Inherits GridColumn
    Public Property ItemTemplate As ITemplate
End Class

Public Class GridItem
    Inherits Control
    Implements INamingContainer
    Public Property DataItem As Object
End Class

Public Class GridCommandItemSettings
    Public Property ExportToPdfText As String
End Class

Public Class GridTableView
    Public Property DataKeyNames As String
    Public Property ClientDataKeyNames As String
    Public Property Width As String
    Public Property AllowFilteringByColumn As Boolean
    Public ReadOnly Property CommandItemSettings As New GridCommandItemSettings
    Public ReadOnly Property Columns As New List(Of GridColumn)

    Public Function GetColumn(uniqueName As String) As GridColumn
        Return Columns.First(Function(c) c.UniqueName = uniqueName)
    End Function
End Class

Public Class GridScrolling
    Public Property AllowScroll As Boolean
    Public Property UseStaticHeaders As Boolean
End Class

Public Class GridClientEvents
    Public Property OnPopUpShowing As String
    Public Property OnRowContextMenu As String
End Class

Public Class GridClientSettings
    Public ReadOnly Property Scrolling As New GridScrolling
    Public ReadOnly Property ClientEvents As New GridClientEvents
End Class

Public Class GridFilterMenu
    Inherits RadContextMenu
End Class

' Keeps no rows: NeedDataSource is raised on Rebind and on any request without a DataSource. The filter row posts the filter back.
<ParseChildren(True)>
Public Class RadGrid
    Inherits WebControl
    Implements IPostBackEventHandler

    ' RowFilter conditions on a column, with the value quoted {1} or escaped for LIKE {2}.
    Private Shared ReadOnly Filters As New Dictionary(Of String, String) From {
        {"Contains", "LIKE '%{2}%'"}, {"DoesNotContain", "NOT LIKE '%{2}%'"}, {"StartsWith", "LIKE '{2}%'"}, {"EndsWith", "LIKE '%{2}'"},
        {"EqualTo", "= '{1}'"}, {"NotEqualTo", "<> '{1}'"}, {"GreaterThan", "> '{1}'"}, {"LessThan", "< '{1}'"},
        {"GreaterThanOrEqualTo", ">= '{1}'"}, {"LessThanOrEqualTo", "<= '{1}'"}}

    Public Event NeedDataSource(sender As Object, e As GridNeedDataSourceEventArgs)
    Public ReadOnly Property MasterTableView As New GridTableView
    Public ReadOnly Property ClientSettings As New GridClientSettings
    Public ReadOnly Property FilterMenu As New GridFilterMenu
    Public Property DataSource As Object
    Public Property AllowSorting As Boolean
    Public Property AllowPaging As Boolean
    Public Property PageSize As Integer = 10
    Public Property CurrentPageIndex As Integer
    Private Sort As String = ""

    ' The menu offers more functions than the grid applies; the page removes those.
    Public Sub New()
        For Each name In {"NoFilter"}.Concat(Filters.Keys).Concat({"Between", "IsEmpty", "IsNull"})
            FilterMenu.Items.Add(New RadMenuItem With {.Text = name})
        Next
    End Sub

    Protected Overrides Function SaveViewState() As Object
        Return New Object() {AllowPaging, PageSize, CurrentPageIndex, Sort}
    End Function

    Protected Overrides Sub LoadViewState(state As Object)
        AllowPaging = state(0) : PageSize = state(1) : CurrentPageIndex = state(2) : Sort = state(3)
    End Sub

    ' Sort$field: ascending, then descending. Page$n. Filter: back to the first page.
    Public Sub RaisePostBackEvent(argument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        Dim parts = argument.Split("$"c)
        If parts(0) = "Sort" Then
            Sort = If(Sort = parts(1), parts(1) & " DESC", parts(1))
        Else
            CurrentPageIndex = If(parts(0) = "Page", parts(1), 0)
        End If
    End Sub

    Public Sub Rebind()
        RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs())
    End Sub

    Protected Overrides Sub OnPreRender(e As EventArgs)
        MyBase.OnPreRender(e)
        If DataSource Is Nothing Then Rebind()
    End Sub

    Private Function Link(argument As String, text As String) As String
        Return String.Format("<a href=""{0}"">{1}</a>", HtmlAttributeEncode(Page.ClientScript.GetPostBackClientHyperlink(Me, argument)), HtmlEncode(text))
    End Function

    Protected Overrides Sub Render(w As HtmlTextWriter)
        Dim columns = MasterTableView.Columns.Where(Function(c) c.Visible).ToList()
        Dim values = columns.Select(Function(c) If(Page.Request.Form(UniqueID & "$v" & c.UniqueName), "")).ToList()
        Dim functions = columns.Select(Function(c) If(Page.Request.Form(UniqueID & "$f" & c.UniqueName), "NoFilter")).ToList()
        Dim view As New DataView(DataSource) With {.Sort = Sort, .RowFilter = String.Join(" AND ", From i In Enumerable.Range(0, columns.Count)
            Where values(i) <> "" AndAlso Filters.ContainsKey(functions(i))
            Select String.Format("[{0}] " & Filters(functions(i)), columns(i).DataField, values(i).Replace("'", "''"), Regex.Replace(values(i).Replace("'", "''"), "[\[\]*%]", "[$0]")))}
        Dim rows = view.Cast(Of DataRowView)()
        If AllowPaging Then rows = rows.Skip(CurrentPageIndex * PageSize).Take(PageSize)
        w.Write("<div id=""{0}"" class=""{1}""><table style=""width:{2}""><tr>", ClientID, CssClass, MasterTableView.Width)
        For Each c In columns
            w.Write("<th>{0}</th>", If(AllowSorting, Link("Sort$" & If(c.SortExpression, c.DataField), c.HeaderText), HtmlEncode(c.HeaderText)))
        Next
        w.Write("</tr>")
        If MasterTableView.AllowFilteringByColumn Then
            Dim postBack = Page.ClientScript.GetPostBackEventReference(Me, "Filter")
            w.Write("<tr>")
            For i = 0 To columns.Count - 1
                w.Write("<td><input type=""text"" name=""{0}$v{1}"" value=""{2}"" /><select name=""{0}$f{1}"" onchange=""{3}"">",
                        UniqueID, columns(i).UniqueName, HtmlAttributeEncode(values(i)), HtmlAttributeEncode(postBack))
                For Each item In FilterMenu.Items
                    w.Write("<option value=""{0}""{1}>{0}</option>", item.Text, If(item.Text = functions(i), " selected", ""))
                Next
                w.Write("</select></td>")
            Next
            w.Write("</tr>")
        End If
        For Each row In rows
            w.Write("<tr class=""rgRow"" oncontextmenu=""return {0}(this, event)""", ClientSettings.ClientEvents.OnRowContextMenu)
            For Each key In MasterTableView.ClientDataKeyNames.Split(","c)
                w.Write(" data-{0}=""{1}""", key, HtmlAttributeEncode(row(key).ToString()))
            Next
            w.Write(">")
            For Each c In columns
                w.Write("<td>")
                If TypeOf c Is GridTemplateColumn Then
                    Dim item As New GridItem With {.DataItem = row}
                    CType(c, GridTemplateColumn).ItemTemplate.InstantiateIn(item)
                    Controls.Add(item)
                    item.DataBind()
                    item.RenderControl(w)
                Else
                    Dim value As String = row(c.DataField).ToString()
                    w.Write(If(CType(c, GridBoundColumn).HtmlEncode, HtmlEncode(value), value))
                End If
                w.Write("</td>")
            Next
            w.Write("</tr>")
        Next
        w.Write("</table>")
        If AllowPaging Then
            w.Write("<div class=""rgPager"">")
            For n = 0 To (view.Count - 1) \ PageSize
                w.Write(If(n = CurrentPageIndex, "<span>" & (n + 1) & "</span> ", Link("Page$" & n, n + 1) & " "))
            Next
            w.Write("</div>")
        End If
        w.Write("</div>")
    End Sub
End Class

Namespace Passwordstate
    Public Class GridSetting
        ''' <summary>Applies the page size saved for the grid, user and screen resolution; 0 turns paging off.</summary>
        Public Shared Sub LoadGridSettings(ByVal GridName As String, ByVal ScreenResolution As String, ByVal Grid As Telerik.Web.UI.RadGrid)
            ' A missing row leaves the grid's own paging settings untouched. With a saved row
            ' (user 1, this grid, '1920x1080', 5), the grid pages by 5.
            Dim dt = Common.QueryDatabase("SELECT PageSize FROM GridSettings WHERE UserID = @p0 AND GridName = @p1 AND ScreenResolution = @p2",
                                          HttpContext.Current.Session("UserID"), GridName, ScreenResolution)
            If dt.Rows.Count > 0 Then
                Dim PageSize As Integer = dt.Rows(0)("PageSize")
                Grid.AllowPaging = PageSize > 0
                ' For 0 the old PageSize stays but paging is off, so every row renders.
                If PageSize > 0 Then Grid.PageSize = PageSize
            End If
        End Sub

        ''' <summary>Saves the page size, or 0 where paging is off.</summary>
        Public Shared Sub SaveGridSettings(ByVal GridName As String, ByVal ScreenResolution As String, ByVal Grid As Telerik.Web.UI.RadGrid, ByVal PageSize As Integer)
            ' Paging state comes from the grid, not the argument. A grid with paging off saves 0
            ' whatever PageSize holds, and LoadGridSettings reads 0 back as paging off.
            Common.QueryDatabase("INSERT OR REPLACE INTO GridSettings (UserID, GridName, ScreenResolution, PageSize) VALUES (@p0, @p1, @p2, @p3)",
                                 HttpContext.Current.Session("UserID"), GridName, ScreenResolution, If(Grid.AllowPaging, PageSize, 0))
        End Sub
    End Class
End Namespace

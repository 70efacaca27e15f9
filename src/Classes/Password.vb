Namespace Passwordstate
    Public Class Password
        ''' <summary>The records whose list's tree path and name, and whose title, username or description, contain the values given.</summary>
        Public Shared Function QueryPasswords_RequestPasswordsSearch(ByVal TreePath As String, ByVal PasswordList As String, ByVal Search As String) As DataTable
            Return Common.QueryDatabase("SELECT p.PasswordListID, p.PasswordID, l.TreePath, l.PasswordList, p.Title, p.UserName, p.Description " &
                "FROM Passwords p JOIN PasswordLists l ON l.PasswordListID = p.PasswordListID " &
                "WHERE instr(lower(l.TreePath), lower(@p0)) AND instr(lower(l.PasswordList), lower(@p1)) " &
                "AND (instr(lower(p.Title), lower(@p2)) OR instr(lower(p.UserName), lower(@p2)) OR instr(lower(p.Description), lower(@p2))) " &
                "ORDER BY l.TreePath, l.PasswordList, p.Title", TreePath, PasswordList, Search)
        End Function
    End Class
End Namespace

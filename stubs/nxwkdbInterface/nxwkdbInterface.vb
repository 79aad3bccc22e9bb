' Stand-in for the maker's nxwkdbInterface library, which cannot be had: only the members that
' frmMain calls, doing their work with SqlClient.
Public Class nxwkdbInterface

    ''' <summary>The name of the user logged on to this machine.</summary>
    Public Shared Function GetUserNameWindows() As String
        Return System.Environment.UserName
    End Function

    ''' <summary>
    ''' Runs the query on the given connection (inside the transaction when one is given) and
    ''' returns its rows as a table named tableName.
    ''' </summary>
    Public Function GetTable(ByVal sql As String, ByVal tableName As String, ByVal cn As System.Data.SqlClient.SqlConnection, ByVal tr As System.Data.SqlClient.SqlTransaction) As System.Data.DataTable
        Dim dt As New System.Data.DataTable(tableName)
        Dim da As New System.Data.SqlClient.SqlDataAdapter(New System.Data.SqlClient.SqlCommand(sql, cn, tr))
        da.Fill(dt)
        Return dt
    End Function

End Class

Public Class clsDBFunctions
    'The statement's text, as the callers set it beside the command's own text
    Public Property SQLQuery As String

    'Runs the command on its own connection; a database error reaches the caller
    Public Sub ExecuteQuery(ByVal cmd As SqlCommand)
        Using conn As New SqlConnection(clsBoothStatus._connStr)
            cmd.Connection = conn
            conn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    'Fills ds with the command's result, in place of what it held before
    Public Sub GetDataSet(ByVal ds As DataSet, ByVal cmd As SqlCommand)
        ds.Reset()
        Using conn As New SqlConnection(clsBoothStatus._connStr)
            cmd.Connection = conn
            Using da As New SqlDataAdapter(cmd)
                da.Fill(ds)
            End Using
        End Using
    End Sub
End Class

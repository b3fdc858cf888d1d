''' <summary>
''' Holds lookups by vendor, user and receipt, plus a file logger. Each lookup binds its arguments
''' to a parameterized SqlCommand, has clsDBFunctions.GetDataSet fill a new DataSet on its own
''' connection, and reads the first cell of the first row. The lookups differ in what an empty
''' result gives: an exception with a message, an index error, or "0".
''' </summary>
Public Class clsGeneral
    'The vendor's name; an unknown vendor raises an error
    Public Shared Function ValidateVendorID(ByVal VendorId As String) As String
        Dim ds As New DataSet
        Dim cmd As New SqlCommand("SELECT ven_txt_VendorName FROM Vendors WHERE ven_seq_VendorId = @VendorId")
        cmd.Parameters.AddWithValue("@VendorId", VendorId)
        Call New clsDBFunctions().GetDataSet(ds, cmd)
        If ds.Tables(0).Rows.Count = 0 Then
            ' An empty result means no vendor has that id. The message carries the id as it was
            ' passed.
            Throw New Exception("Invalid Vendor ID: " & VendorId)
        End If
        Return ds.Tables(0).Rows(0).Item(0).ToString
    End Function

    Public Shared Function GetUserName(ByVal UserId As Short) As String
        Dim ds As New DataSet
        Dim cmd As New SqlCommand("SELECT usr_txt_UserName FROM Users WHERE usr_seq_UserId = @UserId")
        cmd.Parameters.AddWithValue("@UserId", UserId)
        Call New clsDBFunctions().GetDataSet(ds, cmd)
        ' An unknown user leaves no row, and Rows(0) then throws.
        Return ds.Tables(0).Rows(0).Item(0).ToString
    End Function

    'The newest receipt written at that system date and time by that user, or "0" when there is none
    Public Shared Function GetAccountReceiptID(ByVal SystemDate As String, ByVal SystemTime As String, ByVal UserId As String) As String
        Dim ds As New DataSet
        Dim cmd As New SqlCommand(" SELECT MAX(arc_seq_AccountReceiptId) FROM AccountReceipts WHERE arc_dtm_SystemDate = @SystemDate " &
                                  " AND arc_dtm_SystemTime = @SystemTime AND arc_num_UserId = @UserId ")
        cmd.Parameters.AddWithValue("@SystemDate", SystemDate)
        cmd.Parameters.AddWithValue("@SystemTime", SystemTime)
        cmd.Parameters.AddWithValue("@UserId", UserId)
        Call New clsDBFunctions().GetDataSet(ds, cmd)
        ' MAX over no matching rows still returns one row holding NULL, so the DBNull check, not
        ' the row count, is what catches a missing receipt.
        If ds.Tables(0).Rows.Count = 0 OrElse IsDBNull(ds.Tables(0).Rows(0).Item(0)) Then
            Return "0"
        End If
        Return ds.Tables(0).Rows(0).Item(0).ToString
    End Function

    'Appends a dated line to the log file, making its folder where it is missing
    Public Shared Sub LogEntry(ByVal Message As String, ByVal LogFile As String)
        ' Backslashes become the platform's separator, so a Windows-style path such as
        ' logs\app.log also works where "/" is the separator.
        LogFile = LogFile.Replace("\"c, Path.DirectorySeparatorChar)
        ' GetFullPath resolves a bare file name against the working directory, so GetDirectoryName
        ' never returns an empty folder name for CreateDirectory.
        Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(LogFile)))
        ' Each line starts like "12/16/2026 14:05:09 ". The "/" in the format stands for the
        ' current culture's date separator.
        File.AppendAllText(LogFile, Format(Now, "MM/dd/yyyy HH:mm:ss") & " " & Message & Environment.NewLine)
    End Sub
End Class

''' <summary>
''' Reads one vendor's amount on account through clsDBFunctions.GetDataSet and returns it as text.
''' </summary>
Public Class ClsVendors
    'The vendor's amount on account, ven_cur_OnAccount
    Public Shared Function GetVendorBalanceDue(ByVal VendorId As Integer) As String
        Dim ds As New DataSet
        Dim cmd As New SqlCommand("SELECT ven_cur_OnAccount FROM Vendors WHERE ven_seq_VendorId = @VendorId")
        cmd.Parameters.AddWithValue("@VendorId", VendorId)
        Call New clsDBFunctions().GetDataSet(ds, cmd)
        ' An unknown vendor throws here.
        Return ds.Tables(0).Rows(0).Item(0).ToString
    End Function
End Class

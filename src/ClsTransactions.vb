''' <summary>
''' Reads single facts about a booth booking, a rental type and a vendor from the database. Each
''' function binds its arguments to a parameterized SqlCommand, has clsDBFunctions.GetDataSet fill a
''' fresh DataSet on its own connection, and reads the first row of the first table.
''' </summary>
Public Class ClsTransactions
    'The live booking of a booth on a date as
    '"AccountReceiptId : VendorId : RentalType : BoothType : Category : RentalCharges : SalesTax", or "0" when there is none
    Public Shared Function GetBoothData(ByVal BoothNumber As String, ByVal BoothDate As String) As String
        Dim ds As New DataSet
        Dim cmd As New SqlCommand(" SELECT brd_num_AccountReceiptId, brd_num_VendorId, brd_num_RentalType, brd_txt_BoothType, " &
                                  " brd_num_Category, brd_cur_RentalCharges, brd_cur_SalesTax FROM BoothRentalDates " &
                                  " WHERE brd_txt_BoothNumber = @BoothNumber AND brd_dtm_RentalDate = @BoothDate " &
                                  " AND brd_num_DeletionLog = 0 AND brd_bln_Absentee = 0 ")
        cmd.Parameters.AddWithValue("@BoothNumber", BoothNumber)
        cmd.Parameters.AddWithValue("@BoothDate", BoothDate)
        Call New clsDBFunctions().GetDataSet(ds, cmd)
        ' Deleted rows (brd_num_DeletionLog not 0) and absentee rows are filtered out, so they
        ' also give "0".
        If ds.Tables(0).Rows.Count = 0 Then
            Return "0"
        End If
        ' Joins the seven columns of the first row in SELECT order. A booking with receipt 100005,
        ' vendor 5 and rental type 1 starts as "100005 : 5 : 1 : ...".
        Return String.Join(" : ", ds.Tables(0).Rows(0).ItemArray)
    End Function

    Public Shared Function GetRentalTypeDescription(ByVal RentalType As Short) As String
        Dim ds As New DataSet
        Dim cmd As New SqlCommand("SELECT rty_txt_Description FROM RentalTypes WHERE rty_seq_RentalTypeId = @RentalType")
        cmd.Parameters.AddWithValue("@RentalType", RentalType)
        Call New clsDBFunctions().GetDataSet(ds, cmd)
        ' Unlike GetBoothData, an unknown rental type leaves no row, and Rows(0) then throws.
        Return ds.Tables(0).Rows(0).Item(0).ToString
    End Function

    Public Shared Function GetProductIdByVendorId(ByVal VendorId As Integer) As String
        Dim ds As New DataSet
        Dim cmd As New SqlCommand("SELECT ven_num_ProductId FROM Vendors WHERE ven_seq_VendorId = @VendorId")
        cmd.Parameters.AddWithValue("@VendorId", VendorId)
        Call New clsDBFunctions().GetDataSet(ds, cmd)
        ' An unknown vendor throws at Rows(0). A NULL product id comes back as an empty string
        ' through DBNull.ToString.
        Return ds.Tables(0).Rows(0).Item(0).ToString
    End Function
End Class

'The jobs of clsBoothStatus on rows that each test makes through clsDBFunctions, on the database that
'stubs/SqlServer/start serves; run in the en-US culture
Public Class BoothStatusTests
    Private Const Day As String = "12/16/2026" 'a Wednesday
    Private ReadOnly UserId As String

    Public Sub New()
        ' xUnit builds a new instance for each test, so every test inserts its own user and keeps
        ' the highest user id as that user's.
        Exec("INSERT INTO Users (usr_txt_UserName) VALUES (@p0)", "clerk")
        UserId = CStr(Scalar("SELECT MAX(usr_seq_UserId) FROM Users"))
    End Sub

    Private Shared Function Command(sql As String, values() As Object) As SqlCommand
        Dim cmd As New SqlCommand(sql)
        For i = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Return cmd
    End Function

    Private Shared Sub Exec(sql As String, ParamArray values() As Object)
        Call New clsDBFunctions().ExecuteQuery(Command(sql, values))
    End Sub

    ''' <summary>
    ''' Returns the first cell as the raw object, DBNull included. A query with no rows throws at
    ''' Rows(0).
    ''' </summary>
    Private Shared Function Scalar(sql As String, ParamArray values() As Object) As Object
        Dim ds As New DataSet
        Call New clsDBFunctions().GetDataSet(ds, Command(sql, values))
        Return ds.Tables(0).Rows(0).Item(0)
    End Function

    'A vendor with $20.00 on account and product 7; returns its id
    Private Shared Function NewVendor() As Integer
        ' The balance is given as the text '20', which the database converts. The later balance
        ' assertions start from this $20.00.
        Exec("INSERT INTO Vendors (ven_txt_VendorName, ven_num_ProductId, ven_cur_OnAccount) VALUES (@p0, 7, '20')", "Green Farm")
        Return CInt(Scalar("SELECT MAX(ven_seq_VendorId) FROM Vendors"))
    End Function

    'A new vendor's booking of booth "T<id>" (layout part "P<id>") on a day for $10.00 and $1.50 tax,
    'on receipt 100000 + id; returns the vendor's id
    Private Shared Function Book(rentalType As Integer, Optional onDay As String = Day) As Integer
        Dim v = NewVendor()
        ' Booth and layout-part names are built from the new vendor's id, so rows made by
        ' different tests do not collide.
        Exec("INSERT INTO Layouts (lay_txt_BoothNumber, lay_txt_LayoutPart, lay_txt_BoothData) VALUES (@p0, @p1, 'Corner; power')", "T" & v, "P" & v)
        Exec("INSERT INTO BoothRentalDates (brd_txt_BoothNumber, brd_dtm_RentalDate, brd_num_VendorId, brd_num_AccountReceiptId, " &
             "brd_num_RentalType, brd_txt_BoothType, brd_num_Category, brd_cur_RentalCharges, brd_cur_SalesTax) " &
             "VALUES (@p0, @p1, @p2, @p3, @p4, 'D', 3, '10', '1.5')", "T" & v, onDay, v, 100000 + v, rentalType)
        Return v
    End Function

    Private Shared Sub AddDailyRental(v As Integer)
        Exec("INSERT INTO DailyRentals (drn_txt_BoothNumber, drn_dtm_RentalDay, drn_num_VendorId, drn_num_AccountReceiptId, drn_cur_RentalCharges) " &
             "VALUES (@p0, @p1, @p2, @p3, '10')", "T" & v, Day, v, 100000 + v)
    End Sub

    'A booked booth and a free one, "U<id>", in the same layout part
    Private Shared Function TwoBooths() As Integer
        ' Rental type 1 is the one the expected lists below show as "Daily".
        Dim v = Book(1)
        Exec("INSERT INTO Layouts (lay_txt_BoothNumber, lay_txt_LayoutPart, lay_txt_BoothData) VALUES (@p0, @p1, 'Aisle')", "U" & v, "P" & v)
        Return v
    End Function

    Private Shared Function NewItem() As Integer
        Exec("INSERT INTO OtherRentalCharges (orc_txt_Description) VALUES ('Energy Management Unit')")
        Return CInt(Scalar("SELECT MAX(orc_seq_otherRentalChargeId) FROM OtherRentalCharges"))
    End Function

    <Fact>
    Public Sub Booth_Status_ShowsAFreeBoothAsAAndABookedOneAsB_AlsoToCallsMadeAtTheSameTime()
        Dim v = TwoBooths()
        ' Entries end in ';' and their fields are joined by " : ". The free booth has an empty
        ' rental type and $0.00. The ';' in the booth data 'Corner; power' comes back as ',', so
        ' it cannot split an entry.
        Dim expected = $"B : T{v} : Daily : $10.00 : Corner, power;A : U{v} :  : $0.00 : Aisle;"
        Assert.Equal(expected, clsBoothStatus.Booth_Status(Day, "P" & v))
        Dim lists(7) As String
        ' Eight concurrent calls must each return the same list as the single call above.
        Threading.Tasks.Parallel.For(0, lists.Length, Sub(i) lists(i) = clsBoothStatus.Booth_Status(Day, "P" & v))
        Assert.All(lists, Sub(list) Assert.Equal(expected, list))
    End Sub

    <Fact>
    Public Sub Booth_Rented_ListsOnlyTheBookedBooth()
        Dim v = TwoBooths()
        Assert.Equal($"B : T{v} : Daily : $10.00 : Corner, power;", clsBoothStatus.Booth_Rented(Day, "P" & v))
    End Sub

    <Fact>
    Public Sub Booth_Status_WithVenBal_ShowsTheVendorsBalance()
        Dim v = TwoBooths()
        ' Differs from Booth_Status only in the booked entry, where the vendor's $20.00 on account
        ' replaces the $10.00 charge.
        Assert.Equal($"B : T{v} : Daily : $20.00 : Corner, power;A : U{v} :  : $0.00 : Aisle;", clsBoothStatus.Booth_Status_WithVenBal(Day, "P" & v))
    End Sub

    <Fact>
    Public Sub MarkAbsentee_RefundsADailyRental()
        Dim v = Book(1)
        AddDailyRental(v)
        ' The last argument is the zero-out-refund flag, passed as text.
        Dim receipt = clsBoothStatus.MarkAbsentee(UserId, "PC1", "T" & v, "Absent", Day, "FALSE")
        ' A successful call returns the new receipt id, digits only, unlike the error texts
        ' checked in a later test.
        Assert.Matches("^\d+$", receipt)
        ' The refund of the $10.00 daily rental is recorded as a -10 rental charge on an absentee
        ' receipt for this vendor. The balance goes from $20.00 to $28.50.
        Assert.Equal(-10D, CDec(Scalar("SELECT arc_cur_RentalChg FROM AccountReceipts WHERE arc_seq_AccountReceiptId = @p0 AND arc_num_VendorId = @p1 AND arc_bln_Absentee = 1", receipt, v)))
        Assert.Equal(28.5D, CDec(Scalar("SELECT ven_cur_OnAccount FROM Vendors WHERE ven_seq_VendorId = @p0", v)))
        ' Both the booking and the daily rental are kept but marked deleted with DeletionLog 1.
        Assert.Equal(1, CInt(Scalar("SELECT brd_num_DeletionLog FROM BoothRentalDates WHERE brd_txt_BoothNumber = @p0", "T" & v)))
        Assert.Equal(1, CInt(Scalar("SELECT drn_num_DeletionLog FROM DailyRentals WHERE drn_txt_BoothNumber = @p0", "T" & v)))
        ' The booth goes on hold under the new receipt, and the hold row keeps the original
        ' receipt 100000 + v.
        Assert.Equal(100000 + v, CInt(Scalar("SELECT ohs_num_OriginalReceiptID FROM OnHoldSpaces WHERE ohs_num_AccountreceiptID = @p0 AND ohs_txt_BoothNumber = @p1", receipt, "T" & v)))
        Assert.Equal(New Date(2026, 12, 16), CDate(Scalar("SELECT lay_dtm_AbsentDay FROM Layouts WHERE lay_txt_BoothNumber = @p0", "T" & v)))
    End Sub

    <Fact>
    Public Sub MarkAbsentee_ZeroOutRefundLeavesTheBalance()
        Dim v = Book(1)
        ' With the flag set, neither the receipt nor the hold row carries a charge or tax, and the
        ' balance stays at $20.00.
        Dim receipt = clsBoothStatus.MarkAbsentee(UserId, "PC1", "T" & v, "Absent", Day, "True")
        Assert.Equal(0D, CDec(Scalar("SELECT arc_cur_RentalChg FROM AccountReceipts WHERE arc_seq_AccountReceiptId = @p0", receipt)))
        Assert.Equal(0D, CDec(Scalar("SELECT ohs_cur_SalesTax FROM OnHoldSpaces WHERE ohs_num_AccountreceiptID = @p0", receipt)))
        Assert.Equal(20D, CDec(Scalar("SELECT ven_cur_OnAccount FROM Vendors WHERE ven_seq_VendorId = @p0", v)))
    End Sub

    <Fact>
    Public Sub MarkAbsentee_FlagsAMonthlyRental_WithAnAuditTrailRowWhenSysparmsAsks()
        Dim v = Book(2)
        ' The monthly rental covers Wednesdays, the weekday of Day.
        Exec("INSERT INTO MonthlyRentals (mrn_txt_BoothNumber, mrn_num_AccountReceiptId, mrn_bln_Wednesday) VALUES (@p0, @p1, 1)", "T" & v, 100000 + v)
        Exec("UPDATE sysparms SET spm_bln_MakeAuditTrailReport = 1")
        Dim receipt As String
        ' The audit-trail switch in sysparms is shared by every test, so Finally turns it off
        ' again even if MarkAbsentee throws.
        Try
            receipt = clsBoothStatus.MarkAbsentee(UserId, "PC1", "T" & v, "Absent", Day, "FALSE")
        Finally
            Exec("UPDATE sysparms SET spm_bln_MakeAuditTrailReport = 0")
        End Try
        ' A monthly booking is not deleted but flagged absentee. Its monthly row gets today's
        ' date, not Day.
        Assert.Equal(True, CBool(Scalar("SELECT brd_bln_Absentee FROM BoothRentalDates WHERE brd_txt_BoothNumber = @p0 AND brd_num_DeletionLog = 0", "T" & v)))
        Assert.Equal(Date.Today, CDate(Scalar("SELECT mrn_dtm_AbsentDay FROM MonthlyRentals WHERE mrn_txt_BoothNumber = @p0", "T" & v)))
        Assert.Equal("Monthly", CStr(Scalar("SELECT Bma_txt_RentalType FROM BoothMadeAvailable WHERE Bma_num_AccountReceiptId = @p0 AND Bma_txt_BoothNumber = @p1 AND Bma_txt_MadeAvailableType = 'Absent'", receipt, "T" & v)))
        ' Once the booking is flagged absentee, a second marking is refused with the error text
        ' instead of a receipt.
        Assert.Equal("Booth Data Error", clsBoothStatus.MarkAbsentee(UserId, "PC1", "T" & v, "Absent", Day, "FALSE"))
    End Sub

    <Fact>
    Public Sub MarkAbsentee_AnswersWhatIsMissing()
        ' A booth with no booking on that day gives the booth error.
        Assert.Equal("Booth Data Error", clsBoothStatus.MarkAbsentee(UserId, "PC1", "NONE", "Absent", Day, "FALSE"))
        ' Vendor id -1 matches no vendor, and the booth name "X" & UserId keeps this row apart
        ' from those of other test instances.
        Exec("INSERT INTO BoothRentalDates (brd_txt_BoothNumber, brd_dtm_RentalDate, brd_num_VendorId, brd_num_AccountReceiptId, brd_num_RentalType, " &
             "brd_txt_BoothType, brd_num_Category, brd_cur_RentalCharges, brd_cur_SalesTax) VALUES (@p0, @p1, -1, 1, 1, 'D', 3, '10', '1.5')", "X" & UserId, Day)
        ' With a booking present but its vendor unknown, the vendor error is returned instead.
        Assert.Equal("Invalid Vendor Name/Prior Balance", clsBoothStatus.MarkAbsentee(UserId, "PC1", "X" & UserId, "Absent", Day, "FALSE"))
    End Sub

    <Fact>
    Public Sub DeleteBookedBooths_CancelsADailyRental()
        Dim v = Book(1)
        AddDailyRental(v)
        ' The hold row starts as rented, and the cancellation must clear that flag, as checked
        ' below.
        Exec("INSERT INTO OnHoldSpaces (ohs_num_AccountreceiptID, ohs_txt_BoothNumber, ohs_bln_Rented) VALUES (@p0, @p1, 1)", 100000 + v, "T" & v)
        Dim receipt = clsBoothStatus.DeleteBookedBooths(UserId, "PC1", "T" & v, Day)
        Assert.Matches("^\d+$", receipt)
        ' The cancellation receipt has a zero rental charge and is not an absentee receipt.
        Assert.Equal(0D, CDec(Scalar("SELECT arc_cur_RentalChg FROM AccountReceipts WHERE arc_seq_AccountReceiptId = @p0 AND arc_bln_Absentee = 0", receipt)))
        Assert.Equal(1, CInt(Scalar("SELECT brd_num_DeletionLog FROM BoothRentalDates WHERE brd_txt_BoothNumber = @p0", "T" & v)))
        Assert.Equal(False, CBool(Scalar("SELECT ohs_bln_Rented FROM OnHoldSpaces WHERE ohs_num_AccountreceiptID = @p0", 100000 + v)))
        ' The daily rental gets a zero-charge row on the cancellation receipt, carrying the
        ' vendor's product 7.
        Assert.Equal(7, CInt(Scalar("SELECT drn_num_ProductId FROM DailyRentals WHERE drn_num_AccountReceiptId = @p0 AND drn_cur_RentalCharges = 0", receipt)))
    End Sub

    <Fact>
    Public Sub BookedBooths_TakesNextMonthsItemsAfterThe21st()
        ' The booking falls on the 22nd, after the 21st, so only the 202701 item counts: 3 × $4.00
        ' = $12.00. The 202612 row at $9.00 is left out.
        Dim v = Book(1, "12/22/2026")
        Dim item = NewItem()
        Exec("INSERT INTO CombinedMonthlyOtherRentals (cmo_num_OtherRentalChargeId, cmo_txt_RentalYearMonth, cmo_num_VendorId, cmo_num_Quantity, cmo_cur_UnitPrice) " &
             "VALUES (@p0, '202612', @p1, 1, '9'), (@p0, '202701', @p1, 3, '4')", item, v)
        ' The booth is padded to 7 characters and the description and quantity to 35. Amounts are
        ' right-aligned in 10 characters. The last field is the vendor's $20.00 on account, not a
        ' sum of the amounts.
        Assert.Equal(("T" & v).PadRight(7) & ":    $10.00ಈ " &
                     "Energy Management Unit".PadRight(35) & ": " & "3".PadRight(35) & ":     $4.00:    $12.00ಈ    $20.00",
                     clsBoothStatus.BookedBooths("12/22/2026", CStr(v)))
    End Sub

    <Fact>
    Public Sub BookedBooths_RejectsAnotherDateFormat_AndSaysWhenNothingIsBooked()
        Dim v = NewVendor()
        ' A date not in MM/dd/yyyy form throws, and the message names the expected format.
        Assert.Contains("MM/dd/yyyy", Assert.Throws(Of Exception)(Function() clsBoothStatus.BookedBooths("2026-12-22", CStr(v))).Message)
        ' With nothing booked, both sections read "No Spaces Booked", and the last field is still
        ' the $20.00 on account.
        Assert.Equal("No Spaces Bookedಈ No Spaces Bookedಈ    $20.00", clsBoothStatus.BookedBooths(Day, CStr(v)))
    End Sub

    <Fact>
    Public Sub OtherItems_ListsEachItemsTotal()
        Dim v = NewVendor()
        Dim item = NewItem()
        Exec("INSERT INTO CombinedMonthlyOtherRentals (cmo_num_OtherRentalChargeId, cmo_txt_RentalYearMonth, cmo_num_VendorId, cmo_num_Quantity, cmo_cur_UnitPrice) " &
             "VALUES (@p0, '202612', @p1, 3, '4')", item, v)
        Exec("INSERT INTO DailyOtherRentals (dor_num_OtherRentalChargeId, dor_num_VendorId, dor_dtm_RentalDay, dor_num_Quantity, dor_cur_UnitPrice) " &
             "VALUES (@p0, @p1, @p2, 2, '1.5')", item, v, Day)
        ' The monthly item gives 3 × $4.00 = $12.00 and the daily one gives 2 × $1.50 = $3.00. The
        ' monthly entry comes first, and the entries are separated by ';'.
        Assert.Equal("Energy Management Unit".PadRight(35) & ":    $12.00;" & "Energy Management Unit".PadRight(35) & ":     $3.00",
                     clsBoothStatus.OtherItems(Day, CStr(v)))
    End Sub

    <Fact>
    Public Sub ExecuteQuery_LetsTheDatabaseErrorReachTheCaller()
        ' ExecuteQuery does not catch the failure, so the server's error text surfaces as a
        ' SqlException. The table name is matched in lower case.
        Assert.Contains("nosuchtable", Assert.Throws(Of SqlException)(Sub() Exec("UPDATE NoSuchTable SET x = 1")).Message)
    End Sub
End Class

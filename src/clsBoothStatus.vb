Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports System.Configuration

Public Class clsBoothStatus
    Public Shared _connStr As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
    Public Shared connection As New SqlConnection(_connStr)

    Public Shared Function Booth_Status(ByVal RentalDate As String, ByVal PartId As String) As String
        'This function is called to get the boothStatus for available spaces
        'Adding Parameters for SP below--RentalDate,PartId
        'To get the Available Spaces either it can be date based or combining any of the layout parts.
        'It depends on user's screen selection . Once user selects the parameters , pressing GetList Button will call this function.
        'Step 1:-Create all needed variables and also a dataset and data adapter
        'Step 2:-Command a command object to sp
        'Step 3:-Call SP
        'Step 4:-Process all Results and pass to Listbox

        'Step 1 Declare variables
        Dim ds As New DataSet
        Dim da As New SqlDataAdapter
        Dim sqlComm As New SqlCommand
        Dim connection As New SqlConnection(_connStr)   'a connection of this call's own, so that calls at the same time don't share one

        'ALL thier types Select and calculation required in the results---Following variables needs to be declared
        Dim BoothStatusList As String = String.Empty
        Dim boothData As String = String.Empty
        Dim boothStatus As String = String.Empty
        Dim boothNumber As String = String.Empty
        Dim sBoothType As String = String.Empty
        Dim strRentalCharges As String = String.Empty

        'Step 2:-Command a command object to sp
        sqlComm.Connection = connection

        Try
            'CommandText will give proc name to execute
            sqlComm.CommandText = "MRA_BoothStatus" '@SearchByDate,@LayoutPart
            sqlComm.CommandType = CommandType.StoredProcedure
            sqlComm.CommandTimeout = 150

            'Command object for parameter such as date ,vendor id etc. to pass SP
            sqlComm.Parameters.AddWithValue("@SearchByDate", RentalDate)  '--Inputeter giving value here for execution
            sqlComm.Parameters.AddWithValue("@LayoutPart", PartId) '--Inputeter giving value here for execution
            'Step 3: CAll SP
            da.SelectCommand = sqlComm
            da.Fill(ds)                             'dataset getting filled bu data adapter
            sqlComm.Parameters.Clear()              'Clearing paraeters ,commands etc

            'Step 4:-Process all Result Except release set.

            If ds.Tables(0).Rows.Count > 0 Then
                For index As Integer = 0 To ds.Tables(0).Rows.Count - 1

                    boothNumber = ds.Tables(0).Rows(index).Item(0).ToString    'Dataset has only one table with first column as boothnumber
                    sBoothType = ds.Tables(0).Rows(index).Item(1).ToString     'SP will give boothtype
                    If String.IsNullOrEmpty(ds.Tables(0).Rows(index).Item(1).ToString) Then
                        sBoothType = "A"
                    Else
                        sBoothType = ds.Tables(0).Rows(index).Item(1).ToString
                    End If
                    boothStatus = ds.Tables(0).Rows(index).Item(2).ToString    '--Rental type
                    boothData = Replace(ds.Tables(0).Rows(index).Item(3).ToString, ";", ",")      '--Boothdata
                    If sBoothType = "A" Then
                        strRentalCharges = FormatCurrency(0, 2, TriState.True, TriState.True, TriState.True) '--Rental charges
                    Else
                        strRentalCharges = FormatCurrency(ds.Tables(0).Rows(index).Item(4), 2, TriState.True, TriState.True, TriState.True) '--Rental charges
                    End If

                    BoothStatusList = BoothStatusList + sBoothType + " : " + boothNumber + " : " + boothStatus + " : " & strRentalCharges & " : " + boothData + ";"
                Next
            Else
                BoothStatusList = ""
            End If

        Catch ex As Exception

            Throw New Exception(ex.Message)

        Finally

            connection.Close()

        End Try
        'Step 5:-Pass Values to listbox

        Return BoothStatusList

    End Function

    Public Shared Function Booth_Rented(ByVal RentalDate As String, ByVal PartId As String) As String
        'This function is called only after successful booking of spaces for the vendor 
        'NewBooking of spaces for the vendor will be inserted if there are no errors  in the transactions ( Booking of Spaces,
        'Calculation of Tax  for the renting of space, Inserting in Booth Daily Rentals and Account receipts Tables etc.It is 
        'done through Inserting a bill and not through BoothStatus function. To select boothnumber,boothtype and boothdata , 
        'we will need to call booth status function after the interface is available 
        'Adding Parameters for SP below--RentalDate,PartId
        'To get the Available Spaces either it can be date based or combining any of the layout parts.
        'It depends on user's screen selection . Once user selects the parameters , pressing GetList Button will call this function.
        'Step 1:-Create all needed variables and also a dataset and data adapter
        'Step 2:-Command a command object to sp
        'Step 3:-Call SP
        'Step 4:-Process all Results and pass to Listbox

        'Step 1 Declare variables
        Dim ds As New DataSet
        Dim da As New SqlDataAdapter
        Dim sqlComm As New SqlCommand
        Dim connection As New SqlConnection(_connStr)   'a connection of this call's own, so that calls at the same time don't share one

        'ALL thier types Select and calculation required in the results---Following variables needs to be declared
        Dim BoothStatusList As String = String.Empty
        Dim boothData As String = String.Empty
        Dim boothStatus As String = String.Empty
        Dim boothNumber As String = String.Empty
        Dim sBoothType As String = String.Empty
        Dim strRentalCharges As String = String.Empty

        'Step 2:-Command a command object to sp
        sqlComm.Connection = connection

        Try
            'CommandText will give proc name to execute
            sqlComm.CommandText = "MRA_BoothStatus" '@SearchByDate,@LayoutPart
            sqlComm.CommandType = CommandType.StoredProcedure
            sqlComm.CommandTimeout = 150

            'Command object for parameter such as date ,vendor id etc. to pass SP
            sqlComm.Parameters.AddWithValue("@SearchByDate", RentalDate)  '--Inputeter giving value here for execution
            sqlComm.Parameters.AddWithValue("@LayoutPart", PartId) '--Inputeter giving value here for execution
            'Step 3: CAll SP
            da.SelectCommand = sqlComm
            da.Fill(ds)                             'dataset getting filled bu data adapter
            sqlComm.Parameters.Clear()              'Clearing paraeters ,commands etc

            'Step 4:-Process all Result Except release set.

            If ds.Tables(0).Rows.Count > 0 Then
                For index As Integer = 0 To ds.Tables(0).Rows.Count - 1

                    boothNumber = ds.Tables(0).Rows(index).Item(0).ToString    'Dataset has only one table with first column as boothnumber
                    sBoothType = ds.Tables(0).Rows(index).Item(1).ToString     'SP will give boothtype
                    If String.IsNullOrEmpty(ds.Tables(0).Rows(index).Item(1).ToString) Then
                        sBoothType = "A"
                    Else
                        sBoothType = ds.Tables(0).Rows(index).Item(1).ToString
                    End If
                    boothStatus = ds.Tables(0).Rows(index).Item(2).ToString    '--Rental type
                    boothData = Replace(ds.Tables(0).Rows(index).Item(3).ToString, ";", ",")      '--Boothdata
                    If sBoothType = "A" Then
                        strRentalCharges = FormatCurrency(0, 2, TriState.True, TriState.True, TriState.True) '--Rental charges
                    Else
                        strRentalCharges = FormatCurrency(ds.Tables(0).Rows(index).Item(4), 2, TriState.True, TriState.True, TriState.True) '--Rental charges
                    End If

                    If sBoothType = "B" Then
                        BoothStatusList = BoothStatusList + sBoothType + " : " + boothNumber + " : " + boothStatus + " : " & strRentalCharges & " : " + boothData + ";"
                    End If
                Next
            Else
                BoothStatusList = ""
            End If

        Catch ex As Exception

            Throw New Exception(ex.Message)

        Finally

            connection.Close()

        End Try
        'Step 5:-Pass Values to listbox

        Return BoothStatusList

    End Function

    Public Shared Function Booth_Status_WithVenBal(ByVal RentalDate As String, ByVal PartId As String) As String
        'This function is called to get the boothStatus for available spaces
        'Adding Parameters for SP below--RentalDate,PartId
        'To get the Available Spaces either it can be date based or combining any of the layout parts.
        'It depends on user's screen selection . Once user selects the parameters , pressing GetList Button will call this function.
        'Step 1:-Create all needed variables and also a dataset and data adapter
        'Step 2:-Command a command object to sp
        'Step 3:-Call SP
        'Step 4:-Process all Results and pass to Listbox

        'Step 1 Declare variables
        Dim ds As New DataSet
        Dim da As New SqlDataAdapter
        Dim sqlComm As New SqlCommand
        Dim connection As New SqlConnection(_connStr)   'a connection of this call's own, so that calls at the same time don't share one

        'ALL thier types Select and calculation required in the results---Following variables needs to be declared
        Dim BoothStatusList As String = String.Empty
        Dim boothData As String = String.Empty
        Dim boothNumber As String = String.Empty
        Dim sBoothType As String = String.Empty
        Dim sSpaceOfferStatus As String
        Dim strRentalCharges As String = String.Empty
        Dim strCurrentBalance As String = String.Empty
        sSpaceOfferStatus = String.Empty

        'Step 2:-Command a command object to sp
        sqlComm.Connection = connection

        Try
            'CommandText will give proc name to execute
            sqlComm.CommandText = "MRA_BoothStatus" '@SearchByDate,@LayoutPart
            sqlComm.CommandType = CommandType.StoredProcedure
            sqlComm.CommandTimeout = 150

            'Command object for parameter such as date ,vendor id etc. to pass SP
            sqlComm.Parameters.AddWithValue("@SearchByDate", RentalDate)  '--Inputeter giving value here for execution
            sqlComm.Parameters.AddWithValue("@LayoutPart", PartId) '--Inputeter giving value here for execution
            'Step 3: CAll SP
            da.SelectCommand = sqlComm
            da.Fill(ds)                             'dataset getting filled bu data adapter
            sqlComm.Parameters.Clear()              'Clearing paraeters ,commands etc

            'Step 4:-Process all Result Except release set.

            If ds.Tables(0).Rows.Count > 0 Then
                For index As Integer = 0 To ds.Tables(0).Rows.Count - 1

                    boothNumber = ds.Tables(0).Rows(index).Item(0).ToString    'Dataset has only one table with first column as boothnumber
                    sBoothType = ds.Tables(0).Rows(index).Item(1).ToString     'SP will give boothtype
                    If String.IsNullOrEmpty(ds.Tables(0).Rows(index).Item(1).ToString) Then
                        sBoothType = "A"
                    Else
                        sBoothType = ds.Tables(0).Rows(index).Item(1).ToString
                    End If
                    sSpaceOfferStatus = ds.Tables(0).Rows(index).Item(2).ToString    '--Rental type
                    boothData = Replace(ds.Tables(0).Rows(index).Item(3).ToString, ";", ",")      '--Boothdata
                    If sBoothType = "A" Then
                        strRentalCharges = FormatCurrency(0, 2, TriState.True, TriState.True, TriState.True) '--Rental charges
                        strCurrentBalance = FormatCurrency(0, 2, TriState.True, TriState.True, TriState.True) '--Balance
                    Else
                        strRentalCharges = FormatCurrency(ds.Tables(0).Rows(index).Item(4), 2, TriState.True, TriState.True, TriState.True) '--Rental charges
                        strCurrentBalance = FormatCurrency(ds.Tables(0).Rows(index).Item(5), 2, TriState.True, TriState.True, TriState.True) '--Balance
                    End If

                    BoothStatusList = BoothStatusList + sBoothType + " : " + boothNumber + " : " + sSpaceOfferStatus + " : " & strCurrentBalance + " : " + boothData + ";"

                Next
            Else
                BoothStatusList = ""
            End If

        Catch ex As Exception

            Throw New Exception(ex.Message)

        Finally

            connection.Close()

        End Try
        'Step 5:-Pass Values to listbox

        Return BoothStatusList

    End Function

    Public Shared Function MarkAbsentee(ByVal UserId As String, ByVal PCName As String, ByVal BoothNumber As String, ByVal Status As String, ByVal BoothDate As String, ByVal ZeroOutRefund As String) As String

        Dim ConfigSettings As System.Collections.Specialized.NameValueCollection
        Dim strHoldValues() As String
        Dim strBoothData As String
        Dim sBoothType As String
        Dim iCategory As Short
        Dim strDayOfWeek As String
        Dim sDate As Date
        Dim strDayName As String
        Dim ds As DataSet
        Dim sErrorLogFile As String        'stores name of error log file
        Dim sblnMakeAuditTrailReport As String
        Dim strReturnValue As String
        Dim sNotes As String
        Dim db As New clsDBFunctions
        Dim sAccountReceiptId As String
        Dim strMarketsAvailable As String
        Dim strSalesTax As String
        Dim currentVendorBalance As Double
        Dim strPotentialRefund As String
        Dim sRentalType As String
        Dim sRentalTypeName As String
        Dim strSecondLevel As String
        Dim sSLTax As Double
        Dim cmdText As SqlCommand
        Dim sbSQL As New StringBuilder
        cmdText = New SqlCommand
        ds = New DataSet
        sNotes = String.Empty
        strPotentialRefund = String.Empty
        strMarketsAvailable = String.Empty
        strSecondLevel = String.Empty
        sSLTax = 0.0
        ConfigSettings = System.Configuration.ConfigurationManager.AppSettings
        sErrorLogFile = String.Empty
        sDate = Date.Now
        Dim dtmCurrentDate As Date = Date.Today
        Dim dtmCurrentTime As Date = TimeOfDay
        Dim sUsername As String
        Dim vendor_id As Long
        Dim sVendorName As String
        Dim sBoothDate As Date = Date.Parse(BoothDate)

        strDayName = sBoothDate.ToString("dddd")
        strReturnValue = String.Empty
        strBoothData = String.Empty
        sBoothType = String.Empty
        sRentalTypeName = String.Empty
        sAccountReceiptId = String.Empty
        sVendorName = String.Empty
        currentVendorBalance = 0.0
        sUsername = String.Empty
        sblnMakeAuditTrailReport = String.Empty

        strDayOfWeek = Left(Now.DayOfWeek.ToString, 2)

        Try

            'Retrieve Booth Information from Booth_Info Table
            strBoothData = ClsTransactions.GetBoothData(BoothNumber, BoothDate)

            If strBoothData.Equals("0") Then
                'the function returns "0" when the record is not found
                strReturnValue = "Booth Data Error"
                Return strReturnValue
            End If

            strHoldValues = strBoothData.Split(":"c)
            sAccountReceiptId = strHoldValues(0).Trim
            vendor_id = CLng(strHoldValues(1).Trim)
            sRentalType = strHoldValues(2).Trim
            sBoothType = strHoldValues(3).Trim
            iCategory = CType(strHoldValues(4).Trim, Short)

            If (strHoldValues(5).Trim).Equals("0.0000") Then
                strPotentialRefund = strHoldValues(5).Trim
                strSalesTax = strHoldValues(5).Trim
            Else
                strPotentialRefund = "-" + (strHoldValues(5).Trim)
                strSalesTax = strHoldValues(5).Trim
            End If

            'zero out the refund if asked to do so
            If UCase(ZeroOutRefund) = "TRUE" Then
                strPotentialRefund = "0"
                strSalesTax = "0"
            End If

            strMarketsAvailable = "0.00"
            'second tax amount for the receipt
            If (strHoldValues(6).Trim).Equals("0.0000") Then
                strSecondLevel = strHoldValues(6).Trim
            Else
                strSecondLevel = "-" + (strHoldValues(6).Trim)
            End If
            'zero out the refund if asked to do so
            If UCase(ZeroOutRefund) = "TRUE" Then
                strSecondLevel = "0"
            End If
        Catch ex As Exception
            strReturnValue = "Booth Data Error"
            Return strReturnValue
        End Try

        'Retrieve Vendor Information from Vendors table
        Try
            sVendorName = clsGeneral.ValidateVendorID(CStr(vendor_id))

            currentVendorBalance = CDbl(ClsVendors.GetVendorBalanceDue(CInt(vendor_id)))

            sRentalTypeName = ClsTransactions.GetRentalTypeDescription(CShort(sRentalType))

            sUsername = clsGeneral.GetUserName(CShort(UserId))

        Catch ex As Exception

            strReturnValue = "Invalid Vendor Name/Prior Balance"
            Return strReturnValue
        End Try


        'Insert an row for today's date
        Try
            sbSQL.Clear()
            sbSQL.Append(" INSERT INTO AccountReceipts (arc_num_VendorId, arc_txt_VendorName, arc_dtm_BillDate, ")
            sbSQL.Append(" arc_cur_RentalChg, arc_cur_OtherChg, arc_cur_Paid, arc_bln_IsOpen, ")
            sbSQL.Append(" arc_cur_SalesTaxAmount, arc_num_UserId, arc_mem_Notes, arc_cur_PriorBalance, ")
            sbSQL.Append(" arc_cur_SecondTaxAmount, arc_num_RentalType, arc_dtm_SystemDate, arc_txt_PCName, ")
            sbSQL.Append(" arc_dtm_SystemTime, arc_bln_Absentee, arc_bln_refund) ")
            sbSQL.Append(" VALUES ('" & vendor_id & "', @VendorName, '" & dtmCurrentDate & "', '" & strPotentialRefund & "', '" & strMarketsAvailable & "', 0, 0,")
            sbSQL.Append(" '" & strSecondLevel & "','" & CInt(UserId) & "','" & sNotes & "', '" & currentVendorBalance * -1 & "', '" & sSLTax & "', '" & sRentalType & "', ")
            sbSQL.Append(" '" & dtmCurrentDate & "', @PCName, '" & dtmCurrentTime & "', '1', '1' ) ")

            cmdText.Parameters.Clear()
            cmdText.Parameters.AddWithValue("@VendorName", sVendorName)
            cmdText.Parameters.AddWithValue("@PCName", PCName)
            db.SQLQuery = sbSQL.ToString
            cmdText.CommandText = sbSQL.ToString
            db.ExecuteQuery(cmdText)

        Catch ex As Exception
            strReturnValue = "INSERT: ACCOUNT RECEIPTS"
            sErrorLogFile = "MobilRental Log\MRA_" & PCName & "_" & Format(Now, "MMM").ToUpper
            clsGeneral.LogEntry("MARK ABSENTEE: UserId: " & UserId & ". Insertion into AccountReceipts unsuccessful. [" &
                              vendor_id & ", " & UserId & ", " & PCName & ", " & dtmCurrentDate & ", " & dtmCurrentDate & ", " & dtmCurrentTime & "]", _
                              ConfigSettings.Item("LogFile") & sErrorLogFile)
            Return strReturnValue
        End Try

        'Retrieve the newly assigned receipt ID
        strReturnValue = clsGeneral.GetAccountReceiptID(CStr(dtmCurrentDate), CStr(dtmCurrentTime), UserId)
        If String.Equals("0", strReturnValue) Then
            strReturnValue = "RETRIEVE: ACCOUNT RECEIPTS"
            sErrorLogFile = "MobilRental Log\MRA_" & PCName & "_" & Format(Now, "MMM").ToUpper
            clsGeneral.LogEntry("MARK ABSENTEE: UserId: " & UserId & ". Account Receipt Id not found in database.", _
                             ConfigSettings.Item("LogFile") & sErrorLogFile)
            Return strReturnValue
        End If

        'Update Vendors' amount OnAccount
        Try
            sbSQL.Clear()

            sbSQL.Append(" UPDATE Vendors ")
            sbSQL.Append(" SET ven_cur_OnAccount = '" & currentVendorBalance + CDbl(strSalesTax) + CDbl(strSecondLevel) & "'")
            sbSQL.Append(" WHERE ven_seq_VendorId = '" & vendor_id & "'")

            db.SQLQuery = sbSQL.ToString
            cmdText.CommandText = sbSQL.ToString
            db.ExecuteQuery(cmdText)

        Catch ex As Exception
            strReturnValue = "UPDATE: VENDORS"
            Return strReturnValue
        End Try


        'Update BoothRentalDates
        Try
            sbSQL.Clear()

            sbSQL.Append(" UPDATE BoothRentalDates ")
            'new deletion log code
            If sRentalType.Equals("1") Or sRentalType.Equals("6") Then
                'Add one to biggest deletion log code
                sbSQL.Append(" SET brd_num_DeletionLog = (SELECT MAX(brd_num_DeletionLog)+1 FROM BoothRentaldates ")
                sbSQL.Append(" WHERE brd_txt_BoothNumber = @BoothNumber AND brd_dtm_RentalDate = @BoothDate) ")
            Else
                sbSQL.Append(" SET brd_bln_Absentee = 1 ")
            End If

            sbSQL.Append(" WHERE brd_num_AccountReceiptId = '" & sAccountReceiptId & "' ")
            sbSQL.Append(" AND brd_txt_BoothNumber = @BoothNumber ")
            sbSQL.Append(" AND brd_dtm_RentalDate = @BoothDate ")
            cmdText.Parameters.Clear()
            cmdText.Parameters.AddWithValue("@BoothNumber", BoothNumber)
            cmdText.Parameters.AddWithValue("@BoothDate", BoothDate)
            db.SQLQuery = sbSQL.ToString
            cmdText.CommandText = sbSQL.ToString
            db.ExecuteQuery(cmdText)

        Catch ex As Exception
            strReturnValue = "UPDATE: BOOTH RENTAL DATES"
            Return strReturnValue
        End Try

        Try
            sbSQL.Clear()

            sbSQL.Append(" UPDATE Layouts ")
            sbSQL.Append(" SET lay_dtm_AbsentDay = @BoothDate ")
            sbSQL.Append(" WHERE lay_txt_BoothNumber = @BoothNumber ")
            cmdText.Parameters.Clear()
            cmdText.Parameters.AddWithValue("@BoothNumber", BoothNumber)
            cmdText.Parameters.AddWithValue("@BoothDate", BoothDate)
            db.SQLQuery = sbSQL.ToString
            cmdText.CommandText = sbSQL.ToString
            db.ExecuteQuery(cmdText)

        Catch ex As Exception
            strReturnValue = "UPDATE: BOOTH RENTAL DATES"
            Return strReturnValue
        End Try

        'Retrieve sblnMakeAuditTrailReport into the variable
        Try
            sbSQL.Clear()

            sbSQL.Append(" SELECT spm_bln_MakeAuditTrailReport FROM sysparms ")

            db.SQLQuery = sbSQL.ToString
            cmdText.CommandText = sbSQL.ToString
            db.GetDataSet(ds, cmdText)

            If ds.Tables(0).Rows.Count > 0 Then
                sblnMakeAuditTrailReport = ds.Tables(0).Rows(0).Item(0).ToString
            End If

        Catch ex As Exception
            strReturnValue = "SELECT: MAKE AVAILABLE AUDIT TRAIL"
            Return strReturnValue
        End Try

        'Insert the Vendor details into the Table BoothMadeAvailable
        If sblnMakeAuditTrailReport.Equals("True") Then

            Try

                sbSQL.Clear()

                sbSQL.Append(" INSERT INTO BoothMadeAvailable (Bma_num_AccountReceiptId, Bma_txt_BoothType, ")
                sbSQL.Append(" Bma_txt_BoothNumber, Bma_txt_RentalType, Bma_dtm_Date, Bma_num_UserId, Bma_txt_UserName, Bma_txt_MadeAvailableType) ")
                sbSQL.Append(" VALUES ('" & strReturnValue & "', @BoothType,")
                sbSQL.Append(" @BoothNumber, @RentalTypeName, '" & sDate & "', ")
                sbSQL.Append(" '" & CInt(UserId) & "', @UserName, @Status) ")

                cmdText.Parameters.Clear()
                cmdText.Parameters.AddWithValue("@BoothType", sBoothType & "-" & strDayOfWeek)
                cmdText.Parameters.AddWithValue("@BoothNumber", BoothNumber)
                cmdText.Parameters.AddWithValue("@RentalTypeName", sRentalTypeName)
                cmdText.Parameters.AddWithValue("@UserName", sUsername)
                cmdText.Parameters.AddWithValue("@Status", Status)
                db.SQLQuery = sbSQL.ToString
                cmdText.CommandText = sbSQL.ToString
                db.ExecuteQuery(cmdText)

            Catch ex As Exception

                strReturnValue = "INSERT: BOOTH MADE AVAILABLE"
                Return strReturnValue
            End Try
        End If

        Try
            'Insert new row when space becomes available

            sbSQL.Clear()

            sbSQL.Append(" INSERT INTO OnHoldSpaces (ohs_num_VendorID, ohs_num_AccountreceiptID, ohs_txt_BoothNumber, ")
            sbSQL.Append(" ohs_dtm_OnHoldDay, ohs_num_RentalType, ohs_txt_BoothType, ohs_cur_RentalCharges, ")
            sbSQL.Append(" ohs_cur_SalesTax, ohs_cur_SecLevelTax, ohs_num_Category, ohs_num_OriginalReceiptID) ")
            sbSQL.Append(" VALUES ('" & vendor_id & "', '" & strReturnValue & "', @BoothNumber, ")
            sbSQL.Append(" @BoothDate, '" & sRentalType & "', @BoothType, '" & strPotentialRefund & "', ")
            sbSQL.Append(" '" & strSecondLevel & "', '" & sSLTax & "', '" & iCategory & "', '" & sAccountReceiptId & "') ")

            cmdText.Parameters.Clear()
            cmdText.Parameters.AddWithValue("@BoothNumber", BoothNumber)
            cmdText.Parameters.AddWithValue("@BoothDate", BoothDate)
            cmdText.Parameters.AddWithValue("@BoothType", sBoothType)
            db.SQLQuery = sbSQL.ToString
            cmdText.CommandText = sbSQL.ToString
            db.ExecuteQuery(cmdText)

        Catch ex As Exception
            strReturnValue = "INSERT: ON HOLD SPACES"
            Return strReturnValue
        End Try
        Try
            'Update the respective Rental type tables which stores information about the seasonal fees of market days for which Vendor is renting

            Select Case sRentalType
                Case 1
                    'Daily Rentals
                    Try

                        sbSQL.Clear()
                        sbSQL.Append(" UPDATE DailyRentals ")
                        'change deletion log code
                        sbSQL.Append(" SET drn_num_DeletionLog = (SELECT MAX(drn_num_DeletionLog)+1 FROM DailyRentals ")
                        sbSQL.Append(" WHERE drn_txt_BoothNumber = @BoothNumber AND drn_dtm_RentalDay = @BoothDate) ")
                        sbSQL.Append(" WHERE drn_txt_BoothNumber = @BoothNumber ")
                        sbSQL.Append(" AND drn_num_AccountReceiptId = '" & sAccountReceiptId & "' ")
                        sbSQL.Append(" AND drn_dtm_RentalDay = CONVERT(varchar(10),@BoothDate,101) ")
                        cmdText.Parameters.Clear()
                        cmdText.Parameters.AddWithValue("@BoothNumber", BoothNumber)
                        cmdText.Parameters.AddWithValue("@BoothDate", BoothDate)
                        db.SQLQuery = sbSQL.ToString
                        cmdText.CommandText = sbSQL.ToString
                        db.ExecuteQuery(cmdText)

                    Catch ex As Exception
                        strReturnValue = "UPDATE: DAILY RENTALS"
                        Exit Try
                    End Try

                Case 2
                    'Monthly Rentals
                    Try

                        sbSQL.Clear()
                        sbSQL.Append(" UPDATE MonthlyRentals ")
                        sbSQL.Append(" SET mrn_dtm_AbsentDay = '" & dtmCurrentDate & "' ")
                        sbSQL.Append(" WHERE mrn_txt_BoothNumber = @BoothNumber ")
                        sbSQL.Append(" AND mrn_num_AccountReceiptId = '" & sAccountReceiptId & "' ")
                        sbSQL.Append(" AND mrn_bln_" & strDayName & " = 'True' ")
                        cmdText.Parameters.Clear()
                        cmdText.Parameters.AddWithValue("@BoothNumber", BoothNumber)
                        db.SQLQuery = sbSQL.ToString
                        cmdText.CommandText = sbSQL.ToString
                        db.ExecuteQuery(cmdText)

                    Catch ex As Exception
                        strReturnValue = "UPDATE: MONTHLY RENTALS"
                    End Try

                Case 3
                    'Weekly Rentals
                    Try

                        sbSQL.Clear()
                        sbSQL.Append(" UPDATE WeeklyRentals ")
                        sbSQL.Append(" SET wrn_dtm_AbsentDay = '" & dtmCurrentDate & "' ")
                        sbSQL.Append(" WHERE wrn_txt_BoothNumber = @BoothNumber ")
                        sbSQL.Append(" AND wrn_num_AccountReceiptId = '" & sAccountReceiptId & "' ")
                        sbSQL.Append(" AND wrn_dtm_RentalWeekday = CONVERT(varchar(10),@BoothDate,101) ")
                        cmdText.Parameters.Clear()
                        cmdText.Parameters.AddWithValue("@BoothNumber", BoothNumber)
                        cmdText.Parameters.AddWithValue("@BoothDate", BoothDate)
                        db.SQLQuery = sbSQL.ToString
                        cmdText.CommandText = sbSQL.ToString
                        db.ExecuteQuery(cmdText)

                    Catch ex As Exception
                        strReturnValue = "UPDATE: WEEKLY RENTALS"
                    End Try

                Case 4
                    'Combined Monthly Rentals
                    Try

                        sbSQL.Clear()
                        sbSQL.Append(" UPDATE CombinedMonthlyRentals ")
                        sbSQL.Append(" SET cmr_dtm_AbsentDay = '" & dtmCurrentDate & "' ")
                        sbSQL.Append(" WHERE cmr_txt_BoothNumber = @BoothNumber ")
                        sbSQL.Append(" AND cmr_num_AccountReceiptId = '" & sAccountReceiptId & "' ")
                        sbSQL.Append(" AND cmr_num_VendorId = '" & vendor_id & "' ")
                        cmdText.Parameters.Clear()
                        cmdText.Parameters.AddWithValue("@BoothNumber", BoothNumber)
                        db.SQLQuery = sbSQL.ToString
                        cmdText.CommandText = sbSQL.ToString
                        db.ExecuteQuery(cmdText)

                    Catch ex As Exception
                        strReturnValue = "UPDATE: MONTHLY RENTALS"
                    End Try

                Case 5
                    'Combined Weekly Rentals
                    Try

                        sbSQL.Clear()
                        sbSQL.Append(" UPDATE CombinedWeeklyRentals ")
                        sbSQL.Append(" SET cwr_dtm_AbsentDay = '" & dtmCurrentDate & "' ")
                        sbSQL.Append(" WHERE cwr_txt_BoothNumber = @BoothNumber ")
                        sbSQL.Append(" AND cwr_num_AccountReceiptId = '" & sAccountReceiptId & "' ")
                        sbSQL.Append(" AND cwr_num_VendorId = '" & vendor_id & "' ")
                        cmdText.Parameters.Clear()
                        cmdText.Parameters.AddWithValue("@BoothNumber", BoothNumber)
                        db.SQLQuery = sbSQL.ToString
                        cmdText.CommandText = sbSQL.ToString
                        db.ExecuteQuery(cmdText)

                    Catch ex As Exception
                        strReturnValue = "UPDATE: WEEKLY RENTALS"
                    End Try

                'update for retail spaces
                Case 6
                    'Daily Rentals
                    Try

                        sbSQL.Clear()
                        sbSQL.Append(" UPDATE DailyRentals ")
                        'change deletion log code
                        sbSQL.Append(" SET drn_num_DeletionLog = (SELECT MAX(drn_num_DeletionLog)+1 FROM DailyRentals ")
                        sbSQL.Append(" WHERE drn_txt_BoothNumber = @BoothNumber AND drn_dtm_RentalDay = @BoothDate) ")
                        sbSQL.Append(" WHERE drn_txt_BoothNumber = @BoothNumber ")
                        sbSQL.Append(" AND drn_num_AccountReceiptId = '" & sAccountReceiptId & "' ")
                        sbSQL.Append(" AND drn_dtm_RentalDay = CONVERT(varchar(10),@BoothDate,101) ")
                        cmdText.Parameters.Clear()
                        cmdText.Parameters.AddWithValue("@BoothNumber", BoothNumber)
                        cmdText.Parameters.AddWithValue("@BoothDate", BoothDate)
                        db.SQLQuery = sbSQL.ToString
                        cmdText.CommandText = sbSQL.ToString
                        db.ExecuteQuery(cmdText)

                    Catch ex As Exception
                        strReturnValue = "UPDATE: DAILY RENTALS"
                        Exit Try
                    End Try
            End Select

        Catch ex As Exception
            strReturnValue = "UPDATE: RENTAL TYPE"
        End Try
        Return strReturnValue
    End Function


    Public Shared Function BookedBooths(MarketDay As String, VendorID As String) As String
        Dim ds As DataSet
        Dim ObjDB As New clsDBFunctions
        ds = New DataSet
        Dim sqlComm As New SqlCommand
        Dim sSQLOtherItems As New StringBuilder
        Dim sSQLQuery As New StringBuilder
        Dim sSQLOnAccount As New StringBuilder
        Dim cBoothStatusLists As String = String.Empty
        Dim cBoothNumber As String = String.Empty
        Dim cBoothCharges As String = String.Empty
        Dim cBoothDataDesc As String = String.Empty
        Dim cOtherItemsLists As String = String.Empty
        Dim selectlists As String = String.Empty
        Dim cTotalCharge As String = String.Empty
        Dim cQuantity As String = String.Empty
        Dim cOnAccount As String = String.Empty
        Dim currentMonth As String
        Dim currentyear As String
        Dim dtMarketDay As Date
        Dim iDay As Integer
        Dim iMonth As Integer
        Dim iYear As Integer
        Try

            sSQLQuery.Clear()
            sSQLQuery.Append(" select brd_txt_boothnumber,brd_cur_rentalcharges from boothrentaldates where brd_num_vendorid= @VendorID and brd_dtm_rentaldate= @MarketDay and brd_num_deletionlog=0")

            sqlComm.Parameters.Clear()
            sqlComm.Parameters.AddWithValue("@VendorID", VendorID)
            sqlComm.Parameters.AddWithValue("@MarketDay", MarketDay)
            ObjDB.SQLQuery = sSQLQuery.ToString
            sqlComm.CommandText = sSQLQuery.ToString
            ObjDB.GetDataSet(ds, sqlComm)
            If ds.Tables(0).Rows.Count > 0 Then
                For index As Integer = 0 To ds.Tables(0).Rows.Count - 1

                    cBoothNumber = ds.Tables(0).Rows(index).Item(0).ToString + Space(7 - Len(ds.Tables(0).Rows(index).Item(0).ToString))
                    cBoothCharges = Space(10 - Len(ds.Tables(0).Rows(index).Item(1).ToString)) + _
                                   FormatCurrency(ds.Tables(0).Rows(index).Item(1).ToString, 2, , TriState.True, TriState.True)   '--Rental charges

                    cBoothStatusLists = cBoothStatusLists + cBoothNumber & ": " & cBoothCharges + ";"
                Next
                cBoothStatusLists = Left(cBoothStatusLists, Len(cBoothStatusLists) - 1)
            Else
                cBoothStatusLists = "No Spaces Booked"
            End If

            'Retrieve information about the Other Items in the Monthly Rentals ,Daily Rentals for a Vendor.
            sSQLOtherItems.Clear()

            Try
                dtMarketDay = Date.ParseExact(MarketDay, "MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
            Catch fex As FormatException
                Throw New Exception("Error: The provided MarketDay is not in a valid format. Please use MM/dd/yyyy.")
            End Try

            iMonth = dtMarketDay.Month
            iDay = dtMarketDay.Day
            iYear = dtMarketDay.Year
            'after the 21st the charges belong to the next rental month
            If iDay > 21 Then
                iMonth = iMonth + 1
                If iMonth > 12 Then
                    iMonth = 1
                    iYear = iYear + 1
                End If
            End If
            currentMonth = iMonth.ToString("00")
            currentyear = iYear.ToString("0000")

            '(Eg, Total mo change of other rental in given month = Total of cmo_num_Quantity * cmo_cur_UnitPrice)
            '(Eg, Total dr change of other rental in given month = Total of dor_cur_UnitPrice * dor_num_Quantity)
            'Joined other rental charges with otherrentalcharges table. 
            sSQLOtherItems.Append("SELECT orc_txt_Description, cmo_num_Quantity AS Qty, cmo_cur_UnitPrice AS Charge, (cmo_num_Quantity * cmo_cur_UnitPrice) AS TotalCharge ")
            sSQLOtherItems.Append("FROM combinedmonthlyotherrentals, otherrentalcharges ")
            sSQLOtherItems.Append("WHERE cmo_num_OtherRentalChargeId = orc_seq_otherRentalChargeId ")
            sSQLOtherItems.Append("AND cmo_txt_RentalYearMonth = CONCAT('")
            sSQLOtherItems.Append(currentyear)
            sSQLOtherItems.Append("', '")
            sSQLOtherItems.Append(currentMonth)
            sSQLOtherItems.Append("') ")
            sSQLOtherItems.Append("AND cmo_num_VendorId = @VendorID ")
            sSQLOtherItems.Append("AND cmo_bln_Deleted = 'False' ")
            sSQLOtherItems.Append("UNION ALL ")
            sSQLOtherItems.Append("SELECT orc_txt_Description, dor_num_Quantity AS Qty, dor_cur_UnitPrice AS Charge, (dor_cur_UnitPrice * dor_num_Quantity) AS TotalCharge ")
            sSQLOtherItems.Append("FROM DailyOtherRentals, otherrentalcharges ")
            sSQLOtherItems.Append("WHERE dor_num_OtherRentalChargeId = orc_seq_otherRentalChargeId ")
            sSQLOtherItems.Append("AND dor_num_VendorId = @VendorID ")
            sSQLOtherItems.Append("AND dor_dtm_RentalDay = @MarketDay ")
            sSQLOtherItems.Append("AND dor_bln_Deleted = 'False' ")

            sqlComm.Parameters.Clear()
            sqlComm.Parameters.AddWithValue("@VendorID", VendorID)
            sqlComm.Parameters.AddWithValue("@MarketDay", MarketDay)
            ObjDB.SQLQuery = sSQLOtherItems.ToString
            sqlComm.CommandText = sSQLOtherItems.ToString
            ObjDB.GetDataSet(ds, sqlComm)

            If ds.Tables(0).Rows.Count > 0 Then
                For index As Integer = 0 To ds.Tables(0).Rows.Count - 1
                    'pad the columns with spaces so the list lines up
                    cBoothDataDesc = ds.Tables(0).Rows(index).Item(0).ToString.PadRight(35)
                    cQuantity = ds.Tables(0).Rows(index).Item(1).ToString + Space(35 - Len(ds.Tables(0).Rows(index).Item(1).ToString))

                    cBoothCharges = Space(10 - Len(ds.Tables(0).Rows(index).Item(2).ToString)) + _
                        FormatCurrency(ds.Tables(0).Rows(index).Item(2).ToString, 2, , TriState.True, TriState.True)   '--Rental charges -- Energy Management Unit:  $12.00; 
                    cTotalCharge = Space(10 - Len(ds.Tables(0).Rows(index).Item(3).ToString)) + _
                        FormatCurrency(ds.Tables(0).Rows(index).Item(3).ToString, 2, , TriState.True, TriState.True)
                    cOtherItemsLists = cOtherItemsLists + cBoothDataDesc & ": " & cQuantity & ": " & cBoothCharges & ": " & cTotalCharge & ";"
                Next
                cOtherItemsLists = Left(cOtherItemsLists, Len(cOtherItemsLists) - 1)
            Else
                cOtherItemsLists = "No Spaces Booked"
            End If

            sSQLOnAccount.Clear()
            sSQLOnAccount.Append("Select ven_cur_onaccount from vendors where ven_seq_vendorid= @VendorID")
            sqlComm.Parameters.Clear()
            sqlComm.Parameters.AddWithValue("@VendorID", VendorID)
            ObjDB.SQLQuery = sSQLOnAccount.ToString
            sqlComm.CommandText = sSQLOnAccount.ToString
            ObjDB.GetDataSet(ds, sqlComm)
            If ds.Tables(0).Rows.Count > 0 Then
                For index As Integer = 0 To ds.Tables(0).Rows.Count - 1
                    cOnAccount = Space(10 - Len(ds.Tables(0).Rows(index).Item(0).ToString)) + _
                    FormatCurrency(ds.Tables(0).Rows(index).Item(0).ToString, 2, , TriState.True, TriState.True)
                Next
            Else

                cOnAccount = "No Spaces Booked"
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            ObjDB = Nothing

            connection.Close()
        End Try

        selectlists = selectlists & cBoothStatusLists & "ಈ " & cOtherItemsLists & "ಈ " & cOnAccount
        Return selectlists

    End Function

    Public Shared Function OtherItems(ByVal MarketDay As String, ByVal VendorID As String) As String
        Dim ds As DataSet
        Dim ObjDB As New clsDBFunctions
        ds = New DataSet
        Dim sqlComm As New SqlCommand
        Dim sSQLOtherItems As New StringBuilder
        Dim cOtherItemsLists As String = String.Empty
        Dim cBoothDataDesc As String = String.Empty
        Dim cTotalCharge As String = String.Empty

        Try

            'Retrieve information about the Other Items in the Monthly Rentals ,Daily Rentals for a Vendor.
            sSQLOtherItems.Clear()

            '(Eg, Total mo change of other rental in given month = Total of cmo_num_Quantity * cmo_cur_UnitPrice)
            '(Eg, Total dr change of other rental in given month = Total of dor_cur_UnitPrice * dor_num_Quantity)
            sSQLOtherItems.Append(" Select  orc_txt_Description,(cmo_num_Quantity*cmo_cur_UnitPrice) As TotalCharge  from combinedmonthlyotherrentals,otherrentalcharges ")
            sSQLOtherItems.Append("where cmo_num_OtherRentalChargeId = orc_seq_otherRentalChargeId And cmo_txt_RentalYearMonth = CONCAT(Year(Convert(DateTime, @MarketDay, 101)), ")
            sSQLOtherItems.Append("Right('0' + CONVERT(VARCHAR(2), MONTH(CONVERT(datetime, @MarketDay, 101))), 2)) and cmo_num_VendorId=@VendorID ")
            sSQLOtherItems.Append("Union all ")
            sSQLOtherItems.Append("Select orc_txt_Description,(dor_cur_UnitPrice*dor_num_Quantity) As TotalCharge from DailyOtherRentals,otherrentalcharges ")
            sSQLOtherItems.Append("where dor_num_OtherRentalChargeId = orc_seq_otherRentalChargeId And dor_num_VendorId = @VendorID And dor_dtm_RentalDay =@MarketDay")
            sqlComm.Parameters.Clear()
            sqlComm.Parameters.AddWithValue("@VendorID", VendorID)
            sqlComm.Parameters.AddWithValue("@MarketDay", MarketDay)
            ObjDB.SQLQuery = sSQLOtherItems.ToString
            sqlComm.CommandText = sSQLOtherItems.ToString
            ObjDB.GetDataSet(ds, sqlComm)

            If ds.Tables(0).Rows.Count > 0 Then
                For index As Integer = 0 To ds.Tables(0).Rows.Count - 1
                    'pad the columns with spaces so the list lines up
                    cBoothDataDesc = ds.Tables(0).Rows(index).Item(0).ToString.PadRight(35)

                    cTotalCharge = Space(10 - Len(ds.Tables(0).Rows(index).Item(1).ToString)) + _
                        FormatCurrency(ds.Tables(0).Rows(index).Item(1).ToString, 2, , TriState.True, TriState.True)   '--Rental charges -- Energy Management Unit:  $12.00; 

                    cOtherItemsLists = cOtherItemsLists + cBoothDataDesc & ": " & cTotalCharge & ";"

                Next

                cOtherItemsLists = Left(cOtherItemsLists, Len(cOtherItemsLists) - 1)
            Else
                cOtherItemsLists = "No Spaces Booked"
            End If

            Return cOtherItemsLists

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            ObjDB = Nothing

            connection.Close()
        End Try

        Return cOtherItemsLists
    End Function


    Public Shared Function DeleteBookedBooths(ByVal UserId As String, PCName As String, ByVal BoothNumber As String, ByVal BoothDate As String) As String

        Dim ConfigSettings As System.Collections.Specialized.NameValueCollection
        Dim strHoldValues() As String
        Dim strReturnValue As String = String.Empty
        Dim ObjDB As New clsDBFunctions
        Dim sbSQL As New StringBuilder
        Dim cmdText As New SqlCommand
        ConfigSettings = System.Configuration.ConfigurationManager.AppSettings
        Dim strErrorLog As String = String.Empty
        Dim dtmCurrentDate As Date = Date.Today
        Dim dtmCurrentTime As Date = TimeOfDay
        Dim strBoothData As String = String.Empty
        Dim strAccountReceiptId As String = String.Empty
        Dim strVendorId As String = String.Empty
        Dim strRentalType As String = String.Empty
        Dim strBoothType As String = String.Empty
        Dim strCategory As String = String.Empty
        Dim dblRentalCharges As Double = 0.0
        Dim dblOtherCharges As Double = 0.0
        Dim dblPaid As Double = 0.0
        Dim dblSalesTax As Double = 0.0
        Dim dblSecondLevelTax As Double = 0.0
        Dim strVendorName As String = String.Empty
        Dim strVendorBalance As String = String.Empty
        Dim strRentalTypeName As String = String.Empty
        Dim strUserName As String = String.Empty
        Dim strNotes As String = String.Empty

        Try

            'Retrieve Booth Information from Booth_Info Table
            strBoothData = ClsTransactions.GetBoothData(BoothNumber, BoothDate)

            If strBoothData.Equals("0") Then
                strReturnValue = "Booth Data Error"
                Return strReturnValue
            End If

            strHoldValues = strBoothData.Split(":"c)
            strAccountReceiptId = strHoldValues(0).Trim
            strVendorId = strHoldValues(1).Trim
            strRentalType = strHoldValues(2).Trim
            strBoothType = strHoldValues(3).Trim
            strCategory = strHoldValues(4).Trim

        Catch ex As Exception
            strReturnValue = "Booth Data Error"
            Return strReturnValue
        End Try

        'Retrieve Vendor Information from Vendors table
        Try
            strVendorName = clsGeneral.ValidateVendorID(strVendorId)

            strVendorBalance = ClsVendors.GetVendorBalanceDue(CInt(strVendorId))

            strRentalTypeName = ClsTransactions.GetRentalTypeDescription(CShort(strRentalType))

            strUserName = clsGeneral.GetUserName(CShort(UserId))

        Catch ex As Exception

            strReturnValue = "Invalid Vendor Name/Prior Balance"
            Return strReturnValue
        End Try

        'Insert a row for todays date

        Try
            sbSQL.Clear()
            sbSQL.Append(" INSERT INTO AccountReceipts (arc_num_VendorId, arc_txt_VendorName, arc_dtm_BillDate, ")
            sbSQL.Append(" arc_cur_RentalChg, arc_cur_OtherChg, arc_cur_Paid, arc_bln_IsOpen, ")
            sbSQL.Append(" arc_cur_SalesTaxAmount, arc_num_UserId, arc_mem_Notes, arc_cur_PriorBalance, ")
            sbSQL.Append(" arc_cur_SecondTaxAmount, arc_num_RentalType, arc_dtm_SystemDate, arc_txt_PCName, ")
            sbSQL.Append(" arc_dtm_SystemTime, arc_bln_Absentee, arc_bln_refund) ")
            sbSQL.Append(" VALUES ('" & strVendorId & "', @VendorName, '" & dtmCurrentDate & "', '" & dblRentalCharges & "', '" & dblOtherCharges & "', '" & dblPaid & "', 0,")
            sbSQL.Append(" '" & dblSalesTax & "','" & CInt(UserId) & "','" & strNotes & "', '" & CDbl(strVendorBalance) * -1 & "', '" & dblSecondLevelTax & "', '" & strRentalType & "', ")
            sbSQL.Append(" '" & dtmCurrentDate & "', @PCName, '" & dtmCurrentTime & "', '0', '1' ) ")

            cmdText.Parameters.Clear()
            cmdText.Parameters.AddWithValue("@VendorName", strVendorName)
            cmdText.Parameters.AddWithValue("@PCName", PCName)
            ObjDB.SQLQuery = sbSQL.ToString
            cmdText.CommandText = sbSQL.ToString
            ObjDB.ExecuteQuery(cmdText)

        Catch ex As Exception

            strReturnValue = "INSERT: ACCOUNT RECEIPTS"
            strErrorLog = "MobilRental Log\MRA_" & PCName & "_" & Format(Now, "MMM").ToUpper
            clsGeneral.LogEntry("MARK ABSENTEE: UserId: " & UserId & ". Insertion into AccountReceipts unsuccessful. [" &
                              strVendorId & ", " & UserId & ", " & PCName & ", " & dtmCurrentDate & ", " & dtmCurrentDate & ", " & dtmCurrentTime & "]", _
                              ConfigSettings.Item("LogFile") & strErrorLog)
            Return strReturnValue
        End Try

        'get the account receipt id 
        strReturnValue = clsGeneral.GetAccountReceiptID(CStr(dtmCurrentDate), CStr(dtmCurrentTime), UserId)
        If String.Equals("0", strReturnValue) Then
            strReturnValue = "RETRIEVE: ACCOUNT RECEIPTS"
            Return strReturnValue
        End If
        'Update BoothRentalDates deletion log
        Try
            sbSQL.Clear()
            sbSQL.Append(" UPDATE BoothRentalDates ")
            sbSQL.Append(" SET brd_num_DeletionLog = (SELECT MAX(brd_num_DeletionLog)+1 FROM BoothRentaldates ")
            sbSQL.Append(" WHERE brd_txt_BoothNumber = @BoothNumber AND brd_dtm_RentalDate = @BoothDate) ")
            sbSQL.Append(" WHERE brd_num_AccountReceiptId = '" & strAccountReceiptId & "' ")
            sbSQL.Append(" AND brd_txt_BoothNumber = @BoothNumber ")
            sbSQL.Append(" AND brd_dtm_RentalDate = @BoothDate ")

            cmdText.Parameters.Clear()
            cmdText.Parameters.AddWithValue("@BoothNumber", BoothNumber)
            cmdText.Parameters.AddWithValue("@BoothDate", BoothDate)
            ObjDB.SQLQuery = sbSQL.ToString
            cmdText.CommandText = sbSQL.ToString
            ObjDB.ExecuteQuery(cmdText)

        Catch ex As Exception

            strReturnValue = "UPDATE: BOOTH RENTAL DATES"
            Return strReturnValue
        End Try
        'Onhold Spaces table has no absentee field. Only alter rented flag.
        Try
            sbSQL.Clear()
            sbSQL.Append(" UPDATE OnHoldSpaces ")
            sbSQL.Append(" SET ohs_bln_Rented = 0 ")
            sbSQL.Append(" WHERE ohs_num_AccountReceiptId = '" & strAccountReceiptId & "'")

            ObjDB.SQLQuery = sbSQL.ToString
            cmdText.CommandText = sbSQL.ToString
            ObjDB.ExecuteQuery(cmdText)

        Catch ex As Exception
            strReturnValue = "UPDATE: ON HOLD SPACES"
            Return strReturnValue
        End Try

        Try

            Select Case strRentalType
                Case "6"
                    'Daily Rentals..update prior rows to set a deletion log value
                    Try
                        sbSQL.Clear()

                        sbSQL.Append(" UPDATE DailyRentals ")
                        sbSQL.Append(" SET drn_num_DeletionLog = (SELECT MAX(drn_num_DeletionLog)+1 FROM DailyRentals ")
                        sbSQL.Append(" WHERE drn_txt_BoothNumber = @BoothNumber AND drn_dtm_RentalDay = @BoothDate) ")
                        sbSQL.Append(" WHERE drn_txt_BoothNumber = @BoothNumber ")
                        sbSQL.Append(" AND drn_num_AccountReceiptId = '" & strAccountReceiptId & "' ")
                        sbSQL.Append(" AND drn_dtm_RentalDay = CONVERT(varchar(10),@BoothDate,101) ")
                        cmdText.Parameters.Clear()
                        cmdText.Parameters.AddWithValue("@BoothNumber", BoothNumber)
                        cmdText.Parameters.AddWithValue("@BoothDate", BoothDate)
                        cmdText.Parameters.AddWithValue("@BoothType", strBoothType)
                        ObjDB.SQLQuery = sbSQL.ToString
                        cmdText.CommandText = sbSQL.ToString
                        ObjDB.ExecuteQuery(cmdText)

                        'now insert a new row for the rental day
                        sbSQL.Clear()
                        sbSQL.Append(" INSERT INTO DailyRentals ")
                        sbSQL.Append(" (drn_txt_BoothType, drn_txt_BoothNumber, drn_num_VendorId, drn_dtm_RentalDay, ")
                        sbSQL.Append(" drn_num_ProductId, drn_num_AccountReceiptId, drn_num_DeletionLog, ")
                        sbSQL.Append(" drn_cur_RentalCharges, drn_cur_SalesTax, drn_cur_SecLevelTax, drn_num_Category) ")
                        sbSQL.Append(" VALUES ")
                        sbSQL.Append(" (@BoothType,@BoothNumber,'" & strVendorId & "',@BoothDate, ")
                        sbSQL.Append(" '" & ClsTransactions.GetProductIdByVendorId(CInt(strVendorId)) & "','" & strReturnValue & "', ")
                        sbSQL.Append(" (SELECT MAX(drn_num_DeletionLog)+1 FROM DailyRentals ")
                        sbSQL.Append(" WHERE drn_txt_BoothNumber = @BoothNumber AND drn_dtm_RentalDay = @BoothDate), ")
                        sbSQL.Append(" '" & dblRentalCharges & "','" & dblSalesTax & "','" & dblSecondLevelTax & "','" & strCategory & "') ")
                        ObjDB.SQLQuery = sbSQL.ToString
                        cmdText.CommandText = sbSQL.ToString
                        ObjDB.ExecuteQuery(cmdText)

                    Catch ex As Exception
                        strReturnValue = "UPDATE: DAILY RENTALS"
                        Exit Try
                    End Try

                Case "1"
                    'Daily Rentals
                    Try
                        sbSQL.Clear()
                        sbSQL.Append(" UPDATE DailyRentals ")
                        sbSQL.Append(" SET drn_num_DeletionLog = (SELECT MAX(drn_num_DeletionLog)+1 FROM DailyRentals ")
                        sbSQL.Append(" WHERE drn_txt_BoothNumber = @BoothNumber AND drn_dtm_RentalDay = @BoothDate) ")
                        sbSQL.Append(" WHERE drn_txt_BoothNumber = @BoothNumber ")
                        sbSQL.Append(" AND drn_num_AccountReceiptId = '" & strAccountReceiptId & "' ")
                        sbSQL.Append(" AND drn_dtm_RentalDay = CONVERT(varchar(10),@BoothDate,101) ")
                        cmdText.Parameters.Clear()
                        cmdText.Parameters.AddWithValue("@BoothNumber", BoothNumber)
                        cmdText.Parameters.AddWithValue("@BoothDate", BoothDate)
                        cmdText.Parameters.AddWithValue("@BoothType", strBoothType)
                        ObjDB.SQLQuery = sbSQL.ToString
                        cmdText.CommandText = sbSQL.ToString
                        ObjDB.ExecuteQuery(cmdText)

                        'now insert a new row for the rental day
                        sbSQL.Clear()
                        sbSQL.Append(" INSERT INTO DailyRentals ")
                        sbSQL.Append(" (drn_txt_BoothType, drn_txt_BoothNumber, drn_num_VendorId, drn_dtm_RentalDay, ")
                        sbSQL.Append(" drn_num_ProductId, drn_num_AccountReceiptId, drn_num_DeletionLog, ")
                        sbSQL.Append(" drn_cur_RentalCharges, drn_cur_SalesTax, drn_cur_SecLevelTax, drn_num_Category) ")
                        sbSQL.Append(" VALUES ")
                        sbSQL.Append(" (@BoothType,@BoothNumber,'" & strVendorId & "',@BoothDate, ")
                        sbSQL.Append(" '" & ClsTransactions.GetProductIdByVendorId(CInt(strVendorId)) & "','" & strReturnValue & "', ")
                        sbSQL.Append(" (SELECT MAX(drn_num_DeletionLog)+1 FROM DailyRentals ")
                        sbSQL.Append(" WHERE drn_txt_BoothNumber = @BoothNumber AND drn_dtm_RentalDay = @BoothDate), ")
                        sbSQL.Append(" '" & dblRentalCharges & "','" & dblSalesTax & "','" & dblSecondLevelTax & "','" & strCategory & "') ")
                        ObjDB.SQLQuery = sbSQL.ToString
                        cmdText.CommandText = sbSQL.ToString
                        ObjDB.ExecuteQuery(cmdText)

                    Catch ex As Exception
                        strReturnValue = "UPDATE: DAILY RENTALS"
                        Exit Try
                    End Try
            End Select

        Catch ex As Exception
            strReturnValue = "UPDATE: DAILY RENTALS"
        End Try
        Return strReturnValue
    End Function

End Class

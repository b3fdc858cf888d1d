-- The booth-rental office's database: the tables and columns that src/ reads and writes,
-- and the stored procedure MRA_BoothStatus. T-SQL, batches separated by GO lines.

CREATE TABLE Vendors (
    ven_seq_VendorId int IDENTITY(1,1) PRIMARY KEY,
    ven_txt_VendorName varchar(100),
    ven_num_ProductId int,
    ven_cur_OnAccount money
)
GO
CREATE TABLE Users (
    usr_seq_UserId int IDENTITY(1,1) PRIMARY KEY,
    usr_txt_UserName varchar(50)
)
GO
CREATE TABLE RentalTypes (
    rty_seq_RentalTypeId int IDENTITY(1,1) PRIMARY KEY,
    rty_txt_Description varchar(50)
)
GO
INSERT INTO RentalTypes (rty_txt_Description) VALUES ('Daily'), ('Monthly'), ('Weekly'),
    ('Combined Monthly'), ('Combined Weekly'), ('Daily Retail')
GO
CREATE TABLE sysparms (
    spm_bln_MakeAuditTrailReport bit NOT NULL DEFAULT 0
)
GO
INSERT INTO sysparms (spm_bln_MakeAuditTrailReport) VALUES (0)
GO
CREATE TABLE AccountReceipts (
    arc_seq_AccountReceiptId int IDENTITY(1,1) PRIMARY KEY,
    arc_num_VendorId int,
    arc_txt_VendorName varchar(100),
    arc_dtm_BillDate datetime,
    arc_cur_RentalChg money,
    arc_cur_OtherChg money,
    arc_cur_Paid money,
    arc_bln_IsOpen bit NOT NULL DEFAULT 0,
    arc_cur_SalesTaxAmount money,
    arc_num_UserId int,
    arc_mem_Notes varchar(max),
    arc_cur_PriorBalance money,
    arc_cur_SecondTaxAmount money,
    arc_num_RentalType int,
    arc_dtm_SystemDate datetime,
    arc_txt_PCName varchar(50),
    arc_dtm_SystemTime time,
    arc_bln_Absentee bit NOT NULL DEFAULT 0,
    arc_bln_refund bit NOT NULL DEFAULT 0
)
GO
CREATE TABLE Layouts (
    lay_txt_BoothNumber varchar(20),
    lay_txt_LayoutPart varchar(20),
    lay_txt_BoothData varchar(255),
    lay_dtm_AbsentDay datetime
)
GO
CREATE TABLE BoothRentalDates (
    brd_txt_BoothNumber varchar(20),
    brd_dtm_RentalDate datetime,
    brd_num_VendorId int,
    brd_num_AccountReceiptId int,
    brd_num_DeletionLog int DEFAULT 0,
    brd_bln_Absentee bit NOT NULL DEFAULT 0,
    brd_num_RentalType int,
    brd_txt_BoothType varchar(20),
    brd_num_Category int,
    brd_cur_RentalCharges money,
    brd_cur_SalesTax money
)
GO
CREATE TABLE BoothMadeAvailable (
    Bma_num_AccountReceiptId int,
    Bma_txt_BoothType varchar(20),
    Bma_txt_BoothNumber varchar(20),
    Bma_txt_RentalType varchar(50),
    Bma_dtm_Date datetime,
    Bma_num_UserId int,
    Bma_txt_UserName varchar(50),
    Bma_txt_MadeAvailableType varchar(50)
)
GO
CREATE TABLE OnHoldSpaces (
    ohs_num_VendorID int,
    ohs_num_AccountreceiptID int,
    ohs_txt_BoothNumber varchar(20),
    ohs_dtm_OnHoldDay datetime,
    ohs_num_RentalType int,
    ohs_txt_BoothType varchar(20),
    ohs_cur_RentalCharges money,
    ohs_cur_SalesTax money,
    ohs_cur_SecLevelTax money,
    ohs_num_Category int,
    ohs_num_OriginalReceiptID int,
    ohs_bln_Rented bit NOT NULL DEFAULT 0
)
GO
CREATE TABLE DailyRentals (
    drn_txt_BoothType varchar(20),
    drn_txt_BoothNumber varchar(20),
    drn_num_VendorId int,
    drn_dtm_RentalDay datetime,
    drn_num_ProductId int,
    drn_num_AccountReceiptId int,
    drn_num_DeletionLog int DEFAULT 0,
    drn_cur_RentalCharges money,
    drn_cur_SalesTax money,
    drn_cur_SecLevelTax money,
    drn_num_Category int
)
GO
CREATE TABLE MonthlyRentals (
    mrn_txt_BoothNumber varchar(20),
    mrn_num_AccountReceiptId int,
    mrn_dtm_AbsentDay datetime,
    mrn_bln_Monday bit NOT NULL DEFAULT 0,
    mrn_bln_Tuesday bit NOT NULL DEFAULT 0,
    mrn_bln_Wednesday bit NOT NULL DEFAULT 0,
    mrn_bln_Thursday bit NOT NULL DEFAULT 0,
    mrn_bln_Friday bit NOT NULL DEFAULT 0,
    mrn_bln_Saturday bit NOT NULL DEFAULT 0,
    mrn_bln_Sunday bit NOT NULL DEFAULT 0
)
GO
CREATE TABLE WeeklyRentals (
    wrn_txt_BoothNumber varchar(20),
    wrn_num_AccountReceiptId int,
    wrn_dtm_AbsentDay datetime,
    wrn_dtm_RentalWeekday datetime
)
GO
CREATE TABLE CombinedMonthlyRentals (
    cmr_txt_BoothNumber varchar(20),
    cmr_num_AccountReceiptId int,
    cmr_num_VendorId int,
    cmr_dtm_AbsentDay datetime
)
GO
CREATE TABLE CombinedWeeklyRentals (
    cwr_txt_BoothNumber varchar(20),
    cwr_num_AccountReceiptId int,
    cwr_num_VendorId int,
    cwr_dtm_AbsentDay datetime
)
GO
CREATE TABLE OtherRentalCharges (
    orc_seq_otherRentalChargeId int IDENTITY(1,1) PRIMARY KEY,
    orc_txt_Description varchar(100)
)
GO
CREATE TABLE CombinedMonthlyOtherRentals (
    cmo_num_OtherRentalChargeId int,
    cmo_txt_RentalYearMonth varchar(6),
    cmo_num_VendorId int,
    cmo_bln_Deleted bit NOT NULL DEFAULT 0,
    cmo_num_Quantity int,
    cmo_cur_UnitPrice money
)
GO
CREATE TABLE DailyOtherRentals (
    dor_num_OtherRentalChargeId int,
    dor_num_VendorId int,
    dor_dtm_RentalDay datetime,
    dor_bln_Deleted bit NOT NULL DEFAULT 0,
    dor_num_Quantity int,
    dor_cur_UnitPrice money
)
GO
-- Every booth of a layout part (an empty @LayoutPart: every part) on a date, by booth number:
-- booth number, 'B' when booked (NULL when free), rental type, booth data, rental charges, vendor's balance
CREATE PROCEDURE MRA_BoothStatus @SearchByDate varchar(10), @LayoutPart varchar(20)
AS
SELECT lay_txt_BoothNumber,
       CASE WHEN brd_txt_BoothNumber IS NULL THEN NULL ELSE 'B' END AS BoothType,
       rty_txt_Description, lay_txt_BoothData, brd_cur_RentalCharges, ven_cur_OnAccount
FROM Layouts
LEFT JOIN BoothRentalDates ON brd_txt_BoothNumber = lay_txt_BoothNumber AND brd_dtm_RentalDate = @SearchByDate
     AND brd_num_DeletionLog = 0 AND brd_bln_Absentee = 0
LEFT JOIN RentalTypes ON rty_seq_RentalTypeId = brd_num_RentalType
LEFT JOIN Vendors ON ven_seq_VendorId = brd_num_VendorId
WHERE @LayoutPart = '' OR lay_txt_LayoutPart = @LayoutPart
ORDER BY lay_txt_BoothNumber
GO

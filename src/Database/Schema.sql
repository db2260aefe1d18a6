-- The tables, views and stored procedures the program uses. The same script is run in the branch
-- database and in the head office database. Stock on hand is the sum of Stock_Transactions.Quantity.

CREATE TABLE Branch_Information (Br_Code varchar(10), LastLoadedTime datetime)
GO
CREATE TABLE efp (ShowButtons bit)
GO
CREATE TABLE ErrorLogTable (ErrorID int IDENTITY(1,1) PRIMARY KEY, ErrorAt varchar(8000), ErrorDescription varchar(8000), ErrorDateTime datetime)
GO
CREATE TABLE BranchUploadStatus (TableLinkedID numeric(18,0), TableName varchar(100), UploadedAt datetime, Status int)
GO
CREATE TABLE Product_Categories_Level1 (Category_Id1 int, Category_Name1 varchar(100), Description1 varchar(250), CreatedBy varchar(10), CreatedDateTime datetime, ModifiedBy varchar(10), ModifiedDateTime datetime, Is_Deleted char(1), IsProduct bit, Br_Code varchar(10), MaxDiscount decimal(18,2))
GO
CREATE TABLE Product_Categories_Level2 (Category_Id2 int, Category_Id1 int, Category_Name2 varchar(100), Description2 varchar(250), CreatedBy varchar(10), CreatedDateTime datetime, ModifiedBy varchar(10), ModifiedDateTime datetime, Is_Deleted char(1), Br_Code varchar(10))
GO
CREATE TABLE SubCategories (Category_Id2 int, Category_Id1 int, Category_Name2 varchar(100), Description2 varchar(250), CreatedBy varchar(10), CreatedDateTime datetime, ModifiedBy varchar(10), ModifiedDateTime datetime, Is_Deleted char(1), Br_Code varchar(10))
GO
CREATE TABLE Unit_Of_Measure (Unit_Id int, Unit_Name varchar(100), Description varchar(250), CreatedBy varchar(10), CreatedDateTime datetime, ModifiedBy varchar(10), ModifiedDateTime datetime, Is_Deleted char(1), Br_Code varchar(10))
GO
CREATE TABLE User_Logins (Usr_Code varchar(10), Usr_Fname varchar(50))
GO
CREATE TABLE User_ClockIn_ClockOut (ClockedID int, UserCode varchar(10), ClockedIn int, ClockedInDateTime datetime, ClockedOut int, ClockedOutDateTime datetime, Pay money, SalaryType varchar(20))
GO
CREATE TABLE Purchase_Orders (PUR_ORDER_CODE varchar(200), ORDER_DATE datetime, DELIVERY_DATE datetime, NOTES varchar(200), SUPPLIER_CODE varchar(200), IS_DELETED char(1), DELETED_BY varchar(10), STATUS varchar(50), FINISH_FLAG char(1), BRANCHCODE varchar(50), CREATEDBY varchar(50), CREATEDDATETIME datetime, MODIFIEDBY varchar(50), MODIFIEDDATETIME datetime, CurrencyType varchar(50), ExchangeRate float, OrderUploadedAt datetime, BranchPurchase_FromHO bit, TotalEx_VAT money, Total_VAT money, TotalInc_VAT money, Supp_InvoiceRef varchar(50), Br_Code varchar(10))
GO
CREATE TABLE Purchase_Order_Details (PUR_ORDER_CODE varchar(200), CentralProductCode varchar(50), SUPP_PROD_CODE varchar(50), Notes varchar(250), COST_PER_UOP money, QTY_IN_UOP float, TOTAL_COST money, QTY_RECEIVED float, UOP_ID float, QTY_IN_UOS float, Vat_Percentage float, OrderedDate_Cost_Per_UOP money, Total_Cost_IncVAT money, ModifiedDate datetime, StockUpdatedAt datetime)
GO

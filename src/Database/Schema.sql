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
CREATE TABLE VAT_MASTER (Vat_ID int, Vat_Percentage decimal(18,2), Standard bit, Is_Deleted char(1))
GO
CREATE TABLE SeasonCodes (SeasonID int, SeasonCode varchar(20), StartWeek int, EndWeek int, YearNumber int)
GO
CREATE TABLE DeletedTableIDS (TableName varchar(50), IDValue int)
GO
CREATE TABLE Products_Colors_List (ColorID int, ColorName varchar(50), CreatedBy varchar(10), CreatedDateTime datetime, ModifiedDateTime datetime, Br_Code varchar(10))
GO
CREATE TABLE Sizes_Master (SizesMasterID int, SizeName varchar(50), CreatedBy varchar(10), CreatedDateTime datetime, ModifiedDateTime datetime, Br_Code varchar(10))
GO
CREATE TABLE Sizes_Dtl (SizeDtlId int, Size_MasterID int, SizeDtlName varchar(50), Br_Code varchar(10))
GO
CREATE TABLE Product_Master (Central_Product_Code varchar(50), Product_Name varchar(250), Product_Description varchar(500), Category_ID1 int, Category_ID2 int, Cost_Price money, Stock_Max_Level float, ReOrder_Level float, Catalogue_PageNumber varchar(50), Catalogue_Description varchar(250), UnitOfSale int, NonStockableItem char(1), NotToReOrdered char(1), PopUpNotes varchar(500), Is_Deleted char(1), CreatedBy varchar(10), CreatedDateTime datetime, ModifiedBy varchar(10), ModifiedDateTime datetime, Vat_Percentage decimal(18,2), Weight float, Dimension varchar(50), MainProductCode varchar(50), Fitting varchar(50), ProductSize varchar(50), ProductColor varchar(50), MainProductDescription varchar(250), SubCategoryID int, SizeID int, ColorID int, SupplierStyle varchar(50), SeasonID int, SizeScaleID int, Prod_Image image, Br_Code varchar(10))
GO
CREATE TABLE Product_Qty_PriceList (Product_Qty_Id int, CentralProductCode varchar(50), Number_Of_Items int, Price money, Is_Deleted char(1), WarehousePrice money, MailOrderPrice money, WebPrice money, CreatedBy varchar(10), CreatedDateTime datetime, ModifiedBy varchar(10), ModifiedDateTime datetime, Br_Code varchar(10))
GO
CREATE TABLE Product_Qty_PriceList_Branch (Product_Qty_Id int, CentralProductCode varchar(50), Number_Of_Items int, Price money, Is_Deleted char(1), WarehousePrice money, MailOrderPrice money, WebPrice money, CreatedBy varchar(10), CreatedDateTime datetime, ModifiedBy varchar(10), ModifiedDateTime datetime, Br_Code varchar(10), Stock_Max_Level float, ReOrder_Level float)
GO
CREATE TABLE Product_Supplier_BarCodes (Product_Supplier_Id int, CentralProductCode varchar(50), Supplier_Product_Code varchar(50), Is_Deleted char(1), CreatedBy varchar(10), CreatedDateTime datetime, ModifiedBy varchar(10), ModifiedDateTime datetime, Br_Code varchar(10), Supplier_Code varchar(20), Supplier_Description varchar(250), Purchase_Price money, Recommended_RetailPrice money, Unit_Of_Purchase float, Unit_Of_Sale_Equivalent float, Suppliers_Catalogue_PageNumber varchar(50), Availabilty_Indicator varchar(50), LeadTime varchar(50), Vat_Percentage decimal(18,2))
GO
CREATE TABLE Supplier_Details (Supplier_Code varchar(20), Supplier_Name varchar(100), AddressLine1 varchar(100), AddressLine2 varchar(100), Town varchar(50), County varchar(50), PostCode varchar(20), Country varchar(50), Supplier_Description varchar(250), LeadTime varchar(50), Condition_Of_Purchase varchar(250), PopUpNotes varchar(500), Mobile varchar(20), PhoneNumber1 varchar(20), PhoneNumber2 varchar(20), Fax varchar(20), ContactPerson varchar(50), Email varchar(100), BankName varchar(50), SortCode varchar(20), AccountNumber varchar(20), CreditLimit money, CreatedBy varchar(10), CreatedDateTime datetime, ModifiedBy varchar(10), ModifiedDateTime datetime, Is_Deleted char(1), Br_Code varchar(10))
GO
CREATE TABLE Promotions_Master (Promotion_Id int, Promotion_Name varchar(100), Description varchar(250), Promotion_From datetime, Promotion_To datetime, Type_Of_Promotion varchar(50), CreatedBy varchar(10), CreatedDateTime datetime, ModifiedBy varchar(10), ModifiedDateTime datetime, CreatedBranch varchar(10), ModifiedBranch varchar(10), ProductCode varchar(50), PromotionPrice money)
GO
CREATE TABLE Promotions_Detail (Promotion_DetailID int, Promotion_MasterID int, Buying_CentralProductCode varchar(50), Buying_Qty float, Getting_Qty float, Getting_CentralProductCode varchar(50), MultipleProductCodes varchar(500), Discount_Percentage float, OverallBillAmount money, OverallDiscountPercentage float, OverallDiscountFixed money, CreatedBy varchar(10), CreatedDateTime datetime, ModifiedBy varchar(10), ModifiedDateTime datetime, WareHouseDiscount float, MailOrderDiscount float)
GO
CREATE TABLE Branches_List (BranchID int, BranchCode varchar(10), BranchName varchar(100), Active bit)
GO
CREATE TABLE Locations_Master (Location_Code varchar(20), Location_Name varchar(100), ShopFloor char(1))
GO
CREATE TABLE ProductMovement_Mst (ProductMovementCode int, CreatedBy varchar(10), CreatedDateTime datetime, ModifiedBy varchar(10), ModifiedDateTime datetime, Br_Code varchar(10))
GO
CREATE TABLE ProductMovement_Dtl (ProductMovementDetailID int IDENTITY(1,1) PRIMARY KEY, ProductMovementCode int, FromLocation varchar(20), ToLocation varchar(20), CentralProductCode varchar(50), ReasonForMovement varchar(250), MovedBy varchar(10), MovedDateTime datetime, Quantity float, Br_Code varchar(10), ExternalBranch bit, ServiceLocation bit, CostPrice money, Transferred bit)
GO
CREATE TABLE StockIn_Master (StockIn_MasterID int, StockInStatus varchar(50), StockIn_DateTime datetime, CreatedDateTime datetime, StockIn_TotalValue money, StockIn_EnteredBy varchar(10), StockIn_Received_From_Br_Code varchar(10), Br_Code varchar(10), BranchMovementCode int)
GO
CREATE TABLE StockIn_Dtl (StockIn_DtlId int IDENTITY(1,1) PRIMARY KEY, StockIn_MstId int, CentralProductCode varchar(50), Description varchar(250), Price money, ReceivedQty float, Br_Code varchar(10), BranchStockMovementDtlId int, FromBranch varchar(10))
GO
CREATE TABLE Stock_Transactions (TransactionID int IDENTITY(1,1) PRIMARY KEY, CentralProductCode varchar(50), TransactionType varchar(50), TransactionBy varchar(10), TransactionDate datetime, Quantity float, SalesRef int, PickedLocation varchar(20), DestinationLocation varchar(20), GRN_NO varchar(50), ConvertedTo varchar(50), ToCentralProductCode varchar(50), RefundRef int, PurOrderCode varchar(50), MovementID int, ConversionID int, AdjustmentID int, Br_Code varchar(10), CostPrice money, SellingPrice money, VATPercentage decimal(18,2), ConversionCostPrice money, ConversionSellingPrice money, ConversionVatPercentage decimal(18,2), ServiceLocation bit, ExternalBranch bit)
GO
CREATE TABLE Branch_Stock_Transactions (TransactionID int, CentralProductCode varchar(50), TransactionType varchar(50), TransactionBy varchar(10), TransactionDate datetime, Quantity float, SalesRef int, PickedLocation varchar(20), DestinationLocation varchar(20), GRN_NO varchar(50), ConvertedTo varchar(50), ToCentralProductCode varchar(50), RefundRef int, PurOrderCode varchar(50), MovementID int, ConversionID int, AdjustmentID int, Br_Code varchar(10), CostPrice money, SellingPrice money, VATPercentage decimal(18,2), ConversionCostPrice money, ConversionSellingPrice money, ConversionVatPercentage decimal(18,2), ServiceLocation bit, ExternalBranch bit)
GO
CREATE TABLE DeletedBarCodes (DeletedBarCode varchar(50), DeletedDateTime datetime)
GO
CREATE TABLE TextproGRN (GRNRef int IDENTITY(1,1) PRIMARY KEY, ObsatiaOrderRef varchar(20), ProductCode varchar(50), quantityDespatched float, Complete varchar(1), DownloadDateTime datetime, DownloadRef int, Transferred bit)
GO
CREATE TABLE ProductDefinitionsList (ProductDefinitionID int, ProductDefinition varchar(100), CreatedBy varchar(10), CreatedDateTime datetime, ModifiedBy varchar(10), ModifiedDateTime datetime, Is_Deleted char(1))
GO
CREATE TABLE ProductAtrributesLinking (ProductAtrributeID int, AttributeID int, AttributeDesc varchar(250), MainProductCode varchar(50), CreatedBy varchar(10), CreatedDateTime datetime, ModifiedBy varchar(10), ModifiedDateTime datetime, Is_Deleted char(1))
GO
CREATE TABLE ProductPacksLinking (ProductPackID int, MainProductCode varchar(50), PackTypeID int, Noofunits float, PackSize float, PackBarcode varchar(50), CreatedBy varchar(10), CreatedDateTime datetime, ModifiedBy varchar(10), ModifiedDateTime datetime, Is_Deleted char(1))
GO
CREATE TABLE Product_FamilyGroup_Master (FamilyGroupID int, FamilyGroupName varchar(100), Description varchar(250), CreatedDateTime datetime, ModifiedDateTime datetime, CreatedBy varchar(10), ModifiedBy varchar(10))
GO
CREATE TABLE Product_FamilyGroup_Detail (FamilyGroup_DetailId int, FamilyGroup_MasterID int, CentralProductCode varchar(50), CreatedDateTime datetime, ModifiedDateTime datetime, CreatedBy varchar(10), ModifiedBy varchar(10))
GO
CREATE TABLE BranchStocks (Br_Code varchar(10), CentralProductCode varchar(50), BranchStock float)
GO
CREATE TABLE Sales_Mst (Sales_OrderID int, Sales_OrderDate datetime, TillNo varchar(10), UserID varchar(10), Sales_Type varchar(20), Vat_Percentage decimal(18,2), Cust_Id varchar(20), TotalBillAmount money, PaidAmount money, Change money, Deposit money, Products_OverallDiscountAmount money, Products_OverallDiscountPercentage decimal(18,2), Products_ReasonForOverallDiscount varchar(250), OverallPromotionsDiscAmt money, ReceiptDisplay varchar(8000), NumberOfItems int, VatTotal money, ActuallyPaidExcludingCredit money, Br_Code varchar(10), Transferred bit)
GO
CREATE TABLE Sales_dtl (Sales_Order_DtlId int, Sales_OrderID int, CentralProductCode varchar(50), SupplierCode varchar(50), ProductDescription varchar(250), Qty float, DiscountType varchar(20), DiscountValue money, ReasonForDiscount varchar(250), PromotionalDiscountType varchar(20), PromotionalDiscountValue money, VatAmt money, UnitOfSale varchar(20), UnitPrice money, TotalLinePrice money, VatPercentage decimal(18,2), CostPrice money, OverallDiscPercentage decimal(18,2), EmployeeLinkedToSales varchar(10), Br_Code varchar(10), Transferred bit)
GO
CREATE TABLE Refund_Mst (RefundID int, Sales_OrderID int, RefundDateTime datetime, RefundedBy varchar(10), RefundTill varchar(10), RefundAmount money, RefundPaidAmt money, Change money, CustomerID varchar(20), RefundVat money, RefundPercentage decimal(18,2), RefundActuallyPaidExcludingCredit money, Br_Code varchar(10), Transferred bit)
GO
CREATE TABLE Refund_Detail (Refund_DtlID int, Refund_MstId int, RefundQty float, RefundUnitPrice money, RefundProductCode varchar(50), RefundSupplierCode varchar(50), RefundProductDescription varchar(250), RefundLinePrice money, RefundLineVat money, RefundUnit varchar(20), Refund_VatPercentage decimal(18,2), CostPrice money, Br_Code varchar(10), Transferred bit)
GO
CREATE TABLE Payment_Details (Payment_Id int, Sales_OrderID int, PaymentType varchar(20), Payment_Amount money, PaymentDetails varchar(250), Payment_Date datetime, TillNo varchar(10), Payment_UserId varchar(10), PaymentFor varchar(50), Customer_PaymentId varchar(20), PettyCashID int, RefundID int, Change money, CustRefPaymentID int, ExchageType varchar(20), ExchangeRate float, TotalExchange_PaymentAmount money, Customer_AccNo varchar(20), Br_Code varchar(10), Transferred bit)
GO
CREATE TABLE EndDay_BalancingMst (DailyBalancingId int, TillNo varchar(10), OpeningBalanceVerifiedBy varchar(10), DailyBalancingDateTime datetime, CreatedBy varchar(10), Variance money, TotalAmount money, Notes varchar(500), TotalSales money, TotalRefund money, TotalPettyCash money, TotalCustomerPayments money, OpeningBalance money, BankedAmt money, Cash money, Card money, Cheque money, TotalCredit money, TotalVoucher money, TotalTransfer money, TotalCreditNote money, Br_Code varchar(10), Transferred bit)
GO
CREATE TABLE EndDay_Balancingdtl (EndOfDay_DtlID int, EndOfDay_MstID int, DenominationValue money, Quantity int, DenominationText varchar(50), Br_Code varchar(10), Transferred bit)
GO
CREATE TABLE Reorder_Products (UploadID int, Central_Product_Code varchar(50), Physical_Qty float, ReOrder_Level float, Br_Code varchar(10), StockDateTime datetime)
GO
CREATE TABLE Branch_ClockIn_ClockOut (ClockedID int, UserName varchar(50), ClockedIn int, ClockedInDateTime datetime, ClockedOut int, ClockedOutDateTime datetime, Pay money, SalaryType varchar(20), Br_Code varchar(10))
GO
CREATE TABLE CreditNote (CreditNoteID varchar(50), CreditValue money, GeneratedDate datetime, VoidValue money, Picked bit, CreatedDateTime datetime, ModifiedDateTime datetime, Transferred bit, Br_Code varchar(10), OrderRef int, ReceivedBr_Code varchar(10))
GO
CREATE VIEW View_rpt_ReorderItems AS
SELECT Central_Product_Code, Physical_Qty, ReOrder_Level FROM (SELECT p.Central_Product_Code, isNull((SELECT sum(s.Quantity) FROM Stock_Transactions s WHERE s.CentralProductCode = p.Central_Product_Code), 0) AS Physical_Qty, p.ReOrder_Level FROM Product_Master p) AS r WHERE Physical_Qty <= ReOrder_Level
GO
CREATE VIEW View_StockValuation AS
SELECT p.Central_Product_Code, p.Product_Description, p.Cost_Price, p.Vat_Percentage, isNull((SELECT sum(s.Quantity) FROM Stock_Transactions s WHERE s.CentralProductCode = p.Central_Product_Code), 0) AS Physical_Qty, (SELECT TOP 1 Br_Code FROM Branch_Information) AS Br_Code FROM Product_Master p
GO
CREATE PROCEDURE AddOrModifyVAT @Vat_ID int, @Vat_Percentage decimal(18,2), @Standard bit, @Is_Deleted char(1)
AS
BEGIN
    IF EXISTS (SELECT 1 FROM VAT_MASTER WHERE Vat_ID = @Vat_ID)
    BEGIN
        UPDATE VAT_MASTER SET Vat_Percentage = @Vat_Percentage, Standard = @Standard, Is_Deleted = @Is_Deleted WHERE Vat_ID = @Vat_ID;
    END
    ELSE
    BEGIN
        INSERT INTO VAT_MASTER (Vat_ID, Vat_Percentage, Standard, Is_Deleted) VALUES (@Vat_ID, @Vat_Percentage, @Standard, @Is_Deleted);
    END
END
GO
CREATE PROCEDURE AddOrModify_UnitofMeasure @Unit_Id int, @Unit_Name varchar(100), @Description varchar(250), @Is_Deleted char(1), @CreatedBy varchar(10), @CreatedDateTime datetime, @ModifiedBy varchar(10), @ModifiedDateTime datetime, @Br_Code varchar(10)
AS
BEGIN
    IF EXISTS (SELECT 1 FROM Unit_Of_Measure WHERE Unit_Id = @Unit_Id)
    BEGIN
        UPDATE Unit_Of_Measure SET Unit_Name = @Unit_Name, Description = @Description, Is_Deleted = @Is_Deleted, ModifiedBy = @ModifiedBy, ModifiedDateTime = @ModifiedDateTime, Br_Code = @Br_Code WHERE Unit_Id = @Unit_Id;
    END
    ELSE
    BEGIN
        INSERT INTO Unit_Of_Measure (Unit_Id, Unit_Name, Description, Is_Deleted, CreatedBy, CreatedDateTime, ModifiedBy, ModifiedDateTime, Br_Code) VALUES (@Unit_Id, @Unit_Name, @Description, @Is_Deleted, @CreatedBy, @CreatedDateTime, @ModifiedBy, @ModifiedDateTime, @Br_Code);
    END
END
GO
CREATE PROCEDURE AddOrModifySeasonCodes @SeasonID int, @SeasonCode varchar(20), @StartWeek int, @EndWeek int, @YearNumber int
AS
BEGIN
    IF EXISTS (SELECT 1 FROM SeasonCodes WHERE SeasonID = @SeasonID)
    BEGIN
        UPDATE SeasonCodes SET SeasonCode = @SeasonCode, StartWeek = @StartWeek, EndWeek = @EndWeek, YearNumber = @YearNumber WHERE SeasonID = @SeasonID;
    END
    ELSE
    BEGIN
        INSERT INTO SeasonCodes (SeasonID, SeasonCode, StartWeek, EndWeek, YearNumber) VALUES (@SeasonID, @SeasonCode, @StartWeek, @EndWeek, @YearNumber);
    END
END
GO
CREATE PROCEDURE AddOrUpdateCategory @Category_Id1 int, @Category_Name1 varchar(100), @Description1 varchar(250), @CreatedBy varchar(10), @CreatedDateTime datetime, @ModifiedBy varchar(10), @ModifiedDateTime datetime, @Is_Deleted char(1), @IsProduct bit, @MaxDiscount decimal(18,2), @Br_Code varchar(10)
AS
BEGIN
    IF EXISTS (SELECT 1 FROM Product_Categories_Level1 WHERE Category_Id1 = @Category_Id1)
    BEGIN
        UPDATE Product_Categories_Level1 SET Category_Name1 = @Category_Name1, Description1 = @Description1, ModifiedBy = @ModifiedBy, ModifiedDateTime = @ModifiedDateTime, Is_Deleted = @Is_Deleted, IsProduct = @IsProduct, MaxDiscount = @MaxDiscount, Br_Code = @Br_Code WHERE Category_Id1 = @Category_Id1;
    END
    ELSE
    BEGIN
        INSERT INTO Product_Categories_Level1 (Category_Id1, Category_Name1, Description1, CreatedBy, CreatedDateTime, ModifiedBy, ModifiedDateTime, Is_Deleted, IsProduct, MaxDiscount, Br_Code) VALUES (@Category_Id1, @Category_Name1, @Description1, @CreatedBy, @CreatedDateTime, @ModifiedBy, @ModifiedDateTime, @Is_Deleted, @IsProduct, @MaxDiscount, @Br_Code);
    END
END
GO
CREATE PROCEDURE AddOrUpdate_SubCategory @Category_Id2 int, @Category_Name2 varchar(100), @Description2 varchar(250), @Category_Id1 int, @CreatedBy varchar(10), @CreatedDateTime datetime, @ModifiedDateTime datetime, @Is_Deleted char(1), @Br_Code varchar(10)
AS
BEGIN
    IF EXISTS (SELECT 1 FROM SubCategories WHERE Category_Id2 = @Category_Id2)
    BEGIN
        UPDATE SubCategories SET Category_Name2 = @Category_Name2, Description2 = @Description2, Category_Id1 = @Category_Id1, ModifiedBy = @CreatedBy, ModifiedDateTime = @ModifiedDateTime, Is_Deleted = @Is_Deleted, Br_Code = @Br_Code WHERE Category_Id2 = @Category_Id2;
    END
    ELSE
    BEGIN
        INSERT INTO SubCategories (Category_Id2, Category_Name2, Description2, Category_Id1, CreatedBy, CreatedDateTime, ModifiedBy, ModifiedDateTime, Is_Deleted, Br_Code) VALUES (@Category_Id2, @Category_Name2, @Description2, @Category_Id1, @CreatedBy, @CreatedDateTime, @CreatedBy, @ModifiedDateTime, @Is_Deleted, @Br_Code);
    END
END
GO
CREATE PROCEDURE AddOrUpdate_Brand @Category_Id2 int, @Category_Name2 varchar(100), @Description2 varchar(250), @Category_Id1 int, @CreatedBy varchar(10), @CreatedDateTime datetime, @ModifiedDateTime datetime, @Is_Deleted char(1), @Br_Code varchar(10)
AS
BEGIN
    IF EXISTS (SELECT 1 FROM Product_Categories_Level2 WHERE Category_Id2 = @Category_Id2)
    BEGIN
        UPDATE Product_Categories_Level2 SET Category_Name2 = @Category_Name2, Description2 = @Description2, Category_Id1 = @Category_Id1, ModifiedBy = @CreatedBy, ModifiedDateTime = @ModifiedDateTime, Is_Deleted = @Is_Deleted, Br_Code = @Br_Code WHERE Category_Id2 = @Category_Id2;
    END
    ELSE
    BEGIN
        INSERT INTO Product_Categories_Level2 (Category_Id2, Category_Name2, Description2, Category_Id1, CreatedBy, CreatedDateTime, ModifiedBy, ModifiedDateTime, Is_Deleted, Br_Code) VALUES (@Category_Id2, @Category_Name2, @Description2, @Category_Id1, @CreatedBy, @CreatedDateTime, @CreatedBy, @ModifiedDateTime, @Is_Deleted, @Br_Code);
    END
END
GO
CREATE PROCEDURE AddOrUpdate_Color @ColorID int, @ColorName varchar(50), @CreatedBy varchar(10), @CreatedDateTime datetime, @ModifiedDateTime datetime, @Br_Code varchar(10)
AS
BEGIN
    IF EXISTS (SELECT 1 FROM Products_Colors_List WHERE ColorID = @ColorID)
    BEGIN
        UPDATE Products_Colors_List SET ColorName = @ColorName, ModifiedDateTime = @ModifiedDateTime, Br_Code = @Br_Code WHERE ColorID = @ColorID;
    END
    ELSE
    BEGIN
        INSERT INTO Products_Colors_List (ColorID, ColorName, CreatedBy, CreatedDateTime, ModifiedDateTime, Br_Code) VALUES (@ColorID, @ColorName, @CreatedBy, @CreatedDateTime, @ModifiedDateTime, @Br_Code);
    END
END
GO
CREATE PROCEDURE AddOrUpdate_SizesMaster @SizesMasterID int, @SizeName varchar(50), @CreatedBy varchar(10), @CreatedDateTime datetime, @ModifiedDateTime datetime, @Br_Code varchar(10)
AS
BEGIN
    IF EXISTS (SELECT 1 FROM Sizes_Master WHERE SizesMasterID = @SizesMasterID)
    BEGIN
        UPDATE Sizes_Master SET SizeName = @SizeName, ModifiedDateTime = @ModifiedDateTime, Br_Code = @Br_Code WHERE SizesMasterID = @SizesMasterID;
    END
    ELSE
    BEGIN
        INSERT INTO Sizes_Master (SizesMasterID, SizeName, CreatedBy, CreatedDateTime, ModifiedDateTime, Br_Code) VALUES (@SizesMasterID, @SizeName, @CreatedBy, @CreatedDateTime, @ModifiedDateTime, @Br_Code);
    END
END
GO
CREATE PROCEDURE AddOrUpdate_SizesDetail @SizeDtlId int, @Size_MasterID int, @SizeDtlName varchar(50), @Br_Code varchar(10)
AS
BEGIN
    IF EXISTS (SELECT 1 FROM Sizes_Dtl WHERE SizeDtlId = @SizeDtlId)
    BEGIN
        UPDATE Sizes_Dtl SET Size_MasterID = @Size_MasterID, SizeDtlName = @SizeDtlName, Br_Code = @Br_Code WHERE SizeDtlId = @SizeDtlId;
    END
    ELSE
    BEGIN
        INSERT INTO Sizes_Dtl (SizeDtlId, Size_MasterID, SizeDtlName, Br_Code) VALUES (@SizeDtlId, @Size_MasterID, @SizeDtlName, @Br_Code);
    END
END
GO
CREATE PROCEDURE Sp_Add_ModifyProduct @Central_Product_Code varchar(50), @Product_Name varchar(250), @Product_Description varchar(500), @Category_ID1 int, @Category_ID2 int, @Cost_Price money, @Stock_Max_Level float, @ReOrder_Level float, @Catalogue_PageNumber varchar(50), @Catalogue_Description varchar(250), @UnitOfSale int, @NonStockableItem char(1), @NotToReOrdered char(1), @PopUpNotes varchar(500), @Is_Deleted char(1), @CreatedDateTime datetime, @ModifiedDateTime datetime, @Vat_Percentage decimal(18,2), @Weight float, @Dimension varchar(50), @MainProductCode varchar(50), @Fitting varchar(50), @ProductSize varchar(50), @ProductColor varchar(50), @MainProductDescription varchar(250), @SubCategoryID int, @Br_Code varchar(10), @CreatedBy varchar(10), @ModifiedBy varchar(10), @SizeID int, @ColorID int, @SupplierStyle varchar(50), @SeasonID int, @SizeScaleID int
AS
BEGIN
    IF EXISTS (SELECT 1 FROM Product_Master WHERE Central_Product_Code = @Central_Product_Code)
    BEGIN
        UPDATE Product_Master SET Product_Name = @Product_Name, Product_Description = @Product_Description, Category_ID1 = @Category_ID1, Category_ID2 = @Category_ID2, Cost_Price = @Cost_Price, Stock_Max_Level = @Stock_Max_Level, ReOrder_Level = @ReOrder_Level, Catalogue_PageNumber = @Catalogue_PageNumber, Catalogue_Description = @Catalogue_Description, UnitOfSale = @UnitOfSale, NonStockableItem = @NonStockableItem, NotToReOrdered = @NotToReOrdered, PopUpNotes = @PopUpNotes, Is_Deleted = @Is_Deleted, ModifiedBy = @ModifiedBy, ModifiedDateTime = @ModifiedDateTime, Vat_Percentage = @Vat_Percentage, Weight = @Weight, Dimension = @Dimension, MainProductCode = @MainProductCode, Fitting = @Fitting, ProductSize = @ProductSize, ProductColor = @ProductColor, MainProductDescription = @MainProductDescription, SubCategoryID = @SubCategoryID, Br_Code = @Br_Code, SizeID = @SizeID, ColorID = @ColorID, SupplierStyle = @SupplierStyle, SeasonID = @SeasonID, SizeScaleID = @SizeScaleID WHERE Central_Product_Code = @Central_Product_Code;
    END
    ELSE
    BEGIN
        INSERT INTO Product_Master (Central_Product_Code, Product_Name, Product_Description, Category_ID1, Category_ID2, Cost_Price, Stock_Max_Level, ReOrder_Level, Catalogue_PageNumber, Catalogue_Description, UnitOfSale, NonStockableItem, NotToReOrdered, PopUpNotes, Is_Deleted, CreatedBy, CreatedDateTime, ModifiedBy, ModifiedDateTime, Vat_Percentage, Weight, Dimension, MainProductCode, Fitting, ProductSize, ProductColor, MainProductDescription, SubCategoryID, Br_Code, SizeID, ColorID, SupplierStyle, SeasonID, SizeScaleID) VALUES (@Central_Product_Code, @Product_Name, @Product_Description, @Category_ID1, @Category_ID2, @Cost_Price, @Stock_Max_Level, @ReOrder_Level, @Catalogue_PageNumber, @Catalogue_Description, @UnitOfSale, @NonStockableItem, @NotToReOrdered, @PopUpNotes, @Is_Deleted, @CreatedBy, @CreatedDateTime, @ModifiedBy, @ModifiedDateTime, @Vat_Percentage, @Weight, @Dimension, @MainProductCode, @Fitting, @ProductSize, @ProductColor, @MainProductDescription, @SubCategoryID, @Br_Code, @SizeID, @ColorID, @SupplierStyle, @SeasonID, @SizeScaleID);
    END
END
GO
CREATE PROCEDURE Sp_Add_ModifyPrice @Product_Qty_Id int, @CentralProductCode varchar(50), @Number_Of_Items int, @Price money, @CreatedBy varchar(10), @CreatedDateTime datetime, @ModifiedBy varchar(10), @ModifiedDateTime datetime, @Is_Deleted char(1), @WarehousePrice money, @MailOrderPrice money, @WebPrice money, @Br_Code varchar(10)
AS
BEGIN
    IF EXISTS (SELECT 1 FROM Product_Qty_PriceList WHERE Product_Qty_Id = @Product_Qty_Id)
    BEGIN
        UPDATE Product_Qty_PriceList SET CentralProductCode = @CentralProductCode, Number_Of_Items = @Number_Of_Items, Price = @Price, ModifiedBy = @ModifiedBy, ModifiedDateTime = @ModifiedDateTime, Is_Deleted = @Is_Deleted, WarehousePrice = @WarehousePrice, MailOrderPrice = @MailOrderPrice, WebPrice = @WebPrice, Br_Code = @Br_Code WHERE Product_Qty_Id = @Product_Qty_Id;
    END
    ELSE
    BEGIN
        INSERT INTO Product_Qty_PriceList (Product_Qty_Id, CentralProductCode, Number_Of_Items, Price, CreatedBy, CreatedDateTime, ModifiedBy, ModifiedDateTime, Is_Deleted, WarehousePrice, MailOrderPrice, WebPrice, Br_Code) VALUES (@Product_Qty_Id, @CentralProductCode, @Number_Of_Items, @Price, @CreatedBy, @CreatedDateTime, @ModifiedBy, @ModifiedDateTime, @Is_Deleted, @WarehousePrice, @MailOrderPrice, @WebPrice, @Br_Code);
    END
END
GO
CREATE PROCEDURE Sp_Add_ModifyPrice_Stocks @Product_Qty_Id int, @CentralProductCode varchar(50), @Number_Of_Items int, @Price money, @CreatedBy varchar(10), @CreatedDateTime datetime, @ModifiedBy varchar(10), @ModifiedDateTime datetime, @Is_Deleted char(1), @WarehousePrice money, @MailOrderPrice money, @WebPrice money, @Br_Code varchar(10), @Stock_Max_Level float, @ReOrder_Level float
AS
BEGIN
    EXEC Sp_Add_ModifyPrice @Product_Qty_Id, @CentralProductCode, @Number_Of_Items, @Price, @CreatedBy, @CreatedDateTime, @ModifiedBy, @ModifiedDateTime, @Is_Deleted, @WarehousePrice, @MailOrderPrice, @WebPrice, @Br_Code;
    UPDATE Product_Master SET Stock_Max_Level = @Stock_Max_Level, ReOrder_Level = @ReOrder_Level WHERE Central_Product_Code = @CentralProductCode;
END
GO
CREATE PROCEDURE Sp_Add_ModifyBarcode @Product_Supplier_Id int, @CentralProductCode varchar(50), @Supplier_Product_Code varchar(50), @Is_Deleted char(1), @CreatedBy varchar(10), @CreatedDateTime datetime, @ModifiedBy varchar(10), @ModifiedDateTime datetime, @Br_Code varchar(10)
AS
BEGIN
    IF EXISTS (SELECT 1 FROM Product_Supplier_BarCodes WHERE Product_Supplier_Id = @Product_Supplier_Id)
    BEGIN
        UPDATE Product_Supplier_BarCodes SET CentralProductCode = @CentralProductCode, Supplier_Product_Code = @Supplier_Product_Code, Is_Deleted = @Is_Deleted, ModifiedBy = @ModifiedBy, ModifiedDateTime = @ModifiedDateTime, Br_Code = @Br_Code WHERE Product_Supplier_Id = @Product_Supplier_Id;
    END
    ELSE
    BEGIN
        INSERT INTO Product_Supplier_BarCodes (Product_Supplier_Id, CentralProductCode, Supplier_Product_Code, Is_Deleted, CreatedBy, CreatedDateTime, ModifiedBy, ModifiedDateTime, Br_Code) VALUES (@Product_Supplier_Id, @CentralProductCode, @Supplier_Product_Code, @Is_Deleted, @CreatedBy, @CreatedDateTime, @ModifiedBy, @ModifiedDateTime, @Br_Code);
    END
END
GO
CREATE PROCEDURE Sp_Add_ModifyBarcode_incsupp @Product_Supplier_Id int, @CentralProductCode varchar(50), @Supplier_Product_Code varchar(50), @Is_Deleted char(1), @CreatedBy varchar(10), @CreatedDateTime datetime, @ModifiedBy varchar(10), @ModifiedDateTime datetime, @Br_Code varchar(10), @Supplier_Code varchar(20), @Supplier_Description varchar(250), @Purchase_Price money, @Recommended_RetailPrice money, @Unit_Of_Purchase float, @Unit_Of_Sale_Equivalent float, @Suppliers_Catalogue_PageNumber varchar(50), @Availabilty_Indicator varchar(50), @LeadTime varchar(50), @Vat_Percentage decimal(18,2)
AS
BEGIN
    EXEC Sp_Add_ModifyBarcode @Product_Supplier_Id, @CentralProductCode, @Supplier_Product_Code, @Is_Deleted, @CreatedBy, @CreatedDateTime, @ModifiedBy, @ModifiedDateTime, @Br_Code;
    UPDATE Product_Supplier_BarCodes SET Supplier_Code = @Supplier_Code, Supplier_Description = @Supplier_Description, Purchase_Price = @Purchase_Price, Recommended_RetailPrice = @Recommended_RetailPrice, Unit_Of_Purchase = @Unit_Of_Purchase, Unit_Of_Sale_Equivalent = @Unit_Of_Sale_Equivalent, Suppliers_Catalogue_PageNumber = @Suppliers_Catalogue_PageNumber, Availabilty_Indicator = @Availabilty_Indicator, LeadTime = @LeadTime, Vat_Percentage = @Vat_Percentage WHERE Product_Supplier_Id = @Product_Supplier_Id;
END
GO
CREATE PROCEDURE AddOrUpdateSupplier @Supplier_Code varchar(20), @Supplier_Name varchar(100), @AddressLine1 varchar(100), @Town varchar(50), @County varchar(50), @PostCode varchar(20), @Supplier_Description varchar(250), @LeadTime varchar(50), @Condition_Of_Purchase varchar(250), @PopUpNotes varchar(500), @Mobile varchar(20), @PhoneNumber1 varchar(20), @PhoneNumber2 varchar(20), @Fax varchar(20), @ContactPerson varchar(50), @Email varchar(100), @CreatedBy varchar(10), @CreatedDateTime datetime, @ModifiedBy varchar(10), @ModifiedDateTime datetime, @Is_Deleted char(1), @Country varchar(50), @BankName varchar(50), @SortCode varchar(20), @AccountNumber varchar(20), @CreditLimit money, @AddressLine2 varchar(100), @Br_Code varchar(10)
AS
BEGIN
    IF EXISTS (SELECT 1 FROM Supplier_Details WHERE Supplier_Code = @Supplier_Code)
    BEGIN
        UPDATE Supplier_Details SET Supplier_Name = @Supplier_Name, AddressLine1 = @AddressLine1, AddressLine2 = @AddressLine2, Town = @Town, County = @County, PostCode = @PostCode, Country = @Country, Supplier_Description = @Supplier_Description, LeadTime = @LeadTime, Condition_Of_Purchase = @Condition_Of_Purchase, PopUpNotes = @PopUpNotes, Mobile = @Mobile, PhoneNumber1 = @PhoneNumber1, PhoneNumber2 = @PhoneNumber2, Fax = @Fax, ContactPerson = @ContactPerson, Email = @Email, BankName = @BankName, SortCode = @SortCode, AccountNumber = @AccountNumber, CreditLimit = @CreditLimit, ModifiedBy = @ModifiedBy, ModifiedDateTime = @ModifiedDateTime, Is_Deleted = @Is_Deleted, Br_Code = @Br_Code WHERE Supplier_Code = @Supplier_Code;
    END
    ELSE
    BEGIN
        INSERT INTO Supplier_Details (Supplier_Code, Supplier_Name, AddressLine1, AddressLine2, Town, County, PostCode, Country, Supplier_Description, LeadTime, Condition_Of_Purchase, PopUpNotes, Mobile, PhoneNumber1, PhoneNumber2, Fax, ContactPerson, Email, BankName, SortCode, AccountNumber, CreditLimit, CreatedBy, CreatedDateTime, ModifiedBy, ModifiedDateTime, Is_Deleted, Br_Code) VALUES (@Supplier_Code, @Supplier_Name, @AddressLine1, @AddressLine2, @Town, @County, @PostCode, @Country, @Supplier_Description, @LeadTime, @Condition_Of_Purchase, @PopUpNotes, @Mobile, @PhoneNumber1, @PhoneNumber2, @Fax, @ContactPerson, @Email, @BankName, @SortCode, @AccountNumber, @CreditLimit, @CreatedBy, @CreatedDateTime, @ModifiedBy, @ModifiedDateTime, @Is_Deleted, @Br_Code);
    END
END
GO
CREATE PROCEDURE AddPromotionHeader @Promotion_Id int, @Promotion_Name varchar(100), @Description varchar(250), @Promotion_From datetime, @Promotion_To datetime, @Type_Of_Promotion varchar(50), @CreatedBy varchar(10), @CreatedDateTime datetime, @ModifiedBy varchar(10), @ModifiedDateTime datetime, @CreatedBranch varchar(10), @ModifiedBranch varchar(10), @ProductCode varchar(50), @PromotionPrice money
AS
BEGIN
    IF EXISTS (SELECT 1 FROM Promotions_Master WHERE Promotion_Id = @Promotion_Id)
    BEGIN
        UPDATE Promotions_Master SET Promotion_Name = @Promotion_Name, Description = @Description, Promotion_From = @Promotion_From, Promotion_To = @Promotion_To, Type_Of_Promotion = @Type_Of_Promotion, ModifiedBy = @ModifiedBy, ModifiedDateTime = @ModifiedDateTime, ModifiedBranch = @ModifiedBranch, ProductCode = @ProductCode, PromotionPrice = @PromotionPrice WHERE Promotion_Id = @Promotion_Id;
    END
    ELSE
    BEGIN
        INSERT INTO Promotions_Master (Promotion_Id, Promotion_Name, Description, Promotion_From, Promotion_To, Type_Of_Promotion, CreatedBy, CreatedDateTime, ModifiedBy, ModifiedDateTime, CreatedBranch, ModifiedBranch, ProductCode, PromotionPrice) VALUES (@Promotion_Id, @Promotion_Name, @Description, @Promotion_From, @Promotion_To, @Type_Of_Promotion, @CreatedBy, @CreatedDateTime, @ModifiedBy, @ModifiedDateTime, @CreatedBranch, @ModifiedBranch, @ProductCode, @PromotionPrice);
    END
END
GO
CREATE PROCEDURE AddOrUpdate_PromotionsDetail @Promotion_DetailID int, @Promotion_MasterID int, @Buying_CentralProductCode varchar(50), @Buying_Qty float, @Getting_Qty float, @Getting_CentralProductCode varchar(50), @MultipleProductCodes varchar(500), @Discount_Percentage float, @OverallBillAmount money, @OverallDiscountPercentage float, @OverallDiscountFixed money, @CreatedBy varchar(10), @CreatedDateTime datetime, @ModifiedBy varchar(10), @ModifiedDateTime datetime, @WareHouseDiscount float, @MailOrderDiscount float
AS
BEGIN
    IF EXISTS (SELECT 1 FROM Promotions_Detail WHERE Promotion_DetailID = @Promotion_DetailID)
    BEGIN
        UPDATE Promotions_Detail SET Promotion_MasterID = @Promotion_MasterID, Buying_CentralProductCode = @Buying_CentralProductCode, Buying_Qty = @Buying_Qty, Getting_Qty = @Getting_Qty, Getting_CentralProductCode = @Getting_CentralProductCode, MultipleProductCodes = @MultipleProductCodes, Discount_Percentage = @Discount_Percentage, OverallBillAmount = @OverallBillAmount, OverallDiscountPercentage = @OverallDiscountPercentage, OverallDiscountFixed = @OverallDiscountFixed, ModifiedBy = @ModifiedBy, ModifiedDateTime = @ModifiedDateTime, WareHouseDiscount = @WareHouseDiscount, MailOrderDiscount = @MailOrderDiscount WHERE Promotion_DetailID = @Promotion_DetailID;
    END
    ELSE
    BEGIN
        INSERT INTO Promotions_Detail (Promotion_DetailID, Promotion_MasterID, Buying_CentralProductCode, Buying_Qty, Getting_Qty, Getting_CentralProductCode, MultipleProductCodes, Discount_Percentage, OverallBillAmount, OverallDiscountPercentage, OverallDiscountFixed, CreatedBy, CreatedDateTime, ModifiedBy, ModifiedDateTime, WareHouseDiscount, MailOrderDiscount) VALUES (@Promotion_DetailID, @Promotion_MasterID, @Buying_CentralProductCode, @Buying_Qty, @Getting_Qty, @Getting_CentralProductCode, @MultipleProductCodes, @Discount_Percentage, @OverallBillAmount, @OverallDiscountPercentage, @OverallDiscountFixed, @CreatedBy, @CreatedDateTime, @ModifiedBy, @ModifiedDateTime, @WareHouseDiscount, @MailOrderDiscount);
    END
END
GO
CREATE PROCEDURE AddOrUpdate_Branch @BranchID int, @BranchCode varchar(10), @BranchName varchar(100), @Active bit
AS
BEGIN
    IF EXISTS (SELECT 1 FROM Branches_List WHERE BranchID = @BranchID)
    BEGIN
        UPDATE Branches_List SET BranchCode = @BranchCode, BranchName = @BranchName, Active = @Active WHERE BranchID = @BranchID;
    END
    ELSE
    BEGIN
        INSERT INTO Branches_List (BranchID, BranchCode, BranchName, Active) VALUES (@BranchID, @BranchCode, @BranchName, @Active);
    END
END
GO
CREATE PROCEDURE UpdateStockTransfer @CentralProductCode varchar(50), @Description varchar(250), @CostPrice money, @Quantity float, @Br_Code varchar(10), @StockIn_MstId int, @BranchStockMovementDtlId int, @FromBranch varchar(10), @ToLocation varchar(20), @TransactionBy varchar(10), @Confirmed bit, @TransactionDate datetime
AS
BEGIN
    IF NOT EXISTS (SELECT 1 FROM StockIn_Dtl WHERE BranchStockMovementDtlId = @BranchStockMovementDtlId AND FromBranch = @FromBranch)
    BEGIN
        INSERT INTO StockIn_Dtl (StockIn_MstId, CentralProductCode, Description, Price, ReceivedQty, Br_Code, BranchStockMovementDtlId, FromBranch) VALUES (@StockIn_MstId, @CentralProductCode, @Description, @CostPrice, @Quantity, @Br_Code, @BranchStockMovementDtlId, @FromBranch);
        UPDATE StockIn_Master SET StockIn_TotalValue = isNull(StockIn_TotalValue, 0) + @CostPrice WHERE StockIn_MasterID = @StockIn_MstId;
        IF (@Confirmed = 1)
        BEGIN
            INSERT INTO Stock_Transactions (CentralProductCode, TransactionType, TransactionBy, TransactionDate, Quantity, PickedLocation, DestinationLocation, MovementID, Br_Code, CostPrice, ExternalBranch) VALUES (@CentralProductCode, 'Stock In', @TransactionBy, @TransactionDate, @Quantity, @FromBranch, @ToLocation, @StockIn_MstId, @Br_Code, @CostPrice, 1);
        END
    END
END
GO
CREATE PROCEDURE T_GRN @poref varchar(20), @DownloadRef int, @ProductCode varchar(50), @quantitydespatched float, @Complete varchar(1), @DownloadDateTime datetime, @Error varchar(500) OUTPUT
AS
BEGIN
    SET @Error = '';
    INSERT INTO TextproGRN (ObsatiaOrderRef, ProductCode, quantityDespatched, Complete, DownloadDateTime, DownloadRef, Transferred) VALUES (@poref, @ProductCode, @quantitydespatched, @Complete, @DownloadDateTime, @DownloadRef, 1);
    UPDATE Purchase_Order_Details SET QTY_RECEIVED = isNull(QTY_RECEIVED, 0) + @quantitydespatched WHERE PUR_ORDER_CODE = @poref AND CentralProductCode = @ProductCode;
    INSERT INTO Stock_Transactions (CentralProductCode, TransactionType, TransactionBy, TransactionDate, Quantity, GRN_NO, PurOrderCode) VALUES (@ProductCode, 'GRN', '0001', @DownloadDateTime, @quantitydespatched, @DownloadRef, @poref);
END
GO
CREATE PROCEDURE Add_SalesMst @Sales_OrderID int, @Sales_OrderDate datetime, @TillNo varchar(10), @UserID varchar(10), @Sales_Type varchar(20), @Vat_Percentage decimal(18,2), @Cust_Id varchar(20), @TotalBillAmount money, @PaidAmount money, @Change money, @Deposit money, @Products_OverallDiscountAmount money, @Products_OverallDiscountPercentage decimal(18,2), @Products_ReasonForOverallDiscount varchar(250), @OverallPromotionsDiscAmt money, @ReceiptDisplay varchar(8000), @NumberOfItems int, @VatTotal money, @Br_Code varchar(10), @ActuallyPaidExcludingCredit money
AS
BEGIN
    DELETE FROM Sales_Mst WHERE Sales_OrderID = @Sales_OrderID AND Br_Code = @Br_Code;
    INSERT INTO Sales_Mst (Sales_OrderID, Sales_OrderDate, TillNo, UserID, Sales_Type, Vat_Percentage, Cust_Id, TotalBillAmount, PaidAmount, Change, Deposit, Products_OverallDiscountAmount, Products_OverallDiscountPercentage, Products_ReasonForOverallDiscount, OverallPromotionsDiscAmt, ReceiptDisplay, NumberOfItems, VatTotal, Br_Code, ActuallyPaidExcludingCredit) VALUES (@Sales_OrderID, @Sales_OrderDate, @TillNo, @UserID, @Sales_Type, @Vat_Percentage, @Cust_Id, @TotalBillAmount, @PaidAmount, @Change, @Deposit, @Products_OverallDiscountAmount, @Products_OverallDiscountPercentage, @Products_ReasonForOverallDiscount, @OverallPromotionsDiscAmt, @ReceiptDisplay, @NumberOfItems, @VatTotal, @Br_Code, @ActuallyPaidExcludingCredit);
END
GO
CREATE PROCEDURE Add_SalesDtl @Sales_Order_DtlId int, @Sales_OrderID int, @CentralProductCode varchar(50), @SupplierCode varchar(50), @ProductDescription varchar(250), @Qty float, @DiscountType varchar(20), @DiscountValue money, @ReasonForDiscount varchar(250), @PromotionalDiscountType varchar(20), @PromotionalDiscountValue money, @VatAmt money, @UnitOfSale varchar(20), @UnitPrice money, @TotalLinePrice money, @VatPercentage decimal(18,2), @CostPrice money, @OverallDiscPercentage decimal(18,2), @EmployeeLinkedToSales varchar(10), @Br_Code varchar(10)
AS
BEGIN
    DELETE FROM Sales_dtl WHERE Sales_Order_DtlId = @Sales_Order_DtlId AND Br_Code = @Br_Code;
    INSERT INTO Sales_dtl (Sales_Order_DtlId, Sales_OrderID, CentralProductCode, SupplierCode, ProductDescription, Qty, DiscountType, DiscountValue, ReasonForDiscount, PromotionalDiscountType, PromotionalDiscountValue, VatAmt, UnitOfSale, UnitPrice, TotalLinePrice, VatPercentage, CostPrice, OverallDiscPercentage, EmployeeLinkedToSales, Br_Code) VALUES (@Sales_Order_DtlId, @Sales_OrderID, @CentralProductCode, @SupplierCode, @ProductDescription, @Qty, @DiscountType, @DiscountValue, @ReasonForDiscount, @PromotionalDiscountType, @PromotionalDiscountValue, @VatAmt, @UnitOfSale, @UnitPrice, @TotalLinePrice, @VatPercentage, @CostPrice, @OverallDiscPercentage, @EmployeeLinkedToSales, @Br_Code);
END
GO
CREATE PROCEDURE Add_RefundMst @RefundID int, @Sales_OrderID int, @RefundDateTime datetime, @RefundedBy varchar(10), @RefundTill varchar(10), @RefundAmount money, @RefundPaidAmt money, @Change money, @CustomerID varchar(20), @RefundVat money, @RefundPercentage decimal(18,2), @Br_Code varchar(10), @RefundActuallyPaidExcludingCredit money
AS
BEGIN
    DELETE FROM Refund_Mst WHERE RefundID = @RefundID AND Br_Code = @Br_Code;
    INSERT INTO Refund_Mst (RefundID, Sales_OrderID, RefundDateTime, RefundedBy, RefundTill, RefundAmount, RefundPaidAmt, Change, CustomerID, RefundVat, RefundPercentage, Br_Code, RefundActuallyPaidExcludingCredit) VALUES (@RefundID, @Sales_OrderID, @RefundDateTime, @RefundedBy, @RefundTill, @RefundAmount, @RefundPaidAmt, @Change, @CustomerID, @RefundVat, @RefundPercentage, @Br_Code, @RefundActuallyPaidExcludingCredit);
END
GO
CREATE PROCEDURE Add_RefundDtl @Refund_DtlID int, @Refund_MstId int, @RefundQty float, @RefundUnitPrice money, @RefundProductCode varchar(50), @RefundSupplierCode varchar(50), @RefundProductDescription varchar(250), @RefundLinePrice money, @RefundLineVat money, @RefundUnit varchar(20), @Refund_VatPercentage decimal(18,2), @Br_Code varchar(10), @CostPrice money
AS
BEGIN
    DELETE FROM Refund_Detail WHERE Refund_DtlID = @Refund_DtlID AND Br_Code = @Br_Code;
    INSERT INTO Refund_Detail (Refund_DtlID, Refund_MstId, RefundQty, RefundUnitPrice, RefundProductCode, RefundSupplierCode, RefundProductDescription, RefundLinePrice, RefundLineVat, RefundUnit, Refund_VatPercentage, Br_Code, CostPrice) VALUES (@Refund_DtlID, @Refund_MstId, @RefundQty, @RefundUnitPrice, @RefundProductCode, @RefundSupplierCode, @RefundProductDescription, @RefundLinePrice, @RefundLineVat, @RefundUnit, @Refund_VatPercentage, @Br_Code, @CostPrice);
END
GO
CREATE PROCEDURE Add_PaymentDetails @Payment_Id int, @Sales_OrderID int, @PaymentType varchar(20), @Payment_Amount money, @PaymentDetails varchar(250), @Payment_Date datetime, @TillNo varchar(10), @Payment_UserId varchar(10), @PaymentFor varchar(50), @Customer_PaymentId varchar(20), @PettyCashID int, @RefundID int, @Change money, @CustRefPaymentID int, @ExchageType varchar(20), @ExchangeRate float, @TotalExchange_PaymentAmount money, @Br_Code varchar(10), @Customer_AccNo varchar(20)
AS
BEGIN
    DELETE FROM Payment_Details WHERE Payment_Id = @Payment_Id AND Br_Code = @Br_Code;
    INSERT INTO Payment_Details (Payment_Id, Sales_OrderID, PaymentType, Payment_Amount, PaymentDetails, Payment_Date, TillNo, Payment_UserId, PaymentFor, Customer_PaymentId, PettyCashID, RefundID, Change, CustRefPaymentID, ExchageType, ExchangeRate, TotalExchange_PaymentAmount, Br_Code, Customer_AccNo) VALUES (@Payment_Id, @Sales_OrderID, @PaymentType, @Payment_Amount, @PaymentDetails, @Payment_Date, @TillNo, @Payment_UserId, @PaymentFor, @Customer_PaymentId, @PettyCashID, @RefundID, @Change, @CustRefPaymentID, @ExchageType, @ExchangeRate, @TotalExchange_PaymentAmount, @Br_Code, @Customer_AccNo);
END
GO
CREATE PROCEDURE Add_EndOfDayBalancingMaster @DailyBalancingId int, @TillNo varchar(10), @OpeningBalanceVerifiedBy varchar(10), @DailyBalancingDateTime datetime, @CreatedBy varchar(10), @Variance money, @TotalAmount money, @Notes varchar(500), @TotalSales money, @TotalRefund money, @TotalPettyCash money, @TotalCustomerPayments money, @OpeningBalance money, @BankedAmt money, @Cash money, @Card money, @Cheque money, @TotalCredit money, @TotalVoucher money, @TotalTransfer money, @Br_Code varchar(10), @TotalCreditNote money
AS
BEGIN
    DELETE FROM EndDay_BalancingMst WHERE DailyBalancingId = @DailyBalancingId AND Br_Code = @Br_Code;
    INSERT INTO EndDay_BalancingMst (DailyBalancingId, TillNo, OpeningBalanceVerifiedBy, DailyBalancingDateTime, CreatedBy, Variance, TotalAmount, Notes, TotalSales, TotalRefund, TotalPettyCash, TotalCustomerPayments, OpeningBalance, BankedAmt, Cash, Card, Cheque, TotalCredit, TotalVoucher, TotalTransfer, Br_Code, TotalCreditNote) VALUES (@DailyBalancingId, @TillNo, @OpeningBalanceVerifiedBy, @DailyBalancingDateTime, @CreatedBy, @Variance, @TotalAmount, @Notes, @TotalSales, @TotalRefund, @TotalPettyCash, @TotalCustomerPayments, @OpeningBalance, @BankedAmt, @Cash, @Card, @Cheque, @TotalCredit, @TotalVoucher, @TotalTransfer, @Br_Code, @TotalCreditNote);
END
GO
CREATE PROCEDURE Add_EndOfDayBalancingDetail @EndOfDay_DtlID int, @EndOfDay_MstID int, @DenominationValue money, @Quantity int, @DenominationText varchar(50), @Br_Code varchar(10)
AS
BEGIN
    DELETE FROM EndDay_Balancingdtl WHERE EndOfDay_DtlID = @EndOfDay_DtlID AND Br_Code = @Br_Code;
    INSERT INTO EndDay_Balancingdtl (EndOfDay_DtlID, EndOfDay_MstID, DenominationValue, Quantity, DenominationText, Br_Code) VALUES (@EndOfDay_DtlID, @EndOfDay_MstID, @DenominationValue, @Quantity, @DenominationText, @Br_Code);
END
GO
CREATE PROCEDURE Sp_Add_ModifyReorder @UploadID int, @Central_Product_Code varchar(50), @Physical_Qty float, @ReOrder_Level float, @Br_Code varchar(10), @StockDateTime datetime
AS
BEGIN
    DELETE FROM Reorder_Products WHERE Central_Product_Code = @Central_Product_Code AND Br_Code = @Br_Code;
    INSERT INTO Reorder_Products (UploadID, Central_Product_Code, Physical_Qty, ReOrder_Level, Br_Code, StockDateTime) VALUES (@UploadID, @Central_Product_Code, @Physical_Qty, @ReOrder_Level, @Br_Code, @StockDateTime);
END
GO
CREATE PROCEDURE AddEmployeeClockIn @ClockedID int, @UserName varchar(50), @ClockedIn int, @ClockedInDateTime datetime, @ClockedOut int, @ClockedOutDateTime datetime, @Pay money, @SalaryType varchar(20), @Br_Code varchar(10)
AS
BEGIN
    DELETE FROM Branch_ClockIn_ClockOut WHERE ClockedID = @ClockedID AND Br_Code = @Br_Code;
    INSERT INTO Branch_ClockIn_ClockOut (ClockedID, UserName, ClockedIn, ClockedInDateTime, ClockedOut, ClockedOutDateTime, Pay, SalaryType, Br_Code) VALUES (@ClockedID, @UserName, @ClockedIn, @ClockedInDateTime, @ClockedOut, @ClockedOutDateTime, @Pay, @SalaryType, @Br_Code);
END
GO
CREATE PROCEDURE T_Purchase_Orders @PUR_ORDER_CODE varchar(200), @ORDER_DATE datetime, @DELIVERY_DATE datetime, @NOTES varchar(200), @SUPPLIER_CODE varchar(200), @IS_DELETED char(1), @DELETED_BY varchar(10), @STATUS varchar(50), @FINISH_FLAG char(1), @BRANCHCODE varchar(50), @CREATEDBY varchar(50), @CREATEDDATETIME datetime, @MODIFIEDBY varchar(50), @MODIFIEDDATETIME datetime, @CurrencyType varchar(50), @ExchangeRate float, @OrderUploadedAt datetime, @BranchPurchase_FromHO bit, @TotalEx_VAT money, @Total_VAT money, @TotalInc_VAT money, @Supp_InvoiceRef varchar(50), @Br_Code varchar(10), @error varchar(500) OUTPUT
AS
BEGIN
    IF NOT EXISTS (SELECT 1 FROM Supplier_Details WHERE Supplier_Code = @SUPPLIER_CODE)
    BEGIN
        SET @error = 'Unknown supplier';
        RETURN;
    END
    SET @error = '';
    DELETE FROM Purchase_Orders WHERE PUR_ORDER_CODE = @PUR_ORDER_CODE AND Br_Code = @Br_Code;
    INSERT INTO Purchase_Orders (PUR_ORDER_CODE, ORDER_DATE, DELIVERY_DATE, NOTES, SUPPLIER_CODE, IS_DELETED, DELETED_BY, STATUS, FINISH_FLAG, BRANCHCODE, CREATEDBY, CREATEDDATETIME, MODIFIEDBY, MODIFIEDDATETIME, CurrencyType, ExchangeRate, OrderUploadedAt, BranchPurchase_FromHO, TotalEx_VAT, Total_VAT, TotalInc_VAT, Supp_InvoiceRef, Br_Code) VALUES (@PUR_ORDER_CODE, @ORDER_DATE, @DELIVERY_DATE, @NOTES, @SUPPLIER_CODE, @IS_DELETED, @DELETED_BY, @STATUS, @FINISH_FLAG, @BRANCHCODE, @CREATEDBY, @CREATEDDATETIME, @MODIFIEDBY, @MODIFIEDDATETIME, @CurrencyType, @ExchangeRate, @OrderUploadedAt, @BranchPurchase_FromHO, @TotalEx_VAT, @Total_VAT, @TotalInc_VAT, @Supp_InvoiceRef, @Br_Code);
END
GO
CREATE PROCEDURE T_PurchaseOrderDtls @PUR_ORDER_CODE varchar(200), @CentralProductCode varchar(50), @SUPP_PROD_CODE varchar(50), @Notes varchar(250), @COST_PER_UOP money, @QTY_IN_UOP float, @TOTAL_COST money, @QTY_RECEIVED float, @UOP_ID float, @QTY_IN_UOS float, @Vat_Percentage float, @OrderedDate_Cost_Per_UOP money, @Total_Cost_IncVAT money, @ModifiedDate datetime, @StockUpdatedAt datetime, @error varchar(500) OUTPUT
AS
BEGIN
    IF NOT EXISTS (SELECT 1 FROM Purchase_Orders WHERE PUR_ORDER_CODE = @PUR_ORDER_CODE)
    BEGIN
        SET @error = 'Unknown purchase order';
        RETURN;
    END
    SET @error = '';
    DELETE FROM Purchase_Order_Details WHERE PUR_ORDER_CODE = @PUR_ORDER_CODE AND CentralProductCode = @CentralProductCode;
    INSERT INTO Purchase_Order_Details (PUR_ORDER_CODE, CentralProductCode, SUPP_PROD_CODE, Notes, COST_PER_UOP, QTY_IN_UOP, TOTAL_COST, QTY_RECEIVED, UOP_ID, QTY_IN_UOS, Vat_Percentage, OrderedDate_Cost_Per_UOP, Total_Cost_IncVAT, ModifiedDate, StockUpdatedAt) VALUES (@PUR_ORDER_CODE, @CentralProductCode, @SUPP_PROD_CODE, @Notes, @COST_PER_UOP, @QTY_IN_UOP, @TOTAL_COST, @QTY_RECEIVED, @UOP_ID, @QTY_IN_UOS, @Vat_Percentage, @OrderedDate_Cost_Per_UOP, @Total_Cost_IncVAT, @ModifiedDate, @StockUpdatedAt);
END
GO
CREATE PROCEDURE InsertorUpdateCreditNote @CreditNoteID varchar(50), @CreditValue money, @GeneratedDate datetime, @VoidValue money, @Picked bit, @CreatedDateTime datetime, @ModifiedDateTime datetime, @Transferred bit, @Br_Code varchar(10), @OrderRef int, @ReceivedBr_Code varchar(10)
AS
BEGIN
    IF EXISTS (SELECT 1 FROM CreditNote WHERE CreditNoteID = @CreditNoteID AND Br_Code = @Br_Code)
    BEGIN
        UPDATE CreditNote SET CreditValue = @CreditValue, GeneratedDate = @GeneratedDate, VoidValue = @VoidValue, Picked = @Picked, ModifiedDateTime = @ModifiedDateTime, Transferred = @Transferred, OrderRef = @OrderRef, ReceivedBr_Code = @ReceivedBr_Code WHERE CreditNoteID = @CreditNoteID AND Br_Code = @Br_Code;
    END
    ELSE
    BEGIN
        INSERT INTO CreditNote (CreditNoteID, CreditValue, GeneratedDate, VoidValue, Picked, CreatedDateTime, ModifiedDateTime, Transferred, Br_Code, OrderRef, ReceivedBr_Code) VALUES (@CreditNoteID, @CreditValue, @GeneratedDate, @VoidValue, @Picked, @CreatedDateTime, @ModifiedDateTime, @Transferred, @Br_Code, @OrderRef, @ReceivedBr_Code);
    END
END
GO
CREATE PROCEDURE AddOrModify_BranchStock @Br_Code varchar(10), @BranchStock float, @CentralProductCode varchar(50)
AS
BEGIN
    IF EXISTS (SELECT 1 FROM BranchStocks WHERE Br_Code = @Br_Code AND CentralProductCode = @CentralProductCode)
    BEGIN
        UPDATE BranchStocks SET BranchStock = @BranchStock WHERE Br_Code = @Br_Code AND CentralProductCode = @CentralProductCode;
    END
    ELSE
    BEGIN
        INSERT INTO BranchStocks (Br_Code, CentralProductCode, BranchStock) VALUES (@Br_Code, @CentralProductCode, @BranchStock);
    END
END
GO

' Jobs 4-21, 38 and 39: head office master data into the branch, each from its button.
Public Class DownloadTests
    ''' <summary>
    ''' Every timestamp in these tests is an offset from this fixed base, so each newer-than case
    ''' compares exact values such as T0 plus one hour against T0 and never depends on the clock.
    ''' </summary>
    Private ReadOnly T0 As New DateTime(2026, 3, 1, 9, 0, 0)

    ''' <summary>
    ''' VAT rows carry no timestamp, so every head office row is expected to come across. Id 1 is
    ''' added and id 2 is overwritten in place, which is why the count is 2 and not 3.
    ''' </summary>
    Public Sub TestImportVAT()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into VAT_MASTER values (2, 0, 0, 'N')")
            f.HO("insert into VAT_MASTER values (1, 17.5, 1, 'N')")
            f.HO("insert into VAT_MASTER values (2, 5, 0, 'Y')")
            Fixture.Click(f.Form.cmdImportVAT)
            Check.Equal(2, f.BranchValue("select count(*) from VAT_MASTER"), "VAT rows")
            ' The head office row stores 1 in this column, and the test expects it to read back as
            ' True.
            Check.Equal(True, f.BranchValue("select Standard from VAT_MASTER where Vat_ID=1"), "standard rate")
            Check.Equal("5|Y", f.BranchRows("select Vat_Percentage, Is_Deleted from VAT_MASTER where Vat_ID=2"), "updated rate")
            ' Status is read by a label, and the labels do not always match table names. Compare
            ' "VAT_Master" here with "Season Codes" and "Products Master" further down. Each
            ' successful job is expected to leave 1 under its label.
            Check.Equal(1, f.Status("VAT_Master"), "status")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>
    ''' Branch row 2 starts with only an id and a name. The import must fill its remaining columns
    ''' from head office and stamp the branch's own code B01 over head office's 'HO'.
    ''' </summary>
    Public Sub TestImportUnitsOfMeasure()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into Unit_Of_Measure (Unit_Id, Unit_Name) values (2, 'Old')")
            ' The same @p0 fills both timestamp slots, so the created and modified times are both
            ' T0.
            f.HO("insert into Unit_Of_Measure values (1, 'Box', null, 'X', @p0, 'X', @p0, 'N', 'HO')", T0)
            f.HO("insert into Unit_Of_Measure values (2, 'Pack', 'six', 'X', @p0, 'X', @p0, 'N', 'HO')", T0)
            Fixture.Click(f.Form.cmdUnitOfMeasure)
            Check.Equal("Box", f.BranchValue("select Unit_Name from Unit_Of_Measure where Unit_Id=1"), "new unit")
            Check.Equal("Pack|six|B01", f.BranchRows("select Unit_Name, Description, Br_Code from Unit_Of_Measure where Unit_Id=2"), "updated unit")
            ' The branch keeps head office's ModifiedDateTime, T0, and does not take the time of
            ' the import. Later newer-than comparisons depend on this.
            Check.Equal(T0, f.BranchValue("select ModifiedDateTime from Unit_Of_Measure where Unit_Id=2"), "date kept")
            Check.Equal(1, f.Status("Unit_Of_Measure"), "status")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>
    ''' Season codes follow the same pattern as VAT. Branch row 2, 'OLD' from 2025, must be replaced
    ''' by 'AW26' without a second row 2 appearing.
    ''' </summary>
    Public Sub TestImportSeasonCodes()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into SeasonCodes values (2, 'OLD', 1, 2, 2025)")
            f.HO("insert into SeasonCodes values (1, 'SS26', 10, 30, 2026)")
            f.HO("insert into SeasonCodes values (2, 'AW26', 31, 50, 2026)")
            Fixture.Click(f.Form.cmdImportseasoncodes)
            Check.Equal(2, f.BranchValue("select count(*) from SeasonCodes"), "season rows")
            Check.Equal("AW26", f.BranchValue("select SeasonCode from SeasonCodes where SeasonID=2"), "updated season")
            Check.Equal(1, f.Status("Season Codes"), "status")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>Only head office rows newer than the branch's newest come; an existing id is updated.</summary>
    Public Sub TestImportCategoriesNewerThanBranchOnly()
        ' The branch's newest ModifiedDateTime is T0, from row 1. Head office row 1 at T0+1h
        ' updates it, row 2 at T0+2h is added, row 3 at T0-1h is skipped, and row 4 at exactly T0
        ' is still fetched. The cut-off therefore includes rows equal to the branch's newest time.
        Using f As New Fixture
            f.Load()
            f.Branch("insert into Product_Categories_Level1 (Category_Id1, Category_Name1, ModifiedDateTime) values (1, 'Old', @p0)", T0)
            ' Only the second parameter, T0+1h, is later than the branch's T0, so the row must be
            ' judged by that column for this update to happen.
            f.HO("insert into Product_Categories_Level1 values (1, 'Shoes', 'd', 'X', @p0, 'X', @p1, 'N', 1, 'HO', 10)", T0, T0.AddHours(1))
            f.HO("insert into Product_Categories_Level1 values (2, 'Bags', null, 'X', null, 'X', @p0, 'N', 0, 'HO', 10)", T0.AddHours(2))
            f.HO("insert into Product_Categories_Level1 values (3, 'Stale', null, 'X', null, 'X', @p0, 'N', 1, 'HO', 10)", T0.AddHours(-1))
            f.HO("insert into Product_Categories_Level1 values (4, 'Belts', null, 'X', null, 'X', @p0, 'N', 1, 'HO', 10)", T0)
            Fixture.Click(f.Form.CmdCategories)
            ' Grouping by name and discount with count(*) = 1 shows that row 1 was updated and not
            ' inserted again. The test expects MaxDiscount to read 100 after the copy.
            Check.Equal("Shoes|1|100", f.BranchRows("select Category_Name1, count(*), MaxDiscount from Product_Categories_Level1 where Category_Id1=1 group by Category_Name1, MaxDiscount"), "updated, not doubled")
            ' The ninth value, 0, is expected to arrive as IsProduct False.
            Check.Equal(False, f.BranchValue("select IsProduct from Product_Categories_Level1 where Category_Id1=2"), "new category")
            Check.Equal(0, f.BranchValue("select count(*) from Product_Categories_Level1 where Category_Id1=3"), "older row not fetched")
            Check.Equal("Belts", f.BranchValue("select Category_Name1 from Product_Categories_Level1 where Category_Id1=4"), "row at the branch's newest time fetched")
            Check.Equal(1, f.Status("Categories"), "status")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>
    ''' Both tables are seeded identically. The two clicks between them are expected to fill both
    ''' tables, and each reports under its own status label.
    ''' </summary>
    Public Sub TestImportSubCategoriesAndBrands()
        Using f As New Fixture
            f.Load()
            For Each table As String In New String() {"SubCategories", "Product_Categories_Level2"}
                ' In each table the branch's newest time is T0. Row 5 at T0+1h must update, row 6
                ' at T0+2h must be added, and row 7 at exactly T0 must still be fetched.
                f.Branch("insert into " & table & " (Category_Id2, Category_Name2, ModifiedDateTime) values (5, 'Old', @p0)", T0)
                f.HO("insert into " & table & " values (5, 1, 'Boots', null, 'X', null, 'X', @p0, 'N', 'HO')", T0.AddHours(1))
                f.HO("insert into " & table & " values (6, 1, 'Heels', null, 'X', @p0, 'X', @p0, 'N', 'HO')", T0.AddHours(2))
                f.HO("insert into " & table & " values (7, 1, 'Clogs', null, 'X', @p0, 'X', @p0, 'N', 'HO')", T0)
            Next
            Fixture.Click(f.Form.cmdSubCategories)
            Fixture.Click(f.Form.cmdImportBrands)
            For Each table As String In New String() {"SubCategories", "Product_Categories_Level2"}
                ' Name plus count(*) of 1 proves that row 5 was overwritten and not duplicated.
                Check.Equal("Boots|1", f.BranchRows("select Category_Name2, count(*) from " & table & " where Category_Id2=5 group by Category_Name2"), table & " updated")
                Check.Equal("Heels", f.BranchValue("select Category_Name2 from " & table & " where Category_Id2=6"), table & " added")
                Check.Equal("Clogs", f.BranchValue("select Category_Name2 from " & table & " where Category_Id2=7"), table & " at the branch's newest time")
            Next
            Check.Equal(1, f.Status("Sub Categories"), "sub category status")
            Check.Equal(1, f.Status("Brands"), "brand status")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>Colours and sizes head office no longer has are deleted before the copy.</summary>
    Public Sub TestImportSizesAndColors()
        ' One click handles both colours and sizes, and each sets its own status label.
        Using f As New Fixture
            f.Load()
            ' Colour 9 is absent at head office, so it must be deleted before the copy.
            f.Branch("insert into Products_Colors_List values (9, 'Gone', 'X', @p0, @p0, 'B01')", T0)
            ' Colour 2 exists on both sides, so head office's 'Blue' must replace 'Old' here.
            f.Branch("insert into Products_Colors_List values (2, 'Old', 'X', @p0, @p0, 'B01')", T0)
            f.Branch("insert into Sizes_Master values (9, 'Gone', 'X', @p0, @p0, 'B01')", T0)
            f.Branch("insert into Sizes_Dtl values (90, 9, 'Gone', 'B01')")
            f.HO("insert into Products_Colors_List values (1, 'Red', 'X', @p0, @p0, 'HO')", T0.AddHours(1))
            f.HO("insert into Products_Colors_List values (2, 'Blue', 'X', @p0, @p0, 'HO')", T0.AddHours(1))
            ' Green sits at T0. Like the other equal-time cases it is still expected to come
            ' across.
            f.HO("insert into Products_Colors_List values (3, 'Green', 'X', @p0, @p0, 'HO')", T0)
            f.HO("insert into Sizes_Master values (1, 'Shoe UK', 'X', @p0, @p0, 'HO')", T0.AddHours(1))
            ' Size lines carry no timestamp, and both must arrive under size 1.
            f.HO("insert into Sizes_Dtl values (10, 1, '6', 'HO')")
            f.HO("insert into Sizes_Dtl values (11, 1, '7', 'HO')")
            Fixture.Click(f.Form.CMDSIZES)
            ' Ordered by name, the expected list is Blue, Green, Red. That is head office's three
            ' colours and nothing from the branch's colour 9.
            Check.Equal("Blue;Green;Red", f.BranchRows("select ColorName from Products_Colors_List order by ColorName"), "colours")
            Check.Equal("Shoe UK", f.BranchRows("select SizeName from Sizes_Master"), "sizes")
            Check.Equal("6;7", f.BranchRows("select SizeDtlName from Sizes_Dtl order by SizeDtlId"), "size lines")
            Check.Equal(1, f.Status("Colors"), "colour status")
            Check.Equal(1, f.Status("Sizes"), "size status")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>
    ''' This helper seeds one head office product with fixed values. The code doubles as
    ''' MainProductCode, Category_ID2 is 0 and Weight is null. When no image is given, DBNull.Value
    ''' is passed so that the parameter is a database NULL rather than a missing value.
    ''' </summary>
    Private Sub AddProduct(ByVal f As Fixture, ByVal code As String, ByVal modified As DateTime, Optional ByVal image As Byte() = Nothing, Optional ByVal name As String = "Boot")
        f.HO("insert into Product_Master (Central_Product_Code, Product_Name, Product_Description, Category_ID1, Category_ID2, Cost_Price, UnitOfSale, NonStockableItem, NotToReOrdered, Is_Deleted, ModifiedDateTime, Vat_Percentage, Weight, MainProductCode, SubCategoryID, SizeID, ColorID, SupplierStyle, SeasonID, SizeScaleID, Prod_Image, ReOrder_Level) " &
             "values (@p0, @p1, 'desc', 1, 0, 12.5, 1, 'N', 'N', 'N', @p2, 20, null, @p0, 0, 1, 2, 'st', 1, 1, @p3, 5)", code, name, modified, If(image, CObj(DBNull.Value)))
    End Sub

    ''' <summary>
    ''' P2 already exists at the branch with time T0. P1 (T0+1h, with image), P2 (T0+2h) and P3
    ''' (T0+30min) are all newer, so all three are expected to arrive.
    ''' </summary>
    Public Sub TestImportProductsWithImage()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into Product_Master (Central_Product_Code, Product_Name, MainProductCode, ModifiedDateTime) values ('P2', 'Old', 'P2', @p0)", T0)
            AddProduct(f, "P1", T0.AddHours(1), New Byte() {1, 2, 3, 250})
            ' The product name contains an apostrophe, so a string-built statement would break.
            ' The updated-product check proves that the name survives intact.
            AddProduct(f, "P2", T0.AddHours(2), Nothing, "O'Brien boot")
            AddProduct(f, "P3", T0.AddMinutes(30))
            ' Clearing P3's MainProductCode covers a product with no main code. The test expects
            ' it to be imported all the same.
            f.HO("update Product_Master set MainProductCode=null where Central_Product_Code='P3'")
            Fixture.Click(f.Form.cmdImportProducts)
            ' Head office sends Category_ID2 0 and Weight null. The test expects them to arrive as
            ' 99999 and 0.
            Check.Equal("Boot|99999|0", f.BranchRows("select Product_Name, Category_ID2, Weight from Product_Master where Central_Product_Code='P1'"), "new product")
            ' BitConverter.ToString writes each byte as two hex digits joined by dashes, so the
            ' bytes 1, 2, 3, 250 read back as 01-02-03-FA. This proves the image is copied byte
            ' for byte.
            Check.Equal("01-02-03-FA", BitConverter.ToString(CType(f.BranchValue("select Prod_Image from Product_Master where Central_Product_Code='P1'"), Byte())), "image copied")
            Check.Equal("Boot", f.BranchValue("select Product_Name from Product_Master where Central_Product_Code='P3'"), "product without main code")
            ' count(*) of 1 for P2 shows the branch's older row was replaced, not added to.
            Check.Equal("O'Brien boot|1", f.BranchRows("select Product_Name, count(*) from Product_Master where Central_Product_Code='P2' group by Product_Name"), "updated product")
            Check.Equal(1, f.Status("Products Master"), "status")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>More than 500 changed products come in pages of 500 until all are in, also when more than 500 share one time.</summary>
    Public Sub TestImportProductsInPagesOf500()
        ' 501 products share T0 and one is at T0+1h. A first page of 500 cannot take every T0 row,
        ' so the import must keep paging at the same time. A total of 502 proves that no row is
        ' dropped and none is doubled.
        Using f As New Fixture
            f.Load()
            For i As Integer = 1 To 502
                AddProduct(f, "Q" & i, If(i < 502, T0, T0.AddHours(1)))
            Next
            Fixture.Click(f.Form.cmdImportProducts)
            Check.Equal(502, f.BranchValue("select count(*) from Product_Master"), "all products")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>
    ''' This helper puts P1 on both sides and gives the branch price row 2 at T0. Head office gets
    ''' three rows at T0+1h: ids 1 and 2 for branch B01, and id 3 for B02.
    ''' </summary>
    Private Sub AddPrices(ByVal f As Fixture)
        AddProduct(f, "P1", T0)
        f.Branch("insert into Product_Master (Central_Product_Code, Product_Name, ReOrder_Level) values ('P1', 'Boot', 1)")
        f.Branch("insert into Product_Qty_PriceList (Product_Qty_Id, CentralProductCode, Price, ModifiedDateTime) values (2, 'P1', 1, @p0)", T0)
        f.HO("insert into Product_Qty_PriceList_Branch values (1, 'P1', 1, 30, 'N', 25, 28, 29, 'X', @p0, 'X', @p0, 'B01', 40, 4)", T0.AddHours(1))
        f.HO("insert into Product_Qty_PriceList_Branch values (2, 'P1', 6, 150, 'N', 0, 0, 0, 'X', @p0, 'X', @p0, 'B01', 40, 4)", T0.AddHours(1))
        f.HO("insert into Product_Qty_PriceList_Branch values (3, 'P1', 1, 99, 'N', 0, 0, 0, 'X', @p0, 'X', @p0, 'B02', 40, 4)", T0.AddHours(1))
    End Sub

    Public Sub TestImportPricesForThisBranch()
        Using f As New Fixture
            f.Load()
            AddPrices(f)
            Fixture.Click(f.Form.cmdImportPrices)
            ' Only the B01 rows are expected. Id 1 is added at 30, id 2 goes from 1 to 150, and
            ' B02's id 3 at 99 is left out.
            Check.Equal("30;150", f.BranchRows("select Price from Product_Qty_PriceList order by Product_Qty_Id"), "this branch's prices, one updated")
            Check.Equal(1, f.Status("Products_Qty_PriceList"), "status")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>
    ''' The branch holds barcode row 2 ('OLD') at T0. Head office has row 1 at T0+1h and row 2 at
    ''' T0+2h, so both are newer than the branch.
    ''' </summary>
    Private Sub AddBarcodes(ByVal f As Fixture)
        f.Branch("insert into Product_Supplier_BarCodes (Product_Supplier_Id, CentralProductCode, Supplier_Product_Code, ModifiedDateTime) values (2, 'P1', 'OLD', @p0)", T0)
        f.HO("insert into Product_Supplier_BarCodes values (1, 'P1', '5000001', 'N', 'X', @p0, 'X', @p0, 'HO', 'S1', 'Supplier one', 10, 20, 1, 0, 'p4', 'Y', '3 days', 20)", T0.AddHours(1))
        f.HO("insert into Product_Supplier_BarCodes values (2, 'P1', '5000002', 'N', 'X', @p0, 'X', @p0, 'HO', 'S1', 'Supplier one', 11, 21, 6, 6, 'p4', 'Y', '3 days', 20)", T0.AddHours(2))
    End Sub

    Public Sub TestImportBarcodes()
        Using f As New Fixture
            f.Load()
            AddBarcodes(f)
            Fixture.Click(f.Form.cmdImportBarcodes)
            ' Row 2 must read head office's 5000002 in place of 'OLD', and row 1 must be added.
            Check.Equal("5000001;5000002", f.BranchRows("select Supplier_Product_Code from Product_Supplier_BarCodes order by Product_Supplier_Id"), "barcodes")
            Check.Equal(1, f.Status("Products_Supplier_Barcodes"), "status")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>
    ''' This runs the same seed through the second barcode button and adds row 3 at exactly T0. Both
    ''' barcode buttons are expected to report under the one status label
    ''' "Products_Supplier_Barcodes".
    ''' </summary>
    Public Sub TestImportBarcodesWithSuppliers()
        Using f As New Fixture
            f.Load()
            AddBarcodes(f)
            f.HO("insert into Product_Supplier_BarCodes values (3, 'P1', '5000003', 'N', 'X', @p0, 'X', @p0, 'HO', 'S1', 'Supplier one', 12, 22, 1, 1, 'p4', 'Y', '3 days', 20)", T0)
            Fixture.Click(f.Form.cmdImportBarcodes_suppliers)
            Check.Equal("5000003", f.BranchValue("select Supplier_Product_Code from Product_Supplier_BarCodes where Product_Supplier_Id=3"), "barcode at the branch's newest time")
            ' Row 1 must arrive with its supplier code S1. The check requires
            ' Unit_Of_Sale_Equivalent to read 1 for it.
            Check.Equal("5000001|S1|1", f.BranchRows("select Supplier_Product_Code, Supplier_Code, Unit_Of_Sale_Equivalent from Product_Supplier_BarCodes where Product_Supplier_Id=1"), "barcode with supplier, no equivalent made 1")
            ' Purchase_Price 11 comes from head office row 2, which shows the branch's T0 row was
            ' overwritten.
            Check.Equal("5000002|11", f.BranchRows("select Supplier_Product_Code, Purchase_Price from Product_Supplier_BarCodes where Product_Supplier_Id=2"), "updated barcode")
            Check.Equal(1, f.Status("Products_Supplier_Barcodes"), "status")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>
    ''' The branch's newest supplier time is T0. S1 at T0+1h is new, S2 at T0+2h updates, and S3 at
    ''' exactly T0 is still fetched.
    ''' </summary>
    Public Sub TestImportSuppliers()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into Supplier_Details (Supplier_Code, Supplier_Name, ModifiedDateTime) values ('S2', 'Old', @p0)", T0)
            f.HO("insert into Supplier_Details (Supplier_Code, Supplier_Name, Town, CreditLimit, ModifiedDateTime, Is_Deleted) values ('S1', 'Acme', 'Leeds', 500, @p0, 'N')", T0.AddHours(1))
            ' The name contains an ampersand, and it must arrive unchanged with a single row for
            ' S2.
            f.HO("insert into Supplier_Details (Supplier_Code, Supplier_Name, ModifiedDateTime, Is_Deleted) values ('S2', 'Bolt & Co', @p0, 'N')", T0.AddHours(2))
            f.HO("insert into Supplier_Details (Supplier_Code, Supplier_Name, ModifiedDateTime, Is_Deleted) values ('S3', 'Cole', @p0, 'N')", T0)
            Fixture.Click(f.Form.cmdImportSuppliers)
            ' The branch code B01 must replace the head office's missing Br_Code, while Town and
            ' CreditLimit come straight across.
            Check.Equal("Acme|Leeds|500|B01", f.BranchRows("select Supplier_Name, Town, CreditLimit, Br_Code from Supplier_Details where Supplier_Code='S1'"), "new supplier")
            Check.Equal("Bolt & Co|1", f.BranchRows("select Supplier_Name, count(*) from Supplier_Details where Supplier_Code='S2' group by Supplier_Name"), "updated supplier")
            Check.Equal("Cole", f.BranchValue("select Supplier_Name from Supplier_Details where Supplier_Code='S3'"), "supplier at the branch's newest time")
            Check.Equal(1, f.Status("Suppliers"), "status")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>Promotions not among the IDs imported for 'Promotions Master' are removed after the copy.</summary>
    Public Sub TestImportPromotionsKeepsListedIDs()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into Promotions_Master (Promotion_Id, Promotion_Name) values (1, 'Old')")
            f.Branch("insert into Promotions_Master (Promotion_Id, Promotion_Name) values (3, 'Withdrawn')")
            f.Branch("insert into Promotions_Detail (Promotion_DetailID, Promotion_MasterID) values (30, 3)")
            ' These DeletedTableIDS rows, 1 and 2, are the IDs to keep. Anything else under
            ' 'Promotions Master' goes after the copy.
            f.Branch("insert into DeletedTableIDS values ('Promotions Master', 1)")
            f.Branch("insert into DeletedTableIDS values ('Promotions Master', 2)")
            ' The two timestamps fill two different date columns of the promotion. Only @p0 is
            ' reused for the audit columns.
            f.HO("insert into Promotions_Master values (1, 'Spring', null, @p0, @p1, 'BOGOF', 'X', @p0, 'X', @p0, null, null, 'P1', 9.99)", T0, T0.AddDays(30))
            f.HO("insert into Promotions_Master values (2, 'Summer', 'hot', @p0, @p1, 'PRICE', 'X', @p0, 'X', @p0, 'HO', 'HO', null, null)", T0, T0.AddDays(60))
            Fixture.Click(f.Form.cmdPromotionsMaster)
            Check.Equal("Spring;Summer", f.BranchRows("select Promotion_Name from Promotions_Master order by Promotion_Id"), "promotions")
            Check.Equal(0, f.BranchValue("select count(*) from Promotions_Detail"), "withdrawn promotion's lines")
            ' The import must empty DeletedTableIDS once it has used it, so a later run does not
            ' reuse a stale list.
            Check.Equal(0, f.BranchValue("select count(*) from DeletedTableIDS"), "ID list cleared")
            Check.Equal(1, f.Status("Promotions Master"), "status")
            ' The second click runs with an empty ID list. An empty list must mean that nothing is
            ' removed, not that everything is removed.
            Fixture.Click(f.Form.cmdPromotionsMaster)
            Check.Equal("Spring;Summer", f.BranchRows("select Promotion_Name from Promotions_Master order by Promotion_Id"), "kept when no ID list came")
            f.NoErrors()
        End Using
    End Sub

    Public Sub TestImportPromotionLinesKeepsListedIDs()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into Promotions_Detail (Promotion_DetailID, Promotion_MasterID, Buying_Qty) values (11, 1, 1)")
            f.Branch("insert into Promotions_Detail (Promotion_DetailID, Promotion_MasterID) values (13, 1)")
            f.Branch("insert into DeletedTableIDS values ('Promotions Detail', 11)")
            f.Branch("insert into DeletedTableIDS values ('Promotions Detail', 12)")
            f.HO("insert into Promotions_Detail values (11, 1, 'P1', 2, 1, 'P1', null, 0, 0, 0, 0, 'X', @p0, 'X', @p0, 0, 0)", T0)
            f.HO("insert into Promotions_Detail values (12, 1, 'P2', null, null, null, 'P2,P3', 10, 100, 5, 2, 'X', null, 'X', null, 1, 2)")
            Fixture.Click(f.Form.cmdPromtionsDetails)
            Check.Equal("11|2;12|0", f.BranchRows("select Promotion_DetailID, Buying_Qty from Promotions_Detail order by Promotion_DetailID"), "promotion lines")
            Check.Equal(1, f.Status("Promotions Detail"), "status")
            ' The list was cleared by the first click, so this run must leave both lines, 11 and
            ' 12, in place.
            Fixture.Click(f.Form.cmdPromtionsDetails)
            Check.Equal(2, f.BranchValue("select count(*) from Promotions_Detail"), "kept when no ID list came")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>
    ''' The branches list has no timestamp. B02's row is overwritten, so 'Old' becomes head office's
    ''' name and Active 0 reads back as False.
    ''' </summary>
    Public Sub TestImportBranchesList()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into Branches_List values (2, 'B02', 'Old', 1)")
            f.HO("insert into Branches_List values (1, 'B01', 'Leeds', 1)")
            f.HO("insert into Branches_List values (2, 'B02', 'York', 0)")
            Fixture.Click(f.Form.cmdImportBranchesList)
            Check.Equal("B01|Leeds|True;B02|York|False", f.BranchRows("select BranchCode, BranchName, Active from Branches_List order by BranchID"), "branches")
            Check.Equal(1, f.Status("Branches List"), "status")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>
    ''' The branch has one location flagged 'Y', which serves as the shop floor. Head office
    ''' movement 7 has two lines for B01, movement 8 goes to B03, and movement 9 has one line for
    ''' B01. One line's Transferred is null, and it is treated as not yet transferred.
    ''' </summary>
    Public Sub TestImportStockTransferBooksStock()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into Locations_Master values ('SF', 'Shop floor', 'Y')")
            f.HO("insert into ProductMovement_Dtl (ProductMovementCode, FromLocation, ToLocation, CentralProductCode, MovedDateTime, Quantity, Br_Code, ExternalBranch, CostPrice, Transferred) values (7, 'WH', 'B01', 'P1', @p0, 4, 'B02', 1, 40, 0)", T0)
            f.HO("insert into ProductMovement_Dtl (ProductMovementCode, FromLocation, ToLocation, CentralProductCode, MovedDateTime, Quantity, Br_Code, ExternalBranch, CostPrice, Transferred) values (7, 'WH', 'B01', 'P2', @p0, 2, 'B02', 1, 10, null)", T0)
            f.HO("insert into ProductMovement_Dtl (ProductMovementCode, FromLocation, ToLocation, CentralProductCode, MovedDateTime, Quantity, Br_Code, ExternalBranch, CostPrice, Transferred) values (8, 'WH', 'B03', 'P1', @p0, 9, 'B02', 1, 90, 0)", T0)
            f.HO("insert into ProductMovement_Dtl (ProductMovementCode, FromLocation, ToLocation, CentralProductCode, MovedDateTime, Quantity, Br_Code, ExternalBranch, CostPrice, Transferred) values (9, 'WH', 'B01', 'P3', @p0, 1, 'B02', 1, 15, 0)", T0)
            Fixture.Click(f.Form.cmdImportStockTransfer)
            ' There is one stock-in per movement for this branch. Movement 7's total is 50, which
            ' is the line CostPrice values added (40 + 10) with no multiplication by quantity.
            ' Movement 9's total is 15, and movement 8 is skipped as another branch's.
            Check.Equal("Confirmed|50|7|B01;Confirmed|15|9|B01", f.BranchRows("select StockInStatus, StockIn_TotalValue, BranchMovementCode, Br_Code from StockIn_Master order by StockIn_MasterID"), "one stock in a movement")
            Check.Equal(3, f.BranchValue("select count(*) from StockIn_Dtl"), "stock in lines")
            ' Each of the three lines must be booked into the shop floor location SF with its own
            ' quantity: P1 4, P2 2 and P3 1.
            Check.Equal("P1|4;P2|2;P3|1", f.BranchRows("select CentralProductCode, Quantity from Stock_Transactions where DestinationLocation='SF' order by CentralProductCode"), "stock booked")
            ' Every head office line this branch took is flagged True, including the one that was
            ' null. Movement 8's line stays False.
            Check.Equal("True;True;False;True", f.HORows("select Transferred from ProductMovement_Dtl order by ProductMovementDetailID"), "head office rows flagged")
            Check.Equal(1, f.Status("Stock In"), "status")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>
    ''' No Locations_Master row is seeded, so no shop floor exists. The click must stop with a
    ''' message before writing anything on either side.
    ''' </summary>
    Public Sub TestImportStockTransferWithoutShopFloorChangesNothing()
        Using f As New Fixture
            f.Load()
            f.HO("insert into ProductMovement_Dtl (ProductMovementCode, ToLocation, CentralProductCode, MovedDateTime, Quantity, Br_Code, ExternalBranch, CostPrice, Transferred) values (7, 'B01', 'P1', @p0, 4, 'B02', 1, 40, 0)", T0)
            ' This helper returns the text of the message box it closes, and the next check
            ' compares that text.
            Dim message As String = Fixture.ClickAndCloseMessage(f.Form.cmdImportStockTransfer)
            Check.Equal("The shop floor hasn't been set", message, "message")
            Check.Equal(0, f.BranchValue("select count(*) from StockIn_Master"), "no stock in")
            ' The head office row keeps Transferred 0, so the movement stays available for a later
            ' run once a shop floor is set.
            Check.Equal(False, f.HOValue("select Transferred from ProductMovement_Dtl"), "head office row not flagged")
            ' The BranchUploadStatus table is queried directly because the job must not write any
            ' status row, not even one with a failed value.
            Check.Equal(0, f.BranchValue("select count(*) from BranchUploadStatus where TableName='Stock In'"), "no status row")
        End Using
    End Sub

    ''' <summary>
    ''' The branch has barcodes 1, 2 and 3. Head office lists ids '1' and '2' as deleted, as text,
    ''' and still has barcode 3, so only 3 may remain.
    ''' </summary>
    Public Sub TestImportDeletedBarcodes()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into Product_Supplier_BarCodes (Product_Supplier_Id, CentralProductCode) values (1, 'P1')")
            f.Branch("insert into Product_Supplier_BarCodes (Product_Supplier_Id, CentralProductCode) values (2, 'P1')")
            f.Branch("insert into Product_Supplier_BarCodes (Product_Supplier_Id, CentralProductCode) values (3, 'P1')")
            f.HO("insert into Product_Supplier_BarCodes (Product_Supplier_Id, CentralProductCode, ModifiedDateTime) values (3, 'P1', @p0)", T0)
            f.HO("insert into DeletedBarCodes values ('1', @p0)", T0.AddHours(1))
            f.HO("insert into DeletedBarCodes values ('2', @p0)", T0.AddHours(2))
            Fixture.Click(f.Form.cmdImportDeletedBarCodes)
            Check.Equal("3", f.BranchRows("select Product_Supplier_Id from Product_Supplier_BarCodes"), "deleted barcodes removed")
            ' The check queries the branch side, which must end with no DeletedBarCodes rows after
            ' the deletions are applied.
            Check.Equal(0, f.BranchValue("select count(*) from DeletedBarCodes"), "list cleared")
            Check.Equal(1, f.Status("Deleted Barcodes"), "status")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>
    ''' The branch's order line 'B01/100' for P1 has received 0. Only references that start with
    ''' this branch's code and a slash, 'B01/100', belong to it. 'B02/7' and a bare '7' do not.
    ''' </summary>
    Public Sub TestImportGRNsForThisBranch()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into Purchase_Order_Details (PUR_ORDER_CODE, CentralProductCode, QTY_RECEIVED) values ('B01/100', 'P1', 0)")
            ' The first GRN is not complete and has Transferred 0, while the second is complete
            ' and has Transferred null. Both must be imported, so neither Complete nor a null flag
            ' keeps a row out.
            f.HO("insert into TextproGRN (ObsatiaOrderRef, ProductCode, quantityDespatched, Complete, DownloadDateTime, Transferred) values ('B01/100', 'P1', 3, 'N', @p0, 0)", T0)
            f.HO("insert into TextproGRN (ObsatiaOrderRef, ProductCode, quantityDespatched, Complete, DownloadDateTime) values ('B01/100', 'P1', 2, 'Y', @p0)", T0.AddHours(1))
            f.HO("insert into TextproGRN (ObsatiaOrderRef, ProductCode, quantityDespatched, Complete, DownloadDateTime, Transferred) values ('B02/7', 'P1', 9, 'Y', @p0, 0)", T0)
            f.HO("insert into TextproGRN (ObsatiaOrderRef, ProductCode, quantityDespatched, Complete, DownloadDateTime, Transferred) values ('7', 'P1', 8, 'Y', @p0, 0)", T0)
            Fixture.Click(f.Form.cmdImportGRNS)
            Check.Equal("3;2", f.BranchRows("select quantityDespatched from TextproGRN order by DownloadDateTime"), "this branch's GRNs")
            ' QTY_RECEIVED becomes 5, the sum of both despatched quantities (3 + 2), and not just
            ' the last one.
            Check.Equal(5, f.BranchValue("select QTY_RECEIVED from Purchase_Order_Details"), "received quantity")
            ' isNull turns the null flag into 0, so every row reads as a boolean. The two B01 rows
            ' are True, and the other branches' rows stay False.
            Check.Equal("True;True;False;False", f.HORows("select isNull(Transferred,0) from TextproGRN order by GRNRef"), "head office rows flagged")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>
    ''' Definitions 1 (T0+1h), 2 (T0+2h, replacing 'Old') and 3 (exactly T0) must all arrive. For
    ''' packs, 1 and 2 are at T0+1h, 2 replaces the branch's 'OLD', and 3 is at T0.
    ''' </summary>
    Public Sub TestImportProductAttributesAndPacks()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into ProductDefinitionsList values (2, 'Old', 'X', @p0, 'X', @p0, 'N')", T0)
            f.Branch("insert into ProductPacksLinking values (2, 'P1', 1, 1, 1, 'OLD', 'X', @p0, 'X', @p0, 'N')", T0)
            f.HO("insert into ProductDefinitionsList values (1, 'Pile', 'X', @p0, 'X', @p1, 'N')", T0, T0.AddHours(1))
            f.HO("insert into ProductDefinitionsList values (2, 'Width', 'X', @p0, 'X', @p1, 'N')", T0, T0.AddHours(2))
            f.HO("insert into ProductDefinitionsList values (3, 'Colour', 'X', @p0, 'X', @p0, 'N')", T0)
            f.HO("insert into ProductAtrributesLinking values (1, 1, 'Deep', 'P1', 'X', @p0, 'X', @p0, 'N')", T0)
            f.HO("insert into ProductPacksLinking values (1, 'P1', 1, 10, 2.5, '990001', 'X', @p0, 'X', @p1, 'N')", T0, T0.AddHours(1))
            f.HO("insert into ProductPacksLinking values (2, 'P1', 2, 20, 5, '990002', 'X', @p0, 'X', @p1, 'N')", T0, T0.AddHours(1))
            f.HO("insert into ProductPacksLinking values (3, 'P1', 3, 30, 7.5, '990003', 'X', @p0, 'X', @p0, 'N')", T0)
            Fixture.Click(f.Form.cmdImportProductAttributes)
            Fixture.Click(f.Form.cmdImportProductPacksInfo)
            Check.Equal("Pile;Width;Colour", f.BranchRows("select ProductDefinition from ProductDefinitionsList order by ProductDefinitionID"), "definitions")
            Check.Equal("Deep", f.BranchValue("select AttributeDesc from ProductAtrributesLinking"), "attribute")
            ' PackSize keeps its fraction (2.5, 7.5), so the column must not be rounded on the way
            ' in.
            Check.Equal("990001|2.5;990002|5;990003|7.5", f.BranchRows("select PackBarcode, PackSize from ProductPacksLinking order by ProductPackID"), "packs")
            ' Two clicks produce three status labels, because the attributes button also fills
            ' ProductAtrributesLinking.
            Check.Equal(1, f.Status("ProductDefinitionsList"), "definition status")
            Check.Equal(1, f.Status("ProductAtrributesLinking"), "attribute status")
            Check.Equal(1, f.Status("ProductPacksLinking"), "pack status")
            f.NoErrors()
        End Using
    End Sub
End Class

' Job 3: Sync Now and the timers run the whole cycle.
Public Class SyncTests
    ''' <summary>
    ''' A fixed timestamp makes every inserted date and every compared value the same on each run.
    ''' </summary>
    Private ReadOnly T0 As New DateTime(2026, 3, 1, 9, 0, 0)

    ''' <summary>
    ''' Raising OnTick directly runs Timer1's handler at once instead of waiting for its interval.
    ''' </summary>
    Private Shared Sub Tick(ByVal f As Fixture)
        Fixture.Raise(f.Form.Timer1, "OnTick")
    End Sub

    Private Function LastLoaded(ByVal f As Fixture) As DateTime
        ' The fixture inserts exactly one Branch_Information row, so the first value is this
        ' branch's LastLoadedTime.
        Return CDate(f.BranchValue("select LastLoadedTime from Branch_Information"))
    End Function

    Public Sub TestSyncNowRunsTheWholeCycle()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into Locations_Master values ('SF', 'Shop floor', 'Y')")
            f.Branch("insert into Sales_Mst (Sales_OrderID, Sales_OrderDate, TillNo, Vat_Percentage, TotalBillAmount, PaidAmount, ReceiptDisplay) values (1, @p0, 'T1', 20, 10, 10, 'r')", T0)
            f.Branch("insert into Payment_Details (Payment_Id, PaymentType, Payment_Amount, Payment_Date, TillNo) values (1, 'Cash', 10, @p0, 'T1')", T0)
            ' Head office is staged with a VAT rate, a product, a B01 price and an incoming
            ' transfer from B02 with Transferred 0; the checks below expect each of them to reach
            ' the branch.
            f.HO("insert into VAT_MASTER values (1, 20, 1, 'N')")
            f.HO("insert into Product_Master (Central_Product_Code, Product_Name, Product_Description, Category_ID1, Category_ID2, Cost_Price, UnitOfSale, NonStockableItem, NotToReOrdered, Is_Deleted, ModifiedDateTime, Vat_Percentage, Weight, MainProductCode, SubCategoryID, SizeID, ColorID, SupplierStyle, SeasonID, SizeScaleID) values ('P1', 'Boot', 'Boot', 1, 1, 20, 1, 'N', 'N', 'N', @p0, 20, 1, 'P1', 1, 1, 1, 's', 1, 1)", T0)
            f.HO("insert into Product_Qty_PriceList_Branch values (1, 'P1', 1, 45, 'N', 0, 0, 0, 'X', @p0, 'X', @p0, 'B01', 10, 2)", T0)
            f.HO("insert into ProductMovement_Dtl (ProductMovementCode, ToLocation, CentralProductCode, MovedDateTime, Quantity, Br_Code, ExternalBranch, CostPrice, Transferred) values (3, 'B01', 'P1', @p0, 6, 'B02', 1, 120, 0)", T0)
            ' One minute of slack allows for the server clock and this process's clock differing
            ' slightly when LastLoadedTime is compared later.
            Dim before As DateTime = Date.Now.AddMinutes(-1)
            ' Sync Now must enable Timer1 and, as TestCycleWaitsForHourAndForARunningCycle shows,
            ' move LastLoadedTime ten hours back, so the single Tick that follows finds it old
            ' enough to run the full cycle.
            Fixture.Click(f.Form.cmdSyncNow)
            Check.IsTrue(f.Form.Timer1.Enabled, "Sync Now turns Timer1 on")
            Tick(f)
            Check.Equal(20, f.BranchValue("select Vat_Percentage from VAT_MASTER"), "VAT down")
            Check.Equal("Boot|45", f.BranchRows("select Product_Name, Price from Product_Master, Product_Qty_PriceList where Central_Product_Code=CentralProductCode"), "product and price down")
            ' The six units moved from B02 to B01 at head office must show up as physical stock in
            ' the branch's View_StockValuation.
            Check.Equal(6, f.BranchValue("select Physical_Qty from View_StockValuation"), "stock transfer in")
            Check.Equal("1|B01", f.HORows("select Sales_OrderID, Br_Code from Sales_Mst"), "sale up")
            Check.Equal("1|Cash", f.HORows("select Payment_Id, PaymentType from Payment_Details"), "payment up")
            ' Once the branch has taken the transfer, head office's row must be flagged so that it
            ' is not taken again.
            Check.Equal(True, f.HOValue("select Transferred from ProductMovement_Dtl"), "transfer flagged at head office")
            Check.IsTrue(LastLoaded(f) >= before, "LastLoadedTime set to now")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>In PO mode the cycle takes suppliers, barcodes with suppliers, prices with stock levels, POs and GRNs; Flooring adds attributes and packs.</summary>
    Public Sub TestSyncInPurchaseOrderModeForFlooring()
        Using f As New Fixture
            f.Load()
            ' UploadBranchPO and PLUType are changed after the first load, and the form is then
            ' closed and loaded again so that Form1_Load reads the new settings.
            f.Branch("update Branch_Information set UploadBranchPO=1, PLUType='Flooring'")
            f.Form.Close()
            f.Load()
            f.Branch("insert into Locations_Master values ('SF', 'Shop floor', 'Y')")
            f.HO("insert into Supplier_Details (Supplier_Code, Supplier_Name, ModifiedDateTime, Is_Deleted) values ('S1', 'Acme', @p0, 'N')", T0)
            f.HO("insert into Product_Master (Central_Product_Code, Product_Name, Product_Description, Category_ID1, Category_ID2, Cost_Price, UnitOfSale, NonStockableItem, NotToReOrdered, Is_Deleted, ModifiedDateTime, Vat_Percentage, Weight, MainProductCode, SubCategoryID, SizeID, ColorID, SupplierStyle, SeasonID, SizeScaleID) values ('P1', 'Rug', 'Rug', 1, 1, 20, 1, 'N', 'N', 'N', @p0, 20, 1, 'P1', 1, 1, 1, 's', 1, 1)", T0)
            f.HO("insert into Product_Supplier_BarCodes values (1, 'P1', '5000001', 'N', 'X', @p0, 'X', @p0, 'HO', 'S1', 'Acme', 10, 20, 1, 1, 'p1', 'Y', '2 days', 20)", T0)
            f.HO("insert into Product_Qty_PriceList_Branch values (1, 'P1', 1, 45, 'N', 0, 0, 0, 'X', @p0, 'X', @p0, 'B01', 10, 2)", T0)
            ' This GRN references order B01/1, the same code as the branch purchase order inserted
            ' below, so the cycle can match despatched goods to that order.
            f.HO("insert into TextproGRN (ObsatiaOrderRef, ProductCode, quantityDespatched, Complete, DownloadDateTime, Transferred) values ('B01/1', 'P1', 3, 'Y', @p0, 0)", T0)
            f.HO("insert into ProductDefinitionsList values (1, 'Pile', 'X', @p0, 'X', @p0, 'N')", T0)
            f.HO("insert into ProductPacksLinking values (1, 'P1', 1, 10, 2.5, '990001', 'X', @p0, 'X', @p0, 'N')", T0)
            f.Branch("insert into Purchase_Orders (PUR_ORDER_CODE, ORDER_DATE, SUPPLIER_CODE, MODIFIEDDATETIME, Br_Code) values ('B01/1', @p0, 'S1', @p0, 'B01')", T0)
            Fixture.Click(f.Form.cmdSyncNow)
            Tick(f)
            Check.Equal("Acme", f.BranchValue("select Supplier_Name from Supplier_Details"), "supplier down")
            Check.Equal("5000001|S1", f.BranchRows("select Supplier_Product_Code, Supplier_Code from Product_Supplier_BarCodes"), "barcode with supplier down")
            ' Stock_Max_Level 10 comes from the head office branch price row, so in PO mode the
            ' price download also carries stock levels into Product_Master.
            Check.Equal("45|10", f.BranchRows("select Price, Stock_Max_Level from Product_Qty_PriceList, Product_Master where CentralProductCode=Central_Product_Code"), "price with stock levels down")
            Check.Equal("B01/1|S1", f.HORows("select PUR_ORDER_CODE, SUPPLIER_CODE from Purchase_Orders"), "purchase order up")
            Check.Equal(3, f.BranchValue("select quantityDespatched from TextproGRN"), "GRN down")
            Check.Equal("Pile", f.BranchValue("select ProductDefinition from ProductDefinitionsList"), "attributes down")
            Check.Equal("990001", f.BranchValue("select PackBarcode from ProductPacksLinking"), "packs down")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>Timer1 starts the cycle only when LastLoadedTime is Hour hours old and no cycle is running.</summary>
    Public Sub TestCycleWaitsForHourAndForARunningCycle()
        ' The fixture sets LastLoadedTime with getdate, so right after load the time is fresh and
        ' a tick must not start the cycle.
        Using f As New Fixture
            f.Load()
            f.HO("insert into VAT_MASTER values (1, 20, 1, 'N')")
            Dim loaded As DateTime = LastLoaded(f)
            Tick(f)
            ' The VAT row is staged at head office only; a count of 0 at the branch shows that the
            ' tick downloaded nothing.
            Check.Equal(0, f.BranchValue("select count(*) from VAT_MASTER"), "nothing before Hour hours")
            Check.Equal(loaded, LastLoaded(f), "LastLoadedTime kept")
            Fixture.Click(f.Form.cmdSyncNow)
            ' Setting the private UploadStarted flag by reflection makes Form1 behave as if a
            ' cycle were already running, without starting one.
            GetType(Form1).GetField("UploadStarted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(f.Form, True)
            Tick(f)
            Check.Equal(0, f.BranchValue("select count(*) from VAT_MASTER"), "nothing while a cycle runs")
            ' The exact equality shows that Sync Now subtracts ten hours from the stored time
            ' rather than setting a new time.
            Check.Equal(loaded.AddHours(-10), LastLoaded(f), "Sync Now moved LastLoadedTime back ten hours")
            ' Timer1 is switched off by hand so the test can check that a Timer2 tick is what
            ' turns it back on.
            f.Form.Timer1.Enabled = False
            Fixture.Raise(f.Form.Timer2, "OnTick")
            Check.IsTrue(f.Form.Timer1.Enabled, "Timer2 turns Timer1 back on")
        End Using
    End Sub
End Class

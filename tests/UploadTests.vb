' Jobs 23-30 and 32-37: branch records to head office, each from its button.
Public Class UploadTests
    ''' <summary>
    ''' A fixed timestamp keeps the sale, refund and transaction dates the same on every run, so the
    ''' date checks can compare exact values.
    ''' </summary>
    Private ReadOnly T0 As New DateTime(2026, 3, 1, 9, 0, 0)

    ''' <summary>
    ''' Each sale is dated T0 plus id minutes; transferred may be DBNull, False or True, and passing
    ''' DBNull for total gives a sale that head office rejects.
    ''' </summary>
    Private Sub AddSale(ByVal f As Fixture, ByVal id As Integer, ByVal transferred As Object, Optional ByVal total As Object = 120)
        f.Branch("insert into Sales_Mst (Sales_OrderID, Sales_OrderDate, TillNo, Vat_Percentage, TotalBillAmount, PaidAmount, ReceiptDisplay, Transferred) values (@p0, @p1, 'T1', 20, @p2, 120, 'Receipt', @p3)", id, T0.AddMinutes(id), total, transferred)
    End Sub

    Public Sub TestExportSalesMaster()
        Using f As New Fixture
            f.Load()
            ' Null and False both count as not yet sent, while True counts as already sent, so
            ' only sales 1 and 2 are expected at head office.
            AddSale(f, 1, DBNull.Value)
            AddSale(f, 2, False)
            AddSale(f, 3, True)
            Fixture.Click(f.Form.cmdExportSalesMaster)
            ' B01 comes from the fixture's default branch code, so the upload adds the branch's
            ' own code to each sale.
            Check.Equal("1|B01|120|T1;2|B01|120|T1", f.HORows("select Sales_OrderID, Br_Code, TotalBillAmount, TillNo from Sales_Mst order by Sales_OrderID"), "sales at head office")
            Check.Equal(T0.AddMinutes(1), f.HOValue("select Sales_OrderDate from Sales_Mst where Sales_OrderID=1"), "sale date")
            ' All three rows end up flagged: the two that were just sent and sale 3, which was
            ' already flagged.
            Check.Equal(3, f.BranchValue("select count(*) from Sales_Mst where Transferred=1"), "flagged")
            Check.Equal(1, f.Status("Sales_Mst"), "status")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>A sent row is not sent again; a row head office rejects stays unflagged until it goes.</summary>
    Public Sub TestExportSalesResendsOnlyRejectedRows()
        Using f As New Fixture
            f.Load()
            AddSale(f, 1, DBNull.Value)
            ' Sale 2 has a null TotalBillAmount, which makes head office reject it on the first
            ' run.
            AddSale(f, 2, DBNull.Value, DBNull.Value)
            Fixture.Click(f.Form.cmdExportSalesMaster)
            Check.Equal("1", f.HORows("select Sales_OrderID from Sales_Mst"), "only the valid sale")
            Check.Equal(DBNull.Value, f.BranchValue("select Transferred from Sales_Mst where Sales_OrderID=2"), "rejected sale unflagged")
            ' Head office's copy of sale 1 is changed so that a resend would be visible; the
            ' expected "1|HO" shows sale 1 was not sent again.
            f.HO("update Sales_Mst set TillNo='HO' where Sales_OrderID=1")
            ' Giving sale 2 a total lets head office accept it on the second run.
            f.Branch("update Sales_Mst set TotalBillAmount=50 where Sales_OrderID=2")
            Fixture.Click(f.Form.cmdExportSalesMaster)
            Check.Equal("1|HO;2|T1", f.HORows("select Sales_OrderID, TillNo from Sales_Mst order by Sales_OrderID"), "second run sends the corrected sale only")
            Check.Equal(2, f.BranchValue("select count(*) from Sales_Mst where Transferred=1"), "both flagged")
        End Using
    End Sub

    Public Sub TestExportSalesDetails()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into Sales_dtl (Sales_Order_DtlId, Sales_OrderID, CentralProductCode, ProductDescription, Qty, VatAmt, UnitOfSale, UnitPrice, TotalLinePrice, VatPercentage, CostPrice) values (1, 1, 'P1', 'Boot', 1, 10, 'Each', 50, 50, 20, 30)")
            ' The second line has Transferred 0 and a discount type while the first has neither;
            ' both are expected to be sent and flagged.
            f.Branch("insert into Sales_dtl (Sales_Order_DtlId, Sales_OrderID, CentralProductCode, ProductDescription, Qty, VatAmt, UnitOfSale, UnitPrice, TotalLinePrice, VatPercentage, CostPrice, DiscountType, Transferred) values (2, 1, 'P2', 'Lace', 2, 1, 'Each', 2.5, 5, 20, 1, '%', 0)")
            Fixture.Click(f.Form.cmdExportSalesDetails)
            ' The first line gives no employee, yet both arrive with EmployeeLinkedToSales 0001,
            ' so the upload fills in that value.
            Check.Equal("1|P1|50|B01|0001;2|P2|5|B01|0001", f.HORows("select Sales_Order_DtlId, CentralProductCode, TotalLinePrice, Br_Code, EmployeeLinkedToSales from Sales_dtl order by Sales_Order_DtlId"), "lines at head office")
            Check.Equal(2, f.BranchValue("select count(*) from Sales_dtl where Transferred=1"), "flagged")
            Check.Equal(1, f.Status("Sales_dtl"), "status")
            f.NoErrors()
        End Using
    End Sub

    Public Sub TestExportRefunds()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into Refund_Mst (RefundID, Sales_OrderID, RefundDateTime, RefundTill, RefundAmount, RefundPaidAmt, Change, RefundPercentage, RefundActuallyPaidExcludingCredit) values (1, 5, @p0, 'T1', 20, 20, 0, 100, 20)", T0)
            f.Branch("insert into Refund_Mst (RefundID, RefundDateTime, RefundTill, RefundAmount, RefundPaidAmt, Change, RefundPercentage, RefundActuallyPaidExcludingCredit) values (2, @p0, 'T2', 5, 5, 0, 50, 5)", T0)
            f.Branch("insert into Refund_Detail (Refund_DtlID, Refund_MstId, RefundQty, RefundUnitPrice, RefundProductCode, RefundProductDescription, RefundLinePrice, RefundLineVat, RefundUnit, Refund_VatPercentage) values (1, 1, 1, 20, 'P1', 'Boot', 20, 4, 'Each', 20)")
            f.Branch("insert into Refund_Detail (Refund_DtlID, Refund_MstId, RefundQty, RefundUnitPrice, RefundProductCode, RefundProductDescription, RefundLinePrice, RefundLineVat, RefundUnit, Refund_VatPercentage, CostPrice) values (2, 2, 1, 5, 'P2', 'Lace', 5, 1, 'Each', 20, 2)")
            ' Master and detail are separate jobs, each with its own button and its own
            ' BranchUploadStatus row, and both are clicked here.
            Fixture.Click(f.Form.cmdExportRefundMaster)
            Fixture.Click(f.Form.cmdExportRefundDetail)
            Check.Equal("1|5|20|B01;2|0|5|B01", f.HORows("select RefundID, Sales_OrderID, RefundAmount, Br_Code from Refund_Mst order by RefundID"), "refunds")
            Check.Equal("1|P1|0;2|P2|2", f.HORows("select Refund_DtlID, RefundProductCode, CostPrice from Refund_Detail order by Refund_DtlID"), "refund lines")
            ' Two subqueries return both flagged counts in a single row, so "2|2" means both
            ' refund masters and both refund lines were flagged.
            Check.Equal("2|2", f.BranchRows("select (select count(*) from Refund_Mst where Transferred=1), (select count(*) from Refund_Detail where Transferred=1)"), "flagged")
            Check.Equal(1, f.Status("Refund_Mst"), "status")
            Check.Equal(1, f.Status("Refund_Detail"), "detail status")
            f.NoErrors()
        End Using
    End Sub

    Public Sub TestExportPaymentDetails()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into Payment_Details (Payment_Id, Sales_OrderID, PaymentType, Payment_Amount, Payment_Date, TillNo, PaymentFor) values (1, 1, 'Cash', 100, @p0, 'T1', 'Sale')", T0)
            f.Branch("insert into Payment_Details (Payment_Id, PaymentType, Payment_Amount, Payment_Date, TillNo, ExchangeRate) values (2, 'Card', 20, @p0, 'T1', 1.25)", T0)
            Fixture.Click(f.Form.cmdExportPaymentDetails)
            Check.Equal("1|Cash|100|Sale|B01;2|Card|20||B01", f.HORows("select Payment_Id, PaymentType, Payment_Amount, PaymentFor, Br_Code from Payment_Details order by Payment_Id"), "payments")
            Check.Equal(1.25, f.HOValue("select ExchangeRate from Payment_Details where Payment_Id=2"), "exchange rate")
            Check.Equal(2, f.BranchValue("select count(*) from Payment_Details where Transferred=1"), "flagged")
            Check.Equal(1, f.Status("Payment_Details"), "status")
            f.NoErrors()
        End Using
    End Sub

    Public Sub TestExportEndOfDayBalancing()
        Using f As New Fixture
            f.Load()
            For id As Integer = 1 To 2
                ' The insert is positional, so its values must follow the table's column order;
                ' each master gets id 1 or 2 and is dated T0 plus id days.
                f.Branch("insert into EndDay_BalancingMst values (@p0, 'T1', 'X', @p1, 'X', 0, 500, null, 400, 10, 5, 0, 100, 300, 200, 250, 50, 0, 0, 0, 0, null, null)", id, T0.AddDays(id))
                ' Both detail rows belong to master 1, and each uses its id as its quantity, which
                ' gives the "1|1" and "2|2" pairs checked below.
                f.Branch("insert into EndDay_Balancingdtl (EndOfDay_DtlID, EndOfDay_MstID, DenominationValue, Quantity, DenominationText) values (@p0, 1, 20, @p0, '20 pound')", id)
            Next
            Fixture.Click(f.Form.cmdExportEndOfDayBalancingMaster)
            Fixture.Click(f.Form.cmdExportEndOfDayDetail)
            Check.Equal("1|500|B01;2|500|B01", f.HORows("select DailyBalancingId, TotalAmount, Br_Code from EndDay_BalancingMst order by DailyBalancingId"), "end of day")
            Check.Equal("1|1|20 pound;2|2|20 pound", f.HORows("select EndOfDay_DtlID, Quantity, DenominationText from EndDay_Balancingdtl order by EndOfDay_DtlID"), "end of day lines")
            Check.Equal("2|2", f.BranchRows("select (select count(*) from EndDay_BalancingMst where Transferred=1), (select count(*) from EndDay_Balancingdtl where Transferred=1)"), "flagged")
            Check.Equal(1, f.Status("End Of Day Balancing Master"), "status")
            Check.Equal(1, f.Status("End Of Day Detail"), "detail status")
            f.NoErrors()
        End Using
    End Sub

    Public Sub TestExportStockTransfer()
        Using f As New Fixture
            f.Load()
            For Each code As String In New String() {"P1", "P2"}
                ' Two external lines, both with ExternalBranch 1 and both going to B02, share
                ' movement code 5; the line added after them is internal, with ExternalBranch 0.
                f.Branch("insert into ProductMovement_Dtl (ProductMovementCode, FromLocation, ToLocation, CentralProductCode, ReasonForMovement, MovedDateTime, Quantity, Br_Code, ExternalBranch, ServiceLocation, CostPrice, Transferred) values (5, 'SF', 'B02', @p0, 'Stock', @p1, 3, 'B01', 1, 0, 30, 0)", code, T0)
            Next
            f.Branch("insert into ProductMovement_Dtl (ProductMovementCode, FromLocation, ToLocation, CentralProductCode, MovedDateTime, Quantity, Br_Code, ExternalBranch, Transferred) values (6, 'SF', 'BACK', 'P3', @p0, 1, 'B01', 0, 0)", T0)
            Fixture.Click(f.Form.cmdExportStockTransfer)
            ' The two lines of code 5 give one header at head office, and the internal movement
            ' with code 6 gives none.
            Check.Equal("5|B01", f.HORows("select ProductMovementCode, Br_Code from ProductMovement_Mst"), "movement header")
            ' The lines arrive at head office with Transferred False, the state that SyncTests
            ' stages for an incoming transfer, so the receiving branch can still take them.
            Check.Equal("P1|B02|False;P2|B02|False", f.HORows("select CentralProductCode, ToLocation, Transferred from ProductMovement_Dtl order by CentralProductCode"), "movement lines")
            ' Rows are ordered by detail id, so the two external lines read True and the internal
            ' one stays False.
            Check.Equal("True;True;False", f.BranchRows("select Transferred from ProductMovement_Dtl order by ProductMovementDetailID"), "external lines flagged")
            Check.Equal(1, f.Status("Stock Transfer"), "status")
            ' A second click finds no unflagged external lines, so head office still holds only
            ' two.
            Fixture.Click(f.Form.cmdExportStockTransfer)
            Check.Equal(2, f.HOValue("select count(*) from ProductMovement_Dtl"), "not sent twice")
            f.NoErrors()
        End Using
    End Sub

    Public Sub TestExportReorderProducts()
        Using f As New Fixture
            f.Load()
            ' P1 has 2 in stock against a reorder level of 5, P2 has 10 against 5, and P3 has no
            ' stock rows against 4; the expected list holds P1 with 2 and P3 with 0, but not P2.
            f.Branch("insert into Product_Master (Central_Product_Code, Product_Name, ReOrder_Level) values ('P1', 'Low', 5)")
            f.Branch("insert into Product_Master (Central_Product_Code, Product_Name, ReOrder_Level) values ('P2', 'Enough', 5)")
            f.Branch("insert into Product_Master (Central_Product_Code, Product_Name, ReOrder_Level) values ('P3', 'None', 4)")
            f.Branch("insert into Stock_Transactions (CentralProductCode, TransactionType, Quantity) values ('P1', 'Stock In', 2)")
            f.Branch("insert into Stock_Transactions (CentralProductCode, TransactionType, Quantity) values ('P2', 'Stock In', 10)")
            ' Head office's newest UploadID is 7, for another branch, so this upload is expected
            ' to take the next number, 8.
            f.HO("insert into Reorder_Products (UploadID, Central_Product_Code, Br_Code) values (7, 'X', 'B09')")
            Fixture.Click(f.Form.cmdReorderProducts)
            Check.Equal("8|P1|2|5;8|P3|0|4", f.HORows("select UploadID, Central_Product_Code, Physical_Qty, ReOrder_Level from Reorder_Products where Br_Code='B01' order by Central_Product_Code"), "reorder list")
            Check.Equal(1, f.Status("Reorder Products"), "status")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>Only transactions after head office's newest for this branch go (also TEST IMPORT).</summary>
    Public Sub TestExportStockHistoryNewerOnly()
        Using f As New Fixture
            f.Load()
            For i As Integer = 1 To 3
                ' The three sales are dated T0 plus 1, 2 and 3 hours, with quantities -1, -2 and
                ' -3.
                f.Branch("insert into Stock_Transactions (CentralProductCode, TransactionType, TransactionDate, Quantity, CostPrice, ServiceLocation) values ('P1', 'Sale', @p0, @p1, 5, 1)", T0.AddHours(i), -i)
            Next
            ' For B01, head office's newest TransactionID is 1, so only branch transactions 2 and
            ' 3 go; the ID 9 that belongs to B02 plays no part.
            f.HO("insert into Branch_Stock_Transactions (TransactionID, CentralProductCode, Br_Code) values (1, 'P1', 'B01')")
            f.HO("insert into Branch_Stock_Transactions (TransactionID, CentralProductCode, Br_Code) values (9, 'P1', 'B02')")
            Fixture.Click(f.Form.Button1)
            ' The "1|" entry is the existing head office row, which has no quantity, so the
            ' branch's first transaction was not sent over it.
            Check.Equal("1|;2|-2;3|-3", f.HORows("select TransactionID, Quantity from Branch_Stock_Transactions where Br_Code='B01' order by TransactionID"), "history")
            ' ServiceLocation was inserted as 1 and must still read True at head office.
            Check.Equal(True, f.HOValue("select ServiceLocation from Branch_Stock_Transactions where TransactionID=3"), "flags kept")
            Check.Equal(1, f.Status("Stock History"), "status")
            f.NoErrors()
            ' The extra transaction gives only a product, a type and a quantity; the second run is
            ' expected to fail and leave a Status 0 row for Stock History.
            f.Branch("insert into Stock_Transactions (CentralProductCode, TransactionType, Quantity) values ('P1', 'Sale', 1)")
            Fixture.Click(f.Form.Button1)
            Check.Equal(1, f.BranchValue("select count(*) from BranchUploadStatus where TableName='Stock History' and Status=0"), "a failed run is not marked done")
        End Using
    End Sub

    Public Sub TestExportEmployeeWorkingHours()
        Using f As New Fixture
            f.Load()
            ' The positional insert links user U1 to a name, which head office is expected to
            ' receive as UserName.
            f.Branch("insert into User_Logins values ('U1', 'Ann')")
            f.Branch("insert into User_ClockIn_ClockOut (ClockedID, UserCode, ClockedIn, ClockedInDateTime, ClockedOut, ClockedOutDateTime, Pay, SalaryType) values (1, 'U1', 1, @p0, 1, @p1, 60, 'Hourly')", T0, T0.AddHours(8))
            ' A shift with a clock-in but no clock-out is still sent, and is expected with
            ' ClockedOut 0 and Pay 0.
            f.Branch("insert into User_ClockIn_ClockOut (ClockedID, UserCode, ClockedIn, ClockedInDateTime, SalaryType) values (2, 'U1', 1, @p0, 'Hourly')", T0.AddDays(1))
            Fixture.Click(f.Form.cmdEmployeeWorkingHours)
            Check.Equal("1|Ann|1|60|B01;2|Ann|0|0|B01", f.HORows("select ClockedID, UserName, ClockedOut, Pay, Br_Code from Branch_ClockIn_ClockOut order by ClockedID"), "hours")
            Check.Equal(T0.AddHours(8), f.HOValue("select ClockedOutDateTime from Branch_ClockIn_ClockOut where ClockedID=1"), "clock out time")
            Check.Equal(2, f.BranchValue("select count(*) from User_ClockIn_ClockOut where Transferred=1"), "flagged")
            Check.Equal(1, f.Status("Employee Working Hours"), "status")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>Orders and lines are flagged only when head office answers an empty @error.</summary>
    Public Sub TestExportPurchaseOrdersFlagsOnlyAccepted()
        Using f As New Fixture
            f.Load()
            ' Only supplier S1 exists at head office, so order B01/1 is accepted and order B01/2,
            ' whose supplier is NOPE, is rejected.
            f.HO("insert into Supplier_Details (Supplier_Code, Supplier_Name) values ('S1', 'Acme')")
            f.Branch("insert into Purchase_Orders (PUR_ORDER_CODE, ORDER_DATE, SUPPLIER_CODE, IS_DELETED, STATUS, BRANCHCODE, MODIFIEDDATETIME, ExchangeRate, BranchPurchase_FromHO, TotalInc_VAT, Br_Code) values ('B01/1', @p0, 'S1', 'N', 'Open', 'B01', @p0, 1, 1, 120, 'B01')", T0)
            ' The note's apostrophe is doubled in the SQL literal; it is expected to reach head
            ' office intact, so the upload must not break on quotes.
            f.Branch("update Purchase_Orders set NOTES='Ann''s order'")
            f.Branch("insert into Purchase_Orders (PUR_ORDER_CODE, ORDER_DATE, SUPPLIER_CODE, MODIFIEDDATETIME, Br_Code) values ('B01/2', @p0, 'NOPE', @p0, 'B01')", T0)
            f.Branch("insert into Purchase_Order_Details (PUR_ORDER_CODE, CentralProductCode, COST_PER_UOP, QTY_IN_UOP, TOTAL_COST, ModifiedDate) values ('B01/1', 'P1', 10, 12, 120, @p0)", T0)
            f.Branch("insert into Purchase_Order_Details (PUR_ORDER_CODE, CentralProductCode, COST_PER_UOP, QTY_IN_UOP, TOTAL_COST, ModifiedDate) values ('B01/2', 'P2', 1, 1, 1, @p0)", T0)
            Fixture.Click(f.Form.cmdExportPOS)
            Check.Equal("B01/1|S1|120|True|B01|Ann's order", f.HORows("select PUR_ORDER_CODE, SUPPLIER_CODE, TotalInc_VAT, BranchPurchase_FromHO, Br_Code, NOTES from Purchase_Orders"), "accepted order")
            Check.Equal("B01/1|P1|12", f.HORows("select PUR_ORDER_CODE, CentralProductCode, QTY_IN_UOP from Purchase_Order_Details"), "accepted line")
            ' The rejected order and its line keep a null Transferred, which shows as an empty
            ' value after the bar.
            Check.Equal("B01/1|True;B01/2|", f.BranchRows("select PUR_ORDER_CODE, Transferred from Purchase_Orders order by PUR_ORDER_CODE"), "orders flagged")
            Check.Equal("B01/1|True;B01/2|", f.BranchRows("select PUR_ORDER_CODE, Transferred from Purchase_Order_Details order by PUR_ORDER_CODE"), "lines flagged")
            f.NoErrors()
        End Using
    End Sub

    Public Sub TestExportAndImportCreditNotes()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into Branches_List values (1, 'B01', 'Leeds', 1)")
            f.Branch("insert into Branches_List values (2, 'B02', 'York', 1)")
            f.Branch("insert into CreditNote values ('CN1', 10, @p0, 0, 0, @p0, @p0, 0, 'B01', 5, null)", T0)
            ' CN2 exists only at the branch, with a 1 in its fifth value, B02 in its last, and a
            ' seventh value two hours after T0.
            f.Branch("insert into CreditNote values ('CN2', 15, @p0, 0, 1, @p0, @p1, 0, 'B01', 6, 'B02')", T0, T0.AddHours(2))
            ' Head office's copy of CN1 differs only in its seventh value, one minute before T0;
            ' CN9 exists only at head office and belongs to B02.
            f.HO("insert into CreditNote values ('CN1', 10, @p0, 0, 0, @p0, @p1, 0, 'B01', 5, null)", T0, T0.AddMinutes(-1))
            f.HO("insert into CreditNote values ('CN9', 40, @p0, 0, 0, @p0, @p0, 1, 'B02', 9, null)", T0)
            Fixture.Click(f.Form.cmdExportNImportCreditNotes)
            ' After one click both sides must hold CN1, CN2 and CN9, so the job both uploads the
            ' branch's notes and downloads the notes it lacks.
            Check.Equal("CN1|10|B01;CN2|15|B01;CN9|40|B02", f.HORows("select CreditNoteID, CreditValue, Br_Code from CreditNote order by CreditNoteID"), "head office notes")
            Check.Equal("CN1|B01;CN2|B01;CN9|B02", f.BranchRows("select CreditNoteID, Br_Code from CreditNote order by CreditNoteID"), "branch notes")
            Check.Equal(True, f.HOValue("select Picked from CreditNote where CreditNoteID='CN2'"), "picked flag")
            Check.Equal(1, f.Status("Credit Notes"), "status")
            f.NoErrors()
        End Using
    End Sub
End Class

' Jobs 22, 31 and 36: stock figures through the head office stock web service.
Public Class StockTests
    ''' <summary>A branch with stock on hand of two products posts it with its button.</summary>
    Private Shared Sub PostStock(ByVal branch As String, ByVal a As Integer, ByVal b As Integer)
        ' Each call builds a fixture with a fresh branch database, so the only stock posted is
        ' what the two Stock_Transactions inserts below give PA and PB.
        Using f As New Fixture(branch)
            f.Load()
            f.Branch("insert into Product_Master (Central_Product_Code, Product_Description, Cost_Price, Vat_Percentage) values ('PA', 'Boot', 20, 20)")
            f.Branch("insert into Product_Master (Central_Product_Code, Product_Description, Cost_Price, Vat_Percentage) values ('PB', 'Lace', 1, 20)")
            ' Only PA gets a price list row, yet the tests expect stock for both products to be
            ' posted, so a price is not needed for a product to be sent.
            f.Branch("insert into Product_Qty_PriceList (Product_Qty_Id, CentralProductCode, Price, Is_Deleted) values (1, 'PA', 45, 'N')")
            f.Branch("insert into Stock_Transactions (CentralProductCode, Quantity) values ('PA', @p0)", a)
            f.Branch("insert into Stock_Transactions (CentralProductCode, Quantity) values ('PB', @p0)", b)
            Fixture.Click(f.Form.cmdExportStockValuation)
            ' Status is the max Status of the "Stock Valuation" rows, so 1 means the run that the
            ' button started was recorded as finished.
            Check.Equal(1, f.Status("Stock Valuation"), "status")
            f.NoErrors()
        End Using
    End Sub

    Private Shared Function Posted(ByVal branch As String) As String
        Dim ws As New WebReference.ObsatiaStockService
        ws.Url = FTP
        Dim rows As New List(Of String)
        ' The empty filter keeps every row and the sort by CentralProductCode fixes the order, so
        ' a post of 7 and 3 for S1 reads "S1|PA|7;S1|PB|3".
        For Each row As DataRow In ws.getStock_bybranch(branch).Tables(0).Select("", "CentralProductCode")
            rows.Add(row("br_code") & "|" & row("CentralProductCode") & "|" & row("BranchStock"))
        Next
        Return String.Join(";", rows)
    End Function

    Public Sub TestExportStockValuationPostsStockOnHand()
        PostStock("S1", 7, 3)
        Check.Equal("S1|PA|7;S1|PB|3", Posted("S1"), "posted stock")
        ' The second post gives PB zero stock; the expected "S1|PA|5" shows the earlier PB row was
        ' replaced, not kept, and that a zero quantity is left out.
        PostStock("S1", 5, 0)
        Check.Equal("S1|PA|5", Posted("S1"), "a new post replaces the old, products without stock left out")
    End Sub

    Public Sub TestImportStocksWSBringsOtherBranches()
        PostStock("S3", 4, 9)
        Using f As New Fixture("S2")
            f.Load()
            ' A stale S3 row with quantity 1 is arranged first; the import must replace it with
            ' the posted 4 and 9 rather than add rows beside it.
            f.Branch("insert into BranchStocks values ('S3', 'PA', 1)")
            Fixture.Click(f.Form.cmdImportBranchStocks_WS)
            Check.Equal("S3|PA|4;S3|PB|9", f.BranchRows("select Br_Code, CentralProductCode, BranchStock from BranchStocks where Br_Code='S3' order by CentralProductCode"), "other branch's stock")
            Check.Equal(1, f.Status("Branch Stock"), "status")
            f.NoErrors()
            ' FTP holds the service URL shared by every test, so it is pointed at an unreachable
            ' address for one click and restored straight after.
            Dim url As String = FTP
            FTP = "http://127.0.0.1:1/StockService.asmx"
            Fixture.Click(f.Form.cmdImportBranchStocks_WS)
            FTP = url
            ' Max(Status) would still read 1 from the first run, so the check counts Status=0 rows
            ' instead.
            Check.Equal(1, f.BranchValue("select count(*) from BranchUploadStatus where TableName='Branch Stock' and Status=0"), "a run without the service is not marked done")
        End Using
    End Sub

    Public Sub TestImportAllStocksZeroesAndRefillsActiveBranches()
        PostStock("S5", 6, 0)
        Using f As New Fixture("S4")
            f.Load()
            ' S5 is listed with a last value of 1 and S6 with 0; the expected rows show S5
            ' refreshed and S6's stale stock of 2 left untouched.
            f.Branch("insert into Branches_List values (1, 'S5', 'Active', 1)")
            f.Branch("insert into Branches_List values (2, 'S6', 'Closed', 0)")
            f.Branch("insert into BranchStocks values ('S5', 'PB', 8)")
            f.Branch("insert into BranchStocks values ('S6', 'PA', 2)")
            Fixture.Click(f.Form.cmdImportotherbranchstocks)
            ' S5's PB goes from 8 to 0 even though PB was never posted, because it posted zero
            ' stock; so the active branch's rows are zeroed before the posted PA of 6 is filled
            ' in.
            Check.Equal("S5|PA|6;S5|PB|0;S6|PA|2", f.BranchRows("select Br_Code, CentralProductCode, BranchStock from BranchStocks order by Br_Code, CentralProductCode"), "branch stock")
            Check.Equal(1, f.Status("Branch Stock"), "status")
            f.NoErrors()
        End Using
    End Sub
End Class

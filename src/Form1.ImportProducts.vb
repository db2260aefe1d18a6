Imports System.Data.SqlClient
Imports ADODB

Partial Public Class Form1
    Inherits System.Windows.Forms.Form
#Region "Products"
    ''' <summary>
    ''' Copies Product_Master from head office in pages. Each call fetches at most 500 rows beyond
    ''' those in the starting minute, applies them with Sp_Add_ModifyProduct and copies any product
    ''' image. It calls itself again while more rows remain than the page held.
    ''' </summary>
    Private Sub LoadProductsOnly()

        modIntegrator.OpenSQLConnection()

        ' Null times are raised to the 1900 floor so that max() and the >= filter below take those
        ' rows into account.
        modIntegrator.conn.Execute("Update Product_Master set ModifiedDateTime='01/01/1900' where ModifiedDateTime is Null")
        Me.Enabled = False

        Dim NewID As Decimal
        Dim Tag As String
        Dim existingRow As DataRow
        ' Every round, recursive ones included, fetches an id here and marks it done at the end
        ' when that round finishes without an exception.
        NewID = modIntegrator.GetMaxID_Upload("Products Master")
        Try
            Dim FromDate As DateTime
            Dim rsMaxDate As New ADODB.Recordset
            Dim rsTemp As New ADODB.Recordset
            Dim rsUpdate As New ADODB.Recordset

            ' If the table is empty, isNull returns the 1900 floor, so a row comes back and
            ' FromDate is set.
            rsMaxDate = modIntegrator.FetchRs("Select isNull(max(ModifiedDateTime),'01/01/1900') as MaxTime from Product_Master")
            If Not rsMaxDate.EOF Then
                FromDate = rsMaxDate.Fields(0).Value
            End If
            rsMaxDate.Close()

            Dim dtCount As DataTable
            ' TCount counts the head-office rows at or after FromDate and decides between one full
            ' fetch and a Top page.
            dtCount = modIntegrator.Loaddatatable("Select count(*) from Product_Master where ModifiedDateTime>='" & modIntegrator.FormatDateAlongTime(FromDate) & "'", GHO_Sqlstring)
            Dim TCount As Integer = Convert.ToInt32(modIntegrator.GetDecimalValue(dtCount.Rows(0)(0)))
            ' A page starts with every row in FromDate's minute, already copied or not, and takes
            ' 500 after them, so a page always moves on however many rows share one time.
            Dim TSame As Integer = ExecuteScalarWithParameters("Select count(*) from Product_Master where ModifiedDateTime>=@p0 and ModifiedDateTime<@p1", sqlConn_HO, CDate(modIntegrator.FormatDateAlongTime(FromDate)), CDate(modIntegrator.FormatDateAlongTime(FromDate)).AddMinutes(1))
            Dim dtProductMaster As DataTable

            ' Worked example: with TCount 1200 and TSame 3, 1200 > 503, so Top 503 rows load and
            ' another round follows. With TCount 400 no Top is added and everything remaining
            ' loads at once. Ordering by ModifiedDateTime makes Top take the oldest rows.
            dtProductMaster = modIntegrator.Loaddatatable("Select " & IIf(TCount > 500 + TSame, " Top " & (500 + TSame) & " ", "") & "  Central_Product_Code,Product_Name,Product_Description,Category_ID1," & _
                                                          "Category_ID2,isnull(Cost_Price,0) as Cost_Price,isnull(Stock_Max_Level,0) as Stock_Max_Level,isnull(ReOrder_Level,0) as ReOrder_Level," & _
                                                          "isnull(Catalogue_PageNumber,'') as Catalogue_PageNumber,isnull(Catalogue_Description,'') as Catalogue_Description," & _
                                                          "UnitOfSale,NonStockableItem,NotToReOrdered,isnull(PopUpNotes,'') as PopUpNotes,Is_Deleted,isnull(CreatedDateTime,'01/01/1900') " & _
                                                          "as CreatedDateTime,  ModifiedDateTime,Vat_Percentage,isnull(Weight,'') as weight,isnull(Dimension,'') as Dimension,isNull(MainProductCode,'') as MainProductCode,isnull(Fitting,'') as Fitting,isnull(ProductSize,'') as ProductSize,isnull(ProductColor,'')" & _
                                                          " as ProductColor,isnull(MainProductDescription,'') as MainProductDescription,isnull(SubCategoryID,0) as  SubCategoryID,'" & modIntegrator.gBranchCode & "' as BranchCode,'0001' as CreatedBy,'0001'" & _
                                                          " as ModifiedBy,SizeID,ColorID,SupplierStyle,SeasonID,SizeScaleID from Product_Master where ModifiedDateTime>='" & modIntegrator.FormatDateAlongTime(FromDate) & "' order by ModifiedDateTime", GHO_Sqlstring)
            dtCount.Dispose()
            Dim ProdCatID2, ProdSubCat As Integer
            For i As Integer = 0 To dtProductMaster.Rows.Count - 1
                existingRow = dtProductMaster.Rows(i)
                Tag = existingRow("Central_Product_Code")

                ' A zero Category_ID2 or SubCategoryID is sent as 99999, so 0 becomes 99999 and 14
                ' stays 14. The test goes through GetDecimalValue, so how that reads a Null
                ' decides whether a Null is replaced too.
                If modIntegrator.GetDecimalValue(existingRow("Category_ID2")) = 0 Then
                    ProdCatID2 = 99999

                Else
                    ProdCatID2 = existingRow("Category_ID2")
                End If
                If modIntegrator.GetDecimalValue(existingRow("SubCategoryID")) = 0 Then
                    ProdSubCat = 99999
                Else
                    ProdSubCat = existingRow("SubCategoryID")
                End If

                ' BranchCode, CreatedBy and ModifiedBy arrive from the query as constants, so
                ' every row is written for this branch with user '0001'.
                modIntegrator.ExcuteQry_SqlConn_Scalar("Sp_Add_ModifyProduct '" & modIntegrator.FixQuotes(existingRow("Central_Product_Code")) & "','" & modIntegrator.FixQuotes(existingRow("Product_Name")) & "','" & modIntegrator.FixQuotes(existingRow("Product_Description")) & "'," & _
                                                       existingRow("Category_ID1") & "," & ProdCatID2 & "," & _
                                                       existingRow("Cost_Price") & "," & existingRow("Stock_Max_Level") & "," & existingRow("ReOrder_Level") & ",'" & modIntegrator.FixQuotes(existingRow("Catalogue_PageNumber")) & "','" & modIntegrator.FixQuotes(existingRow("Catalogue_Description")) & "'," & _
                                                           existingRow("UnitOfSale") & ",'" & existingRow("NonStockableItem") & "','" & existingRow("NotToReOrdered") & "','" & modIntegrator.FixQuotes(existingRow("PopUpNotes")) & "','" & existingRow("Is_Deleted") & "','" & modIntegrator.FormatDateAlongTime(existingRow("CreatedDateTime")) & "','" & modIntegrator.FormatDateAlongTime(existingRow("ModifiedDateTime")) & "'," & _
                                                           existingRow("Vat_Percentage") & "," & existingRow("Weight") & ",'" & modIntegrator.FixQuotes(existingRow("Dimension")) & "','" & modIntegrator.FixQuotes(existingRow("MainProductCode")) & "','" & modIntegrator.FixQuotes(existingRow("Fitting")) & "','" & modIntegrator.FixQuotes(existingRow("ProductSize")) & "','" & modIntegrator.FixQuotes(existingRow("ProductColor")) & "','" & modIntegrator.FixQuotes(existingRow("MainProductDescription")) & "'," & ProdSubCat & ",'" & existingRow("BranchCode") & "','" & existingRow("CreatedBy") & "','" & existingRow("ModifiedBy") & "'," & _
                                                           existingRow("SizeID") & "," & existingRow("ColorID") & ",'" & modIntegrator.FixQuotes(existingRow("SupplierStyle")) & "'," & existingRow("SeasonID") & "," & existingRow("SizeScaleID") & "", sqlConn)
                ' rsTemp and rsUpdate are single Recordset objects reused for each row. rsTemp is
                ' closed outside the If so that the next Open does not hit an already open
                ' recordset. Only the first head-office image row and the first local row with
                ' that MainProductCode take part.
                rsTemp.Open("Select Prod_Image from Product_Master where MainProductCode='" & modIntegrator.FixQuotes(existingRow("MainProductCode")) & "'", conn_HO, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not rsTemp.EOF AndAlso Not IsDBNull(rsTemp.Fields("Prod_Image").Value) Then
                    rsUpdate = modIntegrator.FetchRs("Select Prod_Image from Product_master where MainProductCode='" & modIntegrator.FixQuotes(existingRow("MainProductCode")) & "'")
                    If Not rsUpdate.EOF Then
                        rsUpdate.Fields("Prod_Image").Value = CType(rsTemp.Fields("Prod_Image").Value, Byte())
                        rsUpdate.Update()
                    End If
                    rsUpdate.Close()
                End If
                rsTemp.Close()

            Next
            dtProductMaster.Dispose()
            ' The next round re-reads the local maximum ModifiedDateTime to choose its start, so
            ' paging moves forward through recursion rather than a loop. The last round is the one
            ' whose remaining count fits in a single page.
            If TCount > 500 + TSame Then
                LoadProductsOnly()
            End If

        Catch ex As Exception
            ' Tag holds the last product code reached, so the log names the failing row. A failure
            ' in a nested round is caught and logged there, and the outer rounds then carry on to
            ' their own status update.
            WriteErrorLog(Err.Description & " At " & Tag, "cmdImportProducts_Click")
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try

        ' With recursion the innermost successful round marks its id first, then each outer round
        ' marks its own.
        modIntegrator.conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & NewID)
        Me.Enabled = True
    End Sub

    Private Sub cmdImportProducts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportProducts.Click
        LoadProductsOnly()

    End Sub

    ''' <summary>
    ''' A price import that also sends each row's Stock_Max_Level and ReOrder_Level, to
    ''' Sp_Add_ModifyPrice_Stocks. It otherwise follows the same steps as cmdImportPrices_Click:
    ''' Null times are floored, rows are fetched incrementally from the local maximum, and the
    ''' import retries on a missing product.
    ''' </summary>
    Private Sub ImportPricewithstock()
        modIntegrator.OpenSQLConnection()

        modIntegrator.conn.Execute("Update Product_Qty_PriceList set ModifiedDateTime='01/01/1900' where ModifiedDateTime is Null")
        Me.Enabled = False

        Dim NewID As Decimal
        Dim ProductCode As String
        Dim strCmd As String
        NewID = modIntegrator.GetMaxID_Upload("Products_Qty_PriceList")
        Try
            Dim FromDate As DateTime
            Dim strsql As String

            Dim rsMaxDate As New ADODB.Recordset

            rsMaxDate = modIntegrator.FetchRs("Select isNull(max(ModifiedDateTime),'01/01/1900') as MaxTime from Product_Qty_PriceList")
            If Not rsMaxDate.EOF Then
                FromDate = rsMaxDate.Fields(0).Value
            End If
            rsMaxDate.Close()

            Dim dtPrices As DataTable
            strsql = "Select Product_Qty_Id,CentralProductCode,Number_Of_Items,isNull(Price,0) as Price,isnull(Is_Deleted,'N') AS Is_Deleted,isnull(WarehousePrice,0) as WarehousePrice," & _
                     "isnull(MailOrderPrice,0) as MailOrderPrice,isnull(WebPrice,0) as WebPrice,isnull(CreatedDateTime,'01/01/1900') as CreatedDateTime,  ModifiedDateTime,Stock_Max_Level,ReOrder_Level from" & _
                     " Product_Qty_PriceList_Branch where CentralProductCode<>'' and Br_Code='" & modIntegrator.gBranchCode & "' and " & _
                     "ModifiedDateTime>='" & modIntegrator.FormatDateAlongTime(FromDate) & "' and CentralProductCode in (Select Distinct Central_Product_Code from Product_Master)  order by ModifiedDateTime "

            dtPrices = modIntegrator.Loaddatatable(strsql, GHO_Sqlstring)
            For i As Integer = 0 To dtPrices.Rows.Count - 1
                ProductCode = dtPrices.Rows(i)("CentralProductCode")
                ' Stock levels go through GetDecimalValue because the query applies no isNull to
                ' them. strCmd lives outside the loop so that the failing command can be logged.
                strCmd = "Sp_Add_ModifyPrice_Stocks " & modIntegrator.FixQuotes(dtPrices.Rows(i)("Product_Qty_Id")) & ",'" & modIntegrator.FixQuotes(dtPrices.Rows(i)("CentralProductCode")) & "'," & modIntegrator.FixQuotes(dtPrices.Rows(i)("Number_Of_Items")) & "," & modIntegrator.FixQuotes(dtPrices.Rows(i)("Price")) & ",'0001','" & modIntegrator.FormatDateAlongTime(dtPrices.Rows(i)("CreatedDateTime")) & "','0001','" & modIntegrator.FormatDateAlongTime(dtPrices.Rows(i)("ModifiedDateTime")) & _
                   "','" & modIntegrator.FixQuotes(dtPrices.Rows(i)("Is_Deleted")) & "'," & dtPrices.Rows(i)("WarehousePrice") & "," & dtPrices.Rows(i)("MailOrderPrice") & "," & dtPrices.Rows(i)("WebPrice") & ",'" & modIntegrator.gBranchCode & "'," & modIntegrator.GetDecimalValue(dtPrices.Rows(i)("Stock_Max_Level")) & "," & modIntegrator.GetDecimalValue(dtPrices.Rows(i)("ReOrder_Level"))
                modIntegrator.ExcuteQry_SqlConn_Scalar(strCmd, sqlConn)
            Next
            dtPrices.Dispose()
        Catch ex As Exception
            ' As in the click handler, the rerun is followed by Exit Sub, so only the nested run
            ' marks its status id.
            If Err.Number = -2147217887 AndAlso LoadMissingProduct(ProductCode) Then
                ImportPricewithstock()
                Exit Sub
            End If

            WriteErrorLog(strCmd, "prices")

            WriteErrorLog(Err.Description & " At " & ProductCode, "ImportPricewithstock")
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        modIntegrator.conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & NewID)

        Me.Enabled = True
    End Sub
#End Region

End Class

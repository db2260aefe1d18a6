Option Strict Off
Option Explicit On

Imports ADODB
Imports System
Imports Microsoft.Win32
Imports System.Data
Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies this branch's price rows from the head-office price list into Product_Qty_PriceList,
    ''' one Sp_Add_ModifyPrice call per row. Only rows modified at or after the newest local
    ''' ModifiedDateTime are fetched. The form stays disabled during the run and is re-enabled on
    ''' every exit path.
    ''' </summary>
    Private Sub cmdImportPrices_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportPrices.Click
        Dim ProductCode, ErrStr As String
        Dim id As Decimal
        Dim dtTmp As DataTable
        Dim i As Integer
        Dim dtModifiedDt As Date
        OpenSQLConnection()
        Dim strQry As String
        ' Null modification times are raised to the 1900 floor first, because a Null never counts
        ' in max() or passes the >= filter, so without this the local maximum would ignore those
        ' rows.
        strQry = "Update Product_Qty_PriceList set ModifiedDateTime='01/01/1900' where ModifiedDateTime is Null"
        conn.Execute(strQry)
        Me.Enabled = False

        ' This id names the BranchUploadStatus row that is marked with Status=1 at the end, and
        ' only when no exception escapes the import.
        id = GetMaxID_Upload("Products_Qty_PriceList")

        Try


            Dim rs1 As ADODB.Recordset

            ' An empty local table gives the 1900 floor here, so a first run fetches every
            ' matching head-office row for the branch.
            rs1 = FetchRs("Select isNull(max(ModifiedDateTime),'01/01/1900') as MaxTime from Product_Qty_PriceList")
            If rs1.EOF = False Then
                dtModifiedDt = rs1.Fields(0).Value
            End If
            rs1.Close()

            Dim strSql As String
            ' Using >= re-fetches rows that carry exactly the newest local time, so rows sharing
            ' that time are not skipped. Rows come oldest first, and the subquery keeps only
            ' product codes present in Product_Master of the same source database.
            strSql = "Select Product_Qty_Id,CentralProductCode,Number_Of_Items,isNull(Price,0) as Price,isnull(Is_Deleted,'N') AS Is_Deleted,isnull(WarehousePrice,0) as WarehousePrice,isnull(MailOrderPrice,0) as MailOrderPrice,isnull(WebPrice,0) as WebPrice,isnull(CreatedDateTime,'01/01/1900') as CreatedDateTime, " & _
            " ModifiedDateTime from Product_Qty_PriceList_Branch where CentralProductCode<>'' and Br_Code='" & gBranchCode & "'" & _
             " and ModifiedDateTime>='" & FormatDateAlongTime(dtModifiedDt) & "' and CentralProductCode in (Select Distinct Central_Product_Code from Product_Master) " & _
             " order by ModifiedDateTime "

            dtTmp = Loaddatatable(strSql, GHO_Sqlstring)
            For i = 0 To dtTmp.Rows.Count - 1

                ProductCode = dtTmp.Rows(i)("CentralProductCode")
                ' ErrStr is declared outside the loop so that the catch block can log the exact
                ' command that was being built or run when a row failed. '0001' is passed as both
                ' the creating and the modifying user.
                ErrStr = "Sp_Add_ModifyPrice " & FixQuotes(dtTmp.Rows(i)("Product_Qty_Id")) & ",'" & FixQuotes(dtTmp.Rows(i)("CentralProductCode")) & "'," & FixQuotes(dtTmp.Rows(i)("Number_Of_Items")) & _
                                "," & FixQuotes(dtTmp.Rows(i)("Price")) & ",'0001','" & FormatDateAlongTime(dtTmp.Rows(i)("CreatedDateTime")) & "','0001','" & FormatDateAlongTime(dtTmp.Rows(i)("ModifiedDateTime")) & "','" & FixQuotes(dtTmp.Rows(i)("Is_Deleted")) & "'," & dtTmp.Rows(i)("WarehousePrice") & "," & dtTmp.Rows(i)("MailOrderPrice") & "," & dtTmp.Rows(i)("WebPrice") & ",'" & gBranchCode & "'"
                ' Rows are sent one at a time, so a failure part-way leaves the earlier rows
                ' applied before the catch block runs.
                ExcuteQry_SqlConn_Scalar(ErrStr, sqlConn)
            Next

            Call dtTmp.Dispose()

        Catch ex As Exception

            ' When the error number equals the one checked and LoadMissingProduct reports that the
            ' product was written, the whole import reruns from the top with the same event
            ' arguments and re-reads the local maximum time. Exit Sub then stops this outer run
            ' from also marking the upload status, which the rerun does. No retry count is kept,
            ' so each further round depends on LoadMissingProduct returning True again.
            If Err.Number = -2147217887 AndAlso LoadMissingProduct(ProductCode) Then
                cmdImportPrices_Click(Me, e)
                Exit Sub
            End If
            ' Both the failing command text and the error description with its product code are
            ' logged, UploadStarted is cleared, and BranchUploadStatus is not updated on this
            ' path.
            WriteErrorLog(ErrStr, "prices")
            WriteErrorLog(Err.Description & " At " & ProductCode, "cmdImportPrices_Click")
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & id)
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' True when the product was written to the branch, so that a caller retries only then.
    ''' </summary>
    Private Function LoadMissingProduct(ByVal ProductCode As String) As Boolean
        ' Fetches one product from head office by code and applies it with Sp_Add_ModifyProduct,
        ' copying its image too. Callers rerun their import only when this returns True.
        OpenSQLConnection()
        ' CurCode starts as the requested code, so a failure before any row is read still logs
        ' which product was asked for.
        Dim CurCode As String = ProductCode
        Me.Enabled = False


        Try
            Dim rs1, rsImage As ADODB.Recordset
            rsImage = New ADODB.Recordset
            Dim dr As SqlDataReader

            ' The reader holds sqlConn_HO open while the writes below go through sqlConn and the
            ' ADODB connections, so the open reader does not block them.
            dr = GetValues_sql("Select Central_Product_Code,Product_Name,Product_Description,Category_ID1,Category_ID2,isnull(Cost_Price,0) as Cost_Price,isnull(Stock_Max_Level,0) as Stock_Max_Level,isnull(ReOrder_Level,0) as ReOrder_Level,isnull(Catalogue_PageNumber,'') as Catalogue_PageNumber,isnull(Catalogue_Description,'') as Catalogue_Description,UnitOfSale,NonStockableItem,NotToReOrdered,isnull(PopUpNotes,'') as PopUpNotes,Is_Deleted,isnull(CreatedDateTime,'01/01/1900') as CreatedDateTime,  ModifiedDateTime,Vat_Percentage,isnull(Weight,'') as weight,isnull(Dimension,'') as Dimension,isNull(MainProductCode,'') as MainProductCode,isnull(Fitting,'') as Fitting,isnull(ProductSize,'') as ProductSize,isnull(ProductColor,'') as ProductColor,isnull(MainProductDescription,'') as MainProductDescription,isnull(SubCategoryID,0) as  SubCategoryID,'" & gBranchCode & "' as BranchCode,'0001' as CreatedBy,'0001' as ModifiedBy,SizeID,ColorID,SupplierStyle,SeasonID,SizeScaleID,isNull(Prod_Image,'') as prod_image from Product_Master where Central_Product_Code='" & FixQuotes(ProductCode) & "'", sqlConn_HO)
            While dr.Read
                CurCode = dr.Item("Central_Product_Code")
                ' The function's value is set only here. It is therefore False when head office
                ' has no row for the code; otherwise it is the scalar result of
                ' Sp_Add_ModifyProduct, converted to Boolean under Option Strict Off.
                LoadMissingProduct = ExcuteQry_SqlConn_Scalar("Sp_Add_ModifyProduct '" & FixQuotes(dr.Item("Central_Product_Code")) & "','" & FixQuotes(dr.Item("Product_Name")) & "','" & FixQuotes(dr.Item("Product_Description")) & "'," & dr.Item("Category_ID1") & "," & dr.Item("Category_ID2") & "," & dr.Item("Cost_Price") & "," & dr.Item("Stock_Max_Level") & "," & dr.Item("ReOrder_Level") & ",'" & FixQuotes(dr.Item("Catalogue_PageNumber")) & "','" & FixQuotes(dr.Item("Catalogue_Description")) & "'," & dr.Item("UnitOfSale") & ",'" & dr.Item("NonStockableItem") & "','" & dr.Item("NotToReOrdered") & "','" & FixQuotes(dr.Item("PopUpNotes")) & "','" & dr.Item("Is_Deleted") & "','" & FormatDateAlongTime(dr.Item("CreatedDateTime")) & "','" & FormatDateAlongTime(dr.Item("ModifiedDateTime")) & "'," & dr.Item("Vat_Percentage") & "," & dr.Item("Weight") & ",'" & FixQuotes(dr.Item("Dimension")) & "','" & FixQuotes(dr.Item("MainProductCode")) & "','" & FixQuotes(dr.Item("Fitting")) & "','" & FixQuotes(dr.Item("ProductSize")) & "','" & FixQuotes(dr.Item("ProductColor")) & "','" & FixQuotes(dr.Item("MainProductDescription")) & "'," & dr.Item("SubCategoryID") & ",'" & dr.Item("BranchCode") & "','" & dr.Item("CreatedBy") & "','" & dr.Item("ModifiedBy") & "'," & dr.Item("SizeID") & "," & dr.Item("ColorID") & ",'" & FixQuotes(dr.Item("SupplierStyle")) & "'," & dr.Item("SeasonID") & "," & dr.Item("SizeScaleID"), sqlConn)

                ' Looks up head-office images for products sharing this MainProductCode. Only the
                ' first row of each recordset is read or updated, so one image is copied to the
                ' first local product with that MainProductCode.
                rsImage.Open("Select Prod_Image from Product_Master where MainProductCode='" & FixQuotes(dr.Item("MainProductCode")) & "'", conn_HO, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not rsImage.EOF AndAlso Not IsDBNull(rsImage.Fields("Prod_Image").Value) Then
                    rs1 = FetchRs("Select Prod_Image from Product_master where MainProductCode='" & FixQuotes(dr.Item("MainProductCode")) & "'")
                    If rs1.EOF = False Then
                        rs1.Fields("Prod_Image").Value = CType(rsImage.Fields("Prod_Image").Value, Byte())
                        rs1.Update()
                    End If
                    rs1.Close()
                End If
                ' Closing outside the If matters because rsImage is reused for the next row, and
                ' an ADO Recordset has to be closed before Open is called on it again.
                rsImage.Close()

            End While
            dr.Close()

        Catch ex As Exception

            ' On failure the SQL connection is closed and the form re-enabled. The return value
            ' keeps whatever the last Sp_Add_ModifyProduct call set, or False if none ran.
            WriteErrorLog(Err.Description & " At " & CurCode, "LoadMissingProduct")
            CloseSQLConnection()
            Me.Enabled = True
            Exit Function
        End Try
        Me.Enabled = True
    End Function

    ''' <summary>
    ''' Incrementally copies supplier barcode rows through Sp_Add_ModifyBarcode_incsupp. It fetches
    ''' every head-office row modified at or after the newest local time, with no branch or product
    ''' filter in the query.
    ''' </summary>
    Private Sub LoadBarcodesIncSuppliers()
        OpenSQLConnection()

        Me.Enabled = False
        Dim id As Decimal
        id = GetMaxID_Upload("Products_Supplier_Barcodes")

        Dim rs1 As ADODB.Recordset
        Dim dtModifiedDt As Date

        ' This read runs before the Try, so an error here goes to the caller instead of being
        ' logged.
        rs1 = FetchRs("Select isNull(max(ModifiedDateTime),'01/01/1900') as MaxTime from Product_Supplier_BarCodes")
        If rs1.EOF = False Then
            dtModifiedDt = rs1.Fields(0).Value
        End If
        rs1.Close()
        Dim rw As DataRow

        Dim dtTmp As DataTable
        Dim i As Integer
        Dim CurCode As String
        Try
            Dim strSql As String
            strSql = "Select Product_Supplier_Id,CentralProductCode,isNull(Supplier_Product_Code,'') as Supplier_Product_Code,isNull(Is_Deleted,0) as Is_Deleted,isnull(CreatedDateTime,'01/01/1900') as CreatedDateTime, ModifiedDateTime" & _
            ",IsNull(Supplier_Code,'') as Supplier_Code,IsNull(Supplier_Description,'') as Supplier_Description,IsNull(Purchase_Price,0) as Purchase_Price,IsNull(Recommended_RetailPrice,0) as Recommended_RetailPrice,IsNull(Unit_Of_Purchase,0) as Unit_Of_Purchase" & _
            ",IsNull(Unit_Of_Sale_Equivalent,0) as Unit_Of_Sale_Equivalent,IsNull(Suppliers_Catalogue_PageNumber,'') as Suppliers_Catalogue_PageNumber,IsNull(Availabilty_Indicator,'') as Availabilty_Indicator,IsNull(LeadTime,'') as LeadTime,IsNull(Vat_Percentage,0) as Vat_Percentage " & _
            " from Product_Supplier_BarCodes where ModifiedDateTime>='" & FormatDateAlongTime(dtModifiedDt) & "' order by ModifiedDateTime"

            dtTmp = Loaddatatable(strSql, GHO_Sqlstring)

            For i = 0 To dtTmp.Rows.Count - 1
                rw = dtTmp.Rows(i)
                CurCode = rw("CentralProductCode")
                ' A Unit_Of_Sale_Equivalent of zero, including a Null that the query turns into 0,
                ' is sent as 1. For example, 0 gives 1 and 12 gives 12. Is_Deleted defaults to 0
                ' in the query and is sent quoted.
                ExcuteQry_SqlConn_Scalar("Sp_Add_ModifyBarcode_incsupp " & rw("Product_Supplier_Id") & ",'" & FixQuotes(rw("CentralProductCode")) & "','" & FixQuotes(rw("Supplier_Product_Code")) & "','" & FixQuotes(rw("Is_Deleted")) & "','0001','" & FormatDateAlongTime(rw("CreatedDateTime")) & "','0001','" & FormatDateAlongTime(rw("ModifiedDateTime")) & "','" & gBranchCode & "','" & FixQuotes(rw("Supplier_Code")) & "','" & FixQuotes(rw("Supplier_Description")) & "'," & rw("Purchase_Price") & "," & rw("Recommended_RetailPrice") & "," & rw("Unit_Of_Purchase") & "," & IIf(GetDecimalValue(rw("Unit_Of_Sale_Equivalent")) = 0, 1, GetDecimalValue(rw("Unit_Of_Sale_Equivalent"))) & ",'" & FixQuotes(rw("Suppliers_Catalogue_PageNumber")) & "','" & FixQuotes(rw("Availabilty_Indicator")) & "','" & FixQuotes(rw("LeadTime")) & "'," & rw("Vat_Percentage"), sqlConn)
            Next

            Call dtTmp.Dispose()

        Catch ex As Exception
            ' Retries like the price import. Here no Exit Sub follows the rerun, so after the
            ' nested call returns, this run falls through and also marks its own upload-status id.
            ' UploadStarted is not cleared on the logging path.
            If Err.Number = -2147217887 AndAlso LoadMissingProduct(CurCode) Then    'missing product code so insert that
                LoadBarcodesIncSuppliers()
            Else
                WriteErrorLog(Err.Description & " At " & CurCode, "cmdImportBarcodes_Click")
                Me.Enabled = True
                Exit Sub
            End If
        End Try
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & id)
        Me.Enabled = True
    End Sub
    ''' <summary>
    ''' Delegates to LoadBarcodesIncSuppliers, which takes no arguments and reruns itself on a
    ''' retry.
    ''' </summary>
    Private Sub cmdImportBarcodes_suppliers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportBarcodes_suppliers.Click
        LoadBarcodesIncSuppliers()
    End Sub
End Class

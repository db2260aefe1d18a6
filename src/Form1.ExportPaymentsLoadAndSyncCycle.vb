Imports System.Data.SqlClient
Imports ADODB

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Export Payments, End Of Day, Stock Valuation and Reorder"


    Private Sub cmdExportPaymentDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportPaymentDetails.Click
        OpenSQLConnection()

        ' The form stays disabled for the whole run, so the button cannot start a second pass over
        ' the same unsent rows, and each exit path shown turns it back on.
        Me.Enabled = False

        ' The upload ID is captured before any row is sent, and the BranchUploadStatus update at
        ' the end marks this ID rather than one read later.
        Dim UploadID As Decimal = GetMaxID_Upload("Payment_Details")
        ' The isNull wrappers turn missing values into '' or 0, so the concatenated procedure call
        ' gets a literal instead of an empty gap. Every row carries gBranchCode as BR_CODE and
        ' '0001' as Payment_UserId, whatever user is stored locally.
        Dim strSQL As String = "Select Payment_Id,isNull(Sales_OrderID,0) as Sales_OrderID,PaymentType,Payment_Amount,isnull(PaymentDetails,'') as PaymentDetails,Payment_Date,TillNo,'0001' as Payment_UserId,PaymentFor,isnull(Customer_PaymentId,'') as Customer_PaymentId,isNull(PettyCashID,0) as PettyCashID,ISnULL(RefundID,0) AS RefundID,isNull(Change,0) as Change,isNull(CustRefPaymentID,0) as CustRefPaymentID,isNull(ExchageType,'') as ExchageType,isNull(ExchangeRate,0) as ExchangeRate,isNull(TotalExchange_PaymentAmount,0) as TotalExchange_PaymentAmount,'" & gBranchCode & "' AS BR_CODE,isNull(Customer_AccNo,'') as Customer_AccNo from Payment_Details  where (Transferred is Null or Transferred=0)"
        Try
            Dim reader As SqlDataReader = GetValues_sql(strSQL, sqlConn)

            While reader.Read()

                ' The arguments must stay in Add_PaymentDetails' parameter order. Text goes in
                ' single quotes through FixQuotes, numbers are appended bare, and dates go through
                ' FormatDateAlongTime. Only a true result from the head-office call marks the row.
                If ExcuteQry_SqlConn_Scalar("Add_PaymentDetails " & reader("Payment_Id") & "," & reader("Sales_OrderID") & ",'" & FixQuotes(reader("PaymentType") & "") & "'," & reader("Payment_Amount") & ",'" & FixQuotes(reader("PaymentDetails")) & "','" & FormatDateAlongTime(reader("Payment_Date")) & "','" & FixQuotes(reader("TillNo")) & "','" & FixQuotes(reader("Payment_UserId")) & "','" & FixQuotes(reader("PaymentFor") & "") & "','" & FixQuotes(reader("Customer_PaymentId") & "") & "'," & reader("PettyCashID") & "," & reader("RefundID") & "," & reader("Change") & "," & reader("CustRefPaymentID") & ",'" & FixQuotes(reader("ExchageType")) & "'," & reader("ExchangeRate") & "," & reader("TotalExchange_PaymentAmount") & ",'" & FixQuotes(reader("BR_CODE") & "") & "','" & FixQuotes(reader("Customer_AccNo") & "") & "'", sqlConn_HO) Then
                    ' The flag is written through conn rather than sqlConn, which still holds the
                    ' open reader. Rows are flagged one at a time, so if a later row throws,
                    ' earlier rows stay flagged and are not resent.
                    conn.Execute("Update Payment_Details set Transferred=1 where Payment_Id=" & reader("Payment_Id"))
                End If

            End While
            reader.Close()
        Catch Ex As Exception
            ' Leaving here skips the BranchUploadStatus update, so that status changes only when
            ' the loop reaches its end. Clearing UploadStarted lets Timer1_Tick start a fresh
            ' cycle later.
            WriteErrorLog(Err.Description, "cmdExportPaymentDetails_Click")
            CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        CloseSQLConnection()

        ' The status is set through conn, which is still usable after CloseSQLConnection has
        ' closed the SqlClient side.
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & UploadID)
        Me.Enabled = True

    End Sub


    ''' <summary>
    ''' This runs the same read, send and flag flow for end-of-day balancing headers, sending each
    ''' unsent EndDay_BalancingMst row through Add_EndOfDayBalancingMaster on sqlConn_HO.
    ''' </summary>
    Private Sub cmdExportEndOfDayBalancingMaster_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportEndOfDayBalancingMaster.Click
        OpenSQLConnection()
        Me.Enabled = False

        Dim UploadID As Decimal = GetMaxID_Upload("End Of Day Balancing Master")
        ' Both user columns are sent as '0001', and only Notes is null-guarded here. The other
        ' totals are appended bare into the call below.
        Dim strSQL As String = "Select DailyBalancingId,TillNo,'0001' as OpeningBalanceVerifiedBy,DailyBalancingDateTime,'0001' as CreatedBy ,Variance,TotalAmount,isNull(Notes,'') as Notes,TotalSales,TotalRefund,TotalPettyCash,TotalCustomerPayments,OpeningBalance,BankedAmt,Cash,Card,Cheque,TotalCredit,TotalVoucher,TotalTransfer,'" & gBranchCode & "' AS BR_CODE,TotalCreditNote from EndDay_BalancingMst where (Transferred is Null or Transferred=0)"
        Try
            Dim reader As SqlDataReader = GetValues_sql(strSQL, sqlConn)

            While reader.Read()
                If ExcuteQry_SqlConn_Scalar("Add_EndOfDayBalancingMaster " & reader("DailyBalancingId") & ",'" & FixQuotes(reader("TillNo") & "") & "','" & FixQuotes(reader("OpeningBalanceVerifiedBy") & "") & "','" & FormatDateAlongTime(reader("DailyBalancingDateTime")) & "','" & FixQuotes(reader("CreatedBy")) & "'," & reader("Variance") & "," & reader("TotalAmount") & ",'" & FixQuotes(reader("Notes")) & "'," & reader("TotalSales") & "," & reader("TotalRefund") & "," & reader("TotalPettyCash") & "," & reader("TotalCustomerPayments") & "," & reader("OpeningBalance") & "," & reader("BankedAmt") & "," & reader("Cash") & "," & reader("Card") & "," & reader("Cheque") & "," & reader("TotalCredit") & "," & reader("TotalVoucher") & "," & reader("TotalTransfer") & ",'" & FixQuotes(reader("BR_CODE") & "") & "'," & reader("TotalCreditNote"), sqlConn_HO) = True Then
                    ' Headers are flagged by DailyBalancingId, so a header rejected by head office
                    ' stays unflagged and is offered again on the next run.
                    conn.Execute("Update EndDay_BalancingMst set Transferred=1 where DailyBalancingId=" & reader("DailyBalancingId"))
                End If
            End While
            reader.Close()
        Catch Ex As Exception
            WriteErrorLog(Err.Description, "cmdExportEndOfDayBalancingMaster_Click")
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try

        CloseSQLConnection()

        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & UploadID)
        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' This sends end-of-day denomination lines through Add_EndOfDayBalancingDetail. Each line is
    ''' flagged by its own EndOfDay_DtlID, so the lines of one balancing header can transfer in
    ''' different runs.
    ''' </summary>
    Private Sub cmdExportEndOfDayDetail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportEndOfDayDetail.Click
        OpenSQLConnection()
        Me.Enabled = False

        Dim UploadID As Decimal = GetMaxID_Upload("End Of Day Detail")
        Dim strSQL As String = "Select EndOfDay_DtlID,EndOfDay_MstID,DenominationValue,Quantity,DenominationText,'" & gBranchCode & "' AS BR_CODE from EndDay_Balancingdtl where (Transferred is Null or Transferred=0)"
        Try
            Dim reader As SqlDataReader = GetValues_sql(strSQL, sqlConn)

            While reader.Read()
                If ExcuteQry_SqlConn_Scalar("Add_EndOfDayBalancingDetail " & reader("EndOfDay_DtlID") & "," & reader("EndOfDay_MstID") & "," & reader("DenominationValue") & "," & reader("Quantity") & ",'" & FixQuotes(reader("DenominationText")) & "','" & FixQuotes(reader("BR_CODE") & "") & "'", sqlConn_HO) = True Then
                    conn.Execute("Update EndDay_Balancingdtl set Transferred=1 where EndOfDay_DtlID=" & reader("EndOfDay_DtlID"))
                End If
            End While
            reader.Close()
        Catch Ex As Exception
            WriteErrorLog(Err.Description, "cmdExportEndOfDayBalancingMaster_Click")
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try

        CloseSQLConnection()

        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & UploadID)
        Me.Enabled = True


    End Sub


    ''' <summary>
    ''' This passes Me as the sender, so the web-service handler runs exactly as it would from its
    ''' own button.
    ''' </summary>
    Private Sub cmdExportStockValuation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportStockValuation.Click
        cmdExportStockValuation_WS_Click(Me, e)


    End Sub

    ''' <summary>
    ''' Reorder rows have no Transferred flag. Every run sends every item from View_rpt_ReorderItems
    ''' with ReOrder_Level above 0, grouped under a new head-office UploadID.
    ''' </summary>
    Private Sub cmdReorderProducts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReorderProducts.Click
        Dim newUploadID As Decimal

        Me.Enabled = False
        OpenSQLConnection()
        Dim UploadID As Decimal = GetMaxID_Upload("Reorder Products")
        Try
            ' The getdate() value is taken on the branch SQL server when the query runs, so all
            ' rows of one run share roughly the same stock time.
            Dim strSQLDetail As String = "SELECT DISTINCT Central_Product_Code,Physical_Qty,isNull(ReOrder_Level,0) as ReOrder_Level ,'" & gBranchCode & "' as br_code,getdate() as stockdatetime  FROM View_rpt_ReorderItems where ReOrder_Level>0 "

            ' The next UploadID comes from head office's Reorder_Products. An empty table gives
            ' isnull(null,0)+1 = 1, and a current maximum of 41 gives 42.
            Dim readerMax As SqlDataReader = GetValues_sql("Select isnull(max(UploadID),0)+1 from Reorder_Products", sqlConn_HO)
            While readerMax.Read()
                newUploadID = readerMax(0)
            End While
            readerMax.Close()

            Dim readerDetail As SqlDataReader = GetValues_sql(strSQLDetail, sqlConn)
            While readerDetail.Read()
                ' The procedure's result is ignored, so a rejected row is neither retried nor
                ' logged here.
                ExcuteQry_SqlConn_Scalar("Sp_Add_ModifyReorder " & newUploadID & ",'" & FixQuotes(readerDetail("Central_Product_Code")) & "'," & FixQuotes(readerDetail("Physical_Qty")) & "," & readerDetail("ReOrder_Level") & ",'" & FixQuotes(readerDetail("br_code") & "") & "','" & FormatDateAlongTime(readerDetail("stockdatetime")) & "'", sqlConn_HO)
            End While
            readerDetail.Close()
            ' On success the form is re-enabled inside the Try, before the connection is closed
            ' and the status is set.
            Me.Enabled = True
        Catch Ex As Exception
            WriteErrorLog(Err.Description, "cmdReorderProducts_Click")
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try

        CloseSQLConnection()
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & UploadID)


    End Sub
#End Region

    ''' <summary>
    ''' On startup the form hides to the tray and opens the ADODB connection. It then loads the
    ''' branch code and defaults, makes sure the columns used later exist, and reads the flags that
    ''' shape Timer1_Tick's cycle.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.WindowState = FormWindowState.Minimized
        Call Tray()

        OpenConnection()
        GetBranchCode()
        UpdateDefaultValues()
        ' These column checks run before the Branch_Information query below, which selects PLUType
        ' and UploadBranchPO by name.
        CheckandAddDatabaseColumn("User_ClockIn_ClockOut", "Transferred", "bit")
        CheckandAddDatabaseColumn("Branch_Information", "PLUType", "varchar(20)")
        CheckandAddDatabaseColumn("Branch_Information", "UploadBranchPO", "bit")
        CheckandAddDatabaseColumn("Purchase_Orders", "Transferred", "bit")
        CheckandAddDatabaseColumn("Purchase_Order_Details", "Transferred", "bit")

        Dim obj As Control
        Dim rsButtonStatus As New ADODB.Recordset
        ' When efp.ShowButtons is true, every top-level control is hidden. The three lines near
        ' the end of this method then show Label1, cmdSyncNow and Label2 again in every case.
        rsButtonStatus = FetchRs("Select isnull(ShowButtons,0) as showbuttons from efp")
        If rsButtonStatus.EOF = False Then
            If rsButtonStatus.Fields("showbuttons").Value = True Then
                For Each obj In Controls
                    obj.Visible = False
                Next obj
            End If
        End If
        rsButtonStatus.Close()

        rsButtonStatus = FetchRs("Select PLUType,UploadBranchPO from Branch_Information")

        If rsButtonStatus.EOF = False Then
            ' PLUtype decides the "Flooring" imports and PurchaseOrdersUpload picks the
            ' purchase-order mode in Timer1_Tick. With no Branch_Information row, both keep
            ' whatever values they already had.
            PLUtype = GetStringValue(rsButtonStatus.Fields("PLUType").Value)
            PurchaseOrdersUpload = GetBitValue(rsButtonStatus.Fields("UploadBranchPO").Value)
        End If
        rsButtonStatus.Close()


        ' Label1, cmdSyncNow, Label2
        Label1.Visible = True
        cmdSyncNow.Visible = True
        Label2.Visible = True

        ' cmdClose is hidden on load in every case.
        cmdClose.Visible = False

    End Sub
    Private Property PLUtype() As String
        Get
            Return _PluType
        End Get
        Set(ByVal Value As String)
            _PluType = Value
        End Set
    End Property


    ''' <summary>
    ''' Each tick checks whether enough hours have passed since Branch_Information.LastLoadedTime
    ''' and no cycle is running. If so, it runs the full download-then-upload sequence in a fixed
    ''' order and stamps the new LastLoadedTime.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim rsUpdate As Recordset

        Try

            ' A dropped ADODB connection also clears UploadStarted, so a flag left set by an
            ' interrupted cycle cannot block every later tick.
            If conn.State <> ObjectStateEnum.adStateOpen Then
                UploadStarted = False
                OpenConnection()
            End If

            rsUpdate = FetchRs("Select LastLoadedTime from Branch_Information")
            ' UploadStarted is the only guard against overlapping cycles. The called handlers also
            ' set it to False in their own Catch blocks, so a failing step clears it while the
            ' rest of this cycle keeps running.
            If DateDiff(DateInterval.Hour, rsUpdate.Fields("LastLoadedTime").Value, Date.Now) >= Hour1 And UploadStarted = False Then
                lblStatus.Visible = True
                UploadStarted = True
                lblStatus.Text = "Downloading Products......"
                ' Reference lists (VAT, units, seasons, categories, subcategories, sizes, brands)
                ' are imported first, then products, then deleted barcodes, in this order.
                Call cmdImportVAT_Click(Me, e)
                Call cmdUnitOfMeasure_Click(Me, e)
                Call cmdImportseasoncodes_Click(Me, e)
                Call CmdCategories_Click(Me, e)
                Call cmdSubCategories_Click(Me, e)
                Call CMDSIZES_Click(Me, e)
                Call cmdImportBrands_Click(Me, e)
                Call cmdImportProducts_Click(Me, e)
                Call cmdImportDeletedBarCodes_Click(Me, e)
                ' In purchase-order mode, suppliers, supplier barcodes and ImportPricewithstock
                ' replace the plain price import and LoadBarcodesOnly (reached through
                ' cmdImportBarcodes_Click).
                If PurchaseOrdersUpload = True Then '  External PO Mode
                    cmdImportSuppliers_Click(Me, e)
                    cmdImportBarcodes_suppliers_Click(Me, e)

                    ImportPricewithstock()
                Else
                    Call cmdImportPrices_Click(Me, e)
                    Call cmdImportBarcodes_Click(Me, e)
                End If

                ' The UCase on both sides makes the match case-insensitive, so "flooring" or
                ' "FLOORING" also pulls attributes and pack info.
                If UCase(PLUtype) = UCase("Flooring") Then
                    Call cmdImportProductAttributes_Click(Me, e)
                    Call cmdImportProductPacksInfo_Click(Me, e)
                End If

                lblStatus.Text = "Downloading Promotions......"
                Call cmdPromotionsMaster_Click(Me, e)
                Call cmdPromtionsDetails_Click(Me, e)

                lblStatus.Text = "Downloading Family Grouping......"
                lblStatus.Text = "Downloading Stock Transferred......"
                Call cmdImportBranchesList_Click(Me, e)
                Call cmdImportStockTransfer_Click(Me, e)
                lblStatus.Text = "Uploading Stock Transferred......"
                Call cmdExportStockTransfer_Click(Me, e)
                lblStatus.Text = "Uploading Sales Information......"
                ' Each header upload runs before its detail upload: sales, refunds, then
                ' end-of-day. Payments sit between refunds and end-of-day.
                Call cmdExportSalesMaster_Click(Me, e)
                Call cmdExportSalesDetails_Click(Me, e)
                Call cmdExportRefundMaster_Click(Me, e)
                Call cmdExportRefundDetail_Click(Me, e)
                Call cmdExportPaymentDetails_Click(Me, e)

                Call cmdExportEndOfDayBalancingMaster_Click(Me, e)
                Call cmdExportEndOfDayDetail_Click(Me, e)
                lblStatus.Text = "Uploading Stock Valuation......"
                Call cmdExportStockValuation_Click(Me, e)
                lblStatus.Text = "Uploading Reorder Products......"
                Call cmdReorderProducts_Click(Me, e)
                Call cmdImportotherbranchstocks_Click(Me, e)
                Call cmdExportNImportCreditNotes_Click(Me, e)
                Call cmdEmployeeWorkingHours_Click(Me, e)

                If PurchaseOrdersUpload = True Then '  External PO Mode
                    'Purchase Orders
                    cmdExportPOS_Click(Me, e)
                    cmdImportGRNS_Click(Me, e)
                End If

                UploadStarted = False
                lblStatus.Visible = False
                ' LastLoadedTime is stamped only when the sequence reaches this line. If an
                ' exception escapes to the Catch below, the old time stays and the next eligible
                ' tick runs the whole cycle again.
                conn.Execute("Update Branch_Information set LastLoadedTime='" & FormatDateAlongTime(Date.Now) & "'")
            End If

            If rsUpdate.State = ObjectStateEnum.adStateOpen Then
                rsUpdate.Close()
            End If


            ' Both connections are reopened on every tick, including after the handlers above have
            ' called CloseSQLConnection.
            OpenConnection()
            OpenSQLConnection()

        Catch ex As Exception
            ' A cycle that stops here lets the next tick start again.
            UploadStarted = False
            lblStatus.Visible = False
        End Try

    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Application.Exit()
    End Sub
End Class

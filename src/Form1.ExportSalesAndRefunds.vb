' Four button handlers copy the branch's not-yet-transferred sales and refund rows to head office.
' Each handler reads pending rows from one local table through a reader on sqlConn. It replays
' each row as a stored-procedure call on sqlConn_HO. It then flags the row with Transferred=1
' through conn. Once the loop finishes without an exception, it marks that table's
' BranchUploadStatus entry as done. All four handlers share OpenSQLConnection/CloseSQLConnection,
' the UploadStarted flag and the form's Enabled state.
Imports ADODB
Imports System.data
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Math

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub cmdExportSalesMaster_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportSalesMaster.Click
        Call OpenSQLConnection()
        ' The form stays disabled while the export loop runs on the UI thread, which blocks
        ' further clicks. It is re-enabled on both the success path and the error path.
        Me.Enabled = False

        ' The ID from GetMaxID_Upload is held until the end and only written back as Status=1 once
        ' every row has been read without an exception.
        Dim UploadID As Decimal = GetMaxID_Upload("Sales_Mst")

        ' Only rows with Transferred null or 0 are selected, so running this again resumes with
        ' whatever was not confirmed before. isNull turns missing values into '' or 0 so that the
        ' concatenated call always has a literal in every slot. For example, a null Change becomes
        ' "...,0,..." instead of an empty ",,". The branch code and the fixed UserID are added as
        ' columns so that each row carries them.
        Dim qry As String = "Select Sales_OrderID,Sales_OrderDate,TillNo,'0001' as UserID,isNull(Sales_Type,'') as Sales_Type,Vat_Percentage,isNull(Cust_Id,'') as Cust_Id,TotalBillAmount,PaidAmount,isNull(Change,0) as Change,isNull(Deposit,0) as Deposit,isNull(Products_OverallDiscountAmount,0) as Products_OverallDiscountAmount,isNull(Products_OverallDiscountPercentage,0) as Products_OverallDiscountPercentage,isnull(Products_ReasonForOverallDiscount,'') as Products_ReasonForOverallDiscount,isNull(OverallPromotionsDiscAmt,0) as OverallPromotionsDiscAmt,ReceiptDisplay,isNull(NumberOfItems,0) as NumberOfItems,isNull(VatTotal,0) as VatTotal,'" & FixQuotes(gBranchCode) & "' as Br_Code,isNull(ActuallyPaidExcludingCredit,0) as ActuallyPaidExcludingCredit " & _
                                " from Sales_Mst where (Transferred is null or Transferred=0) "

        Try
            Dim Reader As SqlDataReader = GetValues_sql(qry, sqlConn)
            While Reader.Read
                ' Arguments are passed by position, so their order must match the parameter order
                ' of Add_SalesMst. Text and date values are wrapped in quotes after FixQuotes,
                ' while numeric values are concatenated as they are. A row is flagged only when
                ' the scalar result is truthy.
                If ExcuteQry_SqlConn_Scalar("Add_SalesMst " & Reader("Sales_OrderID") & ",'" & FormatDateAlongTime(Reader("Sales_OrderDate")) & "','" & FixQuotes(Reader("TillNo")) & "','" & FixQuotes(Reader("UserID")) & "','" & FixQuotes(Reader("Sales_Type")) & "'," & Reader("Vat_Percentage") & ",'" & FixQuotes(Reader("Cust_ID")) & "'," & Reader("TotalBillAmount") & "," & Reader("PaidAmount") & "," & Reader("Change") & "," & Reader("Deposit") & "," & Reader("Products_OverallDiscountAmount") & "," & Reader("Products_OverallDiscountPercentage") & ",'" & FixQuotes(Reader("Products_ReasonForOverallDiscount")) & "'," & Reader("OverallPromotionsDiscAmt") & ",'" & FixQuotes(Reader("ReceiptDisplay")) & "'," & Reader("NumberOfItems") & "," & Reader("VatTotal") & ",'" & FixQuotes(Reader("Br_Code")) & "'," & Reader("ActuallyPaidExcludingCredit"), sqlConn_HO) Then
                    ' The flag is written through conn, a separate connection from sqlConn, which
                    ' still has the reader open. Rows sent before a later failure therefore stay
                    ' flagged and are not sent again.
                    conn.Execute("Update sales_mst set Transferred=1 where Sales_OrderID=" & Reader("Sales_OrderID"))
                End If
            End While
            Reader.Close()

        Catch ex As Exception
            ' On any exception the handler logs the error, clears UploadStarted and re-enables the
            ' form. It then exits before BranchUploadStatus is touched, so the upload for this
            ' table is left incomplete.
            WriteErrorLog(Err.Description, "cmdExportSalesMaster_Click")
            Call CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        ' This point is reached only when every row was read without an exception. Rows for which
        ' the procedure returned a falsy result stay unflagged, but they do not stop the status
        ' update.
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & UploadID)
        Call CloseSQLConnection()
        Me.Enabled = True
    End Sub

    Private Sub cmdExportSalesDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportSalesDetails.Click
        Call OpenSQLConnection()
        Me.Enabled = False
        Dim UploadID As Decimal = GetMaxID_Upload("Sales_dtl")

        ' Detail lines are selected by the same pending-flag rule. Optional discount and supplier
        ' fields are defaulted through isNull, and each line carries the branch code and a fixed
        ' employee value.
        Dim qry As String = "Select Sales_Order_DtlId,Sales_OrderID,CentralProductCode,isNull(SupplierCode,'')  as SupplierCode,ProductDescription,Qty,isNull(DiscountType,'') as DiscountType,isNull(DiscountValue,0) as DiscountValue,isNull(ReasonForDiscount,'') as ReasonForDiscount,isNull(PromotionalDiscountType,'') as PromotionalDiscountType,isNull(PromotionalDiscountValue,0) as PromotionalDiscountValue,VatAmt,UnitOfSale,UnitPrice,TotalLinePrice,VatPercentage,CostPrice,isNull(OverallDiscPercentage,0) as OverallDiscPercentage,'0001' as EmployeeLinkedToSales,'" & FixQuotes(gBranchCode) & "' as Br_Code " & _
                                " from Sales_dtl where (Transferred is null or Transferred=0) "

        Try
            Dim Reader As SqlDataReader = GetValues_sql(qry, sqlConn)
            While Reader.Read
                ' The argument order must match Add_SalesDtl. Each line is keyed by its own
                ' Sales_Order_DtlId and also carries Sales_OrderID, which ties it to its master
                ' row.
                If ExcuteQry_SqlConn_Scalar("Add_SalesDtl " & Reader("Sales_Order_DtlId") & "," & Reader("Sales_OrderID") & ",'" & FixQuotes(Reader("CentralProductCode")) & "','" & FixQuotes(Reader("SupplierCode")) & "','" & FixQuotes(Reader("ProductDescription")) & "'," & Reader("Qty") & ",'" & FixQuotes(Reader("DiscountType")) & "'," & Reader("DiscountValue") & ",'" & FixQuotes(Reader("ReasonForDiscount")) & "','" & FixQuotes(Reader("PromotionalDiscountType")) & "'," & Reader("PromotionalDiscountValue") & "," & Reader("VatAmt") & ",'" & FixQuotes(Reader("UnitOfSale")) & "'," & Reader("UnitPrice") & "," & Reader("TotalLinePrice") & "," & Reader("VatPercentage") & "," & FixQuotes(Reader("CostPrice")) & "," & Reader("OverallDiscPercentage") & ",'" & FixQuotes(Reader("EmployeeLinkedToSales")) & "','" & FixQuotes(Reader("Br_Code")) & "'", sqlConn_HO) Then
                    ' Detail rows are flagged one by one, so a partial run leaves only the unsent
                    ' lines pending.
                    conn.Execute("Update sales_dtl set Transferred=1 where Sales_Order_DtlId=" & Reader("Sales_Order_DtlId"))
                End If
            End While
            Reader.Close()

        Catch ex As Exception
            ' The error path mirrors the master handler: it logs the error, resets UploadStarted,
            ' re-enables the form and leaves the upload status unchanged.
            WriteErrorLog(Err.Description, "cmdExportSalesDetails_Click")
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        Call CloseSQLConnection()
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & UploadID)
        Me.Enabled = True
    End Sub

    Private Sub cmdExportRefundMaster_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportRefundMaster.Click
        Call OpenSQLConnection()
        Me.Enabled = False
        ' Refund masters get their own upload entry, keyed by the table name Refund_Mst.
        Dim UploadID As Decimal = GetMaxID_Upload("Refund_Mst")

        'Export Refund
        Dim qry As String = "Select RefundID,isNull(Sales_OrderID,0) as Sales_OrderID,RefundDateTime,'0001'  as RefundedBy,RefundTill,RefundAmount,RefundPaidAmt ,Change,isNull(CustomerID,'') as CustomerID,isNull(RefundVat,0) as RefundVat,RefundPercentage,'" & FixQuotes(gBranchCode) & "' as Br_Code,RefundActuallyPaidExcludingCredit " & _
                                "from Refund_Mst where (Transferred is Null or Transferred=0)"
        ' A refund with no linked sale has its null Sales_OrderID replaced by 0, so the numeric
        ' slot in Add_RefundMst still receives a value.
        Try
            Dim Reader As SqlDataReader = GetValues_sql(qry, sqlConn)
            While Reader.Read
                ' RefundDateTime is formatted with FormatDateAlongTime and quoted, in the same way
                ' as the sales order date.
                If ExcuteQry_SqlConn_Scalar("Add_RefundMst " & Reader("RefundID") & "," & Reader("Sales_OrderID") & ",'" & FormatDateAlongTime(Reader("RefundDateTime")) & "','" & FixQuotes(Reader("RefundedBy")) & "','" & FixQuotes(Reader("RefundTill")) & "'," & Reader("RefundAmount") & "," & Reader("RefundPaidAmt") & "," & Reader("Change") & ",'" & FixQuotes(Reader("CustomerID")) & "'," & Reader("RefundVat") & "," & Reader("RefundPercentage") & ",'" & FixQuotes(Reader("Br_Code")) & "'," & Reader("RefundActuallyPaidExcludingCredit"), sqlConn_HO) Then
                    ' Flagging is keyed by RefundID, the first argument sent to head office.
                    conn.Execute("Update Refund_Mst set Transferred=1 where RefundID=" & Reader("RefundID"))
                End If
            End While
            Reader.Close()

        Catch ex As Exception
            ' A failure here logs the error under this handler's name and skips the upload-status
            ' update.
            WriteErrorLog(Err.Description, "cmdExportRefundMaster_Click")
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & UploadID)
        Call CloseSQLConnection()
        Me.Enabled = True
    End Sub

    Private Sub cmdExportRefundDetail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportRefundDetail.Click
        Call OpenSQLConnection()
        Me.Enabled = False
        ' Refund detail rows get a separate upload entry, keyed by the table name Refund_Detail.
        Dim UploadID As Decimal = GetMaxID_Upload("Refund_Detail")

        'Export Refund Detail
        Dim qry As String = "Select Refund_DtlID,Refund_MstId,RefundQty,RefundUnitPrice,RefundProductCode,isNull(RefundSupplierCode,'') as RefundSupplierCode,RefundProductDescription,RefundLinePrice,RefundLineVat,RefundUnit,Refund_VatPercentage,'" & FixQuotes(gBranchCode) & "' as Br_Code,isNull(CostPrice,0) as CostPrice from Refund_Detail where (Transferred is Null or Transferred=0)"
        ' The query defaults a null CostPrice to 0, so the last numeric argument of Add_RefundDtl
        ' always has a value.
        Try
            Dim Reader As SqlDataReader = GetValues_sql(qry, sqlConn)
            While Reader.Read
                ' Refund_MstId is sent second and links each detail line to the refund master it
                ' belongs to.
                If ExcuteQry_SqlConn_Scalar("Add_RefundDtl " & Reader("Refund_DtlID") & "," & Reader("Refund_MstId") & "," & Reader("RefundQty") & "," & Reader("RefundUnitPrice") & ",'" & FixQuotes(Reader("RefundProductCode")) & "','" & FixQuotes(Reader("RefundSupplierCode")) & "','" & FixQuotes(Reader("RefundProductDescription")) & "'," & Reader("RefundLinePrice") & "," & Reader("RefundLineVat") & ",'" & FixQuotes(Reader("RefundUnit")) & "'," & Reader("Refund_VatPercentage") & ",'" & FixQuotes(Reader("Br_Code")) & "'," & Reader("CostPrice"), sqlConn_HO) Then
                    ' Each detail line is flagged by Refund_DtlID only after head office accepts
                    ' it.
                    conn.Execute("Update Refund_Detail set Transferred=1 where Refund_DtlID=" & Reader("Refund_DtlID"))
                End If
            End While
            Reader.Close()

        Catch ex As Exception
            ' On error the pending rows stay unflagged for the next run, and BranchUploadStatus
            ' stays unset.
            WriteErrorLog(Err.Description, "cmdExportRefundDetail_Click")
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        Call CloseSQLConnection()
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & UploadID)
        Me.Enabled = True
    End Sub


End Class

Option Strict Off
Option Explicit On
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Partial Public Class Form1
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Sends head office this branch's stock transactions that it does not yet hold. The cut-off is
    ''' the largest TransactionID head office has for this branch, or 0 when it has none. Only
    ''' branch rows with a larger ID are sent, oldest TransactionDate first. For example, if head
    ''' office's largest ID is 1500, rows 1501 and up are inserted.
    ''' </summary>
    Private Sub cmdExportStockHistory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportStockHistory.Click
        OpenSQLConnection()
        ' pkey is the BranchUploadStatus row for "Stock History". It is set to Status=1 only when
        ' the code after the Try block is reached.
        Dim pkey As Decimal = GetMaxID_Upload("Stock History")

        Dim RS As DataTable
        Dim rStock As DataTable
        Dim irow As Integer
        Dim sql As String
        Try
            Me.Enabled = False
            ' The cut-off is read from head office (GHO_Sqlstring). The rows to send are read from
            ' the branch database (GBranch_Sqlstring).
            rStock = Loaddatatable("Select isNull(max(TransactionID),0) from Branch_Stock_Transactions where Br_code='" & FixQuotes(GetStringValue(gBranchCode)) & "'", GHO_Sqlstring)
            If rStock.Rows.Count = 0 Then Exit Sub
            RS = Loaddatatable("Select * from Stock_Transactions where TransactionID>'" & rStock.Rows(0).Item(0) & "' order by TransactionDate", GBranch_Sqlstring) 'done for stock history 
            For irow = 0 To RS.Rows.Count - 1
                ' Most columns are copied as they are. TransactionBy is always written as the
                ' fixed code "0001", and Br_Code is replaced with this branch's code. Bit columns
                ' become 0 or 1 through IIf, and string values pass through FixQuotes before they
                ' are embedded.
                sql = "insert into branch_Stock_Transactions (TransactionID,CentralProductCode,TransactionType,TransactionBy,TransactionDate,Quantity,SalesRef,PickedLocation,DestinationLocation,GRN_NO,ConvertedTo,ToCentralProductCode,RefundRef,PurOrderCode,MovementID,ConversionID,AdjustmentID,Br_Code,CostPrice,SellingPrice,VATPercentage,ConversionCostPrice,ConversionSellingPrice,ConversionVatPercentage,ServiceLocation,ExternalBranch) values " & _
                    "(" & RS.Rows(irow).Item("TransactionID") & _
                    ",'" & FixQuotes(GetStringValue(RS.Rows(irow).Item("CentralProductCode"))) & _
                    "','" & FixQuotes(GetStringValue(RS.Rows(irow).Item("TransactionType"))) & _
                    "','" & "0001" & _
                    "','" & FormatDateAlongTime(RS.Rows(irow).Item("TransactionDate")) & _
                    "'," & GetDecimalValue(RS.Rows(irow).Item("Quantity")) & _
                    "," & GetDecimalValue(RS.Rows(irow).Item("SalesRef")) & _
                    ",'" & FixQuotes(GetStringValue(RS.Rows(irow).Item("PickedLocation"))) & "','" & FixQuotes(GetStringValue(RS.Rows(irow).Item("DestinationLocation"))) & _
                    "','" & FixQuotes(GetStringValue(RS.Rows(irow).Item("GRN_NO"))) & _
                    "','" & FixQuotes(GetStringValue(RS.Rows(irow).Item("ConvertedTo"))) & _
                    "','" & FixQuotes(GetStringValue(RS.Rows(irow).Item("ToCentralProductCode"))) & "'," & GetDecimalValue(RS.Rows(irow).Item("RefundRef")) & ",'" & FixQuotes(GetStringValue(RS.Rows(irow).Item("PurOrderCode"))) & _
                    "'," & GetDecimalValue(RS.Rows(irow).Item("MovementID")) & _
                    "," & GetDecimalValue(RS.Rows(irow).Item("ConversionID")) & _
                    "," & GetDecimalValue(RS.Rows(irow).Item("AdjustmentID")) & ",'" & FixQuotes(GetStringValue(gBranchCode)) & _
                    "'," & GetDecimalValue(RS.Rows(irow).Item("CostPrice")) & _
                    "," & GetDecimalValue(RS.Rows(irow).Item("SellingPrice")) & _
                    "," & GetDecimalValue(RS.Rows(irow).Item("VATPercentage")) & _
                    "," & GetDecimalValue(RS.Rows(irow).Item("ConversionCostPrice")) & _
                    "," & GetDecimalValue(RS.Rows(irow).Item("ConversionSellingPrice")) & _
                    "," & GetDecimalValue(RS.Rows(irow).Item("ConversionVatPercentage")) & _
                    "," & IIf(GetBitValue(RS.Rows(irow).Item("ServiceLocation")) = False, 0, 1) & _
                    "," & IIf(GetBitValue(RS.Rows(irow).Item("ExternalBranch")) = False, 0, 1) & ")"
                ' A row head office does not take ends the run, so that the next run sends it again.
                If Not ExcuteQry_SqlConn_Scalar(sql, sqlConn_HO) Then Throw New Exception("Stock history not sent from transaction " & RS.Rows(irow).Item("TransactionID"))
            Next
            ' The tables are only disposed on the success path. The catch block leaves them to the
            ' garbage collector.
            RS.Dispose()
            rStock.Dispose()
            RS = Nothing
            rStock = Nothing
            Me.Enabled = True
        Catch ex As Exception
            ' On any failure the status row keeps its old Status and UploadStarted is cleared.
            ' Because the next run recomputes the cut-off from head office, the next click sends
            ' again whatever was not inserted.
            WriteErrorLog(Err.Description, "cmdExportStockHistory_Click")
            CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        CloseSQLConnection()
        ' This marks the upload complete. It is reached only when no exception was raised in the
        ' loop.
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & pkey)
    End Sub
    ''' <summary>
    ''' Sends the branch stock valuation to the stock web service. The call takes one dataset of
    ''' products with a positive Physical_Qty, each with its lowest non-deleted price, together with
    ''' the branch code.
    ''' </summary>
    Private Sub cmdExportStockValuation_WS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportStockValuation_WS.Click
        Me.Enabled = False
        OpenSQLConnection()

        Dim pkey As Decimal = GetMaxID_Upload("Stock Valuation")
        Dim Sqlstring As String
        Dim RS As DataSet
        Dim oWS As WebReference.ObsatiaStockService
        Try
            Me.Enabled = False
            oWS = New WebReference.ObsatiaStockService
            oWS.Url = FTP
            ' 4 × 3,600,000 ms = 14,400,000 ms, which lets a large post run for up to four hours
            ' before the proxy gives up.
            oWS.Timeout = 4 * 3600000  '4 Hours
            ' MinPrice comes from a correlated subquery over Product_Qty_PriceList. It is NULL for
            ' a product that has no row with is_deleted = 'n'.
            Sqlstring = "SELECT DISTINCT Central_Product_Code, Product_Description," & _
"(SELECT top 1 MIN(Price) FROM Product_Qty_PriceList WHERE   centralproductcode = central_Product_Code AND is_deleted = 'n') AS MinPrice," & _
" Cost_Price, Vat_Percentage, Physical_Qty, Br_Code " & _
"FROM View_StockValuation where Physical_Qty>0"

            RS = GetDataSet(Sqlstring, GBranch_Sqlstring)
            ' The whole dataset goes in one call. If the call throws, the catch block exits before
            ' the status row is marked.
            oWS.PostBranchStock(RS, gBranchCode)
            Me.Enabled = True

        Catch ex As Exception
            Me.Enabled = True
            WriteErrorLog(Err.Description, "cmdExportStockValuation_Click")
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & pkey)
        CloseSQLConnection()

    End Sub
    ''' <summary>
    ''' Pulls stock figures from the web service for gBranchCode. For each returned row it calls the
    ''' stored procedure AddOrModify_BranchStock on the local connection with branch code, quantity
    ''' and product code.
    ''' </summary>
    Private Sub cmdImportBranchStocks_WS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportBranchStocks_WS.Click
        OpenSQLConnection()
        Dim pkey As Decimal = GetMaxID_Upload("Branch Stock")
        Dim Sqlstring As String
        Dim row As DataRow
        Dim RS As DataSet
        Dim irow As Integer
        Dim oWS As WebReference.ObsatiaStockService
        Try
            Me.Enabled = False
            oWS = New WebReference.ObsatiaStockService
            oWS.Url = FTP
            oWS.Timeout = 4 * 3600000  '4 Hours
            ' getStock returns a DataSet, and only its first table is read.
            RS = oWS.getStock(gBranchCode)
            For irow = 0 To RS.Tables(0).Rows.Count - 1
                row = RS.Tables(0).Rows.Item(irow)
                ' Sqlstring is declared outside the Try block so the catch block can log the
                ' statement that failed. The result of each call is not checked, so only an
                ' exception stops the loop.
                Sqlstring = "AddOrModify_BranchStock '" & FixQuotes(GetStringValue(row.Item("br_code"))) & "'," & GetDecimalValue(row.Item("BranchStock")) & ",'" & FixQuotes(row.Item("CentralProductCode")) & "'"
                ExcuteQry_SqlConn_Scalar(Sqlstring, sqlConn)
            Next
            Me.Enabled = True
        Catch ex As Exception
            Me.Enabled = True
            WriteErrorLog(Err.Description & "  " & Sqlstring, "cmdImportBranchStocks_WS_Click")
            CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & pkey)
        CloseSQLConnection()
    End Sub
    ''' <summary>
    ''' Sends each clock-in/clock-out record not yet transferred to head office through
    ''' AddEmployeeClockIn. A record is flagged Transferred=1 only when that call returns True. Rows
    ''' where it returns False stay pending and are picked up on the next click.
    ''' </summary>
    Private Sub cmdEmployeeWorkingHours_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEmployeeWorkingHours.Click
        OpenSQLConnection()
        Me.Enabled = False

        Dim pkey As Decimal = GetMaxID_Upload("Employee Working Hours")
        ' isNull sets ClockedIn, ClockedOut and Pay to 0 and missing datetimes to 01/01/1900, so
        ' FormatDateAlongTime always gets a date. UserName comes from User_Logins. Br_Code is this
        ' branch's code embedded as a literal column.
        Dim sql As String = "Select ClockedID,(Select Usr_Fname from User_Logins where Usr_Code=UserCode) as UserName,isNull(ClockedIn,0) as ClockedIn,isNull(ClockedInDateTime,'01/01/1900') as ClockedInDateTime,isNull(ClockedOut,0)  as ClockedOut ,isNull(ClockedOutDateTime,'01/01/1900') as ClockedOutDateTime,isNull(Pay,0) as Pay,SalaryType,'" & FixQuotes(GetStringValue(gBranchCode)) & "' as Br_Code from User_ClockIn_ClockOut where (Transferred is null or Transferred=0) "
        Dim RS As SqlDataReader
        Try
            RS = GetValues_sql(sql, sqlConn)
            While RS.Read
                If ExcuteQry_SqlConn_Scalar("AddEmployeeClockIn " & RS.Item("ClockedID") & ",'" & FixQuotes(RS.Item("UserName")) & "'," & RS.Item("ClockedIn") & ",'" & FormatDateAlongTime(RS.Item("ClockedInDateTime")) & "'," & _
                    RS.Item("ClockedOut") & ",'" & FormatDateAlongTime(RS.Item("ClockedOutDateTime")) & "'," & _
                    RS.Item("Pay") & ",'" & FixQuotes(RS.Item("SalaryType")) & "','" & FixQuotes(RS.Item("Br_Code")) & "'", sqlConn_HO) Then
                    ' Each row is flagged as soon as it is accepted. A failure partway through
                    ' leaves earlier rows transferred and later ones pending.
                    conn.Execute("Update User_ClockIn_ClockOut set Transferred=1 where ClockedID=" & RS.Item("ClockedID"))
                End If
            End While
            RS.Close()
        Catch ex As Exception
            WriteErrorLog(Err.Description, "cmdEmployeeWorkingHours_Click")
            CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try

        CloseSQLConnection()
        ' The status row is marked only when the whole reader loop finished without an exception.
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & pkey)
        Me.Enabled = True
    End Sub
    ''' <summary>
    ''' Runs exactly the same stock history export as cmdExportStockHistory.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        cmdExportStockHistory_Click(Me, e)
    End Sub
End Class

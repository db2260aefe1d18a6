' Moves purchasing data between the branch database and head office. Branch purchase orders and
' their detail lines are pushed to head office through stored procedures on sqlConn_HO.
' Goods-received rows for this branch are pulled down into the branch, and supplier records
' changed at head office are copied in. The order and GRN handlers set a source row's Transferred
' flag only when the procedure's @error output comes back empty, so a rejected row is picked up
' again on the next click. The supplier import uses the branch's latest ModifiedDateTime as a
' high-water mark and finishes by updating BranchUploadStatus.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Data.SqlClient
Imports System.Web.Services.Protocols
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports System.IO.StringReader

Partial Public Class Form1
    Inherits System.Windows.Forms.Form
#Region "Export POS..."
    ''' <summary>
    ''' Sends every untransferred order header first, then every untransferred detail line, one
    ''' stored procedure call per row.
    ''' </summary>
    Private Sub cmdExportPOS_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExportPOS.Click
        Try
            Dim row As DataRow

            Dim TempStr As String

            ' The form stays disabled for the whole run so the button cannot start a second
            ' export, and both the success and error paths turn it back on.
            Me.Enabled = False
            OpenSQLConnection()

            'Export Purchase Orders first
            Dim dt As DataTable
            ' isNull makes a null Transferred count as not yet sent. Ordering by MODIFIEDDATETIME
            ' sends older changes to head office before newer ones.
            dt = Loaddatatable("Select * from Purchase_Orders where isNull(Transferred,0)=0 Order by MODIFIEDDATETIME", GBranch_Sqlstring)

            ' An exception on any row jumps to the catch. That skips the remaining headers and all
            ' detail lines, which keep Transferred=0 and are retried on the next run.
            For Each row In dt.Rows
                Dim com As SqlCommand = New SqlCommand("T_Purchase_Orders", sqlConn_HO)
                com.CommandType = CommandType.StoredProcedure

                com.Parameters.Add(New SqlParameter("@PUR_ORDER_CODE", SqlDbType.VarChar, 200)).Value = GetStringValue(row("PUR_ORDER_CODE"))
                ' Date columns are passed through unchanged, so a DBNull reaches the procedure as
                ' a SQL null rather than being converted.
                com.Parameters.Add(New SqlParameter("@ORDER_DATE", SqlDbType.DateTime)).Value = row("ORDER_DATE")
                com.Parameters.Add(New SqlParameter("@DELIVERY_DATE", SqlDbType.DateTime)).Value = row("DELIVERY_DATE")
                com.Parameters.Add(New SqlParameter("@NOTES", SqlDbType.VarChar, 200)).Value = GetStringValue(row("NOTES"))
                com.Parameters.Add(New SqlParameter("@SUPPLIER_CODE", SqlDbType.VarChar, 200)).Value = GetStringValue(row("SUPPLIER_CODE"))
                com.Parameters.Add(New SqlParameter("@IS_DELETED", SqlDbType.Char, 1)).Value = GetStringValue(row("IS_DELETED"))
                ' DELETED_BY is always sent as the fixed "0001", whatever the row holds.
                com.Parameters.Add(New SqlParameter("@DELETED_BY", SqlDbType.VarChar, 10)).Value = "0001"

                com.Parameters.Add(New SqlParameter("@STATUS", SqlDbType.VarChar, 50)).Value = GetStringValue(row("STATUS"))
                com.Parameters.Add(New SqlParameter("@FINISH_FLAG", SqlDbType.Char, 1)).Value = GetStringValue(row("FINISH_FLAG"))
                com.Parameters.Add(New SqlParameter("@BRANCHCODE", SqlDbType.VarChar, 50)).Value = GetStringValue(row("BRANCHCODE"))
                com.Parameters.Add(New SqlParameter("@CREATEDBY", SqlDbType.VarChar, 50)).Value = GetStringValue(row("CREATEDBY"))
                com.Parameters.Add(New SqlParameter("@CREATEDDATETIME", SqlDbType.DateTime)).Value = row("CREATEDDATETIME")
                com.Parameters.Add(New SqlParameter("@MODIFIEDBY", SqlDbType.VarChar, 50)).Value = GetStringValue(row("MODIFIEDBY"))
                com.Parameters.Add(New SqlParameter("@MODIFIEDDATETIME", SqlDbType.DateTime)).Value = row("MODIFIEDDATETIME")
                com.Parameters.Add(New SqlParameter("@CurrencyType", SqlDbType.VarChar, 50)).Value = GetStringValue(row("CurrencyType"))
                com.Parameters.Add(New SqlParameter("@ExchangeRate", SqlDbType.Float)).Value = GetDecimalValue(row("ExchangeRate"))
                com.Parameters.Add(New SqlParameter("@OrderUploadedAt", SqlDbType.DateTime)).Value = row("OrderUploadedAt")
                com.Parameters.Add(New SqlParameter("@BranchPurchase_FromHO", SqlDbType.Bit)).Value = GetBitValue(row("BranchPurchase_FromHO"))
                com.Parameters.Add(New SqlParameter("@TotalEx_VAT", SqlDbType.Money)).Value = GetDecimalValue(row("TotalEx_VAT"))
                com.Parameters.Add(New SqlParameter("@Total_VAT", SqlDbType.Money)).Value = GetDecimalValue(row("Total_VAT"))
                com.Parameters.Add(New SqlParameter("@TotalInc_VAT", SqlDbType.Money)).Value = GetDecimalValue(row("TotalInc_VAT"))
                com.Parameters.Add(New SqlParameter("@Supp_InvoiceRef", SqlDbType.VarChar, 50)).Value = GetStringValue(row("Supp_InvoiceRef"))
                com.Parameters.Add(New SqlParameter("@Br_Code", SqlDbType.VarChar, 10)).Value = GetStringValue(row("Br_Code"))

                ' The procedure reports a rejection through this output parameter rather than by
                ' raising an error, so a rejected row does not stop the loop.
                com.Parameters.Add(New SqlParameter("@error", SqlDbType.VarChar, 500)).Direction = ParameterDirection.Output

                com.ExecuteNonQuery()

                TempStr = GetStringValue(com.Parameters("@Error").Value)

                ' An empty error text is the only sign of success. On any message the local row
                ' keeps Transferred=0.
                If TempStr = "" Then
                    ' The flag is written on the local sqlConn, not on the head office connection
                    ' the procedure ran on, and it is keyed by the order code alone.
                    ExcuteQry_SqlConn_Scalar("Update Purchase_Orders set Transferred=1 where PUR_ORDER_CODE='" & FixQuotes(GetStringValue(row("PUR_ORDER_CODE"))) & "'", sqlConn)
                End If

                com = Nothing

            Next
            dt.Dispose()



            'export purchase order details
            dt = Loaddatatable("Select * from Purchase_Order_Details where isNull(Transferred,0)=0 Order by MODIFIEDDATE", GBranch_Sqlstring)

            ' Detail lines run after all headers, so the header for a line sent in this run has
            ' already been offered to head office.
            For Each row In dt.Rows
                Dim com As SqlCommand = New SqlCommand("T_PurchaseOrderDtls", sqlConn_HO)
                com.CommandType = CommandType.StoredProcedure

                com.Parameters.Add(New SqlParameter("@PUR_ORDER_CODE", SqlDbType.VarChar, 200)).Value = GetStringValue(row("PUR_ORDER_CODE"))
                com.Parameters.Add(New SqlParameter("@CentralProductCode", SqlDbType.VarChar, 50)).Value = GetStringValue(row("CentralProductCode"))
                com.Parameters.Add(New SqlParameter("@SUPP_PROD_CODE", SqlDbType.VarChar, 50)).Value = GetStringValue(row("SUPP_PROD_CODE"))
                com.Parameters.Add(New SqlParameter("@Notes", SqlDbType.VarChar, 250)).Value = GetStringValue(row("Notes"))
                com.Parameters.Add(New SqlParameter("@COST_PER_UOP", SqlDbType.Money)).Value = GetDecimalValue(row("COST_PER_UOP"))
                com.Parameters.Add(New SqlParameter("@QTY_IN_UOP", SqlDbType.Float)).Value = GetDecimalValue(row("QTY_IN_UOP"))
                com.Parameters.Add(New SqlParameter("@TOTAL_COST", SqlDbType.Money)).Value = GetDecimalValue(row("TOTAL_COST"))
                com.Parameters.Add(New SqlParameter("@QTY_RECEIVED", SqlDbType.Float)).Value = GetDecimalValue(row("QTY_RECEIVED"))
                com.Parameters.Add(New SqlParameter("@UOP_ID", SqlDbType.Float)).Value = GetDecimalValue(row("UOP_ID"))
                com.Parameters.Add(New SqlParameter("@QTY_IN_UOS", SqlDbType.Float)).Value = GetDecimalValue(row("QTY_IN_UOS"))
                com.Parameters.Add(New SqlParameter("@Vat_Percentage", SqlDbType.Float)).Value = GetDecimalValue(row("Vat_Percentage"))
                com.Parameters.Add(New SqlParameter("@OrderedDate_Cost_Per_UOP", SqlDbType.Money)).Value = GetDecimalValue(row("OrderedDate_Cost_Per_UOP"))
                com.Parameters.Add(New SqlParameter("@Total_Cost_IncVAT", SqlDbType.Money)).Value = GetDecimalValue(row("Total_Cost_IncVAT"))
                com.Parameters.Add(New SqlParameter("@ModifiedDate", SqlDbType.DateTime)).Value = row("ModifiedDate")
                com.Parameters.Add(New SqlParameter("@StockUpdatedAt", SqlDbType.DateTime)).Value = row("StockUpdatedAt")
                com.Parameters.Add(New SqlParameter("@error", SqlDbType.VarChar, 500)).Direction = ParameterDirection.Output

                com.ExecuteNonQuery()

                TempStr = GetStringValue(com.Parameters("@Error").Value)
                If TempStr = "" Then
                    ' A detail row is identified by order code plus CentralProductCode. If two
                    ' lines of one order share a product code, the first successful send flags
                    ' both.
                    ExcuteQry_SqlConn_Scalar("Update Purchase_Order_Details set Transferred=1 where PUR_ORDER_CODE='" & FixQuotes(GetStringValue(row("PUR_ORDER_CODE"))) & "' and CentralProductCode='" & FixQuotes(GetStringValue(row("CentralProductCode"))) & "'", sqlConn)
                End If

                com = Nothing
            Next
            ' The connections are closed only here or in the catch.
            CloseSQLConnection()
            Me.Enabled = True
        Catch ex As Exception
            ' UploadStarted is cleared only on this error path; the success path leaves it
            ' unchanged.
            WriteErrorLog(Err.Description, "cmdExportPOS_Click")
            CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
        End Try
    End Sub
#End Region
#Region "Import Purchase Orders"

    ''' <summary>
    ''' Pulls head office GRN rows for this branch into the branch through T_GRN, then flags each
    ''' accepted row on head office.
    ''' </summary>
    Private Sub cmdImportGRNS_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImportGRNS.Click
        Try
            Me.Enabled = False
            OpenSQLConnection()
            Dim dt As DataTable
            ' Only unsent GRN rows whose ObsatiaOrderRef starts with this branch's code and the
            ' first '/' are fetched, so "B01/123" belongs to branch "B01". A ref without a '/'
            ' gives LEFT a length of 0 and belongs to no branch.
            dt = Loaddatatable("Select * from TextproGRN where isNull(Transferred,0)=0 and  LEFT(ObsatiaOrderRef, CHARINDEX('/', ObsatiaOrderRef))='" & FixQuotes(gBranchCode) & "/' Order by DownloadDateTime", GHO_Sqlstring)

            'get ref
            Dim row As DataRow
            ' RowId is worked out once, so every row imported in this click shares one
            ' DownloadRef. For example, if the branch maximum is 41, all rows get 42. An empty
            ' table gives isNull(null,0)+1 = 1.
            Dim RowId As Long
            ' The lookup runs only when there is something to import; otherwise RowId stays 0 and
            ' the loop below does nothing.
            If dt.Rows.Count > 0 Then
                Dim dt2 As DataTable = Loaddatatable("Select isNull(max(DownloadRef),0)+1 from TextProGRN", GBranch_Sqlstring)
                RowId = dt2.Rows(0).Item(0)
                dt2.Dispose()
            End If

            For Each row In dt.Rows
                ' Unlike the export, this procedure runs on the branch connection sqlConn.
                Dim com As SqlCommand = New SqlCommand("T_GRN", sqlConn)
                com.CommandType = CommandType.StoredProcedure

                ' The order reference is passed as the raw column value, without GetStringValue.
                com.Parameters.Add(New SqlParameter("@poref", SqlDbType.VarChar, 20)).Value = row("ObsatiaOrderRef")
                com.Parameters.Add(New SqlParameter("@DownloadRef", SqlDbType.Int)).Value = RowId
                com.Parameters.Add(New SqlParameter("@ProductCode", SqlDbType.VarChar, 50)).Value = GetStringValue(row("ProductCode"))
                com.Parameters.Add(New SqlParameter("@quantitydespatched", SqlDbType.Float)).Value = GetDecimalValue(row("quantityDespatched"))
                com.Parameters.Add(New SqlParameter("@Complete", SqlDbType.VarChar, 1)).Value = GetStringValue(row("Complete"))
                ' CDate throws on a null DownloadDateTime, which ends the whole import through the
                ' catch.
                com.Parameters.Add(New SqlParameter("@DownloadDateTime", SqlDbType.DateTime)).Value = CDate(row("DownloadDateTime"))
                com.Parameters.Add(New SqlParameter("@Error", SqlDbType.VarChar, 500)).Direction = ParameterDirection.Output

                com.ExecuteNonQuery()

                Dim TempStr As String = GetStringValue(com.Parameters("@Error").Value)
                If TempStr = "" Then
                    ' GRNRef is concatenated without quotes, so it is treated as a numeric key.
                    ' The flag is set on head office, the side the row was read from.
                    ExcuteQry_SqlConn_Scalar("Update TextproGRN set Transferred=1 where GRNRef=" & row("GRNRef"), sqlConn_HO)
                End If
                com.Dispose()

            Next

            dt.Dispose()
            CloseSQLConnection()
            Me.Enabled = True
        Catch ex As Exception
            WriteErrorLog(Err.Description, "cmdImportGRNS_Click")
            CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Copies head office supplier rows changed since the branch's newest supplier timestamp into
    ''' the branch through AddOrUpdateSupplier.
    ''' </summary>
    Private Sub cmdImportSuppliers_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImportSuppliers.Click
        ' These first steps run outside the Try, so an error opening the connection or getting
        ' MaxID is not caught here.
        OpenSQLConnection()
        Me.Enabled = False
        ' MaxID is kept until the end, where it selects which BranchUploadStatus row is marked
        ' done.
        Dim MaxID As Decimal = GetMaxID_Upload("Suppliers")
        Dim SqlText As String
        Dim DataReader As SqlDataReader


        Dim MaxTime As Date
        Try
            Dim rs As New ADODB.Recordset
            ' The branch's newest ModifiedDateTime is read over the ADODB connection. An empty
            ' table gives 01/01/1900, so every head office row with a date passes the filter.
            rs = FetchRs("Select isNull(max(ModifiedDateTime),'01/01/1900') as MaxTime from Supplier_Details")
            If Not rs.EOF Then
                MaxTime = rs.Fields(0).Value
            End If
            rs.Close()
            ' The '>=' takes again head office rows stamped exactly at MaxTime, so rows sharing it
            ' that a stopped run left out still come. Rows with a null ModifiedDateTime never pass
            ' the filter and are never imported.
            DataReader = GetValues_sql("Select Supplier_Code,Supplier_Name,isNull(AddressLine1,'') as AddressLine1,isNull(Town,'') as Town,isNull(County,'') as County,isNull(PostCode,'') as PostCode,isNull(Supplier_Description,'') as Supplier_Description,isNull(LeadTime,'') as LeadTime,isNull(Condition_Of_Purchase,'') as Condition_Of_Purchase,isNull(PopUpNotes,'') as PopUpNotes,isNull(Mobile,'') as Mobile,isNull(PhoneNumber1,'') as PhoneNumber1,isNull(PhoneNumber2,'') as PhoneNumber2,isNull(Fax,'') as Fax,isNull(ContactPerson,'') as ContactPerson,isNull(Email,'') as Email,'0001' as CreatedBy,isnull(CreatedDateTime,'01/01/1900') as CreatedDateTime,'0001' as ModifiedBy,isnull(ModifiedDateTime,'01/01/1900') as ModifiedDateTime,Is_Deleted,isNull(Country,'') as Country,isNull(BankName,'') as BankName,isNull(SortCode,'') as SortCode,isNull(AccountNumber,'') as AccountNumber,isNull(CreditLimit,0) as CreditLimit,isNull(AddressLine2,'') as AddressLine2 from Supplier_Details where ModifiedDateTime>='" & FormatDateAlongTime(MaxTime) & "'  order by ModifiedDateTime", sqlConn_HO)

            ' Rows are streamed from head office in ModifiedDateTime order and applied one at a
            ' time. A failure partway through keeps the rows already applied, and they are fetched
            ' again next time by the '>=' filter.
            While DataReader.Read()

                ' Text columns go through FixQuotes inside single quotes, dates through
                ' FormatDateAlongTime, and CreditLimit is inserted unquoted as a number. CreatedBy
                ' and ModifiedBy arrive as the fixed '0001' from the select, and the branch code
                ' is appended as the last argument.
                SqlText = "AddOrUpdateSupplier '" & FixQuotes(DataReader.Item("Supplier_Code")) & "','" & FixQuotes(DataReader.Item("Supplier_Name")) & "','" & FixQuotes(DataReader.Item("AddressLine1")) & "','" & FixQuotes(DataReader.Item("Town")) & "','" & FixQuotes(DataReader.Item("County")) & "','" & FixQuotes(DataReader.Item("PostCode")) & "','" & FixQuotes(DataReader.Item("Supplier_Description")) & "','" & FixQuotes(DataReader.Item("LeadTime")) & "','" & FixQuotes(DataReader.Item("Condition_Of_Purchase")) & "','" & FixQuotes(DataReader.Item("PopUpNotes")) & "','" & FixQuotes(DataReader.Item("Mobile")) & "','" & FixQuotes(DataReader.Item("PhoneNumber1")) & "','" & FixQuotes(DataReader.Item("PhoneNumber2")) & "','" & FixQuotes(DataReader.Item("Fax")) & "','" & FixQuotes(DataReader.Item("ContactPerson")) & "','" & FixQuotes(DataReader.Item("Email")) & "','" & FixQuotes(DataReader.Item("CreatedBy")) & "','" & FormatDateAlongTime(DataReader.Item("CreatedDateTime")) & "','" & FixQuotes(DataReader.Item("ModifiedBy")) & "','" & FormatDateAlongTime(DataReader.Item("ModifiedDateTime")) & "','" & FixQuotes(DataReader.Item("Is_Deleted")) & "','" & FixQuotes(DataReader.Item("Country")) & "','" & FixQuotes(DataReader.Item("BankName")) & "','" & FixQuotes(DataReader.Item("SortCode")) & "','" & FixQuotes(DataReader.Item("AccountNumber")) & "'," & DataReader.Item("CreditLimit") & ",'" & FixQuotes(DataReader.Item("AddressLine2")) & "','" & FixQuotes(gBranchCode) & "'"
                ExcuteQry_SqlConn_Scalar(SqlText, sqlConn)

            End While
            DataReader.Close()
            CloseSQLConnection()
        Catch ex As Exception
            ' The command text is logged before the error so the failing supplier can be
            ' identified. It is empty if the failure came before the first row.
            WriteErrorLog(SqlText, "cmdImportSuppliers_Click")
            WriteErrorLog(Err.Description, "cmdImportSuppliers_Click")
            CloseSQLConnection()
            Me.Enabled = True
            ' Returning here skips the status update, so a failed run leaves BranchUploadStatus as
            ' it was.
            Return
        End Try
        ' Status=1 is written only after every fetched supplier has been applied and the reader
        ' closed.
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & MaxID)
        Me.Enabled = True
    End Sub

#End Region

End Class

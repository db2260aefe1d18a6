Imports ADODB
Imports ADODB.DataTypeEnum
Imports ADODB.ParameterDirectionEnum
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum
Imports ADODB.CommandTypeEnum
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml
Imports Microsoft.Win32


Partial Public Class Form1

    Inherits System.Windows.Forms.Form

#Region "Stock Transfer"

    ''' <summary>
    ''' Receives stock sent to this branch from other branches. Head office lines addressed to
    ''' gBranchCode, marked ExternalBranch and not yet transferred, are grouped into one
    ''' StockIn_Master per movement code and source branch. Each line is then booked into the
    ''' shop-floor location with UpdateStockTransfer and flagged at head office, so it is not
    ''' fetched again.
    ''' </summary>
    Private Sub cmdImportStockTransfer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdImportStockTransfer.Click

        OpenSQLConnection()
        Dim rs As SqlDataReader = GetValues_sql("Select Location_Code from Locations_Master where ShopFloor='Y'", sqlConn)
        If rs.HasRows = False Then
            rs.Close() : CloseSQLConnection()
            MsgBox("The shop floor hasn't been set", MsgBoxStyle.Critical, Apptitle) : Exit Sub
        End If
        Dim toLocation As String
        ' If several locations have ShopFloor='Y', toLocation ends up as the last one the reader
        ' returns.
        While rs.Read
            toLocation = rs("Location_Code")
        End While
        rs.Close()

        Dim MaxID As Decimal = GetMaxID_Upload("Stock In")
        Me.Enabled = False
        Dim newID As Decimal
        Dim MovementCode As String
        Dim SqlQry As String
        Try
            ' The ordering by Br_Code then ProductMovementCode keeps the lines of one movement
            ' next to each other. The master-per-movement check below depends on that. Only lines
            ' with Transferred 0 or NULL are read, so flagged lines never come back.
            SqlQry = "Select ProductMovementCode,ProductMovementDetailID,Br_Code as FromLocation,CentralProductCode,Quantity,CostPrice,MovedDateTime,(Select sum(CostPrice) from ProductMovement_Dtl P where P.ProductMovementCode=ProductMovement_Dtl.ProductMovementCode) as TotalCostPrice from ProductMovement_Dtl where ExternalBranch=1 and ToLocation='" & gBranchCode & "' and (Transferred=0 or Transferred is Null) order by Br_Code,ProductMovementCode"
            rs = GetValues_sql(SqlQry, sqlConn_HO)
            If rs.HasRows Then
                While rs.Read()
                    ' Each movement from a branch gets a stock in of its own.
                    If newID = 0 Or MovementCode <> rs("ProductMovementCode") & "/" & rs("FromLocation") Then
                        ' The key joins code and source, so movement 42 from branch B01 gives
                        ' "42/B01". newID is 0 before the first row, which forces a master for it,
                        ' and every later change of key starts a new master.
                        MovementCode = rs("ProductMovementCode") & "/" & rs("FromLocation")
                        newID = getMaxTableId("StockIn_Master", "StockIn_MasterID")
                        ' A new master is inserted as 'Confirmed' with total 0 and an empty
                        ' received-from branch. Its StockIn_DateTime is the movement's
                        ' MovedDateTime and its CreatedDateTime is now. BranchMovementCode holds
                        ' the head office movement code.
                        SqlQry = "insert into StockIn_Master (StockInStatus,StockIn_MasterID,StockIn_DateTime,CreatedDateTime,StockIn_TotalValue,StockIn_EnteredBy,StockIn_Received_From_Br_Code,Br_Code,BranchMovementCode) values ('Confirmed'," & newID & ",'" & FormatDateAlongTime(CDate(rs("MovedDateTime"))) & "','" & FormatDateAlongTime(Date.Now) & "',0,'0001','','" & gBranchCode & "','" & rs("ProductMovementCode") & "')"
                        ExcuteQry_SqlConn_Scalar(SqlQry, sqlConn)
                    End If
                    ' Each line is posted with product, cost, quantity, the current master id, the
                    ' head office detail id, the source branch and the shop-floor location. The
                    ' result is not checked.
                    ExcuteQry_SqlConn_Scalar("UpdateStockTransfer '" & FixQuotes(rs("CentralProductCode")) & "',''," & rs("CostPrice") & "," & rs("Quantity") & ",'" & gBranchCode & "'," & newID & "," & rs("ProductMovementDetailID") & ",'" & rs("FromLocation") & "','" & toLocation & "','0001',1,'" & FormatDateAlongTime(Date.Now) & "'", sqlConn)
                    ' The head office flag is keyed by detail id, movement code and source branch.
                    ' It is written per line, so an exception after some lines leaves only those
                    ' lines flagged.
                    conn_HO.Execute("Update ProductMovement_Dtl set transferred=1 where ProductMovementDetailID=" & rs("ProductMovementDetailID") & " and ProductMovementCode=" & rs("ProductMovementCode") & " and Br_Code='" & rs("FromLocation") & "'")

                End While
            End If
            rs.Close()
            CloseSQLConnection()
        Catch ex As Exception
            WriteErrorLog(Err.Description, "cmdImportStockTransfer_Click")
            CloseSQLConnection()
            UploadStarted = False : Me.Enabled = True : Exit Sub
        End Try
        Me.Enabled = True
        ' The status row for "Stock In" is marked only after the loop finished without an
        ' exception.
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & MaxID)

    End Sub

    ''' <summary>
    ''' XML-file route for the same transfer. It downloads
    ''' ProductMovement_Dtl_&lt;BranchCode&gt;.XML and upserts one StockIn_Master per movement code
    ''' and source branch and one StockIn_Dtl per detail id and source branch. Re-reading the same
    ''' file updates rows instead of adding new ones.
    ''' </summary>
    Private Sub ImportStocks(ByVal BranchCode As String)
        ' Row attributes are read by position: 0 movement code, 1 detail id, 2 source branch, 3
        ' product code, 4 quantity, 5 price, 6 movement date, 7 total value.
        Me.Enabled = False
        Dim MaxID As Decimal = GetMaxID_Upload("Stock In")

        Dim reader As XmlTextReader

        Try
            ' A failed download or a missing file counts as nothing to import. The status row is
            ' still set to 1 and the method returns.
            If FtpFile(Application.StartupPath & "\Upload\ProductMovement_Dtl_" & BranchCode & ".XML", False, False, Application.StartupPath & "\Upload\ProductMovement_Dtl_" & BranchCode & ".XML", gBranchCode) = False Then
                conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & MaxID)
                Me.Enabled = True : Exit Sub
            End If
            If System.IO.File.Exists(Application.StartupPath & "\Upload\ProductMovement_Dtl_" & BranchCode & ".XML") = False Then
                conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & MaxID)
                Me.Enabled = True : Exit Sub
            End If
            reader = New XmlTextReader(Application.StartupPath & "\Upload\ProductMovement_Dtl_" & BranchCode & ".XML")
        Catch
            WriteErrorLog(Err.Description, "cmdImportStockTransfer_Click") : Me.Enabled = True : Exit Sub
        End Try

        reader.WhitespaceHandling = WhitespaceHandling.None
        reader.XmlResolver = Nothing
        ' The two reads step past the opening nodes. Because whitespace nodes are suppressed, each
        ' read in the loop lands on the next row element. The first node that is not a start
        ' element ends the loop.
        reader.Read() : reader.Read()
        Dim rs As New ADODB.RecordsetClass
        Do While reader.EOF = False
            reader.Read()
            If reader.IsStartElement = False Then Exit Do
            Dim rsStockInDtl As New ADODB.RecordsetClass
            Dim newID As Decimal
            Try
                ' Both IDs are parsed as decimals with the invariant culture before they are
                ' concatenated unquoted into the lookups below. A non-numeric value throws and
                ' ends the import through the catch block.
                Dim movementCode As String = Decimal.Parse(reader.GetAttribute(0), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
                Dim movementDtlId As String = Decimal.Parse(reader.GetAttribute(1), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
                Dim fromBranch As String = FixQuotes(reader.GetAttribute(2))
                rs = FetchRs("Select * from StockIn_Master where BranchMovementCode=" & movementCode & " and StockIn_Received_From_Br_Code='" & fromBranch & "'")
                ' A new master gets status "To be confirmed", the next StockIn_MasterID and the
                ' movement date. An existing master keeps its id, status and dates, while the
                ' fields below are overwritten on every element.
                If rs.EOF Then
                    rs.AddNew()
                    rs("StockInStatus").Value = "To be confirmed"
                    rs("StockIn_MasterID").Value = getMaxTableId("StockIn_Master", "StockIn_MasterID")

                    Dim newdate As Object

                    newdate = reader.GetAttribute(6)
                    ' The 'T' between date and time in the XML value is replaced with a space so
                    ' CDate can parse it. The value is then normalised by FormatDateAlongTime
                    ' before it is stored.
                    newdate = FormatDateTime(CDate(Replace(CStr(newdate), "T", " ")), DateFormat.GeneralDate)

                    newdate = FormatDateAlongTime(CDate(newdate))

                    rs("StockIn_DateTime").Value = newdate
                    rs("CreatedDateTime").Value = newdate
                End If
                ' The master id is read before Update so the detail row below can point to it
                ' through StockIn_MstId.
                newID = rs("StockIn_MasterID").Value()
                rs("StockIn_TotalValue").Value = reader.GetAttribute(7)
                rs("StockIn_EnteredBy").Value = "0001"
                rs("StockIn_Received_From_Br_Code").Value = reader.GetAttribute(2)
                rs("Br_Code").Value = gBranchCode
                rs("BranchMovementCode").Value = reader.GetAttribute(0)
                rs.Update()
                rs.Close()

                ' The detail row is found by head office detail id and source branch. When it is
                ' missing a new row is added, and either way every field below is rewritten.
                rsStockInDtl = FetchRs("Select * from StockIn_Dtl where BranchStockMovementDtlId=" & movementDtlId & " and FromBranch='" & fromBranch & "'")
                If rsStockInDtl.EOF Then
                    rsStockInDtl.AddNew()
                End If

                rsStockInDtl("CentralProductCode").Value = reader.GetAttribute(3)
                rsStockInDtl("Description").Value = ""
                rsStockInDtl("Price").Value = (reader.GetAttribute(5))
                rsStockInDtl("ReceivedQty").Value = reader.GetAttribute(4)
                rsStockInDtl("Br_Code").Value = gBranchCode
                rsStockInDtl("StockIn_MstId").Value = newID
                rsStockInDtl("BranchStockMovementDtlId").Value = (reader.GetAttribute(1))
                rsStockInDtl("FromBranch").Value = reader.GetAttribute(2)
                rsStockInDtl.Update()
                rsStockInDtl.Close()
            Catch
                ' An error on any element closes the reader and stops the import. Rows already
                ' written for earlier elements stay, and the status row is not marked.
                reader.Close()
                WriteErrorLog(Err.Description, "cmdImportStockTransfer_Click") : Me.Enabled = True : Exit Sub
            End Try
        Loop
        reader.Close()
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & MaxID)
        Me.Enabled = True
    End Sub

#End Region

#Region "Import Family group master & Detail Deleted records & update each branch"
    ''' <summary>
    ''' Downloads FamilyGroup_MASTERIDS.XML and rebuilds the 'Family Group Master' entries in
    ''' DeletedTableIDS from its elements. It then deletes every local family group master, and its
    ''' detail rows, whose ID is not in that list. The list therefore works as the set of IDs to
    ''' keep.
    ''' </summary>
    Private Sub cmdDeletedFamilyGroupMaster_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDeletedFamilyGroupMaster.Click
        OpenConnection()
        Me.Enabled = False
        Dim MaxID As Decimal = GetMaxID_Upload("Family Group MasterIDS")

        Dim reader As XmlTextReader

        Try
            If FtpFile(Application.StartupPath & "\Upload\FamilyGroup_MASTERIDS.XML", False, False, "", "") = False Then
                conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & MaxID)
                Me.Enabled = True : Exit Sub
            End If
            Dim xmlFile As String = Application.StartupPath & "\Upload\FamilyGroup_MASTERIDS.XML"
            If System.IO.File.Exists(xmlFile) = False Then
                conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & MaxID)
                Me.Enabled = True : Exit Sub
            End If

            reader = New XmlTextReader(Application.StartupPath & "\Upload\FamilyGroup_MASTERIDS.XML")
        Catch
            WriteErrorLog(Err.Description, "cmdDeletedFamilyGroupMaster_Click") : Me.Enabled = True : Exit Sub
        End Try

        ' The two reads step past the opening nodes, so each loop read lands on the next ID
        ' element.
        reader.WhitespaceHandling = WhitespaceHandling.None
        reader.XmlResolver = Nothing
        reader.Read() : reader.Read()

        OpenConnection()

        ' Clearing the old entries first means the list after the loop holds exactly the IDs in
        ' this file.
        conn.Execute("Delete from DeletedTableIDS where TableName='Family Group Master'")
        Dim rs As New ADODB.RecordsetClass
        Do While reader.EOF = False
            reader.Read()
            If reader.IsStartElement = False Then Exit Do

            Try
                ' A fresh recordset is opened for each element and receives one new row holding
                ' attribute 0 as IDValue.
                rs = FetchRs("Select TableName,IDValue from DeletedTableIDS ")
                rs.AddNew()

                rs("TableName").Value = "Family Group Master"
                rs("IDValue").Value = (reader.GetAttribute(0))

                rs.Update() : rs.Close()
            Catch
                reader.Close()
                WriteErrorLog(Err.Description, "cmdDeletedFamilyGroupMaster_Click") : Me.Enabled = True : Exit Sub
            End Try

        Loop
        reader.Close()
        ' If the file has no ID elements, the list is empty. The NOT IN tests below are then true
        ' for every row, and all family group masters and details are deleted.
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & MaxID)

        ' Detail rows are removed before their masters. This clears the detail rows that point at
        ' masters about to be deleted.
        conn.Execute("Delete from Product_FamilyGroup_Detail where FamilyGroup_MasterID not in (Select IDValue from DeletedTableIDS where  TableName='Family Group Master')")
        conn.Execute("Delete from Product_FamilyGroup_Master where FamilyGroupID not in (Select IDValue from DeletedTableIDS where  TableName='Family Group Master')")


        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Same scheme for detail rows. The 'Family Group Detail' list in DeletedTableIDS is rebuilt
    ''' from FamilyGroup_DetailIDS.XML, and every Product_FamilyGroup_Detail row whose own ID is not
    ''' listed is deleted.
    ''' </summary>
    Private Sub cmdImportDeletedFamilyGroupDetail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdImportDeletedFamilyGroupDetail.Click
        OpenConnection()
        Me.Enabled = False
        Dim MaxID As Decimal = GetMaxID_Upload("Family Group DetailIDS")

        Dim reader As XmlTextReader

        Try
            If FtpFile(Application.StartupPath & "\Upload\FamilyGroup_DetailIDS.XML", False, False, "", "") = False Then
                conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & MaxID)
                Me.Enabled = True : Exit Sub
            End If
            Dim xmlFile As String = Application.StartupPath & "\Upload\FamilyGroup_DetailIDS.XML"
            If System.IO.File.Exists(xmlFile) = False Then
                conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & MaxID)

                Me.Enabled = True : Exit Sub
            End If

            reader = New XmlTextReader(Application.StartupPath & "\Upload\FamilyGroup_DetailIDS.XML")
        Catch
            WriteErrorLog(Err.Description, "cmdImportDeletedFamilyGroupDetail_Click") : Me.Enabled = True : Exit Sub
        End Try

        reader.WhitespaceHandling = WhitespaceHandling.None
        reader.XmlResolver = Nothing
        reader.Read() : reader.Read()

        OpenConnection()
        ' Only entries tagged 'Family Group Detail' are cleared, so the master list from the other
        ' import is left alone.
        conn.Execute("Delete from DeletedTableIDS where TableName='Family Group Detail'")

        Dim rs As New ADODB.RecordsetClass
        Do While reader.EOF = False
            reader.Read()
            If reader.IsStartElement = False Then Exit Do

            Try
                rs = FetchRs("Select TableName,IDValue from DeletedTableIDS ")
                rs.AddNew()

                rs("TableName").Value = "Family Group Detail"
                rs("IDValue").Value = (reader.GetAttribute(0))

                rs.Update() : rs.Close()
            Catch
                reader.Close()
                WriteErrorLog(Err.Description, "cmdImportDeletedFamilyGroupDetail_Click") : Me.Enabled = True : Exit Sub
            End Try

        Loop
        reader.Close()
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & MaxID)

        ' As with the master import, an empty file empties the list, and this statement then
        ' removes every detail row.
        conn.Execute("Delete from Product_FamilyGroup_Detail where FamilyGroup_DetailId not in (Select IDValue from DeletedTableIDS where  TableName='Family Group Detail')")

        Me.Enabled = True
    End Sub
#End Region

#Region "Import barcodes that were deleted at HO and update that at each branch"
    ''' <summary>
    ''' Applies barcode deletions made at head office. Local NULL ModifiedDateTime values are first
    ''' set to 01/01/1900, so the MAX below has a date whenever any barcode row exists.
    ''' </summary>
    Private Sub cmdImportDeletedBarCodes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdImportDeletedBarCodes.Click
        OpenSQLConnection()
        conn.Execute("Update Product_Supplier_BarCodes set ModifiedDateTime='01/01/1900' where ModifiedDateTime is Null")

        Me.Enabled = False
        Dim MaxID As Decimal = GetMaxID_Upload("Deleted Barcodes")

        Try
            ' Only head office deletions at or after the newest local ModifiedDateTime are
            ' fetched. With local barcodes last modified at time T, anything deleted at head
            ' office before T is skipped.
            Dim rs As SqlClient.SqlDataReader = GetValues_sql("Select DeletedBarCode from DeletedBarCodes where DeletedDateTime>=(Select top 1 max(ModifiedDateTime) from Product_Supplier_BarCodes)", sqlConn_HO)
            While rs.Read
                ' The IDs are first staged in the local DeletedBarCodes table, stamped with the
                ' current time.
                ExcuteQry_SqlConn_Scalar("Insert into DeletedBarCodes values ('" & FixQuotes(rs("DeletedBarCode")) & "',getdate())", sqlConn)
            End While
            rs.Close()

            ' Every staged ID is matched against Product_Supplier_Id, so supplier barcodes with
            ' those IDs are deleted.
            conn.Execute("Delete from Product_Supplier_BarCodes where Product_Supplier_Id in (Select DeletedBarCode from DeletedBarCodes)")
            ' Emptying the staging table means each run applies only the IDs it fetched itself.
            conn.Execute("Delete from DeletedBarCodes")
        Catch
            WriteErrorLog(Err.Description, "cmdImportDeletedBarCodes_Click")
            CloseSQLConnection()
            UploadStarted = False : Me.Enabled = True : Exit Sub
        End Try

        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & MaxID)
        CloseSQLConnection()
        Me.Enabled = True
    End Sub
#End Region


End Class

Imports System
Imports ADODB
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Threading
Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Brings colours and then sizes from head office, each in its own Try with its own upload
    ''' status flag. Both follow the same steps: take the newest local ModifiedDateTime, refill
    ''' DeletedTableIDS with every ID head office holds, delete local rows whose ID is not in that
    ''' list, then upsert head office rows changed at or after the local maximum.
    ''' </summary>
    Private Sub CMDSIZES_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMDSIZES.Click
        Dim rs As SqlDataReader
        Call OpenSQLConnection()
        Me.Enabled = False
        ' This ID is fetched before any data is read. It is used only to mark the "Colors" upload
        ' done once the first Try finishes without error.
        Dim maxid As Decimal = GetMaxID_Upload("Colors")
        Dim ADORS As ADODB.Recordset
        Dim Ts As String
        Dim MaxDate As DateTime
        Try
            ' An empty Products_Colors_List yields the 1900 fallback, so every dated head office
            ' colour is treated as new.
            ADORS = FetchRs("Select isNull(max(ModifiedDateTime),'01/01/1900') as MaxTime from Products_Colors_List")
            If (ADORS.EOF = False) Then
                MaxDate = ADORS.Fields.Item(0).Value
            End If
            ADORS.Close()
            ' The 'Colors' ID list is cleared before it is refilled. Without this, IDs from an
            ' earlier run would stay in it and colours since removed at head office would survive
            ' the prune.
            conn.Execute("Delete from DeletedTableIDS where TableName='Colors'")
            rs = GetValues_sql("Select ColorID from Products_Colors_List", sqlConn_HO)
            While rs.Read
                Call ExcuteQry_SqlConn_Scalar("insert into DeletedTableIDS values ('Colors'," & GetDecimalValue(rs.Item("ColorID")) & ")", sqlConn)
            End While
            rs.Close()
            ' Any local colour whose ID head office no longer sends is removed. If head office
            ' returns no colours at all, the list is empty and every local colour is deleted.
            Call ExcuteQry_SqlConn_Scalar("Delete from Products_Colors_List where ColorID not in (Select IDValue from DeletedTableIDS where TableName='Colors')", sqlConn)
            ' The '>=' fetches again the rows stamped exactly at MaxDate, so rows sharing that
            ' time that a stopped run left out still arrive. A null ModifiedDateTime never passes
            ' the filter, so such rows are never upserted.
            rs = GetValues_sql("Select ColorID,ColorName,isnull(CreatedDateTime,'01/01/1900') as CreatedDateTime,ModifiedDateTime" & _
                " from Products_Colors_List where ModifiedDateTime>='" & FormatDateAlongTime(MaxDate) & "'  order by ModifiedDateTime", sqlConn_HO)
            While rs.Read
                ' ColorID is placed unquoted as a number, CreatedBy is fixed at '0001', and the
                ' branch code is the last argument.
                Call ExcuteQry_SqlConn_Scalar("AddOrUpdate_Color " & GetDecimalValue(rs.Item("ColorID")) & ",'" & FixQuotes(rs.Item("ColorName")) & "','0001','" & FormatDateAlongTime(rs.Item("CreatedDateTime")) & "','" & FormatDateAlongTime(rs.Item("ModifiedDateTime")) & "','" & gBranchCode & "'", sqlConn)
            End While
            rs.Close()
        Catch ex As Exception
            WriteErrorLog(Err.Description, Ts)
            WriteErrorLog(Err.Description, "Error at Colors download...CMDSIZES_Click")
            Call CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
            ' Leaving here skips both status updates. A colour failure therefore also stops the
            ' sizes sync for this click.
            Exit Sub
        End Try
        ' Colours are flagged done only after their Try succeeded. maxid is then reused for the
        ' "Sizes" upload.
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & maxid)
        maxid = GetMaxID_Upload("Sizes")
        Dim ADORSsize As ADODB.Recordset

        Try
            ADORSsize = FetchRs("Select isNull(max(ModifiedDateTime),'01/01/1900') as MaxTime from Sizes_Master")
            Dim MaxDatesize As DateTime
            If (ADORSsize.EOF = False) Then
                MaxDatesize = ADORSsize.Fields.Item(0).Value
            End If
            ADORSsize.Close()
            ' Sizes_Dtl is pruned before Sizes_Master, using the same clear, refill and delete
            ' steps under its own 'Sizes Detail' key.
            conn.Execute("Delete from DeletedTableIDS where TableName='Sizes Detail'")
            rs = GetValues_sql("Select SizeDtlId from Sizes_Dtl", sqlConn_HO)
            While rs.Read
                Call ExcuteQry_SqlConn_Scalar("insert into DeletedTableIDS values ('Sizes Detail'," & GetDecimalValue(rs.Item("SizeDtlId")) & ")", sqlConn)
            End While
            rs.Close()
            Call ExcuteQry_SqlConn_Scalar("Delete from Sizes_Dtl where SizeDtlId not in (Select IDValue from DeletedTableIDS where TableName='Sizes Detail')", sqlConn)

            ' Masters are pruned under the separate 'Sizes Master' key, so the two ID lists in
            ' DeletedTableIDS do not mix.
            conn.Execute("Delete from DeletedTableIDS where TableName='Sizes Master'")
            rs = GetValues_sql("Select SizesMasterID from Sizes_Master", sqlConn_HO)
            While rs.Read
                Call ExcuteQry_SqlConn_Scalar("insert into DeletedTableIDS values ('Sizes Master'," & GetDecimalValue(rs.Item("SizesMasterID")) & ")", sqlConn)
            End While
            rs.Close()
            Call ExcuteQry_SqlConn_Scalar("Delete from Sizes_Master where SizesMasterID not in (Select IDValue from DeletedTableIDS where TableName='Sizes Master')", sqlConn)

            ' Only masters changed at or after the newest local Sizes_Master time are upserted.
            ' The detail table has no time of its own here.
            rs = GetValues_sql("Select SizesMasterID,SizeName,isnull(CreatedDateTime,'01/01/1900') as CreatedDateTime,ModifiedDateTime" & _
                " from Sizes_Master where ModifiedDateTime>='" & FormatDateAlongTime(MaxDatesize) & "'  order by ModifiedDateTime", sqlConn_HO)
            While rs.Read
                Call ExcuteQry_SqlConn_Scalar("AddOrUpdate_SizesMaster " & GetDecimalValue(rs.Item("SizesMasterID")) & ",'" & FixQuotes(rs.Item("SizeName")) & "','0001','" & FormatDateAlongTime(rs.Item("CreatedDateTime")) & "','" & FormatDateAlongTime(rs.Item("ModifiedDateTime")) & "','" & gBranchCode & "'", sqlConn)
            End While
            rs.Close()
            ' Details are chosen by their master's ModifiedDateTime and run after the masters, so
            ' each detail's master has already been upserted. A detail changed at head office
            ' without a change to its master's timestamp is not fetched.
            rs = GetValues_sql("Select SizeDtlId,Size_MasterID,SizeDtlName from Sizes_dtl" & _
                " where Size_MasterID in (Select SizesMasterID" & _
                " from Sizes_Master where ModifiedDateTime>='" & FormatDateAlongTime(MaxDatesize) & "')", sqlConn_HO)
            While rs.Read
                Call ExcuteQry_SqlConn_Scalar("AddOrUpdate_SizesDetail " & GetDecimalValue(rs.Item("SizeDtlId")) & "," & GetDecimalValue(rs.Item("Size_MasterID")) & ",'" & FixQuotes(rs.Item("SizeDtlName")) & "','" & gBranchCode & "'", sqlConn)
            End While
            rs.Close()
            Call CloseSQLConnection()
        Catch ex As Exception
            WriteErrorLog(Err.Description, "Error at sizes download...CMDSIZES_Click")
            Call CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & maxid)
        Me.Enabled = True
        Exit Sub
    End Sub

    ''' <summary>
    ''' Season codes are copied whole on every run. There is no date filter and no pruning, so codes
    ''' removed at head office stay in the branch.
    ''' </summary>
    Private Sub cmdImportseasoncodes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportseasoncodes.Click
        Call OpenSQLConnection()
        Me.Enabled = False
        Dim maxid As Decimal = GetMaxID_Upload("Season Codes")
        Dim rs As SqlDataReader
        Try
            rs = GetValues_sql("Select * from SeasonCodes", sqlConn_HO)
            While rs.Read
                ' SeasonID, StartWeek, EndWeek and YearNumber go unquoted as numbers. Unlike the
                ' other upserts, no branch code is passed.
                Call ExcuteQry_SqlConn_Scalar("AddOrModifySeasonCodes " & GetDecimalValue(rs.Item("SeasonID")) & ",'" & FixQuotes(rs.Item("SeasonCode")) & "'," & GetDecimalValue(rs.Item("StartWeek")) & "," & GetDecimalValue(rs.Item("EndWeek")) & "," & GetDecimalValue(rs.Item("YearNumber")), sqlConn)
            End While
            rs.Close()
            Call CloseSQLConnection()
        Catch ex As Exception
            WriteErrorLog(Err.Description, "cmdImportVAT_Click")
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & maxid)
        Me.Enabled = True
        Exit Sub
    End Sub

    Private Sub cmdImportotherbranchstocks_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportotherbranchstocks.Click
        ImportBranchesStock()

    End Sub


    ''' <summary>
    ''' For each active branch other than this one, the stock list is fetched from the web service
    ''' and stored locally. The branch's stock is zeroed first, so products missing from the
    ''' response end at 0. The status flag is set only if every branch completes.
    ''' </summary>
    Private Sub ImportBranchesStock()
        Call OpenSQLConnection()
        Me.Enabled = False
        Dim ds As DataSet
        Dim maxid As Decimal = GetMaxID_Upload("Branch Stock")
        Try
            Dim BrRs As DataTable = Loaddatatable("Select BranchCode from Branches_List where Active=1 and branchcode<>'" & gBranchCode & "'", GBranch_Sqlstring)
            For i As Integer = 0 To BrRs.Rows.Count - 1
                Dim ws As New WebReference.ObsatiaStockService
                ws.Url = FTP
                ' The timeout is in milliseconds, so 14400000 allows each call up to four hours.
                ws.Timeout = 14400000
                ' The call comes before the zeroing. If the service fails, that branch keeps its
                ' previous figures, and branches already processed stay updated.
                ds = ws.getStock_bybranch(BrRs.Rows(i).Item(0))
                ExcuteQry_SqlConn_Scalar("Update BranchStocks set BranchStock=0 where Br_Code='" & FixQuotes(BrRs.Rows(i).Item(0)) & "'", sqlConn)
                For j As Integer = 0 To ds.Tables(0).Rows.Count - 1
                    ' The branch code for each upsert comes from the returned row, while the
                    ' zeroing above uses the loop's branch code.
                    ExcuteQry_SqlConn_Scalar("AddOrModify_BranchStock '" & FixQuotes(ds.Tables(0).Rows(j).Item("br_code")) & "'," & GetDecimalValue(ds.Tables(0).Rows(j).Item("BranchStock")) & ",'" & FixQuotes(ds.Tables(0).Rows(j).Item("CentralProductCode")) & "'", sqlConn)
                Next
                ds.Dispose()
                ws = Nothing
            Next
            Call CloseSQLConnection()
        Catch ex As Exception
            WriteErrorLog(Err.Description, "ImportBranchesStock_1")
            Call CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & maxid)
        Me.Enabled = True

    End Sub

    Private Sub cmdUploadToHO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUploadToHO.Click
    End Sub

    Private Sub lblStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblStatus.Click

    End Sub

    ''' <summary>
    ''' Credit notes are synced both ways. First, for each listed branch (active or not, this one
    ''' included), head office rows changed at or after the branch's newest local time for that
    ''' branch are pulled in. Then this branch's own rows are pushed to head office, using head
    ''' office's newest time as the cutoff.
    ''' </summary>
    Private Sub cmdExportNImportCreditNotes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportNImportCreditNotes.Click
        Call OpenSQLConnection()
        Dim maxid As Decimal = GetMaxID_Upload("Credit Notes")
        Try
            Me.Enabled = False
            Dim ds, MaxDateTable As Data.DataTable
            Dim Modified As Data.DataTable
            Dim BRs As Data.DataTable
            BRs = Loaddatatable("Select BranchCode from Branches_List", GBranch_Sqlstring)
            For i As Integer = 0 To BRs.Rows.Count - 1
                ' The cutoff is read from the branch database for each branch code. The 1900
                ' fallback means a branch with no local notes takes every dated head office note.
                MaxDateTable = Loaddatatable("Select isNull(max(modifiedDateTime),'01/01/1900') from CreditNote where Br_code='" & FixQuotes(BRs.Rows(i).Item("BranchCode")) & "'", GBranch_Sqlstring)
                Modified = Loaddatatable("Select * from Creditnote where Br_code='" & FixQuotes(BRs.Rows(i).Item("BranchCode")) & "' and ModifiedDateTime>='" & FormatDateAlongTime(MaxDateTable.Rows(0).Item(0)) & "' order by ModifiedDateTime", GHO_Sqlstring)
                For j As Integer = 0 To Modified.Rows.Count - 1
                    ' Text fields have & "" appended so a null becomes empty before FixQuotes.
                    ' Picked and Transferred are turned into 0 or 1 because the statement is plain
                    ' SQL text.
                    ExcuteQry_SqlConn_Scalar("InsertorUpdateCreditNote '" & FixQuotes(Modified.Rows(j).Item("CreditNoteID") & "") & "'," & GetDecimalValue(Modified.Rows(j).Item("CreditValue")) & ",'" & FormatDateAlongTime(Modified.Rows(j).Item("GeneratedDate")) & "'," & GetDecimalValue(Modified.Rows(j).Item("VoidValue")) & "," & IIf(Modified.Rows(j).Item("Picked") = False, 0, 1) & ",'" & FormatDateAlongTime(Modified.Rows(j).Item("CreatedDateTime")) & "','" & FormatDateAlongTime(Modified.Rows(j).Item("ModifiedDateTime")) & "'," & IIf(GetBitValue(Modified.Rows(j).Item("Transferred")) = False, 0, 1) & ",'" & FixQuotes(Modified.Rows(j).Item("Br_Code") & "") & "'," & GetDecimalValue(Modified.Rows(j).Item("OrderRef")) & ",'" & FixQuotes(Modified.Rows(j).Item("ReceivedBr_Code") & "") & "'", sqlConn)
                Next
                MaxDateTable.Dispose()
                MaxDateTable = Nothing
            Next
            BRs.Dispose()
            BRs = Nothing
            ' In the reverse direction, the cutoff is read from head office and the rows come from
            ' the branch. The '>=' sends the boundary rows again, and the upsert procedure
            ' receives them once more.
            MaxDateTable = Loaddatatable("Select isNull(max(modifiedDateTime),'01/01/1900') from CreditNote where Br_code='" & gBranchCode & "'", GHO_Sqlstring)
            ds = Loaddatatable("Select * from Creditnote where Br_code='" & gBranchCode & "' and ModifiedDateTime>='" & FormatDateAlongTime(MaxDateTable.Rows(0).Item(0)) & "' order by ModifiedDateTime", GBranch_Sqlstring)
            For j As Integer = 0 To ds.Rows.Count - 1
                ExcuteQry_SqlConn_Scalar("InsertorUpdateCreditNote '" & FixQuotes(ds.Rows(j).Item("CreditNoteID") & "") & "'," & GetDecimalValue(ds.Rows(j).Item("CreditValue")) & ",'" & FormatDateAlongTime(ds.Rows(j).Item("GeneratedDate")) & "'," & GetDecimalValue(ds.Rows(j).Item("VoidValue")) & "," & IIf(ds.Rows(j).Item("Picked") = False, 0, 1) & ",'" & FormatDateAlongTime(ds.Rows(j).Item("CreatedDateTime")) & "','" & FormatDateAlongTime(ds.Rows(j).Item("ModifiedDateTime")) & "'," & IIf(GetBitValue(ds.Rows(j).Item("Transferred")) = False, 0, 1) & ",'" & FixQuotes(ds.Rows(j).Item("Br_Code") & "") & "'," & GetDecimalValue(ds.Rows(j).Item("OrderRef")) & ",'" & FixQuotes(ds.Rows(j).Item("ReceivedBr_Code") & "") & "'", sqlConn_HO)
            Next
            ds.Dispose()
            MaxDateTable.Dispose()
            ' On success the form is enabled before the connection closes. The status update comes
            ' after the Try, through conn.
            Me.Enabled = True
        Catch ex As Exception
            WriteErrorLog(Err.Description, "cmdExportNImportCreditNotes_Click")
            Call CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        ' This is reached only when both directions finished. The Catch exits first, so a failed
        ' run leaves the "Credit Notes" upload unflagged.
        Call CloseSQLConnection()
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & maxid)
    End Sub
End Class

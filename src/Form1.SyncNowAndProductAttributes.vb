' Copies product definitions, product attribute links and product packs from the database behind
' GHO_Sqlstring into the one behind GBranch_Sqlstring, and also handles the sync button, the
' timers and the tray icon. Each import works the same way. It first stamps null ModifiedDateTime
' values with the 1900 sentinel through conn, then reads the branch's newest ModifiedDateTime and
' fetches every source row at or after that time. It then updates or inserts each row by its ID
' over sqlConn. OpenSQLConnection must run first, and CloseSQLConnection runs on every exit path.
' A table's BranchUploadStatus entry is set to 1 only after that table's loop finishes.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Drawing.Printing

Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Turns Timer1 back on if it is stopped, then moves LastLoadedTime ten hours earlier. The
    ''' update has no filter, so every Branch_Information row shifts, and each click shifts them
    ''' another ten hours.
    ''' </summary>
    Private Sub cmdSyncNow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSyncNow.Click
        If Timer1.Enabled = False Then Timer1.Enabled = True
        conn.Execute("Update Branch_Information set LastLoadedTime=dateadd(hour,-10,LastLoadedTime)")
    End Sub
    Private Sub Form1_MinimumSizeChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.MinimumSizeChanged

    End Sub

    ''' <summary>
    ''' Shows the tray icon after any resize, including a minimize. Form1_Closing hides it again.
    ''' </summary>
    Private Sub Form1_SizeChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.SizeChanged
        If NotifyIcon1.Visible = False Then NotifyIcon1.Visible = True
    End Sub
    ''' <summary>
    ''' Hides the tray icon on close so it is not left showing after the form is gone.
    ''' </summary>
    Private Sub Form1_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        NotifyIcon1.Visible = False
    End Sub
#Region "Import"

    ''' <summary>
    ''' Restarts Timer1 whenever it has been switched off, so a stop made elsewhere lasts at most
    ''' one Timer2 interval.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer2.Tick
        If Timer1.Enabled = False Then Timer1.Enabled = True
    End Sub
    ''' <summary>
    ''' Syncs ProductDefinitionsList and then ProductAtrributesLinking, one after the other. If the
    ''' first table fails, the method exits before the second table is read, and neither status
    ''' entry is marked.
    ''' </summary>
    Private Sub cmdImportProductAttributes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportProductAttributes.Click
        OpenSQLConnection()

        ' Null times would be left out of both the max lookup and the >= filter. They are
        ' therefore stamped with the 1900 sentinel, the same value isNull returns when the branch
        ' table is empty.
        conn.Execute("Update ProductDefinitionsList set ModifiedDateTime='01/01/1900' where ModifiedDateTime is Null")
        Me.Enabled = False
        ' Read before copying; each table's upload entry is marked done once that table finishes
        ' without error.
        Dim LastID As Decimal = GetMaxID_Upload("ProductDefinitionsList")
        Try
            Dim rs As DataTable
            Dim rs1 As DataTable
            Dim i As Integer
            Dim UpdatedDateTime As Date
            ' Example: the branch's newest row is at 10:00 and the source has rows at 09:00, 10:00
            ' and 11:00. The 10:00 and 11:00 rows are fetched, and the 10:00 row is written again
            ' with the values it already holds.
            rs = Loaddatatable("Select isNull(max(ModifiedDateTime),'01/01/1900') as MaxTime from ProductDefinitionsList", GBranch_Sqlstring)
            If rs.Rows.Count > 0 Then UpdatedDateTime = rs.Rows(0)(0)
            rs.Dispose()
            ' Rows arrive oldest first, so if the loop stops partway, the branch maximum equals
            ' the last applied row and the next run resumes from its time, taking again the rows
            ' that share it.
            rs = Loaddatatable("Select ProductDefinitionID,ProductDefinition,'0001' as CreatedBy,CreatedDateTime,'0001' as ModifiedBy,ModifiedDateTime,Is_Deleted from ProductDefinitionsList where ModifiedDateTime>='" & FormatDateAlongTime(UpdatedDateTime) & "'  order by ModifiedDateTime", GHO_Sqlstring)

            For i = 0 To rs.Rows.Count - 1
                ' Whether a row exists is checked by ID in the branch database. A present row is
                ' updated in place; otherwise it is inserted with the source's ID, so IDs stay
                ' equal on both sides.
                rs1 = Loaddatatable("Select * from ProductDefinitionsList where ProductDefinitionID=" & rs.Rows(i)("ProductDefinitionID"), GBranch_Sqlstring)
                If rs1.Rows.Count > 0 Then
                    ' Both the update and the insert write '0001' as CreatedBy and ModifiedBy and
                    ' copy the source timestamps. As a result, the branch maximum follows the
                    ' source's ModifiedDateTime.
                    ExcuteQry_SqlConn_Scalar("Update ProductDefinitionsList set ProductDefinition='" & FixQuotes(rs.Rows(i)("ProductDefinition")) & "',CreatedBy='0001',CreatedDateTime='" & FormatDateAlongTime(rs.Rows(i)("CreatedDateTime")) & "',ModifiedBy='0001',ModifiedDateTime='" & FormatDateAlongTime(rs.Rows(i)("ModifiedDateTime")) & "',Is_Deleted='" & FixQuotes(GetStringValue(rs.Rows(i)("Is_Deleted"))) & "' where ProductDefinitionID=" & rs.Rows(i)("ProductDefinitionID"), sqlConn)
                Else
                    ExcuteQry_SqlConn_Scalar("Insert into ProductDefinitionsList (ProductDefinitionID,ProductDefinition,CreatedBy,CreatedDateTime,ModifiedBy,ModifiedDateTime,Is_Deleted) values (" & rs.Rows(i)("ProductDefinitionID") & ",'" & FixQuotes(rs.Rows(i)("ProductDefinition")) & "','0001','" & FormatDateAlongTime(rs.Rows(i)("CreatedDateTime")) & "','0001','" & FormatDateAlongTime(rs.Rows(i)("ModifiedDateTime")) & "','" & FixQuotes(GetStringValue(rs.Rows(i)("Is_Deleted"))) & "')", sqlConn)
                End If
            Next
            rs.Dispose()
        Catch
            ' Rows already written before the failure stay in place. The handler logs the error,
            ' resets UploadStarted and unlocks the form, and the status entry stays unset.
            Call WriteErrorLog(Err.Description, "cmdImportProductAttributes1_Click")
            CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        ' Reached only when every definitions row was applied without error.
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & LastID)
        conn.Execute("Update ProductAtrributesLinking set ModifiedDateTime='01/01/1900' where ModifiedDateTime is Null")
        Me.Enabled = False
        ' LastID is replaced here by the linking table's own upload entry.
        LastID = GetMaxID_Upload("ProductAtrributesLinking")
        Try
            Dim rs As DataTable
            Dim rs1 As DataTable
            Dim i As Integer
            Dim UpdatedDateTime As Date
            ' An empty branch table yields the 1900 sentinel. The first run then fetches every
            ' source row whose ModifiedDateTime is not earlier than that.
            rs = Loaddatatable("Select isNull(max(ModifiedDateTime),'01/01/1900') as MaxTime from ProductAtrributesLinking", GBranch_Sqlstring)
            If rs.Rows.Count > 0 Then UpdatedDateTime = rs.Rows(0)(0)
            rs.Dispose()
            rs = Loaddatatable("Select ProductAtrributeID,AttributeID,isNull(AttributeDesc,'') as AttributeDesc,MainProductCode,'0001' as CreatedBy,CreatedDateTime,'0001' as ModifiedBy,ModifiedDateTime,Is_Deleted from ProductAtrributesLinking where ModifiedDateTime>='" & FormatDateAlongTime(UpdatedDateTime) & "'  order by ModifiedDateTime", GHO_Sqlstring)

            For i = 0 To rs.Rows.Count - 1
                rs1 = Loaddatatable("Select * from ProductAtrributesLinking where ProductAtrributeID=" & rs.Rows(i)("ProductAtrributeID"), GBranch_Sqlstring)
                If rs1.Rows.Count > 0 Then
                    ' AttributeID is concatenated without quotes, so the source value must be
                    ' numeric for the statement to parse.
                    ExcuteQry_SqlConn_Scalar("Update ProductAtrributesLinking set AttributeID=" & rs.Rows(i)("AttributeID") & ", AttributeDesc='" & FixQuotes(rs.Rows(i)("AttributeDesc")) & "',CreatedBy='0001',CreatedDateTime='" & FormatDateAlongTime(rs.Rows(i)("CreatedDateTime")) & "',ModifiedBy='0001',ModifiedDateTime='" & FormatDateAlongTime(rs.Rows(i)("ModifiedDateTime")) & "',Is_Deleted='" & FixQuotes(GetStringValue(rs.Rows(i)("Is_Deleted"))) & "' where ProductAtrributeID=" & rs.Rows(i)("ProductAtrributeID"), sqlConn)
                Else
                    ExcuteQry_SqlConn_Scalar("Insert into ProductAtrributesLinking (ProductAtrributeID,AttributeID,AttributeDesc,CreatedBy,CreatedDateTime,ModifiedBy,ModifiedDateTime,Is_Deleted) values (" & rs.Rows(i)("ProductAtrributeID") & "," & rs.Rows(i)("AttributeID") & ",'" & FixQuotes(rs.Rows(i)("AttributeDesc")) & "','0001','" & FormatDateAlongTime(rs.Rows(i)("CreatedDateTime")) & "','0001','" & FormatDateAlongTime(rs.Rows(i)("ModifiedDateTime")) & "','" & FixQuotes(GetStringValue(rs.Rows(i)("Is_Deleted"))) & "')", sqlConn)

                End If
            Next
            rs.Dispose()
        Catch
            Call WriteErrorLog(Err.Description, "cmdImportProductAttributes_Click")
            CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        ' The connection is closed before the second status update, which goes through conn rather
        ' than sqlConn.
        CloseSQLConnection()
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & LastID)
        Me.Enabled = True
    End Sub
    ''' <summary>
    ''' Runs the same update-or-insert sync as the attribute import, here for ProductPacksLinking
    ''' alone, and marks its own upload entry.
    ''' </summary>
    Private Sub cmdImportProductPacksInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportProductPacksInfo.Click
        OpenSQLConnection()

        conn.Execute("Update ProductPacksLinking set ModifiedDateTime='01/01/1900' where ModifiedDateTime is Null")
        Me.Enabled = False
        Dim LastID As Decimal = GetMaxID_Upload("ProductPacksLinking")
        Try
            Dim product_rs As DataTable
            Dim rs1 As DataTable
            Dim i As Integer
            Dim UpdatedDateTime As Date
            product_rs = Loaddatatable("Select isNull(max(ModifiedDateTime),'01/01/1900') as MaxTime from ProductPacksLinking", GBranch_Sqlstring)
            If product_rs.Rows.Count > 0 Then UpdatedDateTime = product_rs.Rows(0)(0)
            product_rs.Dispose()
            product_rs = Loaddatatable("Select ProductPackID,MainProductCode,PackTypeID,Noofunits,PackSize,Is_Deleted,PackBarcode,'0001' as CreatedBy,CreatedDateTime,'0001' as ModifiedBy,ModifiedDateTime from ProductPacksLinking where ModifiedDateTime>='" & FormatDateAlongTime(UpdatedDateTime) & "'  order by ModifiedDateTime", GHO_Sqlstring)
            For i = 0 To product_rs.Rows.Count - 1
                rs1 = Loaddatatable("Select * from ProductPacksLinking where ProductPackID=" & product_rs.Rows(i)("ProductPackID"), GBranch_Sqlstring)
                If rs1.Rows.Count > 0 Then
                    ' PackTypeID, Noofunits and PackSize pass through GetDecimalValue and are
                    ' written as unquoted numbers. MainProductCode, PackBarcode and Is_Deleted are
                    ' quoted after FixQuotes.
                    ExcuteQry_SqlConn_Scalar("Update ProductPacksLinking set MainProductCode='" & FixQuotes(product_rs.Rows(i)("MainProductCode")) & "',PackTypeID=" & GetDecimalValue(product_rs.Rows(i)("PackTypeID")) & ",Noofunits=" & GetDecimalValue(product_rs.Rows(i)("Noofunits")) & ",PackSize=" & GetDecimalValue(product_rs.Rows(i)("PackSize")) & ",PackBarcode='" & FixQuotes(GetStringValue(product_rs.Rows(i)("PackBarcode"))) & "',CreatedBy='0001',CreatedDateTime='" & FormatDateAlongTime(product_rs.Rows(i)("CreatedDateTime")) & "',ModifiedBy='0001',ModifiedDateTime='" & FormatDateAlongTime(product_rs.Rows(i)("ModifiedDateTime")) & "',Is_Deleted='" & FixQuotes(GetStringValue(product_rs.Rows(i)("Is_Deleted"))) & "' where ProductPackID=" & product_rs.Rows(i)("ProductPackID"), sqlConn)
                Else
                    ExcuteQry_SqlConn_Scalar("Insert into ProductPacksLinking (ProductPackID,MainProductCode,PackTypeID,Noofunits,PackSize,PackBarcode,CreatedBy,CreatedDateTime,ModifiedBy,ModifiedDateTime,Is_Deleted) values (" & product_rs.Rows(i)("ProductPackID") & ",'" & FixQuotes(product_rs.Rows(i)("MainProductCode")) & "'," & GetDecimalValue(product_rs.Rows(i)("PackTypeID")) & "," & GetDecimalValue(product_rs.Rows(i)("Noofunits")) & "," & GetDecimalValue(product_rs.Rows(i)("PackSize")) & ",'" & FixQuotes(GetStringValue(product_rs.Rows(i)("PackBarcode"))) & "','0001','" & FormatDateAlongTime(product_rs.Rows(i)("CreatedDateTime")) & "','0001','" & FormatDateAlongTime(product_rs.Rows(i)("ModifiedDateTime")) & "','" & FixQuotes(GetStringValue(product_rs.Rows(i)("Is_Deleted"))) & "')", sqlConn)
                End If
            Next
            product_rs.Dispose()

        Catch
            Call WriteErrorLog(Err.Description, "cmdImportProductAttributes1_Click")
            CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        CloseSQLConnection()
        ' Marks the packs entry done only after the whole loop succeeded, because the catch exits
        ' before reaching this line.
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & LastID)
        Me.Enabled = True
    End Sub
#End Region
End Class

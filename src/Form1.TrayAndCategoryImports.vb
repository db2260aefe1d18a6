' Hides the form to the tray and restores it, and copies master tables (VAT, units of measure,
' categories, subcategories and brands) from the sqlConn_HO connection into stored procedures run
' on sqlConn. Each import handler calls OpenSQLConnection, disables the form, takes an ID from
' GetMaxID_Upload, then streams the source rows through a data reader and calls ExecuteProcedure
' once per row. Only when every row succeeds is the BranchUploadStatus row for that ID set to
' Status=1 through conn. On any exception the error is logged, UploadStarted is cleared, the form
' is re-enabled and the status row is left untouched.
Imports System.Data.SqlClient
Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Hides the form and shows the tray icon instead; NotifyIcon1_DoubleClick reverses this. The
    ''' icon file is loaded from the startup folder, so constructing the Icon throws if that file is
    ''' absent.
    ''' </summary>
    Sub Tray()
        Me.Hide()
        NotifyIcon1.Icon = New Icon(Application.StartupPath & "\Galsavan1.ico")
        NotifyIcon1.Text = "Obsatia ZALVARO Interface"
        NotifyIcon1.Visible = True
    End Sub


    Private Sub ExecuteProcedure(ByVal procName As String, ByVal ParamArray values() As Object)
        Dim cmd As New SqlCommand
        Dim sql As String = "EXEC " & procName
        Dim i As Integer
        For i = 0 To values.Length - 1
            ' The first parameter is separated from the procedure name by a space, and each later
            ' one by a comma.
            If i = 0 Then
                sql &= " "
            Else
                sql &= ","
            End If
            sql &= "@p" & i.ToString()
            cmd.Parameters.Add(New SqlParameter("@p" & i.ToString(), values(i)))
        Next
        cmd.CommandText = sql
        cmd.Connection = sqlConn
        ' Any value the procedure returns is discarded; only the side effect matters.
        cmd.ExecuteScalar()
    End Sub

    Sub NotifyIcon1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon1.DoubleClick
        NotifyIcon1.Visible = False
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        Me.Focus()
    End Sub

    Private Sub cmdImportVAT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportVAT.Click
        Dim ID As Decimal
        Dim rsMain As SqlClient.SqlDataReader
        Call OpenSQLConnection()
        Me.Enabled = False
        ' The ID is fetched before the Try block so that it can be used after the loop to mark
        ' this table's upload as finished.
        ID = GetMaxID_Upload("VAT_Master")
        Try

            rsMain = GetValues_sql("Select * from VAT_MASTER", sqlConn_HO)
            Do While rsMain.Read
                ' Standard is turned into 1 or 0 and Is_Deleted is passed as text, matching the
                ' types AddOrModifyVAT receives.
                Call ExecuteProcedure("AddOrModifyVAT", rsMain.Item("Vat_ID"), rsMain.Item("Vat_Percentage"), IIf(rsMain.Item("Standard") = True, 1, 0), CStr(rsMain.Item("Is_Deleted")))

            Loop
            rsMain.Close()
            Call CloseSQLConnection()
        Catch ex As Exception
            Call WriteErrorLog(Err.Description, "cmdImportVAT_Click")
            Call CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        ' This is reached only when the loop finished without an exception, so a partial import
        ' never marks the status row.
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & CStr(ID))
        Me.Enabled = True
    End Sub


    Private Sub cmdUnitOfMeasure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUnitOfMeasure.Click
        Dim ID As Decimal
        Dim rsMain As SqlClient.SqlDataReader

        Call OpenSQLConnection()
        Me.Enabled = False
        ID = GetMaxID_Upload("Unit_Of_Measure")
        Try

            rsMain = GetValues_sql("Select Unit_Id,Unit_Name,isNull(Description,'') as Description,Is_Deleted,CreatedBy,CreatedDateTime,ModifiedBy,ModifiedDateTime,Br_Code from Unit_Of_Measure", sqlConn_HO)
            Do While rsMain.Read
                ' Fixed "0001" values fill the user positions and gBranchCode the branch position.
                ' Neither date column is defaulted in the query, so a NULL date makes CDate throw
                ' and ends the whole import in the Catch block.
                Call ExecuteProcedure("AddOrModify_UnitofMeasure", rsMain.Item("Unit_Id"), CStr(rsMain.Item("Unit_Name")), CStr(rsMain.Item("Description")), CStr(rsMain.Item("Is_Deleted")), "0001", FormatDateAlongTime(CDate(rsMain.Item("CreatedDateTime"))), "0001", FormatDateAlongTime(CDate(rsMain.Item("ModifiedDateTime"))), gBranchCode)

            Loop
            rsMain.Close()
            Call CloseSQLConnection()
        Catch ex As Exception
            Call WriteErrorLog(Err.Description, "cmdImportVAT_Click")
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & CStr(ID))
        Me.Enabled = True
    End Sub

    Private Sub CmdCategories_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdCategories.Click
        Dim ID As Decimal
        Dim rsMain As SqlClient.SqlDataReader
        Dim dtd As DateTime
        Dim rs As ADODB.Recordset
        Call OpenSQLConnection()
        Me.Enabled = False
        ID = GetMaxID_Upload("Categories")
        Try
            ' The newest ModifiedDateTime already present is taken as the cutoff, ignoring the
            ' '99999' category. When the table has no such rows, the isNull fallback makes the
            ' cutoff 01/01/1900, which causes every row to be copied.
            rs = FetchRs("Select isNull(max(ModifiedDateTime),'01/01/1900') as MaxTime from Product_Categories_Level1   where category_id1<>'99999'")
            ' If no row comes back, dtd keeps its DateTime default and the cutoff lies before
            ' every stored date.
            If rs.EOF = False Then
                dtd = CDate(rs.Fields(0).Value)
            End If
            rs.Close()
            ' Rows from the cutoff on are fetched, so rows sharing the cutoff's time that a run
            ' stopped before are copied too; those already here are written again. Rows with a
            ' NULL ModifiedDateTime never match and are never copied. Ordering by
            ' ModifiedDateTime applies rows oldest first.
            ' CreatedDateTime is defaulted because CDate fails on DBNull.
            rsMain = GetValues_sql("Select Category_Id1,Category_Name1,isNull(Description1,'') as Description1,isnull(CreatedDateTime,'01/01/1900') as CreatedDateTime,ModifiedDateTime,Is_Deleted,IsProduct,100 as MaxDiscount from Product_Categories_Level1 where ModifiedDateTime>='" & FormatDateAlongTime(dtd) & "'  order by ModifiedDateTime", sqlConn_HO)
            Do While rsMain.Read
                ' The MaxDiscount value passed is the constant 100 from the query, not a stored
                ' column.
                Call ExecuteProcedure("AddOrUpdateCategory", rsMain.Item("Category_Id1"), CStr(rsMain.Item("Category_Name1")), CStr(rsMain.Item("Description1")), "0001", FormatDateAlongTime(CDate(rsMain.Item("CreatedDateTime"))), "0001", FormatDateAlongTime(CDate(rsMain.Item("ModifiedDateTime"))), CStr(rsMain.Item("Is_Deleted")), IIf(rsMain.Item("IsProduct") = True, 1, 0), rsMain.Item("MaxDiscount"), gBranchCode)

            Loop
            rsMain.Close()
            Call CloseSQLConnection()
        Catch ex As Exception
            Call WriteErrorLog(Err.Description, "CmdCategories_Click")
            Call CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & CStr(ID))
        Me.Enabled = True
    End Sub

    Private Sub cmdSubCategories_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSubCategories.Click
        Dim ID As Decimal
        Dim rsMain As SqlClient.SqlDataReader
        Dim dtd As DateTime
        Dim rs As ADODB.Recordset
        Call OpenSQLConnection()
        Me.Enabled = False
        ID = GetMaxID_Upload("Sub Categories")
        Try
            ' This uses the same incremental cutoff as categories, computed from SubCategories
            ' while excluding '99999', so only rows changed since the newest stored change are
            ' copied.
            rs = FetchRs("Select isNull(max(ModifiedDateTime),'01/01/1900') as MaxTime from SubCategories  where category_id2<>'99999'")
            If rs.EOF = False Then
                dtd = CDate(rs.Fields(0).Value)
            End If
            rs.Close()
            rsMain = GetValues_sql("Select Category_Id2,Category_Name2,isNull(Description2,'') as Description2,Category_ID1,isnull(CreatedDateTime,'01/01/1900') as CreatedDateTime,ModifiedDateTime,Is_Deleted from SubCategories where ModifiedDateTime>='" & FormatDateAlongTime(dtd) & "'  order by ModifiedDateTime", sqlConn_HO)
            Do While rsMain.Read
                ' Category_Id1 carries the parent category. Here only one "0001" user value is
                ' passed before the dates, following the parameter order of
                ' AddOrUpdate_SubCategory.
                Call ExecuteProcedure("AddOrUpdate_SubCategory", rsMain.Item("Category_Id2"), CStr(rsMain.Item("Category_Name2")), CStr(rsMain.Item("Description2")), rsMain.Item("Category_Id1"), "0001", FormatDateAlongTime(CDate(rsMain.Item("CreatedDateTime"))), FormatDateAlongTime(CDate(rsMain.Item("ModifiedDateTime"))), CStr(rsMain.Item("Is_Deleted")), gBranchCode)

            Loop
            rsMain.Close()
            Call CloseSQLConnection()
        Catch ex As Exception
            Call WriteErrorLog(Err.Description, "cmdImportBrands_Click")
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        ' The upload is marked done only after every changed subcategory was applied without
        ' error.
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & CStr(ID))
        Me.Enabled = True
    End Sub

    Private Sub cmdImportBrands_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportBrands.Click
        Dim ID As Decimal
        Dim rsMain As SqlClient.SqlDataReader
        Dim dtd As DateTime
        Dim rs As ADODB.Recordset
        Call OpenSQLConnection()
        Me.Enabled = False
        ID = GetMaxID_Upload("Brands")
        Try
            ' The cutoff comes from Product_Categories_Level2, so brands use the same incremental
            ' scheme as categories and subcategories.
            rs = FetchRs("Select isNull(max(ModifiedDateTime),'01/01/1900') as MaxTime from Product_Categories_Level2  where category_id2<>'99999'")
            If rs.EOF = False Then
                dtd = CDate(rs.Fields(0).Value)
            End If
            rs.Close()
            rsMain = GetValues_sql("Select Category_Id2,Category_Name2,isNull(Description2,'') as Description2,Category_ID1,isnull(CreatedDateTime,'01/01/1900') as CreatedDateTime,ModifiedDateTime,Is_Deleted from Product_Categories_Level2 where ModifiedDateTime>='" & FormatDateAlongTime(dtd) & "'  order by ModifiedDateTime", sqlConn_HO)
            Do While rsMain.Read
                ' This has the same argument layout as the subcategory call, with Category_Id1 as
                ' the parent and a single "0001" user value, in the order AddOrUpdate_Brand
                ' expects.
                Call ExecuteProcedure("AddOrUpdate_Brand", rsMain.Item("Category_Id2"), CStr(rsMain.Item("Category_Name2")), CStr(rsMain.Item("Description2")), rsMain.Item("Category_Id1"), "0001", FormatDateAlongTime(CDate(rsMain.Item("CreatedDateTime"))), FormatDateAlongTime(CDate(rsMain.Item("ModifiedDateTime"))), CStr(rsMain.Item("Is_Deleted")), gBranchCode)

            Loop
            rsMain.Close()
            Call CloseSQLConnection()
        Catch ex As Exception
            Call WriteErrorLog(Err.Description, "cmdImportBrands_Click")
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        ' The upload is marked done only when all brand rows since the cutoff were applied.
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & CStr(ID))
        Me.Enabled = True
    End Sub

End Class

Imports ADODB
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Xml
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    Private Function ExecuteScalarWithParameters(ByVal sql As String, ByVal connection As SqlConnection, ByVal ParamArray values() As Object) As Object
        Using cmd As New SqlCommand(sql, connection)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Copies every Promotions_Detail row from head office, with no date filter, through
    ''' AddOrUpdate_PromotionsDetail. It then prunes local details using the 'Promotions Detail' IDs
    ''' that cmdImportedDeletedPromotionDetailIDS loaded, and clears that list.
    ''' </summary>
    Private Sub cmdPromtionsDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPromtionsDetails.Click
        OpenSQLConnection()
        Me.Enabled = False
        Dim ID As Decimal = GetMaxID_Upload("Promotions Detail")
        Try
            Dim strSQL As String = "Select Promotion_DetailID,Promotion_MasterID,isNull(Buying_CentralProductCode,'') as Buying_CentralProductCode,isNull(Buying_Qty,'') as Buying_Qty,isNull(Getting_Qty,'') as Getting_Qty,isNull(Getting_CentralProductCode,'') as Getting_CentralProductCode,isNull(MultipleProductCodes,'') as MultipleProductCodes,isNull(Discount_Percentage,0) as Discount_Percentage,isnull(OverallBillAmount,0) as OverallBillAmount,isnull(OverallDiscountPercentage,0) as OverallDiscountPercentage,isnull(OverallDiscountFixed,0) as OverallDiscountFixed,isnull(WareHouseDiscount,0) as WareHouseDiscount,isnull(MailOrderDiscount,0) as MailOrderDiscount,isnull(CreatedDateTime,'01/01/1900') as CreatedDateTime,isnull(ModifiedDateTime,'01/01/1900') as ModifiedDateTime from Promotions_Detail"
            ' The reader keeps sqlConn_HO busy, while each write goes through sqlConn. Null
            ' quantities and product codes arrive as empty strings.
            Dim reader As SqlDataReader = GetValues_sql(strSQL, sqlConn_HO)

            While reader.Read

                'Do not change the order of the fields
                ExecuteScalarWithParameters("AddOrUpdate_PromotionsDetail @p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,'0001',@p11,'0001',@p12,@p13,@p14", sqlConn, _
                    reader.Item("Promotion_DetailID"), reader.Item("Promotion_MasterID"), reader.Item("Buying_CentralProductCode"), reader.Item("Buying_Qty"), reader.Item("Getting_Qty"), _
                    reader.Item("Getting_CentralProductCode"), reader.Item("MultipleProductCodes"), reader.Item("Discount_Percentage"), reader.Item("OverallBillAmount"), _
                    reader.Item("OverallDiscountPercentage"), reader.Item("OverallDiscountFixed"), FormatDateAlongTime(reader.Item("CreatedDateTime")), _
                    FormatDateAlongTime(reader.Item("ModifiedDateTime")), reader.Item("WareHouseDiscount"), reader.Item("MailOrderDiscount"))

            End While
            reader.Close()
        Catch ex As Exception
            WriteErrorLog(Err.Description, "cmdPromtionsDetails_Click")
            CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        ' The status row is marked before the pruning and list cleanup below run.
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & ID)
        ' The list holds the IDs head office still has; with no list imported nothing is removed.
        If ExecuteScalarWithParameters("Select count(*) from DeletedTableIDS where TableName=@p0", sqlConn, "Promotions Detail") > 0 Then
            conn.Execute("Delete from Promotions_Detail where Promotion_DetailID not in (Select IDValue from DeletedTableIDS where  TableName='Promotions Detail')")
        End If
        ' Clearing the list after use means a later run prunes nothing until the ID file is
        ' imported again.
        ExcuteQry_SqlConn_Scalar("Delete  from DeletedTableIDS where  TableName='Promotions Detail'", sqlConn)
        Me.Enabled = True
        CloseSQLConnection()
    End Sub
    ''' <summary>
    ''' Rebuilds the 'Promotions Master' entries of DeletedTableIDS from a downloaded XML file of
    ''' promotion IDs. It then deletes local promotion masters, and their details, whose IDs are not
    ''' in that list.
    ''' </summary>
    Private Sub cmdImportedDeletedPromotionMasterIDS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportedDeletedPromotionMasterIDS.Click
        OpenConnection()
        Me.Enabled = False
        Dim ID As Decimal = GetMaxID_Upload("Promotion MasterIDS")
        Dim reader As XmlTextReader
        Try
            ' Both a failed FtpFile call and a missing file count as done: the status is marked
            ' and the handler exits without touching the promotion tables.
            If FtpFile(Application.StartupPath & "\Upload\Promotions_MasterIDS.XML", False, False, "", "") = False Then
                conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & ID)
                Me.Enabled = True
                Exit Sub
            End If
            Dim xmlFile As String = Application.StartupPath & "\Upload\Promotions_MasterIDS.XML"
            If Not (System.IO.File.Exists(xmlFile)) Then
                conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & ID)
                Me.Enabled = True
                Exit Sub
            End If
            reader = New XmlTextReader(Application.StartupPath & "\Upload\Promotions_MasterIDS.XML")
        Catch ex As Exception
            WriteErrorLog(Err.Description, "cmdImportedDeletedPromotionMasterIDS_Click")
            Me.Enabled = True
            Exit Sub
        End Try
        ' WhitespaceHandling.None drops whitespace nodes so the loop meets elements directly, and
        ' a Nothing XmlResolver stops external references from being resolved. The two Read calls
        ' move past the first two nodes before the loop starts.
        reader.WhitespaceHandling = WhitespaceHandling.None
        reader.XmlResolver = Nothing
        reader.Read()
        reader.Read()
        OpenConnection()
        ' Old entries are removed first so that the list reflects this file alone.
        conn.Execute("Delete from DeletedTableIDS where TableName='Promotions Master'")
        Dim rs As New Recordset
        Do While Not reader.EOF
            ' Each pass reads one node and stops at the first one that is not a start element.
            ' Each start element's first attribute becomes one IDValue.
            reader.Read()
            If reader.IsStartElement = False Then Exit Do
            Try
                rs = FetchRs("Select TableName,IDValue from DeletedTableIDS ")
                rs.AddNew()
                rs.Fields("TableName").Value = "Promotions Master"
                rs.Fields("IDValue").Value = reader.GetAttribute(0)
                rs.Update()
                rs.Close()
            Catch ex As Exception
                ' On failure the IDs inserted so far remain, the status is not marked and no
                ' promotion rows are deleted.
                WriteErrorLog(Err.Description, "cmdImportedDeletedPromotionMasterIDS_Click")
                reader.Close()
                Me.Enabled = True
                Exit Sub
            End Try
        Loop
        reader.Close()
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & ID)
        ' Details are removed before masters, both keyed on the master IDs. If the file held no
        ' elements, the list is empty and NOT IN matches every row, so all local promotions are
        ' removed. Unlike cmdPromtionsDetails, there is no count check here.
        conn.Execute("Delete from Promotions_Detail where Promotion_MasterID not in (Select IDValue from DeletedTableIDS where  TableName='Promotions Master')")
        conn.Execute("Delete from Promotions_Master where Promotion_Id not in (Select IDValue from DeletedTableIDS where  TableName='Promotions Master')")
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Works like the master-ID import, but for 'Promotions Detail' entries. The list is left in
    ''' DeletedTableIDS for cmdPromtionsDetails to apply again and then clear.
    ''' </summary>
    Private Sub cmdImportedDeletedPromotionDetailIDS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportedDeletedPromotionDetailIDS.Click
        OpenConnection()
        Me.Enabled = False
        Dim ID As Decimal = GetMaxID_Upload("Promotion DetailIDS")
        Dim reader As XmlTextReader
        Try
            If FtpFile(Application.StartupPath & "\Upload\Promotions_DetailIDS.XML", False, False, "", "") = False Then
                conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & ID)
                Me.Enabled = True
                Exit Sub
            End If
            Dim xmlFile As String = Application.StartupPath & "\Upload\Promotions_DetailIDS.XML"
            If Not (System.IO.File.Exists(xmlFile)) Then
                conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & ID)
                Me.Enabled = True
                Exit Sub
            End If
            reader = New XmlTextReader(Application.StartupPath & "\Upload\Promotions_DetailIDS.XML")
        Catch ex As Exception
            WriteErrorLog(Err.Description, "cmdImportedDeletedPromotionDetailIDS_Click")
            Me.Enabled = True
            Exit Sub
        End Try
        reader.WhitespaceHandling = WhitespaceHandling.None
        reader.XmlResolver = Nothing
        reader.Read()
        reader.Read()
        OpenConnection()
        conn.Execute("Delete from DeletedTableIDS where TableName='Promotions Detail'")
        Dim rs As New Recordset
        Do While Not reader.EOF
            reader.Read()
            If reader.IsStartElement = False Then Exit Do
            Try
                rs = FetchRs("Select TableName,IDValue from DeletedTableIDS ")
                rs.AddNew()
                rs.Fields("TableName").Value = "Promotions Detail"
                rs.Fields("IDValue").Value = reader.GetAttribute(0)
                rs.Update()
                rs.Close()
            Catch ex As Exception
                WriteErrorLog(Err.Description, "cmdImportedDeletedPromotionDetailIDS_Click")
                reader.Close()
                Me.Enabled = True
                Exit Sub
            End Try
        Loop
        reader.Close()
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & ID)
        ' With an empty file the list is empty and NOT IN matches every detail row.
        conn.Execute("Delete from Promotions_Detail where Promotion_DetailID not in (Select IDValue from DeletedTableIDS where  TableName='Promotions Detail')")


        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Copies every head-office branch into the local list through AddOrUpdate_Branch, sending
    ''' Active as 1 or 0.
    ''' </summary>
    Private Sub cmdImportBranchesList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportBranchesList.Click
        OpenSQLConnection()
        Me.Enabled = False
        Dim ID As Decimal = GetMaxID_Upload("Branches List")
        Dim reader As SqlDataReader
        Try
            reader = GetValues_sql("Select * from Branches_List", sqlConn_HO)
            While reader.Read
                ExecuteScalarWithParameters("AddOrUpdate_Branch @p0,@p1,@p2,@p3", sqlConn, reader.Item("BranchID"), reader.Item("BranchCode"), reader.Item("BranchName"), IIf(reader.Item("Active") = True, 1, 0))
            End While
            reader.Close()
        Catch ex As Exception
            WriteErrorLog(Err.Description, "cmdImportBranchesList_Click")
            CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try
        ' The SQL connection is closed before the status update, which runs on the ADODB conn
        ' instead.
        CloseSQLConnection()
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & ID)
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Pushes local stock movements for external branches that are not yet transferred to head
    ''' office. It adds one master row per new movement code and branch pair and one detail row per
    ''' local detail, then flags each local detail as transferred.
    ''' </summary>
    Private Sub cmdExportStockTransfer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportStockTransfer.Click
        OpenSQLConnection()
        OpenConnection()

        Dim ID As Decimal = GetMaxID_Upload("Stock Transfer")
        Me.Enabled = False

        Try
            Dim strsql As String = "Select * from ProductMovement_Dtl where Transferred=0 and ExternalBranch=1"
            Dim reader As SqlDataReader = GetValues_sql(strsql, sqlConn)
            While reader.Read
                ' The read uses sqlConn and these commands use sqlConn_HO and conn, so the open
                ' reader does not block them.
                Dim existingCode As Object = ExecuteScalarWithParameters("select ProductMovementCode from ProductMovement_Mst where ProductMovementCode=@p0 and Br_Code=@p1", sqlConn_HO, reader.Item("ProductMovementCode"), reader.Item("Br_Code"))
                ' ExecuteScalar gives Nothing only when no row matches, so the master is inserted
                ' the first time a code and branch pair appears. Later details with the same pair
                ' reuse it. @p1 fills both created and modified times with MovedDateTime.
                If existingCode Is Nothing Then
                    ExecuteScalarWithParameters("Insert into ProductMovement_Mst(ProductMovementCode,CreatedBy,CreatedDateTime,ModifiedBy,ModifiedDateTime,Br_Code) values (@p0,'0001',@p1,'0001',@p1,@p2)", sqlConn_HO, _
                        reader.Item("ProductMovementCode"), FormatDateAlongTime(reader.Item("MovedDateTime")), reader.Item("Br_Code"))
                End If
                ' Given the query's filter, ExternalBranch is sent as 1 and transferred as 0 for
                ' every row.
                ExecuteScalarWithParameters("Insert into ProductMovement_Dtl(ProductMovementCode,FromLocation,ToLocation,CentralProductCode,ReasonForMovement,MovedBy,MovedDateTime,Quantity,Br_Code,ExternalBranch,ServiceLocation,CostPrice,transferred) values (@p0,@p1,@p2,@p3,@p4,'0001',@p5,@p6,@p7,@p8,@p9,@p10,@p11)", sqlConn_HO, _
                    reader.Item("ProductMovementCode"), reader.Item("FromLocation"), reader.Item("ToLocation"), reader.Item("CentralProductCode"), reader.Item("ReasonForMovement"), _
                    FormatDateAlongTime(reader.Item("MovedDateTime")), reader.Item("Quantity"), reader.Item("Br_Code"), IIf(reader.Item("ExternalBranch") = True, 1, 0), _
                    IIf(reader.Item("ServiceLocation") = True, 1, 0), reader.Item("CostPrice"), IIf(reader.Item("transferred") = True, 1, 0))
                ' Flagging straight after each copy means a failure part-way leaves the earlier
                ' rows flagged, so the next run selects only rows still at Transferred=0.
                conn.Execute("Update  ProductMovement_Dtl set Transferred=1 where ProductMovementDetailID=" & reader.Item("ProductMovementDetailID"))

            End While

            reader.Close()
        Catch ex As Exception
            WriteErrorLog(Err.Description, "cmdExportStockTransfer_Click")
            CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try

        Me.Enabled = True
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & ID)
        CloseSQLConnection()
    End Sub
End Class

Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.File
Imports Microsoft.Win32
Imports System.Xml
Imports System.net


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This pulls supplier barcodes changed at head office since the newest local ModifiedDateTime
    ''' and applies each one locally through Sp_Add_ModifyBarcode on sqlConn. On one specific error
    ''' it loads the missing product and starts over.
    ''' </summary>
    Private Sub LoadBarcodesOnly()
        Dim dtBarcodes As DataTable
        Dim drBarcodes As DataRow
        Dim rsTemp As New ADODB.Recordset

        Dim CentralCode As String
        Dim j As Integer
        Dim CreatedDate As Date
        Dim strSql As String

        OpenSQLConnection()
        Me.Enabled = False

        Dim nTableLinkID As Decimal
        ' The upload ID is captured first. The status update at the end marks this ID only when
        ' every row has been applied.
        nTableLinkID = GetMaxID_Upload("Products_Supplier_Barcodes")

        ' With an empty local table, the '01/01/1900' fallback pulls every head-office row. With
        ' data present, rows stamped exactly at the local maximum are sent again, because the
        ' filter below uses >=.
        rsTemp = FetchRs("Select isNull(max(ModifiedDateTime),'01/01/1900') as MaxTime from Product_Supplier_BarCodes")
        If Not rsTemp.EOF Then
            CreatedDate = rsTemp.Fields(0).Value
        End If
        rsTemp.Close()
        Dim strBarcodes As String

        Try


            ' Loaddatatable reads the head-office rows fully through GHO_Sqlstring before any
            ' write, so no reader is open on sqlConn during the loop. The rows are sorted by
            ' ModifiedDateTime so they are applied oldest first.
            strSql = "Select Product_Supplier_Id,CentralProductCode,isNull(Supplier_Product_Code,'') as Supplier_Product_Code,isNull(Is_Deleted,0) as Is_Deleted,isnull(CreatedDateTime,'01/01/1900') as CreatedDateTime, ModifiedDateTime from Product_Supplier_BarCodes where ModifiedDateTime>='" & FormatDateAlongTime(CreatedDate) & "' order by ModifiedDateTime"
            dtBarcodes = Loaddatatable(strSql, GHO_Sqlstring)
            For j = 0 To dtBarcodes.Rows.Count - 1

                drBarcodes = dtBarcodes.Rows(j)
                ' The product code is kept outside the call so the Catch can log it and hand the
                ' failing row's code to LoadMissingProduct.
                CentralCode = drBarcodes.Item("CentralProductCode")
                ' The creating and modifying user are always sent as '0001', and the branch code
                ' goes last.
                strBarcodes = "Sp_Add_ModifyBarcode " & drBarcodes.Item("Product_Supplier_Id") & ",'" & FixQuotes(drBarcodes.Item("CentralProductCode")) & "','" & FixQuotes(drBarcodes.Item("Supplier_Product_Code")) & "','" & FixQuotes(drBarcodes.Item("Is_Deleted")) & "','0001','" & FormatDateAlongTime(drBarcodes.Item("CreatedDateTime")) & "','0001','" & FormatDateAlongTime(drBarcodes.Item("ModifiedDateTime")) & "','" & gBranchCode & "'"
                ExcuteQry_SqlConn_Scalar(strBarcodes, sqlConn)

            Next
            dtBarcodes.Dispose()

        Catch ex As Exception
            ' For this specific error number, once LoadMissingProduct reports success for the
            ' failing code, the method calls itself again. Rows already applied have raised the
            ' local maximum time, so the rerun starts from there. Exit Sub stops this outer call
            ' from repeating the status update.
            If Err.Number = -2147217887 AndAlso LoadMissingProduct(CentralCode) Then
                LoadBarcodesOnly()
                Exit Sub
            End If
            ' Both the full command text and the error with its product code are logged under the
            ' barcode import's name.
            WriteErrorLog(strBarcodes, "cmdImportBarcodes_Click")
            WriteErrorLog(Err.Description & " At " & CentralCode, "cmdImportBarcodes_Click")
            UploadStarted = False
            Me.Enabled = True
            Exit Sub

        End Try

        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & nTableLinkID)
        Me.Enabled = True
    End Sub


    Private Sub cmdImportBarcodes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportBarcodes.Click
        LoadBarcodesOnly()
    End Sub

    ''' <summary>
    ''' This downloads Product_FamilyGroup_Master.XML with FtpFile. Each element is one row whose
    ''' attributes map by position onto the table's columns, and a row is written only when it is
    ''' missing locally or its modification time is newer in the file.
    ''' </summary>
    Private Sub cmdFamilyGroupMaster_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFamilyGroupMaster.Click

        OpenConnection()
        Me.Enabled = False
        Dim nTableLinkID As Decimal
        nTableLinkID = GetMaxID_Upload("Family Group Master")


        Dim xmlR As XmlTextReader
        Dim blnRead As Boolean
        blnRead = False
        Dim i As Integer
        Dim rsTemp As ADODB.Recordset
        Dim strFile As String
        Dim Value As Object

        Try
            Dim blnSucess As Boolean
            ' A failed download and a missing file both mark the upload as done and return, so
            ' both count as nothing to import.
            blnSucess = FtpFile(Application.StartupPath & "\Upload\Product_FamilyGroup_Master.XML", False, False, "", "")
            If blnSucess = False Then
                conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & nTableLinkID)
                Me.Enabled = True
                Exit Sub
            End If


            strFile = Application.StartupPath & "\Upload\Product_FamilyGroup_Master.XML"
            If System.IO.File.Exists(strFile) Then
            Else
                conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & nTableLinkID)
                Me.Enabled = True
                Exit Sub
            End If
            xmlR = New XmlTextReader(Application.StartupPath & "\Upload\Product_FamilyGroup_Master.XML")
        Catch
            WriteErrorLog(Err.Description, "cmdFamilyGroupMaster_Click")
            Me.Enabled = True
            Exit Sub
        End Try
        xmlR.WhitespaceHandling = WhitespaceHandling.None
        'ignore root element
        xmlR.Read()
        'ignore started element

        xmlR.Read()
        ' Each pass reads one element. The first node that is not a start element, such as the
        ' closing root tag, ends the loop.
        Do Until xmlR.EOF
            xmlR.Read()
            If xmlR.IsStartElement() = False Then
                Exit Do
            End If
            blnRead = False
            Dim nLen As Integer
            'Get the length of the attributes
            nLen = xmlR.AttributeCount
            Try
                ' Attribute 0 is the row ID. It is normalised through NumericAttribute before
                ' being placed in the SQL, and a non-numeric value throws into the Catch below.
                rsTemp = FetchRs("Select FamilyGroupID,FamilyGroupName,Description, CreatedDateTime,ModifiedDateTime from Product_FamilyGroup_Master  where FamilyGroupID=" & NumericAttribute(xmlR.GetAttribute(0)))

                If rsTemp.EOF = True Then
                    blnRead = True
                Else
                    ' Attribute 4 holds the modification time with a 'T' between date and time.
                    ' Replacing the 'T' with a space lets CDate parse a value such as
                    ' yyyy-MM-ddTHH:mm:ss.
                    Value = xmlR.GetAttribute(4)
                    Value = FormatDateTime(CDate(Microsoft.VisualBasic.Strings.Replace(Value, "T", " ")), DateFormat.GeneralDate)
                    Value = FormatDateAlongTime(CDate(Value))
                    ' Only a strictly newer file time triggers a rewrite, so rows with equal times
                    ' are left untouched.
                    If rsTemp.Fields("ModifiedDateTime").Value < Value Then
                        blnRead = True
                    End If
                End If
                rsTemp.Close()
                If blnRead = True Then
                    rsTemp = FetchRs("Select FamilyGroupID,FamilyGroupName,Description, CreatedDateTime,ModifiedDateTime,CreatedBy,ModifiedBy from Product_FamilyGroup_Master where FamilyGroupID=" & NumericAttribute(xmlR.GetAttribute(0)))
                    If rsTemp.EOF Then
                        'add row
                        rsTemp.AddNew()
                    End If
                    ' Attribute i is written to field i. The XML attribute order must therefore
                    ' match the select order: ID, name, description, created, modified. Attributes
                    ' 3 and 4 are reformatted as dates.
                    For i = 0 To nLen - 1
                        Value = xmlR.GetAttribute(i)
                        If i = 3 Or i = 4 Then
                            Value = FormatDateTime(CDate(Microsoft.VisualBasic.Strings.Replace(Value, "T", " ")), DateFormat.GeneralDate)
                            Value = FormatDateAlongTime(CDate(Value))
                        End If

                        rsTemp.Fields(i).Value = Value
                    Next

                    ' A sixth or seventh attribute would land in CreatedBy or ModifiedBy, but
                    ' these two lines then overwrite both with '0001'.
                    rsTemp.Fields("CreatedBy").Value = "0001"
                    rsTemp.Fields("ModifiedBy").Value = "0001"
                    rsTemp.Update()
                    rsTemp.Close()
                End If

            Catch ex As Exception
                ' One bad element ends the whole import without updating BranchUploadStatus, and
                ' rows already written stay in place.
                WriteErrorLog(Err.Description, "cmdFamilyGroupMaster_Click")
                xmlR.Close()
                Me.Enabled = True
                Exit Sub
            End Try
        Loop
        xmlR.Close()


        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & nTableLinkID)
        Me.Enabled = True
    End Sub


    Private Sub cmdFamilyGroupDetail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFamilyGroupDetail.Click
        OpenConnection()
        ' Null modification times become '01/01/1900' first, so the newer-than comparison below
        ' always has a value, and any file row newer than that replaces them.
        conn.Execute("Update Product_FamilyGroup_Detail set ModifiedDateTime='01/01/1900' where ModifiedDateTime is Null")
        Me.Enabled = False
        Dim nTableLinkID As Decimal
        nTableLinkID = GetMaxID_Upload("Family Group Detail")
        Dim xmlR As XmlTextReader
        Dim blnRead As Boolean
        blnRead = False
        Dim i As Integer
        Dim rsTemp As ADODB.Recordset
        Dim strFile As String
        Dim Value As Object

        Try
            Dim blnSucess As Boolean
            blnSucess = FtpFile(Application.StartupPath & "\Upload\Product_FamilyGroup_Detail.XML", False, False, "", "")
            If blnSucess = False Then
                conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & nTableLinkID)
                Me.Enabled = True
                Exit Sub
            End If

            strFile = Application.StartupPath & "\Upload\Product_FamilyGroup_Detail.XML"
            If System.IO.File.Exists(strFile) Then
            Else
                conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & nTableLinkID)
                Me.Enabled = True
                Exit Sub
            End If
            xmlR = New XmlTextReader(Application.StartupPath & "\Upload\Product_FamilyGroup_Detail.XML")
        Catch
            WriteErrorLog(Err.Description, "cmdFamilyGroupDetail_Click")
            Me.Enabled = True
            Exit Sub
        End Try
        xmlR.WhitespaceHandling = WhitespaceHandling.None
        'ignore root element
        xmlR.Read()
        'ignore started element
        xmlR.Read()
        Do Until xmlR.EOF
            xmlR.Read()
            If xmlR.IsStartElement() = False Then
                Exit Do
            End If
            blnRead = False
            Dim nLen As Integer
            'Get the length of the attributes
            nLen = xmlR.AttributeCount
            Try

                rsTemp = FetchRs("Select FamilyGroup_DetailId,FamilyGroup_MasterID,CentralProductCode,CreatedDateTime,ModifiedDateTime from Product_FamilyGroup_Detail where FamilyGroup_DetailId=" & NumericAttribute(xmlR.GetAttribute(0)))


                If rsTemp.EOF = True Then
                    blnRead = True
                Else
                    Value = xmlR.GetAttribute(4)
                    Value = FormatDateTime(CDate(Microsoft.VisualBasic.Strings.Replace(Value, "T", " ")), DateFormat.GeneralDate)
                    Value = FormatDateAlongTime(CDate(Value))
                    If rsTemp.Fields("ModifiedDateTime").Value < Value Then
                        blnRead = True
                    End If
                End If
                rsTemp.Close()
                If blnRead = True Then
                    rsTemp = FetchRs("Select FamilyGroup_DetailId,FamilyGroup_MasterID,CentralProductCode,CreatedDateTime,ModifiedDateTime,CreatedBy,ModifiedBy from Product_FamilyGroup_Detail where FamilyGroup_DetailId=" & NumericAttribute(xmlR.GetAttribute(0)))
                    If rsTemp.EOF Then
                        'add row
                        rsTemp.AddNew()
                    End If
                    ' The positional mapping here is detail ID, master ID, product code, created,
                    ' modified, so the attributes of Product_FamilyGroup_Detail.XML must come in
                    ' that order.
                    For i = 0 To nLen - 1
                        Value = xmlR.GetAttribute(i)
                        If i = 3 Or i = 4 Then
                            Value = FormatDateTime(CDate(Microsoft.VisualBasic.Strings.Replace(Value, "T", " ")), DateFormat.GeneralDate)
                            Value = FormatDateAlongTime(CDate(Value))
                        End If

                        rsTemp.Fields(i).Value = Value
                    Next

                    rsTemp.Fields("CreatedBy").Value = "0001"
                    rsTemp.Fields("ModifiedBy").Value = "0001"
                    rsTemp.Update()
                    rsTemp.Close()
                End If

            Catch ex As Exception
                WriteErrorLog(Err.Description, "cmdFamilyGroupDetail_Click")
                xmlR.Close()
                Me.Enabled = True
                Exit Sub
            End Try
        Loop
        xmlR.Close()



        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & nTableLinkID)
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' This reads every head-office promotion header, with no change filter, and replays each
    ''' through AddPromotionHeader on the branch connection. It then prunes local promotions using
    ''' the ID list held in DeletedTableIDS.
    ''' </summary>
    Private Sub cmdPromotionsMaster_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPromotionsMaster.Click
        OpenSQLConnection()
        Me.Enabled = False
        Dim nTableLinkID As Decimal
        nTableLinkID = GetMaxID_Upload("Promotions Master")
        Dim strText As String
        Dim SreaderMaster As SqlDataReader
        Dim strSQL As String


        Try

            strSQL = "Select Promotion_Id,Promotion_Name,isNull(Description,'') as Description,Promotion_From,Promotion_To,Type_Of_Promotion,isnull(CreatedDateTime,'01/01/1900') as CreatedDateTime,ModifiedDateTime,isnull(CreatedBranch,'') as CreatedBranch,isnull(ModifiedBranch,'') as ModifiedBranch,isNull(ProductCode,'') as ProductCode,isNull(PromotionPrice,0) as PromotionPrice from Promotions_Master"
            ' The reader is on sqlConn_HO while writes go to sqlConn, so the open reader does not
            ' tie up the connection being written to.
            SreaderMaster = GetValues_sql(strSQL, sqlConn_HO)
            Do While SreaderMaster.Read
                strText = "AddPromotionHeader " & SreaderMaster("Promotion_Id") & ",'" & FixQuotes(SreaderMaster("Promotion_Name")) & "','" & FixQuotes(SreaderMaster("Description")) & "','" & FormatDateAlongTime(SreaderMaster("Promotion_From")) & "','" & FormatDateAlongTime(SreaderMaster("Promotion_To")) & "','" & FixQuotes(SreaderMaster("Type_Of_Promotion")) & "','0001','" & FormatDateAlongTime(SreaderMaster("CreatedDateTime")) & "','0001','" & FormatDateAlongTime(SreaderMaster("ModifiedDateTime")) & "','" & SreaderMaster("CreatedBranch") & "','" & SreaderMaster("ModifiedBranch") & "','" & SreaderMaster("ProductCode") & "'," & SreaderMaster("PromotionPrice")
                ExcuteQry_SqlConn_Scalar(strText, sqlConn)
            Loop
            SreaderMaster.Close()
        Catch ex As Exception

            ' The command that failed is logged before the error text, so the exact call can be
            ' rerun by hand.
            WriteErrorLog(strText, "testpromo")

            WriteErrorLog(Err.Description, "cmdPromotionsMaster_Click")
            CloseSQLConnection()
            UploadStarted = False
            Me.Enabled = True
            Exit Sub
        End Try

        ' The upload status is set before pruning, so a failure during the deletes does not undo
        ' it.
        conn.Execute("Update BranchUploadStatus set Status=1 where TableLinkedID=" & nTableLinkID)
        ' The list holds the IDs head office still has; with no list imported nothing is removed.
        If ExecuteScalarWithParameters("Select count(*) from DeletedTableIDS where TableName=@p0", sqlConn, "Promotions Master") > 0 Then
            ' Detail rows are removed before their headers, so no Promotions_Detail row is left
            ' pointing at a deleted Promotion_Id.
            ExcuteQry_SqlConn_Scalar("Delete from Promotions_Detail where Promotion_MasterID not in (Select IDValue from DeletedTableIDS where  TableName='Promotions Master')", sqlConn)
            ExcuteQry_SqlConn_Scalar("Delete from Promotions_Master where Promotion_Id not in (Select IDValue from DeletedTableIDS where  TableName='Promotions Master')", sqlConn)
        End If
        ' The list is cleared on every run. A later run prunes only if a fresh list has been
        ' imported by then.
        ExcuteQry_SqlConn_Scalar("Delete  from DeletedTableIDS where  TableName='Promotions Master'", sqlConn)

        CloseSQLConnection()
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' The text is parsed with the invariant culture and NumberStyles.Number, which allows
    ''' surrounding spaces, a sign, thousands separators and a decimal point. For example, " 1,234 "
    ''' returns "1234" and "-3.5" stays "-3.5". A null or non-numeric value throws.
    ''' </summary>
    Private Function NumericAttribute(ByVal text As String) As String
        Return Decimal.Parse(text, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function


End Class

' Shared helpers that read connection and FTP settings from the application config, open matching
' ADO and SqlClient connections to two databases (the plain one and the _HO one), and run queries
' over them as recordsets, readers, tables or plain commands. Main must call GetDetails before
' OpenConnection, because every connection string is built from the module fields GetDetails
' fills, and OpenSQLConnection reuses the same fields. Most helpers catch their own errors and
' record them through WriteErrorLog, which writes on conn, so a failing helper usually returns its
' type's default instead of throwing. Query results can also leave as XML or CSV files, and the
' XML can be sent on by FtpFile.
Imports System.Net
Imports System.Xml
Imports System.IO
Imports System.Web
Imports vb = Microsoft.VisualBasic
Module modIntegrator
    ''' <summary>
    ''' These SqlClient connections are opened only by OpenSQLConnection, not by Main, and FetchRs
    ''' swaps them for new unopened objects before reopening them.
    ''' </summary>
    Public sqlConn As New SqlClient.SqlConnection
    Public sqlConn_HO As New SqlClient.SqlConnection
    ''' <summary>
    ''' Filled by GetDetails from appSettings: the _HO set belongs to the second database, and the
    ''' plain set to the one that conn and sqlConn use.
    ''' </summary>
    Public ServerName, DatabaseName, UserId, Password, ServerName_HO, DatabaseName_HO, UserId_HO, Password_HO As String
    ''' <summary>
    ''' Read by writeSQLQueryToFileAsXML; the ADO and SqlClient opens build their own strings from
    ''' the same fields instead.
    ''' </summary>
    Public connString As String
    Public connstring_HO As String
    Public Apptitle As String = "OBSATIA INTEGRATOR"
    ''' <summary>
    ''' ADO connections behind FetchRs, FetchRs_HO, WriteErrorLog and the direct Execute calls;
    ''' OpenConnection opens them.
    ''' </summary>
    Public conn As New ADODB.Connection
    Public conn_HO As New ADODB.Connection
    ''' <summary>
    ''' Only the exact text True turns on the FTP push in writeSQLQueryToFileAsXML.
    ''' </summary>
    Public FTP As String
    Public FTPServer, FTPUserId, FTPPassword As String
    ''' <summary>
    ''' Converted implicitly from the Hour and Minutes setting text in GetDetails.
    ''' </summary>
    Public Hour1 As Int16
    Public Minute1 As Int16
    ''' <summary>
    ''' gBranchCode is set by GetBranchCode. The two Sqlstring fields hold the SqlClient strings
    ''' last set by OpenSQLConnection and stay Nothing until it runs.
    ''' </summary>
    Public gBranchCode, GBranch_Sqlstring, GHO_Sqlstring As String
    ''' <summary>
    ''' Windows Forms dialogs need a single-threaded apartment on the UI thread.
    ''' </summary>
    <STAThread()> _
    Sub Main()
        ' Another running process with this name stops start-up; GetRunningInstance skips the
        ' current process by id, so a lone copy does not block itself.
        Dim PrevInst As Process = GetRunningInstance("NorneLor version 3")
        If Not PrevInst Is Nothing Then
            Application.Exit()
        Else
            ' Only the ADO connections are opened here; the SqlClient pair waits for
            ' OpenSQLConnection.
            GetDetails()
            OpenConnection()
            Dim myform As New Form1
            ' ShowDialog blocks, so Main returns and the program ends when Form1 closes.
            myform.ShowDialog()
        End If
    End Sub
    ''' <summary>
    ''' Returns the first process with the given name, which has no file extension, whose id differs
    ''' from the current one, or Nothing when there is none.
    ''' </summary>
    Public Function GetRunningInstance(ByVal processName As String) As Process
        Dim processes() As Process = Process.GetProcessesByName(processName)
        For Each p As Process In processes
            If p.Id <> Process.GetCurrentProcess.Id Then
                Return p
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Sends a request to a fixed public web address and returns True if any response arrives. On
    ''' an exception the function falls off the end and returns False, the Boolean default.
    ''' </summary>
    Public Function IsConnectionAvailable() As Boolean
        Dim Request As WebRequest
        Dim Response As WebResponse
        Try
            Dim strUrl As New Uri("http://www.google.com/")
            Request = WebRequest.Create(strUrl)
            Response = Request.GetResponse
            Response.Close()
            Request = Nothing
            Return True
        Catch ex As Exception
            If Not Response Is Nothing Then Response.Close()
            Request = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs the query on a connection the caller has already opened and returns the open reader.
    ''' The caller must close it before that connection can run another command, unless multiple
    ''' active result sets are enabled. On failure it logs and returns Nothing.
    ''' </summary>
    Public Function GetValues_sql(ByVal query As String, ByVal sqlConn As SqlClient.SqlConnection) As SqlClient.SqlDataReader
        Try
            Dim sqlcmd As New SqlClient.SqlCommand(query, sqlConn)
            Dim rs As SqlClient.SqlDataReader
            rs = sqlcmd.ExecuteReader
            GetValues_sql = rs
            sqlcmd.Dispose()
        Catch ex As Exception
            WriteErrorLog("Error in getting values," & Err.Description, "GetValues_sql")
        End Try
    End Function
    ''' <summary>
    ''' Reserves the next TableLinkedID in BranchUploadStatus. It reads max plus one (1 on an empty
    ''' table, through isnull), then inserts a row with that id, the table name, the current time
    ''' and Status 0, and returns the id. For example, with ids up to 41 it inserts and returns 42.
    ''' On any error it logs and returns 0.
    ''' </summary>
    Public Function GetMaxID_Upload(ByVal TableName As String) As Decimal
        Try
            Dim rs As New ADODB.Recordset
            rs = FetchRs("Select isnull(max(TableLinkedID),0)+1 from BranchUploadStatus")
            Dim MaxID As Int64 = CDec(rs.Fields(0).Value)
            rs.Close()
            ' The top 1 select only opens an updatable cursor on the table so that AddNew can
            ' append; the fetched row is not changed.
            rs = FetchRs("Select top 1 * from BranchUploadStatus")
            rs.AddNew()
            rs.Fields("TableLinkedID").Value = CDec(MaxID)
            rs.Fields("TableName").Value = TableName
            rs.Fields("UploadedAt").Value = Date.Now
            rs.Fields("Status").Value = 0
            rs.Update()
            rs.Close()
            GetMaxID_Upload = MaxID
        Catch ex As Exception
            WriteErrorLog(Err.Description, "GetMaxID_Upload")
        End Try
    End Function
    Public Sub GetDetails()
        Try
            ' A missing key gives Nothing, which joins into the connection strings as empty text.
            Dim nvcol As Collections.Specialized.NameValueCollection = System.Configuration.ConfigurationSettings.AppSettings
            ServerName = nvcol.Get("ServerName")
            DatabaseName = nvcol.Get("Database")
            UserId = nvcol.Get("UserId")
            Password = nvcol.Get("Password")
            FTP = nvcol.Get("FTP")
            ' The implicit text-to-Int16 conversion throws on a missing or non-numeric value, and
            ' the catch then skips every setting after it, including the _HO and FTP values.
            Hour1 = nvcol.Get("Hour")
            Minute1 = nvcol.Get("Minutes")
            connString = "user id=" & UserId & ";password=" & Password & ";Database=" & DatabaseName & ";server=" & ServerName & ";"
            ServerName_HO = nvcol.Get("ServerName_HO")
            DatabaseName_HO = nvcol.Get("Database_HO")
            UserId_HO = nvcol.Get("UserId_HO")
            Password_HO = nvcol.Get("Password_HO")
            connstring_HO = "user id=" & UserId_HO & ";password=" & Password_HO & ";Database=" & DatabaseName_HO & ";server=" & ServerName_HO & ";"
            FTPServer = nvcol.Get("FTPServer")
            FTPUserId = nvcol.Get("FTPUserId")
            FTPPassword = nvcol.Get("FTPPassword")
        Catch ex As Exception
            WriteErrorLog(Err.Description, "GetDetails")
        End Try
    End Sub
    ''' <summary>
    ''' Returns whether any row of TableName has ColName equal to IDVALUE. The result starts as True
    ''' and only an empty result sets False, so a lookup that throws is logged and still returns
    ''' True.
    ''' </summary>
    Public Function CheckId(ByVal IDVALUE As Decimal, ByVal TableName As String, ByVal ColName As String) As Boolean
        Try
            CheckId = True
            Dim rs As New ADODB.Recordset
            ' IDVALUE goes into the text unquoted, so ColName must be numeric; the table and
            ' column names are inserted exactly as given.
            rs = FetchRs("Select * from " & TableName & " where " & ColName & "=" & IDVALUE)
            If rs.EOF Then
                CheckId = False
                rs.Close()
                Exit Function
            End If
            rs.Close()
        Catch ex As Exception
            WriteErrorLog(Err.Description, "CheckID")
        End Try
    End Function
    ''' <summary>
    ''' Closes and reopens both SqlClient connections from the GetDetails fields and stores their
    ''' strings in GBranch_Sqlstring and GHO_Sqlstring. It has no catch, so a failed open throws to
    ''' the caller, and a failure on the first connection leaves the second untouched.
    ''' </summary>
    Public Sub OpenSQLConnection()
        If sqlConn.State = ConnectionState.Open Then sqlConn.Close()
        sqlConn.ConnectionString = "Server=" & ServerName & ";Database=" & DatabaseName & ";Uid=" & UserId & ";Pwd=" & Password
        GBranch_Sqlstring = sqlConn.ConnectionString
        sqlConn.Open()
        If sqlConn_HO.State = ConnectionState.Open Then sqlConn_HO.Close()
        sqlConn_HO.ConnectionString = "Server=" & ServerName_HO & ";Database=" & DatabaseName_HO & ";Uid=" & UserId_HO & ";Pwd=" & Password_HO
        GHO_Sqlstring = sqlConn_HO.ConnectionString
        sqlConn_HO.Open()
    End Sub
    ''' <summary>
    ''' Each connection is closed only when open, so repeated calls are harmless.
    ''' </summary>
    Public Sub CloseSQLConnection()
        If sqlConn.State = ConnectionState.Open Then sqlConn.Close()
        If sqlConn_HO.State = ConnectionState.Open Then sqlConn_HO.Close()
    End Sub
    ''' <summary>
    ''' Runs qry for its effect and throws away any scalar result. It returns True unless the
    ''' command throws, in which case the query text itself is logged as the error location.
    ''' </summary>
    Public Function ExcuteQry_SqlConn_Scalar(ByVal qry As String, ByVal sqlconnection As SqlClient.SqlConnection) As Boolean
        ExcuteQry_SqlConn_Scalar = True
        Try
            Dim cmd As New SqlClient.SqlCommand(qry, sqlconnection)
            cmd.ExecuteScalar()
        Catch ex As Exception
            ExcuteQry_SqlConn_Scalar = False
            WriteErrorLog(Err.Description, qry)
        End Try
    End Function
    ''' <summary>
    ''' Makes sure a fallback row with id 99999 exists in four lookup tables. For each table it
    ''' opens the row by id, adds it if missing (setting the created fields), then overwrites the
    ''' name, the modified fields, the delete flag and Br_Code in both cases, so a rerun only
    ''' refreshes the modified fields. An error in one table is logged and skips the tables after
    ''' it.
    ''' </summary>
    Public Sub UpdateDefaultValues()
        Try
            Dim rs As New ADODB.Recordset
            rs = FetchRs("Select * from Product_Categories_Level1 where Category_id1=99999")
            If rs.EOF Then
                rs.AddNew()
                rs.Fields("CreatedDateTime").Value = Date.Now
                rs.Fields("CreatedBy").Value = "0001"
            End If
            rs.Fields("Category_Id1").Value = 99999
            rs.Fields("Category_Name1").Value = "Misc"
            rs.Fields("Description1").Value = ""
            rs.Fields("ModifiedBy").Value = "0001"
            rs.Fields("ModifiedDateTime").Value = Date.Now
            rs.Fields("Is_Deleted").Value = "N"
            rs.Fields("IsProduct").Value = 1
            ' gBranchCode is filled by GetBranchCode, which must have run before this.
            rs.Fields("Br_Code").Value = gBranchCode
            rs.Fields("MaxDiscount").Value = 100

            rs.Update()
            rs.Close()

            rs = FetchRs("Select * from Product_Categories_Level2 where Category_id2=99999")
            If rs.EOF Then
                rs.AddNew()
                rs.Fields("Category_Id2").Value = 99999
                rs.Fields("CreatedDateTime").Value = Date.Now
                rs.Fields("CreatedBy").Value = "0001"
            End If
            ' Category_Id1 links this row to the 99999 row written to Product_Categories_Level1
            ' above, so that step has to come first.
            rs.Fields("Category_Id1").Value = 99999
            rs.Fields("Category_Name2").Value = "Misc"
            rs.Fields("Description2").Value = ""
            rs.Fields("ModifiedBy").Value = "0001"
            rs.Fields("ModifiedDateTime").Value = Date.Now
            rs.Fields("Is_Deleted").Value = "N"
            rs.Fields("Br_Code").Value = gBranchCode
            rs.Update()
            rs.Close()

            ' SubCategories is keyed by Category_id2 and is filled with the same fields as the
            ' level-two table.
            rs = FetchRs("Select * from SubCategories where Category_id2=99999")
            If rs.EOF Then
                rs.AddNew()
                rs.Fields("Category_Id2").Value = 99999
                rs.Fields("CreatedDateTime").Value = Date.Now
                rs.Fields("CreatedBy").Value = "0001"
            End If
            rs.Fields("Category_Id1").Value = 99999
            rs.Fields("Category_Name2").Value = "Misc"
            rs.Fields("Description2").Value = ""
            rs.Fields("ModifiedBy").Value = "0001"
            rs.Fields("ModifiedDateTime").Value = Date.Now
            rs.Fields("Is_Deleted").Value = "N"
            rs.Fields("Br_Code").Value = gBranchCode
            rs.Update()
            rs.Close()

            rs = FetchRs("Select * from Unit_Of_Measure where Unit_Id=99999")
            If rs.EOF Then
                rs.AddNew()
                rs.Fields("CreatedDateTime").Value = Date.Now
                rs.Fields("CreatedBy").Value = "0001"
            End If
            rs.Fields("Unit_Id").Value = 99999
            rs.Fields("Unit_Name").Value = "Single"
            rs.Fields("Description").Value = ""
            rs.Fields("ModifiedBy").Value = "0001"
            rs.Fields("ModifiedDateTime").Value = Date.Now
            rs.Fields("Is_Deleted").Value = "N"
            rs.Fields("Br_Code").Value = gBranchCode
            rs.Update()
            rs.Close()
        Catch ex As Exception
            WriteErrorLog(Err.Description, "UpdateDefaultValues")
        End Try


    End Sub
    ''' <summary>
    ''' Runs the query on a new connection built from connString and writes each top-level XML
    ''' element it returns under a Catalog root in filename. The query must produce XML, for example
    ''' with FOR XML, because ExecuteXmlReader needs XML results. The function returns False, logged
    ''' under FtpFile, if any step throws.
    ''' </summary>
    Public Function writeSQLQueryToFileAsXML(ByVal query As String, ByVal filename As String, Optional ByVal Upload2Levels As Boolean = False, Optional ByVal DestinationLocation As String = "") As Boolean
        Try
            writeSQLQueryToFileAsXML = True
            Dim cn As SqlClient.SqlConnection
            cn = New SqlClient.SqlConnection(connString)
            cn.Open()
            Dim cmd As SqlClient.SqlCommand
            cmd = New SqlClient.SqlCommand(query, cn)
            Dim rdr As XmlReader = cmd.ExecuteXmlReader()
            rdr.MoveToContent()
            Dim sw As New StreamWriter(filename)
            sw.WriteLine("<?xml version='1.0'?>")
            sw.WriteLine("<Catalog>")
            ' IsStartElement moves past whitespace to the next content node, and ReadOuterXml
            ' returns one whole element and moves beyond it, so each top-level fragment is written
            ' once and the loop stops at the end of input.
            While rdr.IsStartElement
                sw.WriteLine(rdr.ReadOuterXml)
            End While
            sw.WriteLine("</Catalog>")
            rdr.Close()
            cn.Close()
            sw.Close()
            ' The upload's result is not checked, so the function still returns True when the
            ' upload fails.
            If FTP = "True" Then FtpFile(filename, True, Upload2Levels, DestinationLocation)
        Catch ex As Exception
            writeSQLQueryToFileAsXML = False
            WriteErrorLog(Err.Description, "FtpFile")
        End Try
    End Function
    Public Function FtpFile(ByVal SourceFileName As String, Optional ByVal Upload As Boolean = True, Optional ByVal TwoLevels As Boolean = False, Optional ByVal DestinationLocation As String = "", Optional ByVal BranchCode As String = "") As Boolean
        ' The file keeps its name on the server: in the BranchCode folder when one is given, and on
        ' an upload in two levels under DestinationLocation. A download lands in DestinationLocation
        ' when given, else at SourceFileName.
        Try
            Dim remote As String = "ftp://" & FTPServer & "/"
            If BranchCode <> "" Then remote &= BranchCode & "/"
            If Upload And TwoLevels And DestinationLocation <> "" Then remote &= DestinationLocation & "/"
            Dim client As New WebClient
            client.Credentials = New NetworkCredential(FTPUserId, FTPPassword)
            If Upload Then
                client.UploadFile(remote & Path.GetFileName(SourceFileName), SourceFileName)
            Else
                ' With DestinationLocation empty, the target is SourceFileName itself, so the
                ' downloaded file replaces that local path.
                Dim target As String = IIf(DestinationLocation <> "", DestinationLocation, SourceFileName)
                ' A target with no folder part gives an empty directory name; CreateDirectory
                ' throws on it and FtpFile returns False.
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                client.DownloadFile(remote & Path.GetFileName(SourceFileName), target)
            End If
            FtpFile = True
        Catch ex As Exception
            FtpFile = False
            WriteErrorLog(Err.Description, "FtpFile")
        End Try
    End Function
    ''' <summary>
    ''' Returns max plus one for a numeric column, or 1 on an empty table. There is no catch, so a
    ''' failed fetch throws to the caller when EOF is read.
    ''' </summary>
    Public Function getMaxTableId(ByVal TableName As String, ByVal ColumnName As String) As Decimal
        Dim rs As New ADODB.Recordset
        rs = FetchRs("Select isnull(max(" & ColumnName & "),0)+1 from " & TableName)
        If Not rs.EOF Then
            getMaxTableId = rs.Fields(0).Value
        End If
        rs.Close()
    End Function
    ''' <summary>
    ''' With a positive MaxID it sets MaxID on every Branch_Uploads row of that Type. Otherwise it
    ''' appends a row with the given dates, the Type and that MaxID of zero or less. No errors are
    ''' caught.
    ''' </summary>
    Public Sub UpdatetoUploadsTable(ByVal Type As String, ByVal UploadedAt As Date, ByVal MaxID As Long, ByVal SalesDate As Date)
        If MaxID > 0 Then
            ' FixQuotes keeps the Type literal intact, so a'b is sent as a''b.
            conn.Execute("Update Branch_Uploads set MaxID=" & MaxID & " where Type='" & FixQuotes(Type) & "'")
        Else
            Dim rs As New ADODB.Recordset
            rs = FetchRs("Select Top 1 * from Branch_Uploads")
            rs.AddNew()
            rs.Fields("UploadedAt").Value = UploadedAt
            rs.Fields("SalesDate").Value = SalesDate
            rs.Fields("Type").Value = Type
            rs.Fields("MaxID").Value = CDec(MaxID)
            rs.Update()
            rs = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Opens str on conn and returns the recordset. The return value is set to a new, unopened
    ''' Recordset before the open is attempted, so on failure the caller gets that closed object
    ''' rather than Nothing.
    ''' </summary>
    Public Function FetchRs(ByVal str As String) As ADODB.Recordset
        Try
            FetchRs = New ADODB.Recordset
            Dim rs2 As New ADODB.Recordset
            ' A keyset cursor with optimistic locking, which callers need for AddNew and Update.
            rs2.Open(str, conn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            Return rs2
        Catch ee As Exception
            ' On either of these two error numbers, all four connection objects are replaced and
            ' reopened through OpenConnection and OpenSQLConnection so that later calls can
            ' succeed. The failed query is not run again, and an exception from OpenSQLConnection
            ' leaves this function.
            If Err.Number = 3709 Or Err.Number = -2147467259 Then
                conn = Nothing
                conn = New ADODB.Connection
                conn_HO = Nothing
                conn_HO = New ADODB.Connection
                sqlConn = Nothing
                sqlConn = New SqlClient.SqlConnection
                sqlConn_HO = Nothing
                sqlConn_HO = New SqlClient.SqlConnection
                OpenConnection()
                OpenSQLConnection()
            End If
            ' Failures from both FetchRs and FetchRs_HO show up in the log under the label
            ' GetDetails.
            WriteErrorLog(Err.Description, "GetDetails")
        End Try
    End Function
    ''' <summary>
    ''' Works like FetchRs on conn_HO, with no reconnect step; errors are still logged through conn.
    ''' </summary>
    Public Function FetchRs_HO(ByVal str As String) As ADODB.Recordset
        Try
            FetchRs_HO = New ADODB.Recordset
            Dim rs2 As New ADODB.Recordset
            rs2.Open(str, conn_HO, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            Return rs2
        Catch ee As Exception
            WriteErrorLog(Err.Description, "GetDetails")
        End Try
    End Function
    ''' <summary>
    ''' Reads Br_Code from the first row of Branch_Information into gBranchCode; if the table is
    ''' empty, gBranchCode keeps its earlier value.
    ''' </summary>
    Public Sub GetBranchCode()
        Try
            Dim rs As New ADODB.Recordset
            rs = FetchRs("Select Br_Code from Branch_Information")
            If Not rs.EOF Then
                gBranchCode = rs.Fields(0).Value
            End If
            rs.Close()
        Catch ee As Exception
            WriteErrorLog(Err.Description, "GetrBranchCode")
        End Try
    End Sub
    ''' <summary>
    ''' Doubles each single quote so the text can sit inside a quoted SQL literal, for example it's
    ''' becomes it''s.
    ''' </summary>
    Public Function FixQuotes(ByVal str As String) As String
        FixQuotes = Replace(str, "'", "''")
    End Function
    ''' <summary>
    ''' Closes and reopens both ADO connections through the ODBC SQL Server driver, using the
    ''' GetDetails fields. A failure is logged and not rethrown; if the first open fails the second
    ''' is not tried, and the log entry itself needs conn to be open.
    ''' </summary>
    Public Sub OpenConnection()
        Try
            If conn.State = ADODB.ObjectStateEnum.adStateOpen Then conn.Close()
            conn.Open("Driver={SQL Server};Server=" & ServerName & ";Database=" & DatabaseName & ";Uid=" & UserId & ";Pwd=" & Password)
            If conn_HO.State = ADODB.ObjectStateEnum.adStateOpen Then conn_HO.Close()
            conn_HO.Open("Driver={SQL Server};Server=" & ServerName_HO & ";Database=" & DatabaseName_HO & ";Uid=" & UserId_HO & ";Pwd=" & Password_HO)
        Catch ex As Exception
            WriteErrorLog(Err.Description, "OpenConnection")
        End Try
    End Sub
    ''' <summary>
    ''' Joins the short date and the short time in the current culture's formats, so seconds are
    ''' left out.
    ''' </summary>
    Public Function FormatDateAlongTime(ByVal dt As Date) As String
        FormatDateAlongTime = FormatDateTime(dt, DateFormat.ShortDate) & " " & FormatDateTime(dt, DateFormat.ShortTime)
    End Function
    ''' <summary>
    ''' Declared with no return type, so it returns an Object that is always Nothing.
    ''' </summary>
    Public Function WriteErrorLog(ByVal ErrDescription As String, ByVal ErrorAt As String)
        Dim rs As New ADODB.Recordset
        Try
            ' The "top 1" select is only there to open a cursor for AddNew on the log table. It is
            ' opened here rather than through FetchRs, which logs its own failures through this
            ' function; an entry that the log cannot take is dropped.
            rs.Open("Select top 1 * from ErrorLogTable", conn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            rs.AddNew()
            rs.Fields("ErrorAt").Value = ErrorAt
            rs.Fields("ErrorDescription").Value = ErrDescription
            rs.Fields("ErrorDateTime").Value = Date.Now
            rs.Update()
            rs.Close()
        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    ''' Adds the column only when sp_columns shows no column of that name, compared without regard
    ''' to case; asking for qty when Qty exists does nothing. Errors show a message box instead of
    ''' being logged.
    ''' </summary>
    Public Sub CheckandAddDatabaseColumn(ByVal TableName As String, ByVal columnName As String, ByVal DataType As String)
        Try
            Dim rs As New ADODB.Recordset
            rs = conn.Execute("Sp_Columns " & TableName)
            Dim ColumnPresent As Boolean = False
            If Not rs.EOF Then
                Do While Not rs.EOF
                    If vb.UCase(rs.Fields("Column_Name").Value) = UCase(columnName) Then
                        ColumnPresent = True
                        Exit Do
                    Else
                        rs.MoveNext()
                    End If
                Loop
            End If
            rs.Close()
            rs = Nothing
            If Not ColumnPresent Then
                ' DataType is added to the ALTER TABLE text exactly as given, so it must be valid
                ' column-type text such as decimal(18,2).
                conn.Execute("Alter Table " & TableName & " add " & columnName & " " & DataType)
            End If
        Catch ex As Exception
            MsgBox("Error while adding database Column", MsgBoxStyle.Information, Apptitle)
        End Try
    End Sub
    ''' <summary>
    ''' Here conn is a connection-string parameter that hides the module's ADO conn. The function
    ''' opens its own SqlClient connection, fills one DataTable and closes it, and on error logs the
    ''' query and returns Nothing.
    ''' </summary>
    Public Function Loaddatatable(ByVal qry As String, ByVal conn As String) As DataTable
        Try
            Dim cn As New SqlClient.SqlConnection(conn)
            cn.Open()

            'Gets the SqlDataAdapter object
            Dim SpAdapter As New SqlClient.SqlDataAdapter(qry, cn)

            'Gets the DataTable object @SpDataTable
            Dim SpDataTable As New DataTable
            SpAdapter.Fill(SpDataTable)
            cn.Close()
            cn.Dispose()
            SpAdapter = Nothing
            Return SpDataTable
        Catch ex As Exception
            WriteErrorLog(Err.Description, "Loaddatatable /" & qry)
        End Try
    End Function
    ''' <summary>
    ''' Like Loaddatatable, but each result set of the query becomes its own table in the DataSet;
    ''' errors are logged under the Loaddatatable label.
    ''' </summary>
    Public Function GetDataSet(ByVal qry As String, ByVal conn As String) As DataSet
        Try
            Dim cn As New SqlClient.SqlConnection(conn)
            cn.Open()
            Dim ds As New DataSet
            Dim adp As New SqlClient.SqlDataAdapter(qry, cn)
            adp.Fill(ds)
            cn.Close()
            cn.Dispose()
            Return ds
        Catch ex As Exception
            WriteErrorLog(Err.Description, "Loaddatatable /" & qry)
        End Try
    End Function
    ''' <summary>
    ''' Nothing, DBNull and zero-length values all become 0; anything else goes through CType, so
    ''' non-numeric text throws to the caller.
    ''' </summary>
    Public Function GetDecimalValue(ByVal Val As Object) As Decimal
        If Val Is Nothing Then
            GetDecimalValue = 0.0
        ElseIf Val Is DBNull.Value Then
            GetDecimalValue = 0.0
        ElseIf Len(Val) = 0 Then
            GetDecimalValue = 0.0
        Else
            GetDecimalValue = CType(Val, Decimal)
        End If
    End Function
    ''' <summary>
    ''' Nothing, DBNull and empty values all become empty text; anything else is converted with
    ''' CType.
    ''' </summary>
    Public Function GetStringValue(ByVal Val As Object) As String
        If Val Is Nothing Then
            GetStringValue = ""
        ElseIf Val Is DBNull.Value Then
            GetStringValue = ""
        ElseIf Len(Val) = 0 Then
            GetStringValue = ""
        Else
            GetStringValue = CType(Val, String)
        End If
    End Function
    ''' <summary>
    ''' Nothing, DBNull and empty values give False; anything else is converted with CType, where
    ''' numbers give True when nonzero.
    ''' </summary>
    Public Function GetBitValue(ByVal Val As Object) As Boolean
        If Val Is Nothing Then
            GetBitValue = False
        ElseIf Val Is DBNull.Value Then
            GetBitValue = False
        ElseIf Len(Val) = 0 Then
            GetBitValue = False
        Else
            GetBitValue = CType(Val, Boolean)
        End If
    End Function
    ''' <summary>
    ''' Writes each result row as one comma-joined line, with no header row and no quoting of
    ''' values. It reads through GBranch_Sqlstring, so OpenSQLConnection must have run first. Any
    ''' failure shows a message box and returns False.
    ''' </summary>
    Public Function ExporttoCSV(ByVal Filename As String, ByVal qry As String) As Boolean
        'Gets the SqlDataAdapter object
        Try
            ExporttoCSV = False
            Dim SpDataTable As DataTable = Loaddatatable(qry, GBranch_Sqlstring)
            Dim sw As New StreamWriter(Filename)
            Dim j, i As Integer
            Dim rowstr As String
            For j = 0 To SpDataTable.Rows.Count - 1
                For i = 0 To SpDataTable.Columns.Count - 1
                    If i = 0 Then
                        ' Adding empty text turns a DBNull into empty text, and & does the same
                        ' for the later columns.
                        rowstr = SpDataTable.Rows(j)(i) & ""
                    Else
                        rowstr = rowstr & "," & SpDataTable.Rows(j)(i)
                    End If
                Next
                sw.WriteLine(rowstr)
                rowstr = ""
            Next
            sw.Close()
            ExporttoCSV = True
        Catch ex As Exception
            ExporttoCSV = False
            MsgBox(ex.Message, MsgBoxStyle.Information, Apptitle)
        End Try
    End Function
End Module

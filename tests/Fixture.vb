' Test helpers: a branch and a head office database of their own for each test on the SQL Server
' stand-in, Form1 loaded as Sub Main shows it, its controls clicked as a user clicks them, and
' SqlClient access to both databases to arrange rows and read them back.
Imports System.Data.SqlClient
Imports System.Reflection

Public Class Fixture
    Implements IDisposable
    Private Shared _count As Integer
    Public Form As Form1

    Public Sub New(Optional ByVal branchCode As String = "B01")
        _count += 1
        DatabaseName = "Branch" & _count
        DatabaseName_HO = "HeadOffice" & _count
        OpenConnection()
        Branch("insert into Branch_Information (Br_Code, LastLoadedTime) values (@p0, getdate())", branchCode)
    End Sub

    ''' <summary>Shows Form1 as Sub Main does, which runs Form1_Load.</summary>
    Public Sub Load()
        Form = New Form1
        Form.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Form IsNot Nothing Then
            Form.Close()
            Form.Dispose()
        End If
    End Sub

    ''' <summary>Raises an event the way the control does when a user acts on it.</summary>
    Public Shared Sub Raise(ByVal target As Object, ByVal method As String)
        Dim t As Type = target.GetType()
        Dim m As MethodInfo = Nothing
        While m Is Nothing AndAlso t IsNot Nothing
            m = t.GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            t = t.BaseType
        End While
        m.Invoke(target, New Object() {EventArgs.Empty})
    End Sub

    Public Shared Sub Click(ByVal control As Control)
        Raise(control, "OnClick")
    End Sub

    ''' <summary>Clicks a control whose handler shows a message box; closes the box and returns its text.</summary>
    Public Shared Function ClickAndCloseMessage(ByVal control As Control) As String
        Dim text As String = Nothing
        Dim timer As New Timer With {.Interval = 300}
        AddHandler timer.Tick, Sub()
                                   For Each box As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
                                       If TypeOf box Is Form1 Then Continue For
                                       Dim field As FieldInfo = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       text = If(field Is Nothing, box.Text, CStr(field.GetValue(box)))
                                       box.Close()
                                   Next
                               End Sub
        timer.Start()
        Click(control)
        timer.Dispose()
        Return text
    End Function

    Public Function Branch(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
        Return Query(ServerName, DatabaseName, sql, values)
    End Function

    Public Function HO(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
        Return Query(ServerName_HO, DatabaseName_HO, sql, values)
    End Function

    Private Shared Function Query(ByVal server As String, ByVal database As String, ByVal sql As String, ByVal values() As Object) As DataTable
        Using cn As New SqlConnection("Server=" & server & ";Database=" & database & ";User Id=sa;Password=test")
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
                Next
                Dim table As New DataTable
                Using r As SqlDataReader = cmd.ExecuteReader()
                    table.Load(r)
                End Using
                Return table
            End Using
        End Using
    End Function

    ''' <summary>All rows as text: values joined by |, rows by ;.</summary>
    Public Shared Function Text(ByVal table As DataTable) As String
        Dim rows As New List(Of String)
        For Each row As DataRow In table.Rows
            rows.Add(String.Join("|", Array.ConvertAll(row.ItemArray, Function(v) Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))))
        Next
        Return String.Join(";", rows)
    End Function

    Public Function BranchRows(ByVal sql As String, ByVal ParamArray values() As Object) As String
        Return Text(Branch(sql, values))
    End Function

    Public Function HORows(ByVal sql As String, ByVal ParamArray values() As Object) As String
        Return Text(HO(sql, values))
    End Function

    Public Function BranchValue(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Dim t As DataTable = Branch(sql, values)
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0))
    End Function

    Public Function HOValue(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Dim t As DataTable = HO(sql, values)
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0))
    End Function

    ''' <summary>What the jobs of the test that ran last wrote to ErrorLogTable.</summary>
    Public Shared Function ErrorLog() As String
        Return Text(Query(ServerName, DatabaseName, "select ErrorAt, ErrorDescription from ErrorLogTable", New Object() {}))
    End Function

    ''' <summary>A job that failed has written ErrorLogTable.</summary>
    Public Sub NoErrors()
        Dim errors As String = ErrorLog()
        If errors <> "" Then Throw New Exception("ErrorLogTable: " & errors)
    End Sub

    ''' <summary>The BranchUploadStatus row a job added, by its table name.</summary>
    Public Function Status(ByVal tableName As String) As Object
        Return BranchValue("select max(Status) from BranchUploadStatus where TableName=@p0", tableName)
    End Function
End Class

Public Module Check
    Public Sub Equal(ByVal expected As Object, ByVal actual As Object, ByVal what As String)
        Dim e As String = Convert.ToString(expected, Globalization.CultureInfo.InvariantCulture)
        Dim a As String = Convert.ToString(actual, Globalization.CultureInfo.InvariantCulture)
        If e <> a Then Throw New Exception(what & ": expected <" & e & "> but was <" & a & ">")
    End Sub

    Public Sub IsTrue(ByVal condition As Boolean, ByVal what As String)
        If Not condition Then Throw New Exception(what)
    End Sub
End Module

' Stand-in for ADO (msado15), a COM library that this platform does not have. It holds only the
' members the program calls, over System.Data.SqlClient. A recordset keeps its rows in memory;
' Update writes the added or changed row back to the table it was opened on, values as parameters.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace ADODB

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Enum CursorTypeEnum
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
    End Enum

    Public Enum LockTypeEnum
        adLockReadOnly = 1
        adLockOptimistic = 3
    End Enum

    Public Enum CommandTypeEnum
        adCmdText = 1
        adCmdStoredProc = 4
    End Enum

    Public Enum DataTypeEnum
        adInteger = 3
        adVarChar = 200
    End Enum

    Public Enum ParameterDirectionEnum
        adParamInput = 1
        adParamOutput = 2
    End Enum

    Public Class Connection
        Private _connectionString As String
        Private _state As Integer

        ''' <summary>
        ''' Takes the ODBC form "Driver={SQL Server};Server=..;Database=..;Uid=..;Pwd=.." and opens
        ''' one link to check it, as ADO does.
        ''' </summary>
        Public Sub Open(ByVal ConnectionString As String)
            Dim builder As New SqlConnectionStringBuilder
            For Each part As String In ConnectionString.Split(";"c)
                Dim i As Integer = part.IndexOf("="c)
                If i < 0 Then Continue For
                Dim value As String = part.Substring(i + 1).Trim()
                ' Keys other than server, database, uid and pwd (Driver, Trusted_Connection and
                ' others) are dropped here, so only SQL logins work in this stub, while ADO hands
                ' the full string to the named ODBC driver.
                Select Case part.Substring(0, i).Trim().ToLowerInvariant()
                    Case "server" : builder.DataSource = value
                    Case "database" : builder.InitialCatalog = value
                    Case "uid" : builder.UserID = value
                    Case "pwd" : builder.Password = value
                End Select
            Next
            _connectionString = builder.ConnectionString
            Connect().Dispose()
            _state = ObjectStateEnum.adStateOpen
        End Sub

        Public ReadOnly Property State As Integer
            Get
                Return _state
            End Get
        End Property

        ''' <summary>
        ''' Close only flips State and leaves the saved connection string, so Execute still works
        ''' after Close in this stub, unlike ADO, which raises an error when a closed connection is
        ''' used.
        ''' </summary>
        Public Sub Close()
            _state = ObjectStateEnum.adStateClosed
        End Sub

        ''' <summary>
        ''' A statement that returns no rows, such as an update, gives an open recordset with no
        ''' fields and EOF true in this stub, while ADO returns a closed recordset.
        ''' </summary>
        Public Function Execute(ByVal CommandText As String) As Recordset
            Dim rs As New RecordsetClass
            rs.Open(CommandText, Me)
            Return rs
        End Function

        Friend Function Connect() As SqlConnection
            If _connectionString Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            Dim cn As New SqlConnection(_connectionString)
            cn.Open()
            Return cn
        End Function
    End Class

    <CoClass(GetType(RecordsetClass))>
    Public Interface Recordset
        Sub Open(ByVal Source As Object, ByVal ActiveConnection As Object, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenForwardOnly, Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockReadOnly)
        Sub Close()
        Sub AddNew()
        Sub Update()
        Sub MoveNext()
        ReadOnly Property EOF As Boolean
        ReadOnly Property State As Integer
        ReadOnly Property Fields As Fields
        Default ReadOnly Property Item(ByVal Index As Object) As Field
    End Interface

    Public Class RecordsetClass
        Implements Recordset

        Private _connection As Connection
        Private _table As String
        Private _where As String
        Private _state As Integer
        Private _position As Integer
        Friend Names As New List(Of String)
        Friend Rows As New List(Of Object())
        Private _originals As New List(Of Object())
        Private _changed As New List(Of Boolean())

        ''' <summary>
        ''' CursorType and LockType are ignored: every row is read into memory at once, and Update
        ''' works even under adLockReadOnly, where ADO refuses changes to a read-only recordset.
        ''' </summary>
        Public Sub Open(ByVal Source As Object, ByVal ActiveConnection As Object, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenForwardOnly, Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockReadOnly) Implements Recordset.Open
            Dim sql As String = CStr(Source)
            _connection = ActiveConnection
            Names.Clear() : Rows.Clear() : _originals.Clear() : _changed.Clear()
            Using cn As SqlConnection = _connection.Connect(), cmd As New SqlCommand(sql, cn), reader As SqlDataReader = cmd.ExecuteReader()
                For i As Integer = 0 To reader.FieldCount - 1
                    Names.Add(reader.GetName(i))
                Next
                While reader.Read()
                    Dim values(reader.FieldCount - 1) As Object
                    reader.GetValues(values)
                    Rows.Add(values)
                    _originals.Add(values.Clone())
                    _changed.Add(New Boolean(reader.FieldCount - 1) {})
                End While
            End Using
            Dim m As Match = Regex.Match(sql, "^\s*select\b.*?\bfrom\s+([\w\[\]\.]+)(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            _table = Nothing : _where = Nothing
            If m.Success Then
                _table = m.Groups(1).Value
                Dim w As Match = Regex.Match(m.Groups(2).Value, "^\s*(?:\bwhere\b(?<w>.*?))?(?:\border\s+by\b.*)?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                If w.Groups("w").Success Then _where = w.Groups("w").Value
            End If
            _position = 0
            _state = ObjectStateEnum.adStateOpen
        End Sub

        Public Sub Close() Implements Recordset.Close
            If _state = ObjectStateEnum.adStateClosed Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            _state = ObjectStateEnum.adStateClosed
        End Sub

        Public ReadOnly Property State As Integer Implements Recordset.State
            Get
                Return _state
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean Implements Recordset.EOF
            Get
                Return _position >= Rows.Count
            End Get
        End Property

        Public Sub MoveNext() Implements Recordset.MoveNext
            If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            _position += 1
        End Sub

        Public Sub AddNew() Implements Recordset.AddNew
            Dim values(Names.Count - 1) As Object
            For i As Integer = 0 To values.Length - 1
                values(i) = DBNull.Value
            Next
            Rows.Add(values)
            _originals.Add(Nothing)
            _changed.Add(New Boolean(Names.Count - 1) {})
            _position = Rows.Count - 1
        End Sub

        ''' <summary>
        ''' An added row is inserted with the fields that were set. A changed row is found by the
        ''' recordset's own WHERE clause and the values it was read with, and its changed fields
        ''' are written.
        ''' </summary>
        Public Sub Update() Implements Recordset.Update
            Dim values As Object() = Current()
            Dim changed As Boolean() = _changed(_position)
            Dim original As Object() = _originals(_position)
            If _table Is Nothing Then Throw New InvalidOperationException("The recordset cannot be updated.")
            Using cn As SqlConnection = _connection.Connect(), cmd As New SqlCommand()
                cmd.Connection = cn
                Dim columns As New List(Of String), parameters As New List(Of String), sets As New List(Of String)
                For i As Integer = 0 To Names.Count - 1
                    If changed(i) Then
                        columns.Add("[" & Names(i) & "]")
                        parameters.Add("@v" & i)
                        sets.Add("[" & Names(i) & "]=@v" & i)
                        cmd.Parameters.AddWithValue("@v" & i, values(i))
                    End If
                Next
                If original Is Nothing Then
                    cmd.CommandText = "insert into " & _table & " (" & String.Join(",", columns) & ") values (" & String.Join(",", parameters) & ")"
                ElseIf sets.Count > 0 Then
                    Dim conditions As New List(Of String)
                    If _where IsNot Nothing Then conditions.Add("(" & _where & ")")
                    For i As Integer = 0 To Names.Count - 1
                        If original(i) Is DBNull.Value Then
                            conditions.Add("[" & Names(i) & "] is null")
                        Else
                            conditions.Add("[" & Names(i) & "]=@o" & i)
                            cmd.Parameters.AddWithValue("@o" & i, original(i))
                        End If
                    Next
                    cmd.CommandText = "update " & _table & " set " & String.Join(",", sets) & " where " & String.Join(" and ", conditions)
                Else
                    Return
                End If
                cmd.ExecuteNonQuery()
            End Using
            _originals(_position) = values.Clone()
            _changed(_position) = New Boolean(Names.Count - 1) {}
        End Sub

        Public ReadOnly Property Fields As Fields Implements Recordset.Fields
            Get
                Return New Fields(Me)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field Implements Recordset.Item
            Get
                Return Fields(Index)
            End Get
        End Property

        Friend Function Current() As Object()
            If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            Return Rows(_position)
        End Function

        Friend Sub SetValue(ByVal index As Integer, ByVal value As Object)
            Current()(index) = If(value, DBNull.Value)
            _changed(_position)(index) = True
        End Sub
    End Class

    Public Class Fields
        Private ReadOnly _rs As RecordsetClass

        Friend Sub New(ByVal rs As RecordsetClass)
            _rs = rs
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Dim i As Integer
                If TypeOf Index Is String Then
                    i = _rs.Names.FindIndex(Function(n) String.Equals(n, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Else
                    i = CInt(Index)
                End If
                If i < 0 OrElse i >= _rs.Names.Count Then Throw New IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal.")
                Return New Field(_rs, i)
            End Get
        End Property
    End Class

    Public Class Field
        Private ReadOnly _rs As RecordsetClass
        Private ReadOnly _index As Integer

        Friend Sub New(ByVal rs As RecordsetClass, ByVal index As Integer)
            _rs = rs
            _index = index
        End Sub

        Public Property Value As Object
            Get
                Return _rs.Current()(_index)
            End Get
            Set(ByVal value As Object)
                _rs.SetValue(_index, value)
            End Set
        End Property
    End Class

End Namespace

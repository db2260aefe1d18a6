' Stand-in for SQL Server (the branch and head office databases): a TDS listener on loopback that
' keeps each database as a SQLite file in a data folder and runs the T-SQL the program sends.
' Usage: SqlServer.exe <port> <data folder> <schema script>
' A database named at login that does not exist yet is made, and the schema script run in it.
Imports System.Globalization
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Accepts TDS connections on loopback, one background thread per client, and keeps one Database
''' per name, shared by every session and opened on the first login that names it. Each Session
''' reads a whole message, answers a prelogin, login, SQL batch or RPC message into a buffer, and
''' sends that buffer back in packets of up to 4096 bytes. The login has to come before any batch or
''' RPC, since it is what sets the session's database. Result columns get their wire type from the
''' declared column type or, failing that, from the values.
''' </summary>
Public Module Program
    Private ReadOnly Databases As New Dictionary(Of String, Database)(StringComparer.OrdinalIgnoreCase)
    Private DataFolder As String
    Private SchemaFile As String

    Public Function Main(ByVal args() As String) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("usage: SqlServer.exe <port> <data folder> <schema script>")
            Return 2
        End If
        DataFolder = args(1)
        SchemaFile = args(2)
        Directory.CreateDirectory(DataFolder)
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0))
        While True
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New Session(client)
            Dim thread As New Thread(AddressOf session.Run)
            thread.IsBackground = True
            thread.Start()
        End While
        Return 0
    End Function

    Public Function OpenDatabase(ByVal name As String) As Database
        SyncLock Databases
            Dim db As Database = Nothing
            If Not Databases.TryGetValue(name, db) Then
                db = New Database(Path.Combine(DataFolder, name & ".db"), SchemaFile)
                Databases(name) = db
            End If
            Return db
        End SyncLock
    End Function
End Module

''' <summary>One client connection: TDS 7.4 messages in, token streams out.</summary>
Public Class Session
    Private ReadOnly _client As TcpClient
    Private ReadOnly _stream As NetworkStream
    Private _db As Database
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)

    Public Sub New(ByVal client As TcpClient)
        _client = client
        _stream = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            While True
                Dim type As Byte
                Dim message As Byte() = ReadMessage(type)
                If message Is Nothing Then Exit While
                Dim reply As New MemoryStream
                Dim w As New BinaryWriter(reply, Encoding.Unicode)
                Select Case type
                    Case &H12 : PreLogin(w)
                    Case &H10 : Login(message, w)
                    Case &H1 : Batch(message, w)
                    Case &H3 : Rpc(message, w)
                End Select
                Send(reply.ToArray())
            End While
        Catch ex As IOException
        Catch ex As SocketException
        Finally
            _client.Close()
        End Try
    End Sub

    Private Function ReadExactly(ByVal count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim read As Integer = 0
        While read < count
            Dim n As Integer = _stream.Read(buffer, read, count - read)
            If n <= 0 Then Return Nothing
            read += n
        End While
        Return buffer
    End Function

    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Do
            Dim header As Byte() = ReadExactly(8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            Dim length As Integer = header(2) * 256 + header(3)
            Dim body As Byte() = ReadExactly(length - 8)
            If body Is Nothing Then Return Nothing
            message.Write(body, 0, body.Length)
            If (header(1) And 1) = 1 Then Exit Do
        Loop
        Return message.ToArray()
    End Function

    Private Sub Send(ByVal data As Byte())
        Const Size As Integer = 4096
        Dim offset As Integer = 0
        Dim packet As Byte = 1
        Do
            Dim chunk As Integer = Math.Min(Size - 8, data.Length - offset)
            Dim last As Boolean = offset + chunk >= data.Length
            Dim buffer(chunk + 7) As Byte
            buffer(0) = 4
            buffer(1) = If(last, CByte(1), CByte(0))
            buffer(2) = CByte((chunk + 8) >> 8)
            buffer(3) = CByte((chunk + 8) And 255)
            buffer(6) = packet
            Array.Copy(data, offset, buffer, 8, chunk)
            _stream.Write(buffer, 0, buffer.Length)
            offset += chunk
            packet = CByte((packet + 1) Mod 256)
            If last Then Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' The ENCRYPTION option answers "not supported", so a client that requires encryption cannot
    ''' connect, while SQL Server can negotiate TLS.
    ''' </summary>
    Private Sub PreLogin(ByVal w As BinaryWriter)
        ' VERSION, ENCRYPTION (NOT_SUP), INSTOPT, THREADID, MARS, then the data they point at.
        Dim options As Byte()() = {New Byte() {11, 0, 12, 56, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim offset As Integer = options.Length * 5 + 1
        For i As Integer = 0 To options.Length - 1
            w.Write(CByte(i))
            WriteBigEndian(w, offset)
            WriteBigEndian(w, options(i).Length)
            offset += options(i).Length
        Next
        w.Write(CByte(&HFF))
        For Each o As Byte() In options
            w.Write(o)
        Next
    End Sub

    Private Shared Sub WriteBigEndian(ByVal w As BinaryWriter, ByVal value As Integer)
        w.Write(CByte(value >> 8))
        w.Write(CByte(value And 255))
    End Sub

    Private Sub Login(ByVal m As Byte(), ByVal w As BinaryWriter)
        ' Only the database name is read from the login record; the user and password are never
        ' checked, so every login succeeds, where SQL Server authenticates them.
        Dim offset As Integer = BitConverter.ToUInt16(m, 68)
        Dim length As Integer = BitConverter.ToUInt16(m, 70)
        Dim name As String = Encoding.Unicode.GetString(m, offset, length * 2)
        If name = "" Then name = "master"
        Try
            ' A database that does not exist is created here, where SQL Server refuses the login
            ' with error 4060.
            _db = OpenDatabase(name)
        Catch ex As Exception
            ErrorToken(w, 4060, "Cannot open database """ & name & """ requested by the login. " & ex.Message)
            Done(w, &HFD, 2, 0)
            Return
        End Try
        EnvChange(w, 1, UnicodeBytes(name), UnicodeBytes("master"))
        Dim body As New MemoryStream
        Dim b As New BinaryWriter(body)
        b.Write(CByte(7)) : b.Write(CByte(5)) : b.Write(Collation) : b.Write(CByte(0))
        w.Write(CByte(&HE3)) : w.Write(CUShort(body.Length)) : w.Write(body.ToArray())
        EnvChange(w, 4, UnicodeBytes("4096"), UnicodeBytes("4096"))
        Dim ack As New MemoryStream
        Dim a As New BinaryWriter(ack, Encoding.Unicode)
        a.Write(CByte(1))
        a.Write(New Byte() {&H74, 0, 0, 4})
        WriteBVarchar(a, "Microsoft SQL Server")
        a.Write(New Byte() {11, 0, 12, 56})
        w.Write(CByte(&HAD)) : w.Write(CUShort(ack.Length)) : w.Write(ack.ToArray())
        Done(w, &HFD, 0, 0)
    End Sub

    Private Shared Function UnicodeBytes(ByVal s As String) As Byte()
        Dim data As Byte() = Encoding.Unicode.GetBytes(s)
        Dim result(data.Length) As Byte
        result(0) = CByte(s.Length)
        Array.Copy(data, 0, result, 1, data.Length)
        Return result
    End Function

    Private Shared Sub EnvChange(ByVal w As BinaryWriter, ByVal type As Byte, ByVal newValue As Byte(), ByVal oldValue As Byte())
        w.Write(CByte(&HE3))
        w.Write(CUShort(1 + newValue.Length + oldValue.Length))
        w.Write(type) : w.Write(newValue) : w.Write(oldValue)
    End Sub

    Private Shared Sub WriteBVarchar(ByVal w As BinaryWriter, ByVal s As String)
        w.Write(CByte(s.Length))
        w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Shared Sub WriteUsVarchar(ByVal w As BinaryWriter, ByVal s As String)
        w.Write(CUShort(s.Length))
        w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Shared Sub Done(ByVal w As BinaryWriter, ByVal token As Byte, ByVal status As Integer, ByVal count As Long)
        w.Write(token) : w.Write(CUShort(status)) : w.Write(CUShort(&HC1)) : w.Write(count)
    End Sub

    Private Shared Sub ErrorToken(ByVal w As BinaryWriter, ByVal number As Integer, ByVal message As String)
        Dim body As New MemoryStream
        Dim b As New BinaryWriter(body, Encoding.Unicode)
        b.Write(number) : b.Write(CByte(1)) : b.Write(CByte(16))
        WriteUsVarchar(b, message)
        WriteBVarchar(b, "NorneLorSql")
        WriteBVarchar(b, "")
        b.Write(1)
        w.Write(CByte(&HAA)) : w.Write(CUShort(body.Length)) : w.Write(body.ToArray())
    End Sub

    Private Shared Function SkipHeaders(ByVal m As Byte()) As Integer
        Return CInt(BitConverter.ToUInt32(m, 0))
    End Function

    Private Sub Batch(ByVal m As Byte(), ByVal w As BinaryWriter)
        Dim start As Integer = SkipHeaders(m)
        Dim sql As String = Encoding.Unicode.GetString(m, start, m.Length - start)
        Dim results As New List(Of ResultSet)
        Try
            ' One lock per database runs every session's statements one at a time, where SQL
            ' Server runs sessions concurrently.
            SyncLock _db.Lock
                _db.Execute(sql, New Context With {.Results = results})
            End SyncLock
            WriteResults(w, results, &HFD)
            Done(w, &HFD, If(results.Count > 0 AndAlso results(results.Count - 1).Affected >= 0, &H10, 0), Math.Max(0, If(results.Count > 0, results(results.Count - 1).Affected, 0)))
        Catch ex As Exception
            Console.Error.WriteLine("error: " & ex.Message & " in: " & sql)
            WriteResults(w, results, &HFD)
            ' Every failure is reported as error 50000 with the message text, not with the error
            ' number SQL Server would give for that fault.
            ErrorToken(w, 50000, ex.Message)
            Done(w, &HFD, 2, 0)
        End Try
    End Sub

    ''' <summary>
    ''' sp_executesql (procedure id 10: text, declarations, then the named values) or a stored
    ''' procedure by name; OUTPUT parameters go back as RETURNVALUE tokens in their own type.
    ''' </summary>
    Private Sub Rpc(ByVal m As Byte(), ByVal w As BinaryWriter)
        Dim r As New BinaryReader(New MemoryStream(m), Encoding.Unicode)
        r.BaseStream.Position = SkipHeaders(m)
        Dim nameLength As Integer = r.ReadUInt16()
        Dim name As String
        If nameLength = &HFFFF Then
            name = If(r.ReadUInt16() = 10, "sp_executesql", "?")
        Else
            name = Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2))
        End If
        r.ReadUInt16()
        Dim names As New List(Of String), values As New List(Of Object), types As New List(Of Byte()), outputs As New List(Of Boolean)
        While r.BaseStream.Position < m.Length
            Dim pname As String = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
            Dim status As Byte = r.ReadByte()
            Dim typeStart As Long = r.BaseStream.Position
            Dim value As Object = ReadValue(r)
            names.Add(pname) : values.Add(value) : outputs.Add((status And 1) = 1)
            types.Add(TypeInfo(m, CInt(typeStart)))
        End While
        Dim results As New List(Of ResultSet)
        Try
            Dim ctx As Context
            SyncLock _db.Lock
                If name.ToLowerInvariant() = "sp_executesql" Then
                    ctx = New Context With {.Results = results}
                    For i As Integer = 2 To names.Count - 1
                        ctx.Vars(names(i)) = Bindable(values(i))
                    Next
                    _db.Execute(CStr(values(0)), ctx)
                Else
                    Dim named As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    Dim positional As New List(Of Object)
                    For i As Integer = 0 To names.Count - 1
                        If names(i) = "" Then positional.Add(values(i)) Else named(names(i)) = values(i)
                    Next
                    ctx = _db.CallProcedure(name, positional, named, results)
                End If
            End SyncLock
            WriteResults(w, results, &HFF)
            ' The return status is always 0, so a RETURN value from a procedure never reaches the
            ' client, unlike SQL Server.
            w.Write(CByte(&H79)) : w.Write(0)
            For i As Integer = 0 To names.Count - 1
                If outputs(i) AndAlso ctx.Vars.ContainsKey(names(i)) Then ReturnValue(w, i, names(i), types(i), ctx.Vars(names(i)))
            Next
            Done(w, &HFE, 0, 0)
        Catch ex As Exception
            Console.Error.WriteLine("error: " & ex.Message & " in: " & name & If(values.Count > 0, " " & Convert.ToString(values(0)), ""))
            WriteResults(w, results, &HFF)
            ErrorToken(w, 50000, ex.Message)
            Done(w, &HFE, 2, 0)
        End Try
    End Sub

    ''' <summary>The TYPE_INFO bytes of a parameter, to answer an OUTPUT value in the same type.</summary>
    Private Shared Function TypeInfo(ByVal m As Byte(), ByVal start As Integer) As Byte()
        Dim r As New BinaryReader(New MemoryStream(m))
        r.BaseStream.Position = start
        SkipTypeInfo(r)
        Dim info(CInt(r.BaseStream.Position) - start - 1) As Byte
        Array.Copy(m, start, info, 0, info.Length)
        Return info
    End Function

    Private Shared Function SkipTypeInfo(ByVal r As BinaryReader) As Integer()
        Dim type As Byte = r.ReadByte()
        Select Case type
            Case &H26, &H68, &H6D, &H6F, &H6E
                Return New Integer() {type, r.ReadByte()}
            Case &H6C
                Dim size As Integer = r.ReadByte()
                r.ReadByte()
                Return New Integer() {type, size, r.ReadByte()}
            Case &HA7, &HAF, &HE7
                Dim size As Integer = r.ReadUInt16()
                r.ReadBytes(5)
                Return New Integer() {type, size}
            Case &HA5
                Return New Integer() {type, r.ReadUInt16()}
            Case Else
                Throw New NotSupportedException("parameter type 0x" & type.ToString("X2"))
        End Select
    End Function

    Private Shared Function ReadPlp(ByVal r As BinaryReader) As Byte()
        Dim total As ULong = r.ReadUInt64()
        If total = ULong.MaxValue Then Return Nothing
        Dim data As New MemoryStream
        Do
            Dim chunk As Integer = CInt(r.ReadUInt32())
            If chunk = 0 Then Exit Do
            data.Write(r.ReadBytes(chunk), 0, chunk)
        Loop
        Return data.ToArray()
    End Function

    Private Shared Function ReadValue(ByVal r As BinaryReader) As Object
        Dim info As Integer() = SkipTypeInfo(r)
        Dim type As Integer = info(0)
        Select Case type
            Case &HA7, &HAF, &HE7, &HA5
                Dim data As Byte()
                If info(1) = &HFFFF Then
                    data = ReadPlp(r)
                Else
                    Dim length As Integer = r.ReadUInt16()
                    data = If(length = &HFFFF, Nothing, r.ReadBytes(length))
                End If
                If data Is Nothing Then Return DBNull.Value
                If type = &HA5 Then Return data
                Return If(type = &HE7, Encoding.Unicode.GetString(data), Ansi.GetString(data))
        End Select
        Dim len As Integer = r.ReadByte()
        If len = 0 Then Return DBNull.Value
        Select Case type
            Case &H26
                Select Case len
                    Case 1 : Return CLng(r.ReadByte())
                    Case 2 : Return CLng(r.ReadInt16())
                    Case 4 : Return CLng(r.ReadInt32())
                    Case Else : Return r.ReadInt64()
                End Select
            Case &H68 : Return r.ReadByte() <> 0
            Case &H6D : Return If(len = 4, CDbl(r.ReadSingle()), r.ReadDouble())
            Case &H6E
                Dim high As Long = r.ReadInt32()
                Dim low As Long = r.ReadUInt32()
                Return ((high << 32) Or low) / 10000.0
            Case &H6F
                Dim d As Integer = r.ReadInt32()
                Dim ticks As UInteger = r.ReadUInt32()
                Return New DateTime(1900, 1, 1).AddDays(d).AddMilliseconds(Math.Round(ticks / 0.3))
            Case &H6C
                Dim sign As Byte = r.ReadByte()
                Dim bytes As Byte() = r.ReadBytes(len - 1)
                Dim magnitude As Decimal = 0
                For i As Integer = bytes.Length - 1 To 0 Step -1
                    magnitude = magnitude * 256 + bytes(i)
                Next
                Dim value As Double = CDbl(magnitude) / Math.Pow(10, info(2))
                Return If(sign = 0, -value, value)
            Case Else
                Return Ansi.GetString(r.ReadBytes(len))
        End Select
    End Function

    Private Sub ReturnValue(ByVal w As BinaryWriter, ByVal ordinal As Integer, ByVal name As String, ByVal type As Byte(), ByVal value As Object)
        w.Write(CByte(&HAC)) : w.Write(CUShort(ordinal))
        WriteBVarchar(w, name)
        w.Write(CByte(1)) : w.Write(0) : w.Write(CUShort(1))
        ' The program's only OUTPUT parameters are varchar: answered in the type they came in.
        w.Write(type)
        If value Is DBNull.Value OrElse value Is Nothing Then
            w.Write(CUShort(&HFFFF))
        Else
            Dim data As Byte() = Ansi.GetBytes(Convert.ToString(value, CultureInfo.InvariantCulture))
            w.Write(CUShort(data.Length)) : w.Write(data)
        End If
    End Sub

    Private Shared Sub WritePlp(ByVal w As BinaryWriter, ByVal data As Byte())
        If data Is Nothing Then
            w.Write(ULong.MaxValue)
            Return
        End If
        w.Write(CULng(data.Length))
        If data.Length > 0 Then w.Write(CUInt(data.Length)) : w.Write(data)
        w.Write(CUInt(0))
    End Sub

    ''' <summary>
    ''' Column kinds: s text, b bit, d datetime, i int, l bigint, f float, x varbinary. A declared
    ''' type decides; otherwise the values do. A column whose values do not fit its kind is text.
    ''' </summary>
    Private Shared Function Kind(ByVal declared As String, ByVal rs As ResultSet, ByVal column As Integer) As Char
        Dim k As Char = KindOfType(declared)
        If k = " "c Then
            For Each row As Object() In rs.Rows
                Dim v As Object = row(column)
                If v Is DBNull.Value OrElse v Is Nothing Then Continue For
                Dim vk As Char
                If TypeOf v Is Boolean Then
                    vk = "b"c
                ElseIf TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then
                    vk = "l"c
                ElseIf TypeOf v Is Double OrElse TypeOf v Is Decimal OrElse TypeOf v Is Single Then
                    vk = "f"c
                ElseIf TypeOf v Is Byte() Then
                    vk = "x"c
                ElseIf TypeOf v Is DateTime OrElse (TypeOf v Is String AndAlso IsIsoDate(CStr(v))) Then
                    vk = "d"c
                Else
                    vk = "s"c
                End If
                If k = " "c Then
                    k = vk
                ElseIf k <> vk Then
                    k = If((k = "l"c AndAlso vk = "f"c) OrElse (k = "f"c AndAlso vk = "l"c), "f"c, "s"c)
                End If
            Next
            If k = " "c Then k = "s"c
        End If
        For Each row As Object() In rs.Rows
            If row(column) Is DBNull.Value OrElse row(column) Is Nothing Then Continue For
            Try
                Convert_(k, row(column))
            Catch
                Return "s"c
            End Try
        Next
        Return k
    End Function

    Private Shared Function KindOfType(ByVal declared As String) As Char
        Dim d As String = declared.ToLowerInvariant()
        If d.Contains("char") OrElse d.Contains("text") Then Return "s"c
        If d = "bit" Then Return "b"c
        If d.Contains("date") OrElse d.Contains("time") Then Return "d"c
        If d.Contains("binary") OrElse d = "image" Then Return "x"c
        If d.StartsWith("bigint") Then Return "l"c
        If d.Contains("int") Then Return "i"c
        If d.StartsWith("decimal") OrElse d.StartsWith("numeric") OrElse d.Contains("money") OrElse d = "float" OrElse d = "real" Then Return "f"c
        Return " "c
    End Function

    Private Shared Function Convert_(ByVal k As Char, ByVal v As Object) As Object
        ' As SQL Server converts '' to a number: 0.
        If "ilf".IndexOf(k) >= 0 AndAlso TypeOf v Is String AndAlso CStr(v).Trim() = "" Then v = 0
        Select Case k
            Case "b"c
                If TypeOf v Is String Then Return CStr(v) = "1" OrElse String.Equals(CStr(v), "true", StringComparison.OrdinalIgnoreCase)
                Return Convert.ToDouble(v) <> 0
            Case "d"c
                If TypeOf v Is DateTime Then Return v
                Return DateTime.Parse(DateText(CStr(v)), CultureInfo.InvariantCulture)
            Case "i"c : Return Convert.ToInt32(v, CultureInfo.InvariantCulture)
            Case "l"c : Return Convert.ToInt64(v, CultureInfo.InvariantCulture)
            Case "f"c : Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
            Case "x"c : Return CType(v, Byte())
            Case Else
                If TypeOf v Is DateTime Then Return IsoDate(CDate(v))
                If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
                If TypeOf v Is Byte() Then Return BitConverter.ToString(CType(v, Byte())).Replace("-", "")
                Return Convert.ToString(v, CultureInfo.InvariantCulture)
        End Select
    End Function

    Private Shared Sub WriteResults(ByVal w As BinaryWriter, ByVal results As List(Of ResultSet), ByVal doneToken As Byte)
        For n As Integer = 0 To results.Count - 1
            Dim rs As ResultSet = results(n)
            If Not rs.IsQuery Then
                If n < results.Count - 1 OrElse doneToken = &HFF Then Done(w, doneToken, If(rs.Affected >= 0, &H11, 1), Math.Max(0, rs.Affected))
                Continue For
            End If
            Dim kinds(rs.Names.Count - 1) As Char
            Dim long_(rs.Names.Count - 1) As Boolean
            w.Write(CByte(&H81)) : w.Write(CUShort(rs.Names.Count))
            For c As Integer = 0 To rs.Names.Count - 1
                kinds(c) = Kind(rs.Types(c), rs, c)
                w.Write(0) : w.Write(CUShort(1))
                Select Case kinds(c)
                    Case "b"c : w.Write(New Byte() {&H68, 1})
                    Case "d"c : w.Write(New Byte() {&H6F, 8})
                    Case "i"c : w.Write(New Byte() {&H26, 4})
                    Case "l"c : w.Write(New Byte() {&H26, 8})
                    Case "f"c : w.Write(New Byte() {&H6D, 8})
                    Case "x"c : w.Write(CByte(&HA5)) : w.Write(CUShort(&HFFFF))
                    Case Else
                        For Each row As Object() In rs.Rows
                            If row(c) IsNot DBNull.Value AndAlso row(c) IsNot Nothing AndAlso CStr(Convert_("s"c, row(c))).Length > 4000 Then long_(c) = True
                        Next
                        w.Write(CByte(&HE7)) : w.Write(CUShort(If(long_(c), &HFFFF, 8000))) : w.Write(Collation)
                End Select
                Dim name As String = rs.Names(c)
                If name.Length > 128 Then name = name.Substring(0, 128)
                WriteBVarchar(w, name)
            Next
            For Each row As Object() In rs.Rows
                w.Write(CByte(&HD1))
                For c As Integer = 0 To rs.Names.Count - 1
                    Dim v As Object = row(c)
                    Dim isNull As Boolean = v Is DBNull.Value OrElse v Is Nothing
                    If Not isNull Then v = Convert_(kinds(c), v)
                    Select Case kinds(c)
                        Case "b"c
                            If isNull Then w.Write(CByte(0)) Else w.Write(CByte(1)) : w.Write(If(CBool(v), CByte(1), CByte(0)))
                        Case "d"c
                            If isNull Then
                                w.Write(CByte(0))
                            Else
                                Dim d As DateTime = CDate(v)
                                w.Write(CByte(8))
                                w.Write(CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays))
                                w.Write(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
                            End If
                        Case "i"c
                            If isNull Then w.Write(CByte(0)) Else w.Write(CByte(4)) : w.Write(CInt(v))
                        Case "l"c
                            If isNull Then w.Write(CByte(0)) Else w.Write(CByte(8)) : w.Write(CLng(v))
                        Case "f"c
                            If isNull Then w.Write(CByte(0)) Else w.Write(CByte(8)) : w.Write(CDbl(v))
                        Case "x"c
                            WritePlp(w, If(isNull, Nothing, CType(v, Byte())))
                        Case Else
                            Dim data As Byte() = If(isNull, Nothing, Encoding.Unicode.GetBytes(CStr(v)))
                            If long_(c) Then
                                WritePlp(w, data)
                            ElseIf isNull Then
                                w.Write(CUShort(&HFFFF))
                            Else
                                w.Write(CUShort(data.Length)) : w.Write(data)
                            End If
                    End Select
                Next
            Next
            Done(w, doneToken, &H11, rs.Rows.Count)
        Next
    End Sub
End Class

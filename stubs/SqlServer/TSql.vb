' Part of the SQL Server stand-in (see Program.vb): keeps one database in a SQLite file and runs
' the T-SQL that the program and its schema send. Stored procedures are kept as their T-SQL text
' and run statement by statement, with their parameters bound, when called.
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Tokenizes T-SQL and runs it one statement at a time against a SQLite connection. BEGIN, IF, SET,
''' RETURN and EXEC are interpreted here, and other statements are translated into SQLite text with
''' their variables bound as parameters. Procedures are saved as token text in a __procedures table
''' and parsed again when an existing database file is opened. Declared column types are reloaded
''' after each CREATE or ALTER so that results can be typed. Session holds Database.Lock around
''' calls to Execute and CallProcedure.
''' </summary>
Public Class Token
    Public Kind As Char
    Public Text As String

    Public Function IsWord(ByVal word As String) As Boolean
        Return Kind = "w"c AndAlso String.Equals(Text, word, StringComparison.OrdinalIgnoreCase)
    End Function
End Class

Public Class ResultSet
    Public Names As New List(Of String)
    Public Types As New List(Of String)
    Public Rows As New List(Of Object())
    Public IsQuery As Boolean
    Public Affected As Integer = -1
End Class

Public Class SqlError
    Inherits Exception
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class Context
    Public Vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Public Results As New List(Of ResultSet)
    Public Returned As Boolean
End Class

Public Class Procedure
    Public Name As String
    Public Params As New List(Of String)
    Public Body As List(Of Token)
End Class

Public Module TSql

    Public Function Tokenize(ByVal text As String) As List(Of Token)
        Dim list As New List(Of Token)
        Dim i As Integer = 0
        Dim n As Integer = text.Length
        While i < n
            Dim c As Char = text(i)
            Dim start As Integer = i
            If Char.IsWhiteSpace(c) Then
                i += 1 : Continue While
            ElseIf c = "-"c AndAlso i + 1 < n AndAlso text(i + 1) = "-"c Then
                While i < n AndAlso text(i) <> vbLf : i += 1 : End While
                Continue While
            ElseIf c = "/"c AndAlso i + 1 < n AndAlso text(i + 1) = "*"c Then
                Dim close As Integer = text.IndexOf("*/", i + 2)
                i = If(close < 0, n, close + 2)
                Continue While
            End If
            Dim t As New Token
            If c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso text(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1
                Dim sb As New StringBuilder
                i += 1
                While i < n
                    If text(i) = "'"c Then
                        If i + 1 < n AndAlso text(i + 1) = "'"c Then
                            sb.Append("'"c) : i += 2 : Continue While
                        End If
                        Exit While
                    End If
                    sb.Append(text(i)) : i += 1
                End While
                If i >= n Then Throw New SqlError("Unclosed quotation mark after the character string '" & sb.ToString() & "'.")
                i += 1
                t.Kind = "s"c : t.Text = sb.ToString()
            ElseIf c = "["c OrElse c = """"c Then
                Dim close As Integer = text.IndexOf(If(c = "["c, "]"c, """"c), i + 1)
                If close < 0 Then Throw New SqlError("Unclosed quotation mark after the identifier.")
                i = close + 1
                t.Kind = "w"c : t.Text = "[" & text.Substring(start + 1, close - start - 1) & "]"
            ElseIf c = "@"c Then
                i += 1
                While i < n AndAlso (Char.IsLetterOrDigit(text(i)) OrElse "_@#$".IndexOf(text(i)) >= 0) : i += 1 : End While
                t.Kind = "v"c : t.Text = text.Substring(start, i - start)
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(text(i + 1))) Then
                While i < n AndAlso (Char.IsDigit(text(i)) OrElse text(i) = "."c) : i += 1 : End While
                If i < n AndAlso (text(i) = "e"c OrElse text(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(text(i + 1)) OrElse text(i + 1) = "-"c OrElse text(i + 1) = "+"c) Then
                    i += 2
                    While i < n AndAlso Char.IsDigit(text(i)) : i += 1 : End While
                End If
                t.Kind = "n"c : t.Text = text.Substring(start, i - start)
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                While i < n AndAlso (Char.IsLetterOrDigit(text(i)) OrElse "_#$".IndexOf(text(i)) >= 0) : i += 1 : End While
                t.Kind = "w"c : t.Text = text.Substring(start, i - start)
            Else
                Dim two As String = If(i + 1 < n, text.Substring(i, 2), "")
                If two = "<>" OrElse two = ">=" OrElse two = "<=" OrElse two = "!=" Then
                    i += 2 : t.Text = two
                Else
                    i += 1 : t.Text = c
                End If
                t.Kind = "p"c
            End If
            list.Add(t)
        End While
        Return list
    End Function

    ''' <summary>
    ''' Text in the form the program writes dates in (the current culture's short date and time)
    ''' or in ISO form becomes the one sortable form every date is stored in; other text is left.
    ''' </summary>
    Public Function DateText(ByVal s As String) As String
        Dim d As DateTime
        If Regex.IsMatch(s, "^\d{1,2}/\d{1,2}/\d{4}(\s+\d{1,2}:\d{2}(:\d{2}(\.\d+)?)?(\s*[AaPp][Mm])?)?$") Then
            If Not DateTime.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.None, d) Then Return s
        ElseIf Regex.IsMatch(s, "^\d{4}-\d{2}-\d{2}([ T]\d{2}:\d{2}(:\d{2}(\.\d+)?)?)?$") Then
            If Not DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return s
        Else
            Return s
        End If
        Return IsoDate(d)
    End Function

    Public Function IsoDate(ByVal d As DateTime) As String
        Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    Public Function IsIsoDate(ByVal s As String) As Boolean
        Return Regex.IsMatch(s, "^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}$")
    End Function

    ''' <summary>The form a value is bound to SQLite in.</summary>
    Public Function Bindable(ByVal value As Object) As Object
        If value Is Nothing Then Return DBNull.Value
        If TypeOf value Is Boolean Then Return If(CBool(value), 1L, 0L)
        If TypeOf value Is Decimal Then Return Convert.ToDouble(value)
        If TypeOf value Is DateTime Then Return IsoDate(CDate(value))
        If TypeOf value Is String Then Return DateText(CStr(value))
        Return value
    End Function

    Public Function Quote(ByVal s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function
End Module

<SqliteFunction(Name:="getdate", Arguments:=0, FuncType:=FunctionType.Scalar)>
Public Class GetDateFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
        ' Returns ISO text rounded down to whole seconds, while SQL Server's getdate returns a
        ' datetime with fractions of a second.
        Return IsoDate(DateTime.Now)
    End Function
End Class

<SqliteFunction(Name:="dateadd", Arguments:=3, FuncType:=FunctionType.Scalar)>
Public Class DateAddFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
        If args(2) Is DBNull.Value OrElse args(1) Is DBNull.Value Then Return DBNull.Value
        Dim d As DateTime = DateTime.Parse(DateText(Convert.ToString(args(2), CultureInfo.InvariantCulture)), CultureInfo.InvariantCulture)
        ' Only the hour unit is accepted, while SQL Server's dateadd takes every datepart.
        If Not String.Equals(CStr(args(0)), "hour", StringComparison.OrdinalIgnoreCase) Then Throw New SqlError("'" & CStr(args(0)) & "' is not a recognized dateadd option.")
        d = d.AddHours(Convert.ToDouble(args(1), CultureInfo.InvariantCulture))
        Return IsoDate(d)
    End Function
End Class

<SqliteFunction(Name:="t_left", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class LeftFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
        If args(0) Is DBNull.Value OrElse args(1) Is DBNull.Value Then Return DBNull.Value
        Dim s As String = Convert.ToString(args(0), CultureInfo.InvariantCulture)
        Dim n As Long = Convert.ToInt64(args(1))
        If n < 0 Then Throw New SqlError("Invalid length parameter passed to the LEFT or SUBSTRING function.")
        Return s.Substring(0, CInt(Math.Min(n, s.Length)))
    End Function
End Class

<SqliteFunction(Name:="charindex", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class CharIndexFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
        If args(0) Is DBNull.Value OrElse args(1) Is DBNull.Value Then Return DBNull.Value
        ' The search always ignores case and takes no start position, while SQL Server's charindex
        ' follows the collation and accepts an optional third argument.
        Return CLng(Convert.ToString(args(1), CultureInfo.InvariantCulture).IndexOf(Convert.ToString(args(0), CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase) + 1)
    End Function
End Class

Public Class Database
    Public ReadOnly Lock As New Object
    Private ReadOnly _cn As SqliteConnection
    Private ReadOnly _procedures As New Dictionary(Of String, Procedure)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _columnTypes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Shared Sub New()
        SqliteFunction.RegisterFunction(GetType(GetDateFunction))
        SqliteFunction.RegisterFunction(GetType(DateAddFunction))
        SqliteFunction.RegisterFunction(GetType(LeftFunction))
        SqliteFunction.RegisterFunction(GetType(CharIndexFunction))
    End Sub

    ''' <summary>A database that does not exist yet is made and the schema script run in it.</summary>
    Public Sub New(ByVal path As String, ByVal schemaFile As String)
        Dim fresh As Boolean = Not File.Exists(path)
        _cn = New SqliteConnection("Data Source=" & path)
        _cn.Open()
        Raw("pragma synchronous=off")
        If fresh Then
            Raw("create table __procedures (name varchar(128) primary key collate nocase, body text)")
            LoadColumnTypes()
            If schemaFile IsNot Nothing Then
                For Each batch As String In Regex.Split(File.ReadAllText(schemaFile), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    If batch.Trim() <> "" Then Execute(batch, New Context)
                Next
            End If
        Else
            Using cmd As New SqliteCommand("select body from __procedures", _cn), r As SqliteDataReader = cmd.ExecuteReader()
                While r.Read()
                    Dim p As Procedure = ParseProcedure(Tokenize(r.GetString(0)))
                    _procedures(p.Name) = p
                End While
            End Using
            LoadColumnTypes()
        End If
    End Sub

    Private Sub Raw(ByVal sql As String)
        Using cmd As New SqliteCommand(sql, _cn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub LoadColumnTypes()
        _columnTypes.Clear()
        Dim names As New List(Of String)
        Using cmd As New SqliteCommand("select name from sqlite_master where type in ('table','view') order by type", _cn), r As SqliteDataReader = cmd.ExecuteReader()
            While r.Read() : names.Add(r.GetString(0)) : End While
        End Using
        For Each name As String In names
            Using cmd As New SqliteCommand("pragma table_info([" & name & "])", _cn), r As SqliteDataReader = cmd.ExecuteReader()
                While r.Read()
                    Dim type As String = If(r.IsDBNull(2), "", r.GetString(2))
                    If type <> "" AndAlso Not _columnTypes.ContainsKey(r.GetString(1)) Then _columnTypes(r.GetString(1)) = type
                End While
            End Using
        Next
    End Sub

    Public Function Execute(ByVal sql As String, ByVal ctx As Context) As List(Of ResultSet)
        Dim t As List(Of Token) = Tokenize(sql)
        RunBlock(t, 0, t.Count, ctx)
        Return ctx.Results
    End Function

    ''' <summary>Runs a stored procedure with its arguments by position, then by name.</summary>
    Public Function CallProcedure(ByVal name As String, ByVal positional As List(Of Object), ByVal named As Dictionary(Of String, Object), ByVal results As List(Of ResultSet)) As Context
        Dim p As Procedure = Nothing
        If Not _procedures.TryGetValue(name, p) Then Throw New SqlError("Could not find stored procedure '" & name & "'.")
        If positional.Count > p.Params.Count Then Throw New SqlError("Procedure or function " & name & " has too many arguments specified.")
        Dim inner As New Context
        inner.Results = results
        For i As Integer = 0 To p.Params.Count - 1
            Dim value As Object
            If i < positional.Count Then
                value = positional(i)
            ElseIf named.ContainsKey(p.Params(i)) Then
                value = named(p.Params(i))
            Else
                ' Declared parameter defaults are never used, so an argument that is left out is
                ' an error even where SQL Server would use the default.
                Throw New SqlError("Procedure or function '" & name & "' expects parameter '" & p.Params(i) & "', which was not supplied.")
            End If
            inner.Vars(p.Params(i)) = Bindable(value)
        Next
        RunBlock(p.Body, 0, p.Body.Count, inner)
        Return inner
    End Function

    Private Sub RunBlock(ByVal t As List(Of Token), ByVal first As Integer, ByVal last As Integer, ByVal ctx As Context)
        Dim i As Integer = first
        While i < last AndAlso Not ctx.Returned
            If t(i).Text = ";" AndAlso t(i).Kind = "p"c Then i += 1 : Continue While
            Dim e As Integer = StatementEnd(t, i, last)
            RunStatement(t, i, e, ctx)
            i = e
        End While
    End Sub

    Private Shared Function MatchParen(ByVal t As List(Of Token), ByVal i As Integer, ByVal last As Integer) As Integer
        Dim depth As Integer = 0
        For j As Integer = i To last - 1
            If t(j).Kind = "p"c AndAlso t(j).Text = "(" Then depth += 1
            If t(j).Kind = "p"c AndAlso t(j).Text = ")" Then
                depth -= 1
                If depth = 0 Then Return j
            End If
        Next
        Throw New SqlError("Incorrect syntax: a parenthesis is not closed.")
    End Function

    Private Shared Function MatchEnd(ByVal t As List(Of Token), ByVal i As Integer, ByVal last As Integer) As Integer
        Dim depth As Integer = 0
        For j As Integer = i To last - 1
            If t(j).IsWord("BEGIN") OrElse t(j).IsWord("CASE") Then depth += 1
            If t(j).IsWord("END") Then
                depth -= 1
                If depth = 0 Then Return j
            End If
        Next
        Throw New SqlError("Incorrect syntax: BEGIN without END.")
    End Function

    ''' <summary>The end of the condition of an IF: [NOT] EXISTS (...) or (...).</summary>
    Private Shared Function ConditionEnd(ByVal t As List(Of Token), ByVal i As Integer, ByVal last As Integer) As Integer
        If t(i).IsWord("NOT") Then i += 1
        If t(i).IsWord("EXISTS") Then i += 1
        ' The condition must be EXISTS (...) or be wrapped in parentheses, while SQL Server also
        ' accepts a bare condition such as IF @x = 1.
        Return MatchParen(t, i, last) + 1
    End Function

    Private Shared Function StatementEnd(ByVal t As List(Of Token), ByVal i As Integer, ByVal last As Integer) As Integer
        ' BEGIN always opens a block that needs a matching END, so BEGIN TRAN is not a transaction
        ' as it is in SQL Server.
        If t(i).IsWord("BEGIN") Then Return MatchEnd(t, i, last) + 1
        If t(i).IsWord("IF") Then
            Dim j As Integer = StatementEnd(t, ConditionEnd(t, i + 1, last), last)
            Dim k As Integer = j
            While k < last AndAlso t(k).Text = ";" : k += 1 : End While
            If k < last AndAlso t(k).IsWord("ELSE") Then Return StatementEnd(t, k + 1, last)
            Return j
        End If
        If t(i).IsWord("CREATE") Then Return last
        Dim depth As Integer = 0, cases As Integer = 0
        For j As Integer = i To last - 1
            If t(j).Kind = "p"c AndAlso t(j).Text = "(" Then depth += 1
            If t(j).Kind = "p"c AndAlso t(j).Text = ")" Then depth -= 1
            If t(j).IsWord("CASE") Then cases += 1
            If depth = 0 Then
                If t(j).Kind = "p"c AndAlso t(j).Text = ";" Then Return j
                If t(j).IsWord("ELSE") AndAlso cases = 0 AndAlso j > i Then Return j
                If t(j).IsWord("END") Then
                    If cases = 0 Then Return j
                    cases -= 1
                End If
            End If
        Next
        Return last
    End Function

    Private Sub RunStatement(ByVal t As List(Of Token), ByVal s As Integer, ByVal e As Integer, ByVal ctx As Context)
        Dim word As String = t(s).Text.ToUpperInvariant()
        Select Case word
            Case "BEGIN"
                RunBlock(t, s + 1, MatchEnd(t, s, e), ctx)
            Case "IF"
                Dim c As Integer = ConditionEnd(t, s + 1, e)
                Dim value As Object
                If t(s + 1).IsWord("NOT") AndAlso t(s + 2).IsWord("EXISTS") Then
                    value = Scalar(t, s + 3, c, "select not exists ", ctx)
                ElseIf t(s + 1).IsWord("EXISTS") Then
                    value = Scalar(t, s + 2, c, "select exists ", ctx)
                Else
                    value = Scalar(t, s + 1, c, "select ", ctx)
                End If
                Dim bodyEnd As Integer = StatementEnd(t, c, e)
                Dim k As Integer = bodyEnd
                While k < e AndAlso t(k).Text = ";" : k += 1 : End While
                If value IsNot DBNull.Value AndAlso Convert.ToDouble(value) <> 0 Then
                    RunBlock(t, c, bodyEnd, ctx)
                ElseIf k < e AndAlso t(k).IsWord("ELSE") Then
                    RunBlock(t, k + 1, e, ctx)
                End If
            Case "SET"
                If t(s + 1).Kind = "v"c Then
                    ctx.Vars(t(s + 1).Text) = Scalar(t, s + 3, e, "select ", ctx)
                End If
            Case "RETURN"
                ctx.Returned = True
            Case "EXEC", "EXECUTE"
                CallFromTokens(t, s + 1, e, ctx)
            Case "CREATE"
                Create(t, s, e, ctx)
            Case "ALTER"
                Dim sql As String = Translate(t, s, e, Nothing)
                If t.GetRange(s, e - s).Exists(Function(x) x.Kind = "w"c AndAlso (x.Text.ToLowerInvariant().Contains("char") OrElse x.Text.ToLowerInvariant().Contains("text"))) Then sql &= " collate nocase"
                Raw(sql)
                LoadColumnTypes()
                ctx.Results.Add(New ResultSet)
            Case "SP_COLUMNS"
                Dim rs As New ResultSet With {.IsQuery = True}
                rs.Names.Add("COLUMN_NAME") : rs.Types.Add("varchar")
                Using cmd As New SqliteCommand("pragma table_info(" & t(s + 1).Text & ")", _cn), r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read()
                        rs.Rows.Add(New Object() {r.GetString(1)})
                    End While
                End Using
                ctx.Results.Add(rs)
            Case Else
                If _procedures.ContainsKey(t(s).Text) Then
                    CallFromTokens(t, s, e, ctx)
                Else
                    RunSql(t, s, e, ctx)
                End If
        End Select
    End Sub

    ''' <summary>Ranges between the commas of a list, outside parentheses.</summary>
    Private Shared Function Split(ByVal t As List(Of Token), ByVal s As Integer, ByVal e As Integer) As List(Of KeyValuePair(Of Integer, Integer))
        Dim parts As New List(Of KeyValuePair(Of Integer, Integer))
        Dim depth As Integer = 0, start As Integer = s
        For j As Integer = s To e - 1
            If t(j).Kind = "p"c Then
                If t(j).Text = "(" Then depth += 1
                If t(j).Text = ")" Then depth -= 1
                If t(j).Text = "," AndAlso depth = 0 Then
                    parts.Add(New KeyValuePair(Of Integer, Integer)(start, j))
                    start = j + 1
                End If
            End If
        Next
        If e > start OrElse parts.Count > 0 Then parts.Add(New KeyValuePair(Of Integer, Integer)(start, e))
        Return parts
    End Function

    ''' <summary>EXEC name with its arguments by position.</summary>
    Private Sub CallFromTokens(ByVal t As List(Of Token), ByVal s As Integer, ByVal e As Integer, ByVal ctx As Context)
        Dim positional As New List(Of Object)
        For Each part As KeyValuePair(Of Integer, Integer) In Split(t, s + 1, e)
            If part.Value <= part.Key Then Throw New SqlError("Incorrect syntax near ','.")
            positional.Add(Evaluate(t, part.Key, part.Value, ctx))
        Next
        ' Arguments in EXEC text are taken only by position; the @name = value form that SQL
        ' Server accepts is not supported.
        CallProcedure(t(s).Text, positional, New Dictionary(Of String, Object), ctx.Results)
    End Sub

    Private Function Evaluate(ByVal t As List(Of Token), ByVal a As Integer, ByVal b As Integer, ByVal ctx As Context) As Object
        If b - a = 1 Then
            Select Case t(a).Kind
                Case "s"c : Return DateText(t(a).Text)
                Case "v"c : Return If(ctx.Vars.ContainsKey(t(a).Text), ctx.Vars(t(a).Text), DBNull.Value)
                Case "n"c
                    If t(a).Text.Contains(".") OrElse t(a).Text.ToLowerInvariant().Contains("e") Then Return Double.Parse(t(a).Text, CultureInfo.InvariantCulture)
                    Return Long.Parse(t(a).Text, CultureInfo.InvariantCulture)
                Case Else
                    If t(a).IsWord("NULL") Then Return DBNull.Value
            End Select
        End If
        Return Scalar(t, a, b, "select ", ctx)
    End Function

    ''' <summary>The value of an expression, with the variables it names bound.</summary>
    Private Function Scalar(ByVal t As List(Of Token), ByVal s As Integer, ByVal e As Integer, ByVal prefix As String, ByVal ctx As Context) As Object
        Dim used As New List(Of String)
        Dim sql As String = prefix & Translate(t, s, e, used)
        Using cmd As SqliteCommand = Command(sql, used, ctx)
            Dim value As Object = cmd.ExecuteScalar()
            Return If(value, DBNull.Value)
        End Using
    End Function

    Private Function Command(ByVal sql As String, ByVal used As List(Of String), ByVal ctx As Context) As SqliteCommand
        Dim cmd As New SqliteCommand(sql, _cn)
        For Each name As String In used
            If Not cmd.Parameters.Contains(name.ToLowerInvariant()) Then
                If Not ctx.Vars.ContainsKey(name) Then Throw New SqlError("Must declare the scalar variable """ & name & """.")
                cmd.Parameters.Add(New SqliteParameter(name.ToLowerInvariant(), ctx.Vars(name)))
            End If
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' T-SQL to SQLite: isNull, LEFT and dateadd's unit become SQLite forms, TOP n becomes LIMIT n
    ''' at the end of its own SELECT, dates in text become the stored form, variables lower case.
    ''' </summary>
    Private Function Translate(ByVal t As List(Of Token), ByVal s As Integer, ByVal e As Integer, ByVal used As List(Of String)) As String
        Dim sb As New StringBuilder
        Dim depth As Integer = 0
        Dim limits As New List(Of KeyValuePair(Of Integer, String))
        Dim i As Integer = s
        While i < e
            Dim tok As Token = t(i)
            Dim nextIsParen As Boolean = i + 1 < e AndAlso t(i + 1).Text = "(" AndAlso t(i + 1).Kind = "p"c
            If tok.IsWord("TOP") AndAlso i > s AndAlso (t(i - 1).IsWord("SELECT") OrElse t(i - 1).IsWord("DISTINCT") OrElse t(i - 1).IsWord("ALL")) Then
                limits.Add(New KeyValuePair(Of Integer, String)(depth, t(i + 1).Text)) : i += 2
                Continue While
            End If
            If tok.Kind = "p"c AndAlso tok.Text = "(" Then depth += 1
            If tok.Kind = "p"c AndAlso tok.Text = ")" Then
                Dim k As Integer = limits.FindLastIndex(Function(x) x.Key = depth)
                If k >= 0 Then sb.Append(" limit " & limits(k).Value) : limits.RemoveAt(k)
                depth -= 1
            End If
            Select Case tok.Kind
                Case "w"c
                    If tok.IsWord("ISNULL") AndAlso nextIsParen Then
                        sb.Append("ifnull")
                    ElseIf tok.IsWord("LEFT") AndAlso nextIsParen Then
                        sb.Append("t_left")
                    ElseIf tok.IsWord("DATEADD") AndAlso nextIsParen AndAlso i + 2 < e Then
                        sb.Append("dateadd ( " & Quote(t(i + 2).Text))
                        depth += 1
                        i += 3
                        Continue While
                    Else
                        sb.Append(tok.Text)
                    End If
                Case "v"c
                    sb.Append(tok.Text.ToLowerInvariant())
                    If used IsNot Nothing Then used.Add(tok.Text)
                Case "s"c
                    sb.Append(Quote(DateText(tok.Text)))
                Case Else
                    sb.Append(tok.Text)
            End Select
            sb.Append(" "c)
            i += 1
        End While
        For Each l As KeyValuePair(Of Integer, String) In limits
            sb.Append(" limit " & l.Value)
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' For each item of the outer select list, the declared type of the first column it names,
    ''' as SQL Server gives isNull(x, ..) and max(x) the type of x. Nothing when the list has *.
    ''' </summary>
    Private Function SelectHints(ByVal t As List(Of Token), ByVal s As Integer, ByVal e As Integer) As List(Of String)
        Dim i As Integer = s + 1
        If i < e AndAlso (t(i).IsWord("DISTINCT") OrElse t(i).IsWord("ALL")) Then i += 1
        If i < e AndAlso t(i).IsWord("TOP") Then i += 2
        Dim depth As Integer = 0, stop_ As Integer = e
        For j As Integer = i To e - 1
            If t(j).Text = "(" Then depth += 1
            If t(j).Text = ")" Then depth -= 1
            If depth = 0 AndAlso t(j).IsWord("FROM") Then stop_ = j : Exit For
        Next
        Dim hints As New List(Of String)
        For Each part As KeyValuePair(Of Integer, Integer) In Split(t, i, stop_)
            Dim hint As String = ""
            For j As Integer = part.Key To part.Value - 1
                If t(j).Text = "*" AndAlso part.Value - part.Key <= 3 Then Return Nothing
                If t(j).IsWord("AS") OrElse t(j).IsWord("SELECT") OrElse t(j).IsWord("COUNT") Then Exit For
                If t(j).Kind = "w"c AndAlso Not (j + 1 < part.Value AndAlso t(j + 1).Text = "(") AndAlso _columnTypes.ContainsKey(t(j).Text.Trim("["c, "]"c)) Then
                    hint = _columnTypes(t(j).Text.Trim("["c, "]"c)) : Exit For
                End If
            Next
            hints.Add(hint)
        Next
        Return hints
    End Function

    Private Sub RunSql(ByVal t As List(Of Token), ByVal s As Integer, ByVal e As Integer, ByVal ctx As Context)
        Dim used As New List(Of String)
        Dim sql As String = Translate(t, s, e, used)
        Dim rs As New ResultSet
        Using cmd As SqliteCommand = Command(sql, used, ctx)
            If t(s).IsWord("SELECT") Then
                rs.IsQuery = True
                Dim hints As List(Of String) = SelectHints(t, s, e)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    For i As Integer = 0 To r.FieldCount - 1
                        rs.Names.Add(r.GetName(i))
                        Dim type As String = r.GetDataTypeName(i)
                        If String.IsNullOrEmpty(type) AndAlso hints IsNot Nothing AndAlso i < hints.Count Then type = hints(i)
                        rs.Types.Add(If(type, "").ToLowerInvariant())
                    Next
                    While r.Read()
                        Dim values(r.FieldCount - 1) As Object
                        For i As Integer = 0 To r.FieldCount - 1
                            Try
                                values(i) = r.GetValue(i)
                            Catch
                                values(i) = r.GetString(i)
                            End Try
                        Next
                        rs.Rows.Add(values)
                    End While
                End Using
            Else
                rs.Affected = cmd.ExecuteNonQuery()
            End If
        End Using
        ctx.Results.Add(rs)
    End Sub

    Private Sub Create(ByVal t As List(Of Token), ByVal s As Integer, ByVal e As Integer, ByVal ctx As Context)
        If t(s + 1).IsWord("PROC") OrElse t(s + 1).IsWord("PROCEDURE") Then
            Dim body As List(Of Token) = t.GetRange(s, e - s)
            Dim p As Procedure = ParseProcedure(body)
            Dim text As New StringBuilder
            For Each x As Token In body
                text.Append(If(x.Kind = "s"c, Quote(x.Text), x.Text)).Append(" "c)
            Next
            Using cmd As New SqliteCommand("insert or replace into __procedures (name, body) values (@n, @b)", _cn)
                cmd.Parameters.Add(New SqliteParameter("@n", p.Name))
                cmd.Parameters.Add(New SqliteParameter("@b", text.ToString()))
                cmd.ExecuteNonQuery()
            End Using
            _procedures(p.Name) = p
        ElseIf t(s + 1).IsWord("TABLE") Then
            Dim open As Integer = t.FindIndex(s, Function(x) x.Text = "(")
            Dim close As Integer = MatchParen(t, open, e)
            Dim columns As New List(Of String)
            For Each part As KeyValuePair(Of Integer, Integer) In Split(t, open + 1, close)
                Dim words As New List(Of String)
                Dim identity As Boolean = False
                For j As Integer = part.Key To part.Value - 1
                    If t(j).IsWord("IDENTITY") Then identity = True
                    words.Add(If(t(j).Kind = "s"c, Quote(t(j).Text), t(j).Text))
                Next
                Dim def As String = String.Join(" ", words)
                Dim type As String = If(part.Value - part.Key > 1, t(part.Key + 1).Text.ToLowerInvariant(), "")
                If identity Then
                    def = t(part.Key).Text & " integer primary key autoincrement"
                ElseIf type.Contains("char") OrElse type.Contains("text") Then
                    def &= " collate nocase"
                End If
                columns.Add(def)
            Next
            Raw("create table " & t(s + 2).Text & " (" & String.Join(", ", columns) & ")")
            LoadColumnTypes()
        Else
            Raw(Translate(t, s, e, Nothing))
            LoadColumnTypes()
        End If
        ctx.Results.Add(New ResultSet)
    End Sub

    Private Shared Function ParseProcedure(ByVal t As List(Of Token)) As Procedure
        Dim p As New Procedure
        Dim i As Integer = 2
        p.Name = t(i).Text
        i += 1
        Dim asAt As Integer = i, depth As Integer = 0
        While Not (depth = 0 AndAlso t(asAt).IsWord("AS"))
            If t(asAt).Text = "(" Then depth += 1
            If t(asAt).Text = ")" Then depth -= 1
            asAt += 1
        End While
        Dim s As Integer = i, e As Integer = asAt
        If s < e AndAlso t(s).Text = "(" AndAlso MatchParen(t, s, e) = e - 1 Then s += 1 : e -= 1
        For Each part As KeyValuePair(Of Integer, Integer) In Split(t, s, e)
            p.Params.Add(t(part.Key).Text)
        Next
        p.Body = t.GetRange(asAt + 1, t.Count - asAt - 1)
        Return p
    End Function
End Class

' Stand-in for SQL Server (stubs/SqlServer): the T-SQL engine. One EngineSession per client
' connection; it parses T-SQL with ScriptDom, runs control flow (DECLARE/SET/IF/WHILE/EXEC ...)
' itself, and hands each query to SQLite in the translation of EngineTranslate.vb. Procedures and
' functions are kept as text in the table __modules of the SQLite file. Sessions on the same file
' take turns: one request at a time.
Imports System.Threading
Imports Microsoft.Data.Sqlite
Imports Microsoft.SqlServer.TransactSql.ScriptDom

Partial Public Class EngineSession
    Class Var
        Public Type As String
        Public Value As Object
    End Class

    ''' <summary>Variables and table variables of a batch, procedure or function call.</summary>
    Class Frame
        Public Vars As New Dictionary(Of String, Var)(StringComparer.OrdinalIgnoreCase)
        Public Tables As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public Returned As Boolean, Breaking As Boolean, Continuing As Boolean
        Public ReturnValue As Object = DBNull.Value
    End Class

    Shared ReadOnly Gates As New Dictionary(Of String, SemaphoreSlim)
    Shared ReadOnly Parsed As New Dictionary(Of String, TSqlStatement)
    ReadOnly gate As SemaphoreSlim
    ReadOnly conn As SqliteConnection
    Dim lastIdentity As Object = DBNull.Value
    Dim rowCount As Long
    Dim noCount As Boolean
    Dim cur As New Frame
    Dim results As New List(Of ResultItem)
    Dim tempCount As Integer
    ReadOnly requestTemps As New List(Of String)

    Public Sub New(dbPath As String)
        Dim full = Path.GetFullPath(dbPath)
        SyncLock Gates
            If Not Gates.TryGetValue(full, gate) Then
                gate = New SemaphoreSlim(1, 1)
                Gates(full) = gate
            End If
        End SyncLock
        conn = New SqliteConnection("Data Source=" & full & ";Pooling=False")
        conn.Open()
        Register(conn, AddressOf CallScalarFunction)
        conn.CreateFunction(Of Object, Object)("object_id", Function(n) ObjectId(n), False)
        ' SQLite lists TEMP tables in sqlite_temp_master, so temp tables never show in this
        ' sysobjects view or to object_id. In SQL Server, OBJECT_ID('tempdb..#t') finds them.
        ' Every id here is 0.
        Run(Sub() Exec0("PRAGMA journal_mode=WAL; PRAGMA synchronous=NORMAL; PRAGMA busy_timeout=10000;" &
                        "CREATE TABLE IF NOT EXISTS __modules (name TEXT PRIMARY KEY COLLATE NOCASE, type TEXT, definition TEXT);" &
                        "CREATE VIEW IF NOT EXISTS sysobjects AS SELECT name, type, 0 AS id FROM __modules UNION ALL " &
                        "SELECT name COLLATE NOCASE, 'U', 0 FROM sqlite_master WHERE type = 'table'"))
    End Sub

    Sub Exec0(sql As String)
        Using cmd = conn.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Function ObjectId(n As Object) As Object
        If IsNull(n) Then Return DBNull.Value
        Dim name = BareName(CStr(n))
        Using cmd = conn.CreateCommand()
            cmd.CommandText = "SELECT 1 FROM sysobjects WHERE name = @n COLLATE NOCASE"
            cmd.Parameters.AddWithValue("@n", name)
            ' The id is a hash of the lower-cased name, and .NET randomizes string hashes per
            ' process, so it can differ between runs. SQL Server returns the object's stored
            ' catalog id.
            Return If(cmd.ExecuteScalar() Is Nothing, DBNull.Value, CObj(CLng(Math.Abs(name.ToLowerInvariant().GetHashCode()) Mod 1000000000)))
        End Using
    End Function

    ''' <summary>Last part of a possibly qualified, bracketed name: "dbo.x", "[x]", "x".</summary>
    Shared Function BareName(n As String) As String
        ' Schema and database qualifiers are dropped, so dbo.x and another schema's x are the same
        ' object here, while SQL Server keeps them apart.
        Dim s = n.Trim()
        If s.EndsWith("]") Then
            s = s.Substring(s.LastIndexOf("["c) + 1).TrimEnd("]"c)
        ElseIf s.Contains(".") Then
            s = s.Substring(s.LastIndexOf("."c) + 1)
        End If
        Return s.Trim(""""c)
    End Function

    ' ---- public surface ----

    Public Function ExecuteBatch(sql As String, params As IList(Of SqlParam)) As List(Of ResultItem)
        Return Run(Sub()
                       Dim f As New Frame
                       If params IsNot Nothing Then
                           For Each p In params
                               f.Vars(If(p.Name.StartsWith("@"), p.Name, "@" & p.Name)) = New Var With {.Type = If(p.TypeName, ""), .Value = ToDb(p.Value)}
                           Next
                       End If
                       CallFrame(f, Parse(sql))
                   End Sub)
    End Function

    Public Function ExecuteProcedure(name As String, params As IList(Of SqlParam)) As List(Of ResultItem)
        Return Run(Sub()
                       Dim p = TryCast(ModuleDef(BareName(name), "P"), ProcedureStatementBody)
                       If p Is Nothing Then Throw New SqlError("Could not find stored procedure '" & BareName(name) & "'.")
                       CallProc(p, If(params, New List(Of SqlParam)).Select(Function(x) New KeyValuePair(Of String, Object)(x.Name, ToDb(x.Value))).ToList())
                   End Sub)
    End Function

    Public Sub Reset()
        Run(Sub()
                noCount = False
                lastIdentity = DBNull.Value
            End Sub)
    End Sub

    Public Sub Close()
        Try
            Reset()
        Finally
            conn.Close()
        End Try
    End Sub

    ''' <summary>Runs one request under the shared lock.</summary>
    Function Run(body As Action) As List(Of ResultItem)
        ' Requests on one database file run strictly one at a time, and a wait over 30 seconds
        ' fails with 1222. SQL Server runs sessions concurrently and by default waits for locks
        ' without limit.
        If Not gate.Wait(TimeSpan.FromSeconds(30)) Then
            Return New List(Of ResultItem) From {New ResultItem With {.ErrorMessage = "Lock request time out period exceeded.", .ErrorNumber = 1222}}
        End If
        results = New List(Of ResultItem)
        catalog.Clear()
        cur = New Frame
        Try
            body()
        Catch ex As Exception When TypeOf ex Is SqlError OrElse TypeOf ex Is SqliteException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
            Dim msg = ex.Message
            If TypeOf ex Is SqliteException Then msg = Text.RegularExpressions.Regex.Replace(msg, "^SQLite Error \d+: '(.*)'\.?$", "$1", Text.RegularExpressions.RegexOptions.Singleline)
            msg = Text.RegularExpressions.Regex.Replace(msg, "^no such column: ""?([^""]*)""?.*$", "Invalid column name '$1'.")
            msg = Text.RegularExpressions.Regex.Replace(msg, "^no such table: (.*)$", "Invalid object name '$1'.")
            ' Any caught error ends the whole request with the default number 50000, even when its
            ' text is reworded. SQL Server reports 207 or 208 for these and lets a batch continue
            ' after many runtime errors, such as constraint violations.
            results.Add(New ResultItem With {.ErrorMessage = msg})
        Finally
            For Each t In requestTemps
                Try
                    Exec0("DROP TABLE IF EXISTS temp." & Q(t))
                Catch ex As SqliteException
                End Try
            Next
            requestTemps.Clear()
            gate.Release()
        End Try
        Return results
    End Function

    Function Parse(sql As String) As IList(Of TSqlStatement)
        Dim errs As IList(Of ParseError) = Nothing
        Dim script = DirectCast(New TSql160Parser(True).Parse(New StringReader(sql), errs), TSqlScript)
        If errs.Count > 0 Then Throw New SqlError(errs(0).Message & " (line " & errs(0).Line & ")")
        ' GO-separated batches are flattened into one statement list sharing one variable frame.
        ' SQL Server itself rejects GO, which client tools use to send batches separately.
        Return script.Batches.SelectMany(Function(b) b.Statements).ToList()
    End Function

    ' ---- variables ----

    Function FindVar(name As String) As Var
        Dim v As Var = Nothing
        cur.Vars.TryGetValue(name, v)
        Return v
    End Function

    Function GetVar(name As String) As Var
        Dim v = FindVar(name)
        If v Is Nothing Then Throw New SqlError("Must declare the scalar variable """ & name & """.")
        Return v
    End Function

    ''' <summary>A value converted to a declared type, as SQL Server assigns it.</summary>
    Shared Function ConvertTo(v As Object, type As String) As Object
        If IsNull(v) Then Return DBNull.Value
        Select Case KindOf(type)
            Case "" : Return v
            Case "text"
                Dim s = ToText(v)
                ' A length is applied only when written in parentheses, so nvarchar without one
                ' keeps the whole string. SQL Server gives such a DECLARE a length of 1.
                Dim m = Text.RegularExpressions.Regex.Match(type, "\((\d+)\)")
                Return If(m.Success AndAlso s.Length > CInt(m.Groups(1).Value), s.Substring(0, CInt(m.Groups(1).Value)), s)
            Case "int", "bigint"
                If TypeOf v Is Double Then Return CLng(Math.Truncate(CDbl(v)))
                Return TConvert(type, v, 0, "")
            Case Else : Return TConvert(type, v, 0, "")
        End Select
    End Function

    Sub SetVar(name As String, v As Object)
        Dim x = GetVar(name)
        x.Value = ConvertTo(v, x.Type)
    End Sub

    Function EvalScalar(e As ScalarExpression) As Object
        Using cmd = Prepare(Function() "SELECT " & Expr(e))
            Dim r = cmd.ExecuteScalar()
            Return If(r Is Nothing, DBNull.Value, r)
        End Using
    End Function

    Function EvalBool(b As BooleanExpression) As Boolean
        Using cmd = Prepare(Function() "SELECT CASE WHEN " & Bool(b) & " THEN 1 ELSE 0 END")
            Return CLng(cmd.ExecuteScalar()) = 1
        End Using
    End Function

    ' ---- procedures and functions ----

    ''' <summary>The parsed definition of a stored procedure ("P") or function ("F"), or Nothing.</summary>
    Function ModuleDef(name As String, kind As String) As TSqlStatement
        Dim def As String
        Using cmd = conn.CreateCommand()
            cmd.CommandText = "SELECT definition FROM __modules WHERE name = @n AND (type = 'P') = (@k = 'P')"
            cmd.Parameters.AddWithValue("@n", BareName(name))
            cmd.Parameters.AddWithValue("@k", kind)
            def = TryCast(cmd.ExecuteScalar(), String)
        End Using
        If def Is Nothing Then Return Nothing
        SyncLock Parsed
            Dim s As TSqlStatement = Nothing
            If Parsed.TryGetValue(def, s) Then Return s
            s = Parse(def)(0)
            Parsed(def) = s
            Return s
        End SyncLock
    End Function

    Sub StoreModule(name As String, type As String, frag As TSqlFragment, create As Boolean, alter As Boolean)
        name = BareName(name)
        Dim exists = ObjectId(name) IsNot DBNull.Value
        If create AndAlso Not alter AndAlso exists Then Throw New SqlError("There is already an object named '" & name & "' in the database.")
        If alter AndAlso Not create AndAlso Not exists Then Throw New SqlError("Cannot find the object '" & name & "'.")
        Dim text = String.Concat(Enumerable.Range(frag.FirstTokenIndex, frag.LastTokenIndex - frag.FirstTokenIndex + 1).Select(Function(i) frag.ScriptTokenStream(i).Text))
        Using cmd = conn.CreateCommand()
            cmd.CommandText = "INSERT OR REPLACE INTO __modules (name, type, definition) VALUES (@n, @t, @d)"
            cmd.Parameters.AddWithValue("@n", name)
            cmd.Parameters.AddWithValue("@t", type)
            cmd.Parameters.AddWithValue("@d", text)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Runs statements in a new cur; table variables made there are dropped after.</summary>
    Function CallFrame(f As Frame, stmts As IList(Of TSqlStatement), Optional keep As String = Nothing, Optional isFunc As Boolean = False) As Object
        Dim saved = cur, nc = noCount
        cur = f
        If keep IsNot Nothing OrElse isFunc Then noCount = True
        Try
            ExecList(stmts)
            Return f.ReturnValue
        Finally
            cur = saved
            noCount = nc
            For Each t In f.Tables.Values
                If t <> keep Then Exec0("DROP TABLE IF EXISTS temp." & Q(t))
            Next
        End Try
    End Function

    Function BindParams(name As String, ps As IList(Of ProcedureParameter), args As List(Of KeyValuePair(Of String, Object))) As Frame
        Dim f As New Frame
        For i = 0 To ps.Count - 1
            Dim p = ps(i), pn = p.VariableName.Value
            Dim type = TypeText(p.DataType)
            Dim v As Object = Nothing, found = False
            For Each a In args
                ' Named arguments matching no parameter, and extra positional ones, are ignored
                ' here. SQL Server rejects both with an error.
                If String.Equals(If(a.Key.StartsWith("@"), a.Key, "@" & a.Key), pn, StringComparison.OrdinalIgnoreCase) Then v = a.Value : found = True
            Next
            If Not found AndAlso i < args.Count AndAlso String.IsNullOrEmpty(args(i).Key) Then v = args(i).Value : found = True
            ' An omitted argument falls back to its default for functions too. SQL Server requires
            ' the DEFAULT keyword when calling a function.
            If Not found OrElse TypeOf v Is DefaultLiteral Then
                If p.Value Is Nothing Then Throw New SqlError("Procedure or function '" & name & "' expects parameter '" & pn & "', which was not supplied.")
                v = EvalScalar(p.Value)
            End If
            f.Vars(pn) = New Var With {.Type = type, .Value = ConvertTo(v, type)}
        Next
        Return f
    End Function

    Function CallProc(p As ProcedureStatementBody, args As List(Of KeyValuePair(Of String, Object))) As Object
        Dim name = p.ProcedureReference.Name.BaseIdentifier.Value
        Return CallFrame(BindParams(name, p.Parameters, args), p.StatementList.Statements)
    End Function

    Function FuncArgs(vals As IEnumerable(Of Object)) As List(Of KeyValuePair(Of String, Object))
        Return vals.Select(Function(v) New KeyValuePair(Of String, Object)("", v)).ToList()
    End Function

    ''' <summary>dbo.f(...) inside a query: args(0) is the name.</summary>
    Function CallScalarFunction(args As Object()) As Object
        Dim f = TryCast(ModuleDef(CStr(args(0)), "F"), FunctionStatementBody)
        Dim rt = TryCast(f?.ReturnType, ScalarFunctionReturnType)
        If rt Is Nothing Then Throw New SqlError("Cannot find scalar function '" & CStr(args(0)) & "'.")
        Dim sp = tParams, ss = tScope, sl = lastCols, rc = rowCount
        Try
            Dim r = CallFrame(BindParams(f.Name.BaseIdentifier.Value, f.Parameters, FuncArgs(args.Skip(1))), f.StatementList.Statements, Nothing, True)
            Return ConvertTo(r, TypeText(rt.DataType))
        Finally
            tParams = sp : tScope = ss : lastCols = sl : rowCount = rc
        End Try
    End Function

    ''' <summary>Runs a table-valued function into a temp table (dropped at the end of the request).</summary>
    Function CallTableFunction(name As String, args As List(Of Object)) As String
        Dim f = TryCast(ModuleDef(name, "F"), FunctionStatementBody)
        If f Is Nothing OrElse TypeOf f.ReturnType Is ScalarFunctionReturnType Then Throw New SqlError("Invalid object name '" & name & "'.")
        Dim fr = BindParams(name, f.Parameters, FuncArgs(args))
        Dim tmp As String
        Dim tv = TryCast(f.ReturnType, TableValuedFunctionReturnType)
        Dim saved = cur
        If tv IsNot Nothing Then
            cur = fr
            Try
                tmp = MakeTableVar(tv.DeclareTableVariableBody.VariableName.Value, tv.DeclareTableVariableBody.Definition)
            Finally
                cur = saved
            End Try
            CallFrame(fr, f.StatementList.Statements, tmp)
        Else
            tmp = "__t" & Interlocked.Increment(tempCount)
            cur = fr
            Try
                Using cmd = Prepare(Function() "CREATE TEMP TABLE " & Q(tmp) & " AS " & Query(DirectCast(f.ReturnType, SelectFunctionReturnType).SelectStatement.QueryExpression))
                    cmd.ExecuteNonQuery()
                End Using
            Finally
                cur = saved
            End Try
        End If
        requestTemps.Add(tmp)
        Return tmp
    End Function

    Function MakeTableVar(name As String, def As TableDefinition) As String
        Dim tmp = "__t" & Interlocked.Increment(tempCount)
        CreateTable(tmp, def, True)
        cur.Tables(name) = tmp
        Return tmp
    End Function

    Sub CreateTable(name As String, def As TableDefinition, temp As Boolean)
        Using cmd = Prepare(Function() "CREATE " & If(temp, "TEMP ", "") & "TABLE " & Q(name) & " (" & String.Join(", ", def.ColumnDefinitions.Select(Function(c) ColumnSql(c))) & ")")
            cmd.ExecuteNonQuery()
        End Using
        catalog.Clear()
        For Each c In def.ColumnDefinitions
            DateTrigger(name, c, temp)
        Next
    End Sub

    ''' <summary>Values written to date columns are stored as 'yyyy-MM-dd HH:mm:ss.fff'.</summary>
    Sub DateTrigger(table As String, c As ColumnDefinition, temp As Boolean)
        If c.DataType Is Nothing OrElse KindOf(TypeText(c.DataType)) <> "datetime" Then Return
        Dim col = Q(c.ColumnIdentifier.Value)
        For Each ev In {"INSERT", "UPDATE OF " & col}
            Exec0("CREATE " & If(temp, "TEMP ", "") & "TRIGGER " & Q("__dt_" & table & "_" & c.ColumnIdentifier.Value & "_" & ev.Substring(0, 1)) &
                  " AFTER " & ev & " ON " & Q(table) & " FOR EACH ROW WHEN NEW." & col & " IS NOT todt(NEW." & col & ") BEGIN UPDATE " & Q(table) &
                  " SET " & col & " = todt(NEW." & col & ") WHERE rowid = NEW.rowid; END")
        Next
    End Sub

    ' ---- statements ----

    Sub ExecList(stmts As IList(Of TSqlStatement))
        For Each s In stmts
            If cur.Returned OrElse cur.Breaking OrElse cur.Continuing Then Return
            Exec(s)
        Next
    End Sub

    Sub Exec(s As TSqlStatement)
        Select Case True
            Case TypeOf s Is BeginEndBlockStatement
                ExecList(DirectCast(s, BeginEndBlockStatement).StatementList.Statements)
            Case TypeOf s Is IfStatement
                Dim i = DirectCast(s, IfStatement)
                If EvalBool(i.Predicate) Then
                    Exec(i.ThenStatement)
                ElseIf i.ElseStatement IsNot Nothing Then
                    Exec(i.ElseStatement)
                End If
            Case TypeOf s Is WhileStatement
                Dim w = DirectCast(s, WhileStatement)
                While EvalBool(w.Predicate)
                    Exec(w.Statement)
                    cur.Continuing = False
                    If cur.Breaking Then cur.Breaking = False : Exit While
                    If cur.Returned Then Exit While
                End While
            Case TypeOf s Is BreakStatement : cur.Breaking = True
            Case TypeOf s Is ContinueStatement : cur.Continuing = True
            Case TypeOf s Is ReturnStatement
                Dim r = DirectCast(s, ReturnStatement)
                If r.Expression IsNot Nothing Then cur.ReturnValue = EvalScalar(r.Expression)
                cur.Returned = True
            Case TypeOf s Is DeclareVariableStatement
                For Each d In DirectCast(s, DeclareVariableStatement).Declarations
                    Dim t = TypeText(d.DataType)
                    cur.Vars(d.VariableName.Value) = New Var With {.Type = t, .Value = If(d.Value Is Nothing, DBNull.Value, ConvertTo(EvalScalar(d.Value), t))}
                Next
            Case TypeOf s Is DeclareTableVariableStatement
                Dim d = DirectCast(s, DeclareTableVariableStatement).Body
                MakeTableVar(d.VariableName.Value, d.Definition)
            Case TypeOf s Is SetVariableStatement
                Dim sv = DirectCast(s, SetVariableStatement)
                Dim v = EvalScalar(sv.Expression)
                ' Only += and -= use the old value, and -= subtracts in Double. Any other compound
                ' assignment, such as *=, just stores the right-hand value, unlike SQL Server.
                If sv.AssignmentKind = AssignmentKind.AddEquals Then v = TPlus(GetVar(sv.Variable.Name).Value, v)
                If sv.AssignmentKind = AssignmentKind.SubtractEquals Then v = CDbl(ToNum(GetVar(sv.Variable.Name).Value)) - CDbl(ToNum(v))
                SetVar(sv.Variable.Name, v)
            Case TypeOf s Is PredicateSetStatement
                Dim p = DirectCast(s, PredicateSetStatement)
                If p.Options.HasFlag(SetOptions.NoCount) Then noCount = p.IsOn
            ' These are accepted and do nothing: PRINT sends no message, SET ROWCOUNT limits no
            ' rows, CREATE INDEX builds no index and USE switches no database, unlike SQL Server.
            Case TypeOf s Is SetCommandStatement, TypeOf s Is SetTransactionIsolationLevelStatement, TypeOf s Is SetIdentityInsertStatement,
                 TypeOf s Is SetRowCountStatement, TypeOf s Is PrintStatement, TypeOf s Is CreateIndexStatement, TypeOf s Is UseStatement
            Case TypeOf s Is SelectStatement : SelectStmt(DirectCast(s, SelectStatement))
            Case TypeOf s Is InsertStatement
                Dim table As String = Nothing
                Dim sql = ""
                Using cmd = Prepare(Function()
                                        sql = InsertSql(DirectCast(s, InsertStatement).InsertSpecification, table)
                                        Return sql
                                    End Function)
                    Changed(cmd.ExecuteNonQuery())
                End Using
                If rowCount > 0 AndAlso table IsNot Nothing AndAlso HasIdentity(table) IsNot Nothing Then
                    Using cmd = conn.CreateCommand()
                        cmd.CommandText = "SELECT last_insert_rowid()"
                        lastIdentity = CDec(CLng(cmd.ExecuteScalar()))
                    End Using
                End If
            Case TypeOf s Is UpdateStatement
                Dim table As String = Nothing
                Using cmd = Prepare(Function() UpdateSql(DirectCast(s, UpdateStatement).UpdateSpecification, table))
                    Changed(cmd.ExecuteNonQuery())
                End Using
            Case TypeOf s Is DeleteStatement
                Using cmd = Prepare(Function() DeleteSql(DirectCast(s, DeleteStatement).DeleteSpecification))
                    Changed(cmd.ExecuteNonQuery())
                End Using
            Case TypeOf s Is CreateTableStatement
                Dim c = DirectCast(s, CreateTableStatement)
                Dim name = TableName(c.SchemaObjectName)
                If TableInfo(name).Count > 0 Then Throw New SqlError("There is already an object named '" & name & "' in the database.")
                ' A # name becomes a SQLite temp table of this connection only, so a ## table is
                ' not shared across sessions as in SQL Server.
                CreateTable(name, c.Definition, name.StartsWith("#"))
            Case TypeOf s Is ProcedureStatementBody
                Dim p = DirectCast(s, ProcedureStatementBody)
                StoreModule(p.ProcedureReference.Name.BaseIdentifier.Value, "P", s, Not TypeOf s Is AlterProcedureStatement, Not TypeOf s Is CreateProcedureStatement)
            Case TypeOf s Is FunctionStatementBody
                Dim f = DirectCast(s, FunctionStatementBody)
                Dim t = If(TypeOf f.ReturnType Is ScalarFunctionReturnType, "FN", If(TypeOf f.ReturnType Is TableValuedFunctionReturnType, "TF", "IF"))
                StoreModule(f.Name.BaseIdentifier.Value, t, s, Not TypeOf s Is AlterFunctionStatement, Not TypeOf s Is CreateFunctionStatement)
            Case TypeOf s Is ExecuteStatement
                ExecStmt(DirectCast(s, ExecuteStatement).ExecuteSpecification)
            ' Unlisted statements fail the request here, such as BEGIN TRANSACTION, TRY...CATCH,
            ' THROW, RAISERROR, MERGE and DROP TABLE, although SQL Server runs them.
            Case Else
                Throw New SqlError("Unsupported statement: " & s.GetType().Name)
        End Select
    End Sub

    Sub Changed(n As Integer)
        rowCount = n
        If Not noCount Then results.Add(New ResultItem With {.RowCount = n})
    End Sub

    Sub ExecStmt(spec As ExecuteSpecification)
        Dim pr = DirectCast(spec.ExecutableEntity, ExecutableProcedureReference)
        Dim name = pr.ProcedureReference.ProcedureReference.Name.BaseIdentifier.Value
        Dim p = TryCast(ModuleDef(name, "P"), ProcedureStatementBody)
        If p Is Nothing Then Throw New SqlError("Could not find stored procedure '" & name & "'.")
        ' Only values are passed, so OUTPUT arguments are never written back to the caller as SQL
        ' Server does.
        Dim args = pr.Parameters.Select(Function(a) New KeyValuePair(Of String, Object)(If(a.Variable?.Name, ""),
            If(TypeOf a.ParameterValue Is DefaultLiteral, CObj(a.ParameterValue), EvalScalar(a.ParameterValue)))).ToList()
        Dim r = CallProc(p, args)
        If spec.Variable IsNot Nothing Then SetVar(spec.Variable.Name, If(IsNull(r), 0L, r))
    End Sub

    Sub SelectStmt(s As SelectStatement)
        If s.Into IsNot Nothing Then Throw New SqlError("SELECT INTO is not supported.")
        Dim qs = TryCast(s.QueryExpression, QuerySpecification)
        Dim setters = If(qs Is Nothing, Nothing, qs.SelectElements.OfType(Of SelectSetVariable)().ToList())
        Dim kinds As List(Of KeyValuePair(Of String, String)) = Nothing
        Using cmd = Prepare(Function()
                                Dim sql = Query(s.QueryExpression)
                                kinds = lastCols
                                Return sql
                            End Function)
            Using rd = cmd.ExecuteReader()
                If setters IsNot Nothing AndAlso setters.Count > 0 Then
                    Dim n = 0
                    While rd.Read()
                        n += 1
                        For i = 0 To setters.Count - 1
                            SetVar(setters(i).Variable.Name, rd.GetValue(i))
                        Next
                    End While
                    rowCount = n
                    Return
                End If
                Dim item As New ResultItem With {.Columns = New List(Of ResultColumn), .Rows = New List(Of Object())}
                Dim decl As New List(Of String)
                For i = 0 To rd.FieldCount - 1
                    Dim k = ""
                    Try
                        k = KindOf(rd.GetDataTypeName(i))
                    Catch ex As Exception
                    End Try
                    If k = "" AndAlso i < kinds.Count AndAlso kinds.Count = rd.FieldCount Then k = kinds(i).Value
                    decl.Add(k)
                    item.Columns.Add(New ResultColumn(rd.GetName(i), ColKind.NVarChar))
                Next
                While rd.Read()
                    Dim row(rd.FieldCount - 1) As Object
                    rd.GetValues(row)
                    item.Rows.Add(row)
                End While
                For i = 0 To item.Columns.Count - 1
                    SetColumn(item, i, decl(i))
                Next
                item.RowCount = item.Rows.Count
                rowCount = item.RowCount
                results.Add(item)
            End Using
        End Using
    End Sub

    ''' <summary>Picks the wire type of a result column and converts its values to it.</summary>
    Shared Sub SetColumn(item As ResultItem, i As Integer, k As String)
        Dim vals = item.Rows.Select(Function(r) r(i)).Where(Function(v) Not IsNull(v)).ToList()
        ' When SQLite reports no declared type, the kind comes from the values, so one query can
        ' give int, bigint, float or nvarchar depending on its rows. SQL Server's column types
        ' don't depend on the data.
        If k = "" OrElse k = "text" AndAlso vals.Any(Function(v) TypeOf v Is Byte()) Then
            If vals.Count = 0 Then
                k = "text"
            ElseIf vals.All(Function(v) TypeOf v Is Long) Then
                k = "int"
            ElseIf vals.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Double) Then
                k = "float"
            ElseIf vals.All(Function(v) TypeOf v Is Byte()) Then
                k = "blob"
            Else
                k = "text"
            End If
        End If
        If k = "int" AndAlso vals.Any(Function(v) TypeOf v Is Long AndAlso (CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue)) Then k = "bigint"
        Dim kinds As New Dictionary(Of String, ColKind) From {{"int", ColKind.Int}, {"bigint", ColKind.BigInt}, {"bit", ColKind.Bit}, {"float", ColKind.Float},
            {"decimal", ColKind.Decimal}, {"datetime", ColKind.DateTime}, {"blob", ColKind.VarBinary}}
        Dim ck = If(kinds.ContainsKey(k), kinds(k), ColKind.NVarChar)
        Dim conv As New List(Of Object)
        Try
            For Each r In item.Rows
                conv.Add(ToWire(r(i), ck))
            Next
        Catch ex As Exception
            ck = ColKind.NVarChar
            conv = item.Rows.Select(Function(r) ToWire(r(i), ck)).ToList()
        End Try
        item.Columns(i).Kind = ck
        For j = 0 To item.Rows.Count - 1
            item.Rows(j)(i) = conv(j)
        Next
    End Sub

    Shared Function ToWire(v As Object, k As ColKind) As Object
        If IsNull(v) Then Return DBNull.Value
        Select Case k
            Case ColKind.Int : Return CInt(ToNum(v, True))
            Case ColKind.BigInt : Return CLng(ToNum(v, True))
            Case ColKind.Bit : Return CDbl(ToNum(v)) <> 0
            Case ColKind.Float : Return CDbl(ToNum(v))
            Case ColKind.Decimal : Return CDec(ToNum(v))
            Case ColKind.DateTime : Return ParseDate(v).Value
            Case ColKind.VarBinary : Return If(TypeOf v Is Byte(), v, Text.Encoding.UTF8.GetBytes(ToText(v)))
            Case Else : Return ToText(v)
        End Select
    End Function
End Class

' Stand-in for SQL Server (stubs/SqlServer): turns ScriptDom's T-SQL syntax tree into SQLite SQL.
' Variables become SQLite parameters with their current values; T-SQL built-ins become the
' functions of EngineBuiltins.vb. Alongside, a static "kind" (int, bigint, bit, float, decimal,
' datetime, time, text, blob or "" when unknown) is worked out for expressions, from the declared
' column types, so that + concatenates or adds, comparisons convert like SQL Server, and result
' columns get their types.
Imports System.Text
Imports Microsoft.Data.Sqlite
Imports Microsoft.SqlServer.TransactSql.ScriptDom

Partial Public Class EngineSession
    ''' <summary>Tables visible to a query: alias (lower case) to columns (lower case) and kinds.</summary>
    Class Scope
        Public Parent As Scope
        Public Tables As New List(Of KeyValuePair(Of String, Dictionary(Of String, String)))
    End Class

    Dim tParams As List(Of Object)
    Dim tScope As Scope
    ''' <summary>Names and kinds of the output columns of the query last translated.</summary>
    Dim lastCols As List(Of KeyValuePair(Of String, String))
    ReadOnly catalog As New Dictionary(Of String, List(Of String()))(StringComparer.OrdinalIgnoreCase)

    Shared Function Q(name As String) As String
        Return """" & name.Replace("""", """""") & """"
    End Function

    ''' <summary>Builds one SQLite command; translation state is kept apart for nested use.</summary>
    Function Prepare(build As Func(Of String)) As SqliteCommand
        Dim sp = tParams, ss = tScope, sl = lastCols
        tParams = New List(Of Object) : tScope = Nothing
        Try
            Dim cmd = conn.CreateCommand()
            cmd.CommandText = build()
            For i = 0 To tParams.Count - 1
                cmd.Parameters.AddWithValue("@__p" & i, ToDb(tParams(i)))
            Next
            Return cmd
        Finally
            tParams = sp : tScope = ss : lastCols = sl
        End Try
    End Function

    Function Param(v As Object) As String
        tParams.Add(v)
        Return "@__p" & (tParams.Count - 1)
    End Function

    ''' <summary>Columns of a table: {name, declared type, pk}, from PRAGMA table_info.</summary>
    Function TableInfo(table As String) As List(Of String())
        Dim r As List(Of String()) = Nothing
        If catalog.TryGetValue(table, r) Then Return r
        r = New List(Of String())
        Using cmd = conn.CreateCommand()
            cmd.CommandText = "PRAGMA table_info(" & Q(table) & ")"
            Using rd = cmd.ExecuteReader()
                While rd.Read()
                    r.Add({rd.GetString(1), If(rd.IsDBNull(2), "", rd.GetString(2)), rd.GetInt64(5).ToString()})
                End While
            End Using
        End Using
        If r.Count > 0 Then catalog(table) = r
        Return r
    End Function

    Function ColKinds(table As String) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each c In TableInfo(table)
            d(c(0)) = If(c(2) = "1" AndAlso c(1) = "INTEGER", "int", KindOf(c(1)))
        Next
        Return d
    End Function

    Function HasIdentity(table As String) As String
        For Each c In TableInfo(table)
            If c(1).Equals("integer", StringComparison.OrdinalIgnoreCase) AndAlso c(2) = "1" Then Return c(0)
        Next
        Return Nothing
    End Function

    Shared Function TypeText(dt As DataTypeReference) As String
        Dim s = dt.Name.BaseIdentifier.Value.ToLowerInvariant()
        Dim sd = TryCast(dt, SqlDataTypeReference)
        If sd IsNot Nothing AndAlso sd.Parameters.Count > 0 Then
            s &= "(" & String.Join(",", sd.Parameters.Select(Function(p) If(TypeOf p Is MaxLiteral, "max", p.Value))) & ")"
        End If
        Return s
    End Function

    Function TableName(so As SchemaObjectName) As String
        Return so.BaseIdentifier.Value
    End Function

    Function TableVar(name As String) As String
        Dim t As String = Nothing
        If cur.Tables.TryGetValue(name, t) Then Return t
        Throw New SqlError("Must declare the table variable """ & name & """.")
    End Function

    ' ---- expressions ----

    Function Expr(e As ScalarExpression) As String
        Select Case True
            Case TypeOf e Is ColumnReferenceExpression
                Dim c = DirectCast(e, ColumnReferenceExpression)
                If c.ColumnType = ColumnType.Wildcard Then Return "*"
                Dim ids = c.MultiPartIdentifier.Identifiers
                If ids.Count >= 2 Then Return Q(ids(ids.Count - 2).Value) & "." & Q(ids(ids.Count - 1).Value)
                Return Q(ids(0).Value)
            Case TypeOf e Is StringLiteral
                Return "'" & DirectCast(e, StringLiteral).Value.Replace("'", "''") & "'"
            Case TypeOf e Is NullLiteral
                Return "NULL"
            Case TypeOf e Is BinaryLiteral
                Dim v = DirectCast(e, BinaryLiteral).Value
                Return "X'" & If(v.Length > 2, v.Substring(2), "") & "'"
            Case TypeOf e Is IntegerLiteral, TypeOf e Is NumericLiteral, TypeOf e Is RealLiteral, TypeOf e Is MoneyLiteral
                Return DirectCast(e, Literal).Value
            Case TypeOf e Is VariableReference
                Return Param(GetVar(DirectCast(e, VariableReference).Name).Value)
            Case TypeOf e Is GlobalVariableExpression
                Select Case DirectCast(e, GlobalVariableExpression).Name.ToUpperInvariant()
                    Case "@@IDENTITY" : Return Param(lastIdentity)
                    Case "@@ROWCOUNT" : Return Param(rowCount)
                    ' @@ERROR and @@SPID are fixed at 0 here, while SQL Server reports the last
                    ' error number and the session id.
                    Case "@@ERROR", "@@SPID" : Return "0"
                    ' Every other global variable, @@TRANCOUNT and @@VERSION included, becomes one
                    ' fixed text constant rather than the value SQL Server would report.
                    Case Else : Return "'stand-in'"
                End Select
            Case TypeOf e Is ParenthesisExpression
                Return "(" & Expr(DirectCast(e, ParenthesisExpression).Expression) & ")"
            Case TypeOf e Is UnaryExpression
                Dim u = DirectCast(e, UnaryExpression)
                Return If(u.UnaryExpressionType = UnaryExpressionType.Negative, "-", If(u.UnaryExpressionType = UnaryExpressionType.BitwiseNot, "~", "")) & Expr(u.Expression)
            Case TypeOf e Is BinaryExpression
                Return Binary(DirectCast(e, BinaryExpression))
            Case TypeOf e Is FunctionCall
                Return Func(DirectCast(e, FunctionCall))
            Case TypeOf e Is LeftFunctionCall
                Return "tleft(" & Args(DirectCast(e, LeftFunctionCall).Parameters) & ")"
            Case TypeOf e Is RightFunctionCall
                Return "tright(" & Args(DirectCast(e, RightFunctionCall).Parameters) & ")"
            Case TypeOf e Is ConvertCall
                Dim c = DirectCast(e, ConvertCall)
                Return "tconvert('" & TypeText(c.DataType) & "', " & Expr(c.Parameter) & ", " & If(c.Style Is Nothing, "NULL", Expr(c.Style)) & ", '" & Kind(c.Parameter) & "')"
            Case TypeOf e Is CastCall
                Dim c = DirectCast(e, CastCall)
                Return "tconvert('" & TypeText(c.DataType) & "', " & Expr(c.Parameter) & ", NULL, '" & Kind(c.Parameter) & "')"
            Case TypeOf e Is SearchedCaseExpression
                Dim c = DirectCast(e, SearchedCaseExpression)
                Dim sb As New StringBuilder("CASE")
                For Each w In c.WhenClauses
                    sb.Append(" WHEN " & Bool(w.WhenExpression) & " THEN " & Expr(w.ThenExpression))
                Next
                If c.ElseExpression IsNot Nothing Then sb.Append(" ELSE " & Expr(c.ElseExpression))
                Return sb.Append(" END").ToString()
            Case TypeOf e Is SimpleCaseExpression
                Dim c = DirectCast(e, SimpleCaseExpression)
                Dim sb As New StringBuilder("CASE")
                For Each w In c.WhenClauses
                    sb.Append(" WHEN " & Compare(c.InputExpression, w.WhenExpression, "=") & " THEN " & Expr(w.ThenExpression))
                Next
                If c.ElseExpression IsNot Nothing Then sb.Append(" ELSE " & Expr(c.ElseExpression))
                Return sb.Append(" END").ToString()
            Case TypeOf e Is ScalarSubquery
                Return "(" & Query(DirectCast(e, ScalarSubquery).QueryExpression) & ")"
            Case TypeOf e Is CoalesceExpression
                Dim c = DirectCast(e, CoalesceExpression)
                Return If(c.Expressions.Count = 1, Expr(c.Expressions(0)), "coalesce(" & Args(c.Expressions) & ")")
            Case TypeOf e Is NullIfExpression
                Dim c = DirectCast(e, NullIfExpression)
                Return "nullif(" & Expr(c.FirstExpression) & ", " & Expr(c.SecondExpression) & ")"
            Case TypeOf e Is IIfCall
                Dim c = DirectCast(e, IIfCall)
                Return "CASE WHEN " & Bool(c.Predicate) & " THEN " & Expr(c.ThenExpression) & " ELSE " & Expr(c.ElseExpression) & " END"
            Case TypeOf e Is ParameterlessCall
                ' Parameterless calls other than CURRENT_TIMESTAMP, such as CURRENT_USER or
                ' SYSTEM_USER, give the fixed text dbo here rather than the actual user or login
                ' name.
                Return If(DirectCast(e, ParameterlessCall).ParameterlessCallType = ParameterlessCallType.CurrentTimestamp, "getdate()", "'dbo'")
        End Select
        Throw New SqlError("Unsupported expression: " & e.GetType().Name)
    End Function

    Function Args(ps As IEnumerable(Of ScalarExpression)) As String
        Return String.Join(", ", ps.Select(Function(p) Expr(p)))
    End Function

    Function Binary(b As BinaryExpression) As String
        Dim a = Expr(b.FirstExpression), c = Expr(b.SecondExpression)
        Dim ka = Kind(b.FirstExpression), kc = Kind(b.SecondExpression)
        Select Case b.BinaryExpressionType
            Case BinaryExpressionType.Add
                If IsNumKind(ka) AndAlso IsNumKind(kc) Then Return "(" & a & " + " & c & ")"
                If ka = "text" AndAlso kc = "text" Then Return "(" & a & " || " & c & ")"
                Return "tplus(" & a & ", " & c & ")"
            Case BinaryExpressionType.Subtract : Return "(" & a & " - " & c & ")"
            Case BinaryExpressionType.Multiply : Return "(" & a & " * " & c & ")"
            Case BinaryExpressionType.Divide
                If ka = "float" OrElse ka = "decimal" OrElse kc = "float" OrElse kc = "decimal" Then a = "CAST(" & a & " AS REAL)"
                ' Division by zero yields NULL in SQLite, and so does % by zero below. SQL Server
                ' stops with a divide-by-zero error in both cases.
                Return "(" & a & " / " & c & ")"
            Case BinaryExpressionType.Modulo : Return "(" & a & " % " & c & ")"
            Case BinaryExpressionType.BitwiseAnd : Return "(" & a & " & " & c & ")"
            Case BinaryExpressionType.BitwiseOr : Return "(" & a & " | " & c & ")"
            Case BinaryExpressionType.BitwiseXor : Return "((" & a & " | " & c & ") - (" & a & " & " & c & "))"
        End Select
        Throw New SqlError("Unsupported operator: " & b.BinaryExpressionType.ToString())
    End Function

    Shared Function FuncName(f As FunctionCall) As String
        Return f.FunctionName.Value.ToLowerInvariant()
    End Function

    Function Func(f As FunctionCall) As String
        Dim n = FuncName(f)
        Dim ps = f.Parameters
        Dim over = ""
        If f.OverClause IsNot Nothing Then
            Dim parts As New List(Of String)
            If f.OverClause.Partitions.Count > 0 Then parts.Add("PARTITION BY " & Args(f.OverClause.Partitions))
            If f.OverClause.OrderByClause IsNot Nothing Then parts.Add(OrderBy(f.OverClause.OrderByClause))
            over = " OVER (" & String.Join(" ", parts) & ")"
        End If
        If f.CallTarget IsNot Nothing OrElse Not Builtin.Contains(n) Then
            If ModuleDef(f.FunctionName.Value, "F") Is Nothing Then Throw New SqlError("'" & f.FunctionName.Value & "' is not a recognized built-in function name.")
            Return "udf('" & f.FunctionName.Value.Replace("'", "''") & "'" & If(ps.Count > 0, ", " & Args(ps), "") & ")"
        End If
        Select Case n
            Case "isnull"
                Return "ifnull(" & Expr(ps(0)) & ", " & Coerce(ps(1), Kind(ps(0))) & ")"
            ' SYSDATETIME maps to the same millisecond text as GETDATE, not to SQL Server's
            ' datetime2 with 100-nanosecond precision.
            Case "getdate", "sysdatetime", "current_timestamp" : Return "getdate()"
            Case "getutcdate" : Return "getutcdate()"
            Case "datediff" : Return "datediff('" & PartName(ps(0)) & "', " & Expr(ps(1)) & ", " & Expr(ps(2)) & ")"
            Case "dateadd" : Return "dateadd('" & PartName(ps(0)) & "', " & Expr(ps(1)) & ", " & Expr(ps(2)) & ", " & If(Kind(ps(2)) = "time", 1, 0) & ")"
            Case "year", "month", "day", "len", "left", "right", "substring", "charindex", "replace", "round"
                Return "t" & n & "(" & Args(ps) & ")"
            ' DATALENGTH goes to the LEN function, so it counts characters and ignores trailing
            ' spaces. SQL Server counts bytes, two per nvarchar character, trailing spaces
            ' included.
            Case "datalength" : Return "tlen(" & Args(ps) & ")"
            Case "count"
                If f.UniqueRowFilter = UniqueRowFilter.Distinct Then Return "count(DISTINCT " & Args(ps) & ")" & over
                Return "count(" & Args(ps) & ")" & over
            Case "object_id" : Return "object_id(" & Args(ps) & ")"
        End Select
        ' Remaining built-ins go to SQLite under the same name. AVG over integers therefore
        ' returns a real average, so AVG of 1 and 2 gives 1.5 here where SQL Server returns 1.
        Return n & "(" & Args(ps) & ")" & over
    End Function

    Shared ReadOnly Builtin As New HashSet(Of String)(
        ("isnull getdate sysdatetime current_timestamp getutcdate datediff dateadd year month day len left right substring " &
         "charindex replace round datalength count sum min max avg abs upper lower ltrim rtrim coalesce nullif floor ceiling " &
         "rank row_number dense_rank newid object_id char").Split(" "c))

    Shared Function PartName(p As ScalarExpression) As String
        If TypeOf p Is ColumnReferenceExpression Then Return DirectCast(p, ColumnReferenceExpression).MultiPartIdentifier.Identifiers(0).Value
        Return DirectCast(p, Literal).Value
    End Function

    ''' <summary>An expression converted to a kind as SQL Server converts implicitly.</summary>
    Function Coerce(e As ScalarExpression, k As String) As String
        Dim ke = Kind(e)
        If k = "datetime" AndAlso ke <> "datetime" Then
            If TypeOf e Is Literal AndAlso Not TypeOf e Is NullLiteral Then Return "'" & DateText(LiteralValue(DirectCast(e, Literal))) & "'"
            Return "todt(" & Expr(e) & ")"
        End If
        If IsNumKind(k) AndAlso (ke = "text" OrElse ke = "") AndAlso Not TypeOf e Is ColumnReferenceExpression Then
            If TypeOf e Is StringLiteral Then Return ToText(ToNum(DirectCast(e, StringLiteral).Value))
            If ke = "text" Then Return "tnum(" & Expr(e) & ")"
        End If
        Return Expr(e)
    End Function

    Shared Function LiteralValue(l As Literal) As Object
        If TypeOf l Is IntegerLiteral Then Return CLng(l.Value)
        If TypeOf l Is NumericLiteral OrElse TypeOf l Is RealLiteral OrElse TypeOf l Is MoneyLiteral Then Return CDbl(Val(l.Value))
        Return l.Value
    End Function

    Function Compare(a As ScalarExpression, b As ScalarExpression, op As String) As String
        Dim ka = Kind(a), kb = Kind(b)
        Dim x = Coerce(a, kb), y = Coerce(b, ka)
        If IsNumKind(ka) AndAlso IsNumKind(kb) Then Return x & " " & op & " " & y
        ' NOCASE folds only ASCII letters and keeps trailing spaces significant. So 'é' = 'É' and
        ' 'a' = 'a ' are false here, though SQL Server's usual case-insensitive collation treats
        ' both as equal.
        Return "(" & x & ") COLLATE NOCASE " & op & " " & y
    End Function

    Function Bool(b As BooleanExpression) As String
        Select Case True
            Case TypeOf b Is BooleanComparisonExpression
                Dim c = DirectCast(b, BooleanComparisonExpression)
                Dim op As String
                Select Case c.ComparisonType
                    Case BooleanComparisonType.Equals : op = "="
                    Case BooleanComparisonType.NotEqualToBrackets, BooleanComparisonType.NotEqualToExclamation : op = "<>"
                    Case BooleanComparisonType.GreaterThan : op = ">"
                    Case BooleanComparisonType.LessThan : op = "<"
                    Case BooleanComparisonType.GreaterThanOrEqualTo, BooleanComparisonType.NotLessThan : op = ">="
                    Case BooleanComparisonType.LessThanOrEqualTo, BooleanComparisonType.NotGreaterThan : op = "<="
                    Case Else : Throw New SqlError("Unsupported comparison: " & c.ComparisonType.ToString())
                End Select
                Return Compare(c.FirstExpression, c.SecondExpression, op)
            Case TypeOf b Is BooleanBinaryExpression
                Dim c = DirectCast(b, BooleanBinaryExpression)
                Return "(" & Bool(c.FirstExpression) & If(c.BinaryExpressionType = BooleanBinaryExpressionType.And, " AND ", " OR ") & Bool(c.SecondExpression) & ")"
            Case TypeOf b Is BooleanNotExpression
                Return "NOT (" & Bool(DirectCast(b, BooleanNotExpression).Expression) & ")"
            Case TypeOf b Is BooleanParenthesisExpression
                Return "(" & Bool(DirectCast(b, BooleanParenthesisExpression).Expression) & ")"
            Case TypeOf b Is BooleanIsNullExpression
                Dim c = DirectCast(b, BooleanIsNullExpression)
                Return "(" & Expr(c.Expression) & ") IS " & If(c.IsNot, "NOT ", "") & "NULL"
            Case TypeOf b Is InPredicate
                Dim c = DirectCast(b, InPredicate)
                Dim k = Kind(c.Expression)
                Dim lhs = "(" & Expr(c.Expression) & ")" & If(IsNumKind(k), "", " COLLATE NOCASE")
                Dim rhs = If(c.Subquery IsNot Nothing, Query(c.Subquery.QueryExpression), String.Join(", ", c.Values.Select(Function(v) Coerce(v, k))))
                Return lhs & If(c.NotDefined, " NOT", "") & " IN (" & rhs & ")"
            Case TypeOf b Is LikePredicate
                Dim c = DirectCast(b, LikePredicate)
                ' SQLite's LIKE knows only % and _ as wildcards. SQL Server bracket classes such
                ' as [a-c] or [^0-9] are matched as literal characters here.
                Return "(" & Expr(c.FirstExpression) & ")" & If(c.NotDefined, " NOT", "") & " LIKE " & Expr(c.SecondExpression) & If(c.EscapeExpression IsNot Nothing, " ESCAPE " & Expr(c.EscapeExpression), "")
            Case TypeOf b Is ExistsPredicate
                Return "EXISTS (" & Query(DirectCast(b, ExistsPredicate).Subquery.QueryExpression) & ")"
            Case TypeOf b Is BooleanTernaryExpression
                Dim c = DirectCast(b, BooleanTernaryExpression)
                Dim k = Kind(c.FirstExpression)
                Return "(" & Expr(c.FirstExpression) & ")" & If(IsNumKind(k), "", " COLLATE NOCASE") & If(c.TernaryExpressionType = BooleanTernaryExpressionType.NotBetween, " NOT", "") &
                    " BETWEEN " & Coerce(c.SecondExpression, k) & " AND " & Coerce(c.ThirdExpression, k)
        End Select
        Throw New SqlError("Unsupported condition: " & b.GetType().Name)
    End Function

    ' ---- static kinds ----

    ''' <summary>Of two kinds, the one of higher precedence in SQL Server's order of data types.</summary>
    Shared Function Wider(a As String, b As String) As String
        Dim order = {"", "blob", "text", "bit", "int", "bigint", "decimal", "float", "time", "datetime"}
        Return If(Array.IndexOf(order, a) >= Array.IndexOf(order, b), a, b)
    End Function

    Function Kind(e As ScalarExpression) As String
        Select Case True
            Case e Is Nothing : Return ""
            Case TypeOf e Is ColumnReferenceExpression
                Dim ids = DirectCast(e, ColumnReferenceExpression).MultiPartIdentifier?.Identifiers
                If ids Is Nothing Then Return ""
                Dim col = ids(ids.Count - 1).Value, al = If(ids.Count >= 2, ids(ids.Count - 2).Value, Nothing)
                Dim s = tScope
                While s IsNot Nothing
                    For Each t In s.Tables
                        If al Is Nothing OrElse String.Equals(t.Key, al, StringComparison.OrdinalIgnoreCase) Then
                            Dim k As String = Nothing
                            If t.Value.TryGetValue(col, k) Then Return k
                        End If
                    Next
                    s = s.Parent
                End While
                Return ""
            Case TypeOf e Is IntegerLiteral : Return "int"
            Case TypeOf e Is NumericLiteral, TypeOf e Is MoneyLiteral : Return "decimal"
            Case TypeOf e Is RealLiteral : Return "float"
            Case TypeOf e Is StringLiteral : Return "text"
            Case TypeOf e Is VariableReference
                Dim v = FindVar(DirectCast(e, VariableReference).Name)
                Return If(v Is Nothing, "", KindOf(v.Type))
            Case TypeOf e Is GlobalVariableExpression
                Return If(DirectCast(e, GlobalVariableExpression).Name.ToUpperInvariant() = "@@IDENTITY", "decimal", "int")
            Case TypeOf e Is ParenthesisExpression : Return Kind(DirectCast(e, ParenthesisExpression).Expression)
            Case TypeOf e Is UnaryExpression : Return Kind(DirectCast(e, UnaryExpression).Expression)
            Case TypeOf e Is BinaryExpression
                Dim b = DirectCast(e, BinaryExpression)
                Dim ka = Kind(b.FirstExpression), kb = Kind(b.SecondExpression)
                If ka = "datetime" OrElse kb = "datetime" Then Return "datetime"
                If ka = "text" AndAlso kb = "text" Then Return "text"
                If (ka = "text" OrElse kb = "text") AndAlso b.BinaryExpressionType = BinaryExpressionType.Add Then Return If(IsNumKind(ka) OrElse IsNumKind(kb), Wider(ka, kb), "")
                Return Wider(ka, kb)
            Case TypeOf e Is FunctionCall
                Dim f = DirectCast(e, FunctionCall)
                Select Case FuncName(f)
                    Case "isnull", "coalesce", "abs", "round", "floor", "ceiling", "min", "max", "sum"
                        Return If(f.Parameters.Count > 0, Kind(f.Parameters(0)), "")
                    Case "avg" : Return Wider(Kind(f.Parameters(0)), "int")
                    Case "getdate", "getutcdate", "sysdatetime" : Return "datetime"
                    Case "dateadd" : Return If(Kind(f.Parameters(2)) = "time", "time", "datetime")
                    Case "datediff", "year", "month", "day", "len", "datalength", "charindex", "count", "rank", "row_number", "dense_rank", "object_id" : Return "int"
                    Case "left", "right", "substring", "replace", "upper", "lower", "ltrim", "rtrim", "newid", "char" : Return "text"
                End Select
                If f.CallTarget IsNot Nothing OrElse Not Builtin.Contains(FuncName(f)) Then
                    Dim m = TryCast(ModuleDef(f.FunctionName.Value, "F"), FunctionStatementBody)
                    Dim rt = TryCast(m?.ReturnType, ScalarFunctionReturnType)
                    If rt IsNot Nothing Then Return KindOf(TypeText(rt.DataType))
                End If
                Return ""
            Case TypeOf e Is LeftFunctionCall, TypeOf e Is RightFunctionCall : Return "text"
            Case TypeOf e Is ConvertCall : Return KindOf(TypeText(DirectCast(e, ConvertCall).DataType))
            Case TypeOf e Is CastCall : Return KindOf(TypeText(DirectCast(e, CastCall).DataType))
            Case TypeOf e Is CaseExpression
                ' As SQL Server: the type of highest precedence among all the results, ELSE included.
                Dim c = DirectCast(e, CaseExpression)
                Dim k = Kind(c.ElseExpression)
                If TypeOf c Is SearchedCaseExpression Then
                    For Each w In DirectCast(c, SearchedCaseExpression).WhenClauses : k = Wider(k, Kind(w.ThenExpression)) : Next
                Else
                    For Each w In DirectCast(c, SimpleCaseExpression).WhenClauses : k = Wider(k, Kind(w.ThenExpression)) : Next
                End If
                Return k
            Case TypeOf e Is CoalesceExpression : Return Kind(DirectCast(e, CoalesceExpression).Expressions(0))
            Case TypeOf e Is NullIfExpression : Return Kind(DirectCast(e, NullIfExpression).FirstExpression)
            Case TypeOf e Is IIfCall : Return Kind(DirectCast(e, IIfCall).ThenExpression)
            Case TypeOf e Is ParameterlessCall : Return "datetime"
            Case TypeOf e Is ScalarSubquery
                Dim sp = tParams, ss = tScope, sl = lastCols
                Try
                    tParams = New List(Of Object)
                    Query(DirectCast(e, ScalarSubquery).QueryExpression)
                    Return If(lastCols.Count > 0, lastCols(0).Value, "")
                Catch ex As SqlError
                    Return ""
                Finally
                    tParams = sp : tScope = ss : lastCols = sl
                End Try
        End Select
        Return ""
    End Function

    ' ---- queries ----

    Function OrderBy(o As OrderByClause) As String
        Return "ORDER BY " & String.Join(", ", o.OrderByElements.Select(Function(x) Expr(x.Expression) & If(x.SortOrder = SortOrder.Descending, " DESC", "")))
    End Function

    Sub AddTable(aliasName As String, cols As Dictionary(Of String, String))
        tScope.Tables.Add(New KeyValuePair(Of String, Dictionary(Of String, String))(aliasName, cols))
    End Sub

    Function TableRef(t As TableReference) As String
        Select Case True
            Case TypeOf t Is NamedTableReference
                Dim n = DirectCast(t, NamedTableReference)
                Dim name = TableName(n.SchemaObject), al = n.Alias?.Value
                If TableInfo(name).Count = 0 AndAlso Not name.Equals("sysobjects", StringComparison.OrdinalIgnoreCase) Then Throw New SqlError("Invalid object name '" & name & "'.")
                AddTable(If(al, name), ColKinds(name))
                Return Q(name) & If(al Is Nothing, "", " AS " & Q(al))
            Case TypeOf t Is VariableTableReference
                Dim v = DirectCast(t, VariableTableReference)
                Dim name = TableVar(v.Variable.Name), al = If(v.Alias?.Value, v.Variable.Name)
                AddTable(al, ColKinds(name))
                Return Q(name) & " AS " & Q(al)
            Case TypeOf t Is QualifiedJoin
                Dim j = DirectCast(t, QualifiedJoin)
                ' Only LEFT OUTER keeps its unmatched rows. RIGHT and FULL OUTER joins become
                ' inner joins here, unlike in SQL Server.
                Dim kw = If(j.QualifiedJoinType = QualifiedJoinType.LeftOuter, "LEFT JOIN", "JOIN")
                Dim a = TableRef(j.FirstTableReference), b = TableRef(j.SecondTableReference)
                Return a & " " & kw & " " & b & " ON " & Bool(j.SearchCondition)
            Case TypeOf t Is JoinParenthesisTableReference
                Return "(" & TableRef(DirectCast(t, JoinParenthesisTableReference).Join) & ")"
            Case TypeOf t Is QueryDerivedTable
                Dim d = DirectCast(t, QueryDerivedTable)
                Dim sql = Query(d.QueryExpression)
                Dim cols As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each c In lastCols
                    If Not cols.ContainsKey(c.Key) Then cols(c.Key) = c.Value
                Next
                AddTable(d.Alias.Value, cols)
                Return "(" & sql & ") AS " & Q(d.Alias.Value)
            Case TypeOf t Is SchemaObjectFunctionTableReference
                Dim f = DirectCast(t, SchemaObjectFunctionTableReference)
                Dim tmp = CallTableFunction(f.SchemaObject.BaseIdentifier.Value, f.Parameters.Select(Function(p) EvalScalar(p)).ToList())
                Dim al = If(f.Alias?.Value, f.SchemaObject.BaseIdentifier.Value)
                AddTable(al, ColKinds(tmp))
                Return Q(tmp) & " AS " & Q(al)
        End Select
        Throw New SqlError("Unsupported table source: " & t.GetType().Name)
    End Function

    ''' <summary>SQLite text of a query; sets lastCols to its output columns.</summary>
    Function Query(q As QueryExpression) As String
        Select Case True
            Case TypeOf q Is QuerySpecification
                Return Spec(DirectCast(q, QuerySpecification))
            Case TypeOf q Is QueryParenthesisExpression
                Dim inner = Query(DirectCast(q, QueryParenthesisExpression).QueryExpression)
                If q.OrderByClause IsNot Nothing Then inner = "SELECT * FROM (" & inner & ") " & OrderBy(q.OrderByClause)
                Return inner
            Case TypeOf q Is BinaryQueryExpression
                Dim b = DirectCast(q, BinaryQueryExpression)
                Dim a = Member(b.FirstQueryExpression)
                Dim cols = lastCols
                Dim c = Member(b.SecondQueryExpression)
                lastCols = cols
                ' Only UNION and UNION ALL go through. EXCEPT and INTERSECT, which SQL Server
                ' supports, raise this error.
                If b.BinaryQueryExpressionType <> BinaryQueryExpressionType.Union Then Throw New SqlError("Unsupported query: " & b.BinaryQueryExpressionType.ToString())
                Dim s = a & " UNION" & If(b.All, " ALL ", " ") & c
                If q.OrderByClause IsNot Nothing Then s &= " " & OrderBy(q.OrderByClause)
                Return s
        End Select
        Throw New SqlError("Unsupported query: " & q.GetType().Name)
    End Function

    Function Member(q As QueryExpression) As String
        Dim s = Query(q)
        Dim qs = TryCast(q, QuerySpecification)
        If TypeOf q Is QueryParenthesisExpression OrElse (qs IsNot Nothing AndAlso (qs.TopRowFilter IsNot Nothing OrElse qs.OrderByClause IsNot Nothing)) Then Return "SELECT * FROM (" & s & ")"
        Return s
    End Function

    Function Spec(qs As QuerySpecification) As String
        tScope = New Scope With {.Parent = tScope}
        Try
            Dim from = ""
            If qs.FromClause IsNot Nothing Then from = " FROM " & String.Join(", ", qs.FromClause.TableReferences.Select(Function(t) TableRef(t)))
            Dim cols As New List(Of KeyValuePair(Of String, String))
            Dim items As New List(Of String)
            For Each el In qs.SelectElements
                Select Case True
                    Case TypeOf el Is SelectScalarExpression
                        Dim s = DirectCast(el, SelectScalarExpression)
                        Dim name = s.ColumnName?.Value
                        If name Is Nothing AndAlso TypeOf s.Expression Is ColumnReferenceExpression Then
                            Dim ids = DirectCast(s.Expression, ColumnReferenceExpression).MultiPartIdentifier?.Identifiers
                            If ids IsNot Nothing Then name = ids(ids.Count - 1).Value
                        End If
                        items.Add(Expr(s.Expression) & " AS " & Q(If(name, "")))
                        cols.Add(New KeyValuePair(Of String, String)(If(name, ""), Kind(s.Expression)))
                    Case TypeOf el Is SelectSetVariable
                        Dim s = DirectCast(el, SelectSetVariable)
                        items.Add(Expr(s.Expression))
                        cols.Add(New KeyValuePair(Of String, String)("", Kind(s.Expression)))
                    Case TypeOf el Is SelectStarExpression
                        Dim s = DirectCast(el, SelectStarExpression)
                        Dim al = s.Qualifier?.Identifiers.Last().Value
                        items.Add(If(al Is Nothing, "*", Q(al) & ".*"))
                        For Each t In tScope.Tables
                            If al Is Nothing OrElse String.Equals(al, t.Key, StringComparison.OrdinalIgnoreCase) Then
                                For Each c In t.Value : cols.Add(c) : Next
                            End If
                        Next
                End Select
            Next
            Dim sb As New StringBuilder("SELECT ")
            If qs.UniqueRowFilter = UniqueRowFilter.Distinct Then sb.Append("DISTINCT ")
            sb.Append(String.Join(", ", items)).Append(from)
            If qs.WhereClause IsNot Nothing Then sb.Append(" WHERE " & Bool(qs.WhereClause.SearchCondition))
            If qs.GroupByClause IsNot Nothing Then sb.Append(" GROUP BY " & String.Join(", ", qs.GroupByClause.GroupingSpecifications.Select(Function(g) Expr(DirectCast(g, ExpressionGroupingSpecification).Expression))))
            If qs.HavingClause IsNot Nothing Then sb.Append(" HAVING " & Bool(qs.HavingClause.SearchCondition))
            If qs.OrderByClause IsNot Nothing Then sb.Append(" " & OrderBy(qs.OrderByClause))
            ' TOP becomes LIMIT with its number only, unlike in SQL Server. So TOP n PERCENT takes
            ' n rows, and WITH TIES adds no tied rows.
            If qs.TopRowFilter IsNot Nothing Then sb.Append(" LIMIT " & Expr(qs.TopRowFilter.Expression))
            lastCols = cols
            Return sb.ToString()
        Finally
            tScope = tScope.Parent
        End Try
    End Function

    ' ---- data changes and tables ----

    Function InsertSql(ins As InsertSpecification, ByRef table As String) As String
        table = TargetTable(ins.Target)
        Dim cols As List(Of String)
        If ins.Columns.Count > 0 Then
            cols = ins.Columns.Select(Function(c) c.MultiPartIdentifier.Identifiers.Last().Value).ToList()
        Else
            Dim idc = HasIdentity(table)
            cols = TableInfo(table).Select(Function(c) c(0)).Where(Function(c) c <> idc).ToList()
        End If
        Dim src As String
        Select Case True
            Case TypeOf ins.InsertSource Is ValuesInsertSource
                Dim v = DirectCast(ins.InsertSource, ValuesInsertSource)
                If v.IsDefaultValues Then Return "INSERT INTO " & Q(table) & " DEFAULT VALUES"
                tScope = New Scope
                src = "VALUES " & String.Join(", ", v.RowValues.Select(Function(r) "(" & Args(r.ColumnValues) & ")"))
            Case TypeOf ins.InsertSource Is SelectInsertSource
                src = Query(DirectCast(ins.InsertSource, SelectInsertSource).Select)
            Case Else
                Throw New SqlError("Unsupported INSERT source: " & ins.InsertSource.GetType().Name)
        End Select
        Return "INSERT INTO " & Q(table) & " (" & String.Join(", ", cols.Select(AddressOf Q)) & ") " & src
    End Function

    Function TargetTable(t As TableReference) As String
        If TypeOf t Is VariableTableReference Then Return TableVar(DirectCast(t, VariableTableReference).Variable.Name)
        Dim n = DirectCast(t, NamedTableReference)
        Dim name = TableName(n.SchemaObject)
        If TableInfo(name).Count = 0 Then Throw New SqlError("Invalid object name '" & name & "'.")
        Return name
    End Function

    ''' <summary>Table references of a FROM clause with inner joins flattened; their ON conditions go to conds.</summary>
    Sub Flatten(t As TableReference, list As List(Of TableReference), conds As List(Of BooleanExpression))
        Dim j = TryCast(t, QualifiedJoin)
        If j IsNot Nothing AndAlso j.QualifiedJoinType = QualifiedJoinType.Inner Then
            Flatten(j.FirstTableReference, list, conds) : Flatten(j.SecondTableReference, list, conds)
            conds.Add(j.SearchCondition)
        ElseIf TypeOf t Is JoinParenthesisTableReference Then
            Flatten(DirectCast(t, JoinParenthesisTableReference).Join, list, conds)
        Else
            list.Add(t)
        End If
    End Sub

    ''' <summary>UPDATE/DELETE target and the rest of its FROM clause: returns the alias of the target.</summary>
    Function SplitTarget(target As TableReference, from As FromClause, rest As List(Of TableReference), conds As List(Of BooleanExpression), ByRef table As String) As String
        table = TargetTable(target)
        Dim tname = If(TryCast(target, NamedTableReference)?.SchemaObject.BaseIdentifier.Value, DirectCast(target, VariableTableReference).Variable.Name)
        If from Is Nothing Then Return Nothing
        For Each t In from.TableReferences : Flatten(t, rest, conds) : Next
        Dim hit As TableReference = Nothing
        For Each t In rest
            Dim n = TryCast(t, NamedTableReference)
            If n IsNot Nothing AndAlso String.Equals(If(n.Alias?.Value, TableName(n.SchemaObject)), tname, StringComparison.OrdinalIgnoreCase) Then hit = t
        Next
        If hit Is Nothing Then
            For Each t In rest
                Dim n = TryCast(t, NamedTableReference)
                If n IsNot Nothing AndAlso String.Equals(TableName(n.SchemaObject), tname, StringComparison.OrdinalIgnoreCase) Then hit = t
            Next
        End If
        If hit Is Nothing Then Throw New SqlError("The target of UPDATE/DELETE must appear in its FROM clause here.")
        Dim hn = DirectCast(hit, NamedTableReference)
        table = TableName(hn.SchemaObject)
        rest.Remove(hit)
        Return If(hn.Alias?.Value, table)
    End Function

    Function UpdateSql(u As UpdateSpecification, ByRef table As String) As String
        Dim rest As New List(Of TableReference), conds As New List(Of BooleanExpression)
        Dim al = SplitTarget(u.Target, u.FromClause, rest, conds, table)
        tScope = New Scope
        AddTable(If(al, table), ColKinds(table))
        Dim from = String.Join(", ", rest.Select(Function(t) TableRef(t)))
        Dim sets As New List(Of String)
        For Each sc In u.SetClauses
            Dim a = TryCast(sc, AssignmentSetClause)
            If a Is Nothing OrElse a.Column Is Nothing OrElse a.Variable IsNot Nothing Then Throw New SqlError("Unsupported SET clause in UPDATE.")
            Dim v = Expr(a.NewValue)
            If a.AssignmentKind = AssignmentKind.AddEquals Then v = "tplus(" & Expr(a.Column) & ", " & v & ")"
            If a.AssignmentKind = AssignmentKind.SubtractEquals Then v = Expr(a.Column) & " - " & v
            ' Compound forms other than += and -=, such as *= or /=, fall through as a plain
            ' assignment of the right-hand value. SQL Server would combine that value with the
            ' column.
            sets.Add(Q(a.Column.MultiPartIdentifier.Identifiers.Last().Value) & " = " & v)
        Next
        Dim where = conds.Select(Function(c) Bool(c)).ToList()
        If u.WhereClause IsNot Nothing Then where.Add(Bool(u.WhereClause.SearchCondition))
        Return "UPDATE " & Q(table) & If(al Is Nothing, "", " AS " & Q(al)) & " SET " & String.Join(", ", sets) &
            If(from = "", "", " FROM " & from) & If(where.Count = 0, "", " WHERE " & String.Join(" AND ", where))
    End Function

    Function DeleteSql(d As DeleteSpecification) As String
        Dim rest As New List(Of TableReference), conds As New List(Of BooleanExpression), table As String = Nothing
        Dim al = SplitTarget(d.Target, d.FromClause, rest, conds, table)
        tScope = New Scope
        If al Is Nothing OrElse rest.Count = 0 Then
            AddTable(If(al, table), ColKinds(table))
            Return "DELETE FROM " & Q(table) & If(d.WhereClause Is Nothing, "", " WHERE " & Bool(d.WhereClause.SearchCondition)).Replace(Q(If(al, table)) & ".", "")
        End If
        AddTable(al, ColKinds(table))
        Dim from = String.Join(", ", rest.Select(Function(t) TableRef(t)))
        Dim where = conds.Select(Function(c) Bool(c)).ToList()
        If d.WhereClause IsNot Nothing Then where.Add(Bool(d.WhereClause.SearchCondition))
        Return "DELETE FROM " & Q(table) & " WHERE rowid IN (SELECT " & Q(al) & ".rowid FROM " & Q(table) & " AS " & Q(al) & ", " & from & If(where.Count = 0, "", " WHERE " & String.Join(" AND ", where)) & ")"
    End Function

    ''' <summary>SQLite column definition: text columns compare case-insensitively, IDENTITY is AUTOINCREMENT.</summary>
    Function ColumnSql(c As ColumnDefinition) As String
        Dim name = Q(c.ColumnIdentifier.Value)
        If c.DataType Is Nothing Then Throw New SqlError("Computed columns are not supported.")
        Dim t = TypeText(c.DataType).Replace("(max)", "")
        ' IDENTITY seed and increment are ignored, because AUTOINCREMENT numbers rows from 1 in
        ' steps of 1. So IDENTITY(100, 10) does not start at 100 as it would in SQL Server.
        If c.IdentityOptions IsNot Nothing Then Return name & " integer PRIMARY KEY AUTOINCREMENT"
        Dim k = KindOf(t)
        If k = "decimal" Then t = t.Replace("(", "_real(") & If(t.Contains("("), "", "_real")
        Dim s = name & " " & t & If(k = "text", " COLLATE NOCASE", "")
        If c.DefaultConstraint IsNot Nothing Then
            tScope = New Scope
            tParams = New List(Of Object)
            s &= " DEFAULT (" & Expr(c.DefaultConstraint.Expression) & ")"
        End If
        Return s
    End Function
End Class

' Stand-in for SQL Server (stubs/SqlServer): the T-SQL built-in functions that SQLite lacks, registered
' on each SqliteConnection, and the date/number conversions the engine uses (dates are kept as text
' 'yyyy-MM-dd HH:mm:ss.fff').
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Public Class SqlError
    Inherits Exception
    Public Sub New(msg As String)
        MyBase.New(msg)
    End Sub
End Class

Public Module EngineBuiltins
    Public ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Public Const DtFormat As String = "yyyy-MM-dd HH:mm:ss.fff"
    ReadOnly Base As New DateTime(1900, 1, 1)
    ReadOnly NormRx As New Regex("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3}$")
    ReadOnly Months As String() = {"jan", "feb", "mar", "apr", "may", "jun", "jul", "aug", "sep", "oct", "nov", "dec"}

    Public Function IsNull(v As Object) As Boolean
        Return v Is Nothing OrElse TypeOf v Is DBNull
    End Function

    Public Function IsNum(v As Object) As Boolean
        Return TypeOf v Is Long OrElse TypeOf v Is Double OrElse TypeOf v Is Integer OrElse TypeOf v Is Decimal OrElse TypeOf v Is Boolean
    End Function

    Public Function IsNormDate(v As Object) As Boolean
        Return TypeOf v Is String AndAlso NormRx.IsMatch(CStr(v))
    End Function

    ''' <summary>Static type kind of a declared T-SQL (or SQLite) type name.</summary>
    Public Function KindOf(decl As String) As String
        If String.IsNullOrEmpty(decl) OrElse decl = "INTEGER" OrElse decl = "REAL" OrElse decl = "TEXT" OrElse decl = "BLOB" Then Return ""
        Dim d = decl.ToLowerInvariant().Trim().Replace("_real", "")
        Dim p = d.IndexOf("("c)
        If p >= 0 Then d = d.Substring(0, p).Trim()
        If d.Contains(" ") Then d = d.Substring(0, d.IndexOf(" "c))
        Select Case d
            Case "bigint" : Return "bigint"
            Case "int", "integer", "smallint", "tinyint" : Return "int"
            Case "bit" : Return "bit"
            Case "float", "real" : Return "float"
            Case "decimal", "numeric", "money", "smallmoney" : Return "decimal"
            Case "datetime", "date", "smalldatetime", "datetime2", "datetimeoffset" : Return "datetime"
            Case "time" : Return "time"
            Case "image", "varbinary", "binary", "timestamp", "rowversion" : Return "blob"
            Case Else : Return "text"
        End Select
    End Function

    Public Function IsNumKind(k As String) As Boolean
        Return k = "int" OrElse k = "bigint" OrElse k = "bit" OrElse k = "float" OrElse k = "decimal"
    End Function

    ''' <summary>A value as SQLite stores it: Long, Double, String, Byte() or DBNull.</summary>
    Public Function ToDb(v As Object) As Object
        If IsNull(v) Then Return DBNull.Value
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then Return CLng(v)
        If TypeOf v Is Decimal OrElse TypeOf v Is Single Then Return CDbl(v)
        If TypeOf v Is DateTime Then Return CDate(v).ToString(DtFormat, Inv)
        If TypeOf v Is TimeSpan Then Return CType(v, TimeSpan).ToString("hh\:mm\:ss\.fffffff", Inv)
        If TypeOf v Is Guid Then Return v.ToString()
        Return v
    End Function

    Public Function ToText(v As Object) As String
        If IsNull(v) Then Return Nothing
        ' Doubles come out in plain notation with up to twelve decimals, so 1234567.0 gives
        ' 1234567. SQL Server's default float-to-varchar conversion keeps at most six significant
        ' digits and switches to scientific notation, giving 1.23457e+006.
        If TypeOf v Is Double Then Return CDbl(v).ToString("0.############", Inv)
        If TypeOf v Is Byte() Then Return Text.Encoding.UTF8.GetString(CType(v, Byte()))
        Return Convert.ToString(v, Inv)
    End Function

    ''' <summary>Number from a value as SQL Server converts it (error for non-numeric text).</summary>
    Public Function ToNum(v As Object, Optional intOnly As Boolean = False) As Object
        If IsNull(v) Then Return DBNull.Value
        If TypeOf v Is Long OrElse TypeOf v Is Double Then Return v
        If IsNum(v) Then Return ToDb(v)
        Dim s = ToText(v).Trim()
        If s = "" Then Return 0L
        Dim l As Long, d As Double
        If Long.TryParse(s, NumberStyles.Integer, Inv, l) Then Return l
        If Not intOnly AndAlso Double.TryParse(s, NumberStyles.Float, Inv, d) Then Return d
        Throw New SqlError("Conversion failed when converting the varchar value '" & s & "' to data type " & If(intOnly, "int", "numeric") & ".")
    End Function

    ''' <summary>Parses a date as SQL Server converts text/numbers to datetime (us_english, mdy).</summary>
    Public Function ParseDate(v As Object, Optional style As Integer = 0) As DateTime?
        If IsNull(v) Then Return Nothing
        If TypeOf v Is DateTime Then Return CDate(v)
        If TypeOf v Is Long OrElse TypeOf v Is Double OrElse TypeOf v Is Integer Then Return Base.AddDays(CDbl(v))
        Dim s = ToText(v).Trim()
        Dim r As DateTime
        If s = "" Then Return Base
        If NormRx.IsMatch(s) Then Return DateTime.ParseExact(s, DtFormat, Inv)
        If Regex.IsMatch(s, "^\d{4}$") Then Return New DateTime(CInt(s), 1, 1)
        If Regex.IsMatch(s, "^\d{8}$") Then Return DateTime.ParseExact(s, "yyyyMMdd", Inv)
        Dim m = Regex.Match(s, "^(?:(\d{1,4})[-/.](\d{1,2})[-/.](\d{1,4}))?(?:[ T]*(\d{1,2}):(\d{1,2})(?::(\d{1,2})(?:[.:](\d{1,7}))?)?\s*([AaPp][Mm])?)?$")
        If m.Success AndAlso (m.Groups(1).Success OrElse m.Groups(4).Success) Then
            Dim y = 1900, mo = 1, d = 1
            If m.Groups(1).Success Then
                Dim a = CInt(m.Groups(1).Value), b = CInt(m.Groups(2).Value), c = CInt(m.Groups(3).Value)
                If m.Groups(1).Value.Length = 4 Then
                    y = a : mo = b : d = c
                ElseIf style = 103 OrElse style = 104 OrElse style = 105 OrElse a > 12 Then
                    d = a : mo = b : y = c
                Else
                    mo = a : d = b : y = c
                End If
                If y < 100 Then y += If(y < 50, 2000, 1900)
            End If
            Dim h = 0, mi = 0, sec = 0, ms = 0.0
            If m.Groups(4).Success Then
                h = CInt(m.Groups(4).Value) : mi = CInt(m.Groups(5).Value)
                If m.Groups(6).Success Then sec = CInt(m.Groups(6).Value)
                If m.Groups(7).Success Then ms = CDbl("0." & m.Groups(7).Value) * 1000
                If m.Groups(8).Success Then
                    Dim pm = Char.ToLower(m.Groups(8).Value(0)) = "p"c
                    If h = 12 Then h = 0
                    If pm Then h += 12
                End If
            End If
            Try
                ' The fraction is rounded to whole milliseconds and kept as is, so .002 stays
                ' .002. SQL Server's datetime would round it to the nearest .000, .003 or .007
                ' step.
                Return New DateTime(y, mo, d, h, mi, sec).AddMilliseconds(Math.Round(ms))
            Catch ex As ArgumentException
            End Try
        ElseIf DateTime.TryParse(s, Inv, DateTimeStyles.AllowWhiteSpaces, r) Then
            Return r
        End If
        Throw New SqlError("Conversion failed when converting date and/or time from character string.")
    End Function

    Public Function DateText(v As Object, Optional style As Integer = 0) As Object
        Dim d = ParseDate(v, style)
        If d Is Nothing Then Return DBNull.Value
        Return d.Value.ToString(DtFormat, Inv)
    End Function

    Public Function TimeText(v As Object) As Object
        If IsNull(v) Then Return DBNull.Value
        Dim s = ToText(v).Trim()
        If Regex.IsMatch(s, "^\d\d:\d\d:\d\d\.\d{7}$") Then Return s
        Dim d = ParseDate(v)
        ' Digits below the millisecond are lost, so '10:15:30.1234' comes back as
        ' 10:15:30.1230000. SQL Server's time(7) keeps it as 10:15:30.1234000.
        Return d.Value.ToString("HH:mm:ss.fff", Inv) & "0000"
    End Function

    Function FormatDate(d As DateTime, style As Integer) As String
        Select Case style
            Case 1 : Return d.ToString("MM/dd/yy", Inv)
            Case 101 : Return d.ToString("MM/dd/yyyy", Inv)
            Case 3 : Return d.ToString("dd/MM/yy", Inv)
            Case 103 : Return d.ToString("dd/MM/yyyy", Inv)
            Case 104 : Return d.ToString("dd.MM.yyyy", Inv)
            Case 105 : Return d.ToString("dd-MM-yyyy", Inv)
            Case 106 : Return d.ToString("dd MMM yyyy", Inv)
            Case 8, 108 : Return d.ToString("HH:mm:ss", Inv)
            Case 11 : Return d.ToString("yy/MM/dd", Inv)
            Case 111 : Return d.ToString("yyyy/MM/dd", Inv)
            Case 12 : Return d.ToString("yyMMdd", Inv)
            Case 112 : Return d.ToString("yyyyMMdd", Inv)
            Case 14, 114 : Return d.ToString("HH:mm:ss:fff", Inv)
            Case 20, 120 : Return d.ToString("yyyy-MM-dd HH:mm:ss", Inv)
            Case 21, 121, 25 : Return d.ToString(DtFormat, Inv)
            Case 23 : Return d.ToString("yyyy-MM-dd", Inv)
            Case 126 : Return d.ToString("yyyy-MM-ddTHH:mm:ss.fff", Inv)
            Case Else
                ' Styles not listed above fall back to this style 0 layout instead of their own
                ' formats, including styles SQL Server accepts such as 102 or 107. Unknown style
                ' numbers also raise no error here, as they would in SQL Server.
                Return d.ToString("MMM ", Inv) & d.Day.ToString(Inv).PadLeft(2) & d.ToString(" yyyy ", Inv) & d.ToString("%h", Inv).PadLeft(2) & d.ToString(":mmtt", Inv)
        End Select
    End Function

    ''' <summary>CONVERT/CAST: target type name, value, style, static kind of the source.</summary>
    Public Function TConvert(target As String, v As Object, style As Integer, srcKind As String) As Object
        If IsNull(v) Then Return DBNull.Value
        Dim k = KindOf(target)
        Select Case k
            Case "int", "bigint"
                If TypeOf v Is Double Then Return CLng(Math.Truncate(CDbl(v)))
                If TypeOf v Is String AndAlso IsNormDate(v) Then Return CLng(Math.Floor((ParseDate(v).Value - Base).TotalDays + 0.5))
                Return ToNum(v, True)
            Case "bit"
                If TypeOf v Is String Then
                    Dim s = CStr(v).Trim().ToLowerInvariant()
                    If s = "true" Then Return 1L
                    If s = "false" Then Return 0L
                End If
                Return If(CDbl(ToNum(v)) <> 0, 1L, 0L)
            Case "float", "decimal"
                Dim n = CDbl(ToNum(v))
                Dim m = Regex.Match(target, ",\s*(\d+)")
                If k = "decimal" Then n = Math.Round(n, If(m.Success, CInt(m.Groups(1).Value), If(target.ToLowerInvariant().Contains("money"), 4, 0)), MidpointRounding.AwayFromZero)
                Return n
            Case "datetime"
                Dim d = ParseDate(v, style).Value
                If target.ToLowerInvariant().StartsWith("date") AndAlso Not target.ToLowerInvariant().StartsWith("datetime") Then d = d.Date
                ' Seconds and milliseconds are dropped, so 10:15:45 becomes 10:15:00. SQL Server's
                ' smalldatetime rounds to the nearest minute instead, giving 10:16:00.
                If target.ToLowerInvariant().StartsWith("smalldatetime") Then d = d.AddSeconds(-d.Second).AddMilliseconds(-d.Millisecond)
                Return d.ToString(DtFormat, Inv)
            Case "time"
                Return TimeText(v)
            Case "blob"
                If TypeOf v Is String Then Return Text.Encoding.UTF8.GetBytes(CStr(v))
                Return v
            Case Else
                Dim s As String
                If (srcKind = "datetime" OrElse (srcKind = "" AndAlso IsNormDate(v))) AndAlso TypeOf v Is String Then
                    s = FormatDate(ParseDate(v).Value, style)
                ElseIf srcKind = "time" AndAlso TypeOf v Is String Then
                    Dim t = CStr(v)
                    s = If(style = 108 OrElse style = 8, t.Substring(0, Math.Min(8, t.Length)), If(style = 114 OrElse style = 14, t.Substring(0, Math.Min(12, t.Length)).Substring(0, 8) & ":" & t.Substring(9, 3), t))
                Else
                    s = ToText(v)
                End If
                Dim lm = Regex.Match(target, "\(\s*(\d+)\s*\)")
                Dim n = If(lm.Success, CInt(lm.Groups(1).Value), 30)
                ' Cutting to the target length matches SQL Server for string sources. An int
                ' converted to a too-short varchar gives '*' in SQL Server rather than its leading
                ' digits.
                If Not target.ToLowerInvariant().Contains("max") AndAlso s.Length > n Then s = s.Substring(0, n)
                Return s
        End Select
    End Function

    Function Part(p As Object) As String
        Select Case ToText(p).ToLowerInvariant()
            Case "yy", "yyyy", "year" : Return "y"
            Case "qq", "q", "quarter" : Return "q"
            Case "mm", "m", "month" : Return "m"
            Case "dy", "y", "dayofyear", "dd", "d", "day", "dw", "w", "weekday" : Return "d"
            Case "wk", "ww", "week" : Return "w"
            Case "hh", "hour" : Return "h"
            Case "mi", "n", "minute" : Return "n"
            Case "ss", "s", "second" : Return "s"
            Case "ms", "millisecond" : Return "ms"
        End Select
        ' Microsecond and nanosecond parts raise this error here even though SQL Server accepts
        ' them. The message names datediff even when the call was a dateadd.
        Throw New SqlError("'" & ToText(p) & "' is not a recognized datediff option.")
    End Function

    ''' <summary>
    ''' Results come back as 64-bit Long values, so a millisecond difference beyond the int range is
    ''' returned. SQL Server's DATEDIFF returns int and raises an overflow error instead.
    ''' </summary>
    Public Function DateDiff(p As Object, a As Object, b As Object) As Object
        If IsNull(a) OrElse IsNull(b) Then Return DBNull.Value
        Dim x = ParseDate(a).Value, y = ParseDate(b).Value
        Select Case Part(p)
            Case "y" : Return CLng(y.Year - x.Year)
            Case "q" : Return CLng((y.Year * 4 + (y.Month - 1) \ 3) - (x.Year * 4 + (x.Month - 1) \ 3))
            Case "m" : Return CLng((y.Year * 12 + y.Month) - (x.Year * 12 + x.Month))
            Case "d" : Return CLng((y.Date - x.Date).TotalDays)
            Case "w" : Return CLng((y.Date.AddDays(-CInt(y.DayOfWeek)) - x.Date.AddDays(-CInt(x.DayOfWeek))).TotalDays / 7)
            Case "h" : Return CLng(Math.Floor((y.Ticks \ TimeSpan.TicksPerHour) - (x.Ticks \ TimeSpan.TicksPerHour)))
            Case "n" : Return CLng((y.Ticks \ TimeSpan.TicksPerMinute) - (x.Ticks \ TimeSpan.TicksPerMinute))
            Case "s" : Return CLng((y.Ticks \ TimeSpan.TicksPerSecond) - (x.Ticks \ TimeSpan.TicksPerSecond))
            Case Else : Return CLng((y - x).TotalMilliseconds)
        End Select
    End Function

    Public Function DateAdd(p As Object, n As Object, v As Object, isTime As Boolean) As Object
        If IsNull(n) OrElse IsNull(v) Then Return DBNull.Value
        Dim d = ParseDate(If(isTime, "1900-01-01 " & ToText(v), v)).Value
        Dim k = CInt(Math.Truncate(CDbl(ToNum(n))))
        Select Case Part(p)
            Case "y" : d = d.AddYears(k)
            Case "q" : d = d.AddMonths(3 * k)
            Case "m" : d = d.AddMonths(k)
            Case "d" : d = d.AddDays(k)
            Case "w" : d = d.AddDays(7 * k)
            Case "h" : d = d.AddHours(k)
            Case "n" : d = d.AddMinutes(k)
            Case "s" : d = d.AddSeconds(k)
            Case Else : d = d.AddMilliseconds(k)
        End Select
        If isTime Then Return d.ToString("HH:mm:ss.fff", Inv) & "0000"
        Return d.ToString(DtFormat, Inv)
    End Function

    ''' <summary>T-SQL SUBSTRING with its handling of start positions below 1.</summary>
    Public Function SubStr(s As String, start As Long, len As Long) As String
        If len < 0 Then Throw New SqlError("Invalid length parameter passed to the substring function.")
        Dim a = Math.Max(1L, start), b = Math.Min(CLng(s.Length) + 1, start + len)
        If b <= a Then Return ""
        Return s.Substring(CInt(a - 1), CInt(b - a))
    End Function

    Public Function TPlus(a As Object, b As Object) As Object
        If IsNull(a) OrElse IsNull(b) Then Return DBNull.Value
        If TypeOf a Is String AndAlso TypeOf b Is String Then Return CStr(a) & CStr(b)
        If IsNum(a) AndAlso IsNum(b) Then
            If TypeOf a Is Long AndAlso TypeOf b Is Long Then Return CLng(a) + CLng(b)
            Return CDbl(a) + CDbl(b)
        End If
        If TypeOf a Is Byte() OrElse TypeOf b Is Byte() Then Return ToText(a) & ToText(b)
        If IsNormDate(a) AndAlso IsNum(b) Then Return ParseDate(a).Value.AddDays(CDbl(b)).ToString(DtFormat, Inv)
        ' When a side is text that is not a number, the conversion error is caught and both sides
        ' are joined as text. So 'abc' + 1 gives 'abc1' here, where SQL Server raises a conversion
        ' error.
        Try
            Return TPlus(ToNum(a), ToNum(b))
        Catch ex As SqlError
            Return ToText(a) & ToText(b)
        End Try
    End Function

    Sub Reg(c As SqliteConnection, name As String, f As Func(Of Object(), Object), Optional det As Boolean = True)
        c.CreateFunction(Of Object)(name, Function(a As Object())
                                              For i = 0 To a.Length - 1
                                                  If a(i) Is Nothing Then a(i) = DBNull.Value
                                              Next
                                              Dim r = f(a)
                                              Return If(r Is Nothing, DBNull.Value, ToDb(r))
                                          End Function, det)
    End Sub

    Function NullIn(a As Object()) As Boolean
        For Each x In a
            If IsNull(x) Then Return True
        Next
        Return False
    End Function

    ''' <summary>Registers the T-SQL built-ins on a connection (scalar user functions go through udf).</summary>
    Public Sub Register(c As SqliteConnection, udf As Func(Of Object(), Object))
        Reg(c, "getdate", Function(a) DateTime.Now.ToString(DtFormat, Inv), False)
        Reg(c, "getutcdate", Function(a) DateTime.UtcNow.ToString(DtFormat, Inv), False)
        Reg(c, "todt", Function(a) DateText(a(0)))
        Reg(c, "tnum", Function(a) If(TypeOf a(0) Is String, ToNum(a(0)), a(0)))
        Reg(c, "tplus", Function(a) TPlus(a(0), a(1)))
        Reg(c, "tconvert", Function(a) TConvert(CStr(a(0)), a(1), If(IsNull(a(2)), 0, CInt(ToNum(a(2)))), CStr(a(3))))
        Reg(c, "datediff", Function(a) DateDiff(a(0), a(1), a(2)))
        Reg(c, "dateadd", Function(a) DateAdd(a(0), a(1), a(2), CLng(a(3)) = 1))
        Reg(c, "tyear", Function(a) If(IsNull(a(0)), DBNull.Value, CObj(CLng(ParseDate(a(0)).Value.Year))))
        Reg(c, "tmonth", Function(a) If(IsNull(a(0)), DBNull.Value, CObj(CLng(ParseDate(a(0)).Value.Month))))
        Reg(c, "tday", Function(a) If(IsNull(a(0)), DBNull.Value, CObj(CLng(ParseDate(a(0)).Value.Day))))
        Reg(c, "tlen", Function(a) If(IsNull(a(0)), DBNull.Value, CObj(CLng(ToText(a(0)).TrimEnd(" "c).Length))))
        Reg(c, "tleft", Function(a) If(NullIn(a), Nothing, Left(ToText(a(0)), Math.Max(0, CInt(ToNum(a(1)))))))
        Reg(c, "tright", Function(a) If(NullIn(a), Nothing, Right(ToText(a(0)), Math.Max(0, CInt(ToNum(a(1)))))))
        Reg(c, "tsubstring", Function(a) If(NullIn(a), Nothing, SubStr(ToText(a(0)), CLng(ToNum(a(1))), CLng(ToNum(a(2))))))
        Reg(c, "tcharindex", Function(a)
                                 If NullIn(a) Then Return Nothing
                                 Dim st = If(a.Length > 2, Math.Max(1, CInt(ToNum(a(2)))), 1)
                                 Dim s = ToText(a(1))
                                 If st > s.Length Then Return 0L
                                 Return CLng(s.IndexOf(ToText(a(0)), st - 1, StringComparison.OrdinalIgnoreCase) + 1)
                             End Function)
        Reg(c, "treplace", Function(a) If(NullIn(a), Nothing, If(ToText(a(1)) = "", ToText(a(0)), ToText(a(0)).Replace(ToText(a(1)), ToText(a(2)), StringComparison.OrdinalIgnoreCase))))
        Reg(c, "floor", Function(a) If(NullIn(a), Nothing, If(TypeOf a(0) Is Long, a(0), CObj(Math.Floor(CDbl(ToNum(a(0))))))))
        Reg(c, "ceiling", Function(a) If(NullIn(a), Nothing, If(TypeOf a(0) Is Long, a(0), CObj(Math.Ceiling(CDbl(ToNum(a(0))))))))
        ' A third argument is ignored, so rounding always goes away from zero. In SQL Server a
        ' non-zero third argument makes ROUND truncate instead.
        Reg(c, "tround", Function(a) If(NullIn(a), Nothing, If(TypeOf a(0) Is Long AndAlso CLng(ToNum(a(1))) >= 0, a(0), CObj(Math.Round(CDbl(ToNum(a(0))), CInt(ToNum(a(1))), MidpointRounding.AwayFromZero)))))
        Reg(c, "newid", Function(a) Guid.NewGuid().ToString().ToUpperInvariant(), False)
        Reg(c, "udf", udf, False)
    End Sub
End Module

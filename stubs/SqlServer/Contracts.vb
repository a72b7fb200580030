' Stand-in for SQL Server (stubs/SqlServer): the values that pass between the TDS layer (Tds.vb)
' and the T-SQL engine (Engine*.vb), which keeps the data in SQLite.

''' <summary>A parameter of an RPC call (sp_executesql or a stored procedure).</summary>
Public Class SqlParam
    ''' <summary>Name as sent, with the leading @ (may be empty for positional values).</summary>
    Public Name As String
    ''' <summary>DBNull.Value, String, Integer, Long, Boolean, Double, Decimal, DateTime or Byte().</summary>
    Public Value As Object
    ''' <summary>The T-SQL type as declared by the client, e.g. "nvarchar(4000)", "int", "datetime".</summary>
    Public TypeName As String
End Class

''' <summary>How a result column goes over the wire.</summary>
Public Enum ColKind
    Int
    BigInt
    Bit
    Float
    [Decimal]
    DateTime
    NVarChar
    VarBinary
End Enum

Public Class ResultColumn
    Public Name As String
    Public Kind As ColKind
    Public Sub New(name As String, kind As ColKind)
        Me.Name = name
        Me.Kind = kind
    End Sub
End Class

''' <summary>
''' One item of a batch's answer, in order: a result set (Columns and Rows, RowCount = rows),
''' a plain row count of INSERT/UPDATE/DELETE (Columns Nothing), or an error (ErrorMessage set;
''' the batch stops there).
''' Row values: DBNull.Value, Integer, Long, Boolean, Double, Decimal, DateTime, String or Byte().
''' </summary>
Public Class ResultItem
    Public Columns As List(Of ResultColumn)
    Public Rows As List(Of Object())
    Public RowCount As Long = -1
    Public ErrorMessage As String
    Public ErrorNumber As Integer = 50000
End Class

' Stand-in for SQL Server (stubs/SqlServer): a small server that speaks TDS to SqlClient on
' 127.0.0.1 and keeps the data in a SQLite file.
' Usage: SqlServer <dbfile> [port=1433] [sqlfile ...]; a new <dbfile> is first loaded from the
' sqlfiles, each split into batches on lines that are just GO.
Imports System.Runtime.InteropServices
Imports System.Threading

Module Program
    Function Main(args As String()) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: SqlServer <dbfile> [port=1433] [sqlfile ...]")
            Return 2
        End If
        Dim dbPath = Path.GetFullPath(args(0))
        Dim port = If(args.Length > 1, Integer.Parse(args(1)), 1433)
        If Not File.Exists(dbPath) AndAlso Not Load(dbPath, args.Skip(2)) Then
            File.Delete(dbPath)
            Return 1
        End If
        Dim server As New TdsServer(dbPath, port)
        server.Start()
        Console.WriteLine("listening on 127.0.0.1:" & port)
        Using stopped As New ManualResetEventSlim()
            AddHandler Console.CancelKeyPress, Sub(o, e)
                                                   e.Cancel = True
                                                   stopped.Set()
                                               End Sub
            Using PosixSignalRegistration.Create(PosixSignal.SIGTERM, Sub(c)
                                                                          c.Cancel = True
                                                                          stopped.Set()
                                                                      End Sub)
                stopped.Wait()
            End Using
        End Using
        server.Stop()
        Return 0
    End Function

    ''' <summary>Creates the database and runs each file's batches; False after the first error.</summary>
    Private Function Load(dbPath As String, files As IEnumerable(Of String)) As Boolean
        Dim session As New EngineSession(dbPath)
        Try
            For Each f In files
                For Each piece In SplitBatches(File.ReadAllText(f))
                    Dim firstLine = piece.Split(ControlChars.Lf).Select(Function(l) l.Trim()).First(Function(l) l <> "")
                    Dim failure As String = Nothing
                    Try
                        failure = session.ExecuteBatch(piece, New List(Of SqlParam)).Where(Function(i) i.ErrorMessage IsNot Nothing).Select(Function(i) i.ErrorMessage).FirstOrDefault()
                    Catch ex As Exception
                        failure = ex.Message
                    End Try
                    If failure IsNot Nothing Then
                        Console.Error.WriteLine(f & ": error in batch starting """ & firstLine & """: " & failure)
                        Return False
                    End If
                Next
            Next
            Return True
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return False
        Finally
            session.Close()
        End Try
    End Function

    ''' <summary>The batches of a script: the text between lines that are just GO.</summary>
    Private Function SplitBatches(text As String) As List(Of String)
        Dim pieces As New List(Of String)
        Dim current As New StringBuilder()
        For Each line In text.Replace(vbCr, "").Split(ControlChars.Lf).Concat({"GO"})
            If line.Trim().Equals("GO", StringComparison.OrdinalIgnoreCase) Then
                If current.ToString().Trim() <> "" Then pieces.Add(current.ToString())
                current.Clear()
            Else
                current.Append(line).Append(ControlChars.Lf)
            End If
        Next
        Return pieces
    End Function
End Module

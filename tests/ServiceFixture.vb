Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Net
Imports System.Text
Imports System.Web.Script.Serialization

''' <summary>
''' Starts the program as the README's start command does (start.sh), on a new database, and
''' gives the tests SQL access to that database and HTTP access to the web methods.
''' </summary>
Public Class ServiceFixture
    Implements IDisposable

    Public Const WebPort As Integer = 18080
    Public ReadOnly Root As String
    Public ReadOnly ConnectionString As String
    Private ReadOnly Host As Process
    Private ReadOnly Output As New StringBuilder
    Private ReadOnly Json As New JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}

    Public Sub New()
        Root = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(Root, "start.sh"))
            Root = Path.GetDirectoryName(Root.TrimEnd("/"c))
        Loop
        Dim config = XDocument.Load(Path.Combine(Root, "src", "Web.config"))
        ConnectionString = config.Descendants("add").First(Function(e) e.@name = "conStr").@connectionString

        Dim start As New ProcessStartInfo("bash", Path.Combine(Root, "start.sh")) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        start.EnvironmentVariables("DB_FILE") = Path.Combine(Path.GetTempPath(), "traccs-test-" & Guid.NewGuid.ToString("N") & ".db")
        start.EnvironmentVariables("WEB_PORT") = WebPort.ToString
        start.EnvironmentVariables("FCGI_PORT") = "19080"
        Host = Process.Start(start)
        AddHandler Host.OutputDataReceived, AddressOf Collect
        AddHandler Host.ErrorDataReceived, AddressOf Collect
        Host.BeginOutputReadLine()
        Host.BeginErrorReadLine()

        ' Until the deadline, a failed call (no answer yet, or nginx's 502 before fastcgi listens) is waited out;
        ' a fixture that fails stops what it started, since xunit calls no Dispose then.
        Dim until = DateTime.Now.AddMinutes(8)
        Do
            Dim failure As String = Nothing
            If Host.HasExited Then failure = "start.sh ended: "
            If DateTime.Now > until Then failure = "The service did not start: "
            If failure IsNot Nothing Then
                Dispose()
                Throw New Exception(failure & Output.ToString)
            End If
            Threading.Thread.Sleep(1000)
            Try
                If CStr([Call]("Web_service_VersionNo", New Dictionary(Of String, Object))) <> "" Then Exit Do
            Catch ex As Exception
            End Try
        Loop
    End Sub

    Private Sub Collect(sender As Object, e As DataReceivedEventArgs)
        SyncLock Output
            Output.AppendLine(e.Data)
        End SyncLock
    End Sub

    ''' <summary>Runs a statement with parameters @p0, @p1, ... and returns the first value of its first row.</summary>
    Public Function Sql(statement As String, ParamArray values() As Object) As Object
        Using conn As New SqlConnection(ConnectionString), cmd As New SqlCommand(statement, conn)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            conn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Calls a web method with JSON as the app does and returns its "d".</summary>
    Public Function [Call](method As String, args As Object, Optional cookies As CookieContainer = Nothing) As Object
        Dim request = CType(WebRequest.Create("http://127.0.0.1:" & WebPort & "/TimeSheet.asmx/" & method), HttpWebRequest)
        request.Method = "POST"
        request.ContentType = "application/json; charset=utf-8"
        request.CookieContainer = If(cookies, New CookieContainer)
        request.Timeout = 120000
        Dim body = Encoding.UTF8.GetBytes(Json.Serialize(args))
        Using s = request.GetRequestStream()
            s.Write(body, 0, body.Length)
        End Using
        Try
            Using response = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
                Return Json.DeserializeObject(reader.ReadToEnd())("d")
            End Using
        Catch ex As WebException When ex.Response IsNot Nothing
            Using reader As New StreamReader(ex.Response.GetResponseStream())
                Throw New Exception(method & " failed: " & reader.ReadToEnd(), ex)
            End Using
        End Try
    End Function

    ''' <summary>Fetches a path of the site.</summary>
    Public Function GetPage(path As String) As String
        Using client As New WebClient
            Return client.DownloadString("http://127.0.0.1:" & WebPort & path)
        End Using
    End Function

    ''' <summary>
    ''' Puts in an active user with a staff record and signs in through Login_User; returns the
    ''' "User$token$" prefix that tokened methods take.
    ''' </summary>
    Public Function SignIn(user As String, Optional staffCode As String = Nothing) As String
        staffCode = If(staffCode, user.ToUpper)
        If CInt(Sql("SELECT COUNT(*) FROM UserInfo WHERE Name = @p0", user)) = 0 Then
            Sql("INSERT INTO UserInfo (Name, Password, StaffCode, MobileFutureLimit) VALUES (@p0, 'pass', @p1, 30)", user, staffCode)
            Sql("INSERT INTO Staff (AccountNo) VALUES (@p0)", staffCode)
        End If
        Dim info = [Call]("Login_User", New With {.User = user, .Password = "pass"})
        Assert.True(info("Login"))
        Return user & "$" & CStr(info("Security_Token")).Substring(3) & "$"
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("kill", "-TERM " & Host.Id).WaitForExit()
        Host.WaitForExit(30000)
    End Sub
End Class

<CollectionDefinition("service")>
Public Class ServiceCollection
    Implements ICollectionFixture(Of ServiceFixture)
End Class

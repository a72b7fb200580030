Imports System.Data.SqlClient
Imports XnaFan.ImageComparison

Partial Public Class DAL_Roster
    ''' <summary>
    ''' Signs in the active user whose staff PIN is PinCode, as Login_User does; no match gives Login = False.
    ''' </summary>
    Public Function Login_Staff_PinCode(ByVal PinCode As String) As UserInfo
        Return Login_Where("select u.Name from UserInfo u inner join Staff s on u.StaffCode=s.AccountNo where s.PinCode=@v", PinCode, "Login_Staff_PinCode")
    End Function

    ''' <summary>
    ''' As Login_Staff_PinCode, for a staff member with a job in progress: an eziTracker_Log row of one
    ''' of their shifts that is started and not ended.
    ''' </summary>
    Public Function Login_PinCode_With_Processing_Job(ByVal PinCode As String) As UserInfo
        Return Login_Where("select u.Name from UserInfo u inner join Staff s on u.StaffCode=s.AccountNo where s.PinCode=@v and exists (" &
            "select 1 from eziTracker_Log e inner join Roster r on e.JobNo=r.RecordNo" &
            " where r.[Carer Code]=s.AccountNo and e.[DateTime] is not null and e.LODateTime is null)", PinCode, "Login_PinCode_With_Processing_Job")
    End Function

    ''' <summary>
    ''' Signs in the active user whose staff e-mail (PhoneFaxOther '&lt;EMAIL&gt;') is email; the app has
    ''' already checked the person with Microsoft.
    ''' </summary>
    Public Function Login_user_with_Microsoft(ByVal email As String) As UserInfo
        Return Login_Where("select u.Name from UserInfo u inner join Staff s on u.StaffCode=s.AccountNo inner join PhoneFaxOther p on s.UniqueID=p.PersonID" &
            " where p.Type='<EMAIL>' and upper(p.Detail)=@v", If(email, "").Trim.ToUpper, "Login_user_with_Microsoft")
    End Function

    ''' <summary>
    ''' Fontra is User$token$Name: signs Name in when Signature matches the one Save_User_Signature stored.
    ''' Nothing when the token is rejected.
    ''' </summary>
    Public Function Login_User_Signature(ByVal Signature As Byte(), ByVal Fontra As String) As UserInfo
        Dim token As Security_Token = Check_Security_Token(Fontra)
        If Not Authenticate_Security_Token(token.User, token.p) Then Return Nothing
        If Signature_Matches(Signature, "select Signature from UserInfo where Name=@v", token.Parameter_Value) Then
            Return Login_Where("select Name from UserInfo where Name=@v", token.Parameter_Value, "Login_User_Signature")
        End If
        Return New UserInfo
    End Function

    ''' <summary>
    ''' AccountNo is User$token$AccountNo: True when Pin is the recipient's PinCode.
    ''' </summary>
    Public Function Login_Receipient_Pin(ByVal Pin As String, ByVal AccountNo As String) As Boolean
        Dim token As Security_Token = Check_Security_Token(AccountNo)
        If Not Authenticate_Security_Token(token.User, token.p) Then Return False
        Try
            SqlStmt = "select count(*) from Recipients where AccountNo=@AccountNo and PinCode=@Pin and PinCode<>''"
            Using SqlConn As SqlConnection = GetConnection()
                Using SqlCmd As New SqlCommand(SqlStmt, SqlConn)
                    SqlCmd.Parameters.AddWithValue("@AccountNo", token.Parameter_Value)
                    SqlCmd.Parameters.AddWithValue("@Pin", If(Pin, ""))
                    SqlConn.Open()
                    Return SqlCmd.ExecuteScalar() > 0
                End Using
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Login_Receipient_Pin", "User:" & token.User & vbNewLine & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' AccountNo is User$token$AccountNo: stores Signature as the recipient's, as Save_User_Signature does for users.
    ''' </summary>
    Public Function Save_Receipient_Signature(ByVal Signature As Byte(), ByVal AccountNo As String) As Boolean
        Dim token As Security_Token = Check_Security_Token(AccountNo)
        If Not Authenticate_Security_Token(token.User, token.p) Then Return False
        Try
            SqlStmt = "Update Recipients set Signature=@img where AccountNo=@AccountNo"
            Using MyCON As SqlConnection = GetConnection()
                Using MyCMD As New SqlCommand(SqlStmt, MyCON)
                    MyCON.Open()
                    MyCMD.Parameters.AddWithValue("@img", Signature)
                    MyCMD.Parameters.AddWithValue("@AccountNo", token.Parameter_Value)
                    Return MyCMD.ExecuteNonQuery > 0
                End Using
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Save_Receipient_Signature", "User:" & token.User & vbNewLine & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' AccountNo is User$token$AccountNo: when Signature matches the recipient's stored one, puts it on
    ''' the shift RecordNo (Save_Roster_Signature) and answers True.
    ''' </summary>
    Public Function Login_Receipient_Signature(ByVal Signature As Byte(), ByVal AccountNo As String, ByVal RecordNo As String) As Boolean
        Dim token As Security_Token = Check_Security_Token(AccountNo)
        If Not Authenticate_Security_Token(token.User, token.p) Then Return False
        If Not Signature_Matches(Signature, "select Signature from Recipients where AccountNo=@v", token.Parameter_Value) Then Return False
        Return Save_Roster_Signature(Signature, RecordNo)
    End Function

    ''' <summary>
    ''' Signs in, as Login_User does, the active user among those that NameStmt (with @v = Value) names;
    ''' Login = False when none or Value is blank.
    ''' </summary>
    Private Function Login_Where(NameStmt As String, Value As String, Caller As String) As UserInfo
        Dim UserDetail As UserInfo = New UserInfo
        If Trim(If(Value, "")) = "" Then Return UserDetail
        Try
            Using SqlConn As SqlConnection = GetConnection()
                SqlConn.Open()
                Dim Names As New List(Of String)
                Using SqlCmd As New SqlCommand(NameStmt, SqlConn)
                    SqlCmd.Parameters.AddWithValue("@v", If(Value, ""))
                    Using DRead As SqlDataReader = SqlCmd.ExecuteReader
                        Do While DRead.Read
                            Names.Add(NullToStr(DRead("Name")))
                        Loop
                    End Using
                End Using
                For Each Name As String In Names
                    Using SqlCmd As New SqlCommand(Login_Select, SqlConn)
                        SqlCmd.Parameters.AddWithValue("@user", Name.ToUpper)
                        Dim DRead As SqlDataReader = SqlCmd.ExecuteReader
                        If DRead.Read Then
                            Login_Fill(DRead, UserDetail, Name)
                            Exit For
                        End If
                        DRead.Close()
                    End Using
                Next
            End Using
        Catch ex As Exception
            UserDetail.Login = False
            gen_seting.Error_Log("Time  & Attendance", "DAL_Roster", Caller, "Value:" & Value & vbNewLine & ex.ToString)
        End Try
        Return UserDetail
    End Function

    ''' <summary>
    ''' True when Signature and the image Stmt reads (with @v = Value) are drawings of the same
    ''' signature: under a quarter of their pixels differ.
    ''' </summary>
    Private Function Signature_Matches(Signature As Byte(), Stmt As String, Value As String) As Boolean
        Try
            Dim Stored As Object
            Using SqlConn As SqlConnection = GetConnection()
                Using SqlCmd As New SqlCommand(Stmt, SqlConn)
                    SqlCmd.Parameters.AddWithValue("@v", If(Value, ""))
                    SqlConn.Open()
                    Stored = SqlCmd.ExecuteScalar()
                End Using
            End Using
            If IsNothing(Signature) OrElse Signature.Length = 0 OrElse IsDBNull(Stored) OrElse IsNothing(Stored) OrElse Stored.Length = 0 Then Return False
            Using Given = byteArrayToImage(Signature), Kept = byteArrayToImage(Stored)
                Return Kept.PercentageDifference(Given, 32) < 0.25
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Signature_Matches", "Value:" & Value & vbNewLine & ex.ToString)
            Return False
        End Try
    End Function
End Class

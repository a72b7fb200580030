Imports System.Data.SqlClient
Imports System
Imports System.Web
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports System.Web.Script.Serialization

Partial Public Class DAL_Roster

    ''' <summary>
    ''' Holds the same List(Of String) object as Application("Sessions") while Login_Fill edits it
    ''' under the application lock; it is not read anywhere else here.
    ''' </summary>
    Dim lst_active_users As List(Of String)

    ''' <summary>
    ''' Runs SqlStmt as given, with no parameters, on a new connection. It returns True when
    ''' ExecuteNonQuery completes and False after logging the statement and exception, so callers
    ''' only learn success or failure, not the affected row count.
    ''' </summary>
    Public Function Execute_command(SqlStmt As String) As Boolean
        Try
            Using SqlConn As SqlConnection = GetConnection()
                Using SqlCmd As New SqlCommand(SqlStmt, SqlConn)
                    SqlConn.Open()
                    SqlCmd.ExecuteNonQuery()
                End Using
                SqlConn.Close()
                SqlConn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time  & Attendance", "DAL_Roster", "Make_Db_Updates", SqlStmt & vbNewLine & ex.ToString)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' The StaffCode argument arrives as a "$"-separated token, not a bare code. Only after the
    ''' user and key in it match Userinfo is StaffCode replaced by the token's third part, which is
    ''' then passed to sp_Register_MTA_Device with the device fields.
    ''' </summary>
    Public Function Register_Device(StaffCode As String, DeviceToken As String, DeviceName As String, DeviceType As String) As Boolean
        Dim SecurityToken As Security_Token = Nothing
        SecurityToken = Check_Security_Token(StaffCode)
        ' Check_Security_Token never returns Nothing, so a malformed token reaches here with empty
        ' User and p and fails the lookup instead of throwing.
        If Authenticate_Security_Token(SecurityToken.User, SecurityToken.p) Then
            StaffCode = SecurityToken.Parameter_Value
        Else
            Return False
        End If
        Try
            SqlStmt = "sp_Register_MTA_Device"
            Using SqlConn As SqlConnection = GetConnection()
                Using SqlCmd As New SqlCommand(SqlStmt, SqlConn)
                    SqlConn.Open()
                    SqlCmd.CommandType = CommandType.StoredProcedure
                    SqlCmd.Parameters.AddWithValue("@StaffCode", StaffCode)
                    SqlCmd.Parameters.AddWithValue("@DeviceToken", DeviceToken)
                    SqlCmd.Parameters.AddWithValue("@DeviceName", DeviceName)
                    SqlCmd.Parameters.AddWithValue("@DeviceType", DeviceType)
                    SqlCmd.ExecuteNonQuery()
                End Using
                SqlConn.Close()
                SqlConn.Dispose()
            End Using
            Return True
        Catch ex As Exception
            gen_seting.Error_Log("Time  & Attendance", "DAL_Roster", "Register_Device", SqlStmt & vbNewLine & ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Every per-user flag is wrapped in isnull with a default, so Login_Fill gets a value for each
    ''' column. Registration values come from scalar subqueries, which fail if that table has more
    ''' than one row. The end-date test compares yyyy/mm/dd strings (style 111), so text order
    ''' matches date order, and a null enddate counts as 2099/01/01, meaning the account never
    ''' expires.
    ''' </summary>
    Private Const Login_Select As String = "Select RecNum as UserId, Name,Password,staffcode,TimeSheet,Recipients,isnull(TMMode,0) as TMMode " &
            ",isnull(RecipientDocFolder,'') as RecipientDocFolder,isnull(TAMode,0) as TAMode,isnull(AllowSetTime,0) as AllowSetTime,isnull(MobileFutureLimit,0) as MobileFutureLimit" &
            ",isnull(AllowPicUpload,0) as AllowPicUpload,isnull((select valtanex4 from registration),'') as valtanex4" &
            ",isnull((select StaffLocationUpdateInterval from registration),5) as StaffLocationUpdateInterval" & _
            ",isnull(MobileIncident,0) as MobileIncident,isnull((select mobilegeocodelimit from registration),1) as mobilegeocodelimit" & _
            ",isnull(Apply_Goe_Location_Setting,0) as Apply_Goe_Location_Setting,isnull(userSessionLimit,10) as userSessionLimit" & _
            ",isnull(Enable_Shift_End_Alarm,0) as Enable_Shift_End_Alarm" & _
            ",isnull(CheckAlertInterval,5) as CheckAlertInterval,( select isnull([ShowClientPhoneInApp],0) from  Registration) as ShowClientPhoneInApp" & _
            ",isnull(RosterRequested,0) as RosterRequested ,isnull(EnableRosterDelivery,0) as EnableRosterDelivery ,( select isnull([MinimumInternetSpeedForOnline],10) from  Registration) as MinimumInternetSpeedForOnline" & _
            ",isnull(AllowLeaveEntry,0) as AllowLeaveEntry ,( select isnull(GeolocateEnabled,0) from  Registration) as GeolocateEnabled " & _
            ",isnull(AllowViewBookings,0) as AllowViewBookings ,isnull(EnableViewNoteCases,0) as EnableViewNoteCases " & _
            ",isnull(MTAAutRefreshOnLogin,0) as MTAAutRefreshOnLogin " & _
            ",isnull(Enable_Shift_Start_Alarm,0) as Enable_Shift_Start_Alarm " & _
            ",isnull(AllowMTASaveUserPass,1) as AllowMTASaveUserPass " & _
            " From userinfo where  upper(name)=@user and convert(varchar,isnull(enddate,'2099/01/01'),111) >= convert(varchar,getDate(),111)"
    ''' <summary>
    ''' Looks the user up by upper-cased name among accounts whose end date is today or later. On a
    ''' password match, Login_Fill completes the result. On a mismatch it sets Login to False. When
    ''' no row is found, Login is left as the new UserInfo set it.
    ''' </summary>
    Public Function Login_User(User As String, Password As String) As UserInfo
        Dim UserDetail As UserInfo = New UserInfo

        Try
            SqlStmt = Login_Select


            Using SqlConn As SqlConnection = GetConnection()
                Using SqlCmd As New SqlCommand(SqlStmt, SqlConn)
                    ' Upper-casing here pairs with upper(name) in Login_Select, making the name
                    ' match case-insensitive on both sides.
                    SqlCmd.Parameters.AddWithValue("@user", User.ToUpper)
                    SqlConn.Open()
                    Dim DRead As SqlDataReader
                    DRead = SqlCmd.ExecuteReader
                    If DRead.Read Then
                        ' Two forms of the stored password are accepted, both without regard to
                        ' case: its decrypted value, or the raw column text. For example, typing
                        ' "secret" matches a stored value that decrypts to "SECRET". Because Or
                        ' does not short-circuit, DecryptValue runs even when the raw comparison
                        ' would succeed.
                        If DecryptValue(DRead("Password")).ToUpper = Password.ToUpper Or _
                           DRead("Password").ToString.ToUpper = Password.ToUpper Then
                            ' Login_Fill closes DRead before it touches Application state, so the
                            ' reader is not held open during the session bookkeeping.
                            Login_Fill(DRead, UserDetail, User)

                        Else
                            UserDetail.Login = False
                        End If
                    End If
                End Using
                SqlConn.Close()
                SqlConn.Dispose()
            End Using
        Catch ex As Exception
            UserDetail.Login = False
            gen_seting.Error_Log("Time  & Attendance", "DAL_Roster", "Login_User", "User:User:" & User & vbNewLine & ex.ToString)
            Return UserDetail
        End Try
        Return UserDetail
    End Function
    ''' <summary>
    ''' Fills UserDetail for a signed-in user from a row read with Login_Select: settings, a new
    ''' Security_Token and the user in Application("Sessions")/("visitors_online"). Closes DRead.
    ''' </summary>
    Private Sub Login_Fill(DRead As SqlDataReader, UserDetail As UserInfo, User As String)
        UserDetail.Login = True
        UserDetail.Receipient = NullToStr(DRead("Recipients"), False, False, 0, "0")
        UserDetail.Staffcode = NullToStr(DRead("Staffcode"), False, False, 0, "")
        UserDetail.TimeSheet = NullToStr(DRead("TimeSheet"), False, False, 0, "0")
        UserDetail.UserId = NullToStr(DRead("UserId"), False, False, 0, "0")
        UserDetail.UserName = NullToStr(DRead("Name"), False, False, 0, "0")
        ' Fixed text is put in front of the stored password column before it goes back in
        ' UserDetail.
        UserDetail.Password = "G7Xt" & NullToStr(DRead("Password"), False, False, 0, "0")
        UserDetail.TMMode = DRead("TMMode").ToString
        UserDetail.RecipientDocFolder = DRead("RecipientDocFolder").ToString
        UserDetail.TAMode = DRead("TAMode").ToString
        UserDetail.AllowSetTime = DRead("AllowSetTime").ToString
        UserDetail.MobileFutureLimit = DRead("MobileFutureLimit")
        UserDetail.AllowPicUpload = DRead("AllowPicUpload")
        UserDetail.StaffLocationUpdateInterval = DRead("StaffLocationUpdateInterval")
        UserDetail.MobileIncident = DRead("MobileIncident")
        UserDetail.mobilegeocodelimit = DRead("mobilegeocodelimit")
        UserDetail.Apply_Goe_Location_Setting = DRead("Apply_Goe_Location_Setting")
        UserDetail.UserSessionLimit = NullToStr(DRead("UserSessionLimit"), False, False, 0, "10")
        UserDetail.Enable_Shift_End_Alarm = NullToStr(DRead("Enable_Shift_End_Alarm"), False, False, 0, "0")
        UserDetail.ShowClientPhoneInApp = NullToStr(DRead("ShowClientPhoneInApp"), False, False, 0, "0")
        UserDetail.CheckAlertInterval = NullToStr(DRead("CheckAlertInterval"), False, False, 0, "5")
        UserDetail.RosterRequested = NullToStr(DRead("RosterRequested"), False, False, 0, "0")
        UserDetail.EnableRosterDelivery = NullToStr(DRead("EnableRosterDelivery"), False, False, 0, "0")
        UserDetail.MinimumInternetSpeedForOnline = NullToStr(DRead("MinimumInternetSpeedForOnline"), False, False, 0, "10")
        UserDetail.AllowLeaveEntry = NullToStr(DRead("AllowLeaveEntry"), False, False, 0, "0")
        UserDetail.GeolocateEnabled = NullToStr(DRead("GeolocateEnabled"), False, False, 0, "0")
        UserDetail.AllowViewBookings = NullToStr(DRead("AllowViewBookings"), False, False, 0, "0")
        UserDetail.EnableViewNoteCases = NullToStr(DRead("EnableViewNoteCases"), False, False, 0, "0")
        UserDetail.MTAAutRefreshOnLogin = NullToStr(DRead("MTAAutRefreshOnLogin"), False, False, 0, "0")
        UserDetail.Enable_Shift_Start_Alarm = NullToStr(DRead("Enable_Shift_Start_Alarm"), False, False, 0, "0")
        UserDetail.AllowMTASaveUserPass = NullToStr(DRead("AllowMTASaveUserPass"), False, False, 0, "1")
        ' An empty valtanex4 gives 0. Otherwise the value is decrypted twice and its last three
        ' characters are assigned to Total_No_of_Usrs.
        If DRead("valtanex4") = "" Then
            UserDetail.Total_No_of_Usrs = 0
        Else
            UserDetail.Total_No_of_Usrs = Right(DecryptValue(DecryptValue(DRead("valtanex4"))), 3)
        End If

        If DRead.IsClosed = False Then
            DRead.Close()
        End If
        Dim gen As Random = New Random()
        ' The returned token is three digits followed by the token get_Security_Token saves. For
        ' example, gen.Next() = 58231904 gives "823", followed by the user name and the random
        ' number. Only the part without the three-digit prefix is stored in Userinfo.
        UserDetail.Security_Token = gen.Next().ToString.Substring(1, 3) & get_Security_Token(User)

        ' Lock makes the read, the edit and the write-back of the shared "Sessions" list a single
        ' step for concurrent logins. UnLock at the end releases it.
        System.Web.HttpContext.Current.Application.Lock()
        lst_active_users = System.Web.HttpContext.Current.Application("Sessions")
        Try
            Dim i As Integer = 0
            ' Removes every entry equal to User without regard to case. The index moves forward
            ' only when nothing is removed, so neighbouring duplicates are not skipped. Adding the
            ' upper-cased name afterwards leaves exactly one entry per user.
            Do While (i < lst_active_users.Count)
                If lst_active_users.Item(i).ToUpper = User.ToUpper Then
                    lst_active_users.RemoveAt(i)
                Else
                    i = i + 1
                End If
            Loop
        Catch Err As Exception
        End Try
        lst_active_users.Add(User.ToUpper)
        ' MAKE SURE VISITOR NUMBER DOESN'T GO NEGATIVE
        System.Web.HttpContext.Current.Application("visitors_online") = IIf(lst_active_users.Count < 0, 0, lst_active_users.Count)
        UserDetail.Connected_Users = System.Web.HttpContext.Current.Application("visitors_online")
        System.Web.HttpContext.Current.Application("Sessions") = lst_active_users
        System.Web.HttpContext.Current.Application.UnLock()
    End Sub
    ''' <summary>
    ''' Filters one typed character. Code 8 (backspace) always passes. i_BaseFilter picks the
    ''' allowed set: 1 adds %*!,-_()/\ to digits and letters, 2 is digits and letters, 3 is digits
    ''' and '.', 4 adds '$', 5 adds '%', 6 adds both. s_ExtraChar extends any set, and any other
    ''' filter number rejects everything but backspace.
    ''' </summary>
    Public Function AllowableChar(ByVal s_Char As String, ByVal i_BaseFilter As Integer, Optional ByVal s_ExtraChar As String = "") As Boolean
        If (Asc(s_Char) = 8) Then
            Return True
        End If
        Select Case i_BaseFilter
            Case 1
                ' InStr is 1-based and returns 0 when the text is absent, so > 0 means found. A
                ' multi-character s_Char passes only as a contiguous run, so "AB" passes filter 2
                ' but "BA" does not.
                If InStr("%*!,-_()/\0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz" & s_ExtraChar, s_Char) > 0 Then
                    Return True
                End If
            Case 2
                If InStr("0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz" & s_ExtraChar, s_Char) > 0 Then
                    Return True
                End If
            Case 3
                If InStr("0123456789." & s_ExtraChar, s_Char) > 0 Then
                    Return True
                End If
            Case 4
                If InStr("$0123456789" & s_ExtraChar, s_Char) > 0 Then
                    Return True
                End If
            Case 5
                If InStr("%0123456789" & s_ExtraChar, s_Char) > 0 Then
                    Return True
                End If
            Case 6
                If InStr("%$0123456789" & s_ExtraChar, s_Char) > 0 Then
                    Return True
                End If
        End Select
        Return False
    End Function
    ''' <summary>
    ''' True when a Userinfo row has this name and a password equal to EncryptValue(Pass). Unlike
    ''' Login_User, the password is not compared in upper case and the decrypted form is not
    ''' accepted.
    ''' </summary>
    Public Function AuthenticateUser(ByVal User As String, ByVal Pass As String) As Boolean
        Try
            SqlStmt = "select  name from Userinfo where name=@name and password=@pass"
            Using SqlConn As SqlConnection = GetConnection()
                Using SqlCmd As New SqlCommand(SqlStmt, SqlConn)
                    SqlCmd.Parameters.AddWithValue("@name", User)
                    SqlCmd.Parameters.AddWithValue("@pass", EncryptValue(Pass))
                    SqlConn.Open()
                    If SqlCmd.ExecuteReader.Read Then
                        Return True
                    Else
                        Return False
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' Failures are logged under the label get_Security_Token, not AuthenticateUser.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "get_Security_Token", "User:" & User & vbNewLine & ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds a token from the user name and a cryptographic random number, and saves it in that
    ''' user's Userinfo row through a data adapter. It returns the saved token, and
    ''' Authenticate_Security_Token later checks against that stored value.
    ''' </summary>
    Public Function get_Security_Token(ByVal User As String) As String
        Dim Security_Token As String = ""
        Dim Security_Token_Out As String = ""
        Dim DA As SqlClient.SqlDataAdapter = Nothing
        Try
            Using rnd As New System.Security.Cryptography.RNGCryptoServiceProvider
                ' RandomBytes(3) has four elements, exactly the four bytes ToInt32 reads. Masking
                ' with Integer.MaxValue clears the sign bit, so the number is between 0 and
                ' 2147483647. For example, "USER1" becomes "USER1" followed by that number.
                Dim RandomBytes(3) As Byte
                rnd.GetBytes(RandomBytes)
                Security_Token = User & CStr(BitConverter.ToInt32(RandomBytes, 0) And Integer.MaxValue)
            End Using
            Dim SqlStmt As String
            SqlStmt = "select  Security_Token,name from Userinfo  where name=@name"
            Using SqlConn As SqlConnection = GetConnection()
                SqlConn.Open()
                DA = New SqlDataAdapter(SqlStmt, SqlConn)
                DA.SelectCommand.Parameters.AddWithValue("@name", User)
                DA.UpdateCommand = New SqlCommand( _
                "Update Userinfo set Security_Token=@Security_Token where name=@name", SqlConn)

                DA.UpdateCommand.Parameters.Add("@Security_Token", _
                SqlDbType.VarChar, 50, "security_token")

                ' @name takes the original value of the name column, so the UPDATE finds the row
                ' by the name it was read with.
                With DA.UpdateCommand.Parameters.Add("@name", _
                SqlDbType.VarChar)
                    .SourceColumn = "name"
                    .SourceVersion = DataRowVersion.Original
                End With

                Dim dt As New DataTable
                DA.Fill(dt)
                ' Only the first row read for this name gets the new token. If no row exists,
                ' Rows(0) throws and the catch block handles it.
                dt.Rows(0)("Security_Token") = Security_Token

                ' Update sends the UPDATE only for rows changed since Fill, which here is the
                ' single edited row.
                DA.Update(dt)

                Security_Token_Out = Security_Token
                SqlConn.Close()
                SqlConn.Dispose()
                If IsNothing(DA) = False Then
                    DA.Dispose()
                End If
            End Using

        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "get_Security_Token", "User:" & User & vbNewLine & ex.ToString)
            Return False

        End Try
        Return Security_Token_Out

    End Function
    ''' <summary>
    ''' Splits a token on "$". Part 0 is the user, part 1 the key and part 2 the value the calling
    ''' method needs. For example, "USER1$K9$S001" gives User "USER1", p "K9" and Parameter_Value
    ''' "S001". With fewer than three parts, all fields are empty strings, and parts after the third
    ''' are ignored.
    ''' </summary>
    Public Function Check_Security_Token(token As String) As Security_Token
        Dim myString As String() = token.Split("$")
        Dim Security_token As Security_Token = New Security_Token

        Try
            If myString.Length < 3 Then
                Security_token.User = ""
                Security_token.p = ""
                Security_token.Parameter_Value = ""
                Return Security_token
            Else
                Security_token.User = Trim(myString(0))
                Security_token.p = Trim(myString(1))
                Security_token.Parameter_Value = Trim(myString(2))
                Return Security_token
            End If
        Catch ex As Exception

        End Try
        Return Security_token
    End Function
    ''' <summary>
    ''' Finds the user's row, comparing both name and token in upper case after trimming. When a row
    ''' is found, it then compares the stored token with Security_Token as passed in, not the
    ''' trimmed or upper-cased form.
    ''' </summary>
    Public Function Authenticate_Security_Token(User As String, Security_Token As String) As Boolean
        Try
            SqlStmt = "select  Security_Token from Userinfo(nolock)  where upper(name)=@user and upper(Security_Token)=@token"
            Using SqlConn As SqlConnection = GetConnection()
                Using SqlCmd As New SqlCommand(SqlStmt, SqlConn)
                    SqlCmd.Parameters.AddWithValue("@user", Trim(User.ToUpper))
                    SqlCmd.Parameters.AddWithValue("@token", Trim(Security_Token.ToUpper))
                    SqlConn.Open()
                    Dim DR As SqlDataReader = SqlCmd.ExecuteReader
                    If DR.Read Then
                        If DR(0) = Security_Token Then
                            Return True
                        Else
                            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Authenticate_Security_Token", "Security Token  Rejected, User=" & User.ToUpper)
                            Return False
                        End If
                    Else
                        gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Authenticate_Security_Token", "Security Token  Rejected, User=" & User.ToUpper)
                        Return False
                    End If
                End Using
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Authenticate_Security_Token", "User:" & User & vbNewLine & ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Splits command into records on ";" and each record into fields on "`", with the first field
    ''' as the type letter. It returns False only when that parsing throws, for example an S, C or T
    ''' record with no second field.
    ''' </summary>
    Function Uploads_Updates(command As String, ByVal timestamp As String) As Boolean
        Try
            '   p&tranCount&"`"&RecordNumber&"`"&locCode&"`"&type&"`"&category&"`"&description
            Dim Uploads As String() = command.Split(";")
            For i = 0 To Uploads.Length - 1
                Dim trans As String() = Uploads(i).Split("`")
                Dim type As String = trans(0)
                Select Case type
                    Case "S" ' Roster rec
                        Dim RecordNumber As String = trans(1)
                    Case "C"
                        Dim RecordNumber As String = trans(1)
                    Case "T" 'Travel Rec
                        Dim RecordNumber As String = trans(1)
                    Case "V" 'Travel Rec
                    Case "N" 'Time Booking Rec
                    Case "L" 'Forms Rec
                    Case "P" 'Panic Rec
                End Select
            Next
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Fontra carries the "$" token, and a failed check returns False before any SQL runs. After
    ''' the check passes, command is run as a SQL batch with each "%%" turned into a line break.
    ''' </summary>
    Public Function Make_update(command As String, Fontra As String) As Boolean
        Dim SecurityToken As Security_Token = Nothing
        Dim SqlStmt As String
        Try
            SecurityToken = Check_Security_Token(Fontra)
            If Authenticate_Security_Token(SecurityToken.User, SecurityToken.p) Then
                Fontra = SecurityToken.Parameter_Value
            Else
                Return False
            End If
            ' Clients encode line breaks in command as "%%", and they are restored here before
            ' execution.
            SqlStmt = command.Replace("%%", vbNewLine)
            Using SqlConn As SqlConnection = GetConnection()
                Using SqlCmd As New SqlCommand(SqlStmt, SqlConn)
                    SqlConn.Open()
                    SqlCmd.ExecuteNonQuery()
                    Return True
                End Using
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Make_update", "User:" & SecurityToken.User & vbNewLine & ex.ToString & vbNewLine & command)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Staff_AccountNo is a "$" token whose third part is the account number. The isnull default
    ''' means a missing setting reads as 0, so it returns False. A missing staff row, a failed token
    ''' check or an error also return False.
    ''' </summary>
    Function KMAgainstTravelOnly(Staff_AccountNo As String) As Boolean
        Dim SecurityToken As Security_Token = Nothing
        Try
            SecurityToken = Check_Security_Token(Staff_AccountNo)
            If Authenticate_Security_Token(SecurityToken.User, SecurityToken.p) Then
                Staff_AccountNo = SecurityToken.Parameter_Value
            Else
                Return False
            End If
            SqlStmt = "select isnull(KMAgainstTravelOnly,0) as KMAgainstTravelOnly  from staff where [accountNo]=@accountNo"
            Using SqlConn As SqlConnection = GetConnection()
                Using SqlCmd As New SqlCommand(SqlStmt, SqlConn)
                    SqlCmd.Parameters.AddWithValue("@accountNo", Staff_AccountNo)
                    SqlConn.Open()
                    Dim DR As SqlDataReader = SqlCmd.ExecuteReader
                    If DR.Read Then
                        ' DR(0) holds 0 or 1 from the query and is converted implicitly to the
                        ' Boolean result.
                        Return DR(0)
                    Else
                        Return False
                    End If
                End Using
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "KMAgainstTravelOnly", "User:" & SecurityToken.User & vbNewLine & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' RecordNo is a "$" token whose third part is the Roster RecordNo. It returns Nothing when the
    ''' token fails or the query throws. When no Roster row matches, it returns an empty TravelInfo.
    ''' </summary>
    Public Function getTravelInfo(RecordNo As String) As TravelInfo
        Dim SecurityToken As Security_Token = Nothing
        SecurityToken = Check_Security_Token(RecordNo)
        If Authenticate_Security_Token(SecurityToken.User, SecurityToken.p) Then
            RecordNo = SecurityToken.Parameter_Value
        Else
            Return Nothing
        End If
        Dim TravelDetail As New TravelInfo

        Try
            ' isnull gives a 0 or empty-text default for each column, so ToString below never sees
            ' DBNull, except for Client Code, which has no default.
            SqlStmt = "select [Client Code], isnull(StartKm,0) as StartKm" &
                  " ,isnull(EndKm,0) as EndKm,isnull(KM,0) as KM,isnull(Charge,0) as Charge," &
                  " isnull(notes,'') as notes from Roster where [RecordNo]=@RecordNo"

            Using SqlConn As SqlConnection = GetConnection()
                Using SqlCmd As New SqlCommand(SqlStmt, SqlConn)
                    SqlCmd.Parameters.AddWithValue("@RecordNo", RecordNo)
                    SqlConn.Open()
                    Dim DR As SqlDataReader = SqlCmd.ExecuteReader
                    If DR.Read Then
                        TravelDetail.StartKm = DR("StartKm").ToString
                        TravelDetail.EndKm = DR("EndKm").ToString
                        TravelDetail.KM = DR("KM").ToString
                        TravelDetail.Charge = DR("Charge").ToString
                        TravelDetail.Travel_Note = DR("Notes").ToString
                        TravelDetail.Client_Code = DR("Client Code").ToString

                    End If
                    If DR.IsClosed = False Then
                        DR.Close()
                    End If
                End Using
                SqlConn.Close()
                SqlConn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getTravelInfo", "User:" & SecurityToken.User & vbNewLine & ex.ToString)
            Return Nothing
        End Try
        Return TravelDetail
    End Function
End Class

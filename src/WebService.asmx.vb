Option Strict Off

Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.IO
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Math
Imports System.Web
Imports System.Security.Cryptography
Imports System.Xml
Imports XnaFan.ImageComparison
Imports System.Security.AccessControl
Imports System.Data.Odbc

Partial Public Class DAL_Roster

#Region "eziTracker Functions"

#Region "Time Management"


    ''' <summary>
    ''' Closes the tracker log entry for a job when cancel is False. When cancel is True it reopens
    ''' the entry through UnEndJob instead. It returns True once the steps run without an exception,
    ''' including when no roster row matches Recordno and nothing is written. It returns False after
    ''' logging any exception.
    ''' </summary>
    Function EndJob_Group(ByVal Recordno As String, ByVal cancel As Boolean, ByVal Latitude As String, ByVal Longitude As String, ByVal Location As String, ByVal timeStamp As String) As Boolean
        Try

            If cancel = True Then
                ' Cancelling clears the end time and duration that an earlier call wrote, so the
                ' same job can be ended again later.
                EndJob_Group = UnEndJob(Recordno)
                Exit Function
            End If




            ' This lookup is only a gate and a source for the carer and date. Nothing later uses
            ' the staff and client IDs it reads.
            SqlStmt = "Select st.UniqueID As StaffUID, ro.[Carer Code], re.UniqueID As ClientUID, ro.[Client Code], [Date], [Start Time], Duration " & _
                            "FROM Roster ro " & _
                            "INNER JOIN Recipients re On ro.[Client Code] = re.[Accountno] " & _
                            "INNER JOIN Staff st On ro.[Carer Code] = st.[Accountno] " & _
                            "WHERE RecordNo = @Recordno"


            Using objConnection As SqlConnection = GetConnection()
                Using dbUpdateCmd As New SqlCommand(SqlStmt, objConnection)
                    ' The connection is opened before any parameter is bound. @Recordno stays on
                    ' the command and is reused by the subquery of the later update.
                    objConnection.Open()
                    dbUpdateCmd.Parameters.AddWithValue("@Recordno", Recordno)

                    Dim dbReader As SqlDataReader = dbUpdateCmd.ExecuteReader
                    Dim UpdateEnd As String
                    ' A missing roster row skips the update but still reaches the True result
                    ' below.
                    If dbReader.Read() = True Then
                        ' The log row that gets updated is not necessarily the one for Recordno.
                        ' It is the row of the highest RecordNo among the same carer's roster
                        ' entries on the same date whose start time is at or after this job's
                        ' start. A group of back-to-back jobs is therefore ended through its last
                        ' entry. WorkDuration is the minute difference divided by 60, so a start
                        ' of 09:00 ended at 10:30 gives 90/60 = 1.5.
                        UpdateEnd = "Update eziTracker_log With (ROWLOCK) " &
                                        "Set " & _
                                        " LODateTime  = convert(varchar,@timeStamp,114), " & _
                                        " WorkDuration = Convert(Decimal(15, 4), DATEDIFF(n, DateTime, convert(varchar,@timeStamp,114)))/60 " & _
                                        ",Latitude_End=@Latitude," & _
                                        "Longitude_End=@Longitude," & _
                                        "Location_End=@Location" & _
                                        " WHERE JobNo  in (select max(RecordNo) from Roster  where [date]=@Date and [Carer Code]=@CarerCode " & _
                                        " and [start time]>=(select [Start Time] from roster where recordno=@Recordno))"
                        ' A Nothing argument is bound as an empty string so that AddWithValue
                        ' always has a typed value to send.
                        dbUpdateCmd.Parameters.AddWithValue("@timeStamp", If(timeStamp, ""))
                        dbUpdateCmd.Parameters.AddWithValue("@Latitude", If(Latitude, ""))
                        dbUpdateCmd.Parameters.AddWithValue("@Longitude", If(Longitude, ""))
                        dbUpdateCmd.Parameters.AddWithValue("@Location", If(Location, ""))
                        ' Date and Carer Code must be copied out of the reader before it is
                        ' closed, because the row is gone afterwards.
                        dbUpdateCmd.Parameters.AddWithValue("@Date", dbReader.Item("Date"))
                        dbUpdateCmd.Parameters.AddWithValue("@CarerCode", dbReader.Item("Carer Code"))

                        ' The open reader holds the connection, so it has to be closed before the
                        ' same command can run the update on that connection.
                        If dbReader.IsClosed = False Then
                            dbReader.Close()
                        End If
                        dbUpdateCmd.CommandText = UpdateEnd
                        dbUpdateCmd.ExecuteNonQuery()

                    End If

                    EndJob_Group = True
                End Using
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "EndJob_Group", ex.ToString)
            EndJob_Group = False
        End Try
    End Function
    Function UnEndJob(ByVal Recordno As String) As Boolean
        Try
            ' Setting LODateTime and WorkDuration back to Null marks the job as started but not
            ' finished. The start columns are left alone.
            SqlStmt = " Update eziTracker_log WITH (ROWLOCK) set " &
                            "LODateTime = Null, " &
                            " WorkDuration = Null " &
                            "WHERE JobNo = @Recordno"

            Using objConnection As SqlConnection = GetConnection()
                Using dbUpdateCmd As New SqlCommand(SqlStmt, objConnection)
                    objConnection.Open()
                    dbUpdateCmd.Parameters.AddWithValue("@Recordno", Recordno)
                    dbUpdateCmd.ExecuteNonQuery()

                End Using
                objConnection.Close()
                objConnection.Dispose()
            End Using
            ' The result is True whether or not any log row matched Recordno. Only an exception
            ' gives False.
            UnEndJob = True
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "UnEndJob", ex.ToString)
            UnEndJob = False
        End Try
    End Function


    ''' <summary>
    ''' Returns the roster start time and duration joined by ", ". For example, a Start Time of
    ''' 09:00 and a Duration of 60 give "09:00, 60". The result is "-" when the record is not found
    ''' or the query fails, and Nothing when the token does not authenticate.
    ''' </summary>
    Function GetTimes(ByVal Recordno As String) As String
        Dim s_token As Security_Token = Nothing
        ' Recordno arrives as a security token. Its User and p values must authenticate before the
        ' real record number is taken from Parameter_Value and used in the query.
        s_token = Check_Security_Token(Recordno)
        If Authenticate_Security_Token(s_token.User, s_token.p) = True Then
            Recordno = s_token.Parameter_Value
        Else
            Return Nothing
        End If
        Try

            SqlStmt = "SELECT st.UniqueID AS StaffUID, ro.[Carer Code], re.UniqueID AS ClientUID,  " & _
                        " ro.[Client Code], [Date], [Start Time], Duration " & _
                        "FROM Roster ro  " & _
                        "INNER JOIN Recipients re ON ro.[Client Code] = re.[Accountno]  " & _
                        "INNER JOIN Staff st ON ro.[Carer Code] = st.[Accountno]  " & _
                        "WHERE RecordNo = @Recordno"

            Using objConnection As SqlConnection = GetConnection()
                Using dbUpdateCmd As New SqlCommand(SqlStmt, objConnection)
                    objConnection.Open()
                    dbUpdateCmd.Parameters.AddWithValue("@Recordno", Recordno)

                    Dim dbReader As SqlDataReader = dbUpdateCmd.ExecuteReader
                    If dbReader.Read() = True Then
                        ' Only the first matching row is read. The joins mean a roster entry with
                        ' no matching recipient or staff account also counts as not found.
                        Return dbReader.Item("Start Time") & ", " & dbReader.Item("Duration")

                    Else
                        Return "-"
                    End If
                End Using
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "GetTimes", "User:" & s_token.User + vbNewLine + ex.ToString)
            ' The error log entry names the token's user so that failures can be traced to a
            ' caller.
            GetTimes = "-"
        End Try
    End Function
    ''' <summary>
    ''' Records manually entered start and end times for a roster job in the tracker log, then
    ''' writes an audit entry. Time_String is expected as "start,end", for example "09:00,10:30". It
    ''' returns False when the token fails, the record is missing or an exception occurs. If the job
    ''' already has both a start and an end in the log, nothing is changed and the result is still
    ''' True.
    ''' </summary>
    Function AcceptTimes(ByVal Recordno As String, ByVal Time_String As String) As Boolean
        Dim s_token As Security_Token = Nothing
        ' The same token check as GetTimes replaces Recordno with the authenticated record number
        ' before anything is read or written.
        s_token = Check_Security_Token(Recordno)
        If Authenticate_Security_Token(s_token.User, s_token.p) = True Then
            Recordno = s_token.Parameter_Value
        Else
            Return False
        End If
        Dim temp_StartTime As String
        Dim temp_EndTime As String

        'Saved History Comment
        Dim Action As String = "MTA"
        Dim SavedHistoryComment As String

        Try
            ' A string without a comma makes temp(1) throw. That exception is caught below, so the
            ' call returns False.
            Dim temp = Time_String.Split(",")
            temp_StartTime = temp(0)
            temp_EndTime = temp(1)

            ' The left join with isnull gives 1900-01-01 for a missing log row or a missing end
            ' time. The year-1900 tests further down use that value to tell which steps still need
            ' doing.
            SqlStmt = "SELECT st.UniqueID AS StaffUID, ro.[Carer Code], re.UniqueID AS ClientUID, ro.[Client Code], [Date], [Start Time], Duration,  " &
                        " isnull(z.[datetime],'1900-01-01') as startTime,isnull(z.[lodatetime],'1900-01-01') as endTime " &
                        "FROM Roster ro " &
                        "INNER JOIN Recipients re ON ro.[Client Code] = re.[Accountno] " &
                        "INNER JOIN Staff st ON ro.[Carer Code] = st.[Accountno] " & _
                        " Left Join eziTracker_Log z on ro.recordNo=z.jobNo" &
                        " WHERE RecordNo = @Recordno"

            Dim startDate As String
            Dim endDate As String

            Using objConnection As SqlConnection = GetConnection()
                Using dbUpdateCmd As New SqlCommand(SqlStmt, objConnection)
                    objConnection.Open()
                    dbUpdateCmd.Parameters.AddWithValue("@Recordno", Recordno)
                    Dim dbReader As SqlDataReader = dbUpdateCmd.ExecuteReader
                    If dbReader.Read() = True Then

                        'create dates w/ start and end times
                        temp_StartTime = String.Format("{0:dd/MM/yyyy}", NullToStr(dbReader.Item("Date"), False)) + " " + temp_StartTime + ":00"
                        ' Each time becomes the roster date followed by the time with seconds
                        ' appended, so "10:30" becomes the date plus " 10:30:00".
                        temp_EndTime = String.Format("{0:dd/MM/yyyy}", NullToStr(dbReader.Item("Date"), False)) + " " + temp_EndTime + ":00"

                        temp_StartTime = String.Format("{0:yyyy/MM/dd hh:mm:ss tt}", temp_StartTime)
                        temp_EndTime = String.Format("{0:yyyy/MM/dd hh:mm:ss tt}", temp_EndTime)

                        'INSERT THE values into eziTracker_log table based on all values got above
                        Dim sqlinsertLog As String
                        ' One log row is created with the manual start time in DateTime,
                        ' ActualDateTime and RosteredStart. The manual end time goes into
                        ' RosteredEnd, LOActualDateTime and LODateTime.
                        sqlinsertLog = "INSERT INTO eziTracker_Log (PeopleID, SiteLoginID, DateTime, ActualDateTime, JobNo, RosteredStart, RosteredEnd, ErrorCode, LOActualDateTime,LODateTime, WorkDuration)  " & _
                                        "VALUES (@StaffUID, @ClientUID, @StartTime, @StartTime, @Recordno, @StartTime, @EndTime, 0, @EndTime,@EndTime, @WorkDuration)"
                        dbUpdateCmd.Parameters.AddWithValue("@StaffUID", NullToStr(dbReader.Item("StaffUID"), False))
                        dbUpdateCmd.Parameters.AddWithValue("@ClientUID", NullToStr(dbReader.Item("clientuid"), False))
                        dbUpdateCmd.Parameters.AddWithValue("@StartTime", temp_StartTime)
                        dbUpdateCmd.Parameters.AddWithValue("@EndTime", temp_EndTime)
                        ' The duration is worked out in hours from the two built strings. For
                        ' example, 09:00 to 10:30 is 90 minutes, giving 1.5.
                        dbUpdateCmd.Parameters.AddWithValue("@WorkDuration", DateDiff(DateInterval.Minute, Convert.ToDateTime(temp_StartTime), Convert.ToDateTime(temp_EndTime)) / 60)

                        ' Both dates are read from the row before the reader closes. They reflect
                        ' the log as it was before this call wrote anything.
                        startDate = String.Format("{0:yyyy/MM/dd}", dbReader.Item("startTime"))
                        endDate = String.Format("{0:yyyy/MM/dd}", dbReader.Item("endTime"))
                        If dbReader.IsClosed = False Then
                            dbReader.Close()
                        End If

                        ' The insert and the roster flag update run as one batch, so
                        ' ROS_PANZTEL_UPDATED is set only together with a new log row.
                        sqlinsertLog = sqlinsertLog & ";  Update Roster WITH (ROWLOCK) SET ROS_PANZTEL_UPDATED = 1 WHERE RecordNo = @Recordno"
                        dbUpdateCmd.CommandText = sqlinsertLog
                        ' A 1900 start year means no log row existed, so the row is inserted. An
                        ' existing row is never duplicated.
                        If Year(startDate) = 1900 Then

                            dbUpdateCmd.ExecuteNonQuery()

                        End If
                        'update  from above w/ endTime
                        dbUpdateCmd.CommandText = "Update eziTracker_log WITH (ROWLOCK) set  LODateTime  =  @EndTime, WorkDuration = Convert(Decimal(15, 4), DATEDIFF(n, RosteredStart, RosteredEnd))/60  WHERE JobNo = @Recordno"
                        ' endDate was read before the insert, so a freshly inserted row also takes
                        ' this branch. That branch rewrites the end and recomputes WorkDuration
                        ' from the rostered start and end, then audits. An existing row that
                        ' already has an end time is skipped here.
                        If (Year(endDate) = 1900) Then
                            dbUpdateCmd.ExecuteNonQuery()

                            'Add into Audit log
                            SavedHistoryComment = "Insert into [Audit] (Operator,ActionDate,ActionOn,WhoWhatCode,TraccsUser,AuditDescription) values( '" & Action & "',getDate(),'" & "MTA-ROSTER" & "',@Recordno,@User,'Processing shift by modifying the start and end time of the roster entry from Mobile App MTA') "
                            ' @User is added only on this path, where the audit insert is the last
                            ' statement to run on the command.
                            dbUpdateCmd.Parameters.AddWithValue("@User", If(s_token.User, ""))
                            dbUpdateCmd.CommandText = SavedHistoryComment
                            dbUpdateCmd.ExecuteNonQuery()
                        End If
                    Else
                        ' An unknown record returns False before any write.
                        Return False
                    End If

                    AcceptTimes = True

                End Using
            End Using
        Catch ex As Exception
            ' The exception text is logged with the token's user. The caller sees only False.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "AcceptTimes", "User:" & s_token.User + vbNewLine + ex.ToString)
            Return False
        End Try


    End Function

#Region "Get User Info"
    ''' <summary>
    ''' Loads one user's settings by case-insensitive name match. The result combines UserInfo
    ''' columns with values from the Registration table. It returns Nothing when no row matches or
    ''' when the query throws; in the second case s_status receives the exception text. If several
    ''' rows match, each one overwrites sUserInfo and the last row read is returned.
    ''' </summary>
    Function getUserInfo(ByVal u As UserInfo, ByRef s_status As String) As UserInfo
        Dim sUserInfo As UserInfo = Nothing
        Try
            ' The isnull defaults supply a value for every nullable column, so the reader never
            ' returns DBNull for these fields. Each scalar subquery on Registration needs that
            ' table to have at most one row; otherwise SQL Server raises an error and the catch
            ' block returns Nothing.
            SqlStmt = "Select RecNum, Name,Password,ViewFilterBranches,Recipients,Timesheet,isnull(TMMode,0) " & _
                      "as TMMode,isnull(RecipientDocFolder,'') as RecipientDocFolder,isnull(TAMode,0) as TAMode,isnull(AllowSetTime,0) as AllowSetTime," & _
                      "isnull(MobileFutureLimit,0) as MobileFutureLimit,isnull(AllowPicUpload,0) as AllowPicUpload," & _
                      "isnull((select valtanex4 from registration),'') as valtanex4,isnull((select StaffLocationUpdateInterval from registration),5) as StaffLocationUpdateInterval," & _
                      "isnull(MobileIncident,0) as MobileIncident," & _
                      "isnull((select mobilegeocodelimit from registration),1) as mobilegeocodelimit," & _
                      "isnull(Apply_Goe_Location_Setting,0) as Apply_Goe_Location_Setting," & _
                      "isnull(userSessionLimit,10) as userSessionLimit,isnull(Enable_Shift_End_Alarm,0) as Enable_Shift_End_Alarm," & _
                      "( select isnull([ShowClientPhoneInApp],0) from  Registration) as ShowClientPhoneInApp,isnull(CheckAlertInterval,5) as CheckAlertInterval," & _
                      "isnull(RosterRequested,0) as RosterRequested ,isnull(EnableRosterDelivery,0) as EnableRosterDelivery ," & _
                      "( select isnull([MinimumInternetSpeedForOnline],10) from  Registration) as MinimumInternetSpeedForOnline," & _
                      "( select isnull([GeolocateEnabled],0) from  Registration) as GeolocateEnabled," & _
                      "isnull(EnableViewNoteCases,0) as EnableViewNoteCases " & _
                      " From userinfo where  Upper(Name)=@UserName"
            Using objConnection As SqlConnection = GetConnection()
                Using dbUpdateCmd As New SqlCommand(SqlStmt, objConnection)
                    objConnection.Open()
                    ' The name is upper-cased here and compared with Upper(Name) in SQL, so the
                    ' match ignores case on both sides.
                    dbUpdateCmd.Parameters.AddWithValue("@UserName", u.UserName.ToUpper)

                    Dim dbReader As SqlDataReader = dbUpdateCmd.ExecuteReader
                    While dbReader.Read()
                        sUserInfo = New UserInfo
                        sUserInfo.UserId = Convert.ToInt64(dbReader.Item(0).ToString)
                        sUserInfo.UserName = dbReader.Item(1).ToString
                        sUserInfo.Password = dbReader.Item(2).ToString
                        ' Recipients and Timesheet pass through NullToStr with "0" as the
                        ' fallback. The later settings use their own fallbacks, which repeat the
                        ' defaults in the SQL isnull calls.
                        sUserInfo.Receipient = NullToStr(dbReader.Item("Recipients").ToString, True, False, 0, "0")
                        sUserInfo.TimeSheet = NullToStr(dbReader.Item("Timesheet").ToString, True, False, 0, "0")
                        sUserInfo.TMMode = dbReader.Item("TMMode").ToString
                        sUserInfo.RecipientDocFolder = dbReader.Item("RecipientDocFolder").ToString
                        sUserInfo.TAMode = dbReader.Item("TAMode").ToString
                        sUserInfo.AllowSetTime = dbReader.Item("AllowSetTime").ToString
                        sUserInfo.MobileFutureLimit = dbReader.Item("MobileFutureLimit")
                        sUserInfo.AllowPicUpload = dbReader.Item("AllowPicUpload")
                        sUserInfo.StaffLocationUpdateInterval = dbReader.Item("StaffLocationUpdateInterval")
                        sUserInfo.MobileIncident = dbReader.Item("MobileIncident")
                        sUserInfo.mobilegeocodelimit = dbReader.Item("mobilegeocodelimit")
                        sUserInfo.Apply_Goe_Location_Setting = dbReader.Item("Apply_Goe_Location_Setting")
                        sUserInfo.UserSessionLimit = NullToStr(dbReader.Item("UserSessionLimit"), False, False, 0, "10")
                        sUserInfo.Enable_Shift_End_Alarm = NullToStr(dbReader.Item("Enable_Shift_End_Alarm"), False, False, 0, "0")
                        sUserInfo.ShowClientPhoneInApp = NullToStr(dbReader.Item("ShowClientPhoneInApp"), False, False, 0, "0")
                        sUserInfo.CheckAlertInterval = NullToStr(dbReader.Item("CheckAlertInterval"), False, False, 0, "5")
                        sUserInfo.RosterRequested = NullToStr(dbReader.Item("RosterRequested"), False, False, 0, "0")
                        sUserInfo.EnableRosterDelivery = NullToStr(dbReader.Item("EnableRosterDelivery"), False, False, 0, "0")

                        sUserInfo.MinimumInternetSpeedForOnline = NullToStr(dbReader.Item("MinimumInternetSpeedForOnline"), False, False, 0, "10")
                        sUserInfo.GeolocateEnabled = NullToStr(dbReader.Item("GeolocateEnabled"), False, False, 0, "0")
                        sUserInfo.EnableViewNoteCases = NullToStr(dbReader.Item("EnableViewNoteCases"), False, False, 0, "0")

                        ' An empty valtanex4 is the isnull default for a missing value, and it
                        ' means a count of 0.
                        If dbReader.Item("valtanex4") = "" Then
                            sUserInfo.Total_No_of_Usrs = 0
                        Else
                            ' The stored value goes through DecryptValue twice, and the last three
                            ' characters of the result are assigned. Option Strict Off lets that
                            ' string be converted to the property's type.
                            sUserInfo.Total_No_of_Usrs = Right(DecryptValue(DecryptValue(dbReader.Item("valtanex4"))), 3)
                        End If


                        ' This is the application-wide visitors_online value. Convert.ToInt64
                        ' turns a value that was never set (Nothing) into 0.
                        sUserInfo.Connected_Users = Convert.ToInt64(HttpContext.Current.Application("visitors_online"))
                    End While

                    If dbReader.IsClosed = False Then
                        dbReader.Close()
                    End If


                End Using
                objConnection.Close()
                objConnection.Dispose()
            End Using

        Catch ex As Exception
            ' s_status is written only on failure. On success it keeps whatever the caller passed
            ' in.
            s_status = ex.ToString
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "GetUserInfo", "User:" & u.UserName + vbNewLine + ex.ToString)
            Return Nothing
        End Try
        getUserInfo = sUserInfo

    End Function
#End Region


    ''' <summary>
    ''' Shifts each character code up by 50. For example, "A" (code 65) becomes code 115.
    ''' DecryptValue reverses the shift. If Chr throws, the characters converted up to that point
    ''' are returned.
    ''' </summary>
    Function EncryptValue(ByVal strValue As String) As String
        Dim index As Integer = 1
        Dim newString As String = ""
        Dim bit As Integer
        Try
            Do While index <= Len(strValue)

                ' Asc reads only the first character of the substring, so each pass takes the code
                ' of the character at position index.
                bit = Asc(Mid(strValue, index, index))
                newString = newString & Chr(bit + 50)
                index = index + 1
            Loop
            Return newString
        Catch ex As Exception
            Return newString
        End Try
    End Function
    ''' <summary>
    ''' Subtracts 50 from each character code, one character at a time, undoing EncryptValue. For
    ''' example, code 115 becomes 65. Any exception returns the part decoded so far.
    ''' </summary>
    Function DecryptValue(ByVal strValue As String) As String
        Dim index As Integer = 1
        Dim newString As String = ""
        Dim bit As Integer
        Try
            Do While index <= Len(strValue)

                bit = Asc(Mid(strValue, index, 1))
                newString = newString & Chr(bit - 50)
                index = index + 1
            Loop
            Return newString
        Catch ex As Exception
            Return newString
        End Try
    End Function

    ''' <summary>
    ''' Adds a fixed set of columns to existing tables. Every ALTER has its own empty Try, so a
    ''' statement that fails, for example because the column already exists, does not stop the ones
    ''' after it. That is what lets the sub run again on a database that is already up to date.
    ''' </summary>
    Shared Sub check_Db_Updates_New(ByVal user As String)
        Try
            Dim alterStmt As String
            alterStmt = "Alter Table UserInfo add AllowMTASaveUserPass bit "
            Using objConnection As SqlConnection = GetConnection()
                Using dbUpdateCmd As New SqlCommand(alterStmt, objConnection)
                    objConnection.Open()
                    Try
                        dbUpdateCmd.ExecuteNonQuery()
                    Catch ex As Exception
                    End Try

                    dbUpdateCmd.CommandText = "Alter Table ItemTypes add ExcludeFromAppLogging bit "
                    Try
                        dbUpdateCmd.ExecuteNonQuery()
                    Catch ex As Exception
                    End Try

                    dbUpdateCmd.CommandText = "Alter Table Registration add agencyportaltext bit "
                    Try
                        dbUpdateCmd.ExecuteNonQuery()
                    Catch ex As Exception
                    End Try

                    dbUpdateCmd.CommandText = "Alter Table Registration add agencyportal bit "
                    Try
                        dbUpdateCmd.ExecuteNonQuery()
                    Catch ex As Exception
                    End Try

                    dbUpdateCmd.CommandText = "Alter Table Userinfo add HideDOB bit "
                    Try
                        dbUpdateCmd.ExecuteNonQuery()
                    Catch ex As Exception
                    End Try
                    dbUpdateCmd.CommandText = "Alter Table Userinfo add HideAddress bit "
                    Try
                        dbUpdateCmd.ExecuteNonQuery()
                    Catch ex As Exception
                    End Try

                    dbUpdateCmd.CommandText = "Alter Table UserInfo add AllowViewAttendee bit "
                    Try
                        dbUpdateCmd.ExecuteNonQuery()
                    Catch ex As Exception
                    End Try

                    dbUpdateCmd.CommandText = "Alter Table UserInfo add AllowViewMobility bit "
                    Try
                        dbUpdateCmd.ExecuteNonQuery()
                    Catch ex As Exception
                    End Try


                    ' Both statements go in one batch under a single Try, so one exception covers
                    ' the pair.
                    dbUpdateCmd.CommandText = "Alter Table userinfo add UseOPNoteAsShiftReport bit ; " +
                         "Alter Table userinfo add UseServiceNoteAsShiftReport bit "
                    Try
                        dbUpdateCmd.ExecuteNonQuery()
                    Catch ex As Exception
                    End Try


                    dbUpdateCmd.CommandText = "Alter Table HumanResourceTypes  add [DefaultCHGTravelWithinProgram] varchar(100);" +
                        "Alter Table HumanResourceTypes  add [DefaultCHGTravelBetweenProgram] varchar(100)"
                    Try
                        dbUpdateCmd.ExecuteNonQuery()
                    Catch ex As Exception

                    End Try
                    dbUpdateCmd.CommandText = " Alter Table Registration add EmailUnavailabilityNotification  bit "
                    Try
                        dbUpdateCmd.ExecuteNonQuery()
                    Catch ex As Exception

                    End Try

                    dbUpdateCmd.CommandText = "ALTER Table CSTDAOutlets Add RunsheetAlerts nVarChar(2000) "
                    Try
                        dbUpdateCmd.ExecuteNonQuery()
                    Catch ex As Exception

                    End Try

                    dbUpdateCmd.CommandText = "Alter Table UserInfo add Allow_OverWrite_Existing_Availability bit "
                    Try
                        dbUpdateCmd.ExecuteNonQuery()
                    Catch ex As Exception

                    End Try

                    dbUpdateCmd.CommandText = "Alter Table UserInfo add AllowAddAttendee bit "
                    Try
                        dbUpdateCmd.ExecuteNonQuery()
                    Catch ex As Exception

                    End Try

                    dbUpdateCmd.CommandText = "Alter Table Registration add GoogleAPI_Key varchar(100) "
                    Try
                        dbUpdateCmd.ExecuteNonQuery()
                    Catch ex As Exception

                    End Try

                    dbUpdateCmd.CommandText = "Alter Table UserInfo add SuppressEmailOnRosterNote bit "
                    Try
                        dbUpdateCmd.ExecuteNonQuery()
                    Catch ex As Exception

                    End Try

                    ' Because of NOT NULL with DEFAULT 0, the existing rows get 0 in the new
                    ' column and new rows need no value.
                    dbUpdateCmd.CommandText = "ALTER Table UserInfo ADD AllowClinicalNoteEntry BIT Not NULL DEFAULT 0 "
                    Try
                        dbUpdateCmd.ExecuteNonQuery()
                    Catch ex As Exception

                    End Try


                End Using

                objConnection.Close()
                objConnection.Dispose()
            End Using

        Catch ex As Exception
            ' Any failure outside the per-statement Try blocks, such as opening the connection,
            ' ends the sub with no report to the caller.
            ex.ToString()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the SQL in Procedures.sql from the site root. Each section between lines of 50 dashes
    ''' is executed as a separate command, so every procedure definition starts its own batch, as
    ''' CREATE PROCEDURE needs. A section that fails is skipped and the rest still run.
    ''' </summary>
    Shared Sub Create_procedures(ByVal user As String)
        Dim Str_AllString() As String = Nothing
        Try
            Dim procStmt As String
            procStmt = ""
            Try


                Dim Strline As String
                Dim AllString As String = ""
                Dim ss As System.IO.StreamReader
                ' If opening or reading the file fails, Str_AllString stays Nothing. The loop
                ' below then throws, and the outer Catch ends the sub without running anything.
                ss = My.Computer.FileSystem.OpenTextFileReader(System.Web.HttpContext.Current.Server.MapPath("~") + "\Procedures.sql")
                Strline = ""
                Do Until ss.EndOfStream = True
                    ' Read each line from the file.
                    Strline = ss.ReadLine()

                    ' A separator line is appended twice, so the split leaves an extra blank piece
                    ' between sections. That piece's command fails silently inside the loop's Try.
                    If (Strline.Equals("--------------------------------------------------")) Then
                        AllString = AllString + " " + Strline

                    End If
                    ' Lines are joined with single spaces rather than line breaks, so each section
                    ' becomes one line of SQL text.
                    AllString = AllString + " " + Strline

                Loop
                ss.Close()
                ' Double quotes, ampersands and the literal text vbCrLf are stripped from the
                ' whole script before splitting. Any SQL that needs those characters is changed by
                ' this step.
                AllString = AllString.Replace("""", "")
                AllString = AllString.Replace("&", "")
                AllString = AllString.Replace("vbCrLf", "")

                ' Splitting on the exact 50-dash separator gives one piece per section. Text
                ' before the first separator is piece 0.
                Str_AllString = AllString.Split(New String() {"--------------------------------------------------"}, StringSplitOptions.None)
                procStmt = Str_AllString(0)


            Catch ex As Exception

            End Try

            Using objConnection As SqlConnection = GetConnection()
                Using dbUpdateCmd As New SqlCommand(procStmt, objConnection)
                    objConnection.Open()

                    ' Every piece runs on one open connection. Its own Try means a failed CREATE
                    ' or other statement does not stop the pieces that follow.
                    For x = 0 To Str_AllString.Length - 1
                        procStmt = Str_AllString(x)
                        dbUpdateCmd.CommandText = procStmt
                        Try
                            dbUpdateCmd.ExecuteNonQuery()
                        Catch ex As Exception
                        End Try

                    Next

                End Using

                objConnection.Close()
                objConnection.Dispose()
            End Using

        Catch ex As Exception
            ex.ToString()
        End Try
    End Sub

#End Region
#End Region

End Class

Imports System.Data.SqlClient

Partial Public Class DAL_Roster


    ''' <summary>
    ''' Records the start of the after-midnight part of a sleepover and then ends it. After the
    ''' token check it ends any group of shifts on the timestamp's day and finds the same carer and
    ''' client's roster starting at 00:00 the next day. It inserts that roster's tracker log row
    ''' stamped at midnight, flags the roster, and closes the row with EndJob_local. Returns False
    ''' on a rejected token, a missing next-day roster, an already logged job, or any exception.
    ''' </summary>
    Function Process_SleepOver_Jobs_old(Recordno As String, cancel As Boolean, timeStamp As String, latitude As String, longitude As String, location As String) As Boolean

        Dim security_token_obj As Security_Token = Nothing
        security_token_obj = Check_Security_Token(Recordno)
        ' Recordno arrives as a token. Only an accepted token is replaced by its Parameter_Value,
        ' the roster record number every later query uses.
        If Authenticate_Security_Token(security_token_obj.User, security_token_obj.p) = True Then
            Recordno = security_token_obj.Parameter_Value
        Else
            Return False
        End If


        Dim job_sql As String = ""
        Dim SQLStmt_log As String = ""
        Dim mssg As String = ""
        Dim Group_Service_obj As New Roster_Group
        Dim time_stamp As String = ""

        Dim TimeSatmpCheck As String = ""

        ' Or evaluates both sides, which is harmless here because VB compares Nothing = "" as
        ' True. Missing coordinates become "0" and a missing location becomes "-".
        If IsNothing(latitude) Or latitude = "" Then
            latitude = "0"
        End If
        If IsNothing(longitude) Or longitude = "" Then
            longitude = "0"
        End If
        If IsNothing(location) Or location = "" Then
            location = "-"
        End If

        If IsNothing(timeStamp) Or timeStamp = "" Then
            ' The default uses "yyyy/MM/dd HH:mm" because later code takes the first ten
            ' characters as the date and reparses the whole string with CDate.
            timeStamp = Now.ToString("yyyy/MM/dd HH:mm")
        End If


        ' Quotes are doubled because location is concatenated into SQL string literals here and in
        ' Process_Group_Jobs and EndJob_local.
        location = location.Replace("'", "''")
        Dim time_now_quoted As String = ""

        Dim current_time As String = ""
        Try
            Try

                'check process group Jobs

                TimeSatmpCheck = " and convert(time,'11:59 PM',114)>=convert(time, [start time],114)"
                ' The clause keeps every shift starting at or before 11:59 PM, so Check_Group_Jobs
                ' counts the whole rest of the day from this record's start, not only shifts
                ' started by now.
                Group_Service_obj = Check_Group_Jobs(Recordno, TimeSatmpCheck)

                If Group_Service_obj.No_Of_Rosters >= 1 Then
                    ' The first ten characters of "yyyy/MM/dd HH:mm" are the date, so this gives
                    ' midnight of the same day. Process_Group_Jobs receives it as the end time for
                    ' the group's last shift.
                    time_now_quoted = timeStamp.Substring(0, 10) + " 00:00"
                    Process_Group_Jobs(Recordno, cancel, Group_Service_obj, latitude, longitude, location, TimeSatmpCheck, time_now_quoted)
                End If

            Catch ex As Exception
                ' Group errors are logged and the method carries on with the next-day record;
                ' time_stamp is still empty at this point. If Check_Group_Jobs returned Nothing,
                ' reading CarerCode below throws and the outer Catch returns False.
                gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Process_SleepOver_Jobs ", "User:" + security_token_obj.User + vbNewLine &
                                     "time_stamp:" + time_stamp + vbNewLine &
                                     ex.ToString)
            End Try

            If timeStamp <> "" And Not IsNothing(timeStamp) Then

                ' CDate parses with the current culture, and the result is rewritten with a
                ' 12-hour hh:mm:ss tt time after the date. Substring(11) below relies on the date
                ' part being exactly ten characters plus a space.
                time_stamp = String.Format("{0:yyyy/MM/dd hh:mm:ss tt}", CDate(timeStamp)) + ""
            Else
                time_stamp = "getDate(),"
            End If

            ' @TimeStamp is a string, so varchar(10) keeps its date part and DATEADD moves it one
            ' day on. The match is the next day's 00:00 roster of the same carer and client, the
            ' continuation of the sleepover.
            SqlStmt = "select  RecordNo,[Date] from  Roster r with (nolock) " _
                    + " where [date]=dateAdd(DAY,1, convert(varchar(10),@TimeStamp,111)) " _
                    + " and [carer code]=@CarerCode and [Client Code]=@ClientCode" _
                    + " and [start time]='00:00'  "
            Using dbconn As SqlConnection = GetConnection()
                Using objCommand As New SqlCommand(SqlStmt, dbconn)
                    objCommand.Parameters.AddWithValue("@TimeStamp", time_stamp)
                    objCommand.Parameters.AddWithValue("@CarerCode", If(Group_Service_obj.CarerCode, ""))
                    objCommand.Parameters.AddWithValue("@ClientCode", If(Group_Service_obj.ClientCode, ""))
                    dbconn.Open()
                    Dim objDR As SqlDataReader = objCommand.ExecuteReader()
                    If objDR.Read Then
                        ' From here on Recordno is the next-day roster, and current_time joins
                        ' that roster's date with the original time of day.
                        Recordno = objDR.Item("RecordNo")

                        current_time = objDR.Item("Date") & " " & time_stamp.Substring(11)
                        time_now_quoted = objDR.Item("Date") & " 00:00"
                    Else
                        objDR.Close()
                        Return False
                    End If

                    If Not objDR.IsClosed Then
                        objDR.Close()
                    End If
                    'check tracker Log 
                    job_sql = "SELECT JobNo  FROM eziTracker_Log  with (nolock) WHERE JobNo = " & Recordno
                    objCommand.CommandType = Data.CommandType.Text
                    objCommand.CommandText = job_sql
                    objDR = objCommand.ExecuteReader()
                    ' A tracker row for the next-day job means it was already started, so nothing
                    ' more is done; the Using blocks close the open reader and connection.
                    If objDR.Read Then
                        Return False
                    End If
                    If Not objDR.IsClosed Then
                        objDR.Close()
                    End If

                    ' Reads the staff and recipient UniqueIDs plus date, start and duration, so
                    ' the log row below can carry the rostered start and end.
                    job_sql = "SELECT st.UniqueID AS StaffUID, ro.[Carer Code], re.UniqueID AS ClientUID, ro.[Client Code], [Date], [Start Time], Duration " _
                          & " FROM Roster ro with (nolock)" _
                          & "INNER JOIN Recipients re with (nolock) ON ro.[Client Code] = re.[Accountno] " _
                          & "INNER JOIN Staff st with (nolock) ON ro.[Carer Code] = st.[Accountno] " _
                          & "WHERE RecordNo = " & Recordno
                    objCommand.CommandText = job_sql
                    objDR = objCommand.ExecuteReader()
                    If objDR.Read Then
                        ' DateTime is the next-day midnight, and RosteredEnd is the start plus
                        ' Duration*5 minutes through CalculateEndTime, so Duration counts
                        ' five-minute units (96 gives 480 minutes). ErrorCode is always 0 here.
                        SQLStmt_log = "INSERT INTO eziTracker_Log (PeopleID, SiteLoginID, DateTime, JobNo, RosteredStart, RosteredEnd, ErrorCode, Latitude_Start,Longitude_Start,Location_Start) " _
                           & "VALUES ('" & NullToStr(objDR.Item("StaffUID"), False, False, 0L, "") & "', " _
                           & "'" & NullToStr(objDR.Item("clientuid"), False, False, 0L, "") & "', " _
                           & "'" & time_now_quoted & "','" & Recordno & "', " _
                           & "'" & String.Format("{0:yyyy/MM/dd hh:mm:ss tt}", String.Format("{0:dd/MM/yyyy}", NullToStr(objDR.Item("Date"), False, False, 0L, "")) + " " + NullToStr(objDR.Item("Start Time"), False, False, 0L, "")) & "', " _
                           & "'" & String.Format("{0:yyyy/MM/dd hh:mm:ss tt}", String.Format("{0:dd/MM/yyyy}", NullToStr(objDR.Item("Date"), False, False, 0L, "")) + " " + NullToStr(CalculateEndTime(NullToStr(objDR.Item("Start Time"), False, False, 0L, ""), NullToLong(objDR.Item("Duration")) * 5, ""), False, False, 0L, "")) & "', 0,@Longitude,@Latitude,'" & location & "')"

                        ' Setting ROS_PANZTEL_UPDATED to 1 marks the roster as started in the
                        ' tracker; UnStartJob sets it back to 0.
                        SQLStmt_log = SQLStmt_log & ";  Update Roster WITH (ROWLOCK) SET ROS_PANZTEL_UPDATED = 1 WHERE RecordNo = " & Recordno


                    End If
                    If Not objDR.IsClosed Then
                        objDR.Close()
                    End If

                    ' If the join found no row, SQLStmt_log is still empty, so ExecuteNonQuery
                    ' throws and the outer Catch returns False.
                    objCommand.CommandText = SQLStmt_log
                    objCommand.Parameters.AddWithValue("@Longitude", longitude)
                    objCommand.Parameters.AddWithValue("@Latitude", latitude)
                    objCommand.ExecuteNonQuery()

                    ' Ends the job just started, at current_time. Its result is not checked, so
                    ' True is returned once the insert succeeded.
                    EndJob_local(Recordno, cancel, latitude, longitude, location, current_time)

                    Return True
                End Using
            End Using
        Catch ex As Exception
            ' The log captures the token user, the timestamp and both SQL texts, so the failing
            ' statement can be seen.
            mssg = "User:" + security_token_obj.User + vbNewLine + timeStamp + vbNewLine + job_sql + vbNewLine + SQLStmt_log + vbNewLine + ex.ToString

            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Process_SleepOver_Jobs", mssg)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Starts and ends, in one transaction, every shift of a group found by Check_Group_Jobs.
    ''' timeStamp is not a time but the extra SQL filter clause built by the caller and appended to
    ''' each statement, while current_time is the end time for the last shift. Returns True after
    ''' commit and False after a logged rollback.
    ''' </summary>
    Function Process_Group_Jobs(Recordno As String, cancel As Boolean, rosters As Roster_Group, latitude As String, longitude As String, location As String, timeStamp As String, current_time As String) As Boolean
        '
        '   Description: check all jobs on same shift with same server perform carer, attriutes and start before the one select 
        '

        Dim transaction As SqlTransaction = Nothing
        Dim group_sql As String = ""

        Dim msg As String = ""
        Dim time_stamp As String = ""
        ' The clause is spliced into the SQL text as it stands, so it must begin with " and".
        time_stamp = timeStamp.Trim
        Dim CheckCrossshift As String = ""
        Try


            ' LEAD and LAG over the carer's rosters with this client on the date keep only
            ' back-to-back shifts. A shift starting 09:00 with duration 12 ends at 10:00 (12 × 5
            ' minutes), so it is kept if another starts at 10:00 or one before it ended at 09:00.
            ' The defaults of 0 fill the first and last positions.
            CheckCrossshift = " and RecordNo in (Select  Recordno from (   " _
                + " Select  Recordno,[Start Time],duration,left(convert(varchar,DATEADD(Minute,duration*5,[start time]),108),5) end_time " _
                + " ,lead([start time],1,0) over ( order by [date],[start time]) as nextshift_start " _
                + ",Lag(left(convert(varchar,DATEADD(Minute,duration*5,[start time]),108),5),1,0) over ( order by [date],[start time]) as last_shift_End  " _
                + "From Roster Where [Date] ='" + rosters.RosterDate + "' and [Carer Code]='" + rosters.CarerCode + "'  " _
                + " and  [Client Code]='" + rosters.ClientCode + "' ) as app  " _
               + "Where  [Start Time]=last_shift_End or end_time=nextshift_start" + ")"

            ' Inserts one open log row for each matching roster that has none yet, from
            ' Min_Start_Time on, skipping the excluded types and BREAK service types.
            ' ServiceSetting narrows the match only for '!MULTIPLE' and '!INTERNAL' clients, where
            ' it is compared with rosters.ServiceSetting.
            group_sql = "INSERT INTO eziTracker_Log (PeopleID, SiteLoginID, DateTime, JobNo, RosteredStart, RosteredEnd, ErrorCode, Latitude_Start,Longitude_Start,Location_Start)" _
                  + " select '" + rosters.StaffId + "', '" + rosters.PeopleID + "', " _
                  + " convert(varchar(10),[date],112) + ' ' + [start time] as DateTime," _
                  + " Recordno , " _
                  + " convert(varchar(10),[date],112) + ' ' + [start time] ," _
                  + " convert(varchar(10),[date],112) + ' ' + convert(varchar(5), dateadd(n,duration*5,convert(varchar,[start time],114)),114),0,@Longitude,@Latitude,'" + location + "'" _
                  + " from Roster r with (nolock) " _
                  + " where [date]='" + rosters.RosterDate + "' and [Carer Code]='" + rosters.CarerCode + "' " _
                  + " and (case when [Client Code]  in ('!MULTIPLE','!INTERNAL')  then isnull([ServiceSetting],'') else '' end)='" + rosters.ServiceSetting + "' " _
                  + " and [Client Code]='" + rosters.ClientCode + "' and convert(time, [start time],114)>=convert(time, + ' " + rosters.Min_Start_Time + "',114) " + time_stamp + " and RecordNo not in" _
                  + " (select JobNo from eziTracker_Log with (nolock) where JobNo=r.RecordNo) and r.[type] not in (9,13,14,15)" _
                  + " and [service Type] not in (select [title] from itemtypes where isnull(minorgroup,'')='BREAK' )" + CheckCrossshift

            ' The roster flag update runs in the same batch, so inserted rows and flags commit or
            ' roll back together.
            group_sql = group_sql + ";  Update Roster WITH (ROWLOCK) SET ROS_PANZTEL_UPDATED = 1 WHERE [date]='" + rosters.RosterDate + "' and [Carer Code]='" + rosters.CarerCode + "' " _
                  + " and [Client Code]='" + rosters.ClientCode + "' and convert(time, [start time],114)>convert(time,' " + rosters.Min_Start_Time + "',114)" + time_stamp _
                   + " and [type] not in (9,13,14,15)" _
                  + " and [service Type] not in (select [title] from itemtypes where isnull(minorgroup,'')='BREAK' )" + CheckCrossshift


            Using dbconn As SqlConnection = GetConnection()
                dbconn.Open()

                ' Both ExecuteNonQuery calls share this transaction, so the start rows and the end
                ' updates below are all kept or all discarded.
                transaction = dbconn.BeginTransaction
                'All shifts date, type , duration, recordno
                Using objCommand As New SqlCommand(group_sql, dbconn, transaction)
                    objCommand.Parameters.AddWithValue("@Latitude", latitude)
                    objCommand.Parameters.AddWithValue("@Longitude", longitude)
                    objCommand.ExecuteNonQuery()

                    ' Ends every open log row of a shift starting before Max_StartTime at its
                    ' rostered end. WorkDuration is in hours, so 90 rostered minutes give 1.5.
                    group_sql = "Update eziTracker_log WITH (ROWLOCK) set " _
                                   & " LODateTime  = convert(varchar(10),[date],111) + ' ' + convert(varchar(5), dateadd(n,duration*5,convert(varchar,[start time],114)),114) , " _
                                   & " WorkDuration = Convert(Decimal(15, 4), DATEDIFF(n, RosteredStart, RosteredEnd))/60 ,Latitude_End=@Latitude,Longitude_End=@Longitude,Location_End='" + location + "' from eziTracker_log t,Roster r WHERE t.JobNo=r.RecordNo and LoDateTime is null and JobNo in (" _
                                   & " select RecordNo from Roster WHERE [date]='" + rosters.RosterDate + "' and [Carer Code]='" + rosters.CarerCode + "' " _
                                      & " and (case when [Client Code]  in ('!MULTIPLE','!INTERNAL') then isnull([ServiceSetting],'') else '' end)='" + rosters.ServiceSetting + "' " _
                                      & " and [Client Code]='" + rosters.ClientCode + "' and convert(time, [start time],114)<convert(time, '" + rosters.Max_StartTime + "',114) " + time_stamp + ")" + CheckCrossshift
                    'select end time for already started job with diff end time command
                    group_sql = group_sql + ";" _
                             + "Update eziTracker_log WITH (ROWLOCK) " _
                             + " set   LODateTime  = convert(varchar,@CurrentTime,114) , " _
                             + " WorkDuration = Convert(Decimal(15, 4), DATEDIFF(n, DateTime, convert(varchar,@CurrentTime,114)))/60 ,Latitude_End=@Latitude,Longitude_End=@Longitude,Location_End='" + location + "' from eziTracker_log t,Roster r WHERE t.JobNo=r.RecordNo  and LoDateTime is null and JobNo in (" _
                                   & " select RecordNo Roster WHERE [date]='" + rosters.RosterDate + "' and [Carer Code]='" + rosters.CarerCode + "' " _
                                      & " and (case when [Client Code]  in ('!MULTIPLE','!INTERNAL') then isnull([ServiceSetting],'') else '' end)='" + rosters.ServiceSetting + "' " _
                                      & " and [Client Code]='" + rosters.ClientCode + "' and convert(time, [start time],114)=convert(time, ' " + rosters.Max_StartTime + "',114)" + time_stamp + ")"

                    ' The second statement uses @CurrentTime instead of the rostered end for both
                    ' LODateTime and WorkDuration, and filters on a start time equal to
                    ' Max_StartTime. A Nothing current_time is bound as ''.
                    objCommand.CommandText = group_sql
                    objCommand.Parameters.AddWithValue("@CurrentTime", If(current_time, ""))
                    objCommand.ExecuteNonQuery()

                    ' Commits only after both batches succeed; an exception before this point
                    ' leads the Catch to roll back.
                    transaction.Commit()
                End Using
                dbconn.Close()
                dbconn.Dispose()
            End Using
            Process_Group_Jobs = True

        Catch ex As Exception
            msg = ex.ToString
            ' transaction.Connection is Nothing once the transaction has committed or rolled back,
            ' so the guard skips Rollback when the failure came after Commit.
            If Not IsNothing(transaction) AndAlso Not IsNothing(transaction.Connection) Then
                transaction.Rollback()
            End If
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Process_Group_Jobs", msg)
            Return False
        Finally
            If Not IsNothing(transaction) Then
                transaction.Dispose()
            End If
        End Try

    End Function
    ''' <summary>
    ''' Reverses a start: deletes every tracker row of the job and clears ROS_PANZTEL_UPDATED. There
    ''' is no token step, so Recordno must already be a roster record number. The two statements are
    ''' not in a transaction, so if the second fails the deletion stays and False is returned.
    ''' </summary>
    Function UnStartJob(Recordno As String) As Boolean
        Try

            SqlStmt = "DELETE FROM eziTracker_Log WHERE Jobno = @RecordNo"


            Using dbconn As SqlConnection = GetConnection()
                Using objCommand As New SqlCommand(SqlStmt, dbconn)
                    objCommand.Parameters.AddWithValue("@RecordNo", Recordno)
                    dbconn.Open()
                    objCommand.ExecuteNonQuery()

                    objCommand.CommandText = "Update Roster WITH (ROWLOCK) SET ROS_PANZTEL_UPDATED = 0 WHERE RecordNo  = @RecordNo"
                    objCommand.ExecuteNonQuery()
                    Return True
                End Using
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "UnStartJob", ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the current time at the client of the roster record as "yyyy/MM/dd HH:mm". It shifts
    ''' server time by the recipient's TimezoneOffset in hours, with null counting as 0, so an
    ''' offset of 2 adds two hours. Style 111 gives the date with slashes, and the left five
    ''' characters of the time give HH:mm.
    ''' </summary>
    Function getFormatedCurrentDateTime(RecordNo As String) As String
        Try
            SqlStmt = "select convert(varchar, dateAdd(HOUR,isnull(TimezoneOffset,0),getDate()),111) + ' ' + isnull(left(convert(time, (dateAdd(HOUR,isnull(TimezoneOffset,0),getDate())),111),5),'') Curr_Time " _
                & " from Recipients r, Roster t where t.[Client Code]=r.AccountNo and t.RecordNo=@RecordNo"
            Using dbconn As SqlConnection = GetConnection()
                Using objCommand As New SqlCommand(SqlStmt, dbconn)
                    objCommand.Parameters.AddWithValue("@RecordNo", RecordNo)
                    dbconn.Open()

                    Dim objDR As SqlDataReader = objCommand.ExecuteReader()
                    ' If no row matches, Read returns False and Item throws, so the Catch logs it
                    ' and falls back to the server's local time.
                    objDR.Read()
                    Return objDR.Item("Curr_Time")
                End Using
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "UnStartJob", ex.ToString)
            Return getFormatedCurrentDateTime()
        End Try
    End Function

    ''' <summary>
    ''' Uses the same "yyyy/MM/dd HH:mm" layout as the query above, from the server clock with no
    ''' timezone offset.
    ''' </summary>
    Function getFormatedCurrentDateTime() As String
        Dim s As String = Now.ToString
        Return Now.ToString("yyyy/MM/dd") + " " + Now.Hour.ToString("00") + ":" + Now.Minute.ToString("00")

    End Function


    ''' <summary>
    ''' Resolves the token to a roster record and ends the job through the Process_End_Job stored
    ''' procedure, or hands a cancel to UnEndJob first. Returns False on a rejected token or a
    ''' logged exception.
    ''' </summary>
    Function EndJob(Recordno As String, cancel As Boolean, Latitude As String, Longitude As String, Location As String, Optional timeStamp As String = "") As Boolean
        'log the end time and the location 
        Dim security_token_obj As Security_Token = Nothing
        security_token_obj = Check_Security_Token(Recordno)
        If Authenticate_Security_Token(security_token_obj.User, security_token_obj.p) = True Then
            Recordno = security_token_obj.Parameter_Value
        Else
            Return False
        End If

        If IsNothing(Latitude) Or Latitude = "" Then
            Latitude = "0"
        End If
        If IsNothing(Longitude) Or Longitude = "" Then
            Longitude = "0"
        End If
        If IsNothing(Location) Or Location = "" Then
            Location = "-"
        End If
        ' A cancel returns before the quote doubling and the procedure call, so @cancel below is
        ' always False.
        If cancel = True Then
            Return UnEndJob(Recordno)
        End If
        Location = Location.Replace("'", "''")
        Dim Updated As Boolean = False

        Try
            SqlStmt = "Process_End_Job"

            Using dbconn As SqlConnection = GetConnection()
                Using objCommand As New SqlCommand(SqlStmt, dbconn)
                    dbconn.Open()
                    objCommand.CommandType = CommandType.StoredProcedure
                    objCommand.Parameters.AddWithValue("@RecordNo", Recordno)
                    objCommand.Parameters.AddWithValue("@cancel", cancel)
                    objCommand.Parameters.AddWithValue("@Latitude", Latitude)
                    objCommand.Parameters.AddWithValue("@Longitude", Longitude)
                    objCommand.Parameters.AddWithValue("@Location", Location)
                    objCommand.Parameters.AddWithValue("@timeStamp", timeStamp)
                    ' The row count converts to a Boolean but is then overwritten with True, so
                    ' the result only says the call did not throw.
                    Updated = objCommand.ExecuteNonQuery

                    Updated = True
                End Using
                dbconn.Close()
                dbconn.Dispose()
            End Using
        Catch ex As Exception

            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "EndJob", "User:" + security_token_obj.User + vbNewLine + ex.ToString)
            Updated = False
        End Try

        Return Updated
    End Function
    ''' <summary>
    ''' Same token step, defaults, cancel branch and Process_End_Job call as EndJob; failures are
    ''' logged under the EndJob name.
    ''' </summary>
    Function EndJob_local_new(Recordno As String, cancel As Boolean, Latitude As String, Longitude As String, Location As String, Optional timeStamp As String = "") As Boolean
        'log the end time and the location 
        Dim security_token_obj As Security_Token = Nothing
        security_token_obj = Check_Security_Token(Recordno)
        If Authenticate_Security_Token(security_token_obj.User, security_token_obj.p) = True Then
            Recordno = security_token_obj.Parameter_Value
        Else
            Return False
        End If

        If IsNothing(Latitude) Or Latitude = "" Then
            Latitude = "0"
        End If
        If IsNothing(Longitude) Or Longitude = "" Then
            Longitude = "0"
        End If
        If IsNothing(Location) Or Location = "" Then
            Location = "-"
        End If
        If cancel = True Then
            Return UnEndJob(Recordno)
        End If
        Location = Location.Replace("'", "''")
        Dim Updated As Boolean = False

        Try
            SqlStmt = "Process_End_Job"

            Using dbconn As SqlConnection = GetConnection()
                Using objCommand As New SqlCommand(SqlStmt, dbconn)
                    dbconn.Open()
                    objCommand.CommandType = CommandType.StoredProcedure
                    objCommand.Parameters.AddWithValue("@RecordNo", Recordno)
                    objCommand.Parameters.AddWithValue("@cancel", cancel)
                    objCommand.Parameters.AddWithValue("@Latitude", Latitude)
                    objCommand.Parameters.AddWithValue("@Longitude", Longitude)
                    objCommand.Parameters.AddWithValue("@Location", Location)
                    objCommand.Parameters.AddWithValue("@timeStamp", timeStamp)
                    Updated = objCommand.ExecuteNonQuery
                    Updated = True
                End Using
                dbconn.Close()
                dbconn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "EndJob", "User:" + security_token_obj.User + vbNewLine + ex.ToString)
            Updated = False
        End Try

        Return Updated
    End Function
    ''' <summary>
    ''' Ends a job whose Recordno is already a roster number, with no token step. When
    ''' Check_Group_Jobs finds more than one group shift started by timeStamp, Process_Group_Jobs
    ''' ends the whole group; otherwise the job's own log row is closed at timeStamp.
    ''' </summary>
    Function EndJob_local(Recordno As String, cancel As Boolean, Latitude As String, Longitude As String, Location As String, Optional timeStamp As String = "") As Boolean
        'log the end time and the location 
        If IsNothing(Latitude) Or Latitude = "" Then
            Latitude = "0"
        End If
        If IsNothing(Longitude) Or Longitude = "" Then
            Longitude = "0"
        End If
        If IsNothing(Location) Or Location = "" Then
            Location = "-"
        End If

        If IsNothing(timeStamp) Or timeStamp = "" Then
            timeStamp = Now.ToString("yyyy/MM/dd HH:mm")
        End If

        Location = Location.Replace("'", "''")

        Dim TimeSatmpCheck As String = ""
        Dim Group_Service_obj As New Roster_Group
        Try


            ' timeStamp must be "yyyy/MM/dd HH:mm" or longer, since Substring(11) keeps the time;
            ' a timestamp ending in 14:05 keeps shifts starting at or before 14:05. A shorter
            ' string throws here and, like any error in this block, is swallowed so the single-job
            ' path below runs.
            TimeSatmpCheck = " and convert(time,'" + timeStamp.Substring(11).Replace("'", "''") + "',114)>=convert(time, [start time],114)"
            Group_Service_obj = Check_Group_Jobs(Recordno, TimeSatmpCheck)
            ' A single matching shift is handled by the single-job path, and a cancel also skips
            ' the group path.
            If Group_Service_obj.No_Of_Rosters > 1 And Not cancel Then
                Return Process_Group_Jobs(Recordno, cancel, Group_Service_obj, Latitude, Longitude, Location, TimeSatmpCheck, timeStamp)
            End If
        Catch ex As Exception

        End Try

        'NO Group job process single
        Try


            If cancel = True Then
                Return UnEndJob(Recordno)
            End If

            ' @TimeStamp is a string, so convert leaves the text as sent. WorkDuration is in hours
            ' from the row's DateTime, so a start at 09:00 and an end at 11:30 give 150 minutes,
            ' or 2.5. Every log row with this JobNo is updated, and True is returned even when
            ' none matched.
            SqlStmt = "Update eziTracker_log WITH (ROWLOCK) set " _
                      & " LODateTime  = convert(varchar,@TimeStamp,114), " _
                      & " WorkDuration = Convert(Decimal(15, 4), DATEDIFF(n, DateTime, convert(varchar,@TimeStamp,114)))/60 ,Latitude_End=@Latitude,Longitude_End=@Longitude,Location_End='" & Location & "'" _
                      & " WHERE JobNo = @RecordNo"

            Using dbconn As SqlConnection = GetConnection()
                Using objCommand As New SqlCommand(SqlStmt, dbconn)
                    objCommand.Parameters.AddWithValue("@TimeStamp", timeStamp)
                    objCommand.Parameters.AddWithValue("@Latitude", Latitude)
                    objCommand.Parameters.AddWithValue("@Longitude", Longitude)
                    objCommand.Parameters.AddWithValue("@RecordNo", Recordno)
                    dbconn.Open()
                    objCommand.ExecuteNonQuery()
                End Using
                dbconn.Close()
                dbconn.Dispose()
            End Using

            Return True
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "EndJob", ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Describes the group a roster record belongs to: its date, carer, client, recipient and staff
    ''' UniqueIds and ServiceSetting. It then adds the count, record range and start-time range of
    ''' the shifts that can be ended with it. timeStamp is an SQL clause appended to the count
    ''' query. Returns Nothing after a logged exception, which callers must guard against.
    ''' </summary>
    Function Check_Group_Jobs(Recordno As String, timeStamp As String) As Roster_Group
        '
        '   Description: check all jobs on same shift with same server perform carer, attriutes and start before the one select 
        '

        Dim Group_Service_obj As New Roster_Group
        Dim CheckCrossshift As String = ""
        Try
            ' Excluded roster types and BREAK service types return no row here, which leaves the
            ' group empty.
            SqlStmt = "select Date, [Carer code], [client code], rp.UniqueId as RecipientID,stf.UniqueId as staffId," _
                & " Case when [Client Code] in ('!MULTIPLE','!INTERNAL')  then isnull([ServiceSetting],'') else '' end as ServiceSetting " _
                & " from roster rst with (nolock), Recipients rp with (nolock), staff stf with (nolock) where rst.[Client Code]=rp.[AccountNo]" _
                & " and rst.[Carer Code]=stf.[AccountNo] and  Recordno = @RecordNo" + " and rst.[type] not in (9,13,14,15) " _
                & " and [service Type] not in (select [title] from itemtypes where isnull(minorgroup,'')='BREAK' )"
            Using dbconn As SqlConnection = GetConnection()
                Using objCommand As New SqlCommand(SqlStmt, dbconn)
                    objCommand.Parameters.AddWithValue("@RecordNo", Recordno)
                    dbconn.Open()
                    Dim objDR As SqlDataReader = objCommand.ExecuteReader()
                    Group_Service_obj.No_Of_Rosters = 0
                    If objDR.Read Then

                        Group_Service_obj.CarerCode = NullToStr(objDR.Item("Carer Code").ToString, False, False, 0L, "")
                        Group_Service_obj.ClientCode = NullToStr(objDR.Item("client code").ToString, False, False, 0L, "")
                        Group_Service_obj.PeopleID = NullToStr(objDR.Item("RecipientID").ToString, False, False, 0L, "")
                        Group_Service_obj.StaffId = NullToStr(objDR.Item("staffId").ToString, False, False, 0L, "")
                        Group_Service_obj.RosterDate = NullToStr(objDR.Item("Date").ToString, False, False, 0L, "")
                        Group_Service_obj.ServiceSetting = NullToStr(objDR.Item("ServiceSetting").ToString, False, False, 0L, "")
                        Group_Service_obj.RecordNo = Recordno

                    End If
                    If Not objDR.IsClosed Then
                        objDR.Close()
                    End If
                    ' When the first query found nothing, CarerCode is not filled, and the object
                    ' returns with No_Of_Rosters 0, which both callers treat as no group.
                    If IsNothing(Group_Service_obj.CarerCode) Then
                        Return Group_Service_obj
                    End If
                    ' Unlike the window in Process_Group_Jobs, this one takes only rows with an
                    ' empty ServiceSetting and also includes BREAK service types, so a break
                    ' between two shifts keeps them adjacent. LEAD's default of '0' marks the
                    ' day's last shift, which is kept so that a final shift with nothing after it
                    ' still counts.
                    CheckCrossshift = ""
                    'Precheck 
                    ' Sleepover Last shift with 0 rosters afternextshift 
                    CheckCrossshift = " and RecordNo in (Select  Recordno from (   " _
                        + " Select  Recordno,[Start Time],duration,left(convert(varchar,DATEADD(Minute,duration*5,[start time]),108),5) end_time " _
                        + " ,lead([start time],1,0) over ( order by [date],[start time]) as nextshift_start " _
                        + ",Lag(left(convert(varchar,DATEADD(Minute,duration*5,[start time]),108),5),1,0) over ( order by [date],[start time]) as last_shift_End  " _
                        + "From Roster Where [Date] ='" + Group_Service_obj.RosterDate + "' and [Carer Code]='" + Group_Service_obj.CarerCode + "'   " _
                        + "And (case when [Client Code] in ('!MULTIPLE','!INTERNAL') then isnull([ServiceSetting],'') else '' end)=''  " _
                        + "And ([Client Code]='" + Group_Service_obj.ClientCode + "' or  [service Type] in (select [title] from itemtypes where isnull(minorgroup,'')='BREAK' )) " _
                        + " ) As app  " _
                       + "Where  [Start Time]=last_shift_End Or end_time=nextshift_start Or nextshift_start='0'  " + ")"

                    ' Counts shifts on the same date, carer, client and ServiceSetting that start
                    ' no earlier than this record, are not yet ended in the tracker log, are not
                    ' BREAK items and lie in the back-to-back window. Start times are cut to
                    ' HH:mm, and Min_Start_Time and Max_StartTime bound the statements of
                    ' Process_Group_Jobs.
                    SqlStmt = "select count(*) Rosters, max(RecordNo) as Max_RecordNo, Min(RecordNo) as Min_RecordNo," _
                             + " min(convert(varchar(5),[start time],114)) as Min_Start_Time,max(convert(varchar(5),[start time],114)) as Max_Start_Time " & _
                             " from roster r with (nolock) where Date='" + Group_Service_obj.RosterDate + "' and [Carer code]='" + Group_Service_obj.CarerCode + "' and [client code]='" + Group_Service_obj.ClientCode + "'" + timeStamp _
                              + " and (case when [Client Code] in ('!MULTIPLE','!INTERNAL') then isnull([ServiceSetting],'') else '' end)='" + Group_Service_obj.ServiceSetting + "' " _
                              + " and convert(time,[start time],114)>=(select convert(time,[start time],114) from roster with (nolock) where recordNo=@RecordNo)" _
                              + " and RecordNo not in (select JobNo from eziTracker_Log with (nolock) where LoDateTime is not null and JobNo=r.RecordNo) and [service Type] not in " _
                              + "(select [title] from itemtypes where isnull(minorgroup,'')='BREAK' )" + CheckCrossshift
                    If Not objDR.IsClosed Then
                        objDR.Close()
                    End If
                    objCommand.CommandText = SqlStmt
                    objDR = objCommand.ExecuteReader()

                    If objDR.Read Then
                        Group_Service_obj.No_Of_Rosters = 0
                        ' A count of 0 leaves the record and time fields unset, so only
                        ' No_Of_Rosters can be relied on then.
                        If objDR.Item("Rosters") > 0 Then
                            Group_Service_obj.No_Of_Rosters = NullToStr(objDR.Item("Rosters"), False, False, 0L, "")
                            Group_Service_obj.Max_RecordNo = NullToStr(objDR.Item("Max_RecordNo").ToString, False, False, 0L, "")
                            Group_Service_obj.Min_RecordNo = NullToStr(objDR.Item("Min_RecordNo").ToString, False, False, 0L, "")
                            Group_Service_obj.Min_Start_Time = NullToStr(objDR.Item("Min_Start_Time").ToString, False, False, 0L, "")
                            Group_Service_obj.Max_StartTime = NullToStr(objDR.Item("Max_Start_Time").ToString, False, False, 0L, "")

                        End If
                    End If
                    If Not objDR.IsClosed Then
                        objDR.Close()
                    End If
                    Return Group_Service_obj

                End Using
            End Using

        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Check_Group_Jobs", ex.ToString)
            Return Nothing
        End Try

    End Function

End Class

Imports System.Data.SqlClient

Partial Public Class DAL_Roster

    ' DeviceReminders.Status: queued (waiting for its time), ready for the devices (set by
    ' Create_Pushups), and delivered (handed to the device by getDevice_Active_Reminders).
    Const Reminder_Queued As String = "QUEUED"
    Const Reminder_Ready As String = "READY"
    Const Reminder_Delivered As String = "DELIVERED"

    ''' <summary>
    ''' Queues one reminder for the worker in StaffCode, due now. The devices get it through
    ''' getDevice_Active_Reminders once Create_Pushups has made it ready.
    ''' </summary>
    Public Function Generate_Pushups(ByVal StaffCode As String, ByVal Message_Title As String, ByVal Message_Body As String) As Boolean
        ' Roster_Date handling aside, every public method here starts the same way: the incoming
        ' code is read as a security token, and only when Authenticate_Security_Token accepts its
        ' user and p is the argument replaced by the token's Parameter_Value, which is the value
        ' actually used in SQL. If authentication fails, this method returns False and writes
        ' nothing.
        Dim Token As Security_Token = Check_Security_Token(StaffCode)
        If Authenticate_Security_Token(Token.User, Token.p) Then
            StaffCode = Token.Parameter_Value
        Else
            Return False
        End If
        Try
            ' The same @StaffCode fills both UserID and DestinationStaff, so the reminder goes to
            ' its own worker, and Read_Device_Reminders finds it through either column. Because
            ' ActivationDateTime is getDate(), the row is already due at the next Create_Pushups
            ' run. SqlStmt is not declared in this method, so its value is shared with the other
            ' methods that set it.
            SqlStmt = "Insert into DeviceReminders (UserID,ActivationDateTime,Detail,Status,DestinationStaff) values (@StaffCode,getDate(),@Detail,@Status,@StaffCode)"
            Using SqlConn As SqlConnection = GetConnection()
                Using SqlCmd As New SqlCommand(SqlStmt, SqlConn)
                    SqlConn.Open()
                    SqlCmd.Parameters.AddWithValue("@StaffCode", If(StaffCode, ""))
                    ' Null parts become empty. For example, title "Shift" with body Nothing is
                    ' stored as "Shift" followed by a bare newline.
                    SqlCmd.Parameters.AddWithValue("@Detail", If(Message_Title, "") & vbNewLine & If(Message_Body, ""))
                    SqlCmd.Parameters.AddWithValue("@Status", Reminder_Queued)
                    SqlCmd.ExecuteNonQuery()
                End Using
            End Using
            Return True
        Catch ex As Exception
            ' Any database error is logged with the token's user, and the caller sees only False.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Generate_Pushups", "User:" & Token.User & vbNewLine & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Run by the Global_asax timer, outside any request: marks the queued reminders whose time
    ''' has come as ready, once each. Error_Log needs a request, so a failed run is only skipped;
    ''' the next tick tries again.
    ''' </summary>
    Public Sub Create_Pushups()
        Try
            Using SqlConn As SqlConnection = GetConnection()
                ' Only QUEUED rows whose time has passed change. READY and DELIVERED rows are
                ' never touched, so running the update again on a later tick does nothing to rows
                ' already moved. Rows with a future ActivationDateTime wait for a later tick.
                Using SqlCmd As New SqlCommand("Update DeviceReminders set Status=@Ready where Status=@Queued and ActivationDateTime<=getDate()", SqlConn)
                    SqlConn.Open()
                    SqlCmd.Parameters.AddWithValue("@Ready", Reminder_Ready)
                    SqlCmd.Parameters.AddWithValue("@Queued", Reminder_Queued)
                    SqlCmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns every reminder of the user whatever its status and changes no rows. Returns Nothing
    ''' when the token fails.
    ''' </summary>
    Public Function getDevice_Reminders(ByVal UserID As String) As List(Of DeviceReminders)
        Return Read_Device_Reminders(UserID, False)
    End Function

    ''' <summary>
    ''' The ready reminders of the user; those returned are marked delivered, so the device gets
    ''' each once.
    ''' </summary>
    Public Function getDevice_Active_Reminders(ByVal UserID As String) As List(Of DeviceReminders)
        Return Read_Device_Reminders(UserID, True)
    End Function

    ''' <summary>
    ''' Callers can tell a failed token (Nothing) from a database error or no reminders (an empty
    ''' list). With Active_Only, the rows read are then moved from READY to DELIVERED on the same
    ''' connection.
    ''' </summary>
    Private Function Read_Device_Reminders(ByVal UserID As String, ByVal Active_Only As Boolean) As List(Of DeviceReminders)
        Dim Token As Security_Token = Check_Security_Token(UserID)
        If Authenticate_Security_Token(Token.User, Token.p) Then
            UserID = Token.Parameter_Value
        Else
            Return Nothing
        End If
        Dim lst As New List(Of DeviceReminders)
        Try
            ' Style 120 with varchar(19) returns the time as text in the form yyyy-mm-dd hh:mi:ss.
            ' A row matches when the user is either its owner or its destination.
            SqlStmt = "Select Recordnumber,UserID,convert(varchar(19),ActivationDateTime,120) as ActivationDateTime,Detail,Status,MessageGroup,ExternalID,DestinationStaff From DeviceReminders where (UserID=@UserID or DestinationStaff=@UserID)"
            If Active_Only Then SqlStmt = SqlStmt & " and Status=@Status"
            ' Recordnumber breaks ties between reminders due at the same moment, so the order is
            ' stable.
            SqlStmt = SqlStmt & " order by ActivationDateTime,Recordnumber"
            Using SqlConn As SqlConnection = GetConnection()
                Using SqlCmd As New SqlCommand(SqlStmt, SqlConn)
                    SqlConn.Open()
                    SqlCmd.Parameters.AddWithValue("@UserID", If(UserID, ""))
                    ' @Status is added in both modes even though only the active query uses it in
                    ' the select. The delivered update below reuses it so that it changes only
                    ' rows still READY.
                    SqlCmd.Parameters.AddWithValue("@Status", Reminder_Ready)
                    Using reader As SqlDataReader = SqlCmd.ExecuteReader()
                        Do While reader.Read()
                            Dim itm As New DeviceReminders
                            itm.Recordnumber = NullToStr(reader("Recordnumber"))
                            itm.UserID = NullToStr(reader("UserID"))
                            itm.ActivationDateTime = NullToStr(reader("ActivationDateTime"))
                            itm.Detail = NullToStr(reader("Detail"))
                            itm.Status = NullToStr(reader("Status"))
                            itm.MessageGroup = NullToStr(reader("MessageGroup"))
                            itm.ExternalID = NullToStr(reader("ExternalID"))
                            itm.Staff = NullToStr(reader("DestinationStaff"))
                            lst.Add(itm)
                        Loop
                    End Using
                    ' The reader's Using has ended before the command is reused, which is needed
                    ' because the connection may hold only one open reader. Each row is updated on
                    ' its own without a transaction. If an update throws, the catch logs it and
                    ' the list already read is still returned.
                    If Active_Only Then
                        SqlCmd.CommandText = "Update DeviceReminders set Status=@Delivered where Recordnumber=@Recordnumber and Status=@Status"
                        SqlCmd.Parameters.AddWithValue("@Delivered", Reminder_Delivered)
                        ' The empty value only creates the parameter; the loop sets the real
                        ' Recordnumber for each row.
                        SqlCmd.Parameters.AddWithValue("@Recordnumber", "")
                        For Each itm As DeviceReminders In lst
                            SqlCmd.Parameters("@Recordnumber").Value = itm.Recordnumber
                            SqlCmd.ExecuteNonQuery()
                        Next
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' The logged method name follows the mode, so both public wrappers report under their
            ' own names.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", If(Active_Only, "getDevice_Active_Reminders", "getDevice_Reminders"), "User:" & Token.User & vbNewLine & ex.ToString)
        End Try
        ' An empty list here means either no matching rows or an error already logged.
        Return lst
    End Function

    ''' <summary>
    ''' Writes the worker's unavailability (activity UNAVAILABLE, type 13) into Roster: one row on
    ''' Roster_Date, or, when Cycle names a master-roster cycle, one on each of the cycle's 28 days
    ''' whose weekday Week_Days names ("Mon,Wed" or "Monday,Wednesday"). SleepOver makes the entry
    ''' end at End_Time next day. Returns the last new RecordNo, "0" on failure.
    ''' </summary>
    Public Function Add_Roster_Availability(ByVal Carer_Code As String, ByVal Roster_Date As String, ByVal Start_Time As String, ByVal End_Time As String, ByVal Note As String, ByVal Cycle As String, ByVal Week_Days As String, ByVal Mobile_Device As String, ByVal SleepOver As Boolean, ByVal OverWrite_Existing_Availability As Boolean) As String
        ' "0" is the result for every failure path and for a run that inserts no row.
        Dim recordNumber As String = "0"
        Dim Token As Security_Token = Check_Security_Token(Carer_Code)
        If Authenticate_Security_Token(Token.User, Token.p) Then
            Carer_Code = Token.Parameter_Value
        Else
            Return "0"
        End If
        Try
            Dim BlockNo As Integer = gen_seting.GetBlocks(Start_Time)
            ' At 5 minutes a block, 288 blocks make a day. For example, start 264 (22:00) and end
            ' 72 (06:00) with SleepOver give 72-264+288=96 blocks, which is 8 hours. Without
            ' SleepOver the same times give -192 and are rejected.
            Dim Duration As Integer = gen_seting.GetBlocks(End_Time) - BlockNo + If(SleepOver, 288, 0)
            ' Rejects zero or negative lengths and starts outside one day before anything is
            ' written.
            If Duration <= 0 Or BlockNo < 0 Or BlockNo >= 288 Then Return "0"
            Dim bill_rate As String = "0", bill_unit As String = "HOUR", dataset_type As String = "UNAVAILABLE"
            ' The defaults stand wherever GetBillingRate leaves its out values unchanged.
            GetBillingRate("!INTERNAL", "UNAVAILABLE", bill_rate, bill_unit, dataset_type)

            Dim Dates As New List(Of Date)
            Dim s_Start As String = "", s_End As String = "", s_Status As String = ""
            ' An empty s_Start means Cycle named no master-roster cycle, so only Roster_Date is
            ' used. Otherwise the loop runs inclusively from s_Start to s_End.
            gen_seting.GetMasterDates(Cycle, "Monday", "28", s_Start, s_End, s_Status)
            If s_Start <> "" Then
                For i As Integer = 0 To DateDiff(DateInterval.Day, CDate(s_Start), CDate(s_End))
                    Dim d As Date = CDate(s_Start).AddDays(i)
                    ' The first three letters of the weekday, such as "Mon", are searched
                    ' case-insensitively in Week_Days, so both "Mon,Wed" and "Monday,Wednesday"
                    ' match. An empty Week_Days selects no day, inserts nothing and returns "0".
                    If InStr(1, Week_Days, Left(d.DayOfWeek.ToString, 3), CompareMethod.Text) > 0 Then Dates.Add(d)
                Next
            Else
                ' A Roster_Date that CDate cannot read throws here and ends in the catch with "0".
                Dates.Add(CDate(Roster_Date))
            End If

            ' One connection serves every day, but there is no transaction. If a later day fails,
            ' the days already written stay in Roster while the method returns "0".
            Using SqlConn As SqlConnection = GetConnection()
                SqlConn.Open()
                For Each d As Date In Dates
                    Using SqlCmd As New SqlCommand("", SqlConn)
                        SqlCmd.Parameters.AddWithValue("@Carer", If(Carer_Code, ""))
                        SqlCmd.Parameters.AddWithValue("@Date", gen_seting.GetSqlDate(d))
                        SqlCmd.Parameters.AddWithValue("@Prev", gen_seting.GetSqlDate(d.AddDays(-1)))
                        SqlCmd.Parameters.AddWithValue("@Next", gen_seting.GetSqlDate(d.AddDays(1)))
                        ' The start time is formatted from BlockNo, not copied from Start_Time's
                        ' text.
                        SqlCmd.Parameters.AddWithValue("@StartTime", Calculate_EndTime("00:00", BlockNo))
                        SqlCmd.Parameters.AddWithValue("@BlockNo", BlockNo)
                        ' For a SleepOver entry, EndBlock passes 288 and so reaches into the next
                        ' day.
                        SqlCmd.Parameters.AddWithValue("@EndBlock", BlockNo + Duration)
                        SqlCmd.Parameters.AddWithValue("@Duration", Duration)
                        ' VB's / is floating division, so 96 blocks give 8 and 7 blocks give about
                        ' 0.583.
                        SqlCmd.Parameters.AddWithValue("@Hours", Duration * 5 / 60)
                        SqlCmd.Parameters.AddWithValue("@Year", d.Year)
                        SqlCmd.Parameters.AddWithValue("@Month", d.Month)
                        SqlCmd.Parameters.AddWithValue("@Day", d.Day)
                        SqlCmd.Parameters.AddWithValue("@Notes", If(Note, ""))
                        ' A "$" is stripped before Val. For example, "$25.50" becomes 25.5, and
                        ' text that is not numeric becomes 0.
                        SqlCmd.Parameters.AddWithValue("@BillRate", Val(Replace(bill_rate, "$", "")))
                        SqlCmd.Parameters.AddWithValue("@BillUnit", If(bill_unit, ""))
                        SqlCmd.Parameters.AddWithValue("@HACCType", If(dataset_type, ""))
                        SqlCmd.Parameters.AddWithValue("@user", If(Token.User, ""))
                        SqlCmd.Parameters.AddWithValue("@Mobile_Device", If(Mobile_Device, ""))
                        ' Overlap is judged in 5-minute blocks from midnight of @Date; entries of
                        ' the day before and after count when they run across midnight.
                        If OverWrite_Existing_Availability Then
                            ' Only this carer's UNAVAILABLE rows are removed. For example, a new
                            ' 22:00–06:00 SleepOver entry (blocks 264 to 360) deletes a next-day
                            ' entry at block 12, since 12+288=300 is less than 360. A previous-day
                            ' entry ending at its block 300 also overlaps, since 300-288=12 is
                            ' greater than 264 only when the new start is earlier; here it is not,
                            ' so that entry is kept.
                            SqlCmd.CommandText = "Delete from Roster where [Carer Code]=@Carer and [Service Type]='UNAVAILABLE' and (([Date]=@Date and BlockNo<@EndBlock and BlockNo+Duration>@BlockNo)" _
                                & " or ([Date]=@Prev and BlockNo+Duration-288>@BlockNo) or ([Date]=@Next and BlockNo+288<@EndBlock))"
                            SqlCmd.ExecuteNonQuery()
                        End If
                        ' Client and program are '!INTERNAL', Type is 13 and Status is 1. Pay rate
                        ' is 0, and bill and cost use the same hours. The trailing select
                        ' @@identity makes ExecuteScalar return the new row's key.
                        SqlCmd.CommandText = "Insert into Roster ([Client Code],[Carer Code],Program,[Date],[Start Time],Duration,BlockNo,YearNo,MonthNo,DayNo,[Service Type],[Service Description],Notes,[Type],[Status],[Date Entered],[Date Last Mod],Creator,BillQty,CostQty,BillUnit,CostUnit,[Unit Bill Rate],[Unit Pay Rate],HACCType) " _
                            & "values ('!INTERNAL',@Carer,'!INTERNAL',@Date,@StartTime,@Duration,@BlockNo,@Year,@Month,@Day,'UNAVAILABLE','UNAVAILABLE',@Notes,13,1,getDate(),getDate(),@user,@Hours,@Hours,@BillUnit,@BillUnit,@BillRate,0,@HACCType);select @@identity"
                        ' The key is overwritten for each day, so a multi-day cycle returns only
                        ' the last day's RecordNo.
                        recordNumber = NullToStr(SqlCmd.ExecuteScalar())
                        SqlCmd.CommandText = "Insert into [Audit] (Operator,ActionDate,ActionOn,WhoWhatCode,TraccsUser,AuditDescription) " _
                            & "values (@Mobile_Device,getDate(),'MTA-ROSTER',@RecordNo,@user,'Unavailability Roster Added from Mobile App MTA')"
                        ' @RecordNo can only be added after the insert, because its value is the
                        ' key just created.
                        SqlCmd.Parameters.AddWithValue("@RecordNo", recordNumber)
                        SqlCmd.ExecuteNonQuery()
                    End Using
                Next
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Add_Roster_Availability", "User:" & Token.User & vbNewLine & ex.ToString)
            recordNumber = "0"
        End Try
        ' Turns an empty key from ExecuteScalar into "0", the failure value.
        If recordNumber = "" Then recordNumber = "0"
        Return recordNumber
    End Function

    ''' <summary>
    ''' The worker's paid hours (Duration blocks of 5 minutes, unavailability left out) and KM on
    ''' Roster_Date, as one Paid_Hours in a list; an empty list when the worker has no shifts then.
    ''' </summary>
    Public Function get_Paid_Hours(ByVal AccountNo As String, ByVal Roster_Date As String) As List(Of Paid_Hours)
        Dim Token As Security_Token = Check_Security_Token(AccountNo)
        If Authenticate_Security_Token(Token.User, Token.p) Then
            AccountNo = Token.Parameter_Value
        Else
            ' Returns Nothing for a failed token, but an empty list for no shifts or a logged
            ' error.
            Return Nothing
        End If
        Dim lst As New List(Of Paid_Hours)
        Try
            ' A readable date is normalised by GetSqlDate. Any other text is passed through as it
            ' is, and if SQL rejects it the error is logged and the list stays empty.
            If IsDate(Roster_Date) Then Roster_Date = gen_seting.GetSqlDate(CDate(Roster_Date))
            ' isnull keeps the sums at 0 instead of NULL when nothing matches. Rows with a NULL
            ' Service Type are still counted, because the comparison is made against ''.
            SqlStmt = "Select count(*) as Shifts,isnull(sum(Duration),0) as Blocks,isnull(sum(KM),0) as KM From Roster where [Carer Code]=@AccountNo and [Date]=@Date and isnull([Service Type],'')<>'UNAVAILABLE'"
            Using SqlConn As SqlConnection = GetConnection()
                Using SqlCmd As New SqlCommand(SqlStmt, SqlConn)
                    SqlConn.Open()
                    SqlCmd.Parameters.AddWithValue("@AccountNo", If(AccountNo, ""))
                    SqlCmd.Parameters.AddWithValue("@Date", If(Roster_Date, ""))
                    Using reader As SqlDataReader = SqlCmd.ExecuteReader()
                        ' A worker with only unavailability, or no rows at all, gets no item.
                        If reader.Read() AndAlso Val(NullToStr(reader("Shifts"))) > 0 Then
                            Dim itm As New Paid_Hours
                            ' The stored date is the normalised one, not the caller's original
                            ' text.
                            itm.AccuntNo = AccountNo
                            itm.Roster_Date = Roster_Date
                            ' Blocks times 5 divided by 60, then rounded to two places. For
                            ' example, 100 blocks give 8.33 hours.
                            itm.Daily_Paid_Hours = CStr(Math.Round(Val(NullToStr(reader("Blocks"))) * 5 / 60, 2))
                            itm.Daily_Paid_KM = CStr(Val(NullToStr(reader("KM"))))
                            lst.Add(itm)
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "get_Paid_Hours", "User:" & Token.User & vbNewLine & ex.ToString)
        End Try
        Return lst
    End Function

End Class

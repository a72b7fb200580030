' Reads roster shifts, recipient or staff account lists and checklist definitions for the Time &
' Attendance service, and records daily checklist ticks. Each method that queries the database
' opens the same way: the first argument goes to Check_Security_Token, the token's User and p are
' checked with Authenticate_Security_Token, and on success the argument is replaced by the token's
' Parameter_Value; otherwise the method returns Nothing at once. Each query text is placed in the
' class's SqlStmt member and run on a new connection from GetConnection. Errors go to
' gen_seting.Error_Log with the token's user; the read methods still return what they gathered,
' and addCheckList returns False. The log that getDailyCheckList_log reads is the one addCheckList
' writes, and both key it on today's date as yyyy/mm/dd text.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Net.Mail
Imports TRACCS_WebService.AuthKey

Partial Public Class DAL_Roster

    Public Function getRoster_Datewise(ByVal Client_code As String, rosterDate As String, Optional client As Boolean = False, Optional MobileFutureLimit As String = "10") As List(Of Roster_Info)


        Dim searchtext As String = ""
        Dim obj As Security_Token = Nothing
        Dim UserName As String = "sysmgr"
        obj = Check_Security_Token(Client_code)
        If (Authenticate_Security_Token(obj.User, obj.p)) Then
            Client_code = obj.Parameter_Value
            UserName = obj.User
        Else
            Return Nothing

        End If

        Dim empList As New List(Of Roster_Info)
        Try
            SqlStmt = "[getRoster_date_wise]"
            Using conn As SqlClient.SqlConnection = GetConnection()
                Using cmd As New SqlClient.SqlCommand(SqlStmt, conn)
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.AddWithValue("@CarerCode", Client_code)
                    cmd.Parameters.AddWithValue("@username", UserName)

                    cmd.Parameters.AddWithValue("@RosterDate", rosterDate)
                    conn.Open()
                    Dim reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Dim itm As Roster_Info

                    While reader.Read()
                        itm = New Roster_Info
                        itm.Carer_code = NullToStr(reader("carer code"))

                        ' Placeholder client codes are shown differently: !INTERNAL becomes ADMIN
                        ' and !MULTIPLE shows the row's servicesetting. Actual_Client_Code below
                        ' keeps the raw value.
                        If NullToStr(reader("client code")) = "!INTERNAL" Then
                            itm.Client_code = "ADMIN"
                        ElseIf NullToStr(reader("client code")) = "!MULTIPLE" Then
                            itm.Client_code = NullToStr(reader("servicesetting"))
                        Else
                            itm.Client_code = NullToStr(reader("client code"))
                        End If
                        ' Duration is rounded half up to a whole number by Decimal_Time_Setting,
                        ' so 1.5 becomes "2" and 1.25 becomes "1"; blockNo below is rounded the
                        ' same way.
                        itm.Duration = Decimal_Time_Setting(NullToStr(reader("Duration")))
                        itm.Program = NullToStr(reader("Program"))
                        ' The Date column text is converted to a Date on this call, and
                        ' get_formated_date renders it as day/month/year without zero padding.
                        itm.Roster_Date = get_formated_date(NullToStr(reader("Date")))

                        ' A non-empty ItemType takes precedence over the roster's Service Type.
                        If NullToStr(reader("ItemType")) <> "" Then
                            itm.ServiceType = NullToStr(reader("ItemType"))
                        Else
                            itm.ServiceType = NullToStr(reader("Service Type"))
                        End If
                        itm.Start_Time = NullToStr(reader("start time"))
                        itm.DayNo = NullToStr(reader("Dayno"))
                        itm.Monthno = NullToStr(reader("Monthno"))
                        itm.YearNo = NullToStr(reader("YearNo"))
                        itm.blockNo = Decimal_Time_Setting(NullToStr(reader("blockNo")))
                        itm.Service_Detail = NullToStr(reader("Service Description"))
                        itm.Notes = stripNonValidXMLCharacters(NullToStr(reader("notes"), , , , "-"))
                        itm.Roster_Type = NullToStr(reader("type"), , , , "0")
                        itm.RecordNo = NullToStr(reader("RecordNo"))
                        itm.Started = NullToStr(reader("Started"))
                        itm.Completed = NullToStr(reader("Completed"))
                        itm.Actual_Client_Code = NullToStr(reader("client code"))
                        itm.servicesetting = NullToStr(reader("servicesetting"), , , , "-")
                        itm.TA_LOGINMODE = NullToStr(reader("TA_LOGINMODE2"), , , , 0)
                        itm.TA_EXCLUDEGEOLOCATION = NullToStr(reader("TA_EXCLUDEGEOLOCATION2"), , , , "-")
                        ' Group_Alerts first takes the Group column, then is overwritten with
                        ' MULTIPLE ALERTS when the Group_Alerts count is above 1. A count of 2
                        ' gives MULTIPLE ALERTS, while 1, 0 or null (Val of empty text is 0) keeps
                        ' the group value.
                        itm.Group_Alerts = "-"
                        ' A data reader yields DBNull, not Nothing, for a null column, so this
                        ' test holds on every row and the Group column is always read.
                        If Not IsNothing(reader("Group_Alerts")) Then
                            itm.Group_Alerts = NullToStr(reader("Group"), , , , "-")
                        End If
                        If Val(NullToStr(reader("Group_Alerts"), , , , "")) > 1 Then
                            itm.Group_Alerts = "MULTIPLE ALERTS"
                        End If

                        itm.KM = NullToStr(reader("KM"), , , , 0)
                        empList.Add(itm)
                    End While

                    If Not reader.IsClosed Then
                        reader.Close()
                    End If
                End Using
                conn.Close()
                conn.Dispose()
            End Using
        Catch ex As Exception
            ' obj cannot be Nothing here because its User was already read in the authentication
            ' test; rows read before the error stay in the returned list.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getRoster_Datewise", "User:" & obj.User & vbNewLine & ex.ToString)
        End Try

        Return empList
    End Function
    ''' <summary>
    ''' Returns a day's roster for a client or a carer using inline SQL, limited to item types whose
    ''' appexclude1 is unset and whose PROCESSCLASSIFICATION is OUTPUT or EVENT, skipping type 9
    ''' rows. Each row is mapped through Map_Roster_Info.
    ''' </summary>
    Public Function getCurrent_Roster(ByVal Client_code As String, rosterDate As String, Optional client As Boolean = False, Optional MobileFutureLimit As String = "10") As List(Of Roster_Info)


        Dim searchtext As String = ""
        Dim obj As Security_Token = Nothing
        obj = Check_Security_Token(Client_code)
        If (Authenticate_Security_Token(obj.User, obj.p)) Then
            Client_code = obj.Parameter_Value
        Else
            Return Nothing

        End If

        Dim empList As New List(Of Roster_Info)
        ' A row is kept only when the roster date is at most MobileFutureLimit days before today.
        ' With the default 10, a date 3 days ago gives a difference of 3 and passes, 12 days ago
        ' gives 12 and is dropped, and a future date gives a negative difference and always
        ' passes.
        searchtext = " and dateDiff(Day,convert(date,@RosterDate),getDate())<=@MobileFutureLimit"

        Try

            ' Elapsed time since the roster start, worked out on the server clock. A start at
            ' 09:00:00 read at 11:05:30 gives hh 2 (7530 seconds / 3600) and mm 5, since 7530
            ' seconds % 3600 is 330 and 330 / 60 is 5. The time column joins them as "2:5", with no padding on the minutes.
            Dim curr_time As String = ",convert(varchar,getDate(),108) Curr_Time,DATEDIFF(s, [start time], convert(varchar,getDate(),108)) / 3600 hh " &
                ",  CONVERT(VARCHAR(5), DATEDIFF(s, [start time], convert(varchar,getDate(),108)) % 3600 / 60)  mm" &
                ",CONVERT(VARCHAR(5), (DATEDIFF(s, [start time], convert(varchar,getDate(),108)) / 3600 - DATEDIFF(dd, [start time], convert(varchar,getDate(),108)) * 24) % 3600) + ':' + CONVERT(VARCHAR(5), DATEDIFF(s, [start time], convert(varchar,getDate(),108)) % 3600 / 60)  time"


            ' client True matches the token value against [client code], False against [Carer
            ' Code]; both bind it through the same @ClientCode parameter.
            Select Case client
                Case True
                    ' Started and Completed hold the JobNo of today's tracker log row for this
                    ' roster record (style 112 compares yyyymmdd). They split on whether
                    ' LODateTime is still null and fall back to 0 when no such row exists. The
                    ' geolocation flag prefers the roster row's own value, then the item type's,
                    ' then 0.
                    SqlStmt = "Select  *," &
                        "isnull((select top 1 JobNo from eziTracker_Log where JobNo=r.RecordNo and convert(varchar,datetime,112)=convert(varchar,getDate(),112) and LODateTime is null),0) as Started " &
                        ",isnull((select top 1 JobNo from eziTracker_Log where JobNo=r.RecordNo and convert(varchar,datetime,112)=convert(varchar,getDate(),112) and LODateTime is not null),0) as Completed " &
                        ",isnull(itm.appexclude1,0) as appexclude1 " & curr_time & ",isnull(itm.TA_LOGINMODE,0) as TA_LOGINMODE2, isnull(isnull(r.TA_EXCLUDEGEOLOCATION,itm.TA_EXCLUDEGEOLOCATION),0) as TA_EXCLUDEGEOLOCATION2     from Roster r Join itemtypes itm on itm.Title=r.[Service Type] and isnull(itm.appexclude1,0)=0 and PROCESSCLASSIFICATION IN ('OUTPUT','EVENT')  where [client code]=@ClientCode and [Date]=@RosterDate and [type]<>9 " & searchtext & "  order by convert(date,[date]),convert(datetime,[start time]),RecordNo"
                Case False
                    SqlStmt = "Select  *," &
                        "isnull((select top 1 JobNo from eziTracker_Log where JobNo=r.RecordNo and convert(varchar,datetime,112)=convert(varchar,getDate(),112) and LODateTime is null),0) as Started " &
                        ",isnull((select top 1 JobNo from eziTracker_Log where JobNo=r.RecordNo and convert(varchar,datetime,112)=convert(varchar,getDate(),112) and LODateTime is not null),0) as Completed " &
                        ",isnull(itm.appexclude1,0) as appexclude1 " & curr_time & ",isnull(itm.TA_LOGINMODE,0) as TA_LOGINMODE2, isnull(isnull(r.TA_EXCLUDEGEOLOCATION,itm.TA_EXCLUDEGEOLOCATION),0) as TA_EXCLUDEGEOLOCATION2     from Roster r  Join itemtypes itm on itm.Title=r.[Service Type] and isnull(itm.appexclude1,0)=0  and PROCESSCLASSIFICATION IN ('OUTPUT','EVENT') " &
                        " where [Carer Code]=@ClientCode and [Date]=@RosterDate and [type]<>9" & searchtext & "  order by convert(date,[date]),convert(datetime,[start time]),RecordNo"
            End Select

            Using conn As SqlClient.SqlConnection = GetConnection()
                Using cmd As New SqlClient.SqlCommand(SqlStmt, conn)
                    Dim reader As SqlClient.SqlDataReader
                    cmd.Parameters.AddWithValue("@ClientCode", Client_code)
                    cmd.Parameters.AddWithValue("@RosterDate", rosterDate)
                    ' MobileFutureLimit is sent as text and compared on the server with dateDiff's
                    ' integer, so a non-numeric value fails the query and ends in the Catch below.
                    cmd.Parameters.AddWithValue("@MobileFutureLimit", MobileFutureLimit)
                    conn.Open()
                    reader = cmd.ExecuteReader()

                    While reader.Read()
                        empList.Add(Map_Roster_Info(reader))
                    End While

                    If Not reader.IsClosed Then
                        reader.Close()
                    End If
                End Using
                conn.Close()
                conn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getCurrent_Roster", "User:" & obj.User & vbNewLine & ex.ToString)
        End Try

        Return empList
    End Function

    ''' <summary>
    ''' Rounds the numeric prefix of the text half up: Val reads "2.5" as 2.5, whose fraction 0.5
    ''' sends it to Floor plus 1, giving 3; "2.4" gives 2, and non-numeric text gives 0. For
    ''' negatives Mod gives a negative fraction, so "-2.5" takes the Floor branch and yields -3. The
    ''' Double result comes back as text.
    ''' </summary>
    Public Function Decimal_Time_Setting(blockNo As String) As String
        Dim bn As String = blockNo
        If Val(blockNo) Mod 1 >= 0.5 Then
            bn = Math.Floor(Val(blockNo)) + 1
        Else
            bn = Math.Floor(Val(blockNo))
        End If

        Return bn
    End Function

    ''' <summary>
    ''' No zero padding is applied, so day 5 of month 3 comes out as "5/3/" followed by the year.
    ''' </summary>
    Public Function get_formated_date(dt As Date) As String
        Return CStr(dt.Day) & "/" & CStr(dt.Month) & "/" & CStr(dt.Year)
    End Function

    ''' <summary>
    ''' Returns up to 100 account numbers in ascending order, from active recipients when client is
    ''' True or from all staff when False. Accounts starting with ! are excluded, which drops
    ''' placeholder codes such as !INTERNAL.
    ''' </summary>
    Public Function getRecipients(Fontra As String, Optional client As Boolean = True) As List(Of String)
        Dim obj As Security_Token = Nothing
        obj = Check_Security_Token(Fontra)
        If (Authenticate_Security_Token(obj.User, obj.p)) Then
            Fontra = obj.Parameter_Value
        Else
            Return Nothing

        End If
        Dim rList As New List(Of String)
        Try
            Select Case client
                Case True
                    SqlStmt = "Select top 100 accountNo from Recipients where active=1 and left(accountNo,1)<>'!'  order by AccountNo asc"
                Case False
                    SqlStmt = "Select top 100 accountNo from staff where left(accountNo,1)<>'!'  order by AccountNo asc"
            End Select

            Using conn As SqlClient.SqlConnection = GetConnection()
                Using cmd As New SqlClient.SqlCommand(SqlStmt, conn)
                    Dim reader As SqlClient.SqlDataReader
                    conn.Open()
                    reader = cmd.ExecuteReader()

                    While reader.Read()
                        rList.Add(NullToStr(reader("AccountNo")))

                    End While

                    If Not reader.IsClosed Then
                        reader.Close()
                    End If
                End Using
                conn.Close()
                conn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getRecipients", "User:" & obj.User & vbNewLine & ex.ToString)
        End Try

        Return rList
    End Function

    ''' <summary>
    ''' Lists checklist names tied to item types. HumanResources rows link to ItemTypes through
    ''' PersonID, which holds the item's Recnum as text, and DataDomains entries link by matching
    ''' Description to the HR name. Entries with no EndDate, or one not before today's yyyy/mm/dd
    ''' text, are kept.
    ''' </summary>
    Public Function getCheckList(Fontra As String) As List(Of CheckItem)
        Dim obj As Security_Token = Nothing
        obj = Check_Security_Token(Fontra)
        If (Authenticate_Security_Token(obj.User, obj.p)) Then
            Fontra = obj.Parameter_Value
        Else
            Return Nothing

        End If
        Dim chkList As New List(Of CheckItem)
        Try


            SqlStmt = " Select h.RecordNumber as CheckID, " _
                & " it.Title As ServiceType, " _
                & " d.Description As CheckName, d.user1,d.User2,d.User5,d.EndDate " _
                & " From ItemTypes it " _
                & " inner join HumanResources h On h.PersonID=convert(varchar,it.Recnum) " _
                & " inner Join DataDomains d On d.[Description]=h.name " _
                & " where [Group] ='CHECKLIST' " _
                & " and   (isnull(d.EndDate,'')='' or isnull(d.EndDate,'')>= convert(varchar,getDate(),111))"

            Using conn As SqlClient.SqlConnection = GetConnection()
                Using cmd As New SqlClient.SqlCommand(SqlStmt, conn)
                    Dim reader As SqlClient.SqlDataReader
                    Dim itm As CheckItem
                    conn.Open()
                    reader = cmd.ExecuteReader()

                    While reader.Read()
                        itm = New CheckItem
                        ' Values are assigned straight from the reader without NullToStr, so a
                        ' null CheckID or CheckName raises an error that the Catch logs, leaving
                        ' the items read so far.
                        itm.ItemId = reader("CheckID")
                        itm.ItemName = reader("CheckName")
                        chkList.Add(itm)
                    End While

                    If Not reader.IsClosed Then
                        reader.Close()
                    End If
                End Using
                conn.Close()
                conn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getChecklist", "User:" & obj.User & vbNewLine & ex.ToString)
        End Try

        Return chkList
    End Function

    ''' <summary>
    ''' Returns every Daily Health Check item in the DAILYCHECKLIST domain, with the Embedded column
    ''' surfaced as EmailSupervisorAllowed. Unlike getDailyCheckList_log, it applies no staff group
    ''' filter and carries no check times.
    ''' </summary>
    Public Function getDailyCheckList(Fontra As String) As List(Of DailyCheckItem)
        Dim obj As Security_Token = Nothing
        obj = Check_Security_Token(Fontra)
        If (Authenticate_Security_Token(obj.User, obj.p)) Then
            Fontra = obj.Parameter_Value
        Else
            Return Nothing

        End If
        Dim chkList As New List(Of DailyCheckItem)
        Try

            SqlStmt = " SELECT RecordNumber, Description AS ListItem, Embedded AS EmailSupervisorAllowed, Note as InfoNote " _
                    & " FROM DataDomains " _
                    & " WHERE domain = 'DAILYCHECKLIST' AND User1 = 'Daily Health Check'"

            Using conn As SqlClient.SqlConnection = GetConnection()
                Using cmd As New SqlClient.SqlCommand(SqlStmt, conn)
                    Dim reader As SqlClient.SqlDataReader
                    Dim itm As DailyCheckItem
                    conn.Open()
                    reader = cmd.ExecuteReader()

                    While reader.Read()
                        itm = New DailyCheckItem
                        itm.RecordNumber = reader("RecordNumber")
                        itm.ListItem = reader("ListItem")
                        itm.EmailSupervisorAllowed = reader("EmailSupervisorAllowed")
                        itm.InfoNote = NullToStr(reader("InfoNote"), , , , "-")
                        chkList.Add(itm)
                    End While

                    If Not reader.IsClosed Then
                        reader.Close()
                    End If
                End Using
                conn.Close()
                conn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getDailyCheckList", "User:" & obj.User & vbNewLine & ex.ToString)
        End Try

        Return chkList
    End Function
    ''' <summary>
    ''' Returns the daily health check items for the caller's staff group, along with any time they
    ''' were ticked today. The token's Parameter_Value is matched against UserInfo.Name. The staff
    ''' code found there links to the Staff record and to the log rows written by addCheckList.
    ''' </summary>
    Public Function getDailyCheckList_log(StaffCode As String) As List(Of DailyCheckItem)
        Dim obj As Security_Token = Nothing
        obj = Check_Security_Token(StaffCode)
        If (Authenticate_Security_Token(obj.User, obj.p)) Then
            StaffCode = obj.Parameter_Value
        Else
            Return Nothing

        End If
        Dim chkList As New List(Of DailyCheckItem)
        Try

            ' The LEFT JOIN keeps items that have no log entry today by this user's staff code, and
            ' their date and time come back null. Every matching log row adds its own result row,
            ' so an item checked twice today shows twice. Items are limited to the StaffGroup of the staff record linked to this user
            ' name.
            SqlStmt = "  SELECT li.recordnumber, li.Description AS ListItem, li.Embedded AS EmailSupervisorAllowed, li.Note as InfoNote" _
                & ", cl.DateChecked, cl.Timechecked " _
                & " FROM DataDomains li" _
                & " INNER JOIN UserInfo u ON u.[Name] = @StaffCode " _
                & "INNER JOIN Staff st ON u.StaffCode = st.Accountno" _
                & " LEFT JOIN CheckList_Log cl ON cl.ListItemId = li.Recordnumber AND cl.UserCode = u.StaffCode AND cl.DateChecked = convert(varchar,getDate(),111)" _
                & " WHERE domain = 'DAILYCHECKLIST' AND User1 = 'Daily Health Check'" _
                & " AND li.User2 = st.StaffGroup"

            Using conn As SqlClient.SqlConnection = GetConnection()
                Using cmd As New SqlClient.SqlCommand(SqlStmt, conn)
                    Dim reader As SqlClient.SqlDataReader
                    Dim itm As DailyCheckItem
                    cmd.Parameters.AddWithValue("@StaffCode", StaffCode)
                    conn.Open()
                    reader = cmd.ExecuteReader()

                    While reader.Read()
                        itm = New DailyCheckItem
                        itm.RecordNumber = reader("RecordNumber")
                        itm.ListItem = reader("ListItem")
                        itm.EmailSupervisorAllowed = reader("EmailSupervisorAllowed")
                        itm.InfoNote = NullToStr(reader("InfoNote"), , , , "-")
                        itm.DateChecked = NullToStr(reader("DateChecked"), , , , "")
                        itm.Timechecked = NullToStr(reader("Timechecked"), , , , "")
                        chkList.Add(itm)
                    End While

                    If Not reader.IsClosed Then
                        reader.Close()
                    End If
                End Using
                conn.Close()
                conn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getDailyCheckList_log", "User:" & obj.User & vbNewLine & ex.ToString)
        End Try

        Return chkList
    End Function
    ''' <summary>
    ''' Records the caller's ticks for today. ItemIds is a comma-separated list of item record
    ''' numbers, expanded on the server by the split table function, and each value becomes one
    ''' Checklist_Log row. Sending the same id twice, or submitting again on the same day, inserts
    ''' extra rows that getDailyCheckList_log then shows as repeats. A failed token check returns
    ''' Nothing, which a Boolean result reads as False.
    ''' </summary>
    Public Function addCheckList(StaffCode As String, ItemIds As String) As Boolean
        Dim obj As Security_Token = Nothing
        obj = Check_Security_Token(StaffCode)
        If (Authenticate_Security_Token(obj.User, obj.p)) Then
            StaffCode = obj.Parameter_Value
        Else
            Return Nothing

        End If
        Dim chkList As New List(Of CheckItem)
        Try


            ' DateChecked is stored as today's yyyy/mm/dd text (style 111), the exact form
            ' getDailyCheckList_log compares against. Timechecked keeps the first five characters
            ' of the current time, hours and minutes such as 14:07.
            SqlStmt = "INSERT INTO Checklist_Log(UserCode, ListItemID, DateChecked, Timechecked) " _
                    & " select @StaffCode, *, convert(varchar,getDate(),111) as date, left(convert(time,getDate(),111),5) as ctime " _
                    & " from split(@ItemIds,',')"
            Using conn As SqlClient.SqlConnection = GetConnection()
                Using cmd As New SqlClient.SqlCommand(SqlStmt, conn)
                    cmd.Parameters.AddWithValue("@StaffCode", StaffCode)
                    cmd.Parameters.AddWithValue("@ItemIds", ItemIds)
                    conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
                conn.Close()
                conn.Dispose()
            End Using

        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "addCheckList", "User:" & obj.User & vbNewLine & ex.ToString)
            Return False
        End Try
        Return True
    End Function


End Class

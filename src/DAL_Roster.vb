' Reads and writes roster rows for the Time & Attendance mobile client through SqlClient, mapping
' each result row into Group_Recipient, Program_Recipient or Roster_Info objects with NullToStr
' defaults. Every method except getGroupRoster_Detail first passes its key argument to
' Check_Security_Token and Authenticate_Security_Token; on success the token's Parameter_Value
' replaces that argument, otherwise the method returns Nothing without touching the database. Each
' method opens its own connection from GetConnection and disposes it through Using. Any exception
' is written through gen_seting.Error_Log, and the method then returns whatever it had built so
' far.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Script.Serialization
Imports System.Collections.Generic
Partial Public Class DAL_Roster

    ''' <summary>
    ''' Instance field shared across calls on the same DAL_Roster object; getRoster overwrites it
    ''' with its statement on every call.
    ''' </summary>
    Dim SqlStmt As String
    ''' <summary>
    ''' Used only by the Catch blocks to log exceptions under the "Time &amp; Attendance" and
    ''' "DAL_Roster" labels.
    ''' </summary>
    Dim gen_seting As New General_Setting

    ''' <summary>
    ''' A new, unopened connection on the conStr connection string of Web.config.
    ''' </summary>
    Public Shared Function GetConnection() As SqlConnection
        Return New SqlConnection(DALHelper.ConnectionString)
    End Function


    ''' <summary>
    ''' Returns one Group_Recipient per roster row on Roster_Date in the given service setting, so a
    ''' client with two rows that day appears twice. No security token is checked here. On an
    ''' exception the rows mapped before the failure are still returned.
    ''' </summary>
    Function getGroupRoster_Detail(Roster_Date As String, Start_Time As String, ServiceSettings As String) As List(Of Group_Recipient)

        Dim _stmt As String = ""

        Dim _list As New List(Of Group_Recipient)
        Dim _Info As Group_Recipient = Nothing

        Try

            ' The filters drop the '!MULTIPLE' and '!INTERNAL' placeholder client codes and keep
            ' only codes sorting above '!z'. The left join to transportdetail keeps rows with no
            ' transport record, and isnull then gives them '-' addresses, vehicle '0' and zero
            ' odometer readings. Rows sort by start time, then by pickup address, so pickups in
            ' the same slot come out grouped.
            _stmt = "SELECT re.UniqueId as Personid, IsNull(re.FirstName, '') + ' ' + Isnull(re.[Surname/Organisation], '') AS ClientName,ro.status,isnull(t.PickUpAddress1,'-') as PickUpAddress1,re.AccountNo,ro.RecordNo,ro.[type] as RosterType ,isnull(DropOffAddress1,'-') as DropOffAddress1, isnull(VehicleCode,'0') as VehicleCode, isnull(StartODO,0) as StartODO , isnull(EndODO,0) as EndODO, ro.date, ro.[Start Time]  ,isnull(dbo.getCoordinator_Email(re.AccountNo,'RECIPIENT'),'Coordinator') as Coordinator_Email,isnull(RECIPIENT_COOrdinator,'-') as RECIPIENT_COOrdinator,ro.[Start Time],re.mobility ,ro.time2 as appointmentTime " &
"FROM Roster ro  INNER JOIN Recipients re ON ro.[Client Code] = re.[AccountNo] left join transportdetail t on ro.recordno = t.rosterid  " &
"WHERE  DATE =@Roster_Date AND ServiceSetting =@ServiceSettings  And ro.[Client Code] not in ('!MULTIPLE','!INTERNAL') " &
" And [Client Code] > '!z'  order by ro.[Start Time],t.PickUpAddress1 "


            Using _sqlconnection As SqlConnection = GetConnection()


                Using _SqlCommand As SqlCommand = New SqlCommand(_stmt, _sqlconnection)
                    _SqlCommand.Parameters.AddWithValue("@Roster_Date", Roster_Date)
                    _SqlCommand.Parameters.AddWithValue("@ServiceSettings", ServiceSettings)
                    _SqlCommand.Parameters.AddWithValue("@Start_Time", Start_Time)
                    _sqlconnection.Open()

                    Dim reader As SqlDataReader
                    reader = _SqlCommand.ExecuteReader()

                    ' Each row becomes a fresh Group_Recipient, so list entries never share an
                    ' object.
                    Do While reader.Read()


                        _Info = New Group_Recipient


                        _Info.Name = NullToStr(reader("ClientName"))
                        _Info.AccountNo = NullToStr(reader("AccountNo"))
                        _Info.RecordNo = NullToStr(reader("RecordNo"))
                        _Info.Status = NullToStr(reader("Status"))
                        _Info.RosterType = reader("RosterType")
                        _Info.PickUpAddress1 = NullToStr(reader("PickUpAddress1"), False, False, 0, "-")
                        _Info.DropOffAddress1 = NullToStr(reader("DropOffAddress1"), False, False, 0, "-")
                        _Info.AppointmentTime = NullToStr(reader("AppointmentTime"), False, False, 0, "-")

                        _Info.VehicleCode = NullToStr(reader("VehicleCode"))
                        _Info.StartODO = NullToStr(reader("StartODO"))
                        _Info.EndODO = NullToStr(reader("EndODO"))
                        _Info.Coordinator_Email = NullToStr(reader("Coordinator_Email"))
                        _Info.RECIPIENT_CoOrdinator = NullToStr(reader("RECIPIENT_COOrdinator"))
                        _Info.Personid = NullToStr(reader("Personid"))
                        _Info.Mobility = NullToStr(reader("mobility"), False, False, 0, "-")

                        _Info.roster_date = NullToStr(reader("date"))
                        _Info.Start_Time = NullToStr(reader("Start Time"))
                        ' Taken from the argument rather than the row; the WHERE clause makes the
                        ' two equal.
                        _Info.ServiceSettings = ServiceSettings
                        _list.Add(_Info)

                    Loop

                End Using

                _sqlconnection.Close()
                _sqlconnection.Dispose()

            End Using

        Catch ex As Exception
            ' Logged under the name getGroupRoster_Recipient, so search the error log for that
            ' name rather than this method's name.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getGroupRoster_Recipient", ex.ToString)
        End Try
        Return _list


    End Function

    ''' <summary>
    ''' Adds the comma-separated client codes in AccountNo as attendees of the group shift named by
    ''' the RecordNo token. Each code gets a copy of that roster row with carer '!MULTIPLE', then a
    ''' transport detail row copied from the shift's own. An audit row is written last. Returns the
    ''' last new identity as text, "0" if nothing was read, or Nothing when the token fails.
    ''' </summary>
    Public Function Add_Attendee(ByVal RecordNo As String, ByVal AccountNo As String) As String
        Dim _Token As Security_Token = Check_Security_Token(RecordNo)
        If Authenticate_Security_Token(_Token.User, _Token.p) Then
            RecordNo = _Token.Parameter_Value
        Else
            Return Nothing
        End If

        Dim stmt As String = ""

        Dim _list As New List(Of Group_Recipient)
        Dim id = "0"
        Try


            ' Spaces are not trimmed, and an empty AccountNo still yields one empty element, so
            ' one row with an empty client code is inserted. For example, "C1,C2" gives two
            ' elements bound as @AccountNo0 and @AccountNo1.
            Dim str() As String = AccountNo.Split(",")


            ' Each pass appends one INSERT…SELECT that copies the source row's service, date,
            ' time, rates and setting. It swaps in the indexed client code, stamps both dates with
            ' getdate() and sets the token user as Creator. If the source RecordNo matches no row,
            ' that INSERT adds nothing.
            For i As Int16 = 0 To str.Length - 1
                stmt += ";insert into Roster([Client Code],[Carer Code],[Service Type],[Service Description],[Program],[Date],[Start Time] ,Duration,[Unit Bill Rate],[Unit Pay Rate], YearNo,MonthNo,Dayno,BlockNo,Notes,[Type],[Status],[Date Entered],[Date Last Mod],BillTo,BillQty,CostQty,HACCType, ServiceSetting,BillUnit, CostUnit,Creator) select @AccountNo" & i & ",'!MULTIPLE',[Service Type],[Service Description],[Program],[Date],[Start Time] ,Duration,[Unit Bill Rate],[Unit Pay Rate], YearNo,MonthNo,Dayno,BlockNo,Notes,[Type],[Status],getdate(),getdate(),BillTo,BillQty,CostQty,HACCType,ServiceSetting,BillUnit, CostUnit,@Creator as Creator " & _
                            " from Roster where RecordNo=@RecordNo "
            Next


            ' @@identity gives the last identity value made in this session, so id ends up as the
            ' RecordNo of the last attendee row inserted above. The audit below goes back from it
            ' to the first of them.
            stmt += ";select @@identity"

            ' All inserts and the final select run as one batch on one command, so @@identity is
            ' read in the same session as the inserts.
            Using _sqlconnection As SqlConnection = GetConnection()

                Using _SqlCommand As SqlCommand = New SqlCommand(stmt, _sqlconnection)
                    _SqlCommand.Parameters.AddWithValue("@RecordNo", RecordNo)
                    _SqlCommand.Parameters.AddWithValue("@Creator", _Token.User)
                    ' Binds the numbered parameters with the same index i used to build the
                    ' statement, keeping names and values in step.
                    For i As Int16 = 0 To str.Length - 1
                        _SqlCommand.Parameters.AddWithValue("@AccountNo" & i, str(i))
                    Next
                    _sqlconnection.Open()

                    Dim reader As SqlDataReader
                    reader = _SqlCommand.ExecuteReader()

                    ' The inserts return no result sets, so the first set read is the single value
                    ' from select @@identity.
                    If reader.Read Then

                        id = reader(0)


                    End If


                    ' A second batch uses the source row's date, start time and service setting to
                    ' find every '!MULTIPLE' roster row in that slot. It copies the source row's
                    ' pickup and dropoff addresses into TransportDetail for them, including rows
                    ' that existed before this call.
                    stmt = " Declare @rdate varchar(50),@recordNo int, @startTime varchar(50); Declare @serviceSetting varchar(MAx), @CarerCode varchar(MAX), @pickup varchar(MAX),@dropoff varchar(MAX) " &
                        "Set @recordNo=@RosterRecordNo; " &
                        "Select @rdate=date,@startTime=[Start Time],@serviceSetting=serviceSetting,@CarerCode=@CarerCode from Roster where RecordNo=@recordNo " &
                        " Select @pickup=PickUpAddress1,@dropoff=DropOffAddress1 from TransportDetail where RosterID=@recordNo " &
                        " insert into TransportDetail(Rosterid,PickUpAddress1,DropOffAddress1)  " &
                        " Select RecordNo, @pickup,@dropoff from Roster r " &
                        " where  r.Date= @rdate And r.[Start Time]=@startTime " &
                        " And r.ServiceSetting =@serviceSetting " &
                        " And r.[Carer Code]='!MULTIPLE' "
                    ' Skips rows that already have a TransportDetail record, so repeating the call
                    ' adds no duplicate transport rows.
                    stmt += " And  RecordNo not in (select rosterid from TransportDetail where rosterid=r.RecordNo)"
                    ' The reader must be closed before the same connection can run the next
                    ' command, because a connection allows only one open reader unless multiple
                    ' active result sets are enabled.
                    reader.Close()

                    _SqlCommand.CommandText = stmt
                    ' Clearing drops @RecordNo, @Creator and the numbered @AccountNo parameters
                    ' from the first batch. @RosterRecordNo then stays bound for the audit
                    ' statement below.
                    _SqlCommand.Parameters.Clear()
                    _SqlCommand.Parameters.AddWithValue("@RosterRecordNo", RecordNo)
                    _SqlCommand.ExecuteNonQuery()

                    ' Writes one audit row for each '!MULTIPLE' roster row whose RecordNo is at or
                    ' above @Id, the first attendee row added, in the group shift's service setting. 'MTA' is the operator and
                    ' the token user is the TraccsUser.
                    Dim auditstr As String = "Insert into [Audit] (Operator,ActionDate,ActionOn,WhoWhatCode,TraccsUser,AuditDescription) " &
                        "select  'MTA',getDate(),'New Attendees added with group shift ' + @RosterRecordNo ,convert(varchar,recordNo),@Creator,'Shift Added by Mobile App MTA'  " &
                        "from roster where recordNo>=@Id and [Carer Code]='!MULTIPLE' and servicesetting in (select ServiceSetting from roster where recordNo=@RosterRecordNo)"
                    _SqlCommand.CommandText = auditstr
                    _SqlCommand.Parameters.AddWithValue("@Creator", _Token.User)
                    ' id is text here and is converted to a number for the subtraction. For
                    ' example, last identity "105" with three codes gives 105 - 3 + 1 = 103. That
                    ' is the first of the three new rows if their identities were consecutive.
                    _SqlCommand.Parameters.AddWithValue("@Id", id - str.Length + 1)
                    _SqlCommand.ExecuteNonQuery()
                End Using

                _sqlconnection.Close()
                _sqlconnection.Dispose()

            End Using

        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Add_Attendee", ex.ToString)
        End Try
        ' Returned whether or not the transport and audit steps finished, since a failure there is
        ' only logged.
        Return id

    End Function
    ''' <summary>
    ''' Lists recipients who are admitted and not discharged and have an Active service in a
    ''' TRANSPORT, CENTREBASED or GROUPACTIVITY roster group. Programs whose User2 is MEALS and
    ''' recipients with a blank first name and surname are left out. Returns Nothing when the
    ''' StaffCode token fails and an empty or partial list on an exception.
    ''' </summary>
    Public Function getProgram_Recipients(ByVal StaffCode As String, ByVal MobileFutureLimit As String) As List(Of Program_Recipient)
        Dim _Token As Security_Token = Check_Security_Token(StaffCode)
        If Authenticate_Security_Token(_Token.User, _Token.p) Then
            StaffCode = _Token.Parameter_Value
        Else
            Return Nothing
        End If
        Dim stmt As String = ""
        Dim _list As New List(Of Program_Recipient)
        Dim _Info As Program_Recipient = Nothing
        Try


            ' Grouping by program and service type gives one row per recipient per program and
            ' service-type pair. A recipient with two programs therefore appears twice. Rows sort
            ' by first name, then surname. Title is prefixed to the display name only, not to the
            ' name used in the blank-name test.
            stmt = " SELECT re.UniqueId as Personid, isnull(re.Title,'') + ' ' + IsNull(re.FirstName, '') + ' ' + Isnull(re.[Surname/Organisation], '') AS ClientName, re.AccountNo,s.[ServiceProgram],s.[Service Type],dbo.getCoordinator_Email(re.AccountNo,'RECIPIENT') as Coordinator_Email ," &
            " dbo.getPrimaryAddress(re.AccountNo) as Address, re.Mobility  From SERVICEOVERVIEW s " &
            " Join Recipients re On s.PersonID=re.UniqueID " &
            " left join itemtypes it on it.title = [service type] " &
            " left join humanresourcetypes pr on pr.[name] = serviceprogram " &
            " where  ServiceStatus = 'Active' and  re.AdmissionDate is not null and re.DischargeDate is null " &
            " And PersonID > 'A' AND RosterGroup IN ('TRANSPORT', 'CENTREBASED', 'GROUPACTIVITY') And UPPER(isnull(pr.User2,'')) <> 'MEALS' and  IsNull(re.FirstName, '') + ' ' + Isnull(re.[Surname/Organisation], '') <>''" &
            " Group by s.ServiceProgram,s.[Service Type],re.UniqueId, re.AccountNo,re.Title,re.FirstName,re.[Surname/Organisation], re.Mobility Order by IsNull(re.FirstName,''), Isnull(re.[Surname/Organisation], '')"
            Using _sqlconnection As SqlConnection = GetConnection()
                Using _SqlCommand As SqlCommand = New SqlCommand(stmt, _sqlconnection)
                    _sqlconnection.Open()
                    Dim reader As SqlDataReader
                    reader = _SqlCommand.ExecuteReader()

                    Do While reader.Read()

                        _Info = New Program_Recipient

                        ' Coordinator email, address and mobility come straight from the database
                        ' functions and columns, so they are given the "-" argument. The other
                        ' fields use the plain form.
                        _Info.ClientName = NullToStr(reader("ClientName"))
                        _Info.AccountNo = NullToStr(reader("AccountNo"))
                        _Info.PersonId = NullToStr(reader("Personid"))
                        _Info.Program = NullToStr(reader("ServiceProgram"))
                        _Info.ServiceType = NullToStr(reader("Service Type"))
                        _Info.Coordinator_Email = NullToStr(reader("Coordinator_Email"), False, False, 0, "-")
                        _Info.Address = NullToStr(reader("Address"), False, False, 0, "-")
                        _Info.Mobility = NullToStr(reader("Mobility"), False, False, 0, "-")
                        _list.Add(_Info)
                    Loop
                End Using
                _sqlconnection.Close()
                _sqlconnection.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getProgram_Recipients", ex.ToString)
        End Try
        Return _list

    End Function
    ''' <summary>
    ''' Loads the roster row whose RecordNo comes from the authenticated token. Returns Nothing when
    ''' no row matches or the token fails. If several rows were read, the object from the last one
    ''' is kept.
    ''' </summary>
    Function getRoster(ByVal RecordNo As String) As Roster_Info
        Dim _Token As Security_Token = Nothing
        _Token = Check_Security_Token(RecordNo)
        If Authenticate_Security_Token(_Token.User, _Token.p) Then
            RecordNo = _Token.Parameter_Value
        Else
            Return Nothing
        End If

        Dim _Info As Roster_Info = Nothing
        Try
            ' Stored in the class field rather than a local variable, so the field always holds
            ' the last statement getRoster ran.
            SqlStmt = "Select  * from Roster where [RecordNo]=@RecordNo  order by RecordNo desc"

            Using _sqlconnection As SqlConnection = GetConnection()

                Using _SqlCommand As SqlCommand = New SqlCommand(SqlStmt, _sqlconnection)
                    _SqlCommand.Parameters.AddWithValue("@RecordNo", RecordNo)
                    _sqlconnection.Open()

                    Dim reader As SqlDataReader
                    reader = _SqlCommand.ExecuteReader()

                    ' A new Roster_Info is built for each row read, replacing any earlier one.
                    Do While reader.Read()

                        _Info = New Roster_Info
                        _Info.RecordNo = NullToStr(reader("RecordNo"))
                        _Info.Carer_code = NullToStr(reader("carer code"))
                        _Info.Client_code = NullToStr(reader("client code"))
                        ' Duration and blockNo go through Decimal_Time_Setting, and the date
                        ' through get_formated_date, before storage. Callers receive converted
                        ' values, not raw column text.
                        _Info.Duration = Decimal_Time_Setting(NullToStr(reader("Duration")))
                        _Info.Program = NullToStr(reader("Program"))
                        _Info.Roster_Date = get_formated_date(NullToStr(reader("Date")))
                        _Info.ServiceType = NullToStr(reader("Service Type"))
                        _Info.Start_Time = NullToStr(reader("start time"))
                        _Info.DayNo = NullToStr(reader("Dayno"))
                        _Info.Monthno = NullToStr(reader("Monthno"))
                        _Info.YearNo = NullToStr(reader("YearNo"))
                        _Info.blockNo = Decimal_Time_Setting(NullToStr(reader("blockNo")))

                        _Info.Service_Detail = NullToStr(reader("Service Description"))
                        _Info.Notes = NullToStr(reader("notes"), False, False, 0, "-")
                        _Info.Roster_Type = NullToStr(reader("type"), False, False, 0, "0")

                    Loop
                End Using
                _sqlconnection.Close()
                _sqlconnection.Dispose()
            End Using
        Catch ex As Exception
            ' _Token is always set here, because the method returned earlier when authentication
            ' failed.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getRoster", "User:" + _Token.User + vbCrLf + "User:" + _Token.User + vbCrLf + ex.ToString)
        End Try
        Return _Info
    End Function
    Function getBookingRosters(ByVal AccountNo As String, ByVal username As String, ByVal RecordNo As String) As List(Of Roster_Info)

        Dim _Token As Security_Token = Nothing
        _Token = Check_Security_Token(AccountNo)
        If Authenticate_Security_Token(_Token.User, _Token.p) Then
            AccountNo = _Token.Parameter_Value
        Else
            Return Nothing
        End If

        Dim findList As New List(Of Roster_Info)
        Try
            ' In VB, Nothing compares equal to "", so both a missing and an empty username become
            ' "sysmgr".
            If username = "" Then
                username = "sysmgr"
            End If


            Dim ProcedureName = "getBookingRoster"

            Using conn As Data.SqlClient.SqlConnection = GetConnection()
                Using cmd As New Data.SqlClient.SqlCommand(ProcedureName, conn)
                    conn.Open()
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.AddWithValue("@CarerCode", AccountNo)
                    cmd.Parameters.AddWithValue("@username", username)
                    cmd.Parameters.AddWithValue("@RecordNo", RecordNo)
                    Dim reader As SqlDataReader
                    reader = cmd.ExecuteReader()

                    Do While reader.Read()

                        Dim _Info As New Roster_Info
                        _Info.RecordNo = NullToStr(reader("RecordNo"))
                        _Info.Carer_code = NullToStr(reader("carer code"))
                        ' The display client code maps '!INTERNAL' to "ADMIN" and '!MULTIPLE' to
                        ' the row's service setting; other codes show unchanged.
                        ' Actual_Client_Code further down keeps the raw code.
                        If NullToStr(reader("client code")) = "!INTERNAL" Then
                            _Info.Client_code = "ADMIN"
                        Else
                            If NullToStr(reader("client code")) = "!MULTIPLE" Then
                                _Info.Client_code = NullToStr(reader("servicesetting"))
                            Else
                                _Info.Client_code = NullToStr(reader("client code"))
                            End If
                        End If
                        _Info.Duration = Decimal_Time_Setting(NullToStr(reader("Duration")))
                        _Info.Program = NullToStr(reader("Program"))
                        _Info.Roster_Date = String.Format("{0:yyyy/MM/dd}", NullToStr(reader("Date")))
                        ' A non-empty ItemType wins over the roster's own Service Type.
                        If NullToStr(reader("ItemType")) <> "" Then
                            _Info.ServiceType = NullToStr(reader("ItemType"))
                        Else
                            _Info.ServiceType = NullToStr(reader("Service Type"))

                        End If

                        _Info.MTAServiceType = NullToStr(reader("MTAServiceType"))
                        _Info.Start_Time = NullToStr(reader("start time"))
                        ' Val reads the leading number of the text, so empty or non-numeric text
                        ' becomes 0.
                        _Info.DayNo = Val(NullToStr(reader("Dayno")))
                        _Info.Monthno = Val(NullToStr(reader("Monthno")))
                        _Info.YearNo = Val(NullToStr(reader("YearNo")))
                        ' A null blockNo defaults to "3", which Val turns into 3 before
                        ' Decimal_Time_Setting converts it.
                        _Info.blockNo = Decimal_Time_Setting(Val(NullToStr(reader("blockNo"), False, False, 0, "3")))
                        _Info.Service_Detail = NullToStr(reader("Service Description"))
                        _Info.Notes = NullToStr(reader("notes"), False, False, 0, "-")
                        _Info.Roster_Type = NullToStr(reader("type"), False, False, 0, "0")
                        _Info.Started = NullToStr(reader("Started"), False, False, 0, "0")
                        ' Roster type "9" rows report their own RecordNo as Completed instead of
                        ' the Completed column.
                        If _Info.Roster_Type = "9" Then
                            _Info.Completed = _Info.RecordNo
                        Else
                            _Info.Completed = NullToStr(reader("Completed"), False, False, 0, "0")
                        End If

                        _Info.Actual_Client_Code = NullToStr(reader("client code"), False, False, 0, "")
                        _Info.servicesetting = NullToStr(reader("servicesetting"), False, False, 0, "-")
                        _Info.TA_LOGINMODE = NullToStr(reader("TA_LOGINMODE2"), False, False, 0, 0)
                        ' When TA_EXCLUDEGEOLOCATION converts to True, for example from "1", it is
                        ' used. "0" or null falls back to TA_EXCLUDEGEOLOCATION2. Text CBool
                        ' cannot convert throws, which ends the loop through the Catch.
                        If CBool(NullToStr(reader("TA_EXCLUDEGEOLOCATION"), False, False, 0, "0")) Then
                            _Info.TA_EXCLUDEGEOLOCATION = NullToStr(reader("TA_EXCLUDEGEOLOCATION"), False, False, 0, "0")
                        Else
                            _Info.TA_EXCLUDEGEOLOCATION = NullToStr(reader("TA_EXCLUDEGEOLOCATION2"), False, False, 0, "0")
                        End If

                        ' Group_Alerts starts as "-", may then take the Group column, and is
                        ' replaced below when the count exceeds one.
                        _Info.Group_Alerts = "-"
                        If Not IsNothing(reader("Group_Alerts")) Then
                            _Info.Group_Alerts = NullToStr(reader("Group"), False, False, 0, "-")
                        End If
                        ' A Group_Alerts value of 2 or more overrides the text with "MULTIPLE
                        ' ALERTS". For example, 1 keeps the text set above, while 2 gives
                        ' "MULTIPLE ALERTS".
                        If Val(NullToStr(reader("Group_Alerts"), False, False, 0, "")) > 1 Then
                            _Info.Group_Alerts = "MULTIPLE ALERTS"

                        End If
                        _Info.KM = NullToStr(reader("KM"), False, False, 0, 0)
                        _Info.InfoOnly = NullToStr(reader("InfoOnly"), False, False, 0, 0)
                        _Info.Address = NullToStr(reader("Address"), False, False, 0, "-")
                        _Info.Debtor = NullToStr(reader("Debtor"), False, False, 0, "-")
                        _Info.Fee = NullToStr(reader("Fee"), False, False, 0, "0")
                        _Info.DisplayFeeInApp = NullToStr(reader("DisplayFeeInApp"), False, False, 0, "0")
                        _Info.DisplayDebtorInApp = NullToStr(reader("DisplayDebtorInApp"), False, False, 0, "0")
                        _Info.MinorGroup = NullToStr(reader("MinorGroup"), False, False, 0, "-")
                        _Info.MyOwnCarStatus = NullToStr(reader("MyOwnCarStatus"), False, False, 0, "0")

                        _Info.Disable_Shift_End_Alarm = NullToStr(reader("Disable_Shift_End_Alarm"), False, False, 0, 0)
                        _Info.Disable_Shift_Start_Alarm = NullToStr(reader("Disable_Shift_Start_Alarm"), False, False, 0, "0")

                        ' Added only after every field maps; a row that throws midway is not
                        ' added.
                        findList.Add(_Info)

                    Loop
                End Using
                conn.Close()
                conn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getBookingRosters", "User:" + _Token.User + vbCrLf + ex.ToString)
        End Try
        Return findList
    End Function


End Class

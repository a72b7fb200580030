Imports System.Data.SqlClient
Imports System.Web.Mail
Imports System.Xml
Imports System.Security.Cryptography
Partial Public Class DAL_Roster
#Region "Roster list"

   Public Function getStaff_Recipient_Detail(ByVal AccountNo As String, ByVal MobileFutureLimit As String) As List(Of Recipient)

      Dim token As Security_Token = Nothing
      ' The token lookup sits outside the Try, so an exception raised here is not logged by this
      ' method and reaches the caller.
      token = Check_Security_Token(AccountNo)
      If Authenticate_Security_Token(token.User, token.p) = True Then

         AccountNo = token.Parameter_Value

      Else

         Return Nothing

      End If

      ' Nothing and "" both fall back to "15", so the procedure always receives a non-empty
      ' @MobileFutureLimit.
      If IsNothing(MobileFutureLimit) Then
         MobileFutureLimit = "15"
      End If

      If MobileFutureLimit = "" Then
         MobileFutureLimit = "15"
      End If

      Dim user As String = token.User
      Dim recipient As Recipient = Nothing
      Dim recipient_list As New List(Of Recipient)


      Try
         SqlStmt = "get_Staff_Recipients"
         Using oconn As SqlConnection = GetConnection()

            Using cmd As New SqlCommand(SqlStmt, oconn)
               cmd.CommandType = Data.CommandType.StoredProcedure
               cmd.Parameters.AddWithValue("@Carer_Code", AccountNo)
               cmd.Parameters.AddWithValue("@MobileFutureLimit", MobileFutureLimit)

               oconn.Open()
               Dim oreader As SqlDataReader = cmd.ExecuteReader

               While oreader.Read()
                  recipient = New Recipient
                  ' Missing text columns become "-" through NullToStr, while Personid, PinCode and
                  ' PrimaryAddress default to "0".
                  recipient.AccountNo = NullToStr(oreader("AccountNo"), , , , "-")
                  recipient.Addresses = recipient.Addresses + vbNewLine + NullToStr(oreader("Address"), , , , "-")
                  If recipient.Phone_Numbers = "" Then
                     recipient.Phone_Numbers = NullToStr(oreader("Phone"), , , , "-")
                  Else
                     recipient.Phone_Numbers = recipient.Phone_Numbers + ", " + NullToStr(oreader("Phone"), , , , "-")
                  End If
                  ' Here SpecialConsiderations fill Roster_Alerts and Runsheet_Alerts is fixed at
                  ' "-"; getAll_Recipient_Detail does the reverse.
                  recipient.Roster_Alerts = NullToStr(oreader("SpecialConsiderations"), , , , "-")
                  recipient.Runsheet_Alerts = "-"
                  recipient.Notes = NullToStr(oreader("Notes"), , , , "-")
                  recipient.Personid = NullToStr(oreader("Personid"), , , , "0")
                  recipient.PinCode = NullToStr(oreader("PinCode"), , , , "0")
                  recipient.PrimaryAddress = NullToStr(oreader("PrimaryAddress"), , , , "0")
                  recipient.ACCOUNTINGIDENTIFIER = NullToStr(oreader("ACCOUNTINGIDENTIFIER"), , , , "-")
                  recipient.DateOfBirth = oreader("DateOfBirth")
                  recipient.Age = ""
                  ' A non-blank googleaddress takes precedence. Only when it is null or blank does
                  ' Simple_Address, or "-", apply.
                  If (NullToStr(oreader("googleaddress"), , , , "") <> "") Then
                     recipient.Simple_Address = NullToStr(oreader("googleaddress"), , , , "")
                  Else
                     recipient.Simple_Address = NullToStr(oreader("Simple_Address"), , , , "-")
                  End If
                  ' A date of birth whose text contains "1900" is treated as unknown and leaves
                  ' Age as the empty string set above.
                  If Not recipient.DateOfBirth.Contains("1900") Then
                     ' DateDiff with DateInterval.Year counts year boundaries crossed, not full
                     ' years, so one is subtracted when this year's birthday is still ahead. Take
                     ' someone born in August and checked in March, twenty-four calendar years
                     ' later: DateDiff gives 24, the August anniversary is after today, and Age
                     ' becomes 23.
                     Dim a = DateDiff(DateInterval.Year, DateTime.Parse(recipient.DateOfBirth), Today.Date, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                     If DateTime.Parse(recipient.DateOfBirth).AddYears(a) > Today.Date Then a -= 1
                     recipient.Age = a
                  End If

                  ' Any failure reading or assigning Shift_Goal is swallowed, so the recipient is
                  ' still added with Shift_Goal left as it was.
                  Try
                     recipient.Shift_Goal = oreader("Shift_Goal")
                  Catch ex As Exception
                  End Try


                  recipient_list.Add(recipient)
               End While
               If Not oreader.IsClosed Then oreader.Close()
            End Using
            oconn.Close()
            oconn.Dispose()

         End Using

      Catch ex As Exception
         gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getStaff_Recipient_Detail", "User:" & token.User & vbCrLf & ex.ToString)
      End Try

      Return recipient_list
   End Function

   ''' <summary>
   ''' Returns every active recipient, merging the joined address and phone rows of each account
   ''' into one Recipient. Fontra only carries the security token: after authentication it is
   ''' overwritten, but the query takes no parameter. A rejected token returns Nothing; a database
   ''' error is logged and the partly built list is returned.
   ''' </summary>
   Public Function getAll_Recipient_Detail(ByVal Fontra As String) As List(Of Recipient)
      Dim token As Security_Token = Nothing
      token = Check_Security_Token(Fontra)
      If Authenticate_Security_Token(token.User, token.p) = True Then

         Fontra = token.Parameter_Value

      Else

         Return Nothing

      End If

      Dim recipient As Recipient = Nothing
      Dim recipient_list As New List(Of Recipient)


      Try
         ' Left joins yield one row per address and phone combination, with nulls when a recipient
         ' has neither. Address is Address1 followed by Address2, Suburb and Postcode, each CASE
         ' adding the part with a leading space, or a lone space when the part is blank. Angle
         ' brackets are stripped from descriptions and phone types, and rows are ordered by
         ' account with the primary address first.
         SqlStmt = "SELECT r.AccountNo,p.Personid, " & _
                  " n.PrimaryAddress, REPLACE(REPLACE(n.[Description], '<', ''), '>', '') AS [Type], " & _
                  "       n.Address1 + " & _
                  "       Case WHEN n.Address2 <> '' THEN ' ' + n.Address2 ELSE ' ' END + " & _
                  "       Case WHEN n.Suburb <> '' THEN ' ' + n.Suburb ELSE ' ' END + " & _
                  "       Case WHEN n.Postcode <> '' THEN ' ' + n.Postcode ELSE ' ' END As Address , r.SpecialConsiderations,r.Notes, REPLACE(REPLACE(p.[Type], '<', ''), '>', '')  + '-' + p.Detail as Phone" & _
                  " FROM Recipients r left join NamesAndAddresses n on n.personid=r.UniqueId " & _
                  " left join  PhoneFaxOther p on p.personid=r.UniqueId  " & _
                  " where r.Active=1 " & _
                  "ORDER BY AccountNo, PrimaryAddress DESC, [Type] ASC"

         Using oconn As SqlConnection = GetConnection()

            Using cmd As New SqlCommand(SqlStmt, oconn)

               oconn.Open()
               Dim oreader As SqlDataReader = cmd.ExecuteReader

               While oreader.Read()
                  ' A new Recipient starts only when AccountNo differs from the previous row's, so
                  ' grouping depends on the ORDER BY keeping each account's rows together. If one
                  ' account's rows were separated, it would produce several Recipient objects.
                  If recipient Is Nothing OrElse recipient.AccountNo <> NullToStr(oreader("AccountNo"), , , , "-") Then
                     recipient = New Recipient
                     recipient_list.Add(recipient)
                  End If
                  recipient.AccountNo = NullToStr(oreader("AccountNo"), , , , "-")
                  recipient.Personid = NullToStr(oreader("Personid"), , , , "-")
                  ' Addresses are joined with line breaks and phones with ", ", each null value
                  ' appearing as "-".
                  If recipient.Addresses = "" Then
                     recipient.Addresses = NullToStr(oreader("Address"), , , , "-")
                  Else
                     recipient.Addresses = recipient.Addresses + vbNewLine + NullToStr(oreader("Address"), , , , "-")
                  End If
                  If recipient.Phone_Numbers = "" Then
                     recipient.Phone_Numbers = NullToStr(oreader("Phone"), , , , "-")
                  Else
                     recipient.Phone_Numbers = recipient.Phone_Numbers + ", " + NullToStr(oreader("Phone"), , , , "-")
                  End If
                  recipient.Roster_Alerts = "-"
                  recipient.Runsheet_Alerts = NullToStr(oreader("SpecialConsiderations"), , , , "-")
                  recipient.Notes = NullToStr(oreader("Notes"), , , , "-")
               End While
               If Not oreader.IsClosed Then oreader.Close()
            End Using
            oconn.Close()
            oconn.Dispose()

         End Using

      Catch ex As Exception
         gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getAll_Recipient_Detail", "User:" & token.User & vbCrLf & ex.ToString)
      End Try

      Return recipient_list
   End Function

   ''' <summary>
   ''' Converts a value to a string. Nothing and DBNull give s_Default. Otherwise the value is
   ''' trimmed unless vbNoTrim, upper-cased when vbUcase, and cut to its first vlPos characters when
   ''' vlPos is positive. For "  abcd " with vlPos 2 the result is "ab".
   ''' </summary>
   Function NullToStr(ByVal vvVariant As Object, Optional ByVal vbNoTrim As Boolean = False, Optional ByVal vbUcase As Boolean = False, Optional ByVal vlPos As Long = 0, Optional ByVal s_Default As String = "") As String
      Dim retStr As String = ""
      If IsNothing(vvVariant) Or IsDBNull(vvVariant) Then
         'Nothing and DbNull return ""
         If s_Default <> "" Then
            retStr = s_Default
         Else
            retStr = ""
         End If
      Else
         If vbNoTrim = True Then
            If vbUcase = True Then
               retStr = UCase(vvVariant)
            Else
               retStr = vvVariant
            End If
         Else
            If vbUcase = True Then
               retStr = Trim(UCase(vvVariant))
            Else
               retStr = Trim(vvVariant)
            End If
         End If
         If vlPos > 0 Then
            retStr = Microsoft.VisualBasic.Left(retStr, vlPos)
         End If

      End If
      'Check Default

      If retStr = "" And s_Default <> "" Then
         ' Runs after trimming and truncation, so a value that trims to empty, such as "   " with
         ' s_Default "-", also returns "-".
         retStr = s_Default
      End If

      NullToStr = retStr

   End Function

#End Region

#Region "call_roster_info"
   ''' <summary>
   ''' Lists every roster row for one carer, with staff and recipient unique IDs looked up by
   ''' account number. The inner joins drop roster rows whose client or carer code has no matching
   ''' Recipients or Staff account. Both a rejected token and a database error return Nothing, while
   ''' a carer with no rows gets an empty list.
   ''' </summary>
   Public Function getJobs_Data(ByVal Carer_code As String) As List(Of JobData)

      Dim token As Security_Token = Nothing
      Try
         token = Check_Security_Token(Carer_code)
         If Authenticate_Security_Token(token.User, token.p) = True Then

            Carer_code = token.Parameter_Value

         Else

            Return Nothing

         End If


         Dim jobs As List(Of JobData) = New List(Of JobData)
         SqlStmt = "SELECT st.UniqueID AS StaffUID, ro.[Carer Code], re.UniqueID AS ClientUID, ro.[Client Code], [Date] AS rosterDate, [Start Time], Duration FROM Roster ro INNER JOIN Recipients re ON ro.[Client Code] = re.[Accountno] INNER JOIN Staff st ON ro.[Carer Code] = st.[Accountno] WHERE ro.[Carer code]=@Carer_code"
         Using oconn As SqlConnection = GetConnection()
            Using cmd As New SqlCommand(SqlStmt, oconn)

               Dim job As JobData
               cmd.Parameters.AddWithValue("@Carer_code", Carer_code)

               oconn.Open()
               Dim oreader As SqlDataReader = cmd.ExecuteReader

               While oreader.Read
                  job = New JobData
                  ' Every column, including date, start time and duration, is returned as a
                  ' string, with null becoming "".
                  job.Carer_Code = NullToStr(oreader("Carer Code"), , , , "")
                  job.Client_Code = NullToStr(oreader("Client Code"), , , , "")
                  job.ClientUID = NullToStr(oreader("ClientUID"), , , , "")
                  job.Duration = NullToStr(oreader("Duration"), , , , "")
                  job.rosterDate = NullToStr(oreader("rosterDate"), , , , "")
                  job.StaffUID = NullToStr(oreader("StaffUID"), , , , "")
                  job.Start_Time = NullToStr(oreader("Start Time"), , , , "")
                  jobs.Add(job)

               End While
               If Not oreader.IsClosed Then oreader.Close()
            End Using
            oconn.Close()
            oconn.Dispose()

         End Using
         Return jobs
      Catch ex As Exception
         gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getJobs_Data", "User:" & token.User & vbCrLf & ex.ToString)
         Return Nothing
      End Try

   End Function

   ''' <summary>
   ''' Returns a string code from eziTracker_Log. It is "1" when the first row read is an open entry
   ''' (null LoDateTime) for this job, that row's JobNo otherwise, and "0" when no row comes back or
   ''' the query fails.
   ''' </summary>
   Public Function Job_Already_Started(ByVal Recordno As String) As String
      Dim str As String
      Dim retValue As String = 0

      Dim token As Security_Token = Nothing
      token = Check_Security_Token(Recordno)
      If Authenticate_Security_Token(token.User, token.p) = True Then

         Recordno = token.Parameter_Value

      Else

         Return Nothing

      End If

      Try
         str = Now.Date
         SqlStmt = "SELECT DateTime,WorkDuration,JobNo,LoDateTime from eziTracker_Log  WHERE  JobNo = @Recordno"
         ' The union adds the rostered staff member's open log rows for any other job, dated today
         ' by comparing yyyymmdd text (style 112). So a carer still logged into job 205 who asks
         ' about job 100, which has no log, gets "205".
         SqlStmt += " Union SELECT DateTime,WorkDuration,JobNo,LoDateTime from eziTracker_Log  WHERE  PeopleId in (select top 1 s.UniqueID  from staff s, roster r where s.AccountNo=r.[carer code] and r.RecordNo = @Recordno) and (convert(varchar,datetime,112)=convert(varchar,getDate(),112) and LODateTime is null) and JobNo <>@Recordno"

         Using oconn As SqlConnection = GetConnection()
            Using cmd As New SqlCommand(SqlStmt, oconn)
               cmd.Parameters.AddWithValue("@Recordno", Recordno)
               oconn.Open()
               Dim oreader As SqlDataReader = cmd.ExecuteReader()
               If oreader.Read() Then
                  ' IsNothing is False for a DBNull value, so this test reduces to: LoDateTime is
                  ' null and the row belongs to this job. Job 100 logged in without a logout gives
                  ' "1"; job 100 already logged out gives "100" when its row is the one read.
                  If (IsDBNull(oreader("LoDateTime")) And oreader("JobNo") = Recordno And Not IsNothing(oreader("LoDateTime"))) Then
                     retValue = 1
                  Else
                     retValue = oreader("JobNo")
                  End If
               Else
                  retValue = 0
               End If
               If Not oreader.IsClosed Then oreader.Close()
            End Using
            oconn.Close()
            oconn.Dispose()
         End Using

      Catch ex As Exception
         gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Job_Already_Started", "User:" & token.User & vbCrLf & ex.ToString)
         Return 0
      End Try
      Return retValue
   End Function

   ''' <summary>
   ''' Maps the first eziTracker_Log row of the job to a status. No row gives "JOB NOT STARTED", a
   ''' null LoDateTime gives "JOB STARTED", and any logout time gives "JOB COMPLETED".
   ''' </summary>
   Public Function Job_status(ByVal Recordno As String) As String
      Dim retValue As String = ""
      Dim token As Security_Token = Nothing
      token = Check_Security_Token(Recordno)
      If Authenticate_Security_Token(token.User, token.p) = True Then

         Recordno = token.Parameter_Value

      Else

         Return Nothing

      End If

      Try

         SqlStmt = "SELECT DateTime,LoDateTime from eziTracker_Log WHERE  JobNo = @Recordno"
         Using oconn As SqlConnection = GetConnection()
            Using cmd As New SqlCommand(SqlStmt, oconn)
               cmd.Parameters.AddWithValue("@Recordno", Recordno)
               oconn.Open()
               Dim oreader As SqlDataReader = cmd.ExecuteReader()
               If oreader.Read() Then
                  If IsDBNull(oreader("LoDateTime")) Then
                     retValue = "JOB STARTED"
                  ElseIf Not IsDBNull(oreader("LoDateTime")) Then
                     retValue = "JOB COMPLETED"
                  End If
               Else
                  retValue = "JOB NOT STARTED"
               End If
               If Not oreader.IsClosed Then oreader.Close()
            End Using
            oconn.Close()
            oconn.Dispose()
         End Using

      Catch ex As Exception
         gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Job_status", "User:" & token.User & vbCrLf & ex.ToString)
         ' The Boolean False is converted to the String return type, so a failed query yields
         ' "False" rather than one of the three status texts.
         Return False
      End Try
      Return retValue
   End Function

   ''' <summary>
   ''' Nothing gives 0; anything else goes through Val, which reads the leading number of its text,
   ''' so "12abc" gives 12 and "abc" gives 0.
   ''' </summary>
   Public Function NullToLong(ByVal vvVariant As Object) As Long

      If IsNothing(vvVariant) Then
         NullToLong = 0
      Else
         NullToLong = Val(vvVariant)
      End If

   End Function

   ''' <summary>
   ''' Adds DurationInMinutes to a time-of-day string and returns the time reached, or "" when
   ''' StartTime does not parse as a date.
   ''' </summary>
   Public Function CalculateEndTime(ByVal StartTime As String, ByVal DurationInMinutes As Double, Optional ByVal s_Format As String = "") As String

      'Note Start time is always string

      If IsDate(StartTime) Then
         ' Prefixing a fixed date anchors the time on one day so only its time of day changes.
         ' Because day and month are both 01, the prefix reads the same in day-first and
         ' month-first cultures.
         StartTime = "01/01/1900" & " " & StartTime
         Dim cd As Date
         If s_Format <> "" Then
            cd = DateAdd(DateInterval.Minute, DurationInMinutes, CDate(StartTime))
         Else
            cd = DateAdd(DateInterval.Minute, DurationInMinutes, CDate(StartTime))
         End If
         ' Only the time of day is kept, so ends past midnight wrap: "09:30" plus 90 gives
         ' "11:00:00", and "23:00" plus 120 gives "01:00:00".
         CalculateEndTime = cd.TimeOfDay.ToString
         ' An end exactly at midnight is shown in the shorter form "24:00", so "23:00" plus 60
         ' returns "24:00" rather than "00:00:00".
         If CalculateEndTime = "00:00:00" Then
            CalculateEndTime = "24:00"
         End If
      Else
         CalculateEndTime = ""
      End If


   End Function

   ''' <summary>
   ''' Does the same addition without the IsDate guard or the midnight rule. An unparseable
   ''' Start_time makes Convert.ToDateTime throw, and "23:30" plus 30 returns "00:00:00".
   ''' </summary>
   Public Function Calculate_EndTime_with_Duration(ByVal Start_time As String, ByVal dur As Double) As String
      Dim datetimevar As DateTime = Convert.ToDateTime(Start_time)
      datetimevar = DateAdd(DateInterval.Minute, dur, datetimevar)
      Return Convert.ToString(datetimevar.TimeOfDay)
   End Function

   ''' <summary>
   ''' Assigns an open roster booking to the staff member by setting its carer code and type 2. It
   ''' returns False when no row matched or on a database error. A rejected token also gives False,
   ''' because the Nothing returned there becomes False for a Boolean.
   ''' </summary>
   Function Accept_Booking(ByVal StaffCode As String, ByVal RecordNo As String) As Boolean

      Dim token As Security_Token = Nothing
      Try
         token = Check_Security_Token(StaffCode)
         If Authenticate_Security_Token(token.User, token.p) = True Then

            StaffCode = token.Parameter_Value

         Else

            Return Nothing

         End If
         ' Only an open booking (carer code 'BOOKED') of a recipient in one of the worker's
         ' branches can be taken, as getBookingRosters lists them.
         SqlStmt = "Update Roster WITH (ROWLOCK) set [carer code]=@StaffCode, type=2 where RecordNo=@RecordNo and [carer code]='BOOKED'" &
            " and [client code] in (select AccountNo from Recipients where Branch in (select stf_department from Staff where AccountNo=@StaffCode))"
         Using oconn As SqlConnection = GetConnection()
            Using cmd As New SqlCommand(SqlStmt, oconn)
               cmd.Parameters.AddWithValue("@StaffCode", StaffCode)
               cmd.Parameters.AddWithValue("@RecordNo", RecordNo)
               oconn.Open()
               ' The BOOKED test sits inside the same UPDATE. When two workers accept one booking,
               ' the second update finds the carer code already changed, affects no rows and
               ' returns False.
               If cmd.ExecuteNonQuery() = 0 Then Return False
            End Using
            oconn.Close()
            oconn.Dispose()
         End Using
         Return True
      Catch ex As Exception
         gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Accept_Booking", "User:" & token.User & vbCrLf & ex.ToString)
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Writes a history note published to the app, then an Audit row crediting the mobile app.
   ''' ExtraDetail2 gets the Registration default category unless the user's UserInfo settings make
   ''' SVCNOTE or OPNOTE notes shift reports, in which case it gets '#SHIFTREPORT'. True means both
   ''' statements ran; a rejected token gives Nothing, read as False.
   ''' </summary>
   Function Add_client_Note(ByVal RecipientCode As String, ByVal PersonId As String, ByVal OperatorID As String, ByVal Note As String, ByVal Note_Type As String, ByVal WhoCode As String) As Boolean

      Dim token As Security_Token = Nothing
      Try
         token = Check_Security_Token(RecipientCode)
         If Authenticate_Security_Token(token.User, token.p) = True Then

            RecipientCode = token.Parameter_Value

         Else

            Return Nothing

         End If
         Dim defaultCategory As String = ""
         defaultCategory = getValue("select isnull(DefaultAppNoteCategory,'') as DefaultAppNoteCategory from Registration")

         If Note_Type = "SVCNOTE" Then
            Dim svc_note As String = getUserValue("select isnull(UseServiceNoteAsShiftReport,0) as UseServiceNoteAsShiftReport from UserInfo where name=@User", token.User)
            ' Only an explicit "0" or "false" keeps the default category. Any other value,
            ' including the "" getUserValue gives when the user has no UserInfo row, tags the
            ' service note '#SHIFTREPORT'.
            If svc_note = "0" Or svc_note.ToLower = "false" Then
               SqlStmt = "insert into history(detaildate,PersonId,Creator,Detail,PrivateFlag,ExtraDetail1,ExtraDetail2, whocode,PublishToApp) " _
                        & " values(getDate(),@PersonId,@OperatorID,@Note,0,@Note_Type,@Category,@WhoCode,1)"
            Else
               SqlStmt = "insert into history(detaildate,PersonId,Creator,Detail,PrivateFlag,ExtraDetail1,ExtraDetail2, whocode,PublishToApp) " _
                        & " values(getDate(),@PersonId,@OperatorID,@Note,0,@Note_Type,'#SHIFTREPORT',@WhoCode,1)"
            End If

            ' For SVCNOTE the PersonId value is also matched against Roster.recordNo, flagging
            ' that roster row as having service notes.
            SqlStmt &= ";Update Roster set HasServiceNotes=1 where recordNo=@PersonId"
         Else
            Dim op_note As String = getUserValue("select isnull(UseOPNoteAsShiftReport,0) as UseOPNoteAsShiftReport from UserInfo where name=@User", token.User)
            ' This is the opposite test to the SVCNOTE branch: an OPNOTE becomes a shift report
            ' only on an explicit "1" or "true", so a missing UserInfo row keeps the default
            ' category. Every other note type always uses the default.
            If Note_Type = "OPNOTE" And (op_note = "1" Or op_note.ToLower = "true") Then
               SqlStmt = "insert into history(detaildate,PersonId,Creator,Detail,PrivateFlag,ExtraDetail1,ExtraDetail2, whocode,PublishToApp) " _
                        & " values(getDate(),@PersonId,@OperatorID,@Note,0,@Note_Type,'#SHIFTREPORT',@WhoCode,1)"

            Else
               SqlStmt = "insert into history(detaildate,PersonId,Creator,Detail,PrivateFlag,ExtraDetail1,ExtraDetail2, whocode,PublishToApp) " _
                        & " values(getDate(),@PersonId,@OperatorID,@Note,0,@Note_Type,@Category,@WhoCode,1)"
            End If
         End If

         Using oconn As SqlConnection = GetConnection()
            Using cmd As New SqlCommand(SqlStmt, oconn)
               ' All six parameters are bound whichever statement was chosen; the '#SHIFTREPORT'
               ' statements leave @Category unused.
               cmd.Parameters.AddWithValue("@PersonId", PersonId)
               cmd.Parameters.AddWithValue("@OperatorID", OperatorID)
               cmd.Parameters.AddWithValue("@Note", Note)
               cmd.Parameters.AddWithValue("@Note_Type", Note_Type)
               cmd.Parameters.AddWithValue("@Category", defaultCategory)
               cmd.Parameters.AddWithValue("@WhoCode", WhoCode)
               oconn.Open()
               cmd.ExecuteNonQuery()
               SqlStmt = "Insert into [Audit] (Operator,ActionDate,ActionOn,WhoWhatCode,TraccsUser,AuditDescription) " _
                              & " values( 'MTA',getDate(),@Note_Type,@PersonId,@User,'Note Added by Mobile App MTA') "
               ' The audit insert reuses this command on the open connection, keeping the bound
               ' @Note_Type and @PersonId and adding @User. No transaction wraps the two
               ' statements, so a failed audit insert leaves the note stored while the method
               ' returns False.
               cmd.CommandText = SqlStmt
               cmd.Parameters.AddWithValue("@User", token.User)
               cmd.ExecuteNonQuery()
            End Using
            oconn.Close()
            oconn.Dispose()
         End Using
         Return True
      Catch ex As Exception
         gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Add_client_Note", "User:" & token.User & vbCrLf & ex.ToString)
         Return False
      End Try
   End Function

   Private Function getUserValue(ByVal sqlText As String, ByVal userName As String) As String
      Using oconn As SqlConnection = GetConnection()
         Using cmd As New SqlCommand(sqlText, oconn)
            cmd.Parameters.AddWithValue("@User", userName)
            oconn.Open()
            Return NullToStr(cmd.ExecuteScalar())
         End Using
      End Using
   End Function

   ''' <summary>
   ''' Returns the app-published notes of one recipient across five note types, ranked newest first
   ''' and limited by rank to 10 per type. A rejected token or a database error returns Nothing,
   ''' while a recipient with no notes gets an empty list.
   ''' </summary>
   Function getOP_Case_Notes(ByVal RecipientCode As String, ByVal Note_Type As String) As List(Of OP_Case_Note)

      Dim token As Security_Token = Nothing
      Dim op_casenote As OP_Case_Note
      Dim op_casenote_list As List(Of OP_Case_Note) = Nothing
      Try
         token = Check_Security_Token(RecipientCode)
         If Authenticate_Security_Token(token.User, token.p) = True Then

            RecipientCode = token.Parameter_Value

         Else

            Return Nothing

         End If

         op_casenote_list = New List(Of OP_Case_Note)

         ' RANK is partitioned by whocode and note type; whocode is fixed to one recipient, so the
         ' limit applies per type. Equal dates share a rank, so if the tenth and eleventh notes
         ' share a detaildate, both rank 10 and eleven come back. Details beginning with "{\" pass
         ' through RTF2Text; others are returned as stored.
         SqlStmt = "select  * from (select  detaildate,PersonId,h.Creator,case left(convert(varchar,Detail),2) when '{\' then [dbo].[RTF2Text](Detail) else Detail end  as Detail,PrivateFlag,ExtraDetail1,ExtraDetail2, whocode, Rank() over (Partition BY whocode,ExtraDetail1  ORDER BY  [detaildate]  DESC ) AS Rank  from history h with (nolock)  " _
                & " where  ISNULL(PublishToApp, 0) = 1 and ExtraDetail1 in ('OPNOTE','CASENOTE','RECIMNOTE','SVCNOTE','CLINNOTE')  And whocode =@RecipientCode) rs WHERE Rank <= 10 "

         Using oconn As SqlConnection = GetConnection()
            Using cmd As New SqlCommand(SqlStmt, oconn)
               cmd.Parameters.AddWithValue("@RecipientCode", RecipientCode)

               oconn.Open()
               Dim oreader As SqlDataReader = cmd.ExecuteReader

               While oreader.Read()
                  op_casenote = New OP_Case_Note
                  op_casenote.Creator = NullToStr(oreader("Creator"), , , , "")
                  op_casenote.Detail = NullToStr(oreader("Detail"), , , , "")
                  op_casenote.Note_Date = NullToStr(oreader("detaildate"), , , , "")
                  op_casenote.Note_Type = NullToStr(oreader("ExtraDetail1"), , , , "")
                  op_casenote.Receipient_Code = NullToStr(oreader("whocode"), , , , "")

                  op_casenote_list.Add(op_casenote)
               End While
               If Not oreader.IsClosed Then oreader.Close()
            End Using
            oconn.Close()
            oconn.Dispose()
         End Using
         Return op_casenote_list
      Catch ex As Exception
         gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getOP_Case_Notes", "User:" & token.User & vbCrLf & ex.ToString)
         Return Nothing
      End Try
   End Function

#End Region

End Class

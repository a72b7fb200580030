Imports System.Data.SqlClient
Imports System.Net.Mail
Partial Public Class DAL_Roster

    ''' <summary>
    ''' The staff token is unwrapped to a carer code. getOP_Case_NoteSingle is called with that
    ''' code, the token's user and RecipientsCodes, and each row becomes an OP_Case_Note.
    ''' Authentication failure or any exception returns Nothing rather than a partial list.
    ''' </summary>
    Public Function getOP_Case_NoteSingle(ByVal StaffCode As String, RecipientsCodes As String) As List(Of OP_Case_Note)

        Dim result As List(Of OP_Case_Note) = Nothing

        Dim oOP_Case_Note As OP_Case_Note = Nothing
        Dim FilterStr = ""
        Dim usercode As String = ""
        Dim Token As Security_Token = Nothing
        Try
            Token = Check_Security_Token(StaffCode)
            If Not Authenticate_Security_Token(Token.User, Token.p) Then
                Return Nothing
            Else
                StaffCode = Token.Parameter_Value
            End If
            result = New List(Of OP_Case_Note)

            SqlStmt = "getOP_Case_NoteSingle"


            Using Sqlconn2 As SqlConnection = GetConnection()
                Using SqlCmd As New SqlClient.SqlCommand(SqlStmt, Sqlconn2)
                    Sqlconn2.Open()
                    SqlCmd.CommandType = CommandType.StoredProcedure
                    SqlCmd.Parameters.AddWithValue("@CarerCode", StaffCode)
                    SqlCmd.Parameters.AddWithValue("@username", Token.User)
                    ' Only StaffCode comes from a token. RecipientsCodes is passed to the
                    ' procedure unchanged.
                    SqlCmd.Parameters.AddWithValue("@RecipientsCodes", RecipientsCodes)
                    Dim SqlReader As SqlClient.SqlDataReader = SqlCmd.ExecuteReader()
                    While SqlReader.Read()
                        oOP_Case_Note = New OP_Case_Note
                        oOP_Case_Note.Creator = NullToStr(SqlReader("Creator"), False, False, 0, "")
                        oOP_Case_Note.Detail = NullToStr(SqlReader("Detail"), False, False, 0, "")
                        oOP_Case_Note.Note_Date = NullToStr(SqlReader("detaildate"), False, False, 0, "")
                        oOP_Case_Note.Note_Type = NullToStr(SqlReader("ExtraDetail1"), False, False, 0, "")

                        oOP_Case_Note.Receipient_Code = NullToStr(SqlReader("whocode"), False, False, 0, "")


                        result.Add(oOP_Case_Note)
                    End While
                    ' The reader is closed before the connection, and the complete list is
                    ' returned only after every row has been read.
                    If Not SqlReader.IsClosed Then SqlReader.Close()
                End Using
                Sqlconn2.Close()
                Sqlconn2.Dispose()
            End Using
            Return result

        Catch ex As Exception
            ' The log includes the procedure name held in SqlStmt, to show which call failed.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getOP_Case_NoteAll", "User:" & Token.User & vbNewLine & ex.ToString & vbNewLine & SqlStmt)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same unwrapping and row mapping as getOP_Case_NoteSingle. The getOP_Case_NoteAll procedure
    ''' gets only the carer code and user, with no recipient filter. It returns Nothing on
    ''' authentication failure or on any exception.
    ''' </summary>
    Public Function getOP_Case_NoteAll(ByVal StaffCode As String, RecipientsCodes As String) As List(Of OP_Case_Note)

        Dim result As List(Of OP_Case_Note) = Nothing

        Dim oOP_Case_Note As OP_Case_Note = Nothing
        Dim FilterStr = ""
        Dim usercode As String = ""
        Dim Token As Security_Token = Nothing
        Try
            Token = Check_Security_Token(StaffCode)
            If Not Authenticate_Security_Token(Token.User, Token.p) Then
                Return Nothing
            Else
                StaffCode = Token.Parameter_Value
            End If
            result = New List(Of OP_Case_Note)

            SqlStmt = "getOP_Case_NoteAll"


            Using Sqlconn2 As SqlConnection = GetConnection()
                Using SqlCmd As New SqlClient.SqlCommand(SqlStmt, Sqlconn2)
                    Sqlconn2.Open()
                    SqlCmd.CommandType = CommandType.StoredProcedure
                    SqlCmd.Parameters.AddWithValue("@CarerCode", StaffCode)
                    SqlCmd.Parameters.AddWithValue("@username", Token.User)
                    Dim SqlReader As SqlClient.SqlDataReader = SqlCmd.ExecuteReader()
                    While SqlReader.Read()
                        oOP_Case_Note = New OP_Case_Note
                        oOP_Case_Note.Creator = NullToStr(SqlReader("Creator"), False, False, 0, "")
                        oOP_Case_Note.Detail = NullToStr(SqlReader("Detail"), False, False, 0, "")
                        oOP_Case_Note.Note_Date = NullToStr(SqlReader("detaildate"), False, False, 0, "")
                        oOP_Case_Note.Note_Type = NullToStr(SqlReader("ExtraDetail1"), False, False, 0, "")

                        oOP_Case_Note.Receipient_Code = NullToStr(SqlReader("whocode"), False, False, 0, "")


                        result.Add(oOP_Case_Note)
                    End While
                    If Not SqlReader.IsClosed Then SqlReader.Close()
                End Using
                Sqlconn2.Close()
                Sqlconn2.Dispose()
            End Using
            Return result

        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getOP_Case_NoteAll", "User:" & Token.User & vbNewLine & ex.ToString & vbNewLine & SqlStmt)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Records an incident in two batches on one command. The first inserts the IM_Master row and
    ''' reads its identity. The second links the staff member as notifiable and involved and writes
    ''' a history note. It returns the identity from the second batch as text, "0" on failure, or
    ''' Nothing if authentication fails. The batches share no transaction, so a failure in the
    ''' second leaves the IM_Master row in place.
    ''' </summary>
    Public Function Add_Incident(ByVal PersonId As String, ByVal Incident_Type As String, ByVal Service As String, ByVal Incident_Severity As String,
                                 ByVal Location As String, ByVal Note As String, ByVal staff As String, OperatorID As String, RecipientCode As String, ByVal Program As String, No_Receipient As Boolean, IncidentSummary As String) As String
        Dim result As String = "0"
        Dim Token As Security_Token = Nothing

        Dim x As String = ""
        Try
            Token = Check_Security_Token(PersonId)
            If Not Authenticate_Security_Token(Token.User, Token.p) Then
                Return Nothing
            Else
                PersonId = Token.Parameter_Value
            End If

            ' With no recipient, the incident is filed against the reporting staff member's own
            ' UniqueId, looked up from the staff code.
            If No_Receipient Then
                PersonId = getUserValue("Select UniqueId from Staff where AccountNo=@User", staff)
            End If
            ' The date column gets today as style-111 text. The time column gets the current
            ' hh:mi:ss (style 108) appended to a fixed base day. The staff code fills both
            ' ReportedBy and CurrentAssignee, and the status starts as OPEN.
            SqlStmt = "Insert into [IM_Master](PersonId,[Type],[Service],Severity,[Location],[date],[time],ShortDesc,FullDesc," &
               "ReportedBy,CurrentAssignee,DateReported,Status,program)" &
               "Values (@PersonId,@IncidentType,@Service,@Severity,@Location," &
               "Convert(varchar,getdate(),111), '1899-12-30 ' +convert(varchar,getDate(),108),@IncidentSummary,@Note,@staff,@staff,getDate()" &
               ",'OPEN',@Program);select @@identity"
            Using Cn As SqlConnection = GetConnection()
                Using Cmd As New SqlClient.SqlCommand(SqlStmt, Cn)
                    Cn.Open()
                    ' If(x, "") replaces Nothing with an empty string, because a parameter added
                    ' with a Nothing value is not sent and the statement would fail for a missing
                    ' parameter.
                    Cmd.Parameters.AddWithValue("@PersonId", If(PersonId, ""))
                    Cmd.Parameters.AddWithValue("@IncidentType", If(Incident_Type, ""))
                    Cmd.Parameters.AddWithValue("@Service", If(Service, ""))
                    Cmd.Parameters.AddWithValue("@Severity", If(Incident_Severity, ""))
                    Cmd.Parameters.AddWithValue("@Location", If(Location, ""))
                    Cmd.Parameters.AddWithValue("@IncidentSummary", If(IncidentSummary, ""))
                    Cmd.Parameters.AddWithValue("@Note", If(Note, ""))
                    Cmd.Parameters.AddWithValue("@staff", If(staff, ""))
                    Cmd.Parameters.AddWithValue("@Program", If(Program, ""))

                    Dim sdr As SqlClient.SqlDataReader = Cmd.ExecuteReader()
                    Dim sIncNo As String = "0"
                    ' If the insert yields no row, sIncNo stays "0", and the follow-up rows are
                    ' linked to incident "0".
                    If sdr.Read Then
                        sIncNo = sdr(0)
                    End If
                    sdr.Close()

                    SqlStmt = "insert into [IM_NotifiableStaff] (IM_Master#,Staff#) values (@IncNo,@staff)"
                    SqlStmt &= ";insert into [IM_InvolvedStaff] (IM_Master#,Staff#) values (@IncNo,@staff)"

                    SqlStmt &= ";insert into history(detaildate,PersonId,Creator,Detail,PrivateFlag,ExtraDetail1,ExtraDetail2, whocode)  values(convert(varchar,getDate(),120),@PersonId,@OperatorID,@Note,0,'RECIMNOTE','FIELD NOTE',@RecipientCode); select @@identity"
                    ' The same command is reused, so @PersonId, @Note and @staff from the first
                    ' batch stay attached. Only the three new parameters are added.
                    Cmd.CommandText = SqlStmt
                    Cmd.Parameters.AddWithValue("@IncNo", sIncNo)
                    Cmd.Parameters.AddWithValue("@OperatorID", If(OperatorID, ""))
                    Cmd.Parameters.AddWithValue("@RecipientCode", If(RecipientCode, ""))
                    ' @@identity now returns the identity from the history insert, the last insert
                    ' in this batch, not the incident number.
                    sdr = Cmd.ExecuteReader
                    'Checking if record saved in DB then fetching identity value

                    If sdr.Read AndAlso Not IsDBNull(sdr(0)) Then

                        result = sdr(0).ToString
                    End If
                    If Not sdr.IsClosed Then sdr.Close()
                End Using
                Cn.Close()
                Cn.Dispose()
            End Using
        Catch ex As Exception
            ' Any failure, including one after the incident row was written, reports "0".
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Add_Incident", "User:" & Token.User & vbNewLine & ex.ToString)
            result = "0"
            Return result
        End Try
        Return result
    End Function

    ''' <summary>
    ''' The IncidentNo token is unwrapped to an incident number. The method returns the emails of
    ''' that incident's notifiable staff as one comma-separated string. It returns "0" when there
    ''' are no rows or on error, and Nothing when authentication fails.
    ''' </summary>
    Public Function get_Incident_Staff_Emails(ByVal IncidentNo As String) As String
        Dim result As String = "0"
        Dim Token As Security_Token = Nothing

        Dim x As String = ""
        Try
            Token = Check_Security_Token(IncidentNo)
            If Not Authenticate_Security_Token(Token.User, Token.p) Then
                Return Nothing
            Else
                IncidentNo = Token.Parameter_Value
            End If


            ' Each notifiable staff account is joined to its staff record and then to that
            ' person's contact rows of the type compared at the end.
            SqlStmt = "Select [Staff#], s.UniqueID,p.Detail as Email " &
                     " From IM_NotifiableStaff im  " &
                     " inner join  Staff s on im.[Staff#]=s.AccountNo " &
                     " inner join PhoneFaxOther p on  s.UniqueID=p.PersonID " &
                     " where [IM_Master#]=@IncidentNo And p.Type='<EMAIL>'"

            Using Cn As SqlConnection = GetConnection()
                Using Cmd As New SqlClient.SqlCommand(SqlStmt, Cn)
                    Cn.Open()
                    Cmd.Parameters.AddWithValue("@IncidentNo", If(IncidentNo, ""))

                    Dim sdr As SqlClient.SqlDataReader = Cmd.ExecuteReader()

                    ' The first row is taken even when null; a DBNull converts to "". Later rows
                    ' skip nulls, and a comma is added only once result is non-empty. For example,
                    ' rows a, null, b give "a,b", and rows null, b give "b".
                    If sdr.Read Then
                        result = sdr("Email").ToString

                        While sdr.Read
                            If Not IsDBNull(sdr("Email")) Then
                                result &= If(result = "", "", ",") & sdr("Email").ToString
                            End If
                        End While
                    End If
                    If Not sdr.IsClosed Then sdr.Close()
                End Using
                Cn.Close()
                Cn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "get_Incident_Staffs", "User:" & Token.User & vbNewLine & ex.ToString)
            result = "0"
            Return result
        End Try
        Return result
    End Function

    ''' <summary>
    ''' The Recipient token is unwrapped. The method returns staff on non-mandatory INCIDENT
    ''' distribution lists where each of recipient, program, activity and location matches the given
    ''' value or 'ALL'. Authentication failure returns Nothing. A query failure returns the entries
    ''' read so far.
    ''' </summary>
    Public Function get_Incident_DistributionLists(ByVal Recipient As String, ByVal Program As String, ByVal ServiceType As String, ByVal Location As String) As List(Of Incident_Distribution)
        Dim ID_List As List(Of Incident_Distribution) = New List(Of Incident_Distribution)
        Dim Token As Security_Token = Nothing

        Dim x As String = ""
        Try
            Token = Check_Security_Token(Recipient)
            If Not Authenticate_Security_Token(Token.User, Token.p) Then
                Return Nothing
            Else
                Recipient = Token.Parameter_Value
            End If


            ' UNION removes duplicate staff and DefaultAssignee pairs. DefaultAssignee is forced
            ' to 0 when null, so it is always 0 or the stored value.
            SqlStmt = "select  staff, isnull(DefaultAssignee,0) as DefaultAssignee  " &
                  "  From IM_DistributionLists  where  ListName='INCIDENT'  AND isnull(Mandatory,0)=0 " &
                  " And (Recipient = @Recipient OR Recipient = 'ALL')  " &
                  "  AND (Program = @Program OR Program = 'ALL') " &
                  "  AND (Activity = @ServiceType OR Activity = 'ALL') " &
                  "  AND (Location = @Location OR Location = 'ALL') " &
                  "  UNION " &
                  " select  staff,isnull(DefaultAssignee,0) as DefaultAssignee  " &
                  "  From IM_DistributionLists  where  ListName='INCIDENT'  AND isnull(Mandatory,0)=0 " &
                  " And (Recipient = @Recipient OR Recipient = 'ALL')  " &
                  "  AND (Program = @Program OR Program = 'ALL') " &
                  "  AND (Activity = @ServiceType OR Activity = 'ALL') " &
                  "  AND (Location = @Location OR Location = 'ALL') " &
                  "  AND isnull(DefaultAssignee,0)=1"

            Using Cn As SqlConnection = GetConnection()
                Using Cmd As New SqlClient.SqlCommand(SqlStmt, Cn)
                    Cn.Open()
                    Cmd.Parameters.AddWithValue("@Recipient", If(Recipient, ""))
                    Cmd.Parameters.AddWithValue("@Program", If(Program, ""))
                    Cmd.Parameters.AddWithValue("@ServiceType", If(ServiceType, ""))
                    Cmd.Parameters.AddWithValue("@Location", If(Location, ""))

                    Dim sdr As SqlClient.SqlDataReader = Cmd.ExecuteReader()


                    While sdr.Read
                        ' Rows with a null staff value are skipped.
                        If Not IsDBNull(sdr("staff")) Then
                            Dim ID As New Incident_Distribution
                            ID.Staff = sdr("staff").ToString
                            ID.DefaultAssignee = sdr("DefaultAssignee").ToString
                            ID_List.Add(ID)
                        End If
                    End While

                    If Not sdr.IsClosed Then sdr.Close()
                End Using
                Cn.Close()
                Cn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "get_Incident_DistributionLists", "User:" & Token.User & vbNewLine & ex.ToString)

            Return ID_List
        End Try
        Return ID_List
    End Function
    ''' <summary>
    ''' The staff token is unwrapped to a staff code, and the code is mapped to its UniqueId. The
    ''' method inserts a HUMANRESOURCES row of type and group LEAVEAPP, with the leave type stored
    ''' in both Name and Address2. It returns the new identity as text, "0" on failure, or Nothing
    ''' if authentication fails.
    ''' </summary>
    Public Function Add_LeaveEntry(ByVal StaffCode As String, ByVal Leave_Type As String, ByVal Start_Date As String, ByVal End_Date As String, ByVal Note As String, ByVal Address1 As String) As String
        Dim result As String = "0"
        Dim Token As Security_Token = Nothing

        Dim x As String = ""
        Try
            Token = Check_Security_Token(StaffCode)
            If Not Authenticate_Security_Token(Token.User, Token.p) Then
                Return Nothing
            Else
                StaffCode = Token.Parameter_Value
            End If

            Dim Staff_personID As String = ""
            ' If no UniqueId is found, the If below sends an empty PersonId.
            Staff_personID = GetStaffUniqueID(StaffCode)


            SqlStmt = "INSERT INTO HUMANRESOURCES ( PERSONID, [TYPE],[Group],Date1,Date2,Notes,Name,Address1,Address2,PurchaseDate)" &
            "VALUES ( @PersonId, 'LEAVEAPP','LEAVEAPP',@StartDate,@EndDate,@Note,@LeaveType,@Address1,@LeaveType, getDate());select @@identity"
            Using Cn As SqlConnection = GetConnection()
                Using Cmd As New SqlClient.SqlCommand(SqlStmt, Cn)
                    Cn.Open()
                    Cmd.Parameters.AddWithValue("@PersonId", If(Staff_personID, ""))
                    Cmd.Parameters.AddWithValue("@StartDate", If(Start_Date, ""))
                    Cmd.Parameters.AddWithValue("@EndDate", If(End_Date, ""))
                    Cmd.Parameters.AddWithValue("@Note", If(Note, ""))
                    Cmd.Parameters.AddWithValue("@LeaveType", If(Leave_Type, ""))
                    Cmd.Parameters.AddWithValue("@Address1", If(Address1, ""))
                    Dim sdr As SqlClient.SqlDataReader = Cmd.ExecuteReader()
                    'Checking if record saved in DB then fetching identity value
                    If sdr.Read AndAlso Not IsDBNull(sdr(0)) Then
                        result = sdr(0).ToString
                    End If
                    If Not sdr.IsClosed Then sdr.Close()
                End Using
                Cn.Close()
                Cn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Add_LeaveEntry", "User:" & Token.User & vbNewLine & ex.ToString)
            result = "0"
            Return result
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Sends Note as the body of a fixed-address message over SMTP on port 587 with SSL. The
    ''' password comes from the NotifyMailPassword app setting. A send failure is logged and not
    ''' rethrown, so callers cannot tell whether the mail was sent.
    ''' </summary>
    Private Sub send_Email(ByVal Note As String)
        Try
            Dim email As New MailMessage()
            email.[To].Add("notify@mail.example")
            email.CC.Add("copy@mail.example")
            email.From = New MailAddress("sender@mail.example")
            email.Subject = "Test Mail"
            email.Body = Note

            Dim smtp As New System.Net.Mail.SmtpClient()
            smtp.Credentials = New System.Net.NetworkCredential("sender@mail.example", Configuration.ConfigurationManager.AppSettings("NotifyMailPassword"))
            smtp.Host = "smtp.gmail.com"
            smtp.Port = 587
            smtp.EnableSsl = True
            smtp.Send(email)

        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "send_Email", ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The roster token is unwrapped to a record number. The method writes Note to that roster row
    ''' and then to the notes of the recipient whose account matches the roster's client code. It
    ''' returns True when both statements run without an exception, even if they matched no rows.
    ''' The first update is not undone if the second fails.
    ''' </summary>
    Public Function Set_client_Note(ByVal Recordno As String, ByVal Note As String) As Boolean
        Dim Token As Security_Token = Nothing
        Try
            Token = Check_Security_Token(Recordno)
            If Not Authenticate_Security_Token(Token.User, Token.p) Then
                Return False
            Else
                Recordno = Token.Parameter_Value
            End If


            SqlStmt = "Update Roster WITH (ROWLOCK) set notes=@Note WHERE recordno = @Recordno"
            Using SqlConn As SqlConnection = GetConnection()
                Using SqlCmd As New SqlClient.SqlCommand(SqlStmt, SqlConn)
                    SqlConn.Open()
                    SqlCmd.Parameters.AddWithValue("@Note", If(Note, ""))
                    SqlCmd.Parameters.AddWithValue("@Recordno", If(Recordno, ""))

                    SqlCmd.ExecuteNonQuery()

                    ' The command text is swapped but @Note and @Recordno stay attached, so the
                    ' second statement reuses them.
                    SqlCmd.CommandText = "update Recipients WITH (ROWLOCK) set notes=@Note WHERE AccountNo in (select [client code] from roster where recordno = @Recordno)"
                    SqlCmd.ExecuteNonQuery()
                End Using
                SqlConn.Close()
                SqlConn.Dispose()
            End Using
            Return True


        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Set_client_Note", "User:" & Token.User & vbNewLine & ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The Criteria token is checked through a separate DAL_Roster instance. Its unwrapped value is
    ''' used as the complete WHERE condition, so it must be valid SQL on its own. Rows with an empty
    ''' description are skipped, and the others are returned with upper-cased, trimmed descriptions
    ''' and trimmed domains. Authentication failure returns Nothing, and a query failure returns
    ''' what was read so far.
    ''' </summary>
    Public Function GetDomain_with_Criteria(ByVal Criteria As String, ByVal b_NoBlank As Boolean, ByVal s_Default As String) As List(Of DataDomain2)
        Dim ObjDal As New DAL_Roster
        Dim Token As Security_Token = Nothing

        Token = ObjDal.Check_Security_Token(Criteria)
        If Not ObjDal.Authenticate_Security_Token(Token.User, Token.p) Then
            Return Nothing
        Else
            Criteria = Token.Parameter_Value
        End If

        SqlStmt = "SELECT DISTINCT upper(Description) as Description,Domain FROM DataDomains WHERE " & Criteria & " ORDER BY domain, Description"
        Dim domainList As New List(Of DataDomain2)

        Try
            Using Sqlconn2 As SqlConnection = GetConnection()
                Using sqlcmd As New SqlClient.SqlCommand(SqlStmt, Sqlconn2)
                    Sqlconn2.Open()
                    Dim SqlDataReader As SqlDataReader
                    SqlDataReader = sqlcmd.ExecuteReader
                    While SqlDataReader.Read
                        If NullToStr(SqlDataReader("Description"), False, False, 0, "") <> "" Then
                            Dim DD As New DataDomain2
                            DD.Domain = Trim(SqlDataReader("domain"))
                            DD.Description = Trim(SqlDataReader("Description"))
                            domainList.Add(DD)
                        End If
                    End While

                    If Not SqlDataReader.IsClosed Then SqlDataReader.Close()
                End Using
                Sqlconn2.Close()
                Sqlconn2.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Mobile Time And Attendance", "DAL_Roster", "GetDomain_with_Criteria", "User:" & Token.User & vbNewLine & ex.ToString)
        End Try
        Return domainList
    End Function
    ''' <summary>
    ''' The roster token is unwrapped to a record number. Missing coordinates default to "0" and a
    ''' missing location to "-". A cancel request is handed to UnStartJob, and its result is
    ''' returned. Otherwise Porocess_Start_Job runs, and True means it ran without an exception.
    ''' </summary>
    Public Function StartJob(ByVal Recordno As String, ByVal cancel As Boolean,
                             ByVal timeStamp As String, ByVal latitude As String,
                             ByVal longitude As String, ByVal location As String) As Boolean
        Dim Token As Security_Token = Nothing

        Token = Check_Security_Token(Recordno)
        If Not Authenticate_Security_Token(Token.User, Token.p) Then
            Return False
        Else
            Recordno = Token.Parameter_Value
        End If
        If IsNothing(latitude) Or latitude = "" Then
            latitude = "0"
        End If
        If IsNothing(longitude) Or longitude = "" Then
            longitude = "0"
        End If

        If IsNothing(location) Or location = "" Then
            location = "-"
        End If

        Dim bRes = False
        Dim Timing_str = ""
        Dim Who_Code = ""
        Dim strError As String = ""
        Dim StaffCode = ""
        Try
            ' This early return means @cancel is always False when the procedure below is called.
            If cancel Then
                Return UnStartJob(Recordno)
            End If

            Try

                SqlStmt = "Porocess_Start_Job"

                Using Sqlconn As SqlConnection = GetConnection()
                    Using SqlCmd As New SqlClient.SqlCommand(SqlStmt, Sqlconn)
                        Sqlconn.Open()


                        SqlCmd.CommandType = CommandType.StoredProcedure
                        SqlCmd.Parameters.AddWithValue("@RecordNo", Recordno)

                        SqlCmd.Parameters.AddWithValue("@cancel", cancel)
                        SqlCmd.Parameters.AddWithValue("@timeStamp", timeStamp)
                        SqlCmd.Parameters.AddWithValue("@Latitude", latitude)
                        SqlCmd.Parameters.AddWithValue("@Longitude", longitude)
                        SqlCmd.Parameters.AddWithValue("@Location", location)

                        SqlCmd.ExecuteNonQuery()

                        ' bRes is set only after ExecuteNonQuery returns. Any exception leaves it
                        ' False, and the inner Catch logs it.
                        bRes = True

                    End Using
                    Sqlconn.Close()
                    Sqlconn.Dispose()

                End Using
            Catch ex As Exception
                gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "StartJob", "User:" & Token.User & vbNewLine & ex.ToString)
                bRes = False
            End Try
            Return bRes
        Catch ex As Exception
            strError = "User:" & Token.User & vbNewLine & StaffCode & vbNewLine & Timing_str & vbNewLine & Who_Code & vbNewLine & ex.ToString
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "StartJob", strError)
            Return bRes
        End Try
    End Function
    Public Function Process_SleepOver_Jobs(ByVal Recordno As String, ByVal cancel As Boolean, ByVal timeStamp As String, ByVal latitude As String, ByVal longitude As String, ByVal location As String) As Boolean
        Dim Timing_str = ""
        Dim Who_Code = ""
        Dim strError = ""
        Dim Token As Security_Token = Nothing

        Token = Check_Security_Token(Recordno)
        If Not Authenticate_Security_Token(Token.User, Token.p) Then
            Return False
        Else
            Recordno = Token.Parameter_Value
        End If
        Dim Job_timing = New Roster_Group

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
            timeStamp = Now.ToString("yyyy/MM/dd HH:mm")
        End If
        Try

            SqlStmt = "Process_Sleepover"

            Using SqlConn As SqlConnection = GetConnection()
                Using SqlCmd As New SqlClient.SqlCommand(SqlStmt, SqlConn)
                    SqlConn.Open()

                    SqlCmd.CommandType = CommandType.StoredProcedure
                    SqlCmd.Parameters.AddWithValue("@RecordNo", Recordno)
                    SqlCmd.Parameters.AddWithValue("@cancel", cancel)
                    SqlCmd.Parameters.AddWithValue("@Latitude", latitude)
                    SqlCmd.Parameters.AddWithValue("@Longitude", longitude)
                    SqlCmd.Parameters.AddWithValue("@Location", location)
                    SqlCmd.Parameters.AddWithValue("@timeStamp", timeStamp)

                    SqlCmd.ExecuteNonQuery()

                End Using
                SqlConn.Close()
                SqlConn.Dispose()
                ' The return inside Using still lets Using dispose the connection on the way out.
                Return True

            End Using
        Catch ex As Exception
            strError = "User:" & Token.User & vbNewLine & timeStamp & vbNewLine & Timing_str & vbNewLine & Who_Code & vbNewLine & ex.ToString
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Process_SleepOver_Jobs", strError)
            Return False
        End Try
    End Function

End Class

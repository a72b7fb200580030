Imports System.Data.SqlClient
Imports System.Math
Imports System.Net
Imports System.Web.Services
Partial Public Class DAL_Roster


    ''' <summary>
    ''' Returns every row of the get_Strategies stored procedure as a Recipient_Strategy, after the
    ''' caller's token is authenticated. The token's parameter value is put into Fontra, but no
    ''' parameter is passed to the procedure. A failed authentication returns Nothing. A query error
    ''' is logged and returns whatever rows were read before it.
    ''' </summary>
    Public Function get_Strategies(ByVal Fontra As String) As List(Of Recipient_Strategy)
        Dim SToken As Security_Token = Nothing

        SToken = Check_Security_Token(Fontra)

        ' Authentication is checked before any database access. Callers must tell Nothing
        ' (rejected) apart from an empty list (no rows).
        If Authenticate_Security_Token(SToken.User, SToken.p) = True Then
            Fontra = SToken.Parameter_Value
        Else
            Return Nothing
        End If

        Dim Goal As Recipient_Strategy = Nothing
        Dim List As New List(Of Recipient_Strategy)


        Try
            ' SqlStmt is not declared in this method. It is state shared with the other methods of
            ' the class, each of which overwrites it before use.
            SqlStmt = "get_Strategies"

            Using conn As SqlClient.SqlConnection = GetConnection()
                Using cmd As New SqlClient.SqlCommand(SqlStmt, conn)

                    conn.Open()

                    cmd.CommandType = CommandType.StoredProcedure


                    Dim rst As SqlDataReader = cmd.ExecuteReader

                    Do While rst.Read
                        Goal = New Recipient_Strategy

                        ' None of the columns read from the procedure's rows give a record number
                        ' or person, so both are fixed at 0.
                        Goal.RecordNumber = 0
                        Goal.Name = NullToStr(rst("goal"))
                        Goal.Strategy = NullToStr(rst("strategy"))
                        Goal.PersonId = 0
                        ' A null Activity becomes "-" through NullToStr's last argument, the value
                        ' used for null.
                        Goal.Activity = NullToStr(rst("Activity"), , , , "-")

                        List.Add(Goal)
                    Loop
                End Using
                conn.Close()
                conn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getShiftGoals", "User:" & SToken.User & vbCrLf & ex.ToString)
        End Try
        Return List
    End Function

    ''' <summary>
    ''' Returns the mobile-alert RECIPTYPE groups of the person named in the token, each joined to
    ''' that person's Recipients row, sorted by group name. When the person has no such group but
    ''' does have a Recipients row, one placeholder "Runsheet" group is returned instead. A failed
    ''' authentication returns Nothing.
    ''' </summary>
    Public Function getAlertGroups(ByVal PersonID As String) As List(Of Alert_Group)
        Dim SToken As Security_Token = Nothing

        SToken = Check_Security_Token(PersonID)

        If Authenticate_Security_Token(SToken.User, SToken.p) = True Then
            PersonID = SToken.Parameter_Value
        Else
            Return Nothing
        End If

        Dim A As Alert_Group = Nothing
        Dim List As New List(Of Alert_Group)


        Try
            ' The comma join with h.PersonID = r.UniqueID works as an inner join, so groups whose
            ' person has no Recipients row are dropped. A null MobileAlert counts as off.
            SqlStmt = "SELECT h.RecordNumber,  h.Name AS [Group], h.Notes, h.PersonID , r.SpecialConsiderations " &
            " FROM HumanResources h, Recipients r " &
            " WHERE h.PersonID =@PersonID AND h.[Type] = 'RECIPTYPE' " &
            "  AND ISNULL(h.MobileAlert , 0) = 1 and h.PersonID=r.UniqueID" &
            " ORDER BY  [Group] "

            Using conn As SqlClient.SqlConnection = GetConnection()
                Using cmd As New SqlClient.SqlCommand(SqlStmt, conn)

                    cmd.Parameters.AddWithValue("@PersonID", PersonID)
                    conn.Open()

                    Dim sdr As SqlDataReader = cmd.ExecuteReader

                    Do While sdr.Read
                        A = New Alert_Group

                        A.RecordNo = NullToStr(sdr("RecordNumber"))
                        A.Group = NullToStr(sdr("Group"))
                        A.Notes = NullToStr(sdr("Notes"))
                        A.PersonId = NullToStr(sdr("PersonID"))
                        ' An empty or null Notes falls back to the group name. For example, group
                        ' "Falls" with null Notes yields Notes "Falls".
                        If A.Notes = "" Then A.Notes = A.Group

                        A.SpecialConsiderations = NullToStr(sdr("SpecialConsiderations"), , , , "-")

                        List.Add(A)
                    Loop
                    ' The fallback runs only when no group row matched. The first reader is closed
                    ' because the same command and connection run the second query, and the
                    ' @PersonID parameter added earlier stays on the command for it.
                    If List.Count = 0 Then
                        sdr.Close()
                        cmd.CommandText = "select SpecialConsiderations from Recipients where UniqueId=@PersonId"
                        sdr = cmd.ExecuteReader

                        ' With no Recipients row for the person, nothing is added and the returned
                        ' list is empty.
                        If sdr.Read Then
                            A = New Alert_Group

                            ' RecordNo 0 marks the placeholder Runsheet group, which has no
                            ' HumanResources row behind it.
                            A.RecordNo = 0
                            A.Group = "Runsheet"
                            A.Notes = "Runsheet"
                            A.PersonId = PersonID

                            A.SpecialConsiderations = NullToStr(sdr("SpecialConsiderations"), , , , "-")

                            List.Add(A)
                        End If
                        sdr.Close()
                    End If
                End Using
                conn.Close()
                conn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getAlertGroups", "User:" & SToken.User & vbCrLf & ex.ToString)
        End Try
        Return List
    End Function

    ''' <summary>
    ''' Same query and mapping as getAlertGroups, but over all people, and with no Runsheet
    ''' fallback. The token's parameter value only passes authentication and takes no part in the
    ''' query.
    ''' </summary>
    Public Function getAllAlertGroups(ByVal Fontra As String) As List(Of Alert_Group)
        Dim SToken As Security_Token = Nothing

        SToken = Check_Security_Token(Fontra)

        If Authenticate_Security_Token(SToken.User, SToken.p) = True Then
            Fontra = SToken.Parameter_Value
        Else
            Return Nothing
        End If

        Dim A As Alert_Group = Nothing
        Dim List As New List(Of Alert_Group)


        Try
            SqlStmt = "SELECT h.RecordNumber,  h.Name AS [Group], h.Notes, h.PersonID , r.SpecialConsiderations " &
            " FROM HumanResources h, Recipients r " &
            " Where h.[Type] = 'RECIPTYPE' " &
            "  AND ISNULL(h.MobileAlert , 0) = 1 and h.PersonID=r.UniqueID" &
            " ORDER BY  [Group] "

            Using conn As SqlClient.SqlConnection = GetConnection()
                Using cmd As New SqlClient.SqlCommand(SqlStmt, conn)


                    conn.Open()

                    Dim sdr As SqlDataReader = cmd.ExecuteReader

                    Do While sdr.Read
                        A = New Alert_Group

                        A.RecordNo = NullToStr(sdr("RecordNumber"))
                        A.Group = NullToStr(sdr("Group"))
                        A.Notes = NullToStr(sdr("Notes"))
                        A.PersonId = NullToStr(sdr("PersonID"))
                        If A.Notes = "" Then A.Notes = A.Group

                        A.SpecialConsiderations = NullToStr(sdr("SpecialConsiderations"), , , , "-")

                        List.Add(A)
                    Loop
                End Using
                conn.Close()
                conn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getAllAlertGroups", "User:" & SToken.User & vbCrLf & ex.ToString)
        End Try
        Return List
    End Function

    ''' <summary>
    ''' Runs any SQL text and returns the first column of the first row as a string. It returns an
    ''' empty string when there is no row and when the query throws, after logging the error. A
    ''' database null also reads as an empty string through Convert.ToString. Callers build the text
    ''' themselves, doubling single quotes in literals.
    ''' </summary>
    Private Function getValue(ByVal SqlStmt As String) As String
        Dim SQLVal As String = ""
        Try

            Using conn As SqlClient.SqlConnection = GetConnection()
                Using cmd As New SqlClient.SqlCommand(SqlStmt, conn)
                    conn.Open()
                    Dim rst As SqlDataReader = cmd.ExecuteReader
                    If rst.Read Then
                        SQLVal = Convert.ToString(rst(0))
                    End If
                End Using
                conn.Close()
                conn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getValue", ex.ToString)
        End Try
        Return SQLVal
    End Function

    ''' <summary>
    ''' Token-checked variant of getValue in which the SQL text itself comes from the token's
    ''' parameter value. It returns Nothing when authentication fails, an empty string when no row
    ''' is read or the query throws, and otherwise the first column of the first row. The token
    ''' check runs on a new DAL_Roster instance rather than on this one.
    ''' </summary>
    Public Function getValue_public(ByVal SqlStmt As String) As String
        Dim _DAL_Roster As New DAL_Roster
        Dim SToken As Security_Token = Nothing

        SToken = _DAL_Roster.Check_Security_Token(SqlStmt)

        If _DAL_Roster.Authenticate_Security_Token(SToken.User, SToken.p) = True Then
            SqlStmt = SToken.Parameter_Value
        Else
            Return Nothing
        End If

        Dim SQLVal As String = ""
        Try

            Using conn As SqlClient.SqlConnection = GetConnection()
                Using cmd As New SqlClient.SqlCommand(SqlStmt, conn)
                    conn.Open()
                    Dim rst As SqlDataReader = cmd.ExecuteReader
                    If rst.Read Then
                        SQLVal = Convert.ToString(rst(0))
                    End If
                End Using
                conn.Close()
                conn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getValue", "User:" & SToken.User & vbCrLf & ex.ToString)
        End Try
        Return SQLVal
    End Function

    Public Function GetStaffUniqueID(ByVal s_AccountNo As String) As String
        ' Single quotes are doubled so the account code stays inside the literal. For example,
        ' AB'C is sent as 'AB''C'.
        Dim s_SQL As String = "select UniqueID from Staff where AccountNo = '" & Replace(s_AccountNo, "'", "''") & "'"
        Return getValue(s_SQL)
    End Function

    Public Function GetRecipientUniqueID(ByVal s_AccountNo As String) As String
        Dim s_SQL As String = "select UniqueID from Recipients where AccountNo = '" & Replace(s_AccountNo, "'", "''") & "'"
        Return getValue(s_SQL)
    End Function

    ''' <summary>
    ''' Looks up a stored contact detail for a person given by account code. It goes from the
    ''' account code to the unique ID through GetStaffUniqueID or GetRecipientUniqueID, then reads
    ''' the PhoneFaxOther Detail whose TYPE is &lt;EMAIL-SMS&gt; when b_SMS is True and
    ''' &lt;EMAIL&gt; otherwise. s_Type must be "STAFF" or "RECIPIENT"; any other value returns an
    ''' empty string without querying.
    ''' </summary>
    Public Function GetEmailAddress(ByVal s_Person As String, ByVal s_Type As String, Optional ByVal b_SMS As Boolean = False) As String
        Dim s_SQL As String = ""
        Dim s_Ans As String = ""
        Dim s_Alert As String = ""
        If b_SMS = True Then
            s_Alert = "<EMAIL-SMS>"
        Else
            s_Alert = "<EMAIL>"
        End If
        Select Case s_Type
            Case "STAFF"
                s_SQL = "select Detail from PhoneFaxOther where PersonID = '" & GetStaffUniqueID(s_Person) & "'  AND [TYPE] = '" & s_Alert & "'"
                s_Ans = getValue(s_SQL)
            Case "RECIPIENT"
                s_SQL = "select Detail from PhoneFaxOther where PersonID = '" & GetRecipientUniqueID(s_Person) & "'  AND [TYPE] = '" & s_Alert & "'"
                s_Ans = getValue(s_SQL)
            Case Else
                s_Ans = ""
        End Select
        Return s_Ans
    End Function

    ''' <summary>
    ''' Emails a recipient's coordinator. The chain runs from the recipient's account code to the
    ''' RECIPIENT_COORDINATOR description, then to that description's HACCCode in DataDomains, which
    ''' is used as the staff account code for both the email address and the staff unique ID. The
    ''' latest OPNOTE history note for that staff person becomes the message body. Returns the send
    ''' result, or False when authentication fails or any step throws.
    ''' </summary>
    Public Function SendEmail_Alerts(ByVal Recipient As String, ByVal s_StaffCode As String, ByVal operatorid As String) As Boolean

        Dim SToken As Security_Token = Nothing

        SToken = Check_Security_Token(Recipient)

        If Authenticate_Security_Token(SToken.User, SToken.p) = True Then
            Recipient = SToken.Parameter_Value
        Else
            Return False
        End If

        Dim s_String As String = ""
        Dim b_Status As Boolean = False

        Try
            ' Each lookup uses getValue, so a missing row at any step gives an empty string and
            ' the chain carries on with it rather than stopping.
            Dim StaffCoordinator As String = getValue("select RECIPIENT_COORDINATOR from Recipients where Accountno = '" & Replace(Recipient, "'", "''") & "'")
            Dim StaffCoordinatorID As String = getValue("select HACCCode from DataDomains where Description = '" & Replace(StaffCoordinator, "'", "''") & "'")
            Dim Staff_Email As String = GetEmailAddress(StaffCoordinatorID, "STAFF", False)
            Dim Staff_PersonID As String = GetStaffUniqueID(StaffCoordinatorID)

            ' When the coordinator has no stored email, a fixed fallback mailbox receives the
            ' alert instead.
            If Staff_Email = "" Then
                Staff_Email = "alerts@mail.example"
            End If


            ' The query keeps non-deleted OPNOTE notes that are either public or private to
            ' operatorid, newest first. Because only the first row is read, the latest note is
            ' sent, and equal dates are resolved by the highest RecordNumber.
            SqlStmt = "Select '9900' as NoteWidth, " &
            " RecordNumber," &
            " PersonID," &
            " WhoCode," &
            " DetailDate," &
            " Detail, " &
            " ' ' As Blank," &
            " AlarmDate," &
            " Creator " &
            " From History" &
            " WHERE PersonID = '" & Replace(Staff_PersonID, "'", "''") & "'" &
            " AND DeletedRecord <> 1" &
            " AND (([PrivateFlag] = 0) OR ([PrivateFlag] = 1 AND [Creator] = '" & Replace(operatorid, "'", "''") & "'))" &
            " AND ExtraDetail1 = 'OPNOTE'" &
            " ORDER BY DetailDate DESC, RecordNumber DESC"

            Using conn As SqlClient.SqlConnection = GetConnection()
                Using cmd As New SqlClient.SqlCommand(SqlStmt, conn)

                    conn.Open()

                    Dim sdr As SqlDataReader = cmd.ExecuteReader

                    ' With no matching note, s_String stays empty and the email is still sent with
                    ' an empty body.
                    If sdr.Read Then

                        s_String = NullToStr(sdr("Detail"))
                    End If
                    sdr.Close()
                    ' The send happens while this connection is still open. send_Email reads its
                    ' settings over a connection of its own and puts the recipient account code
                    ' into the subject line.
                    b_Status = send_Email(Staff_Email, s_String, Recipient)
                End Using
                conn.Close()
                conn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getEmail_Alerts", "User:" & SToken.User & vbCrLf & ex.ToString)
        End Try
        Return b_Status
    End Function

    ''' <summary>
    ''' Reads mail settings from the first Registration row, after the caller's token is
    ''' authenticated. It returns Nothing on failed authentication, and an Email_Settings with no
    ''' fields set when there is no row or the query throws.
    ''' </summary>
    Public Function GetEmailSettings(ByVal Fontra As String) As Email_Settings
        Dim SToken As Security_Token = Nothing

        SToken = Check_Security_Token(Fontra)

        If Authenticate_Security_Token(SToken.User, SToken.p) = True Then
            Fontra = SToken.Parameter_Value
        Else
            Return Nothing
        End If

        Dim E As New Email_Settings
        Try
            ' SMTP_Port is a constant '465' selected in the query, not a stored column, so it is
            ' the same for every database.
            SqlStmt = "SELECT TOP 1 POP3Server, POP3User, POP3Password, SMTPServer, SMTPUser, SMTPPassword,IMEmailAddress,IMEmailDisplay,'465' SMTP_Port FROM Registration"
            Using conn As SqlClient.SqlConnection = GetConnection()
                Using cmd As New SqlClient.SqlCommand(SqlStmt, conn)

                    conn.Open()

                    Dim sdr As SqlDataReader = cmd.ExecuteReader

                    If sdr.Read Then

                        E.POP3Server = NullToStr(sdr("POP3Server"))
                        E.POP3User = NullToStr(sdr("POP3User"))
                        E.POP3Password = NullToStr(sdr("POP3Password"))
                        E.SMTPServer = NullToStr(sdr("SMTPServer"))
                        E.SMTPUser = NullToStr(sdr("SMTPUser"))
                        E.SMTPPassword = NullToStr(sdr("SMTPPassword"))
                        E.FromEmail = NullToStr(sdr("IMEmailAddress"))
                        E.FromDisplayName = NullToStr(sdr("IMEmailDisplay"))
                        E.SMTP_Port = NullToStr(sdr("SMTP_Port"))
                    End If
                End Using
                conn.Close()
                conn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "GetEmailSettings", "User:" & SToken.User & vbCrLf & ex.ToString)
        End Try
        Return E
    End Function

    ''' <summary>
    ''' Token-free overload used by send_Email. It reads the same Registration columns but leaves
    ''' SMTP_Port unset.
    ''' </summary>
    Public Function GetEmailSettings() As Email_Settings

        Dim E As New Email_Settings
        Try
            SqlStmt = "SELECT TOP 1 POP3Server, POP3User, POP3Password, SMTPServer, SMTPUser, SMTPPassword,IMEmailAddress,IMEmailDisplay FROM Registration"
            Using conn As SqlClient.SqlConnection = GetConnection()
                Using cmd As New SqlClient.SqlCommand(SqlStmt, conn)

                    conn.Open()

                    Dim sdr As SqlDataReader = cmd.ExecuteReader

                    If sdr.Read Then

                        E.POP3Server = NullToStr(sdr("POP3Server"))
                        E.POP3User = NullToStr(sdr("POP3User"))
                        E.POP3Password = NullToStr(sdr("POP3Password"))
                        E.SMTPServer = NullToStr(sdr("SMTPServer"))
                        E.SMTPUser = NullToStr(sdr("SMTPUser"))
                        E.SMTPPassword = NullToStr(sdr("SMTPPassword"))
                        E.FromEmail = NullToStr(sdr("IMEmailAddress"))
                        E.FromDisplayName = NullToStr(sdr("IMEmailDisplay"))
                    End If
                End Using
                conn.Close()
                conn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "GetEmailSettings", ex.ToString)
        End Try
        Return E
    End Function

    ''' <summary>
    ''' Sends one plain email through the SMTP server, user and password taken from Registration,
    ''' with the subject "Note created for client " followed by Client. Returns True only when Send
    ''' completes without throwing. Any failure, including a malformed address or an unreachable
    ''' server, is logged and returns False.
    ''' </summary>
    Private Function send_Email(ByVal To_Email As String, ByVal Email_Message As String, ByVal Client As String) As Boolean
        Dim SendSuccess As Boolean = False


        ' If the settings cannot be read, E has empty fields and building the sender address below
        ' throws. The Catch then turns that into False.
        Dim E As Email_Settings = GetEmailSettings()

        Try
            Dim client_server As New System.Net.Mail.SmtpClient()
            Dim mail_message As New System.Net.Mail.MailMessage()

            client_server.UseDefaultCredentials = False
            client_server.Credentials = New System.Net.NetworkCredential(E.SMTPUser, E.SMTPPassword)
            ' The port is fixed at 25 here. The SMTP_Port value from the token overload of
            ' GetEmailSettings is not used.
            client_server.Port = 25
            client_server.Host = E.SMTPServer

            mail_message = New System.Net.Mail.MailMessage()

            mail_message.From = New System.Net.Mail.MailAddress(E.FromEmail)
            ' MailAddressCollection.Add accepts a comma-separated string, so one To_Email value
            ' can name several recipients.
            mail_message.To.Add(To_Email)

            mail_message.Subject = "Note created for client " & Client
            mail_message.Body = Email_Message

            client_server.Send(mail_message)
            SendSuccess = True

        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Send_Email", ex.ToString)
            SendSuccess = False
        End Try
        Return SendSuccess
    End Function
End Class

' Reads roster, recipient and shift-goal data from SQL Server for the roster side of DAL_Roster.
' Each data method first passes its incoming string to Check_Security_Token and
' Authenticate_Security_Token. It returns Nothing when the token is rejected; otherwise it
' replaces the argument with the token's Parameter_Value. It then runs one query or stored
' procedure on a connection from GetConnection and copies each row through NullToStr into model
' objects. Exceptions are logged through gen_seting.Error_Log and not rethrown.
' GetStateFromPostcode, stripNonValidXMLCharacters and Calculate_EndTime are string helpers called
' while rows are mapped, and every query method overwrites the class-level SqlStmt before using
' it.
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml
Partial Public Class DAL_Roster

#Region "Information"
    ''' <summary>
    ''' Returns the formatted date of the roster row with the highest RecordNo for a client (client
    ''' = True) or for a carer (client = False). It returns Nothing when the token is rejected or no
    ''' row matches.
    ''' </summary>
    Public Function getRosterDate(ByVal Client_code As String, Optional ByVal client As Boolean = True) As String
        Dim st As Security_Token = Nothing
        ' The incoming value is a token, not the code itself; the real client or carer code is
        ' read from Parameter_Value only after the token's user and p authenticate.
        st = Check_Security_Token(Client_code)
        If Authenticate_Security_Token(st.User, st.p) Then
            Client_code = st.Parameter_Value
        Else
            Return Nothing
        End If
        Dim _Roster As Roster_Info = Nothing
        Try
            ' The filter applies to the opposite party. A client lookup skips rows whose carer is
            ' '!MULTIPLE' or '!INTERNAL', and a carer lookup skips those placeholder client codes.
            If client Then
                SqlStmt = "Select top 1 * from Roster where  [CARER CODE] NOT IN ('!MULTIPLE','!INTERNAL') and [client code]=@Client_code  order by RecordNo desc"
            Else
                SqlStmt = "Select top 1 * from Roster where  [CLIENT CODE] NOT IN ('!MULTIPLE','!INTERNAL') and [carer code]=@Client_code  order by RecordNo desc"
            End If

            Using cn As SqlConnection = GetConnection()
                Using cmd As New SqlCommand(SqlStmt, cn)
                    cmd.Parameters.AddWithValue("@Client_code", Client_code)
                    cn.Open()
                    Dim oreader As SqlDataReader = cmd.ExecuteReader()
                    ' Because of TOP 1 this loop runs at most once, so _Roster holds the single
                    ' newest row, or stays Nothing when there are no rows.
                    Do While oreader.Read()
                        _Roster = New Roster_Info()
                        _Roster.RecordNo = NullToStr(oreader("RecordNo"), False, False, 0, "")
                        _Roster.Carer_code = NullToStr(oreader("carer code"), False, False, 0, "")
                        _Roster.Client_code = NullToStr(oreader("client code"), False, False, 0, "")
                        _Roster.Duration = Decimal_Time_Setting(NullToStr(oreader("Duration"), False, False, 0, ""))
                        _Roster.Program = NullToStr(oreader("Program"), False, False, 0, "")
                        ' The raw Date column is converted with CDate before get_formated_date, so
                        ' a value that cannot be read as a date throws here and lands in the
                        ' Catch.
                        _Roster.Roster_Date = get_formated_date(CDate(NullToStr(oreader("Date"), False, False, 0, "")))
                        _Roster.ServiceType = NullToStr(oreader("Service Type"), False, False, 0, "")
                        _Roster.Start_Time = NullToStr(oreader("start time"), False, False, 0, "")
                        _Roster.DayNo = NullToStr(oreader("Dayno"), False, False, 0, "")
                        _Roster.Monthno = NullToStr(oreader("Monthno"), False, False, 0, "")
                        _Roster.YearNo = NullToStr(oreader("YearNo"), False, False, 0, "")
                        _Roster.blockNo = Decimal_Time_Setting(NullToStr(oreader("blockNo"), False, False, 0, ""))
                        _Roster.Service_Detail = NullToStr(oreader("Service Description"), False, False, 0, "")
                        _Roster.Notes = NullToStr(oreader("notes"), False, False, 0, "-")
                        _Roster.Roster_Type = NullToStr(oreader("type"), False, False, 0, "0")
                        _Roster.servicesetting = NullToStr(oreader("servicesetting"), False, False, 0, "-")
                    Loop
                    If Not oreader.IsClosed Then
                        oreader.Close()
                    End If
                End Using
                cn.Close()
                cn.Dispose()
            End Using
        Catch ex As Exception
            ' The error is logged with the authenticated user and swallowed, so the caller only
            ' sees the result of the checks below.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getRosterDate", "User:" & st.User & vbNewLine & ex.ToString)
        End Try
        ' A query with no rows, or one that failed before a row was read, ends here with Nothing
        ' instead of dereferencing _Roster.
        If _Roster Is Nothing Then
            Return Nothing
        End If
        Return _Roster.Roster_Date
    End Function
    ''' <summary>
    ''' Builds a list holding at most one Recipient for an account number. It prefers the primary
    ''' address and primary phone and falls back to any address and phone when the account has no
    ''' primary ones.
    ''' </summary>
    Public Function getRecipient_Detail(AccountNo As String) As List(Of Recipient)
        Dim st As Security_Token = Nothing
        st = Check_Security_Token(AccountNo)
        If Authenticate_Security_Token(st.User, st.p) Then
            AccountNo = st.Parameter_Value
        Else
            Return Nothing
        End If
        Dim _recipient As Recipient = Nothing
        Dim _recipientList As New List(Of Recipient)
        Try
            ' The SQL assembles the display address as Address1 followed by Address2, Suburb and
            ' Postcode, each preceded by a space when non-empty. Simple_Address keeps only
            ' Address1 and Address2. Angle brackets are stripped from the address description and
            ' phone type.
            SqlStmt = "SELECT R.UNIQUEID AS Personid, n.Postcode,n.PrimaryAddress, REPLACE(REPLACE(n.[Description], '<', ''), '>', '') AS [Type],        n.Address1 +        Case WHEN n.Address2 <> '' THEN ' ' + n.Address2 ELSE ' ' END +        Case WHEN n.Suburb <> '' THEN ' ' + n.Suburb ELSE ' ' END +        Case WHEN n.Postcode <> '' THEN ' ' + n.Postcode ELSE ' ' END As Address ,n.Address1 + Case WHEN n.Address2 <> '' THEN ' ' + n.Address2 ELSE ' ' END as Simple_Address,n.googleaddress ,r.SpecialConsiderations,r.Notes, REPLACE(REPLACE(p.[Type], '<', ''), '>', '')  + '-' + p.Detail as Phone, isnull(r.PinCode,0) as PinCode  FROM Recipients r left join NamesAndAddresses n on n.personid=r.UniqueId and PrimaryAddress=1 left join  PhoneFaxOther p on p.personid=r.UniqueId  and PrimaryPhone=1  WHERE r.accountNo =@AccountNo ORDER BY PrimaryAddress DESC, [Type] ASC"
            Dim Alt_SqlStmt As String
            Using cn As SqlConnection = GetConnection()
                Using cmd As New SqlCommand(SqlStmt, cn)
                    cmd.Parameters.AddWithValue("@AccountNo", AccountNo)
                    cn.Open()
                    Dim oreader As SqlDataReader = cmd.ExecuteReader()
                    ' This first Read only probes whether the primary-only query returns anything;
                    ' the row it reads is discarded because the command is executed again below.
                    If oreader.Read() = False Then
                        oreader.Close()
                        ' The fallback drops the PrimaryAddress = 1 and PrimaryPhone = 1 join
                        ' conditions and orders primary address, then primary phone, first, so the
                        ' best available pair is still read first.
                        Alt_SqlStmt = "SELECT  R.UniqueId as Personid, n.Postcode,n.PrimaryAddress, REPLACE(REPLACE(n.[Description], '<', ''), '>', '') AS [Type],        n.Address1 +        Case WHEN n.Address2 <> '' THEN ' ' + n.Address2 ELSE ' ' END +        Case WHEN n.Suburb <> '' THEN ' ' + n.Suburb ELSE ' ' END +        Case WHEN n.Postcode <> '' THEN ' ' + n.Postcode ELSE ' ' END As Address ,n.Address1 + Case WHEN n.Address2 <> '' THEN ' ' + n.Address2 ELSE ' ' END as Simple_Address,n.googleaddress ,r.SpecialConsiderations,r.Notes, REPLACE(REPLACE(p.[Type], '<', ''), '>', '')  + '-' + p.Detail as Phone, isnull(r.PinCode,0) as PinCode  FROM Recipients r left join NamesAndAddresses n on n.personid=r.UniqueId  left join  PhoneFaxOther p on p.personid=r.UniqueId   WHERE r.accountNo =@AccountNo  ORDER BY PrimaryAddress DESC,PrimaryPhone desc , [Type] ASC"
                        cmd.CommandText = Alt_SqlStmt
                        ' Parameters are cleared and re-added together with the new CommandText,
                        ' so the re-executed command carries exactly one @AccountNo.
                        cmd.Parameters.Clear()
                        cmd.Parameters.AddWithValue("@AccountNo", AccountNo)
                    End If
                    If Not oreader.IsClosed Then
                        oreader.Close()
                    End If
                    ' This runs either the original primary-only query a second time or the
                    ' fallback query, depending on the probe above.
                    oreader = cmd.ExecuteReader()
                    ' Only the first row is mapped (If, not a loop), so when an account has
                    ' several addresses or phones, later rows are ignored and the list has zero or
                    ' one entry.
                    If oreader.Read() Then
                        _recipient = New Recipient()
                        _recipient.AccountNo = AccountNo
                        If _recipient.Addresses = "" Then
                            _recipient.Addresses = NullToStr(oreader("Address"), False, False, 0, "-")
                        Else
                            _recipient.Addresses = _recipient.Addresses & vbNewLine & NullToStr(oreader("Address"), False, False, 0, "-")
                        End If
                        If _recipient.Phone_Numbers = "" Then
                            _recipient.Phone_Numbers = NullToStr(oreader("Phone"), False, False, 0, "-")
                        Else
                            _recipient.Phone_Numbers = _recipient.Phone_Numbers & ", " & NullToStr(oreader("Phone"), False, False, 0, "-")
                        End If

                        _recipient.Roster_Alerts = NullToStr(oreader("Notes"), False, False, 0, "-")
                        _recipient.Runsheet_Alerts = NullToStr(oreader("SpecialConsiderations"), False, False, 0, "-")
                        _recipient.Notes = NullToStr(oreader("Notes"), False, False, 0, "-")
                        _recipient.Personid = NullToStr(oreader("Personid"), False, False, 0, "0")
                        _recipient.PinCode = NullToStr(oreader("PinCode"), False, False, 0, "-")
                        ' A stored googleaddress takes precedence. Otherwise the simple address
                        ' gets the state derived from the postcode; for postcode 2600 the result
                        ' is the address plus ", ACT".
                        If NullToStr(oreader("googleaddress"), False, False, 0, "") <> "" Then
                            _recipient.Simple_Address = NullToStr(oreader("googleaddress"), False, False, 0, "")
                        Else
                            _recipient.Simple_Address = NullToStr(oreader("Simple_Address"), False, False, 0, "-")
                            _recipient.Simple_Address = NullToStr(oreader("Simple_Address"), False, False, 0, "-") + ", " + GetStateFromPostcode(NullToStr(oreader("Postcode"), False, False, 0, ""))
                        End If
                        _recipientList.Add(_recipient)
                    End If
                    If Not oreader.IsClosed Then
                        oreader.Close()
                    End If
                End Using
                cn.Close()
                cn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getRecipient_Detail", "User:" & st.User & vbNewLine & ex.ToString)
        End Try
        Return _recipientList
    End Function
    ''' <summary>
    ''' Maps a postcode to a state abbreviation by its leading digit alone, without checking length
    ''' or range. Leading digits other than 0 and 2–7, and an empty postcode, give an empty string.
    ''' </summary>
    Public Function GetStateFromPostcode(ByVal s_Postcode As String) As String
        Dim AusState As String = ""
        Dim FistNumEval As String = ""
        FistNumEval = (Left(s_Postcode, 1))
        If FistNumEval = "0" Then
            AusState = "NT"
        ElseIf FistNumEval = "2" Then
            ' Within the 2xxx range, the two-digit prefix 26 is treated as ACT and every other 2
            ' prefix as NSW. For example, 2600 gives ACT and 2000 gives NSW.
            If Left(s_Postcode, 2) = "26" Then
                AusState = "ACT"
            Else
                AusState = "NSW"
            End If
        ElseIf FistNumEval = "3" Then
            AusState = "VIC"
        ElseIf FistNumEval = "4" Then
            AusState = "QLD"
        ElseIf FistNumEval = "5" Then
            AusState = "SA"
        ElseIf FistNumEval = "6" Then
            AusState = "WA"
        ElseIf FistNumEval = "7" Then
            AusState = "TAS"
        End If
        Return AusState
    End Function
    ''' <summary>
    ''' Loads the recipient-facing detail for one roster record: name, service type, notes, alert
    ''' text, job time window and coordinator email. It returns Nothing when the token is rejected
    ''' or no row joins.
    ''' </summary>
    Public Function getRoster_Recipient(ByVal RecordNo As String) As Roster_Recipient
        Dim st As Security_Token = Nothing
        st = Check_Security_Token(RecordNo)
        If Authenticate_Security_Token(st.User, st.p) Then
            RecordNo = st.Parameter_Value
        Else
            Return Nothing
        End If
        Dim _Roster As Roster_Recipient = Nothing
        Try
            ' The inner joins mean a row comes back only when the roster's client code matches a
            ' Recipients account and its service type matches an itemtypes title. The service type
            ' shown is the item's billtext when present, otherwise the roster's own service type.
            SqlStmt = "SELECT AccountNo,servicesetting, r.firstname , r.[surname/organisation] as lastName,isnull(itm.billtext,rst.[service type]) as ServiceType ,rst.[start time],rst.[duration], itm.title,RECIPIENT_COORDINATOR, " &
                 " isnull(r.SpecialConsiderations,'') as SpecialConsiderations,isnull(rst.[Notes],'') as RosterNotes,dbo.getCoordinator_Email(AccountNo,'RECIPIENT') as Coordinator_Email ,isnull(r.Careplanchange,0) as Careplanchange " &
                " FROM roster rst join Recipients r on  r.accountno = rst.[client code] and rst.[recordno]=@RecordNo join itemtypes itm on itm.[title]=rst.[service type]"
            Using cn As SqlConnection = GetConnection()
                Using cmd As New SqlCommand(SqlStmt, cn)
                    cmd.Parameters.AddWithValue("@RecordNo", RecordNo)
                    cn.Open()
                    Dim oreader As SqlDataReader = cmd.ExecuteReader()
                    If oreader.Read() Then
                        _Roster = New Roster_Recipient()
                        ' The '!INTERNAL' and '!MULTIPLE' placeholder accounts have no real person
                        ' name. Internal work is shown as ADMIN ADMIN, and multiple-recipient work
                        ' uses the service setting for both name fields.
                        If NullToStr(oreader("AccountNo"), False, False, 0, "") = "!INTERNAL" Then
                            _Roster.FirstName = "ADMIN"
                            _Roster.LastName = "ADMIN"
                        ElseIf NullToStr(oreader("AccountNo"), False, False, 0, "") = "!MULTIPLE" Then
                            _Roster.FirstName = NullToStr(oreader("servicesetting"), False, False, 0, "")
                            _Roster.LastName = NullToStr(oreader("servicesetting"), False, False, 0, "")
                        Else
                            _Roster.FirstName = NullToStr(oreader("FirstName"), False, False, 0, "-")
                            _Roster.LastName = NullToStr(oreader("LastName"), False, False, 0, "-")
                        End If
                        _Roster.ServiceType = NullToStr(oreader("ServiceType"), False, False, 0, "-")
                        ' A "-" here means ServiceType came back empty, so the item title is used
                        ' as a second source.
                        If _Roster.ServiceType = "-" Then
                            _Roster.ServiceType = NullToStr(oreader("title"), False, False, 0, "-")
                        End If
                        _Roster.RosterNotes = NullToStr(oreader("RosterNotes"), False, False, 0, "-")
                        _Roster.SpecialConsiderations = NullToStr(oreader("SpecialConsiderations"), False, False, 0, "-")
                        _Roster.Careplanchange = NullToStr(oreader("Careplanchange"), False, False, 0, "0")
                        ' The care-plan banner is always included. Special considerations are
                        ' inserted between the banner and the roster notes only when they are
                        ' non-empty and not the "-" placeholder.
                        If NullToStr(_Roster.SpecialConsiderations, False, False, 0, "") <> "" And NullToStr(_Roster.SpecialConsiderations, False, False, 0, "") <> "-" Then
                            _Roster.Care_Plan_Alerts = "** CARE PLAN CHANGE - PLEASE REVIEW CARE PLAN **" + vbNewLine + _Roster.SpecialConsiderations + vbNewLine + _Roster.RosterNotes
                        Else
                            _Roster.Care_Plan_Alerts = "** CARE PLAN CHANGE - PLEASE REVIEW CARE PLAN **" + vbNewLine + _Roster.RosterNotes
                        End If

                        ' The window is start time, " - ", then the end time from
                        ' Calculate_EndTime. Val tolerates a non-numeric duration by reading it as
                        ' 0, so the end then equals the start.
                        _Roster.Job_Timing = NullToStr(oreader("start time"), False, False, 0, "-") + " - " + Calculate_EndTime(NullToStr(oreader("start time"), False, False, 0, ""), Val(NullToStr(oreader("duration"), False, False, 0, "0")))
                        Dim RECIPIENT_COORDINATOR As String = NullToStr(oreader("RECIPIENT_COORDINATOR"), False, False, 0, "-")
                        Dim AccountNo As String = oreader("AccountNo")
                        _Roster.Cordinator_Email = CStr(oreader("Coordinator_Email"))
                        _Roster.Email = "-"
                    End If
                    If Not oreader.IsClosed Then
                        oreader.Close()
                    End If
                End Using
                cn.Close()
                cn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getRoster_Recipient", "User:" & st.User & vbNewLine & ex.ToString)
        End Try
        Return _Roster
    End Function
    ''' <summary>
    ''' Returns one Roster_Recipient per row of the get_Roster_Recipients procedure for a carer
    ''' code. It returns Nothing when the token is rejected and an empty list when no rows come
    ''' back.
    ''' </summary>
    Public Function getRoster_RecipientAll(ByVal StaffCode As String) As List(Of Roster_Recipient)
        Dim st As Security_Token = Nothing
        st = Check_Security_Token(StaffCode)
        If Authenticate_Security_Token(st.User, st.p) Then
            StaffCode = st.Parameter_Value
        Else
            Return Nothing
        End If
        Dim _Roster As Roster_Recipient = Nothing
        Dim _RosterList As New List(Of Roster_Recipient)
        Try
            SqlStmt = "[get_Roster_Recipients]"
            Using cn As SqlConnection = GetConnection()
                Using cmd As New SqlCommand(SqlStmt, cn)
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.AddWithValue("@Carer_Code", StaffCode)
                    cn.Open()
                    Dim oreader As SqlDataReader = cmd.ExecuteReader()
                    Do While oreader.Read
                        _Roster = New Roster_Recipient()
                        _Roster.RecordNo = NullToStr(oreader("RecordNo"), False, False, 0, "0")
                        _Roster.AccountNo = NullToStr(oreader("AccountNo"), False, False, 0, "0")
                        ' The placeholder-account naming matches getRoster_Recipient. Here
                        ' AccountNo and RecordNo are also stored on each item.
                        If NullToStr(oreader("AccountNo"), False, False, 0, "") = "!INTERNAL" Then
                            _Roster.FirstName = "ADMIN"
                            _Roster.LastName = "ADMIN"
                        ElseIf NullToStr(oreader("AccountNo"), False, False, 0, "") = "!MULTIPLE" Then
                            _Roster.FirstName = NullToStr(oreader("servicesetting"), False, False, 0, "")
                            _Roster.LastName = NullToStr(oreader("servicesetting"), False, False, 0, "")
                        Else
                            _Roster.FirstName = NullToStr(oreader("FirstName"), False, False, 0, "-")
                            _Roster.LastName = NullToStr(oreader("LastName"), False, False, 0, "-")
                        End If
                        _Roster.PreferredName = NullToStr(oreader("PreferredName"), False, False, 0, "-")
                        _Roster.Title = NullToStr(oreader("pTitle"), False, False, 0, "-")
                        _Roster.ServiceType = NullToStr(oreader("ServiceType"), False, False, 0, "-")
                        If _Roster.ServiceType = "-" Then
                            _Roster.ServiceType = NullToStr(oreader("title"), False, False, 0, "-")
                        End If
                        _Roster.Mobility = NullToStr(oreader("Mobility"), False, False, 0, "-")
                        ' Roster notes are passed through stripNonValidXMLCharacters, so control
                        ' characters that XML cannot carry are removed before the list is
                        ' serialised.
                        _Roster.RosterNotes = stripNonValidXMLCharacters(NullToStr(oreader("RosterNotes"), False, False, 0, "-"))
                        _Roster.SpecialConsiderations = NullToStr(oreader("SpecialConsiderations"), False, False, 0, "-")
                        _Roster.Careplanchange = NullToStr(oreader("Careplanchange"), False, False, 0, "0")
                        If NullToStr(_Roster.SpecialConsiderations, False, False, 0, "") <> "" And NullToStr(_Roster.SpecialConsiderations, False, False, 0, "") <> "-" Then
                            ' This banner uses "--" delimiters where getRoster_Recipient uses
                            ' "**"; otherwise the alert text is assembled the same way.
                            _Roster.Care_Plan_Alerts = "-- CARE PLAN CHANGE - PLEASE REVIEW CARE PLAN --" + vbNewLine + _Roster.SpecialConsiderations + vbNewLine + _Roster.RosterNotes
                        Else
                            _Roster.Care_Plan_Alerts = "-- CARE PLAN CHANGE - PLEASE REVIEW CARE PLAN --" + vbNewLine + _Roster.RosterNotes
                        End If

                        _Roster.Job_Timing = NullToStr(oreader("start time"), False, False, 0, "-") + " - " + Calculate_EndTime(NullToStr(oreader("start time"), False, False, 0, ""), Val(NullToStr(oreader("duration"), False, False, 0, "0")))
                        _Roster.RECIPIENT_COORDINATOR = NullToStr(oreader("RECIPIENT_COORDINATOR"), False, False, 0, "-")
                        _Roster.Cordinator_Email = NullToStr(oreader("Coordinator_Email"), False, False, 0, "-")
                        _Roster.PinCode = NullToStr(oreader("PinCode"), False, False, 0, "0")
                        _Roster.Email = "-"
                        _Roster.DateOfBirth = NullToStr(oreader("DateOfBirth"), False, False, 0, "1900-01-01")
                        ' A date of birth containing "1900", including the value used when the
                        ' column is empty, is treated as unknown, and Age is left unset.
                        If Not _Roster.DateOfBirth.Contains("1900") Then
                            ' DateDiff with DateInterval.Year counts calendar-year boundaries, so a
                            ' year is taken off while this year's birthday is still to come.
                            Dim Age = DateDiff(DateInterval.Year, Date.Parse(_Roster.DateOfBirth), Today.Date)
                            If Date.Parse(_Roster.DateOfBirth).AddYears(Age) > Today.Date Then Age -= 1
                            _Roster.Age = CStr(Age)
                        End If

                        _Roster.Mobility = NullToStr(oreader("Mobility"), False, False, 0, "-")
                        ' Each row is added as soon as it is mapped. If a later row throws, the
                        ' rows already added are still returned after the error is logged.
                        _RosterList.Add(_Roster)
                    Loop
                    If Not oreader.IsClosed Then
                        oreader.Close()
                    End If
                End Using
                cn.Close()
                cn.Dispose()
            End Using

        Catch ex As Exception
            ' The RecordNo of the last row started is logged with the null-conditional operator,
            ' so a failure before any row was read logs an empty value instead of throwing again.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getRoster_RecipientAll", "User:" & st.User & vbNewLine & _Roster?.RecordNo & vbNewLine & ex.ToString)
        End Try
        Return _RosterList
    End Function


    ''' <summary>
    ''' Keeps only characters allowed in XML 1.0 text: tab, LF, CR, and the ranges 0x20–0xD7FF and
    ''' 0xE000–0xFFFD. Nothing or an empty string gives String.Empty.
    ''' </summary>
    Public Function stripNonValidXMLCharacters(ByVal textIn As String) As String
        Dim textOut As New StringBuilder()
        Dim current As Char

        If textIn Is Nothing OrElse textIn = String.Empty Then Return String.Empty

        For i As Integer = 0 To (textIn.Length - 1)
            current = textIn.Chars(i)

            ' The BEL character (code 7) becomes a tab instead of being dropped, so "A" & ChrW(7)
            ' & "B" comes out as "A", tab, "B".
            If current = ChrW(7) Then
                current = vbTab
            End If

            ' Surrogate code units (0xD800–0xDFFF) fall outside both ranges and are dropped, so
            ' characters above the Basic Multilingual Plane are removed entirely. Other control
            ' characters such as ChrW(1) are dropped as well.
            If (current = vbTab Or
                current = vbLf Or
                current = vbCr) Or
               ((current >= ChrW(32)) And
                (current <= ChrW(&HD7FF))) Or
               ((current >= ChrW(&HE000)) And
                (current <= ChrW(&HFFFD))) Then
                textOut.Append(current)
            End If
        Next
        Return textOut.ToString()
    End Function

    ''' <summary>
    ''' Returns the end time as "HH:mm". Duration counts five-minute units, so a start of 09:00 with
    ''' duration 12 gives 60 minutes and "10:00".
    ''' </summary>
    Public Function Calculate_EndTime(Start_time As String, Duration As Integer) As String
        Try
            ' The start time is parsed by joining it to today's date, using the current culture's
            ' date and time parsing.
            Dim EndTime_Date_time As DateTime = Convert.ToDateTime(Now.Date & " " & Start_time)
            EndTime_Date_time = DateAdd(DateInterval.Minute, Duration * 5, EndTime_Date_time)
            ' TimeOfDay discards the date, so an end past midnight wraps. For example, 23:30 plus
            ' 12 units gives "00:30". The first five characters of its hh:mm:ss text are the hours
            ' and minutes.
            Return Left(Convert.ToString(EndTime_Date_time.TimeOfDay), 5)
        Catch ex As Exception
            ' Any start time that cannot be parsed gives an empty string, and the caller then
            ' shows only the start followed by " - ".
            Return ""
        End Try

    End Function
#End Region
    ''' <summary>
    ''' Lists the shift goals per service type for a carer code through the
    ''' get_Service_wise_Shift_goals procedure, limited by MobileFutureLimit. It returns Nothing
    ''' when the token is rejected.
    ''' </summary>
    Public Function get_Service_wise_Shift_goals(ByVal AccountNo As String, ByVal MobileFutureLimit As String) As List(Of Shift_Goals)
        Dim st As Security_Token = Nothing
        st = Check_Security_Token(AccountNo)
        If Authenticate_Security_Token(st.User, st.p) Then
            AccountNo = st.Parameter_Value
        Else
            Return Nothing
        End If
        ' Both Nothing and an empty string fall back to "15", so the procedure always receives a
        ' non-empty limit, passed as a string.
        If IsNothing(MobileFutureLimit) Then
            MobileFutureLimit = "15"
        End If
        If MobileFutureLimit = "" Then
            MobileFutureLimit = "15"
        End If
        Dim _ShiftGoal As Shift_Goals = Nothing
        Dim _ShiftGoalList As New List(Of Shift_Goals)
        Try
            SqlStmt = "get_Service_wise_Shift_goals"
            Using cn As SqlConnection = GetConnection()
                Using cmd As New SqlCommand(SqlStmt, cn)
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.AddWithValue("@CarerCode", AccountNo)
                    cmd.Parameters.AddWithValue("@MobileFutureLimit", MobileFutureLimit)
                    cn.Open()
                    Dim oreader As SqlDataReader = cmd.ExecuteReader()
                    ' Each row becomes one Shift_Goals, with "-" passed for missing account,
                    ' service type or goal values.
                    Do While oreader.Read
                        _ShiftGoal = New Shift_Goals()
                        _ShiftGoal.AccountNo = NullToStr(oreader("AccountNo"), False, False, 0, "-")
                        _ShiftGoal.Service_Type = NullToStr(oreader("Service_Type"), False, False, 0, "-")
                        _ShiftGoal.Shift_Goal = NullToStr(oreader("Shift_Goal"), False, False, 0, "-")
                        _ShiftGoalList.Add(_ShiftGoal)
                    Loop
                End Using
                cn.Close()
                cn.Dispose()
            End Using
        Catch ex As Exception
            ' As in the other readers, the error is logged and swallowed, so the caller receives
            ' whatever goals were read before the failure.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "get_Service_wise_Shift_goals", "User:" & st.User & vbNewLine & ex.ToString)
        End Try
        Return _ShiftGoalList
    End Function


End Class

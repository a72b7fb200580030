Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web

Imports System.Web.Services
Partial Public Class DAL_Roster


    ''' <summary>
    ''' Reads a date range and a credential string from one token, checks the credentials, then runs
    ''' stored procedure getEventData for that range. It returns one EventData per result row. It
    ''' returns Nothing if the token cannot be parsed or decrypted, if any range check below fails,
    ''' or if Authenticate_Security_Token rejects the device and login. If the query throws, the
    ''' error is logged and the rows read up to that point are returned.
    ''' </summary>
    Function getEventsData(ByVal token As String) As List(Of EventData)


        Dim DateParts() As String
        Dim PhoneDeviceID As String = "-"
        Dim UserLogin As String = "-"
        Dim Start_Date As String
        Dim End_Date As String
        ' First decrypt the value of token 

        Dim Data As List(Of EventData)
        Dim DataRow As EventData
        Try
            ' The last 21 characters of the token hold the start and end values and one separator
            ' between them. For example, two 10-character dates joined by a comma fill exactly 21
            ' characters. The comma is tested first, so it wins when both separators appear.
            If Strings.Right(token, 21).Contains(",") Then
                DateParts = Strings.Right(token, 21).Split(",")
            ElseIf Strings.Right(token, 21).Contains("-") Then
                DateParts = Strings.Right(token, 21).Split("-")
            End If

            ' If the tail holds neither separator, DateParts stays unassigned and indexing it
            ' throws. The Catch below turns that into a Nothing result.
            Start_Date = DateParts(0)
            End_Date = DateParts(1)

            ' Length minus 22 removes the 21-character date tail plus one more character, which
            ' separates the encrypted part from the dates. A token shorter than 22 characters
            ' gives a negative length, and Left throws, which also ends in Nothing.
            token = DecryptValue(Strings.Left(token, Len(token) - 22))
            ' The decrypted text is split on backticks. Fields 0 to 5 are read, so fewer than six
            ' fields throws an index error and the method returns Nothing.
            Dim tokenArray() As String = token.Split("`")

            ' First validate the decrypted token
            PhoneDeviceID = tokenArray(1)
            Dim Created As String = tokenArray(3)
            UserLogin = tokenArray(5)

            ' Each check must pass. Field 0 must lie in 700000001..900000000. The first nine
            ' characters of field 2 must lie in 100000000..900000000. Field 4 must lie in
            ' 100000000..700000000. For example, "800000000" passes for field 0 but "700000000"
            ' fails, because that lower bound is exclusive. VB's Or evaluates every conversion, so
            ' any non-numeric or out-of-Int32 field throws and is caught.
            If Convert.ToInt32(tokenArray(0)) <= 700000000 Or Convert.ToInt32(tokenArray(0)) > 900000000 Or Convert.ToInt32(Left(tokenArray(2), 9)) < 100000000 Or Convert.ToInt32(Left(tokenArray(2), 9)) > 900000000 Or Convert.ToInt32(tokenArray(4)) < 100000000 Or Convert.ToInt32(tokenArray(4)) > 700000000 Then
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try


        ' The device ID from field 1 and the login from field 5 are authenticated outside the Try.
        ' An exception raised there reaches the caller instead of becoming Nothing.
        If Authenticate_Security_Token(PhoneDeviceID, UserLogin) = False Then
            Return Nothing
        End If

        ' Now get the data 
        Data = New List(Of EventData)
        DataRow = Nothing

        Try
            ' SqlStmt is not declared in these methods, so it is state held outside the method.
            ' Each method assigns it just before building its command.
            SqlStmt = "getEventData"
            Using conn As SqlConnection = GetConnection()
                Using cmd As SqlCommand = New SqlCommand(SqlStmt, conn)
                    conn.Open()
                    cmd.CommandType = CommandType.StoredProcedure
                    ' Both range values are passed as the text cut from the token. SQL Server
                    ' performs any date conversion the procedure needs.
                    cmd.Parameters.AddWithValue("@START_DATE", Start_Date)
                    cmd.Parameters.AddWithValue("@END_DATE", End_Date)
                    Dim reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        ' A missing column or failed conversion is swallowed here. The partly
                        ' filled EventData is still added below, with whichever fields were set
                        ' before the failure.
                        Try
                            DataRow = New EventData
                            DataRow.URN = NullToStr(reader("URN"))
                            DataRow.EVENTDATE = NullToStr(reader("EVENTDATE"))
                            DataRow.STARTTIME = NullToStr(reader("STARTTIME"))
                            DataRow.ENDTIME = NullToStr(reader("ENDTIME"))
                            DataRow.VISITDESCRIPTION = NullToStr(reader("VISITDESCRIPTION"))
                            DataRow.VISITID = NullToStr(reader("VISITID"))
                            DataRow.VISITSTATUS = NullToStr(reader("VISITSTATUS"))
                        Catch ex As Exception

                        End Try

                        Data.Add(DataRow)
                    End While
                End Using
                conn.Close()
                conn.Dispose()

            End Using
        Catch ex As Exception
            ' Only the device ID is logged to identify the caller. Data already holds the rows
            ' read before the failure, and those are returned.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getEventsData", "User:" + PhoneDeviceID + vbCrLf + ex.ToString)
        End Try
        Return Data
    End Function
    ''' <summary>
    ''' Takes a token of the form encrypted-credentials=personId, checks it the same way as
    ''' getEventsData, and lists the person's documents through getDocumentlists. For each PDF it
    ''' runs Copy_MTA_Document to fetch the file bytes and returns them Base64-encoded in a DocData.
    ''' Parsing or authentication failures return Nothing. A document whose bytes cannot be fetched
    ''' is logged and left out, while the others are still returned.
    ''' </summary>
    Function getRecipeintDocuments(ByVal token As String) As List(Of DocData)
        Dim DecryptedArray() As String
        Dim PhoneDeviceID As String = "-"
        Dim UserLogin As String = "-"

        ' First decrypt the value of token 
        Dim personId As String

        Dim Data As List(Of DocData)
        Dim DataRow As DocData
        Dim Attachments As List(Of Document)
        Dim data_FileData As Byte()

        Try

            ' Splitting on "=" puts the encrypted part in element 0 and the person ID in element
            ' 1. A token without "=" throws on element 1 and returns Nothing.
            Dim tokenArray0() As String = token.Split("=")
            token = DecryptValue(tokenArray0(0))
            personId = tokenArray0(1)
            DecryptedArray = token.Split("`")

            ' First validate the decrypted token
            PhoneDeviceID = DecryptedArray(1)
            Dim Created As String = DecryptedArray(3)
            UserLogin = DecryptedArray(5)

            ' Same field layout and numeric ranges as getEventsData: fields 0, 2 (first nine
            ' characters) and 4 must fall in their bounds.
            If Convert.ToInt32(DecryptedArray(0)) <= 700000000 Or Convert.ToInt32(DecryptedArray(0)) > 900000000 Or Convert.ToInt32(Left(DecryptedArray(2), 9)) < 100000000 Or Convert.ToInt32(Left(DecryptedArray(2), 9)) > 900000000 Or Convert.ToInt32(DecryptedArray(4)) < 100000000 Or Convert.ToInt32(DecryptedArray(4)) > 700000000 Then
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try


        If Authenticate_Security_Token(PhoneDeviceID, UserLogin) = False Then
            Return Nothing
        End If

        ' Now get the data 
        Data = New List(Of DocData)
        DataRow = Nothing

        Attachments = New List(Of Document)

        data_FileData = Nothing

        ' getDocumentlists runs outside any Try here, so its exceptions propagate to the caller.
        Attachments = getDocumentlists(personId)

        Try
            For Each attachement As Document In Attachments
                ' The type must match ".PDF" with the leading dot, in any letter case. A bare
                ' "pdf" or any other type is skipped.
                If attachement.DocumentType.ToUpper() = ".PDF" Then

                    DataRow = New DocData
                    DataRow.PersonID = personId
                    DataRow.Doc_ID = attachement.Doc_ID
                    DataRow.Title = attachement.Title
                    DataRow.DocType = attachement.DocumentType
                    DataRow.FileName = attachement.FileName
                    DataRow.Category = attachement.Category
                    DataRow.Classification = attachement.Classification

                    ' Each PDF gets its own connection and command. The procedure receives the
                    ' person, extension, file name and original path of that one attachment.
                    SqlStmt = "Copy_MTA_Document"
                    Using conn As SqlConnection = GetConnection()
                        Using cmd As SqlCommand = New SqlCommand(SqlStmt, conn)
                            conn.Open()
                            cmd.CommandType = CommandType.StoredProcedure
                            cmd.Parameters.AddWithValue("@PersonID", personId)
                            cmd.Parameters.AddWithValue("@Extension", attachement.DocumentType)
                            cmd.Parameters.AddWithValue("@FileName", attachement.FileName)
                            cmd.Parameters.AddWithValue("@DocPath", attachement.OriginalLocation)
                            data_FileData = Nothing
                            Try
                                Using reader As SqlDataReader = cmd.ExecuteReader()
                                    ' Only the first column of the last row read is kept. If the
                                    ' procedure returns no rows, data_FileData stays Nothing and
                                    ' ToBase64String throws ArgumentNullException. A DBNull column
                                    ' fails the cast to Byte(). Either way the error is caught and
                                    ' the document is dropped.
                                    While reader.Read()
                                        data_FileData = reader.Item(0)
                                    End While
                                End Using
                                ' The row is added only after encoding succeeds, so every returned
                                ' DocData carries file data.
                                DataRow.FileData = Convert.ToBase64String(data_FileData)

                                Data.Add(DataRow)

                            Catch ex As Exception
                                gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getRecipeintDocuments", "User:" + PhoneDeviceID + vbCrLf + ex.ToString)
                            End Try
                            cmd.Parameters.Clear()
                        End Using
                        conn.Close()
                        conn.Dispose()

                    End Using

                End If
            Next

        Catch ex As Exception
            ' An exception outside the per-document Try ends the loop. The documents already
            ' collected are still returned.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getRecipeintDocuments", "User:" + PhoneDeviceID + vbCrLf + ex.ToString)
        End Try
        Return Data
    End Function
    ''' <summary>
    ''' Client_code arrives as a security token. Once authenticated, its Parameter_Value becomes the
    ''' carer code sent to getMonthRoster2 along with the token's user. Each result row becomes a
    ''' Roster_Info with fallback values for null columns. Every returned roster ends up with at
    ''' least one Group_Recipient. Authentication failure returns Nothing. A failure while reading
    ''' logs the error and returns the rows built so far.
    ''' </summary>
    Public Function getMonthRosters(ByVal Client_code As String, ByVal MonthNo As Integer, ByVal YearNo As Integer, Optional client As Boolean = True) As List(Of Roster_Info)
        Dim tokenA As Security_Token = Nothing

        tokenA = Check_Security_Token(Client_code)
        If Authenticate_Security_Token(tokenA.User, tokenA.p) Then
            Client_code = tokenA.Parameter_Value
        Else
            Return Nothing
        End If

        Dim loggedInUser As String = tokenA.User
        Dim Roster_Periods As New List(Of Roster_Info)

        Try
            ' An empty user name is replaced so that @username is never an empty string.
            If loggedInUser = "" Then
                loggedInUser = "default_user"
            End If

            SqlStmt = "getMonthRoster2"

            Using conn As SqlConnection = GetConnection()

                Using cmd As SqlCommand = New SqlCommand(SqlStmt, conn)
                    conn.Open()

                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.AddWithValue("@CarerCode", Client_code)
                    cmd.Parameters.AddWithValue("@username", loggedInUser)

                    Dim reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim Roster_Period As New Roster_Info
                        Roster_Period.RecordNo = NullToStr(reader("RecordNo"))
                        Roster_Period.Carer_code = NullToStr(reader("carer code"))


                        If (reader("RecordNo") = 884211) Then
                            Roster_Period.Client_code = NullToStr(reader("servicesetting"))
                        End If
                        ' The displayed client code depends on the raw one. "!INTERNAL" shows as
                        ' ADMIN. "!MULTIPLE" shows the service setting and loads the group's
                        ' recipients. Anything else is used as is. The raw value is kept
                        ' separately in Actual_Client_Code further down.
                        If NullToStr(reader("client code")) = "!INTERNAL" Then
                            Roster_Period.Client_code = "ADMIN"
                        ElseIf NullToStr(reader("client code")) = "!MULTIPLE" Then
                            Roster_Period.Client_code = NullToStr(reader("servicesetting"))

                            Try
                                ' The group lookup is keyed on the row's date, start time and
                                ' service setting. If it throws, the error is swallowed and
                                ' Group_Recipients stays Nothing, so the placeholder branch below
                                ' fills it.
                                Roster_Period.Group_Recipients = getGroupRoster_Detail(reader("Date"), reader("start time"), NullToStr(reader("servicesetting")))
                            Catch ex As Exception

                            End Try



                        Else
                            Roster_Period.Client_code = NullToStr(reader("client code"))
                        End If

                        ' A missing group list is replaced by one placeholder recipient. It
                        ' carries the client code as name and account, the roster's record number
                        ' and type, status "1", "-" in text fields and person ID "0".
                        If Information.IsNothing(Roster_Period.Group_Recipients) Then
                            Roster_Period.Group_Recipients = New List(Of Group_Recipient)
                            Dim tempG_Recipient As New Group_Recipient
                            tempG_Recipient.Name = Roster_Period.Client_code
                            tempG_Recipient.AccountNo = Roster_Period.Client_code
                            tempG_Recipient.RecordNo = Roster_Period.RecordNo
                            tempG_Recipient.RosterType = NullToStr(reader("type"), False, False, 0, "0")
                            tempG_Recipient.PickUpAddress1 = "-"
                            tempG_Recipient.Status = "1"
                            tempG_Recipient.DropOffAddress1 = "-"
                            tempG_Recipient.AppointmentTime = "-"
                            tempG_Recipient.VehicleCode = "-"
                            tempG_Recipient.StartODO = "-"
                            tempG_Recipient.EndODO = "-"
                            tempG_Recipient.Coordinator_Email = "-"
                            tempG_Recipient.Personid = "0"
                            Roster_Period.Group_Recipients.Add(tempG_Recipient)
                        Else
                            ' An empty group list from the lookup gets the same single
                            ' placeholder, so consumers can always read at least one recipient.
                            If Roster_Period.Group_Recipients.Count = 0 Then
                                Roster_Period.Group_Recipients = New List(Of Group_Recipient)
                                Dim tempG_Recipient As New Group_Recipient
                                tempG_Recipient.Name = Roster_Period.Client_code
                                tempG_Recipient.AccountNo = Roster_Period.Client_code
                                tempG_Recipient.RecordNo = Roster_Period.RecordNo
                                tempG_Recipient.RosterType = NullToStr(reader("type"), False, False, 0, "0")
                                tempG_Recipient.PickUpAddress1 = "-"
                                tempG_Recipient.Status = "1"
                                tempG_Recipient.DropOffAddress1 = "-"
                                tempG_Recipient.AppointmentTime = "-"
                                tempG_Recipient.VehicleCode = "-"
                                tempG_Recipient.StartODO = "-"
                                tempG_Recipient.EndODO = "-"
                                tempG_Recipient.Coordinator_Email = "-"
                                tempG_Recipient.Personid = "0"
                                Roster_Period.Group_Recipients.Add(tempG_Recipient)
                            End If
                        End If

                        If reader("RecordNo") = "1076537" Then
                            Roster_Period.ServiceType = NullToStr(reader("Service Type"))
                        End If


                        Roster_Period.Duration = NullToStr(reader("Duration"))
                        Roster_Period.Program = NullToStr(reader("Program"))
                        Roster_Period.Roster_Date = String.Format("{0:yyyy/MM/dd}", NullToStr(reader("Date")))

                        ' An empty or null ItemType becomes "-".
                        If NullToStr(reader("ItemType")) <> "" Then
                            Roster_Period.ItemType = NullToStr(reader("ItemType"))
                        Else
                            Roster_Period.ItemType = "-"
                        End If

                        Roster_Period.ServiceType = NullToStr(reader("Service Type"))
                        Roster_Period.MTAServiceType = NullToStr(reader("MTAServiceType"))

                        Roster_Period.Start_Time = NullToStr(reader("start time"))
                        ' Val reads the leading numeric part of the text and gives 0 when there is
                        ' none. For example, "12" gives 12 and "" gives 0.
                        Roster_Period.DayNo = Val(NullToStr(reader("Dayno")))
                        Roster_Period.Monthno = Val(NullToStr(reader("Monthno")))
                        Roster_Period.YearNo = Val(NullToStr(reader("YearNo")))
                        Roster_Period.blockNo = Decimal_Time_Setting(Val(NullToStr(reader("blockNo"), False, False, 0, "3")))
                        Roster_Period.Service_Detail = NullToStr(reader("Service Description"))
                        Roster_Period.Notes = stripNonValidXMLCharacters(NullToStr(reader("notes"), False, False, 0, "-"))
                        Roster_Period.Roster_Type = NullToStr(reader("type"), False, False, 0, "0")
                        Roster_Period.Started = NullToStr(reader("Started"), False, False, 0, "0")

                        ' For type "9" rosters, Completed holds the roster's own RecordNo instead
                        ' of the Completed column.
                        If Roster_Period.Roster_Type = "9" Then
                            Roster_Period.Completed = Roster_Period.RecordNo
                        Else
                            Roster_Period.Completed = NullToStr(reader("Completed"), False, False, 0, "0")
                        End If

                        Roster_Period.Actual_Client_Code = NullToStr(reader("client code"))
                        Roster_Period.servicesetting = NullToStr(reader("servicesetting"), False, False, 0, "-")
                        Roster_Period.TA_LOGINMODE = NullToStr(reader("TA_LOGINMODE2"), False, False, 0, 0)

                        ' The column's value is used directly as a Boolean. When it is true it is
                        ' copied; otherwise the TA_EXCLUDEGEOLOCATION2 column is used. A null here
                        ' cannot convert and throws, which ends the whole read at the outer Catch.
                        If reader("TA_EXCLUDEGEOLOCATION") Then
                            Roster_Period.TA_EXCLUDEGEOLOCATION = NullToStr(reader("TA_EXCLUDEGEOLOCATION"), False, False, 0, "0")
                        Else
                            Roster_Period.TA_EXCLUDEGEOLOCATION = NullToStr(reader("TA_EXCLUDEGEOLOCATION2"), False, False, 0, "0")
                        End If

                        Roster_Period.Group_Alerts = "-"
                        ' Group_Alerts first takes the text of the Group column. A numeric
                        ' Group_Alerts above 1 then replaces it: "3" gives "MULTIPLE ALERTS",
                        ' while "1" keeps the Group text.
                        If Not IsNothing(reader("Group_Alerts")) Then
                            Roster_Period.Group_Alerts = NullToStr(reader("Group"), False, False, 0, "-")
                        End If
                        If Val(NullToStr(reader("Group_Alerts"))) > 1 Then
                            Roster_Period.Group_Alerts = "MULTIPLE ALERTS"
                        End If

                        Roster_Period.KM = NullToStr(reader("KM"), False, False, 0, 0)

                        Roster_Period.InfoOnly = NullToStr(reader("InfoOnly"), False, False, 0, 0)
                        Roster_Period.Address = NullToStr(reader("Address"), False, False, 0, "-")
                        Roster_Period.Debtor = NullToStr(reader("Debtor"), False, False, 0, "-")
                        Roster_Period.Fee = NullToStr(reader("Fee"), False, False, 0, 0)

                        Roster_Period.ACCOUNTINGIDENTIFIER = NullToStr(reader("ACCOUNTINGIDENTIFIER"), False, False, 0, "-")


                        Roster_Period.DisplayFeeInApp = NullToStr(reader("DisplayFeeInApp"), False, False, 0, 0)
                        Roster_Period.DisplayDebtorInApp = NullToStr(reader("DisplayDebtorInApp"), False, False, 0, 0)

                        Roster_Period.MinorGroup = NullToStr(reader("MinorGroup"), False, False, 0, "-")
                        Roster_Period.MyOwnCarStatus = NullToStr(reader("MyOwnCarStatus"), False, False, 0, "-")
                        Roster_Period.Disable_Shift_End_Alarm = NullToStr(reader("Disable_Shift_End_Alarm"), False, False, 0, "0")
                        Roster_Period.Disable_Shift_Start_Alarm = NullToStr(reader("Disable_Shift_Start_Alarm"), False, False, 0, "0")
                        Roster_Period.TA_MultiShift = NullToStr(reader("TA_MultiShift"), False, False, 0, "0")
                        Roster_Period.RunsheetAlerts = NullToStr(reader("RunsheetAlerts"), False, False, 0, "-")
                        Roster_Period.appexclude1 = NullToStr(reader("appexclude1"), False, False, 0, "0")
                        Roster_Period.ExcludeFromAppLogging = NullToStr(reader("ExcludeFromAppLogging"), False, False, 0, "0")
                        ' ForceShiftReport and HasServiceNotes each have their own Try, so a
                        ' missing column is logged and the row is still added.
                        Try
                            Roster_Period.ForceShiftReport = NullToStr(reader("ForceShiftReport"), False, False, 0, "0")
                        Catch ex As Exception
                            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getMonthRosters", "User:" + tokenA.User + vbCrLf + ex.ToString)

                        End Try

                        Try
                            Roster_Period.HasServiceNotes = NullToStr(reader("HasServiceNotes"), False, False, 0, "0")
                        Catch ex As Exception
                            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getMonthRosters", "User:" + tokenA.User + vbCrLf + ex.ToString)
                        End Try
                        ' The sentinel start and end value compared here is blanked to an empty
                        ' string. Any failure in this block is silently ignored, and the row keeps
                        ' whatever was set before it.
                        Try
                            Roster_Period.PersonId = NullToStr(reader("PersonId"), , , , "0")
                            Roster_Period.Actual_Start = NullToStr(reader("Actual_Start"))
                            Roster_Period.Actual_End = NullToStr(reader("Actual_End"))
                            If Roster_Period.Actual_Start = "01/01/1900" Then
                                Roster_Period.Actual_Start = ""
                            End If
                            If Roster_Period.Actual_End = "01/01/1900" Then
                                Roster_Period.Actual_End = ""
                            End If


                        Catch ex As Exception

                        End Try


                        Roster_Periods.Add(Roster_Period)
                    End While

                End Using

                conn.Close()

                conn.Dispose()
            End Using
        Catch ex As Exception
            ' Rows added before the failure are still returned.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getMonthRosters", "User:" + tokenA.User + vbCrLf + ex.ToString)
        End Try

        Return Roster_Periods

    End Function
    ''' <summary>
    ''' The Recipient token is unwrapped to an account number. The method returns that recipient's
    ''' messages whose Acknowledged date falls on roster_date. Authentication failure returns
    ''' Nothing. A query failure is logged and returns the messages read so far.
    ''' </summary>
    Public Function getAlert_Messages(ByVal Recipient As String, ByVal roster_date As String) As List(Of Alert_Message)
        Dim tokenA As Security_Token = Nothing

        tokenA = Check_Security_Token(Recipient)
        If Authenticate_Security_Token(tokenA.User, tokenA.p) Then
            Recipient = tokenA.Parameter_Value
        Else
            Return Nothing
        End If

        Dim Alert_Messages As New List(Of Alert_Message)

        Try

            ' Style 111 renders Acknowledged as yyyy/mm/dd with no time part. roster_date must be
            ' sent in that exact text form, and any time on that day matches.
            SqlStmt = " SELECT * from messages m, Recipients r where m.Recipient=r.UniqueId and r.[AccountNo] =@Recipient and convert(varchar,Acknowledged,111)=@roster_date"

            Using conn As SqlConnection = GetConnection()

                Using cmd As SqlCommand = New SqlCommand(SqlStmt, conn)
                    cmd.Parameters.AddWithValue("@Recipient", Recipient)
                    cmd.Parameters.AddWithValue("@roster_date", roster_date)
                    conn.Open()
                    Dim reader As SqlDataReader = cmd.ExecuteReader()

                    While reader.Read()
                        Dim alert_msg As New Alert_Message
                        alert_msg.Recordno = NullToStr(reader("Recordno"))
                        alert_msg.Type = NullToStr(reader("type"))
                        alert_msg.Recipient = NullToStr(reader("Recipient"))
                        alert_msg.Message_Content = NullToStr(reader("Message Content"))
                        alert_msg.Sent = NullToStr(reader("Sent"))
                        alert_msg.Acknowledged = NullToStr(reader("Acknowledged"))
                        alert_msg.StaffID = NullToStr(reader("StaffID"))
                        ' A null WorkerAcknowledged is reported as the text "False".
                        alert_msg.WorkerAcknowledged = NullToStr(reader("WorkerAcknowledged"), False, False, 0, "False")
                        alert_msg.WorkerAcknowledgedDate = NullToStr(reader("WorkerAcknowledgedDate"))
                        Alert_Messages.Add(alert_msg)

                    End While

                End Using
                conn.Close()
                conn.Dispose()
            End Using

        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getAlert_Messages", "User:" + tokenA.User + vbCrLf + ex.ToString)
        End Try
        Return Alert_Messages

    End Function

End Class

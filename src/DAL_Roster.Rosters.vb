Imports System.Data.SqlClient

Partial Public Class DAL_Roster

    ''' <summary>
    ''' One Roster_Info from the current row of a roster query (getCurrent_Roster, getRosters,
    ''' get_Date_Rosters). The row needs the Roster columns and Started, Completed, TA_LOGINMODE2
    ''' and TA_EXCLUDEGEOLOCATION2.
    ''' </summary>
    Private Function Map_Roster_Info(reader As SqlDataReader) As Roster_Info
        Dim itm As Roster_Info
        itm = New Roster_Info
        itm.Carer_code = NullToStr(reader("carer code"))
        ' "!INTERNAL" rows show as ADMIN and "!MULTIPLE" rows show their service setting instead
        ' of a client. Actual_Client_Code, set further down, still keeps the raw code.
        If NullToStr(reader("client code")) = "!INTERNAL" Then
            itm.Client_code = "ADMIN"
        ElseIf NullToStr(reader("client code")) = "!MULTIPLE" Then
            itm.Client_code = NullToStr(reader("servicesetting"))
        Else
            itm.Client_code = NullToStr(reader("client code"))
        End If

        ' Duration and blockNo pass through Decimal_Time_Setting, while Start_Time is copied
        ' exactly as the row holds it.
        itm.Duration = Decimal_Time_Setting(NullToStr(reader("Duration")))
        itm.Program = NullToStr(reader("Program"))
        itm.Roster_Date = get_formated_date(NullToStr(reader("Date")))
        itm.ServiceType = NullToStr(reader("Service Type"))
        itm.Start_Time = NullToStr(reader("start time"))
        itm.DayNo = NullToStr(reader("Dayno"))
        itm.Monthno = NullToStr(reader("Monthno"))
        itm.YearNo = NullToStr(reader("YearNo"))
        itm.blockNo = Decimal_Time_Setting(NullToStr(reader("blockNo")))
        itm.Service_Detail = NullToStr(reader("Service Description"))
        itm.Notes = NullToStr(reader("notes"), , , , "-")
        itm.Roster_Type = NullToStr(reader("type"), , , , "0")
        itm.RecordNo = NullToStr(reader("RecordNo"))
        ' Started and Completed each hold a JobNo from eziTracker_Log, or 0 when there is none. A
        ' shift with both an open log row and a closed one has both values nonzero.
        itm.Started = NullToStr(reader("Started"))
        itm.Completed = NullToStr(reader("Completed"))
        itm.Actual_Client_Code = NullToStr(reader("client code"))
        itm.servicesetting = NullToStr(reader("servicesetting"), , , , "-")
        ' Load_Rosters wraps both columns in isnull(...,0), so from that query they never arrive
        ' null. TA_EXCLUDEGEOLOCATION2 takes the roster's own value first, then the item type's,
        ' then 0.
        itm.TA_LOGINMODE = NullToStr(reader("TA_LOGINMODE2"), , , , 0)
        itm.TA_EXCLUDEGEOLOCATION = NullToStr(reader("TA_EXCLUDEGEOLOCATION2"), , , , "-")
        Return itm
    End Function


    ''' <summary>
    ''' The shifts of a recipient (client = True, [Client Code]) or worker ([Carer Code]) within the
    ''' token user's MobileFutureLimit days either side of today.
    ''' </summary>
    Public Function getRosters(ByVal Client_code As String, Optional client As Boolean = True) As List(Of Roster_Info)
        ' The argument is the caller's token, not the code itself. The code actually used is the
        ' token's Parameter_Value, read only after the token authenticates.
        Dim obj As Security_Token = Check_Security_Token(Client_code)
        If Not Authenticate_Security_Token(obj.User, obj.p) Then
            ' Nothing means the token was rejected, whereas an empty list means no shifts matched
            ' or the query failed and was logged.
            Return Nothing
        End If
        ' A non-Nothing Code together with an empty date selects the window branch. For example,
        ' MobileFutureLimit 7 on the 10th gives dates from the 3rd to the 17th inclusive; a
        ' missing or null limit gives 10.
        Return Load_Rosters(obj, obj.Parameter_Value, "", client, "getRosters")
    End Function

    ''' <summary>
    ''' The token user's shifts on one date (yyyy/mm/dd): by the user's StaffCode as carer, or as
    ''' client when client = True.
    ''' </summary>
    Public Function get_Date_Rosters(ByVal Roster_Date As String, client As Boolean) As List(Of Roster_Info)
        Dim obj As Security_Token = Check_Security_Token(Roster_Date)
        If Not Authenticate_Security_Token(obj.User, obj.p) Then
            Return Nothing
        End If
        ' Code Nothing makes the query use the token user's own StaffCode. If the token's value is
        ' empty, the query falls back to the MobileFutureLimit window rather than one date.
        Return Load_Rosters(obj, Nothing, obj.Parameter_Value, client, "get_Date_Rosters")
    End Function

    ''' <summary>
    ''' Code Nothing means the token user's StaffCode; RosterDate "" means the MobileFutureLimit
    ''' window instead of one date. Started/Completed: the job's eziTracker_Log row without/with a
    ''' logout time, 0 when none.
    ''' </summary>
    Private Function Load_Rosters(obj As Security_Token, Code As String, RosterDate As String, client As Boolean, Caller As String) As List(Of Roster_Info)
        Dim empList As New List(Of Roster_Info)
        Try
            ' Only fixed fragments are concatenated here; code, user and date always travel as
            ' parameters. Type 9 rows are left out, and so is any shift whose service type has no
            ' matching itemtypes row, is app-excluded, or is outside OUTPUT/EVENT. Ties on date
            ' and start time are ordered by RecordNo.
            Dim stmt As String = "select r.*" &
                ",isnull((select top 1 JobNo from eziTracker_Log where JobNo=r.RecordNo and LODateTime is null),0) as Started " &
                ",isnull((select top 1 JobNo from eziTracker_Log where JobNo=r.RecordNo and LODateTime is not null),0) as Completed " &
                ",isnull(itm.TA_LOGINMODE,0) as TA_LOGINMODE2, isnull(isnull(r.TA_EXCLUDEGEOLOCATION,itm.TA_EXCLUDEGEOLOCATION),0) as TA_EXCLUDEGEOLOCATION2 " &
                " from Roster r Join itemtypes itm on itm.Title=r.[Service Type] and isnull(itm.appexclude1,0)=0 and PROCESSCLASSIFICATION IN ('OUTPUT','EVENT') " &
                " where r.[type]<>9 and " & If(client, "r.[Client Code]", "r.[Carer Code]") & "=" &
                If(Code Is Nothing, "(select top 1 StaffCode from UserInfo where upper(name)=@User)", "@Code") &
                If(RosterDate = "", " and abs(datediff(DY,r.[Date],getDate()))<=isnull((select top 1 MobileFutureLimit from UserInfo where upper(name)=@User),10)", " and r.[Date]=@RosterDate") &
                " order by r.[Date],r.[Start Time],r.RecordNo"
            Using conn As SqlConnection = GetConnection()
                Using cmd As New SqlCommand(stmt, conn)
                    ' All three parameters are added whichever branches the statement uses. @User
                    ' is upper-cased to match upper(name) in the query. If(Code, "") keeps @Code a
                    ' string when Code is Nothing; that branch does not read it.
                    cmd.Parameters.AddWithValue("@User", obj.User.ToUpper)
                    cmd.Parameters.AddWithValue("@Code", If(Code, ""))
                    cmd.Parameters.AddWithValue("@RosterDate", RosterDate)
                    conn.Open()
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            empList.Add(Map_Roster_Info(reader))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Rows mapped before a failure stay in empList, so a partial list can be returned. The
            ' error is logged under the public method's name passed as Caller.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", Caller, "User:" & obj.User & vbNewLine & ex.ToString)
        End Try
        Return empList
    End Function

    ''' <summary>
    ''' The recipient's (Recipients.UniqueID) Photo as Base64, "" when there is none.
    ''' </summary>
    Public Function get_RecipientPhoto(ByVal PersonId As String) As String
        Dim obj As Security_Token = Check_Security_Token(PersonId)
        If Not Authenticate_Security_Token(obj.User, obj.p) Then
            Return Nothing
        End If
        Try
            Using conn As SqlConnection = GetConnection()
                ' ExecuteScalar gives Nothing when no recipient matches and DBNull when Photo is
                ' null. Neither is a Byte(), so both cases end at the "" below.
                Using cmd As New SqlCommand("select top 1 Photo from Recipients where UniqueID=@PersonId", conn)
                    cmd.Parameters.AddWithValue("@PersonId", obj.Parameter_Value)
                    conn.Open()
                    Dim photo As Object = cmd.ExecuteScalar()
                    If TypeOf photo Is Byte() Then
                        Return Convert.ToBase64String(CType(photo, Byte()))
                    End If
                End Using
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "get_RecipientPhoto", "User:" & obj.User & vbNewLine & ex.ToString)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' FileName in the WebDocs folder of the site (created when missing), as getClientDocuments
    ''' builds it.
    ''' </summary>
    Private Function WebDocs_Path(ByVal FileName As String) As String
        ' Both Copy_Web_Document and Remove_Web_Document call this, so neither has to check the
        ' folder first. Copy_Web_Document returns the matching /WebDocs/ web path.
        Dim ServicePath As String = AppDomain.CurrentDomain.BaseDirectory & "WebDocs"
        If Not IO.Directory.Exists(ServicePath) Then
            IO.Directory.CreateDirectory(ServicePath)
        End If
        Return ServicePath & "\" & FileName
    End Function

    ''' <summary>
    ''' Copies a document from Registration.SharedDocumentPath (or DocPath when that is empty) into
    ''' WebDocs and returns its web path, "" when the file isn't there.
    ''' </summary>
    Public Function Copy_Web_Document(ByVal PersonID As String, ByVal Extension As String, ByVal FileName As String, ByVal DocPath As String) As String
        Dim obj As Security_Token = Check_Security_Token(PersonID)
        If Not Authenticate_Security_Token(obj.User, obj.p) Then
            Return Nothing
        End If
        Dim filePath As String = ""
        Try
            Dim SharedDocumentPath As String = ""
            Using conn As SqlConnection = GetConnection()
                ' The outer select with isnull always returns one row, giving '' when Registration
                ' is empty or its value is null.
                Using cmd As New SqlCommand("select isnull((select top 1 SharedDocumentPath from Registration),'')", conn)
                    conn.Open()
                    SharedDocumentPath = NullToStr(cmd.ExecuteScalar())
                End Using
            End Using
            ' For example, an empty SharedDocumentPath, DocPath "Docs" and FileName "a.pdf" give
            ' "Docs\a.pdf".
            filePath = If(SharedDocumentPath <> "", SharedDocumentPath, DocPath) & "\" & FileName
            If IO.File.Exists(filePath) Then
                ' Passing True overwrites an earlier copy of the same name in WebDocs.
                IO.File.Copy(filePath, WebDocs_Path(FileName), True)
                Return "/WebDocs/" & FileName
            End If
        Catch ex As Exception
            ' The path is logged rather than the user. It is "" when the failure came before the
            ' path was built, such as in the query.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Copy_Web_Document", filePath & vbNewLine & ex.ToString)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Deletes WebDocs/FileName: "True" when it was there and is gone, "False" otherwise.
    ''' </summary>
    Public Function Remove_Web_Document(ByVal PersonID As String, ByVal Extension As String, ByVal FileName As String) As String
        ' Three outcomes are possible: Nothing for a rejected token, "True" for a deletion, and
        ' "False" when the file is absent or the delete threw and was logged.
        Dim obj As Security_Token = Check_Security_Token(PersonID)
        If Not Authenticate_Security_Token(obj.User, obj.p) Then
            Return Nothing
        End If
        Try
            Dim toRemove As String = WebDocs_Path(FileName)
            If IO.File.Exists(toRemove) Then
                IO.File.Delete(toRemove)
                Return "True"
            End If
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Remove_Web_Document", "User:" & obj.User & vbNewLine & ex.ToString)
        End Try
        Return "False"
    End Function

    ''' <summary>
    ''' Saves the bytes as fileName in RecipientDocFolder (created when missing) and records it as a
    ''' Documents row of the recipient AccountNo, published to the app. Returns the saved file's
    ''' name, "" on failure.
    ''' </summary>
    Public Function UploadFile2(ByVal buff As Byte(), ByVal fileName As String, ByVal RecipientDocFolder As String, ByVal AccountNo As String) As String
        Dim obj As Security_Token = Check_Security_Token(AccountNo)
        If Not Authenticate_Security_Token(obj.User, obj.p) Then
            Return Nothing
        End If
        Dim filePath As String = ""
        Try
            ' The file is written before the insert. If the insert adds no row, the file stays in
            ' the folder and the method returns "".
            If Not IO.Directory.Exists(RecipientDocFolder) Then
                IO.Directory.CreateDirectory(RecipientDocFolder)
            End If
            filePath = RecipientDocFolder & "\" & fileName
            ' WriteAllBytes replaces any existing file of the same name.
            IO.File.WriteAllBytes(filePath, buff)
            Using conn As SqlConnection = GetConnection()
                ' Because this is an insert-select, an AccountNo with no Recipients row inserts
                ' nothing, so ExecuteNonQuery returns 0. Title and FileName both receive the name,
                ' and DocumentType receives the extension with its dot, so "report.pdf" gives
                ' ".pdf".
                Using cmd As New SqlCommand("insert into Documents (PersonID,Title,Created,Modified,FileName,OriginalLocation,DocumentType,DeletedRecord,PublishToApp) " &
                                            "select top 1 UniqueID,@FileName,getDate(),getDate(),@FileName,@Folder,@DocumentType,0,1 from Recipients where AccountNo=@AccountNo", conn)
                    cmd.Parameters.AddWithValue("@FileName", fileName)
                    cmd.Parameters.AddWithValue("@Folder", RecipientDocFolder)
                    cmd.Parameters.AddWithValue("@DocumentType", IO.Path.GetExtension(fileName))
                    cmd.Parameters.AddWithValue("@AccountNo", obj.Parameter_Value)
                    conn.Open()
                    If cmd.ExecuteNonQuery() > 0 Then
                        Return fileName
                    End If
                End Using
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "UploadFile2", "User:" & obj.User & vbNewLine & filePath & vbNewLine & ex.ToString)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' The bytes of fileName in RecipientDocFolder as Base64, "" when it isn't there.
    ''' </summary>
    Public Function DownloadFile(ByVal fileName As String, ByVal RecipientDocFolder As String) As String
        ' Unlike the other methods here, no token is checked, so fileName and RecipientDocFolder
        ' are used exactly as passed.
        Dim filePath As String = ""
        Try
            filePath = RecipientDocFolder & "\" & fileName
            If IO.File.Exists(filePath) Then
                ' A zero-byte file also encodes to "", the same result as a missing file.
                Return Convert.ToBase64String(IO.File.ReadAllBytes(filePath))
            End If
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "DownloadFile", filePath & vbNewLine & ex.ToString)
        End Try
        Return ""
    End Function

End Class

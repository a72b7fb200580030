' Reads a staff user's mobile-app settings and client goal data from SQL Server for the roster
' data layer, with one public function per result shape. Every function follows the same path. The
' incoming string is handed to Check_Security_Token, and the returned User and p are passed to
' Authenticate_Security_Token. Only on success is the argument replaced by the token's
' Parameter_Value and used in the query. Each function then opens its own connection from
' GetConnection and maps reader rows through NullToStr into result objects. Exceptions are logged
' through gen_seting.Error_Log instead of being rethrown, so a caller receives Nothing, an empty
' result or a partial result rather than an error.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Data
Imports XnaFan.ImageComparison
Imports System.Drawing.Imaging
Imports System.Web.Mail
Imports System.Security.Cryptography
Imports System.Web.Script.Serialization
Partial Public Class DAL_Roster
    ''' <summary>
    ''' Builds one User_Settings object for the login name carried by the token. Returns Nothing
    ''' when the token fails to authenticate and also when the query finds no row, since X is only
    ''' created inside the read loop. From the return value alone, a caller can't tell these two
    ''' cases apart.
    ''' </summary>
    Public Function getUser_Settings(ByVal UserName As String) As User_Settings
        Dim SecurityTokenResult As Security_Token = Nothing
        SecurityTokenResult = Check_Security_Token(UserName)
        ' Authentication gate shared by every function here. UserName arrives as a token string
        ' and is swapped for Parameter_Value, the value matched against userinfo.name, only after
        ' Authenticate_Security_Token accepts the User and p that Check_Security_Token produced.
        If Authenticate_Security_Token(SecurityTokenResult.User, SecurityTokenResult.p) = True Then
            UserName = SecurityTokenResult.Parameter_Value
        Else
            Return Nothing
        End If
        Dim X As User_Settings = Nothing
        Try
            ' Most columns are wrapped in isnull, so a null in the table arrives as the SQL
            ' default rather than DBNull, and that SQL default is the value that takes effect. For
            ' example, a null AllowPicUpload is read as 10 even though its NullToStr call below
            ' passes '-'. Likewise, a null AllowViewAttendee is read as 1 although its NullToStr
            ' call passes '0'.
            Dim SqlStmt As String = "select top 1 u.staffCode,Security_Token, isnull([AllowSetTime],0) as [AllowSetTime] , isnull([TMMode],0) as [TMMode],isnull([AllowPicUpload],10) as[AllowPicUpload],isnull([Apply_Goe_Location_Setting],0) as [Apply_Goe_Location_Setting],isnull([KMAgainstTravelOnly],0)  as [KMAgainstTravelOnly],isnull([MobileFutureLimit],10) as [MobileFutureLimit] , "
            SqlStmt += "isnull([mobilegeocodelimit],0) as [mobilegeocodelimit],isnull([StaffLocationUpdateInterval],0)  as [StaffLocationUpdateInterval],isnull(AllowIncidentEntry,0) as AllowIncidentEntry,isnull(AllowTravelEntry,0) as AllowTravelEntry,isnull(AllowClientNoteEntry,0) as AllowClientNoteEntry,"
            ' Style 111 formats the database server's date as yyyy/mm/dd and style 114 formats its
            ' time as hh:mi:ss:mmm, so ToDate and Time reflect the SQL Server clock, not the web
            ' server's.
            SqlStmt += "isnull(AllowRosterNoteEntry,0) as AllowRosterNoteEntry,isnull(AllowRegisterSign,0) as AllowRegisterSign,isnull(userSessionLimit,10) as userSessionLimit, convert(varchar,getDate(),111) as todate, convert(varchar,getDate(),114) as time,"
            ' XOR with 1 flips the user-level hide flag into a show value: HideClientPhoneInApp 1
            ' gives 0, and 0 gives 1. When the user flag is null the XOR result is null too, so
            ' the registration-level ShowClientPhoneInApp is used, and then 0.
            SqlStmt += "isnull(Enable_Shift_End_Alarm,0) as Enable_Shift_End_Alarm,isnull(u.HideClientPhoneInApp^1,isnull(r.ShowClientPhoneInApp,0)) as ShowClientPhoneInApp ,isnull(CheckAlertInterval,5) as CheckAlertInterval,isnull(AllowOPNote,0) as AllowOPNote,"
            ' TA_TRAVELDEFAULT and AppUsesSMTP have no isnull, so they can reach the reader as
            ' DBNull and rely on the '-' and '0' passed to NullToStr below.
            SqlStmt += "isnull(AllowCaseNote,0) as AllowCaseNote,isnull(AllowIncidentNote,0) as AllowIncidentNote, [TA_TRAVELDEFAULT]  ,AppUsesSMTP  ,isnull(RosterRequested,0) as RosterRequested ,isnull(AllowLeaveEntry,0) as AllowLeaveEntry ,"
            SqlStmt += "isnull(EnableRosterDelivery,0) as EnableRosterDelivery ,isnull([MinimumInternetSpeedForOnline],10) as MinimumInternetSpeedForOnline,isnull(GeolocateEnabled,0)  as GeolocateEnabled ,isnull(AllowViewBookings,0) as AllowViewBookings ,"
            SqlStmt += "isnull(EnableViewNoteCases,0) as EnableViewNoteCases ,isnull(HideGeolocation,0) as HideGeolocation ,isnull(Enable_Shift_Start_Alarm,0) as Enable_Shift_Start_Alarm ,isnull(LeaveLeadTime,0) as LeaveLeadTime ,isnull(AcceptBookings,0) as AcceptBookings ,"
            SqlStmt += " isnull(AllowViewGoalPlans,0) as AllowViewGoalPlans , isnull(RestrictTravelSameDay,0) as RestrictTravelSameDay ,isnull(ViewClientDocuments,0) as ViewClientDocuments,isnull(ViewClientCareplans,0) as ViewClientCareplans,"
            ' getCoordinator_Email is a database scalar function called with the staff code and
            ' the literal 'STAFF'. Its result is not wrapped in isnull, so a null result falls
            ' through to the '-' passed to NullToStr.
            SqlStmt += " dbo.getCoordinator_Email(u.StaffCode,'STAFF') as Coordinator_Email ,isnull(HideCancelButton,0) as HideCancelButton ,isnull(SuppressEmailOnRosterNote,0) as SuppressEmailOnRosterNote ,isnull(EnableRosterAvailability,0) as EnableRosterAvailability ,"
            SqlStmt += "isnull(AllowAddAttendee,0) as AllowAddAttendee ,isnull(AllowClinicalNoteEntry,0) as AllowClinicalNoteEntry ,"
            SqlStmt += "isnull(GoogleAPI_Key,'YOUR_GOOGLE_API_KEY') as GoogleAPI_Key ,"
            SqlStmt += "isnull(AllowMTASaveUserPass,1) as AllowMTASaveUserPass ,isnull(Allow_OverWrite_Existing_Availability,1) as Allow_OverWrite_Existing_Availability ,"
            SqlStmt += "isnull(UseOPNoteAsShiftReport,0) as UseOPNoteAsShiftReport ,isnull(UseServiceNoteAsShiftReport,0) as UseServiceNoteAsShiftReport ,"
            SqlStmt += "isnull(EmailUnavailabilityNotification,0) as EmailUnavailabilityNotification ,isnull(AllowViewMobility,0) as AllowViewMobility ,"
            SqlStmt += "isnull(AllowViewAttendee,1) as AllowViewAttendee ,isnull(HideAddress,0) as HideAddress ,isnull(agencyportal,0) as agencyportal ,isnull(agencyportaltext,0) as agencyportaltext ,"
            SqlStmt += "isnull(HideDOB,0) as HideDOB ,"
            SqlStmt += "isnull( r.StaffLeaveEmailOverrides ,0) as  StaffLeaveEmailOverrides  ,"
            SqlStmt += "isnull( r.ClientNoteEmailOverrides ,0) as  ClientNoteEmailOverrides  ,"
            SqlStmt += "isnull( r.StaffLeaveEmail ,'') as  StaffLeaveEmail  ,"
            SqlStmt += "isnull( r.ClientNoteEmail ,'') as  ClientNoteEmail  ,"
            SqlStmt += "isnull(u.EnableEmailNotification ,1) as  EnableEmailNotification  ,"
            SqlStmt += "isnull(r.DefaultAppNoteCategory,'') as DefaultAppNoteCategory ,"
            ' Per-user lead times take precedence over the shared ones. LeadTimeAddLeave uses
            ' u.LeadTimeAddLeave, else LeaveLeadTime, else 0; for example, a null user value with
            ' LeaveLeadTime 3 yields 3. LeadTimeAddAvailability falls back the same way to
            ' r.AvailabilityLeadTime and then 0.
            SqlStmt += "isnull(u.LeadTimeAddLeave,isnull(LeaveLeadTime,0)) as LeadTimeAddLeave ,"
            SqlStmt += "isnull(u.LeadTimeAddAvailability,isnull(r.AvailabilityLeadTime,0)) as LeadTimeAddAvailability ,"

            SqlStmt += "isnull(r.ShiftNoteEmailOverrides,0) as ShiftNoteEmailOverrides ,"
            SqlStmt += "isnull(r.AvailabilityEmailOverrides,0) as AvailabilityEmailOverrides ,"
            SqlStmt += "isnull(r.RecordIncidentEmailOverrides,0) as RecordIncidentEmailOverrides ,"

            SqlStmt += "isnull( r.ShiftNoteEmail ,'') as  ShiftNoteEmail  ,"
            SqlStmt += "isnull(r.AvailabilityEmail ,'') as  AvailabilityEmail  ,"
            SqlStmt += "isnull(r.RecordIncidentEmail ,'') as  RecordIncidentEmail  ,"
            SqlStmt += "isnull(r.PolicyLink ,'') as  PolicyLink  ,"
            SqlStmt += "isnull(r.UserOverrideIncidentEmail,0) as  UserOverrideIncidentEmail  ,"
            SqlStmt += "isnull(r.OverrideIncientEmail,'') as  OverrideIncientEmail   "
            ' The row is picked by matching name against the resolved UserName and joining
            ' userinfo to staff on StaffCode = AccountNo. Because of top 1, the While loop below
            ' runs at most once.
            SqlStmt += "from userinfo u with (nolock),Registration r, staff s  where name=@UserName and u.StaffCode=s.AccountNo "
            Using cnDB As SqlConnection = GetConnection()
                Using objCommand As New SqlCommand(SqlStmt, cnDB)
                    ' The login name is bound as a parameter rather than concatenated into the SQL
                    ' text.
                    objCommand.Parameters.AddWithValue("@UserName", UserName)
                    cnDB.Open()
                    Dim sdr As SqlDataReader = objCommand.ExecuteReader
                    While sdr.Read()
                        X = New User_Settings
                        X.AllowSetTime = NullToStr(sdr("AllowSetTime"), , , , "0")
                        X.TMMode = NullToStr(sdr("TMMode"), , , , "0")
                        X.AllowPicUpload = NullToStr(sdr("AllowPicUpload"), , , , "-")
                        X.Apply_Goe_Location_Setting = NullToStr(sdr("Apply_Goe_Location_Setting"), , , , "0")
                        X.KMAgainstTravelOnly = NullToStr(sdr("KMAgainstTravelOnly"), , , , "0")
                        X.MobileFutureLimit = NullToStr(sdr("MobileFutureLimit"), , , , "0")
                        X.mobilegeocodelimit = NullToStr(sdr("mobilegeocodelimit"), , , , "0")
                        X.StaffLocationUpdateInterval = NullToStr(sdr("StaffLocationUpdateInterval"), , , , "0")
                        X.AllowIncidentEntry = NullToStr(sdr("AllowIncidentEntry"), , , , "0")
                        X.AllowTravelEntry = NullToStr(sdr("AllowTravelEntry"), , , , "0")
                        X.AllowClientNoteEntry = NullToStr(sdr("AllowClientNoteEntry"), , , , "0")
                        X.AllowRosterNoteEntry = NullToStr(sdr("AllowRosterNoteEntry"), , , , "0")
                        X.AllowRegisterSign = NullToStr(sdr("AllowRegisterSign"), , , , "0")
                        ' These fallbacks only matter if the columns come back null. The Time
                        ' fallback is built from Now without padding, so 9:05 would give '9:5'
                        ' instead of the zero-padded SQL format.
                        X.ToDate = NullToStr(sdr("todate"), , , , Now.Date)
                        X.Time = NullToStr(sdr("Time"), , , , Now.Hour & ":" & Now.Minute)
                        X.UserSessionLimit = NullToStr(sdr("UserSessionLimit"), , , , "10")
                        X.Enable_Shift_End_Alarm = NullToStr(sdr("Enable_Shift_End_Alarm"), , , , "0")
                        X.ShowClientPhoneInApp = NullToStr(sdr("ShowClientPhoneInApp"), , , , "0")
                        X.TA_TRAVELDEFAULT = NullToStr(sdr("TA_TRAVELDEFAULT"), , , , "-")
                        X.CheckAlertInterval = NullToStr(sdr("CheckAlertInterval"), , , , "5")
                        X.AllowOPNote = NullToStr(sdr("AllowOPNote"), , , , "0")
                        X.AllowCaseNote = NullToStr(sdr("AllowCaseNote"), , , , "0")
                        X.AllowIncidentNote = NullToStr(sdr("AllowIncidentNote"), , , , "0")
                        X.StaffCode = NullToStr(sdr("StaffCode"), , , , "-")
                        X.AppUsesSMTP = NullToStr(sdr("AppUsesSMTP"), , , , "0")
                        X.RosterRequested = NullToStr(sdr("RosterRequested"), , , , "0")
                        X.AllowLeaveEntry = NullToStr(sdr("AllowLeaveEntry"), , , , "0")
                        X.EnableRosterDelivery = NullToStr(sdr("EnableRosterDelivery"), , , , "0")
                        X.MinimumInternetSpeedForOnline = NullToStr(sdr("MinimumInternetSpeedForOnline"), , , , "10")
                        X.GeolocateEnabled = NullToStr(sdr("GeolocateEnabled"), , , , "0")
                        X.AllowViewBookings = NullToStr(sdr("AllowViewBookings"), , , , "0")
                        X.EnableViewNoteCases = NullToStr(sdr("EnableViewNoteCases"), , , , "0")
                        X.HideGeolocation = NullToStr(sdr("HideGeolocation"), , , , "0")
                        X.Enable_Shift_Start_Alarm = NullToStr(sdr("Enable_Shift_Start_Alarm"), , , , "0")
                        X.LeaveLeadTime = NullToStr(sdr("LeaveLeadTime"), , , , "0")
                        X.AcceptBookings = NullToStr(sdr("AcceptBookings"), , , , "0")
                        X.AllowViewGoalPlans = NullToStr(sdr("AllowViewGoalPlans"), , , , "0")
                        X.Coordinator_Email = NullToStr(sdr("Coordinator_Email"), , , , "-")
                        X.ViewClientDocuments = NullToStr(sdr("ViewClientDocuments"), , , , "0")
                        X.ViewClientCareplans = NullToStr(sdr("ViewClientCareplans"), , , , "0")
                        X.RestrictTravelSameDay = NullToStr(sdr("RestrictTravelSameDay"), , , , "0")
                        X.HIdeCancelButton = NullToStr(sdr("HIdeCancelButton"), , , , "0")
                        X.EnableRosterAvailability = NullToStr(sdr("EnableRosterAvailability"), , , , "0")
                        X.SuppressEmailOnRosterNote = NullToStr(sdr("SuppressEmailOnRosterNote"), , , , "0")
                        X.AllowAddAttendee = NullToStr(sdr("AllowAddAttendee"), , , , "0")
                        X.AllowClinicalNoteEntry = NullToStr(sdr("AllowClinicalNoteEntry"), , , , "0")
                        X.GoogleAPI_Key = NullToStr(sdr("GoogleAPI_Key"), , , , "")
                        X.AllowMTASaveUserPass = NullToStr(sdr("AllowMTASaveUserPass"), , , , "1")
                        X.Allow_OverWrite_Existing_Availability = NullToStr(sdr("Allow_OverWrite_Existing_Availability"), , , , "0")
                        X.UseOPNoteAsShiftReport = NullToStr(sdr("UseOPNoteAsShiftReport"), , , , "0")
                        X.UseServiceNoteAsShiftReport = NullToStr(sdr("UseServiceNoteAsShiftReport"), , , , "0")
                        X.EmailUnavailabilityNotification = NullToStr(sdr("EmailUnavailabilityNotification"), , , , "0")
                        X.AllowViewMobility = NullToStr(sdr("AllowViewMobility"), , , , "0")
                        X.AllowViewAttendee = NullToStr(sdr("AllowViewAttendee"), , , , "0")
                        X.HideAddress = NullToStr(sdr("HideAddress"), , , , "0")
                        X.AgencyPortalText = NullToStr(sdr("agencyportaltext"), , , , "")
                        X.AgencyPortal = NullToStr(sdr("agencyportal"), , , , "")

                        X.HideDOB = NullToStr(sdr("HideDOB"), , , , "0")

                        X.StaffLeaveEmailOverrides = NullToStr(sdr("StaffLeaveEmailOverrides"), , , , "0")
                        X.ClientNoteEmail = NullToStr(sdr("ClientNoteEmail"), , , , "")
                        X.ClientNoteEmailOverrides = NullToStr(sdr("ClientNoteEmailOverrides"), , , , "0")
                        X.StaffLeaveEmail = NullToStr(sdr("StaffLeaveEmail"), , , , "")
                        X.EnableEmailNotification = NullToStr(sdr("EnableEmailNotification"), , , , "0")
                        X.DefaultAppNoteCategory = NullToStr(sdr("DefaultAppNoteCategory"), , , , "")
                        X.LeadTimeAddAvailability = NullToStr(sdr("LeadTimeAddAvailability"), , , , "0")
                        X.LeadTimeAddLeave = NullToStr(sdr("LeadTimeAddLeave"), , , , "0")

                        X.AvailabilityEmailOverrides = NullToStr(sdr("AvailabilityEmailOverrides"), , , , "0")
                        X.RecordIncidentEmailOverrides = NullToStr(sdr("RecordIncidentEmailOverrides"), , , , "0")
                        X.ShiftNoteEmailOverrides = NullToStr(sdr("ShiftNoteEmailOverrides"), , , , "0")
                        X.AvailabilityEmail = NullToStr(sdr("AvailabilityEmail"), , , , "")
                        X.RecordIncidentEmail = NullToStr(sdr("RecordIncidentEmail"), , , , "")
                        X.ShiftNoteEmail = NullToStr(sdr("ShiftNoteEmail"), , , , "")
                        X.PolicyLink = NullToStr(sdr("PolicyLink"), , , , "")

                        X.UserOverrideIncidentEmail = NullToStr(sdr("UserOverrideIncidentEmail"), , , , "0")
                        X.OverrideIncientEmail = NullToStr(sdr("OverrideIncientEmail"), , , , "")
                    End While
                End Using
                ' Close and Dispose run explicitly before the outer Using disposes the connection
                ' again; calling Dispose on a SqlConnection more than once is permitted.
                cnDB.Close()
                cnDB.Dispose()
            End Using

        Catch ex As Exception
            ' If a read fails part-way, the error is logged with the token's User and X is still
            ' returned. In that case X holds whatever fields were assigned before the failure, or
            ' Nothing if the failure came before the first row.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getUser_Settings", "User:" & SecurityTokenResult.User & vbNewLine & ex.ToString)
        End Try
        Return X
    End Function
    ''' <summary>
    ''' Returns every DATADOMAINS row whose DOMAIN is 'GOALOFCARE' as a DataDomain list. The query
    ''' takes no parameters, so once the token check passes, every caller gets the same list.
    ''' Returns Nothing when authentication fails, and an empty list when no rows match or the query
    ''' throws.
    ''' </summary>
    Public Function getShiftGoals(ByVal Fontra As String) As List(Of DataDomain)
        Dim SecurityTokenResult As Security_Token = Nothing
        SecurityTokenResult = Check_Security_Token(Fontra)
        If Authenticate_Security_Token(SecurityTokenResult.User, SecurityTokenResult.p) = True Then
            Fontra = SecurityTokenResult.Parameter_Value
        Else
            Return Nothing
        End If
        Dim X As DataDomain = Nothing
        Dim A As New List(Of DataDomain)
        Try
            SqlStmt = "SELECT * FROM DATADOMAINS WHERE DOMAIN = 'GOALOFCARE'"
            Using cnDB As SqlConnection = GetConnection()
                Using objCommand As New SqlCommand(SqlStmt, cnDB)
                    cnDB.Open()
                    Dim sdr As SqlDataReader = objCommand.ExecuteReader
                    While sdr.Read()
                        X = New DataDomain
                        ' Because the WHERE clause fixes DOMAIN, n is 'GOALOFCARE' on every entry,
                        ' and Description is the field that tells entries apart.
                        X.n = NullToStr(sdr("Domain"), , , , "")
                        X.Description = NullToStr(sdr("Description"), , , , "")
                        A.Add(X)
                    End While
                End Using
                cnDB.Close()
                cnDB.Dispose()
            End Using

        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getShiftGoals", "User:" & SecurityTokenResult.User & vbNewLine & ex.ToString)
        End Try
        ' A is returned even after a logged exception, so any rows added before the failure are
        ' kept.
        Return A
    End Function

    ''' <summary>
    ''' Lists the goal records stored in HumanResources under the group RECIPIENTGOALS for one
    ''' person, identified by the PersonID resolved from the token. It follows the same return rules
    ''' as getShiftGoals: Nothing on failed authentication, otherwise a list that is empty when
    ''' nothing matches or the query throws.
    ''' </summary>
    Public Function get_Recipient_ShiftGoals(ByVal PersonID As String) As List(Of Recipient_Goals)
        Dim SecurityTokenResult As Security_Token = Nothing
        SecurityTokenResult = Check_Security_Token(PersonID)
        If Authenticate_Security_Token(SecurityTokenResult.User, SecurityTokenResult.p) = True Then
            PersonID = SecurityTokenResult.Parameter_Value
        Else
            Return Nothing
        End If
        Dim X As Recipient_Goals = Nothing
        Dim A As New List(Of Recipient_Goals)
        Try
            SqlStmt = "SELECT RecordNumber, Name,User1 FROM HumanResources WHERE [GROUP] = 'RECIPIENTGOALS' AND PERSONID = @PersonID"
            Using cnDB As SqlConnection = GetConnection()
                Using objCommand As New SqlCommand(SqlStmt, cnDB)
                    objCommand.Parameters.AddWithValue("@PersonID", PersonID)
                    cnDB.Open()
                    Dim sdr As SqlDataReader = objCommand.ExecuteReader
                    While sdr.Read()
                        X = New Recipient_Goals
                        X.RecordNumber = NullToStr(sdr("RecordNumber"), , , , "")
                        X.Name = NullToStr(sdr("Name"), , , , "")
                        ' The goal text comes from the User1 column, while Name carries the
                        ' record's own Name column.
                        X.Goal = NullToStr(sdr("User1"), , , , "")
                        A.Add(X)
                    End While
                End Using
                cnDB.Close()
                cnDB.Dispose()
            End Using

        Catch ex As Exception
            ' Errors here are logged under the label getShiftGoals, as are those of the two
            ' functions below, so a log search for that label returns entries from all four
            ' methods.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getShiftGoals", "User:" & SecurityTokenResult.User & vbNewLine & ex.ToString)
        End Try
        Return A
    End Function

    ''' <summary>
    ''' Reads a person's goals through the get_Recipient_Goals stored procedure rather than inline
    ''' SQL. The procedure's result set must expose columns named goal and Activity, since those
    ''' names are read directly.
    ''' </summary>
    Public Function get_Recipient_Goals(ByVal PersonID As String) As List(Of Recipient_Goals)
        Dim SecurityTokenResult As Security_Token = Nothing
        SecurityTokenResult = Check_Security_Token(PersonID)
        If Authenticate_Security_Token(SecurityTokenResult.User, SecurityTokenResult.p) = True Then
            PersonID = SecurityTokenResult.Parameter_Value
        Else
            Return Nothing
        End If
        Dim X As Recipient_Goals = Nothing
        Dim A As New List(Of Recipient_Goals)
        Try
            SqlStmt = "[get_Recipient_Goals]"
            Using cnDB As SqlConnection = GetConnection()
                Using objCommand As New SqlCommand(SqlStmt, cnDB)
                    cnDB.Open()
                    ' CommandType must be StoredProcedure before ExecuteReader so that SqlStmt is
                    ' treated as a procedure name and @PersonID is bound as its argument. Setting
                    ' it after Open works because nothing has executed yet.
                    objCommand.CommandType = System.Data.CommandType.StoredProcedure
                    objCommand.Parameters.AddWithValue("@PersonID", PersonID)
                    Dim sdr As SqlDataReader = objCommand.ExecuteReader
                    While sdr.Read()
                        X = New Recipient_Goals
                        ' The procedure's rows supply no record number, so every entry gets 0, and
                        ' Name and Goal are both filled from the same goal column. Code that keys
                        ' on RecordNumber therefore can't distinguish these entries.
                        X.RecordNumber = 0
                        X.Name = NullToStr(sdr("goal"), , , , "")
                        X.Goal = NullToStr(sdr("goal"), , , , "")
                        ' A null Activity is replaced with '-', unlike the goal fields, which fall
                        ' back to an empty string.
                        X.Activity = NullToStr(sdr("Activity"), , , , "-")
                        A.Add(X)
                    End While
                End Using
                cnDB.Close()
                cnDB.Dispose()
            End Using

        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getShiftGoals", "User:" & SecurityTokenResult.User & vbNewLine & ex.ToString)
        End Try
        Return A
    End Function
    ''' <summary>
    ''' Reads goal-and-strategy pairs for a person through the get_Recipient_Goals_Strategies stored
    ''' procedure, producing one Recipient_Strategy per row. It uses the same token gate, error
    ''' logging and return rules as get_Recipient_Goals.
    ''' </summary>
    Public Function get_Recipient_Goals_Strategies(ByVal PersonID As String) As List(Of Recipient_Strategy)
        Dim SecurityTokenResult As Security_Token = Nothing
        SecurityTokenResult = Check_Security_Token(PersonID)
        If Authenticate_Security_Token(SecurityTokenResult.User, SecurityTokenResult.p) = True Then
            PersonID = SecurityTokenResult.Parameter_Value
        Else
            Return Nothing
        End If
        Dim X As Recipient_Strategy = Nothing
        Dim A As New List(Of Recipient_Strategy)
        Try
            SqlStmt = "get_Recipient_Goals_Strategies"
            Using cnDB As SqlConnection = GetConnection()
                Using objCommand As New SqlCommand(SqlStmt, cnDB)
                    cnDB.Open()
                    objCommand.CommandType = System.Data.CommandType.StoredProcedure
                    objCommand.Parameters.AddWithValue("@PersonID", PersonID)
                    Dim sdr As SqlDataReader = objCommand.ExecuteReader
                    While sdr.Read()
                        X = New Recipient_Strategy
                        ' As in get_Recipient_Goals, RecordNumber is fixed at 0, so entries are
                        ' told apart by their goal, strategy and Activity text.
                        X.RecordNumber = 0
                        X.Name = NullToStr(sdr("goal"), , , , "")
                        X.Strategy = NullToStr(sdr("strategy"), , , , "")
                        ' PersonId is taken from PersonID after the token swap, not from the token
                        ' string originally passed in. Each entry therefore carries the same
                        ' identifier the procedure was queried with.
                        X.PersonId = PersonID
                        X.Activity = NullToStr(sdr("Activity"), , , , "-")
                        A.Add(X)
                    End While
                End Using
                cnDB.Close()
                cnDB.Dispose()
            End Using

        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getShiftGoals", "User:" & SecurityTokenResult.User & vbNewLine & ex.ToString)
        End Try
        Return A
    End Function
End Class

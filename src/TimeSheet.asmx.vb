Imports System.ComponentModel
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Serialization
Imports System.Collections.Generic
Imports System.Web.UI

''' <summary>
''' Script-callable SOAP service that fronts the data layer. Every web method builds a new
''' DAL_Roster, forwards its arguments unchanged and returns that result. The service itself holds
''' no state between calls, so no call order is required. The only shared state is the session
''' "Counter" value and the application "visitors_online" value, used by the two counter methods.
''' ScriptService lets browser script call these methods as JSON as well as SOAP.
''' </summary>
<System.Web.Script.Services.ScriptService()>
<System.Web.Services.WebService(Namespace:="https://tempuri.org/")>
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)>
<ToolboxItem(False)>
Public Class TimeSheet
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Returns a fixed version string. Assigning to the function name sets the return value.
    ''' </summary>
    <WebMethod()>
    Public Function Web_service_VersionNo() As String
        Web_service_VersionNo = "24.12.001"
    End Function

    ''' <summary>
    ''' Issues an encrypted token string for a valid login. It returns the plain text "Invalid User"
    ''' instead of throwing, so callers must compare the returned string before they use it as a
    ''' token.
    ''' </summary>
    <WebMethod()>
    Public Function getToken(ByVal user As String, ByVal pass As String) As String
        Dim r_Module As New DAL_Roster
        ' The same Login_User lookup that the Login_User web method exposes. Its Login flag
        ' decides whether a token is built.
        Dim U As UserInfo = r_Module.Login_User(user, pass)
        Dim r As String = ""

        If U.Login = False Then
            Return "Invalid User"
        End If

        Dim R1 As Random
        Dim RecNo As Long = 0

        Dim userNo As Long = 0
        Dim pass_no As Long = 0


        ' A new Random is created on each call and seeded from the clock, so two calls in the same
        ' tick can yield the same numbers. Next's upper bound is exclusive: RecNo falls in
        ' 700000000–899999999, userNo in 100000000–899999999 and pass_no in 100000000–699999999.
        R1 = New Random()
        RecNo = R1.Next(700000000, 900000000)
        userNo = R1.Next(100000000, 900000000)
        pass_no = R1.Next(100000000, 700000000)

        ' The per-user security token from the data layer becomes the last field of the token
        ' string.
        r = r_Module.get_Security_Token(user)

        ' Joins six backtick-separated fields in a fixed order: random, user, random, password,
        ' random, security token. For example, RecNo 712345678, user "u1", userNo 123456789, pass
        ' "p", pass_no 234567890 and token "T" give "712345678`u1`123456789`p`234567890`T".
        ' Anything that splits this string depends on that order, and a backtick inside user or
        ' pass would shift the fields.
        r = RecNo & "`" & user & "`" & userNo & "`" & pass & "`" & pass_no & "`" & r

        ' The joined string is encrypted by the data layer, and one "=" is appended after the
        ' encrypted text. Code that reads the token back must allow for that extra trailing
        ' character.
        r = r_Module.EncryptValue(r) & "="

        Return r

    End Function

    ''' <summary>
    ''' Returns the data layer's string unchanged. Its format is set there, not here.
    ''' </summary>
    <WebMethod()>
    Public Function get_Incident_Staff_Emails(ByVal IncidentNo As String) As String
        Dim R_Module As New DAL_Roster

        Return R_Module.get_Incident_Staff_Emails(IncidentNo)
    End Function

    <WebMethod()>
    Public Function getCheckList(Fontra As String) As List(Of CheckItem)
        Dim r_Module As New DAL_Roster

        Return r_Module.getCheckList(Fontra)
    End Function

    <WebMethod()>
    Public Function getDailyCheckList(Fontra As String) As List(Of DailyCheckItem)
        Dim r_Module As New DAL_Roster

        Return r_Module.getDailyCheckList(Fontra)
    End Function


    ''' <summary>
    ''' ItemIds travels as a single string and goes to the data layer as given. No splitting or
    ''' checking happens here.
    ''' </summary>
    <WebMethod()>
    Public Function addCheckList(ByVal StaffCode As String, ByVal ItemIds As String) As Boolean
        Dim r_Module As New DAL_Roster
        Return r_Module.addCheckList(StaffCode, ItemIds)
    End Function

    <WebMethod()>
    Public Function getDailyCheckList_log(ByVal StaffCode As String) As List(Of DailyCheckItem)
        Dim r_Module As New DAL_Roster

        Return r_Module.getDailyCheckList_log(StaffCode)
    End Function

    ''' <summary>
    ''' MobileFutureLimit is accepted as a string and passed through without parsing, as in the
    ''' other methods that take it.
    ''' </summary>
    <WebMethod()>
    Public Function get_Service_wise_Shift_goals(ByVal CarerCode As String, MobileFutureLimit As String) As List(Of Shift_Goals)
        Dim r_Module As New DAL_Roster

        Return r_Module.get_Service_wise_Shift_goals(CarerCode, MobileFutureLimit)

    End Function


    <WebMethod()>
    Public Function Register_Device(ByVal StaffCode As String, DeviceToken As String, ByVal DeviceName As String, DeviceType As String) As Boolean
        Dim r_Module As New DAL_Roster
        Return r_Module.Register_Device(StaffCode, DeviceToken, DeviceName, DeviceType)
    End Function

    ''' <summary>
    ''' Forwards to the data layer's Generate_Pushups. The Boolean result is that method's own
    ''' success value.
    ''' </summary>
    <WebMethod()>
    Public Function Pushups_Notification(ByVal StaffCode As String, ByVal Message_Title As String, Message_Body As String) As Boolean
        Dim r_Module As New DAL_Roster
        Return r_Module.Generate_Pushups(StaffCode, Message_Title, Message_Body)

    End Function

    <WebMethod()>
    Public Function getProgram_Recipients(ByVal StaffCode As String, MobileFutureLimit As String) As List(Of Program_Recipient)
        Dim r_Module As New DAL_Roster

        Return r_Module.getProgram_Recipients(StaffCode, MobileFutureLimit)

    End Function

    <WebMethod()>
    Public Function Add_Attendee(ByVal RecordNo As String, AccountNo As String) As String

        Dim r_Module As New DAL_Roster
        Return r_Module.Add_Attendee(RecordNo, AccountNo)
    End Function

    ''' <summary>
    ''' Unlike most methods here, this returns the roster already serialized to JSON text rather
    ''' than a typed object. The serializer keeps its default MaxJsonLength, so a large enough
    ''' result throws during serialization.
    ''' </summary>
    <WebMethod()>
    Public Function getRoster(ByVal Recordno As String) As String

        Dim R_Module As New DAL_Roster

        Dim serializer As New JavaScriptSerializer()

        Return serializer.Serialize(R_Module.getRoster(Recordno))

    End Function

    <WebMethod()>
    Public Function get_RecipientPhoto(ByVal PersonId As String) As String
        Dim R_Module As New DAL_Roster
        Return R_Module.get_RecipientPhoto(PersonId)
    End Function

    ''' <summary>
    ''' The client flag is passed through unchanged. Several roster queries here take the same flag
    ''' alongside a code or date.
    ''' </summary>
    <WebMethod()>
    Public Function get_Date_Rosters(ByVal Roster_Date As String, client As Boolean) As List(Of Roster_Info)
        Dim R_Module As New DAL_Roster
        Return R_Module.get_Date_Rosters(Roster_Date, client)
    End Function

    <WebMethod()>
    Public Function getGoalPlans(ByVal PersonId As String) As List(Of PlanGaols)
        Dim R_Module As New DAL_Roster

        Return R_Module.getGoalPlans(PersonId)

    End Function

    <WebMethod()>
    Public Function getClientDocuments(ByVal PersonId As String, DocumentGroup As String) As List(Of Document)
        Dim R_Module As New DAL_Roster
        Return R_Module.getClientDocuments(PersonId, DocumentGroup)
    End Function

    <WebMethod()>
    Public Function getBookingRosters(ByVal AccountNo As String, username As String, RecordNo As String) As List(Of Roster_Info)
        Dim R_Module As New DAL_Roster

        Return R_Module.getBookingRosters(AccountNo, username, RecordNo)

    End Function

    <WebMethod()>
    Public Function getRosterDate(ByVal client_code As String, ByVal client As Boolean) As String

        Dim R_Module As New DAL_Roster
        Return R_Module.getRosterDate(client_code, client)

    End Function

    ''' <summary>
    ''' Despite its name, this forwards to the data layer's getRosters and returns the typed list.
    ''' </summary>
    <WebMethod()>
    Public Function getTimeSheets(ByVal client_code As String, ByVal client As Boolean) As List(Of Roster_Info)

        Dim R_Module As New DAL_Roster
        Return R_Module.getRosters(client_code, client)

    End Function

    ''' <summary>
    ''' Returns the month's rosters as a JSON string. Because ResponseFormat is Json and the return
    ''' type is String, script clients receive that string wrapped in the framework's JSON response,
    ''' so it must be parsed a second time.
    ''' </summary>
    <WebMethod()>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json)>
    Public Function getMonth_Rosters2(ByVal client_code As String, ByVal MonthNo As Integer, YearNo As Integer, ByVal client As Boolean) As String
        Dim r As List(Of Roster_Info) = Nothing
        Dim R_Module As New DAL_Roster
        r = R_Module.getMonthRosters(client_code, MonthNo, YearNo, client)


        Dim Serializer As New JavaScriptSerializer()
        ' Raises the length limit to the largest Int32, so large month results do not exceed the
        ' serializer's default limit.
        Serializer.MaxJsonLength = Int32.MaxValue

        ' Any serialization failure is swallowed and the method returns Nothing. The caller then
        ' gets a null result instead of a fault.
        Try
            getMonth_Rosters2 = Serializer.Serialize(r)
        Catch ex As Exception
            getMonth_Rosters2 = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Same query as getMonth_Rosters2, but returns the typed list and leaves serialization to the
    ''' web service framework.
    ''' </summary>
    <WebMethod()>
    Public Function getMonth_Rosters(ByVal client_code As String, ByVal MonthNo As Integer, YearNo As Integer, ByVal client As Boolean) As List(Of Roster_Info)
        Dim R_Module As New DAL_Roster
        Return R_Module.getMonthRosters(client_code, MonthNo, YearNo, client)
    End Function

    <WebMethod()>
    Public Function getRoster_Datewise(ByVal Client_code As String, ByVal rosterDate As String, ByVal client As Boolean, MobileFutureLimit As String) As List(Of Roster_Info)
        Dim R_Module As New DAL_Roster

        Return R_Module.getRoster_Datewise(Client_code, rosterDate, client, MobileFutureLimit)
    End Function

    <WebMethod()>
    Public Function getRecipients(ByVal Fontra As String, ByVal client As Boolean) As List(Of String)
        Dim R_Module As New DAL_Roster
        Return R_Module.getRecipients(Fontra, client)
    End Function

    <WebMethod()>
    Public Function getStaff_Recipient_Detail(ByVal AccountNo As String, MobileFutureLimit As String) As List(Of Recipient)
        Dim R_Module As New DAL_Roster
        Return R_Module.getStaff_Recipient_Detail(AccountNo, MobileFutureLimit)
    End Function

    <WebMethod()>
    Public Function getRecipient_Detail(ByVal AccountNo As String) As List(Of Recipient)
        Dim R_Module As New DAL_Roster
        Return R_Module.getRecipient_Detail(AccountNo)
    End Function

    ''' <summary>
    ''' Has no WebMethod attribute, so it is not exposed as a web operation and can only be called
    ''' from server code.
    ''' </summary>
    Public Function getAll_Recipient_Detail(ByVal Fontra As String) As List(Of Recipient)
        Dim R_Module As New DAL_Roster
        Return R_Module.getAll_Recipient_Detail(Fontra)
    End Function

    ''' <summary>
    ''' Coordinates, location and timestamp all arrive as strings and go to the data layer unparsed.
    ''' The cancel flag is passed through too.
    ''' </summary>
    <WebMethod()>
    Public Function StartJob(ByVal Recordno As String, ByVal cancel As Boolean, timeStamp As String, ByVal Latitude As String, ByVal Longitude As String, Location As String) As Boolean
        Dim R_Module As New DAL_Roster
        Return R_Module.StartJob(Recordno, cancel, timeStamp, Latitude, Longitude, Location)
    End Function

    <WebMethod()>
    Public Function Process_SleepOver_Jobs(ByVal Recordno As String, ByVal cancel As Boolean, timeStamp As String, ByVal latitude As String, ByVal longitude As String, location As String) As Boolean
        Dim R_Module As New DAL_Roster
        Return R_Module.Process_SleepOver_Jobs(Recordno, cancel, timeStamp, latitude, longitude, location)
    End Function


    ''' <summary>
    ''' Takes the same values as StartJob in a different order: timeStamp comes last here, after
    ''' Location. Callers that match by position must follow each signature.
    ''' </summary>
    <WebMethod()>
    Public Function EndJob(ByVal Recordno As String, ByVal cancel As Boolean, ByVal Latitude As String, Longitude As String, Location As String, timeStamp As String) As Boolean
        Dim R_Module As New DAL_Roster
        Return R_Module.EndJob(Recordno, cancel, Latitude, Longitude, Location, timeStamp)
    End Function

    <WebMethod()>
    Public Function AcceptTimes(ByVal Recordno As String, ByVal Time_String As String) As Boolean


        Dim R_Module As New DAL_Roster
        Return R_Module.AcceptTimes(Recordno, Time_String)
    End Function

    <WebMethod()>
    Public Function Set_client_Note(ByVal Recordno As String, ByVal Note As String) As Boolean


        Dim R_Module As New DAL_Roster
        Return R_Module.Set_client_Note(Recordno, Note)
    End Function

    ''' <summary>
    ''' EnableSession makes session state available to this call, though the shown body does not use
    ''' it. The returned UserInfo carries the Login flag that getToken checks.
    ''' </summary>
    <WebMethod(EnableSession:=True)>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json)>
    Public Function Login_User(ByVal User As String, ByVal Password As String) As UserInfo

        Dim R_Module As New DAL_Roster
        Return R_Module.Login_User(User, Password)
    End Function

    <WebMethod()>
    Public Function getJobs_Data(ByVal Carer_code As String) As List(Of JobData)

        Dim r_Module As New DAL_Roster
        Return r_Module.getJobs_Data(Carer_code)

    End Function

    ''' <summary>
    ''' The command text and Fontra are forwarded to the data layer as given. The Boolean reports
    ''' that method's outcome.
    ''' </summary>
    <WebMethod()>
    Public Function Make_update(ByVal command As String, Fontra As String) As Boolean
        Dim r_Module As New DAL_Roster
        Return r_Module.Make_update(command, Fontra)

    End Function


    <WebMethod()>
    Public Function getTaskList(ByVal RecordNo As String) As List(Of Task)
        Dim r_Module As New DAL_Roster

        Return r_Module.getTaskList(RecordNo)

    End Function

    <WebMethod()>
    Public Function getAllTaskList(ByVal carer_code As String) As List(Of Task)
        Dim r_Module As New DAL_Roster

        Return r_Module.getAllTaskList(carer_code)

    End Function

    ''' <summary>
    ''' The file arrives as a byte array in the request and is handed to the data layer's
    ''' UploadFile2 with the folder and account number.
    ''' </summary>
    <WebMethod()>
    Public Function UploadFile(ByVal buff() As Byte, ByVal fileName As String, RecipientDocFolder As String, AccountNo As String) As String

        Dim rModule As New DAL_Roster
        Return rModule.UploadFile2(buff, fileName, RecipientDocFolder, AccountNo)

    End Function

    <WebMethod()>
    Public Function DownloadFile(ByVal fileName As String, RecipientDocFolder As String) As String

        Dim rModule As New DAL_Roster
        Return rModule.DownloadFile(fileName, RecipientDocFolder)

    End Function

    <WebMethod()>
    Public Function Add_client_Note(ByVal RecipientCode As String, ByVal PersonId As String, OperatorID As String, ByVal Note As String, Note_Type As String, WhoCode As String) As Boolean

        Dim R_Module As New DAL_Roster

        Return R_Module.Add_client_Note(RecipientCode, PersonId, OperatorID, Note, Note_Type, WhoCode)

    End Function

    ''' <summary>
    ''' Returns a String, not a Boolean. Callers must interpret the text that the data layer
    ''' produces.
    ''' </summary>
    <WebMethod()>
    Public Function Job_Already_Started(ByVal Recordno As String) As String
        Dim R_Module As New DAL_Roster
        Return R_Module.Job_Already_Started(Recordno)

    End Function

    ''' <summary>
    ''' The result is assigned to the function name, which returns the data layer's Boolean.
    ''' </summary>
    <WebMethod()>
    Public Function KMAgainstTravelOnly(ByVal Staff_AccountNo As String) As Boolean

        Dim R_Module As New DAL_Roster
        KMAgainstTravelOnly = R_Module.KMAgainstTravelOnly(Staff_AccountNo)

    End Function

    <WebMethod()>
    Public Function getTravelInfo(ByVal RecordNo As String) As TravelInfo

        Dim R_Module As New DAL_Roster
        Return R_Module.getTravelInfo(RecordNo)


    End Function

    <WebMethod()>
    Public Function getRoster_Recipient(ByVal RecordNo As String) As Roster_Recipient

        Dim R_Module As New DAL_Roster
        Return R_Module.getRoster_Recipient(RecordNo)


    End Function

    <WebMethod()>
    Public Function Job_status(ByVal Recordno As String) As String
        Dim R_Module As New DAL_Roster
        Return R_Module.Job_status(Recordno)

    End Function

    <WebMethod()>
    Public Function getShiftGoals(ByVal Fontra As String) As List(Of DataDomain)

        Dim R_Module As New DAL_Roster
        Return R_Module.getShiftGoals(Fontra)

    End Function

    ''' <summary>
    ''' Per-session call counter. It returns 1 on the first call in a session, then 2, 3 and so on,
    ''' because each result is stored back into the session.
    ''' </summary>
    <WebMethod(EnableSession:=True)>
    Public Function IncrementSessionCounterX() As Integer
        If Context.Session("Counter") Is Nothing Then
            IncrementSessionCounterX = 1
        Else
            ' The session value comes back as Object, so this addition is resolved at run time. A
            ' stored value of 1 yields 2.
            IncrementSessionCounterX = Context.Session("Counter") + 1
        End If

        ' Writing the new value back is what makes the next call in the same session continue from
        ' it.
        Context.Session("Counter") = IncrementSessionCounterX

        Return IncrementSessionCounterX
    End Function

    ''' <summary>
    ''' EnableSession is set, but the body only forwards to the data layer and does not read the
    ''' session.
    ''' </summary>
    <WebMethod(EnableSession:=True)>
    Public Function Copy_Web_Document(ByVal PersonID As String, ByVal Extension As String, ByVal FileName As String, ByVal DocPath As String) As String
        Dim R_Module As New DAL_Roster
        Return R_Module.Copy_Web_Document(PersonID, Extension, FileName, DocPath)

    End Function


    <WebMethod(EnableSession:=True)>
    Public Function Remove_Web_Document(ByVal PersonID As String, ByVal Extension As String, ByVal FileName As String) As String
        Dim R_Module As New DAL_Roster
        Return R_Module.Remove_Web_Document(PersonID, Extension, FileName)

    End Function

    ''' <summary>
    ''' Despite its name, this decrements the application-wide "visitors_online" count shared by all
    ''' sessions, not the per-session "Counter".
    ''' </summary>
    <WebMethod(EnableSession:=True)>
    Public Function DecrementSessionCounter() As Integer

        ' Locking the application state serializes this read-modify-write across concurrent
        ' requests, so two decrements cannot read the same old value.
        HttpContext.Current.Application.Lock()
        ' Convert.ToInt64 turns a missing value into 0, so the first call on a fresh application
        ' stores and returns -1.
        HttpContext.Current.Application("visitors_online") = Convert.ToInt64(HttpContext.Current.Application("visitors_online")) - 1
        ' CInt narrows the stored Int64 and would overflow if the count left the Int32 range.
        DecrementSessionCounter = CInt(HttpContext.Current.Application("visitors_online"))
        HttpContext.Current.Application.UnLock()
    End Function

    <WebMethod(EnableSession:=True)>
    Public Function getDevice_Reminders(ByVal UserID As String) As List(Of DeviceReminders)
        Dim R_Module As New DAL_Roster
        Return R_Module.getDevice_Reminders(UserID)

    End Function

    <WebMethod(EnableSession:=True)>
    Public Function getDevice_Active_Reminders(ByVal UserID As String) As List(Of DeviceReminders)
        Dim R_Module As New DAL_Roster
        Return R_Module.getDevice_Active_Reminders(UserID)
    End Function

    ''' <summary>
    ''' Signature login sends the signature as raw bytes with the Fontra value. Matching the
    ''' signature is left entirely to the data layer.
    ''' </summary>
    <WebMethod()>
    Public Function Login_User_Signature(ByVal Signature As Byte(), ByVal Fontra As String) As UserInfo

        Dim R_Module As New DAL_Roster
        Return R_Module.Login_User_Signature(Signature, Fontra)

    End Function

    <WebMethod()>
    Public Function Save_User_Signature(ByVal Signature As Byte(), User As String) As Boolean

        Dim R_Module As New DAL_Roster
        Return R_Module.Save_User_Signature(Signature, User)

    End Function

    ''' <summary>
    ''' The recipient PIN check is scoped by account number. Only the data layer's Boolean comes
    ''' back, not a UserInfo.
    ''' </summary>
    <WebMethod()>
    Public Function Login_Receipient_Pin(ByVal Pin As String, AccountNo As String) As Boolean
        Dim R_Module As New DAL_Roster
        Return R_Module.Login_Receipient_Pin(Pin, AccountNo)
    End Function

    ''' <summary>
    ''' The signature check also receives RecordNo, which ties it to a specific record as well as
    ''' the account.
    ''' </summary>
    <WebMethod()>
    Public Function Login_Receipient_Signature(ByVal Signature As Byte(), AccountNo As String, RecordNo As String) As Boolean
        Dim R_Module As New DAL_Roster
        Return R_Module.Login_Receipient_Signature(Signature, AccountNo, RecordNo)
    End Function

    <WebMethod()>
    Public Function Save_Receipient_Signature(ByVal Signature As Byte(), AccountNo As String) As Boolean
        Dim R_Module As New DAL_Roster
        Return R_Module.Save_Receipient_Signature(Signature, AccountNo)
    End Function

    ''' <summary>
    ''' All twelve values are passed to the data layer in the same order they are declared.
    ''' No_Receipient travels as a flag next to RecipientCode, whatever that code holds. The
    ''' returned string is the data layer's result text.
    ''' </summary>
    <WebMethod()>
    Public Function Add_Incident(PersonId As String, Incident_Type As String, Service As String, Incident_Severity As String, Location As String, Note As String, staff As String, OperatorID As String, RecipientCode As String, Program As String, No_Receipient As Boolean, IncidentSummary As String) As String

        Dim R_Module As New DAL_Roster
        Return R_Module.Add_Incident(PersonId, Incident_Type, Service, Incident_Severity, Location, Note, staff, OperatorID, RecipientCode, Program, No_Receipient, IncidentSummary)

    End Function

    <WebMethod()>
    Public Function get_Incident_DistributionLists(Recipient As String, Program As String, ServiceType As String, Location As String) As List(Of Incident_Distribution)
        Dim R_Module As New DAL_Roster
        Return R_Module.get_Incident_DistributionLists(Recipient, Program, ServiceType, Location)
    End Function


    ''' <summary>
    ''' Distance and odometer readings arrive as strings and are passed on unconverted with the
    ''' vehicle flag and device name. The result is assigned to the function name.
    ''' </summary>
    <WebMethod()>
    Public Function Add_Travel_Roster(ByVal RecordNo As String, ByVal distance As String, Travel_Type As String, ByVal Charge_Type As String, StartKm As String, EndKM As String, Notes As String, OwnVehicle As Boolean, Mobile_Device As String) As String
        Dim R_Module As New DAL_Roster
        Add_Travel_Roster = R_Module.Add_Travel_Roster(RecordNo, distance, Travel_Type, Charge_Type, StartKm, EndKM, Notes, OwnVehicle, Mobile_Device)
    End Function

    <WebMethod()>
    Public Function getUser_Settings(ByVal UserName As String) As User_Settings
        Dim R_Module As New DAL_Roster
        Return R_Module.getUser_Settings(UserName)
    End Function

    <WebMethod()>
    Public Function getAlert_Messages(ByVal Recipient As String, roster_date As String) As List(Of Alert_Message)
        Dim R_Module As New DAL_Roster
        Return R_Module.getAlert_Messages(Recipient, roster_date)
    End Function

    <WebMethod()>
    Public Function getStaffAlert_Messages(Staff As String, roster_date As String) As List(Of Alert_Message)
        Dim R_Module As New DAL_Roster

        Return R_Module.getStaffAlert_Messages(Staff, roster_date)
    End Function


    ''' <summary>
    ''' Login here is looked up by email address alone. No password is passed to the data layer.
    ''' </summary>
    <WebMethod()>
    Public Function Login_user_with_Microsoft(ByVal email As String) As UserInfo
        Dim R_Module As New DAL_Roster

        Return R_Module.Login_user_with_Microsoft(email)
    End Function


    <WebMethod()>
    Public Function Login_Staff_PinCode(ByVal PinCode As String) As UserInfo
        Dim R_Module As New DAL_Roster

        Return R_Module.Login_Staff_PinCode(PinCode)
    End Function

    <WebMethod()>
    Public Function getAlertGroups(ByVal PersonID As String) As List(Of Alert_Group)
        Dim R_Module As New DAL_Roster

        Return R_Module.getAlertGroups(PersonID)
    End Function


    <WebMethod()>
    Public Function getAllAlertGroups(ByVal Fontra As String) As List(Of Alert_Group)
        Dim R_Module As New DAL_Roster

        Return R_Module.getAllAlertGroups(Fontra)
    End Function

    ''' <summary>
    ''' The statement text is forwarded to the data layer unchanged, and the single string it
    ''' returns is passed back.
    ''' </summary>
    <WebMethod()>
    Public Function getValue_public(ByVal SqlStmt As String) As String
        Dim R_Module As New DAL_Roster

        Return R_Module.getValue_public(SqlStmt)
    End Function


    <WebMethod()>
    Public Function SendEmail_Alerts(ByVal Recipient As String, ByVal s_StaffCode As String, ByVal operatorid As String) As Boolean
        Dim R_Module As New DAL_Roster

        Return R_Module.SendEmail_Alerts(Recipient, s_StaffCode, operatorid)
    End Function

    <WebMethod()>
    Public Function GetEmailSettings(ByVal Fontra As String) As Email_Settings
        Dim R_Module As New DAL_Roster

        Return R_Module.GetEmailSettings(Fontra)
    End Function

    ''' <summary>
    ''' A PIN-based login that returns a UserInfo, like Login_Staff_PinCode, but through a separate
    ''' data-layer method.
    ''' </summary>
    <WebMethod()>
    Public Function Login_PinCode_With_Processing_Job(ByVal PinCode As String) As UserInfo
        Dim R_Module As New DAL_Roster
        Return R_Module.Login_PinCode_With_Processing_Job(PinCode)
    End Function

    ''' <summary>
    ''' b_NoBlank and s_Default are passed through to shape the returned domain list. Their effect
    ''' is decided in the data layer.
    ''' </summary>
    <WebMethod()>
    Public Function GetDomain_with_Criteria(ByVal Criteria As String, b_NoBlank As Boolean, s_Default As String) As List(Of DataDomain2)

        Dim R_Module As New DAL_Roster
        Return R_Module.GetDomain_with_Criteria(Criteria, b_NoBlank, s_Default)
    End Function

    <WebMethod()>
    Public Function getRoster_RecipientAll(ByVal StaffCode As String) As List(Of Roster_Recipient)
        Dim r_Module As New DAL_Roster

        Return r_Module.getRoster_RecipientAll(StaffCode)

    End Function

    <WebMethod()>
    Public Function get_Paid_Hours(ByVal AccountNo As String, Roster_Date As String) As List(Of Paid_Hours)

        Dim r_Module As New DAL_Roster
        Return r_Module.get_Paid_Hours(AccountNo, Roster_Date)

    End Function

    ''' <summary>
    ''' Dates arrive as strings and are not parsed here. The returned string is the data layer's
    ''' result.
    ''' </summary>
    <WebMethod()>
    Public Function Add_LeaveEntry(ByVal StaffCode As String, Leave_Type As String, Start_Date As String, End_Date As String, Note As String, Address1 As String) As String
        Dim r_Module As New DAL_Roster
        Return r_Module.Add_LeaveEntry(StaffCode, Leave_Type, Start_Date, End_Date, Note, Address1)

    End Function

    <WebMethod()>
    Public Function Accept_Booking(ByVal StaffCode As String, RecordNo As String) As Boolean
        Dim r_Module As New DAL_Roster
        Return r_Module.Accept_Booking(StaffCode, RecordNo)

    End Function


    <WebMethod()>
    Public Function getOP_Case_Notes(ByVal RecipientCode As String, Note_Type As String) As List(Of OP_Case_Note)
        Dim r_Module As New DAL_Roster

        Return r_Module.getOP_Case_Notes(RecipientCode, Note_Type)

    End Function

    <WebMethod()>
    Public Function getOP_Case_NoteAll(ByVal StaffCode As String, RecipientsCodes As String) As List(Of OP_Case_Note)
        Dim r_Module As New DAL_Roster

        Return r_Module.getOP_Case_NoteAll(StaffCode, RecipientsCodes)

    End Function

    <WebMethod()>
    Public Function getOP_Case_NoteSingle(ByVal StaffCode As String, RecipientsCodes As String) As List(Of OP_Case_Note)
        Dim r_Module As New DAL_Roster

        Return r_Module.getOP_Case_NoteSingle(StaffCode, RecipientsCodes)

    End Function


    <WebMethod()>
    Public Function getTransport_Detail(ByVal Carer_Code As String) As List(Of Transport_Detail)
        Dim r_Module As New DAL_Roster
        Return r_Module.getTransport_Detail(Carer_Code)

    End Function

    ''' <summary>
    ''' All ten arguments go to the data layer in declaration order. They include the SleepOver flag
    ''' and the flag that controls overwriting existing availability.
    ''' </summary>
    <WebMethod()>
    Public Function Add_Roster_Availability(ByVal Carer_Code As String, Roster_Date As String, Start_Time As String, End_Time As String, Note As String, Cycle As String, Week_Days As String, Mobile_Device As String, SleepOver As Boolean, OverWrite_Existing_Availability As Boolean) As String
        If IsNothing(OverWrite_Existing_Availability) Then OverWrite_Existing_Availability = True
        Dim r_Module As New DAL_Roster
        Return r_Module.Add_Roster_Availability(Carer_Code, Roster_Date, Start_Time, End_Time, Note, Cycle, Week_Days, Mobile_Device, SleepOver, OverWrite_Existing_Availability)

    End Function

    <WebMethod()>
    Public Function get_Recipient_ShiftGoals(PersonID As String) As List(Of Recipient_Goals)

        Dim r_Module As New DAL_Roster
        Return r_Module.get_Recipient_ShiftGoals(PersonID)

    End Function

    <WebMethod()>
    Public Function get_Recipient_Goals_Strategies(ByVal PersonID As String) As List(Of Recipient_Strategy)
        Dim R_Module As New DAL_Roster
        Return R_Module.get_Recipient_Goals_Strategies(PersonID)
    End Function

    <WebMethod()>
    Public Function get_Recipient_Goals(ByVal PersonID As String) As List(Of Recipient_Goals)
        Dim R_Module As New DAL_Roster
        Return R_Module.get_Recipient_Goals(PersonID)
    End Function

    <WebMethod()>
    Public Function get_Strategies(ByVal Fontra As String) As List(Of Recipient_Strategy)
        Dim R_Module As New DAL_Roster
        Return R_Module.get_Strategies(Fontra)
    End Function

End Class

''' <summary>
''' String-only data carrier for the rows returned by getTransport_Detail. Serializers use the
''' public property names, so those names, not the field names, appear on the wire.
''' </summary>
Public Class Transport_Detail
    Private _RecordNo As String
    Private _Client_Name As String

    Private _PickUpaddress1 As String
    Private _drop_address1 As String
    Private _VehicleCode As String
    Private _StartODO As String
    Private _EndODO As String
    Private _date As String
    Private _appointmentTime As String
    Private _Client_Code As String
    Private _carer_code As String
    Private _Mobility As String

    Public Property RecordNo As String
        Get
            Return _RecordNo
        End Get
        Set(ByVal value As String)
            _RecordNo = value
        End Set
    End Property

    Public Property Client_Name As String
        Get
            Return _Client_Name
        End Get
        Set(ByVal value As String)
            _Client_Name = value
        End Set
    End Property
    ''' <summary>
    ''' The backing field is spelled _PickUpaddress1, but serialized output uses PickUpAddress1.
    ''' </summary>
    Public Property PickUpAddress1 As String
        Get
            Return _PickUpaddress1
        End Get
        Set(ByVal value As String)
            _PickUpaddress1 = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by _drop_address1, so the data appears as DropOffAddress1 in responses.
    ''' </summary>
    Public Property DropOffAddress1 As String
        Get
            Return _drop_address1
        End Get
        Set(ByVal value As String)
            _drop_address1 = value
        End Set
    End Property

    Public Property VehicleCode As String
        Get
            Return _VehicleCode
        End Get
        Set(ByVal value As String)
            _VehicleCode = value
        End Set
    End Property

    ''' <summary>
    ''' Odometer readings are kept as text. No numeric check or ordering against EndODO is applied
    ''' here.
    ''' </summary>
    Public Property StartODO As String
        Get
            Return _StartODO
        End Get
        Set(ByVal value As String)
            _StartODO = value
        End Set
    End Property

    Public Property EndODO As String
        Get
            Return _EndODO
        End Get
        Set(ByVal value As String)
            _EndODO = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by the field _date, but exposed and serialized as Roster_Date.
    ''' </summary>
    Public Property Roster_Date As String
        Get
            Return _date
        End Get
        Set(ByVal value As String)
            _date = value
        End Set
    End Property

    Public Property appointmentTime As String
        Get
            Return _appointmentTime
        End Get
        Set(ByVal value As String)
            _appointmentTime = value
        End Set
    End Property

    Public Property Client_Code As String
        Get
            Return _Client_Code
        End Get
        Set(ByVal value As String)
            _Client_Code = value
        End Set
    End Property

    Public Property Carer_Code As String
        Get
            Return _carer_code
        End Get
        Set(ByVal value As String)
            _carer_code = value
        End Set
    End Property

    Public Property Mobility As String
        Get
            Return _Mobility
        End Get
        Set(ByVal value As String)
            _Mobility = value
        End Set
    End Property

End Class

''' <summary>
''' Travel values returned by getTravelInfo, all held as strings. Each setter stores its value as
''' given.
''' </summary>
Public Class TravelInfo
    Private _StartKm As String
    Private _EndKm As String
    Private _KM As String
    Private _charge As String
    Private _travel_note As String
    Private _client_code As String

    Public Property StartKm As String
        Get
            Return _StartKm

        End Get
        Set(value As String)
            _StartKm = value
        End Set
    End Property

    Public Property EndKm As String
        Get
            Return _EndKm

        End Get
        Set(value As String)
            _EndKm = value
        End Set
    End Property

    ''' <summary>
    ''' KM is not derived from StartKm and EndKm in this class. With StartKm "100" and EndKm "150",
    ''' KM stays whatever was assigned, not "50".
    ''' </summary>
    Public Property KM As String
        Get
            Return _KM

        End Get
        Set(value As String)
            _KM = value
        End Set
    End Property


    ''' <summary>
    ''' Charge is free text here. No numeric format is enforced.
    ''' </summary>
    Public Property Charge As String
        Get
            Return _charge

        End Get
        Set(value As String)
            _charge = value
        End Set
    End Property

    Public Property Travel_Note As String
        Get
            Return _travel_note

        End Get
        Set(value As String)
            _travel_note = value
        End Set
    End Property

    Public Property Client_Code As String
        Get
            Return _client_code
        End Get
        Set(value As String)
            _client_code = value
        End Set
    End Property

End Class

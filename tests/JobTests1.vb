Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.Net
Imports System.Web.Script.Serialization

''' <summary>One short test for each of jobs 1 to 12 of the service, through its web methods.</summary>
<Collection("service")>
Public Class JobTests1
    ''' <summary>
    ''' Every test reaches the service and its database through this fixture's Call and Sql members,
    ''' either directly or through the Rows1 helpers.
    ''' </summary>
    Private ReadOnly F As ServiceFixture

    Public Sub New(fixture As ServiceFixture)
        F = fixture
        ' xUnit builds a new instance for each test, so this runs before every test. Basics
        ' returns at once when its ItemTypes row already exists, so the rows are inserted once per
        ' database.
        Rows1.Basics(F)
    End Sub

    <Fact>
    Public Sub Job01_Version()
        ' The version string must match exactly, so it has to change whenever the service's
        ' version does.
        Assert.Equal("24.12.001", F.Call("Web_service_VersionNo", Rows1.None))
    End Sub

    <Fact>
    Public Sub Job02_SignInWithPassword_AndEncodedToken()
        Dim user = Rows1.NewName("pw")
        F.SignIn(user)
        ' The name and the password are sent upper-cased, while other tests send "pass" in lower
        ' case. This checks that sign-in ignores case, and that Staffcode comes back upper-cased.
        Dim info = F.Call("Login_User", New With {.User = user.ToUpper, .Password = "PASS"})
        Assert.True(info("Login"))
        Assert.Equal(user.ToUpper, info("Staffcode"))
        ' Prefix builds "UserName$token$" from the answer, and Works checks that a tokened method
        ' accepts that prefix.
        Assert.True(Rows1.Works(F, Rows1.Prefix(info)))

        ' getToken: RecNo`user`userNo`pass`pass_no`token encoded, then "="; the three numbers have 9 digits.
        Dim earlier = Rows1.Prefix(info)
        ' The expected length is 27 for three 9-digit numbers, plus 5 for the backticks between
        ' six fields, plus the user, "pass" and token lengths, plus 1 for "=". For a 12-character
        ' NewName the total is 27+5+12+4+T+1 = 49+T.
        Dim encoded = CStr(F.Call("getToken", New With {.user = user, .pass = "pass"}))
        ' The token is read back from UserInfo after getToken, so the length check and the new
        ' prefix use whatever token the row holds now.
        Dim token = CStr(F.Sql("SELECT Security_Token FROM UserInfo WHERE Name = @p0", user))
        Assert.EndsWith("=", encoded)
        Assert.Equal(27 + 5 + user.Length + "pass".Length + token.Length + 1, encoded.Length)
        Assert.True(Rows1.Works(F, user & "$" & token & "$"))
        ' After getToken, the prefix from the earlier sign-in must be refused, so getToken is
        ' expected to replace the stored token.
        Assert.False(Rows1.Works(F, earlier))
        ' A wrong password returns the plain text "Invalid User" instead of an encoded string
        ' ending in "=".
        Assert.Equal("Invalid User", F.Call("getToken", New With {.user = user, .pass = "wrong"}))
    End Sub

    <Fact>
    Public Sub Job03_SignInByStaffPin()
        Dim user = Rows1.NewName("pin"), pin = Rows1.NewPin()
        Rows1.Worker(F, user)
        ' NewPin always has 8 digits. The Staff row is keyed by the upper-cased name, which is how
        ' the tests treat the staff code.
        F.Sql("UPDATE Staff SET PinCode = @p0 WHERE AccountNo = @p1", pin, user.ToUpper)
        Dim info = F.Call("Login_Staff_PinCode", New With {.PinCode = CStr(pin)})
        Assert.True(info("Login"))
        ' UserName comes back in the case it was signed in with, unlike Staffcode, which is
        ' upper-cased.
        Assert.Equal(user, info("UserName"))
        Assert.True(Rows1.Works(F, Rows1.Prefix(info)))

        Dim shift = Rows1.AddShift(F, user.ToUpper, Rows1.AddRecipient(F), Rows1.Today, "08:00", 12)
        ' The log row links PeopleID "S"+code (the UniqueID set by Worker) to a shift of today,
        ' which gives the worker a job for the processing-job sign-in to find.
        F.Sql("INSERT INTO eziTracker_Log (PeopleID, JobNo, [DateTime]) VALUES (@p0, @p1, getDate())", "S" & user.ToUpper, shift)
        info = F.Call("Login_PinCode_With_Processing_Job", New With {.PinCode = CStr(pin)})
        Assert.True(info("Login"))
        Assert.Equal(user.ToUpper, info("Staffcode"))
        Assert.True(Rows1.Works(F, Rows1.Prefix(info)))
    End Sub

    <Fact>
    Public Sub Job04_SignInWithMicrosoftMail()
        Dim user = Rows1.NewName("ms")
        Rows1.Worker(F, user)
        ' PersonID uses the same "S"+code UniqueID, so the mail address is tied to this worker's
        ' Staff row.
        F.Sql("INSERT INTO PhoneFaxOther (PersonID, [Type], Detail) VALUES (@p0, '<EMAIL>', @p1)", "S" & user.ToUpper, user & "@example.org")
        Dim info = F.Call("Login_user_with_Microsoft", New With {.email = user & "@example.org"})
        Assert.True(info("Login"))
        Assert.Equal(user, info("UserName"))
        Assert.True(Rows1.Works(F, Rows1.Prefix(info)))
    End Sub

    <Fact>
    Public Sub Job05_StaffSignature()
        Dim user = Rows1.NewName("sig")
        Dim tok = F.SignIn(user)
        ' A tokened argument is the sign-in prefix followed by the real value, as in Works. The
        ' login drawing is the same zigzag moved 7 px right. At x up to 137 it still fits the 160
        ' px canvas.
        Assert.True(F.Call("Save_User_Signature", New With {.Signature = Rows1.Drawing(0, 0), .User = tok & user}))
        Dim info = F.Call("Login_User_Signature", New With {.Signature = Rows1.Drawing(0, 7), .Fontra = tok & user})
        Assert.True(info("Login"))
        Assert.Equal(user, info("UserName"))
        Assert.True(Rows1.Works(F, Rows1.Prefix(info)))
    End Sub

    <Fact>
    Public Sub Job06_RecipientConfirmsShift()
        Dim user = Rows1.NewName("rc")
        Dim tok = F.SignIn(user)
        Dim client = Rows1.AddRecipient(F)
        F.Sql("UPDATE Recipients SET PinCode = '4821' WHERE AccountNo = @p0", client)
        Dim shift = Rows1.AddShift(F, user.ToUpper, client, Rows1.Today, "10:00", 12)
        ' Recipient calls carry the recipient's account code after the prefix, and the PIN must
        ' equal the one just written to Recipients.
        Assert.True(F.Call("Login_Receipient_Pin", New With {.Pin = "4821", .AccountNo = tok & client}))
        Assert.True(F.Call("Save_Receipient_Signature", New With {.Signature = Rows1.Drawing(1, 0), .AccountNo = tok & client}))
        ' The confirming loop is moved 9 px right of the saved one, and RecordNo names the shift
        ' whose Roster row must get the signature.
        Assert.True(F.Call("Login_Receipient_Signature", New With {.Signature = Rows1.Drawing(1, 9), .AccountNo = tok & client, .RecordNo = CStr(shift)}))
        ' Exactly one row, this shift's own, must now have a Recipient_Signature.
        Assert.Equal(1, CInt(F.Sql("SELECT COUNT(*) FROM Roster WHERE RecordNo = @p0 AND Recipient_Signature IS NOT NULL", shift)))
    End Sub

    <Fact>
    Public Sub Job07_SessionAndApplicationCounters()
        Dim cookies As New CookieContainer
        ' Both calls share one CookieContainer, so they share one session. A fresh session counts
        ' 1, then 2.
        Assert.Equal(1, CInt(F.Call("IncrementSessionCounterX", Rows1.None, cookies)))
        Assert.Equal(2, CInt(F.Call("IncrementSessionCounterX", Rows1.None, cookies)))

        Dim a = Rows1.NewName("ca"), b = Rows1.NewName("cb")
        F.SignIn(a)
        F.SignIn(b)
        ' Other tests share the service and sign in too, so the application counter is only known
        ' to be at least 2. The decrements are checked relative to it, one less each call.
        Dim online = CInt(F.Call("Login_User", New With {.User = b, .Password = "pass"})("Connected_Users"))
        Assert.True(online >= 2)
        Assert.Equal(online - 1, CInt(F.Call("DecrementSessionCounter", Rows1.None)))
        Assert.Equal(online - 2, CInt(F.Call("DecrementSessionCounter", Rows1.None)))
    End Sub

    <Fact>
    Public Sub Job08_Settings()
        Dim user = Rows1.NewName("set")
        Dim tok = F.SignIn(user)
        Dim s = F.Call("getUser_Settings", New With {.UserName = tok & user})
        Assert.Equal(user.ToUpper, s("StaffCode"))
        ' These are the defaults expected for a user with no settings of their own: 30 for the
        ' future limit.
        Assert.Equal("30", s("MobileFutureLimit"))
        ' Only the prefix matters here; the "x" after it is an arbitrary value.
        Dim mail = F.Call("GetEmailSettings", New With {.Fontra = tok & "x"})
        ' The mail settings must match the first Registration row, whatever that row holds.
        Assert.Equal(F.Sql("SELECT TOP 1 SMTPServer FROM Registration"), mail("SMTPServer"))
        Assert.Equal(F.Sql("SELECT TOP 1 IMEmailAddress FROM Registration"), mail("FromEmail"))
        Assert.Equal("465", mail("SMTP_Port"))
    End Sub

    <Fact>
    Public Sub Job09_Rosters()
        Dim user = Rows1.NewName("ro"), staff = user.ToUpper
        Dim tok = Rows1.Worker(F, user)
        Dim client = Rows1.AddRecipient(F)
        ' Durations are counted in 5-minute blocks, so 18 blocks is 90 minutes. BlockNo comes from
        ' the start time: 09:00 is 540 minutes, and 540/5 gives the 108 checked below.
        Dim shift = Rows1.AddShift(F, staff, client, Rows1.Today, "09:00", 18)
        Dim second = Rows1.AddShift(F, staff, client, Rows1.Today, "15:00", 6)
        ' This picks the one row for this shift by its RecordNo as a string, so rows left by other
        ' tests do not matter. Single throws if the shift is missing or listed twice.
        Dim mine = Function(list As Object) CType(list, Object()).Single(Function(r) r("RecordNo") = CStr(shift))

        Dim r1 = mine(F.Call("getTimeSheets", New With {.client_code = tok & staff, .client = False}))
        Assert.Equal(client, r1("Client_code"))
        Assert.Equal("18", r1("Duration"))
        Assert.Equal("108", r1("blockNo"))
        ' With client True the same call lists shifts by recipient code, and it must name the
        ' worker as carer.
        Dim r2 = mine(F.Call("getTimeSheets", New With {.client_code = tok & client, .client = True}))
        Assert.Equal(staff, r2("Carer_code"))

        Dim r3 = mine(F.Call("getMonth_Rosters", New With {.client_code = tok & staff, .MonthNo = Date.Today.Month, .YearNo = Date.Today.Year, .client = False}))
        Assert.Equal(Rows1.Today, r3("Roster_Date"))
        Assert.Equal("09:00", r3("Start_Time"))
        ' PersonId is the "U"+code UniqueID from AddRecipient. TA_LOGINMODE 2 comes from the
        ' ItemTypes row made in Basics, and RosterType "2" is the [Type] that AddShift writes.
        Assert.Equal("U" & client, r3("PersonId"))
        Assert.Equal("0", r3("Started"))
        Assert.Equal("2", r3("TA_LOGINMODE"))
        Assert.Equal("2", r3("Group_Recipients")(0)("RosterType"))

        Dim r4 = mine(F.Call("getRoster_Datewise", New With {.Client_code = tok & staff, .rosterDate = Rows1.Today, .client = False, .MobileFutureLimit = "30"}))
        Assert.Equal(client, r4("Client_code"))
        Assert.Equal(Rows1.Service, r4("ServiceType"))
        Assert.Equal("2", r4("TA_LOGINMODE"))
        Dim r5 = mine(F.Call("get_Date_Rosters", New With {.Roster_Date = tok & Rows1.Today, .client = False}))
        Assert.Equal(client, r5("Client_code"))

        Dim d = Date.Today
        ' The roster date comes back as day/month/year with no leading zeros, unlike the padded
        ' yyyy/MM/dd that the tests send.
        Assert.Equal(d.Day & "/" & d.Month & "/" & d.Year, F.Call("getRosterDate", New With {.client_code = tok & staff, .client = False}))
        ' getRoster answers with a JSON string, not an object, so it is parsed into a dictionary
        ' before its fields are read.
        Dim one = New JavaScriptSerializer().DeserializeObject(CStr(F.Call("getRoster", New With {.Recordno = tok & shift})))
        Assert.Equal(client, one("Client_code"))
        Assert.Equal("09:00", one("Start_Time"))
        Dim jobs = CType(F.Call("getJobs_Data", New With {.Carer_code = tok & staff}), Object())
        ' Both of today's shifts are listed. They are sorted here so the service's order does not
        ' matter, and either row carries the same client and staff codes.
        Assert.Equal({"09:00", "15:00"}, jobs.Select(Function(j) CStr(j("Start_Time"))).OrderBy(Function(s) s))
        Dim job = jobs(0)
        Assert.Equal(client, job("Client_Code"))
        Assert.Equal("U" & client, job("ClientUID"))
        Assert.Equal("S" & staff, job("StaffUID"))
    End Sub

    <Fact>
    Public Sub Job10_Bookings()
        Dim user = Rows1.NewName("bk"), staff = user.ToUpper, branch = "B" & staff
        Dim tok = F.SignIn(user)
        ' The worker's department and the recipient's branch are set to the same code, so the open
        ' shift belongs to the worker's branch.
        F.Sql("UPDATE Staff SET stf_department = @p0 WHERE AccountNo = @p1", branch, staff)
        Dim client = Rows1.AddRecipient(F, branch)
        ' A Carer Code of "BOOKED" marks a shift still open to be taken.
        Dim shift = Rows1.AddShift(F, "BOOKED", client, Rows1.Today, "15:00", 6)
        Dim list = CType(F.Call("getBookingRosters", New With {.AccountNo = tok & staff, .username = user, .RecordNo = "0"}), Object())
        Assert.Equal(CStr(shift), list.Single()("RecordNo"))
        Assert.Equal(client, list.Single()("Client_code"))
        Assert.Equal("2", list.Single()("TA_LOGINMODE"))

        Assert.True(F.Call("Accept_Booking", New With {.StaffCode = tok & staff, .RecordNo = CStr(shift)}))
        ' Accepting writes the worker's code over "BOOKED" on the Roster row.
        Assert.Equal(staff, F.Sql("SELECT [Carer Code] FROM Roster WHERE RecordNo = @p0", shift))
        ' A booking already taken, or one of another branch, is not given to the worker.
        Assert.False(F.Call("Accept_Booking", New With {.StaffCode = tok & staff, .RecordNo = CStr(shift)}))
        ' The recipient's branch differs from the worker's department, so this booking must be
        ' refused and keep "BOOKED".
        Dim elsewhere = Rows1.AddShift(F, "BOOKED", Rows1.AddRecipient(F, "OTHER" & branch), Rows1.Today, "16:00", 6)
        Assert.False(F.Call("Accept_Booking", New With {.StaffCode = tok & staff, .RecordNo = CStr(elsewhere)}))
        Assert.Equal("BOOKED", F.Sql("SELECT [Carer Code] FROM Roster WHERE RecordNo = @p0", elsewhere))
        ' Once one booking is taken and the other belongs to another branch, nothing is left for
        ' this worker.
        Assert.Empty(CType(F.Call("getBookingRosters", New With {.AccountNo = tok & staff, .username = user, .RecordNo = "0"}), Object()))
    End Sub

    <Fact>
    Public Sub Job11_ShiftAttendance()
        Dim user = Rows1.NewName("at"), staff = user.ToUpper
        Dim tok = Rows1.Worker(F, user)
        Dim client = Rows1.AddRecipient(F)
        Dim a = Rows1.AddShift(F, staff, client, Rows1.Today, "09:00", 12)
        Dim b = Rows1.AddShift(F, staff, client, Rows1.Today, "13:00", 18)
        ' The helper builds today's date at a given time in the same yyyy/MM/dd HH:mm form used
        ' for timeStamp. Logged reads one column of a job's tracker row, and the column names come
        ' only from this test.
        Dim at = Function(t As String) Date.ParseExact(Rows1.Today & " " & t, "yyyy/MM/dd HH:mm", CultureInfo.InvariantCulture)
        Dim status = Function(job As Integer) F.Call("Job_status", New With {.Recordno = tok & job})
        Dim logged = Function(column As String, job As Integer) F.Sql("SELECT " & column & " FROM eziTracker_Log WHERE JobNo = @p0", job)

        Assert.Equal("JOB NOT STARTED", status(a))
        ' The explicit 09:02 timeStamp, not the call's own time, must become the log's start time.
        Assert.True(F.Call("StartJob", New With {.Recordno = tok & a, .cancel = False, .timeStamp = Rows1.Today & " 09:02", .Latitude = "-33.8", .Longitude = "151.2", .Location = "Home"}))
        Assert.Equal("JOB STARTED", status(a))
        Assert.Equal(at("09:02"), logged("[DateTime]", a))
        ' Asked about the started job itself, the service answers "1". Asked about any other job
        ' of the worker, it answers with the started job's RecordNo.
        Assert.Equal("1", F.Call("Job_Already_Started", New With {.Recordno = tok & a}))
        Assert.Equal(CStr(a), F.Call("Job_Already_Started", New With {.Recordno = tok & b}))

        Assert.True(F.Call("EndJob", New With {.Recordno = tok & a, .cancel = False, .Latitude = "-33.8", .Longitude = "151.2", .Location = "Home", .timeStamp = Rows1.Today & " 10:02"}))
        Assert.Equal("JOB COMPLETED", status(a))
        Assert.Equal(at("10:02"), logged("LODateTime", a))
        ' From 09:02 to 10:02 is 1.0 hour, compared to 3 decimal places.
        Assert.Equal(1.0, CDbl(logged("WorkDuration", a)), 3)

        ' AcceptTimes takes "start,end" and completes shift b even though it was never started.
        ' 13:00 to 14:30 gives 1.5 hours.
        Assert.True(F.Call("AcceptTimes", New With {.Recordno = tok & b, .Time_String = "13:00,14:30"}))
        Assert.Equal("JOB COMPLETED", status(b))
        Assert.Equal(at("14:30"), logged("LODateTime", b))
        Assert.Equal(1.5, CDbl(logged("WorkDuration", b)), 3)
        ' Accepted times on a started shift dated after the 12th of its month.
        Dim late = New Date(Date.Today.Year, Date.Today.Month, 18).ToString("yyyy/MM/dd", CultureInfo.InvariantCulture)
        Dim c = Rows1.AddShift(F, staff, client, late, "16:00", 12)
        Assert.True(F.Call("StartJob", New With {.Recordno = tok & c, .cancel = False, .timeStamp = late & " 16:01", .Latitude = "-33.8", .Longitude = "151.2", .Location = "Home"}))
        ' The finish time 17:15 is logged as given. The check below expects a WorkDuration of 1.0
        ' for this shift, not the 1.25 hours between 16:00 and 17:15.
        Assert.True(F.Call("AcceptTimes", New With {.Recordno = tok & c, .Time_String = "16:00,17:15"}))
        Assert.Equal(Date.ParseExact(late & " 17:15", "yyyy/MM/dd HH:mm", CultureInfo.InvariantCulture), logged("LODateTime", c))
        Assert.Equal(1.0, CDbl(logged("WorkDuration", c)), 3)

        ' A sleepover: 22:00 to midnight, then the next day's 00:00 shift up to the time given. (Dictionaries
        ' where VB would give an anonymous type the spelling of an earlier one differing only in case.)
        Dim tomorrow = Date.Today.AddDays(1).ToString("yyyy/MM/dd", CultureInfo.InvariantCulture)
        ' 24 blocks from 22:00 runs to midnight. The morning shift's 84 blocks run 7 hours, to
        ' 07:00.
        Dim night = Rows1.AddShift(F, staff, client, Rows1.Today, "22:00", 24)
        Dim morning = Rows1.AddShift(F, staff, client, tomorrow, "00:00", 84)
        Assert.True(F.Call("Process_SleepOver_Jobs", New Dictionary(Of String, Object) From {{"Recordno", tok & night}, {"cancel", False}, {"timeStamp", tomorrow & " 07:00"}, {"latitude", "-33.8"}, {"longitude", "151.2"}, {"location", "Home"}}))
        Assert.Equal("JOB COMPLETED", status(night))
        Assert.Equal(at("22:00"), logged("[DateTime]", night))
        ' The night shift's finish is midnight of tomorrow, whatever time the timeStamp gives.
        Assert.Equal(Date.Today.AddDays(1), logged("LODateTime", night))
        Assert.Equal("JOB COMPLETED", status(morning))
        ' The morning shift's finish is the 07:00 taken from the timeStamp.
        Assert.Equal(Date.Today.AddDays(1).AddHours(7), logged("LODateTime", morning))
    End Sub

    <Fact>
    Public Sub Job12_GroupShifts()
        ' Hall becomes the ServiceSetting of the group rows, unique to this run, so the counts
        ' below see only this test's rows.
        Dim user = Rows1.NewName("gr"), staff = user.ToUpper, hall = "HALL" & staff
        Dim tok = F.SignIn(user)
        Dim c1 = Rows1.AddRecipient(F), c2 = Rows1.AddRecipient(F)
        ' Only c1 gets an active service, so only c1 must appear among the program recipients.
        F.Sql("INSERT INTO ServiceOverview (PersonID, ServiceProgram, [Service Type], ServiceStatus) VALUES (@p0, @p1, @p2, 'Active')", "U" & c1, Rows1.Program, Rows1.Service)
        Dim p = CType(F.Call("getProgram_Recipients", New With {.StaffCode = tok & staff, .MobileFutureLimit = "30"}), Object()).Single(Function(r) r("AccountNo") = c1)
        Assert.Equal("U" & c1, p("PersonId"))
        Assert.Equal(Rows1.Program, p("Program"))
        ' ClientName joins FirstName and surname, and AddRecipient stores the code as the surname.
        Assert.Equal("Ann " & c1, p("ClientName"))

        ' The group shift has the worker as carer and "!MULTIPLE" as client, and it carries a
        ' transport row for the attendees to copy.
        Dim group = Rows1.AddShift(F, staff, "!MULTIPLE", Rows1.Today, "10:00", 24, hall)
        F.Sql("INSERT INTO TransportDetail (RosterID, PickUpAddress1, DropOffAddress1) VALUES (@p0, '1 Pick St', '2 Drop St')", group)
        ' Attendees are given as a comma-separated list. The returned id must be the highest
        ' RecordNo under this setting, which is newer than the group shift itself.
        Dim id = CInt(F.Call("Add_Attendee", New With {.RecordNo = tok & group, .AccountNo = c1 & "," & c2}))
        Assert.Equal(id, CInt(F.Sql("SELECT MAX(RecordNo) FROM Roster WHERE ServiceSetting = @p0", hall)))
        ' One audit row is expected for each attendee, so two here.
        Assert.Equal(2, CInt(F.Sql("SELECT COUNT(*) FROM Audit WHERE ActionOn = @p0", "New Attendees added with group shift " & group)))
        ' Both attendee rows are expected with "!MULTIPLE" as carer code, the attendee as client,
        ' the group's 10:00 start and a copy of its pickup address.
        Assert.Equal(2, CInt(F.Sql("SELECT COUNT(*) FROM Roster r JOIN TransportDetail t ON t.RosterID = r.RecordNo WHERE r.ServiceSetting = @p0 AND r.[Carer Code] = '!MULTIPLE' AND r.[Client Code] IN (@p1, @p2) AND r.[Start Time] = '10:00' AND t.PickUpAddress1 = '1 Pick St'", hall, c1, c2)))

        Dim ride = Rows1.AddShift(F, staff, c2, Rows1.Today, "08:00", 6)
        F.Sql("INSERT INTO TransportDetail (RosterID, PickUpAddress1, DropOffAddress1, VehicleCode) VALUES (@p0, '3 Home Rd', '4 Centre Rd', 'BUS1')", ride)
        Dim t1 = CType(F.Call("getTransport_Detail", New Dictionary(Of String, Object) From {{"Carer_Code", tok & staff}}), Object()).Single(Function(r) r("RecordNo") = CStr(ride))
        Assert.Equal("3 Home Rd", t1("PickUpAddress1"))
        Assert.Equal("BUS1", t1("VehicleCode"))
        Assert.Equal(c2, t1("Client_Code"))
    End Sub
End Class

''' <summary>The rows that the tests of jobs 1 to 12 put in; codes are new for each call.</summary>
Friend Module Rows1
    ''' <summary>
    ''' This is the argument set for calls that take no parameters. It is one shared instance, so it
    ''' must stay empty.
    ''' </summary>
    Public ReadOnly None As New Dictionary(Of String, Object)
    ''' <summary>
    ''' Today uses the invariant yyyy/MM/dd form that AddShift parses and that the tests join with "
    ''' HH:mm" times.
    ''' </summary>
    Public ReadOnly Today As String = Date.Today.ToString("yyyy/MM/dd", CultureInfo.InvariantCulture)
    Public Const Service As String = "T1 SERVICE", Program As String = "T1 PROGRAM"
    Private ReadOnly Rnd As New Random

    Public Function NewName(kind As String) As String
        ' The result is "t1", then kind, then 8 hex characters. NewName("pw") gives 12 characters,
        ' and new names keep repeated runs from colliding.
        Return "t1" & kind & Guid.NewGuid.ToString("N").Substring(0, 8)
    End Function

    Public Function NewPin() As Integer
        ' The upper bound of Next is exclusive, so a PIN always has 8 digits.
        Return Rnd.Next(10000000, 99999999)
    End Function

    ''' <summary>The activity (time and attendance mode 2) and program the shifts use, put in once.</summary>
    Public Sub Basics(F As ServiceFixture)
        If CInt(F.Sql("SELECT COUNT(*) FROM ItemTypes WHERE Title = @p0", Service)) > 0 Then Return
        F.Sql("INSERT INTO ItemTypes (Title, ProcessClassification, RosterGroup, TA_LOGINMODE) VALUES (@p0, 'OUTPUT', 'GROUPACTIVITY', 2)", Service)
        F.Sql("INSERT INTO HumanResourceTypes (Name, [Group]) VALUES (@p0, 'PROGRAMS')", Program)
    End Sub

    ''' <summary>Signs in a worker whose Staff row has UniqueID "S" + staff code.</summary>
    Public Function Worker(F As ServiceFixture, user As String) As String
        Dim tok = F.SignIn(user)
        ' The UniqueID is "S" plus the upper-cased code, which the tests match in PeopleID,
        ' PersonID and StaffUID.
        F.Sql("UPDATE Staff SET UniqueID = @p0 WHERE AccountNo = @p1", "S" & user.ToUpper, user.ToUpper)
        Return tok
    End Function

    ''' <summary>An active recipient "Ann code" with UniqueID "U" + code; returns the code.</summary>
    Public Function AddRecipient(F As ServiceFixture, Optional branch As String = Nothing) As String
        Dim code = "C" & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper
        ' @p1 fills both AccountNo and the surname. When no branch is given, Nothing is passed as
        ' @p2.
        F.Sql("INSERT INTO Recipients (UniqueID, AccountNo, FirstName, [Surname/Organisation], Active, AdmissionDate, Branch) VALUES (@p0, @p1, 'Ann', @p1, 1, '2020/01/01', @p2)", "U" & code, code, branch)
        Return code
    End Function

    ''' <summary>A shift of Duration 5-minute blocks; returns its RecordNo.</summary>
    Public Function AddShift(F As ServiceFixture, carer As String, client As String, day As String, start As String, duration As Integer, Optional setting As String = Nothing, Optional activity As String = Service) As Integer
        ' The day must be in yyyy/MM/dd form, or ParseExact throws. Its year, month and day are
        ' stored in their own columns.
        Dim d = Date.ParseExact(day, "yyyy/MM/dd", CultureInfo.InvariantCulture), t = TimeSpan.Parse(start)
        ' BlockNo is the start time in 5-minute blocks: 09:00 gives 108 and 13:00 gives 156.
        ' [Type] 2 and [Status] 1 are fixed, and SELECT @@IDENTITY returns the new RecordNo.
        Return CInt(F.Sql("INSERT INTO Roster ([Client Code], [Carer Code], [Service Type], [Service Description], Program, [Date], [Start Time], Duration, BlockNo, YearNo, MonthNo, DayNo, [Type], [Status], ServiceSetting) " &
            "VALUES (@p0, @p1, @p2, 'Care', @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, 2, 1, @p11); SELECT @@IDENTITY",
            client, carer, activity, Program, day, start, duration, CInt(t.TotalMinutes / 5), d.Year, d.Month, d.Day, setting))
    End Function

    ''' <summary>The "User$token$" of a sign-in's answer.</summary>
    Public Function Prefix(info As Object) As String
        ' The first three characters of Security_Token are dropped before it goes between the "$"
        ' marks.
        Return info("UserName") & "$" & CStr(info("Security_Token")).Substring(3) & "$"
    End Function

    ''' <summary>True when a tokened method accepts the prefix.</summary>
    Public Function Works(F As ServiceFixture, tok As String) As Boolean
        ' RecordNo 0 is given after the prefix, and only "JOB NOT STARTED" counts as acceptance.
        ' Any other answer is treated as the prefix being refused.
        Return "JOB NOT STARTED".Equals(F.Call("Job_status", New With {.Recordno = tok & "0"}))
    End Function

    ''' <summary>A signature drawing as PNG: kind 0 a zigzag, 1 a loop; shift moves it right.</summary>
    Public Function Drawing(kind As Integer, shift As Integer) As Byte()
        ' The drawing is a 160x80 white canvas with a 3 px black pen. All four objects are
        ' disposed when the block ends.
        Using bmp As New Bitmap(160, 80), g = Graphics.FromImage(bmp), pen As New Pen(Color.Black, 3), ms As New MemoryStream
            g.Clear(Color.White)
            If kind = 0 Then
                ' The zigzag spans x from 10 to 130, plus shift, with points alternating between y
                ' 60 and y 10.
                g.DrawLines(pen, {New Point(10 + shift, 60), New Point(40 + shift, 10), New Point(70 + shift, 60), New Point(100 + shift, 10), New Point(130 + shift, 60)})
            Else
                ' The loop is an ellipse over a line at y 70, both moved right by shift.
                g.DrawEllipse(pen, 20 + shift, 10, 100, 55)
                g.DrawLine(pen, 20 + shift, 70, 130 + shift, 70)
            End If
            bmp.Save(ms, ImageFormat.Png)
            ' ToArray copies the PNG bytes before the stream is disposed.
            Return ms.ToArray()
        End Using
    End Function
End Module

Imports System.Text

''' <summary>Rows that several tests put in, and the lists the web methods answer.</summary>
Friend Module Data2
    ''' <summary>An active recipient Ann Lee.</summary>
    Public Sub Client(f As ServiceFixture, accountNo As String, personId As String)
        ' Parameters bind by position: @p0 takes personId and @p1 takes accountNo, the reverse of
        ' the argument order, so the row's UniqueID is the person id that the History, address and
        ' phone rows of the tests refer to.
        f.Sql("INSERT INTO Recipients (UniqueID, AccountNo, FirstName, [Surname/Organisation], Active) VALUES (@p0, @p1, 'Ann', 'Lee', 1)", personId, accountNo)
    End Sub

    ''' <summary>
    ''' One argument by its exact name: VB gives anonymous types of one name in any case the same
    ''' spelling, and the service matches names case by case (PersonId, PersonID).
    ''' </summary>
    Public Function Arg(name As String, value As Object) As Dictionary(Of String, Object)
        ' The dictionary holds exactly that one key with the casing given, so the call carries one
        ' argument spelled as written instead of the spelling an anonymous type would settle on.
        Return New Dictionary(Of String, Object) From {{name, value}}
    End Function

    ''' <summary>
    ''' Casts each element of a returned list to a string-keyed dictionary; an element of any other
    ''' type throws InvalidCastException, and an empty list gives an empty result, which
    ''' Assert.Empty and Single rely on.
    ''' </summary>
    Public Function Rows(d As Object) As List(Of Dictionary(Of String, Object))
        Return CType(d, IEnumerable).Cast(Of Dictionary(Of String, Object)).ToList()
    End Function

    ''' <summary>The values of one field of a list of objects, or a list of strings itself.</summary>
    Public Function Texts(d As Object, Optional key As String = Nothing) As List(Of String)
        ' With no key each element itself goes through CStr; with a key each element is indexed
        ' late-bound by that field name, so it must support a string indexer.
        Return CType(d, IEnumerable).Cast(Of Object).Select(Function(r) CStr(If(key Is Nothing, r, r(key)))).ToList()
    End Function
End Module

''' <summary>One test for each of the jobs 13 to 25 of the service, through its web methods.</summary>
<Collection("service")>
Public Class JobTests2
    ''' <summary>
    ''' xUnit hands every class in the "service" collection one shared fixture instance, which is
    ''' why each test names its rows with its own job code (J13, J14 and so on) instead of relying
    ''' on empty tables.
    ''' </summary>
    Private ReadOnly F As ServiceFixture

    Public Sub New(fixture As ServiceFixture)
        F = fixture
    End Sub

    <Fact>
    Public Sub Job13_Recipients()
        ' The value SignIn returns is put in front of the first argument of every web call below
        ' (t & ...); the staff rows this test changes use the upper-case account J13.
        Dim t = F.SignIn("j13")
        Client(F, "J13 CLIENT", "P13")
        F.Sql("UPDATE Recipients SET Notes = 'Key under mat', RECIPIENT_COORDINATOR = 'J13 COORD', Photo = @p0 WHERE AccountNo = 'J13 CLIENT'", New Byte() {1, 2, 3})
        F.Sql("UPDATE Staff SET UniqueID = 'S13' WHERE AccountNo = 'J13'")
        ' These rows link the coordinator to an address: the recipient's coordinator 'J13 COORD'
        ' is a CASE MANAGERS description whose HACCCode is the staff account J13, that staff
        ' member's UniqueID is S13, and S13 owns the <EMAIL> row expected below as
        ' Cordinator_Email.
        F.Sql("INSERT INTO DataDomains (Domain, Description, HACCCode) VALUES ('CASE MANAGERS', 'J13 COORD', 'J13')")
        F.Sql("INSERT INTO PhoneFaxOther (PersonID, [Type], Detail) VALUES ('S13', '<EMAIL>', 'coord13@mail.example')")
        ' Address2 is empty, so the expected Addresses text "1 Main St  Town 2000" carries two
        ' spaces between street and suburb.
        F.Sql("INSERT INTO NamesAndAddresses (PersonID, Address1, Address2, Suburb, Postcode, PrimaryAddress) VALUES ('P13', '1 Main St', '', 'Town', '2000', 1)")
        ' The phone type '<HOME>' is expected back without its angle brackets, joined to the
        ' number as "HOME-555 013".
        F.Sql("INSERT INTO PhoneFaxOther (PersonID, [Type], Detail, PrimaryPhone) VALUES ('P13', '<HOME>', '555 013', 1)")
        ' Born 40 years before tomorrow: 39 until this year's birthday.
        F.Sql("UPDATE Recipients SET DateOfBirth = @p0 WHERE AccountNo = 'J13 CLIENT'", Date.Today.AddDays(1).AddYears(-40))
        F.Sql("INSERT INTO ItemTypes (Title, BillText) VALUES ('J13 CARE', 'Personal care')")
        ' AddShift is given 6 blocks; at 5 minutes a block the shift runs 09:30 to 10:00, the
        ' Job_Timing checked for both roster calls below.
        Dim rec = AddShift(F, "J13", "J13 CLIENT", Today, "09:30", 6, activity:="J13 CARE")

        ' getRecipients answers plain strings rather than rows, so Texts is called without a key.
        Assert.Contains("J13 CLIENT", Texts(F.Call("getRecipients", New With {.Fontra = t & "x", .client = True})))
        ' The staff member's list must hold exactly this one recipient, with Age as the text "39"
        ' from the birth date set above.
        Dim mine = Rows(F.Call("getStaff_Recipient_Detail", New With {.AccountNo = t & "J13", .MobileFutureLimit = "15"})).Single()
        Assert.Equal("J13 CLIENT", mine("AccountNo"))
        Assert.Equal("HOME-555 013", mine("Phone_Numbers"))
        Assert.Equal("39", mine("Age"))
        Dim detail = Rows(F.Call("getRecipient_Detail", Arg("AccountNo", t & "J13 CLIENT"))).Single()
        Assert.Equal("P13", detail("Personid"))
        Assert.Equal("1 Main St  Town 2000", detail("Addresses"))
        Assert.Equal("Key under mat", detail("Notes"))
        Assert.Equal("1 Main St, NSW", detail("Simple_Address"))
        ' getRoster_Recipient answers one object rather than a list, so it is indexed directly,
        ' while getRoster_RecipientAll answers a list whose only row is taken; the loop then
        ' checks both carry the same fields.
        Dim shown = F.Call("getRoster_Recipient", Arg("RecordNo", t & rec))
        Dim all = Rows(F.Call("getRoster_RecipientAll", Arg("StaffCode", t & "J13"))).Single()
        ' RecordNo is compared as text, so the shift number from AddShift goes through CStr.
        Assert.Equal(CStr(rec), all("RecordNo"))
        For Each r In {shown, all}
            Assert.Equal("Ann", r("FirstName"))
            Assert.Equal("Personal care", r("ServiceType"))
            Assert.Equal("09:30 - 10:00", r("Job_Timing"))
            Assert.Equal("coord13@mail.example", r("Cordinator_Email"))
        Next
        Assert.Equal("AQID", F.Call("get_RecipientPhoto", Arg("PersonId", t & "P13")))
    End Sub

    <Fact>
    Public Sub Job14_Notes()
        Dim t = F.SignIn("j14")
        Client(F, "J14 CLIENT", "P14")
        Dim rec = AddShift(F, "J14", "J14 CLIENT", Today, "10:00", 12, activity:="J14 CARE")

        ' One call is expected to write the note both to the shift's roster row and to the
        ' recipient, as the two queries below read it back from each table.
        Assert.True(F.Call("Set_client_Note", New With {.Recordno = t & rec, .Note = "Left door open"}))
        Assert.Equal("Left door open", F.Sql("SELECT Notes FROM Roster WHERE RecordNo = @p0", rec))
        Assert.Equal("Left door open", F.Sql("SELECT Notes FROM Recipients WHERE AccountNo = 'J14 CLIENT'"))
        Assert.True(F.Call("Add_client_Note", New With {.RecipientCode = t & "J14 CLIENT", .PersonId = "P14", .OperatorID = "j14",
            .Note = "Ate well", .Note_Type = "CASENOTE", .WhoCode = "J14 CLIENT"}))
        ' Each of the three readers must return exactly this one case note, whether chosen by
        ' recipient and type, by staff with an empty recipient list, or by staff and a named
        ' recipient.
        For Each notes In {F.Call("getOP_Case_Notes", New With {.RecipientCode = t & "J14 CLIENT", .Note_Type = "CASENOTE"}),
                           F.Call("getOP_Case_NoteAll", New With {.StaffCode = t & "J14", .RecipientsCodes = ""}),
                           F.Call("getOP_Case_NoteSingle", New With {.StaffCode = t & "J14", .RecipientsCodes = "J14 CLIENT"})}
            Dim note = Rows(notes).Single()
            Assert.Equal("Ate well", note("Detail"))
            Assert.Equal("CASENOTE", note("Note_Type"))
            ' Receipient_Code is spelled as the service answers it.
            Assert.Equal("J14 CLIENT", note("Receipient_Code"))
            Assert.Equal("j14", note("Creator"))
        Next
        ' An office note in RTF reads as plain text, with its escaped letters and its tab.
        F.Sql("INSERT INTO History (PersonID, WhoCode, DetailDate, Creator, Detail, ExtraDetail1, PublishToApp) VALUES ('P14', 'J14 CLIENT', getDate(), 'office', @p0, 'OPNOTE', 1)",
              "{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 Ren\'e9e: caf\'e9 visit\tab done}")
        ' Once the office note is added the call returns two rows, so Single picks by Note_Type
        ' instead of taking the only row.
        Dim office = Rows(F.Call("getOP_Case_NoteSingle", New With {.StaffCode = t & "J14", .RecipientsCodes = "J14 CLIENT"})).Single(Function(n) n("Note_Type") = "OPNOTE")
        ' In the RTF source \'e9 stands for é and \tab for a tab, while the font table and control
        ' words drop out, leaving "Renée: café visit", a tab and "done".
        Assert.Equal("Renée: café visit" & vbTab & "done", office("Detail"))
    End Sub

    <Fact>
    Public Sub Job15_Tasks()
        Dim t = F.SignIn("j15")
        Dim rec = AddShift(F, "J15", "J15 CLIENT", Today, "11:00", 6, activity:="J15 CARE")
        ' The INSERT and SELECT @@IDENTITY run as one batch, so the call returns the new task's
        ' identity, which CInt turns into the TaskID of the roster task row.
        Dim task = F.Sql("INSERT INTO DataDomains (Domain, Description) VALUES ('TASK', 'J15 water plants'); SELECT @@IDENTITY")
        F.Sql("INSERT INTO Roster_TaskList (RosterID, TaskID, TaskComplete) VALUES (@p0, @p1, 1)", rec, CInt(task))

        Dim one = Rows(F.Call("getTaskList", Arg("RecordNo", t & rec))).Single()
        Assert.Equal("J15 water plants", one("TaskDetail"))
        ' The task was stored with TaskComplete 1 and is expected back as "U"; the key
        ' TaskCOmplete keeps the service's casing.
        Assert.Equal("U", one("TaskCOmplete"))
        Dim all = Rows(F.Call("getAllTaskList", Arg("carer_code", t & "J15"))).Single()
        Assert.Equal(CStr(rec), all("RosterRecordNo"))
        Assert.Equal("J15 CLIENT", all("client_code"))
    End Sub

    <Fact>
    Public Sub Job16_CheckLists()
        Dim t = F.SignIn("j16")
        ' StaffGroup 'J16 TEAM' matches User2 of the daily checklist item below, tying that item
        ' to this staff member.
        F.Sql("UPDATE Staff SET StaffGroup = 'J16 TEAM' WHERE AccountNo = 'J16'")
        Dim service = F.Sql("INSERT INTO ItemTypes (Title) VALUES ('J16 CARE'); SELECT @@IDENTITY")
        ' The checklist row's PersonID is the new service's identity as text, linking 'J16 gloves
        ' on' to 'J16 CARE'.
        F.Sql("INSERT INTO HumanResources (PersonID, Name, [Group]) VALUES (@p0, 'J16 gloves on', 'CHECKLIST')", CStr(CInt(service)))
        F.Sql("INSERT INTO DataDomains (Domain, Description) VALUES ('CHECKITEMS', 'J16 gloves on')")
        Dim item = F.Sql("INSERT INTO DataDomains (Domain, Description, User1, User2, Embedded) VALUES ('DAILYCHECKLIST', 'J16 no fever', 'Daily Health Check', 'J16 TEAM', 1); SELECT @@IDENTITY")

        Assert.Contains("J16 gloves on", Texts(F.Call("getCheckList", Arg("Fontra", t & "x")), "ItemName"))
        Assert.Contains("J16 no fever", Texts(F.Call("getDailyCheckList", Arg("Fontra", t & "x")), "ListItem"))
        ' Two log rows that must not show in the result: one today by another user, and one
        ' yesterday by J16, its date written as yyyy/MM/dd in the invariant culture.
        F.Sql("INSERT INTO CheckList_Log (UserCode, ListItemID, DateChecked, Timechecked) VALUES ('J16 OTHER', @p0, @p1, '08:00')", CInt(item), Today)
        F.Sql("INSERT INTO CheckList_Log (UserCode, ListItemID, DateChecked, Timechecked) VALUES ('J16', @p0, @p1, '08:00')", CInt(item), Date.Today.AddDays(-1).ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture))
        ' ItemIds takes the item's identity as text; this call adds J16's entry for today.
        Assert.True(F.Call("addCheckList", New With {.StaffCode = t & "J16", .ItemIds = CStr(CInt(item))}))
        ' The staff code is given as "j16" while the log holds "J16", and the single row expected
        ' shows that neither the other user's row nor yesterday's is returned.
        Dim logged = Rows(F.Call("getDailyCheckList_log", Arg("StaffCode", t & "j16"))).Single()
        Assert.Equal("J16 no fever", logged("ListItem"))
        Assert.Equal(Today, logged("DateChecked"))
    End Sub

    <Fact>
    Public Sub Job17_GoalsAndStrategies()
        Dim t = F.SignIn("j17")
        Client(F, "J17 CLIENT", "P17")
        AddShift(F, "J17", "J17 CLIENT", Today, "12:00", 6, activity:="J17 CARE")
        ' Plan data nests by id: the CAREPLAN document's identity is the PersonID of its goal, and
        ' the goal's identity is the PersonID of its strategy, whose User1 lists activities
        ' separated by commas.
        Dim plan = F.Sql("INSERT INTO Documents (PersonID, Title, Created, DocumentGroup, DeletedRecord) VALUES ('P17', 'J17 plan', getDate(), 'CAREPLAN', 0); SELECT @@IDENTITY")
        Dim planGoal = F.Sql("INSERT INTO HumanResources (PersonID, [Type], User1) VALUES (@p0, 'CAREPLANGOALS', 'Walk daily'); SELECT @@IDENTITY", CStr(CInt(plan)))
        F.Sql("INSERT INTO HumanResources (PersonID, [Group], Notes, User1) VALUES (@p0, 'PLANSTRATEGY', 'Walk with carer', 'WALKING,J17 SWIM')", CStr(CInt(planGoal)))
        Dim swim = F.Sql("INSERT INTO ItemTypes (Title) VALUES ('J17 SWIM'); SELECT @@IDENTITY")
        ' A second set of goals hangs off the recipient: a RECIPIENTGOALS row for P17, with its
        ' own strategy keyed by this goal's identity.
        Dim goal = F.Sql("INSERT INTO HumanResources (PersonID, [Group], Name, User1, Notes) VALUES ('P17', 'RECIPIENTGOALS', 'J17 goal', 'Stay independent', 'Cooking'); SELECT @@IDENTITY")
        F.Sql("INSERT INTO HumanResources (PersonID, [Group], Notes, User1) VALUES (@p0, 'PLANSTRATEGY', 'J17 cook with support', 'MEALS')", CStr(CInt(goal)))
        F.Sql("INSERT INTO DataDomains (Domain, Description) VALUES ('GOALOFCARE', 'J17 comfort')")

        Dim p = Rows(F.Call("getGoalPlans", Arg("PersonId", t & "P17"))).Single()
        Assert.Equal("J17 plan", p("Careplan_Name"))
        ' Goals, Strategies and Items are nested lists, read with late-bound indexing.
        Assert.Equal("Walk daily", p("Goals")(0)("GoalName"))
        Assert.Equal("Walk with carer", p("Goals")(0)("Strategies")(0)("StrategyName"))
        Dim items = p("Goals")(0)("Strategies")(0)("Items")
        Assert.Equal({"WALKING", "J17 SWIM"}, Texts(items, "Activity"))
        ' Of the two activities, 'J17 SWIM' is an ItemTypes title and is expected back as that
        ' row's identity, while 'WALKING' has no such row and is expected back as its own text.
        Assert.Equal({"WALKING", CStr(CInt(swim))}, Texts(items, "ItemId"))
        Assert.Contains("J17 comfort", Texts(F.Call("getShiftGoals", Arg("Fontra", t & "x")), "Description"))
        ' Shift_Goal is expected to be the recipient goal's User1 text, paired with the service of
        ' today's shift.
        Dim byService = Rows(F.Call("get_Service_wise_Shift_goals", New With {.CarerCode = t & "J17", .MobileFutureLimit = "15"})).Single()
        Assert.Equal("J17 CLIENT", byService("AccountNo"))
        Assert.Equal("J17 CARE", byService("Service_Type"))
        Assert.Equal("Stay independent", byService("Shift_Goal"))
        Dim shiftGoal = Rows(F.Call("get_Recipient_ShiftGoals", Arg("PersonID", t & "P17"))).Single()
        Assert.Equal("J17 goal", shiftGoal("Name"))
        Assert.Equal("Stay independent", shiftGoal("Goal"))
        Dim recipientGoal = Rows(F.Call("get_Recipient_Goals", Arg("PersonID", t & "P17"))).Single()
        Assert.Equal("Stay independent", recipientGoal("Goal"))
        Assert.Equal("Cooking", recipientGoal("Activity"))
        Dim strategy = Rows(F.Call("get_Recipient_Goals_Strategies", Arg("PersonID", t & "P17"))).Single()
        Assert.Equal("Stay independent", strategy("Name"))
        Assert.Equal("J17 cook with support", strategy("Strategy"))
        Assert.Equal("MEALS", strategy("Activity"))
        Assert.Contains("J17 cook with support", Texts(F.Call("get_Strategies", Arg("Fontra", t & "x")), "Strategy"))
    End Sub

    <Fact>
    Public Sub Job18_Documents()
        Dim t = F.SignIn("j18")
        Client(F, "J18 CLIENT", "P18")
        ' A fresh folder name under the temp path for each run, so an upload never meets a file
        ' left by an earlier run.
        Dim folder = Path.Combine(Path.GetTempPath(), "j18-" & Guid.NewGuid.ToString("N"))
        Dim bytes = Encoding.UTF8.GetBytes("J18 care plan")

        ' UploadFile answers the stored file name and writes the bytes into RecipientDocFolder,
        ' which the next line reads back.
        Assert.Equal("j18.txt", F.Call("UploadFile", New With {.buff = bytes, .fileName = "j18.txt", .RecipientDocFolder = folder, .AccountNo = t & "J18 CLIENT"}))
        Assert.Equal(bytes, File.ReadAllBytes(Path.Combine(folder, "j18.txt")))
        Dim doc = Rows(F.Call("getClientDocuments", New With {.PersonId = t & "P18", .DocumentGroup = ""})).Single()
        Assert.Equal("j18.txt", doc("FileName"))
        Assert.Equal("/WebDocs/j18.txt", doc("NewLocation"))
        ' A group no document carries must give an empty list, while the empty group above returns
        ' the document.
        Assert.Empty(Rows(F.Call("getClientDocuments", New With {.PersonId = t & "P18", .DocumentGroup = "J18 OTHER GROUP"})))
        ' DownloadFile answers the file's bytes as Base64 text.
        Assert.Equal(Convert.ToBase64String(bytes), F.Call("DownloadFile", New With {.fileName = "j18.txt", .RecipientDocFolder = folder}))
        ' Copy_Web_Document places the file where the site serves it as /WebDocs/j18.txt, which
        ' GetPage then fetches as text.
        Assert.Equal("/WebDocs/j18.txt", F.Call("Copy_Web_Document", New With {.PersonID = t & "P18", .Extension = ".txt", .FileName = "j18.txt", .DocPath = folder}))
        Assert.Equal("J18 care plan", F.GetPage("/WebDocs/j18.txt"))
        ' Remove_Web_Document answers the text "True" rather than a Boolean, after which the copy
        ' under src/WebDocs of the fixture root must be gone.
        Assert.Equal("True", F.Call("Remove_Web_Document", New With {.PersonID = t & "P18", .Extension = ".txt", .FileName = "j18.txt"}))
        Assert.False(File.Exists(Path.Combine(F.Root, "src", "WebDocs", "j18.txt")))
        ' A file over 2 MB goes up and comes back over JSON.
        Dim big(2 * 1024 * 1024 + 99) As Byte
        ' VB array bounds are upper bounds, so big holds 2 × 1024 × 1024 + 100 = 2,097,252 bytes;
        ' the fixed seed 18 fills it with the same bytes on every run.
        Call New Random(18).NextBytes(big)
        Assert.Equal("j18.bin", F.Call("UploadFile", New With {.buff = big, .fileName = "j18.bin", .RecipientDocFolder = folder, .AccountNo = t & "J18 CLIENT"}))
        Assert.Equal(Convert.ToBase64String(big), F.Call("DownloadFile", New With {.fileName = "j18.bin", .RecipientDocFolder = folder}))
    End Sub

    <Fact>
    Public Sub Job19_Incidents()
        Dim t = F.SignIn("j19")
        Client(F, "J19 CLIENT", "P19")
        F.Sql("UPDATE Staff SET UniqueID = 'S19' WHERE AccountNo = 'J19'")
        F.Sql("INSERT INTO PhoneFaxOther (PersonID, [Type], Detail) VALUES ('S19', '<EMAIL>', 'j19@mail.example')")
        ' The INCIDENT list names this recipient with 'ALL' for program, activity and location, so
        ' the lookup below with a specific program, service and location is expected to find it.
        F.Sql("INSERT INTO IM_DistributionLists (ListName, Staff, DefaultAssignee, Mandatory, Recipient, Program, Activity, Location) VALUES ('INCIDENT', 'J19 LEAD', 1, 0, 'J19 CLIENT', 'ALL', 'ALL', 'ALL')")

        ' Add_Incident answers the record number of the History note it writes, which the next
        ' line uses to find the RECIMNOTE row.
        Dim note = F.Call("Add_Incident", New With {.PersonId = t & "P19", .Incident_Type = "FALL", .Service = "J19 CARE", .Incident_Severity = "HIGH",
            .Location = "Kitchen", .Note = "J19 slipped on wet floor", .staff = "J19", .OperatorID = "j19", .RecipientCode = "J19 CLIENT",
            .Program = "J19 PROGRAM", .No_Receipient = False, .IncidentSummary = "J19 fall"})
        Assert.Equal("J19 slipped on wet floor", F.Sql("SELECT Detail FROM History WHERE RecordNumber = @p0 AND ExtraDetail1 = 'RECIMNOTE' AND WhoCode = 'J19 CLIENT'", CInt(note)))
        ' The master record is found by person, summary, full text and OPEN status, and its number
        ' feeds the email lookup.
        Dim incident = F.Sql("SELECT RecordNumber FROM IM_Master WHERE PersonId = 'P19' AND ShortDesc = 'J19 fall' AND FullDesc = 'J19 slipped on wet floor' AND Status = 'OPEN'")
        ' The staff code J19 has UniqueID S19, which owns the <EMAIL> row expected here.
        Assert.Equal("j19@mail.example", F.Call("get_Incident_Staff_Emails", Arg("IncidentNo", t & incident)))
        Dim list = Rows(F.Call("get_Incident_DistributionLists", New With {.Recipient = t & "J19 CLIENT", .Program = "J19 PROGRAM", .ServiceType = "J19 CARE", .Location = "Kitchen"})).Single()
        Assert.Equal("J19 LEAD", list("Staff"))
        ' With no recipient, the incident is the staff member's, whose code may hold an apostrophe.
        F.Sql("INSERT INTO Staff (AccountNo, UniqueID) VALUES ('J19 O''NEIL', 'S19Q')")
        ' With No_Receipient true and RecipientCode empty, the master record is expected to take
        ' the staff member's UniqueID S19Q as PersonId, not the P19 passed in.
        F.Call("Add_Incident", New With {.PersonId = t & "P19", .Incident_Type = "FALL", .Service = "J19 CARE", .Incident_Severity = "LOW",
            .Location = "Hall", .Note = "J19 tripped", .staff = "J19 O'NEIL", .OperatorID = "j19", .RecipientCode = "",
            .Program = "J19 PROGRAM", .No_Receipient = True, .IncidentSummary = "J19 staff trip"})
        Assert.Equal("S19Q", F.Sql("SELECT PersonId FROM IM_Master WHERE ShortDesc = 'J19 staff trip'"))
    End Sub

    <Fact>
    Public Sub Job20_Travel()
        Dim t = F.SignIn("j20")
        ' These Staff defaults give the program, activity and pay type of non-chargeable travel
        ' within, and the KMAgainstTravelOnly flag is read back further down.
        F.Sql("UPDATE Staff SET KMAgainstTravelOnly = 1, DefaultNCTravelWithinProgram = 'J20 PROGRAM', DefaultNCTravelWithinActivity = 'J20 KM', DefaultNCTravelWithinPayType = 'J20 KM PAY' WHERE AccountNo = 'J20'")
        Dim rec = AddShift(F, "J20", "J20 CLIENT", Today, "09:30", 6, activity:="J20 CARE")

        ' Add_Travel_Roster answers the RecordNo of the new travel roster row.
        Dim travel = F.Call("Add_Travel_Roster", New With {.RecordNo = t & rec, .distance = "12", .Travel_Type = "TRAVEL WITHIN", .Charge_Type = "Non-Chargeable",
            .StartKm = "100", .EndKM = "112", .Notes = "J20 to the shops", .OwnVehicle = True, .Mobile_Device = "Phone"})
        ' The travel starts when the shift ends (6 blocks of 5 minutes after 09:30).
        Assert.Equal("10:00", F.Sql("SELECT [Start Time] FROM Roster WHERE RecordNo = @p0 AND [Carer Code] = 'J20' AND [Service Type] = 'J20 KM' AND [Service Description] = 'J20 KM PAY' AND [Type] = 9", CInt(travel)))
        Dim info = F.Call("getTravelInfo", Arg("RecordNo", t & travel))
        ' Non-chargeable travel is expected under the client code "!INTERNAL" rather than the
        ' shift's recipient.
        Assert.Equal("!INTERNAL", info("Client_Code"))
        Assert.Equal("12", info("KM"))
        Assert.Equal("J20 to the shops", info("Travel_Note"))
        Assert.True(F.Call("KMAgainstTravelOnly", Arg("Staff_AccountNo", t & "J20")))
        ' Chargeable travel where neither the recipient nor the program names a default activity:
        ' the activity's own alternative for kilometres is taken.
        F.Sql("INSERT INTO ItemTypes (Title, ALT_AppKmWithinActivity) VALUES ('J20 CARE', 'J20 CHG KM')")
        F.Sql("UPDATE Staff SET DefaultCHGTravelWithinPayType = 'J20 CHG PAY' WHERE AccountNo = 'J20'")
        ' The charged row keeps the shift's recipient, takes its Service Type from the activity's
        ' ALT_AppKmWithinActivity and its Service Description from the staff pay type set just
        ' above.
        Dim charged = F.Call("Add_Travel_Roster", New With {.RecordNo = t & rec, .distance = "7", .Travel_Type = "TRAVEL WITHIN", .Charge_Type = "Chargeable",
            .StartKm = "112", .EndKM = "119", .Notes = "J20 charged", .OwnVehicle = True, .Mobile_Device = "Phone"})
        Assert.Equal("J20 CLIENT", F.Sql("SELECT [Client Code] FROM Roster WHERE RecordNo = @p0 AND [Service Type] = 'J20 CHG KM' AND [Service Description] = 'J20 CHG PAY'", CInt(charged)))
    End Sub

    <Fact>
    Public Sub Job21_Alerts()
        Dim t = F.SignIn("j21")
        Client(F, "J21 CLIENT", "P21")
        F.Sql("UPDATE Recipients SET RECIPIENT_COORDINATOR = 'J21 COORD' WHERE AccountNo = 'J21 CLIENT'")
        F.Sql("UPDATE Staff SET UniqueID = 'S21' WHERE AccountNo = 'J21'")
        ' As in the recipient test, the coordinator 'J21 COORD' leads through HACCCode J21 to
        ' staff S21, whose <EMAIL> row the mail must reach.
        F.Sql("INSERT INTO DataDomains (Domain, Description, HACCCode) VALUES ('CASE MANAGERS', 'J21 COORD', 'J21')")
        F.Sql("INSERT INTO PhoneFaxOther (PersonID, [Type], Detail) VALUES ('S21', '<EMAIL>', 'coord21@mail.example')")
        ' Two operator notes for S21, one now and one a day older; only the newer is expected in
        ' the mail.
        F.Sql("INSERT INTO History (PersonID, DetailDate, Detail, PrivateFlag, DeletedRecord, ExtraDetail1) VALUES ('S21', getDate(), 'J21 please call the family', 0, 0, 'OPNOTE')")
        F.Sql("INSERT INTO History (PersonID, DetailDate, Detail, PrivateFlag, DeletedRecord, ExtraDetail1) VALUES ('S21', dateAdd(day, -1, getDate()), 'J21 older note', 0, 0, 'OPNOTE')")
        ' The message names the recipient's UniqueID P21 and the staff UniqueID S21, so both the
        ' recipient and the staff readers below are expected to return it.
        F.Sql("INSERT INTO messages ([Type], Recipient, StaffID, [Message Content], [Sent], Acknowledged) VALUES ('ALERT', 'P21', 'S21', 'J21 gate is locked', getDate(), getDate())")
        ' A RECIPTYPE row with MobileAlert 1 is expected back as an alert group, its Name
        ' appearing both as Group and as Notes.
        F.Sql("INSERT INTO HumanResources (PersonID, [Type], Name, MobileAlert) VALUES ('P21', 'RECIPTYPE', 'J21 FALLS RISK', 1)")

        Assert.Equal("J21 gate is locked", Rows(F.Call("getAlert_Messages", New With {.Recipient = t & "J21 CLIENT", .roster_date = Today})).Single()("Message_Content"))
        Assert.Equal("J21 gate is locked", Rows(F.Call("getStaffAlert_Messages", New With {.Staff = t & "J21", .roster_date = Today})).Single()("Message_Content"))
        Dim group = Rows(F.Call("getAlertGroups", Arg("PersonID", t & "P21"))).Single()
        Assert.Equal("J21 FALLS RISK", group("Group"))
        Assert.Equal("J21 FALLS RISK", group("Notes"))
        Assert.Contains("J21 FALLS RISK", Texts(F.Call("getAllAlertGroups", Arg("Fontra", t & "x")), "Group"))

        Assert.True(F.Call("SendEmail_Alerts", New With {.Recipient = t & "J21 CLIENT", .s_StaffCode = "J21", .operatorid = "j21"}))
        Dim mail = ""
        ' The loop lets the mail reach the log after the call returns: the log is read up to 20
        ' times, 500 ms apart (about 10 seconds), and the last text read is asserted whether or
        ' not the note appeared.
        For i = 1 To 20
            mail = File.ReadAllText(Path.Combine(F.Root, ".run", "smtp.log"))
            If mail.Contains("J21 please call the family") Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.Contains("J21 please call the family", mail)
        Assert.Contains("coord21@mail.example", mail)
        Assert.Contains("Note created for client J21 CLIENT", mail)
        Assert.DoesNotContain("J21 older note", mail)
    End Sub

    <Fact>
    Public Sub Job22_DevicesAndReminders()
        Dim t = F.SignIn("j22")
        Assert.True(F.Call("Register_Device", New With {.StaffCode = t & "J22", .DeviceToken = "j22-device", .DeviceName = "Pixel", .DeviceType = "Android"}))
        Assert.Equal("J22", F.Sql("SELECT StaffCode FROM MTA_Devices WHERE DeviceToken = 'j22-device'"))
        ' The notification queues a reminder whose Detail holds the message body.
        Assert.True(F.Call("Pushups_Notification", New With {.StaffCode = t & "J22", .Message_Title = "Shift", .Message_Body = "J22 starts at nine"}))
        Assert.Contains("J22 starts at nine", CStr(Rows(F.Call("getDevice_Reminders", Arg("UserID", t & "J22"))).Single()("Detail")))

        ' The 30-second timer makes the queued reminder active; the device gets it once.
        Dim active As List(Of Dictionary(Of String, Object))
        ' Polls every 3 seconds for at most 75 seconds, longer than two 30-second timer periods;
        ' on timeout active holds the last, possibly empty, answer and Single then fails.
        Dim until = DateTime.Now.AddSeconds(75)
        Do
            active = Rows(F.Call("getDevice_Active_Reminders", Arg("UserID", t & "J22")))
            If active.Count > 0 OrElse DateTime.Now > until Then Exit Do
            Threading.Thread.Sleep(3000)
        Loop
        Assert.Contains("J22 starts at nine", CStr(active.Single()("Detail")))
        ' A second read right after must be empty: the active reminder is handed out only once.
        Assert.Empty(Rows(F.Call("getDevice_Active_Reminders", Arg("UserID", t & "J22"))))
    End Sub

    <Fact>
    Public Sub Job23_LeaveAvailabilityHours()
        Dim t = F.SignIn("j23")
        F.Sql("UPDATE Staff SET UniqueID = 'S23' WHERE AccountNo = 'J23'")
        ' 18 blocks from 09:00 make a 90-minute shift, 09:00 to 10:30.
        Dim rec = AddShift(F, "J23", "J23 CLIENT", Today, "09:00", 18, activity:="J23 CARE")
        F.Sql("UPDATE Roster SET KM = 12 WHERE RecordNo = @p0", rec)

        ' Add_LeaveEntry answers the record number of the LEAVEAPP row, which belongs to the staff
        ' UniqueID S23.
        Dim leave = F.Call("Add_LeaveEntry", New With {.StaffCode = t & "J23", .Leave_Type = "ANNUAL", .Start_Date = "2027/01/04", .End_Date = "2027/01/08", .Note = "J23 holiday", .Address1 = "Beach"})
        Assert.Equal("S23", F.Sql("SELECT PersonID FROM HumanResources WHERE RecordNumber = @p0 AND [Type] = 'LEAVEAPP' AND Name = 'ANNUAL' AND Notes = 'J23 holiday'", CInt(leave)))
        Dim away = F.Call("Add_Roster_Availability", New With {.Carer_Code = t & "J23", .Roster_Date = Today, .Start_Time = "13:00", .End_Time = "15:00", .Note = "J23 dentist",
            .Cycle = "", .Week_Days = "", .Mobile_Device = "Phone", .SleepOver = False, .OverWrite_Existing_Availability = True})
        ' BlockNo and Duration count 5-minute blocks: 13:00 is 13 × 60 / 5 = 156, and 13:00 to
        ' 15:00 is 120 / 5 = 24.
        Assert.Equal("13:00", F.Sql("SELECT [Start Time] FROM Roster WHERE RecordNo = @p0 AND [Carer Code] = 'J23' AND [Service Type] = 'UNAVAILABLE' AND BlockNo = 156 AND Duration = 24", CInt(away)))
        ' The unavailability is not paid: 18 blocks of 5 minutes are 1.5 hours.
        Dim paid = Rows(F.Call("get_Paid_Hours", New With {.AccountNo = t & "J23", .Roster_Date = Today})).Single()
        ' Values come back as text: the hours as "1.5" and the 12 km set on the shift as "12".
        Assert.Equal("1.5", paid("Daily_Paid_Hours"))
        Assert.Equal("12", paid("Daily_Paid_KM"))
    End Sub

    <Fact>
    Public Sub Job24_StatementsFromTheApp()
        Dim t = F.SignIn("j24")
        ' The Description is stored in lower case, so the upper-case answer below shows the
        ' service's own conversion.
        F.Sql("INSERT INTO DataDomains (Domain, Description) VALUES ('J24DOMAIN', 'j24 first')")

        ' %% separates statements.
        Assert.True(F.Call("Make_update", New With {.command = "UPDATE DataDomains SET Note = 'J24 set' WHERE Domain = 'J24DOMAIN'%%UPDATE DataDomains SET HACCCode = 'J24' WHERE Domain = 'J24DOMAIN'", .Fontra = t & "x"}))
        ' getValue_public answers the single value of the statement, which can only be "J24 set"
        ' if both statements ran.
        Assert.Equal("J24 set", F.Call("getValue_public", Arg("SqlStmt", t & "SELECT Note FROM DataDomains WHERE HACCCode = 'J24'")))
        Dim domain = Rows(F.Call("GetDomain_with_Criteria", New With {.Criteria = t & "Domain = 'J24DOMAIN'", .b_NoBlank = True, .s_Default = ""})).Single()
        ' The Description stored as 'j24 first' is expected upper-cased.
        Assert.Equal("J24 FIRST", domain("Description"))
    End Sub

    <Fact>
    Public Sub Job25_StartPage()
        ' No sign-in comes first: the start page is fetched directly and must hold the form1
        ' element and a link to TimeSheet.asmx.
        Dim page = F.GetPage("/index.aspx")
        Assert.Contains("id=""form1""", page)
        Assert.Contains("href=""TimeSheet.asmx""", page)
    End Sub
End Class

''' <summary>The rules that jobs 1 to 12 rest on: tokens, credentials, end dates, cancels, placeholder codes.</summary>
<Collection("service")>
Public Class RuleTests1
    ''' <summary>
    ''' The fixture comes from the shared "service" collection, so every test in this class talks to
    ''' one running service and one database. Each test therefore builds its user names with
    ''' Rows1.NewName instead of fixed strings.
    ''' </summary>
    Private ReadOnly F As ServiceFixture

    Public Sub New(fixture As ServiceFixture)
        F = fixture
        ' xunit creates a new instance of the class for every test, so Rows1.Basics runs again
        ' before each test.
        Rows1.Basics(F)
    End Sub

    <Fact>
    Public Sub RejectedOrMalformedToken_AnswersNothingOrFalse()
        Dim user = Rows1.NewName("tk"), staff = user.ToUpper
        Dim tok = F.SignIn(user)
        Dim shift = Rows1.AddShift(F, staff, Rows1.AddRecipient(F), Rows1.Today, "07:00", 6)
        ' Both prefixes are malformed. The first keeps the user and the real token from SignIn but
        ' puts an extra "0" in front of the token. The second has no "$" separators at all. Each
        ' prefix is joined to the value that the method expects to receive.
        For Each bad In {user & "$0" & tok.Split("$"c)(1) & "$", "no token "}
            Assert.Null(F.Call("getUser_Settings", New With {.UserName = bad & user}))
            Assert.Null(F.Call("getTimeSheets", New With {.client_code = bad & staff, .client = False}))
            Assert.Null(F.Call("getRosterDate", New With {.client_code = bad & staff, .client = False}))
            Assert.Null(F.Call("Add_Attendee", New With {.RecordNo = bad & shift, .AccountNo = "X" & staff}))
            Assert.Null(F.Call("Login_User_Signature", New With {.Signature = Rows1.Drawing(0, 0), .Fontra = bad & user}))
            ' StartJob reports a refusal with False, where the methods above answer Nothing.
            Assert.False(F.Call("StartJob", New With {.Recordno = bad & shift, .cancel = False, .timeStamp = "", .Latitude = "", .Longitude = "", .Location = ""}))
        Next
        ' Because all the refused calls wrote nothing, the shift has no tracker log row.
        Assert.Equal(0, CInt(F.Sql("SELECT COUNT(*) FROM eziTracker_Log WHERE JobNo = @p0", shift)))
        Assert.Equal(0, CInt(F.Sql("SELECT COUNT(*) FROM Roster WHERE [Client Code] = @p0", "X" & staff)))
    End Sub

    <Fact>
    Public Sub WrongPasswordPinOrSignature_IsRefused()
        Dim user = Rows1.NewName("wr"), staff = user.ToUpper, pin = Rows1.NewPin()
        Dim tok = Rows1.Worker(F, user)
        F.Sql("UPDATE Staff SET PinCode = @p0 WHERE AccountNo = @p1", pin, staff)
        Assert.False(F.Call("Login_User", New With {.User = user, .Password = "wrong"})("Login"))
        Assert.Equal("Invalid User", F.Call("getToken", New With {.user = user, .pass = "wrong"}))
        Assert.False(F.Call("Login_Staff_PinCode", New With {.PinCode = CStr(pin + 1)})("Login"))

        ' The right PIN, but the worker's only logged shift has ended: no job in progress.
        Dim client = Rows1.AddRecipient(F)
        Dim shift = Rows1.AddShift(F, staff, client, Rows1.Today, "06:00", 6)
        ' The log row gets the same time, getDate(), for both [DateTime] and LODateTime. The
        ' people ID takes the "S" prefix.
        F.Sql("INSERT INTO eziTracker_Log (PeopleID, JobNo, [DateTime], LODateTime) VALUES (@p0, @p1, getDate(), getDate())", "S" & staff, shift)
        Assert.False(F.Call("Login_PinCode_With_Processing_Job", New With {.PinCode = CStr(pin)})("Login"))

        F.Sql("UPDATE Recipients SET PinCode = '1234' WHERE AccountNo = @p0", client)
        ' The stored PIN is 1234 and the one given is 4321, so only the PIN differs. The token and
        ' account are valid.
        Assert.False(F.Call("Login_Receipient_Pin", New With {.Pin = "4321", .AccountNo = tok & client}))

        ' Drawing(0, 0) is saved as the signature and Drawing(1, 0) is then offered at login, so
        ' the two signatures do not match.
        Assert.True(F.Call("Save_User_Signature", New With {.Signature = Rows1.Drawing(0, 0), .User = tok & user}))
        Assert.False(F.Call("Login_User_Signature", New With {.Signature = Rows1.Drawing(1, 0), .Fontra = tok & user})("Login"))
        Assert.True(F.Call("Save_Receipient_Signature", New With {.Signature = Rows1.Drawing(0, 0), .AccountNo = tok & client}))
        Assert.False(F.Call("Login_Receipient_Signature", New With {.Signature = Rows1.Drawing(1, 0), .AccountNo = tok & client, .RecordNo = CStr(shift)}))
        ' A refused recipient signature must not be stored on the shift.
        Assert.Equal(0, CInt(F.Sql("SELECT COUNT(*) FROM Roster WHERE RecordNo = @p0 AND Recipient_Signature IS NOT NULL", shift)))
    End Sub

    <Fact>
    Public Sub UserPastEndDate_CannotSignIn_ButOnItsLastDayCan()
        Dim gone = Rows1.NewName("ex"), last = Rows1.NewName("ld"), pin = Rows1.NewPin()
        F.SignIn(gone)
        F.SignIn(last)
        F.Sql("UPDATE UserInfo SET EndDate = @p0 WHERE Name = @p1", Date.Today.AddDays(-1), gone)
        F.Sql("UPDATE UserInfo SET EndDate = @p0 WHERE Name = @p1", Date.Today, last)
        F.Sql("UPDATE Staff SET PinCode = @p0 WHERE AccountNo = @p1", pin, gone.ToUpper)
        Assert.False(F.Call("Login_User", New With {.User = gone, .Password = "pass"})("Login"))
        Assert.False(F.Call("Login_Staff_PinCode", New With {.PinCode = CStr(pin)})("Login"))
        Assert.True(F.Call("Login_User", New With {.User = last, .Password = "pass"})("Login"))
    End Sub

    <Fact>
    Public Sub Cancel_UndoesTheEndThenTheStart()
        Dim user = Rows1.NewName("cx")
        Dim tok = Rows1.Worker(F, user)
        Dim shift = Rows1.AddShift(F, user.ToUpper, Rows1.AddRecipient(F), Rows1.Today, "11:00", 12)
        ' All calls go to the same shift. Cancel calls pass an empty time, because they undo a
        ' step and do not record one.
        Dim job = Function(method As String, cancel As Boolean, t As String) F.Call(method, New With {.Recordno = tok & shift, .cancel = cancel, .timeStamp = Rows1.Today & " " & t, .Latitude = "", .Longitude = "", .Location = ""})
        Dim status = Function() F.Call("Job_status", New With {.Recordno = tok & shift})
        Assert.True(job("StartJob", False, "11:00"))
        Assert.True(job("EndJob", False, "12:00"))
        Assert.Equal("JOB COMPLETED", status())

        ' Cancels apply in reverse order. Cancelling the end moves the job back to started and
        ' clears WorkDuration, and only after that is the start cancelled.
        Assert.True(job("EndJob", True, ""))
        Assert.Equal("JOB STARTED", status())
        Assert.IsType(Of DBNull)(F.Sql("SELECT WorkDuration FROM eziTracker_Log WHERE JobNo = @p0", shift))
        Assert.True(job("StartJob", True, ""))
        Assert.Equal("JOB NOT STARTED", status())
        ' After both cancels, the roster flag is false again.
        Assert.False(CBool(F.Sql("SELECT ROS_PANZTEL_UPDATED FROM Roster WHERE RecordNo = @p0", shift)))
    End Sub

    <Fact>
    Public Sub PlaceholderClientCodes_ShowAsAdminOrTheSetting()
        Dim user = Rows1.NewName("ph"), staff = user.ToUpper, hall = "HALL" & staff
        Dim tok = Rows1.Worker(F, user)
        For Each code In {"!INTERNAL", "!MULTIPLE"}
            ' The placeholder recipients are added only when missing, because the database is
            ' shared by every test in the collection.
            If CInt(F.Sql("SELECT COUNT(*) FROM Recipients WHERE AccountNo = @p0", code)) = 0 Then F.Sql("INSERT INTO Recipients (AccountNo) VALUES (@p0)", code)
        Next
        Dim admin = Rows1.AddShift(F, staff, "!INTERNAL", Rows1.Today, "07:00", 6)
        ' The extra hall argument is what the lists must show as Client_code for a "!MULTIPLE"
        ' shift.
        Dim group = Rows1.AddShift(F, staff, "!MULTIPLE", Rows1.Today, "08:00", 6, hall)
        Dim month = F.Call("getMonth_Rosters", New With {.client_code = tok & staff, .MonthNo = Date.Today.Month, .YearNo = Date.Today.Year, .client = False})
        ' The same four checks run on the datewise, timesheet and month lists.
        For Each list In {F.Call("getRoster_Datewise", New With {.Client_code = tok & staff, .rosterDate = Rows1.Today, .client = False, .MobileFutureLimit = "30"}),
                          F.Call("getTimeSheets", New With {.client_code = tok & staff, .client = False}), month}
            ' JavaScriptSerializer turns a JSON array into Object(), and each row is a dictionary.
            Dim rows = CType(list, Object())
            ' RecordNo comes back as a string, so the record numbers are converted with CStr
            ' before comparing.
            Dim a = rows.First(Function(r) r("RecordNo") = CStr(admin)), g = rows.First(Function(r) r("RecordNo") = CStr(group))
            Assert.Equal("ADMIN", a("Client_code"))
            Assert.Equal("!INTERNAL", a("Actual_Client_Code"))
            Assert.Equal(hall, g("Client_code"))
            Assert.Equal("!MULTIPLE", g("Actual_Client_Code"))
        Next
        ' The month's procedure gives no PersonId for a placeholder: the app gets "0".
        Assert.Equal("0", CType(month, Object()).First(Function(r) r("RecordNo") = CStr(admin))("PersonId"))
    End Sub
End Class

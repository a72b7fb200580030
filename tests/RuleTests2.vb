''' <summary>
''' The rules that jobs 13 to 25 rest on: time blocks and end times, missing documents, and
''' rejected tokens where these methods answer in their own way.
''' </summary>
<Collection("service")>
Public Class RuleTests2
    Private ReadOnly F As ServiceFixture

    Public Sub New(fixture As ServiceFixture)
        F = fixture
    End Sub

    Private Function Unavailable(token As String, day As String, start As String, [end] As String, sleepOver As Boolean) As Object
        Return F.Call("Add_Roster_Availability", New With {.Carer_Code = token, .Roster_Date = day, .Start_Time = start, .End_Time = [end], .Note = "",
            .Cycle = "", .Week_Days = "", .Mobile_Device = "Phone", .SleepOver = sleepOver, .OverWrite_Existing_Availability = True})
    End Function

    Private Function Kept(recordNo As Object) As Boolean
        Return CInt(F.Sql("SELECT COUNT(*) FROM Roster WHERE RecordNo = @p0", CInt(recordNo))) = 1
    End Function

    <Fact>
    Public Sub Rules_TimeBlocksAndEndTimes()
        Dim t = F.SignIn("r2blocks") & "R2BLOCKS"
        ' Times round to the nearest 5-minute block from midnight: 08:13 is block 99, shown as 08:15; 09:02 is block 108.
        Dim morning = Unavailable(t, "2027/02/01", "08:13", "09:02", False)
        Assert.Equal("08:15", F.Sql("SELECT [Start Time] FROM Roster WHERE RecordNo = @p0 AND BlockNo = 99 AND Duration = 9", CInt(morning)))
        ' A sleepover ends at the end time of the next day.
        Dim night = Unavailable(t, "2027/02/02", "22:00", "06:00", True)
        Assert.Equal("22:00", F.Sql("SELECT [Start Time] FROM Roster WHERE RecordNo = @p0 AND BlockNo = 264 AND Duration = 96", CInt(night)))
        ' Otherwise an end before the start is refused.
        Assert.Equal("0", Unavailable(t, "2027/02/03", "10:00", "09:00", False))
        ' A new entry replaces those it overlaps, also one running over midnight from the day before.
        Dim later = Unavailable(t, "2027/02/01", "08:50", "09:30", False)
        Assert.False(Kept(morning))
        Unavailable(t, "2027/02/03", "07:00", "08:00", False)
        Assert.True(Kept(night))
        Unavailable(t, "2027/02/03", "05:00", "07:00", False)
        Assert.False(Kept(night))
        Assert.True(Kept(later))
    End Sub

    <Fact>
    Public Sub Rules_MissingDocument()
        Dim t = F.SignIn("r2docs")
        Assert.Equal("", F.Call("DownloadFile", New With {.fileName = "r2-none.pdf", .RecipientDocFolder = Path.GetTempPath()}))
        Assert.Equal("", F.Call("Copy_Web_Document", New With {.PersonID = t & "P", .Extension = ".pdf", .FileName = "r2-none.pdf", .DocPath = Path.GetTempPath()}))
        Assert.Equal("False", F.Call("Remove_Web_Document", New With {.PersonID = t & "P", .Extension = ".pdf", .FileName = "r2-none.pdf"}))
    End Sub

    <Fact>
    Public Sub Rules_RejectedToken()
        Dim t = F.SignIn("r2token")
        Dim rec = AddShift(F, "R2TOKEN", "R2 CLIENT", Today, "09:00", 6, activity:="R2 CARE")
        ' The database matches the token regardless of case, the service then compares it exactly.
        Assert.Equal("False", F.Call("Add_Travel_Roster", New With {.RecordNo = t.ToUpper() & rec, .distance = "5", .Travel_Type = "TRAVEL WITHIN",
            .Charge_Type = "Non-Chargeable", .StartKm = "0", .EndKM = "5", .Notes = "", .OwnVehicle = True, .Mobile_Device = "Phone"}))
        ' A value without its user and token.
        Assert.Equal("0", Unavailable("R2TOKEN", Today, "10:00", "11:00", False))
        Assert.Equal(1, CInt(F.Sql("SELECT COUNT(*) FROM Roster WHERE [Carer Code] = 'R2TOKEN'")))
    End Sub
End Class

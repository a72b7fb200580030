-- Stored procedures and dbo functions that the service calls.
Create Function [dbo].[Split]( @InputString                  VARCHAR(8000), @Delimiter                    VARCHAR(50))  RETURNS @Items TABLE (  Item   VARCHAR(8000)) AS BEGIN  If @Delimiter = ' '  BEGIN      SET @Delimiter = ','       SET @InputString = REPLACE(@InputString, ' ', @Delimiter)  End       If (@Delimiter Is NULL Or @Delimiter = '')      SET @Delimiter = ','       Declare @Item           VARCHAR(8000)  Declare @ItemList       VARCHAR(8000)  Declare @DelimIndex     INT  Set @ItemList = @InputString  Set @DelimIndex = CHARINDEX(@Delimiter, @ItemList, 0)  While (@DelimIndex != 0)  BEGIN       Set @Item = SUBSTRING(@ItemList, 0, @DelimIndex)       INSERT INTO @Items VALUES (@Item)                   Set @ItemList = SUBSTRING(@ItemList, @DelimIndex+1, LEN(@ItemList)-@DelimIndex)       Set @DelimIndex = CHARINDEX(@Delimiter, @ItemList, 0)  End  If @Item Is Not NULL  BEGIN       Set @Item = @ItemList       INSERT INTO @Items VALUES (@Item)  End   Else INSERT INTO @Items VALUES (@InputString)    Return    End
GO
Create Function [dbo].[RTF2Text](@Rtf NVARCHAR(MAX)) RETURNS NVARCHAR(MAX) AS BEGIN  Declare @Out NVARCHAR(MAX)  Declare @i INT  Declare @Len INT  Declare @c NCHAR(1)  Declare @Word VARCHAR(50)  Declare @Skip INT  Declare @Depth INT  If LEFT(ISNULL(@Rtf, ''), 2) <> '{\' Return @Rtf  Set @Out = ''  Set @i = 1  Set @Len = LEN(@Rtf)  Set @Skip = 0  Set @Depth = 0  While @i <= @Len  BEGIN  Set @c = SUBSTRING(@Rtf, @i, 1)  Set @i = @i + 1   If @c = '{'  BEGIN  Set @Depth = @Depth + 1  If @Skip = 0 And (SUBSTRING(@Rtf, @i, 2) = '\*' Or SUBSTRING(@Rtf, @i, 8) = '\fonttbl' Or SUBSTRING(@Rtf, @i, 9) = '\colortbl' Or SUBSTRING(@Rtf, @i, 11) = '\stylesheet') Set @Skip = @Depth  End   Else If @c = '}'  BEGIN  If @Skip = @Depth Set @Skip = 0  Set @Depth = @Depth - 1  End   Else If @c = '\' And CHARINDEX(SUBSTRING(@Rtf, @i, 1), '\{}') > 0  BEGIN  If @Skip = 0 Set @Out = @Out + SUBSTRING(@Rtf, @i, 1)  Set @i = @i + 1  End   Else If @c = '\' And SUBSTRING(@Rtf, @i, 1) = ''''  BEGIN  If @Skip = 0 Set @Out = @Out + CHAR((CHARINDEX(SUBSTRING(@Rtf, @i + 1, 1), '0123456789abcdef') - 1) * 16 + CHARINDEX(SUBSTRING(@Rtf, @i + 2, 1), '0123456789abcdef') - 1)  Set @i = @i + 3  End   Else If @c = '\'  BEGIN  Set @Word = ''    While @i <= @Len And CHARINDEX(SUBSTRING(@Rtf, @i, 1), 'abcdefghijklmnopqrstuvwxyz') > 0  BEGIN  Set @Word = @Word + SUBSTRING(@Rtf, @i, 1)  Set @i = @i + 1  End    While @i <= @Len And CHARINDEX(SUBSTRING(@Rtf, @i, 1), '-0123456789') > 0  Set @i = @i + 1    If SUBSTRING(@Rtf, @i, 1) = ' ' Set @i = @i + 1    If @Skip = 0 And @Word In ('par', 'line') Set @Out = @Out + CHAR(13) + CHAR(10)  If @Skip = 0 And @Word = 'tab' Set @Out = @Out + CHAR(9)  End   Else If @Skip = 0 And @c Not In (CHAR(13), CHAR(10)) Set @Out = @Out + @c  End  Return LTRIM(RTRIM(@Out)) End
GO
CREATE FUNCTION dbo.getCoordinator_Email (@Code varchar(50), @Type varchar(20)) RETURNS varchar(255)
AS
BEGIN
    -- The coordinator is named by DataDomains.Description; its HACCCode is the coordinator's staff code.
    DECLARE @Coordinator varchar(100)
    IF @Type = 'RECIPIENT'
        SELECT @Coordinator = RECIPIENT_COORDINATOR FROM Recipients WHERE AccountNo = @Code
    ELSE
        SELECT @Coordinator = Coordinator FROM Staff WHERE AccountNo = @Code
    RETURN (SELECT TOP 1 p.Detail FROM DataDomains d INNER JOIN Staff s ON s.AccountNo = d.HACCCode
            INNER JOIN PhoneFaxOther p ON p.PersonID = s.UniqueID
            WHERE d.Description = @Coordinator AND p.[Type] = '<EMAIL>')
END
GO
CREATE FUNCTION dbo.getPrimaryAddress (@AccountNo varchar(50)) RETURNS varchar(max)
AS
BEGIN
    RETURN (SELECT TOP 1 ISNULL(n.Address1, '') + ' ' + ISNULL(n.Suburb, '') + ' ' + ISNULL(n.Postcode, '')
            FROM NamesAndAddresses n INNER JOIN Recipients r ON n.PersonID = r.UniqueID
            WHERE r.AccountNo = @AccountNo ORDER BY n.PrimaryAddress DESC)
END
GO
CREATE FUNCTION dbo.getBillTo (@ClientCode varchar(50), @Activity varchar(100)) RETURNS varchar(100)
AS
BEGIN
    -- The biller of the recipient's service agreement for the activity, else the recipient.
    RETURN ISNULL((SELECT TOP 1 s.ServiceBiller FROM ServiceOverview s INNER JOIN Recipients r ON s.PersonID = r.UniqueID
                   WHERE r.AccountNo = @ClientCode AND s.[Service Type] = @Activity AND ISNULL(s.ServiceBiller, '') <> ''), @ClientCode)
END
GO
Create procedure getMonthRoster2(@CarerCode varchar(Max),@username varchar(Max)) as begin    SELECT RecordNo,[carer code],[client code],servicesetting,[Date],Duration,Program,[Service Type], [Dayno],[Monthno],[YearNo],[blockNo],[Service Description],r.[notes],r.[type],KM ,r.billto as Debtor, isnull(itm.InfoOnly,0) as InfoOnly, isnull(itm.DisplayFeeInApp,0) as DisplayFeeInApp, isnull(itm.DisplayDebtorInApp,0) as DisplayDebtorInApp, isnull(re.ACCOUNTINGIDENTIFIER,'') as ACCOUNTINGIDENTIFIER, isnull(itm.ItemType,'') as ItemType, isnull(itm.minorgroup,'') as minorgroup  , isnull(ht.UserYesNo6,0) as MyOwnCarStatus, isnull(r.Disable_Shift_start_Alarm,0) as Disable_Shift_start_Alarm, isnull(r.Disable_Shift_End_Alarm,0) as Disable_Shift_End_Alarm , isnull(TA_MultiShift,0) as TA_MultiShift, ISNULL(lo.addressline1, '') + ' ' + ISNULL(lo.suburb, '') AS Address, CASE WHEN [start time] = '24:00' THEN '00:00' ELSE  replace([start time],'.',':') end as [start time], case when isnull(r.TA_EXCLUDEGEOLOCATION,'')='' then 0 else r.TA_EXCLUDEGEOLOCATION end as TA_EXCLUDEGEOLOCATION , case when isnull(itm.TA_EXCLUDEGEOLOCATION,'')='' then 0 else itm.TA_EXCLUDEGEOLOCATION end as TA_EXCLUDEGEOLOCATION2, CASE WHEN isnull(itm.appexclude1,'')='' then 0 else itm.appexclude1 end as appexclude1, CASE       WHEN ISNULL(itm.itemtype, '') <> '' THEN itm.itemtype      WHEN ISNULL(itm.billtext, '') <> '' THEN itm.billtext  ELSE itm.title END as MTAServiceType, (r.billqty * r.[unit bill rate]) +  CASE WHEN isnull(ht.GSTRate, 0) = 0 THEN 0  ELSE (r.billqty * r.[unit bill rate]) * (ht.GSTRate/100)  End as Fee, year(ez.lodatetime) as test, case when year(isnull(ez.DateTime, '1900')) = '1900' then 0 else 1 end as started, case when year(isnull(ez.lodatetime, '1900')) = '1900' then 0 else 1 end as completed, isnull(ez.datetime, 0 ) as started1, isnull(ez.lodatetime, 0 ) as completed1,  case        when isnull(r.TAMode,'')='' then               case                      when isnull(itm.TA_LOGINMODE,-1)=-1 then (select top 1 isnull(TMMode,0) from userinfo where name=@username and staffcode=@CarerCode)                     else itm.TA_LOGINMODE end       else r.TAMode  end  as TA_LOGINMODE2 , (SELECT top 1 Name  FROM HumanResources h with (nolock), Recipients rp with (nolock) WHERE  h.[Type] = 'RECIPTYPE' AND ISNULL(MobileAlert , 0) = 1    and h.PersonID=rp.UniqueID and rp.AccountNo=r.[Client Code]  ) AS [Group],  (SELECT  count(distinct h.name)  FROM HumanResources h with (nolock), Recipients rp with (nolock) WHERE  h.[Type] = 'RECIPTYPE' AND ISNULL(MobileAlert , 0) = 1   and h.PersonID=rp.UniqueID and rp.AccountNo=r.[Client Code]  ) as group_alerts, isnull(lo.RunsheetAlerts,'') as RunsheetAlerts, isnull(itm.ExcludeFromAppLogging,0) as ExcludeFromAppLogging, isnull(itm.ForceShiftReport,0) as ForceShiftReport, isnull(r.HasServiceNotes,0) as HasServiceNotes, re.UniqueID as PersonId, isnull(convert(varchar(16),ez.datetime,120),'') as Actual_Start, isnull(convert(varchar(16),ez.lodatetime,120),'') as Actual_End   from Roster r  INNER JOIN Recipients re ON re.accountno = r.[client code]  INNER JOIN itemtypes itm ON itm.Title=r.[Service Type] AND PROCESSCLASSIFICATION IN ('OUTPUT','EVENT')   INNER JOIN HumanResourceTypes ht ON r.[program]=ht.[name] And ht.[GROUP] = 'PROGRAMS'   INNER JOIN UserInfo us ON us.staffcode = r.[carer code]  LEFT JOIN eziTracker_Log ez ON ez.jobno = r.recordno  LEFT JOIN CSTDAOutlets lo ON lo.[name] = r.ServiceSetting  WHERE        [Carer Code] in (@CarerCode)  And abs(datediff(DY,date,getDate()))<= isnull(MobileFutureLimit,10)  AND isnull(itm.appexclude1,0)=0  order by [date] desc,[start time],RecordNo End
GO
Create procedure getBookingRoster(@CarerCode varchar(Max),@username varchar(Max), @RecordNo int =0) as begin  SELECT RecordNo,[carer code],[client code],servicesetting,[Date],Duration,Program,[Service Type],[Dayno],[Monthno],[YearNo],[blockNo],[Service Description],r.[notes],r.[type],KM ,r.billto as Debtor, isnull(itm.InfoOnly,0) as InfoOnly, isnull(itm.DisplayFeeInApp,0) as DisplayFeeInApp, isnull(itm.DisplayDebtorInApp,0) as DisplayDebtorInApp, isnull(itm.ItemType,'') as ItemType, isnull(itm.minorgroup,'') as minorgroup  , isnull(ht.UserYesNo6,0) as MyOwnCarStatus, isnull(r.Disable_Shift_start_Alarm,0) as Disable_Shift_start_Alarm, isnull(r.Disable_Shift_End_Alarm,0) as Disable_Shift_End_Alarm , isnull(TA_MultiShift,0) as TA_MultiShift, ISNULL(lo.addressline1, '') + ' ' + ISNULL(lo.suburb, '') AS Address, CASE WHEN [start time] = '24:00' THEN '00:00' ELSE [start time] end as [start time], case when isnull(r.TA_EXCLUDEGEOLOCATION,'')='' then 0 else r.TA_EXCLUDEGEOLOCATION end as TA_EXCLUDEGEOLOCATION , case when isnull(itm.TA_EXCLUDEGEOLOCATION,'')='' then 0 else itm.TA_EXCLUDEGEOLOCATION end as TA_EXCLUDEGEOLOCATION2, CASE WHEN isnull(itm.appexclude1,'')='' then 0 else itm.appexclude1 end as appexclude1, CASE       WHEN ISNULL(itm.itemtype, '') <> '' THEN itm.itemtype      WHEN ISNULL(itm.billtext, '') <> '' THEN itm.billtext  ELSE itm.title END as MTAServiceType, (r.billqty * r.[unit bill rate]) +  CASE WHEN isnull(ht.GSTRate, 0) = 0 THEN 0  ELSE (r.billqty * r.[unit bill rate]) * (ht.GSTRate/100)  End as Fee, year(ez.lodatetime) as test, case when year(isnull(ez.DateTime, '1900')) = '1900' then 0 else 1 end as started, case when year(isnull(ez.lodatetime, '1900')) = '1900' then 0 else 1 end as completed, isnull(ez.datetime, 0 ) as started1, isnull(ez.lodatetime, 0 ) as completed1,  case        when isnull(r.TAMode,'')='' then               case                      when isnull(itm.TA_LOGINMODE,-1)=-1 then (select top 1 isnull(TMMode,0) from userinfo where name=@username and staffcode=@CarerCode)                     else itm.TA_LOGINMODE end       else r.TAMode  end  as TA_LOGINMODE2 , (SELECT top 1 Name  FROM HumanResources h with (nolock), Recipients rp with (nolock) WHERE  h.[Type] = 'RECIPTYPE' AND ISNULL(MobileAlert , 0) = 1    and h.PersonID=rp.UniqueID and rp.AccountNo=r.[Client Code]  ) AS [Group],  (SELECT  count(distinct h.name)  FROM HumanResources h with (nolock), Recipients rp with (nolock) WHERE  h.[Type] = 'RECIPTYPE' AND ISNULL(MobileAlert , 0) = 1   and h.PersonID=rp.UniqueID and rp.AccountNo=r.[Client Code]  ) as group_alerts  from Roster r  INNER JOIN Recipients re ON re.accountno = r.[client code]  INNER JOIN itemtypes itm ON itm.Title=r.[Service Type] AND PROCESSCLASSIFICATION IN ('OUTPUT','EVENT')   INNER JOIN HumanResourceTypes ht ON r.[program]=ht.[name] And ht.[GROUP] = 'PROGRAMS'   INNER JOIN UserInfo us ON us.staffcode = r.[carer code]  LEFT JOIN eziTracker_Log ez ON ez.jobno = r.recordno  LEFT JOIN CSTDAOutlets lo ON lo.[name] = r.ServiceSetting  WHERE        [Carer Code] ='BOOKED'  and (RecordNo<@RecordNo or @RecordNo=0)   And abs(datediff(DY,date,getDate()))<= isnull(MobileFutureLimit,10)  AND isnull(itm.appexclude1,0)=0  AND re.branch IN (select stf_department from staff where AccountNo=@CarerCode) order by [date] desc,[start time],RecordNo   End

GO
CREATE PROCEDURE getRoster_date_wise (@CarerCode varchar(50), @username varchar(50), @RosterDate varchar(10))
AS
BEGIN
    SELECT RecordNo, [carer code], [client code], servicesetting, [Date], Duration, Program, [Service Type], [Dayno], [Monthno], [YearNo], [blockNo], [Service Description], r.[notes], r.[type], KM,
        isnull(itm.ItemType, '') as ItemType,
        CASE WHEN [start time] = '24:00' THEN '00:00' ELSE replace([start time], '.', ':') END as [start time],
        CASE WHEN isnull(r.TA_EXCLUDEGEOLOCATION, 0) = 1 OR isnull(itm.TA_EXCLUDEGEOLOCATION, 0) = 1 THEN 1 ELSE 0 END as TA_EXCLUDEGEOLOCATION2,
        CASE WHEN ez.JobNo IS NOT NULL THEN 1 ELSE 0 END as Started,
        CASE WHEN ez.LODateTime IS NOT NULL THEN 1 ELSE 0 END as Completed,
        CASE WHEN isnull(r.TAMode, '') = '' THEN
            CASE WHEN isnull(itm.TA_LOGINMODE, -1) = -1 THEN (SELECT TOP 1 isnull(TMMode, 0) FROM UserInfo WHERE name = @username AND staffcode = @CarerCode)
            ELSE itm.TA_LOGINMODE END
        ELSE r.TAMode END as TA_LOGINMODE2,
        (SELECT TOP 1 h.Name FROM HumanResources h, Recipients rp WHERE h.[Type] = 'RECIPTYPE' AND ISNULL(h.MobileAlert, 0) = 1 AND h.PersonID = rp.UniqueID AND rp.AccountNo = r.[Client Code]) AS [Group],
        (SELECT count(DISTINCT h.Name) FROM HumanResources h, Recipients rp WHERE h.[Type] = 'RECIPTYPE' AND ISNULL(h.MobileAlert, 0) = 1 AND h.PersonID = rp.UniqueID AND rp.AccountNo = r.[Client Code]) as Group_Alerts
    FROM Roster r
        INNER JOIN ItemTypes itm ON itm.Title = r.[Service Type] AND ProcessClassification IN ('OUTPUT', 'EVENT')
        LEFT JOIN eziTracker_Log ez ON ez.JobNo = r.RecordNo
    WHERE r.[Carer Code] = @CarerCode AND r.[Date] = @RosterDate AND isnull(itm.appexclude1, 0) = 0
    ORDER BY [start time], RecordNo
END
GO
CREATE PROCEDURE get_Staff_Recipients (@Carer_Code varchar(50), @MobileFutureLimit int = 15)
AS
BEGIN
    SELECT r.AccountNo, r.UniqueID as Personid, n.PrimaryAddress, n.GoogleAddress as googleaddress,
        ISNULL(n.Address1, '') + ' ' + ISNULL(n.Address2, '') + ' ' + ISNULL(n.Suburb, '') + ' ' + ISNULL(n.Postcode, '') as Address,
        ISNULL(n.Address1, '') + ' ' + ISNULL(n.Address2, '') as Simple_Address,
        REPLACE(REPLACE(p.[Type], '<', ''), '>', '') + '-' + p.Detail as Phone,
        r.SpecialConsiderations, r.Notes, isnull(r.PinCode, 0) as PinCode, r.ACCOUNTINGIDENTIFIER,
        ISNULL(r.DateOfBirth, '1900-01-01') as DateOfBirth,
        (SELECT TOP 1 h.User1 FROM HumanResources h WHERE h.[Group] = 'RECIPIENTGOALS' AND h.PersonID = r.UniqueID) as Shift_Goal
    FROM Recipients r
        LEFT JOIN NamesAndAddresses n ON n.PersonID = r.UniqueID AND n.PrimaryAddress = 1
        LEFT JOIN PhoneFaxOther p ON p.PersonID = r.UniqueID AND p.PrimaryPhone = 1
    WHERE r.AccountNo IN (SELECT [Client Code] FROM Roster WHERE [Carer Code] = @Carer_Code AND abs(datediff(dd, [Date], getDate())) <= @MobileFutureLimit)
    ORDER BY r.AccountNo
END
GO
CREATE PROCEDURE get_Roster_Recipients (@Carer_Code varchar(50))
AS
BEGIN
    SELECT rst.RecordNo, rst.[Client Code] as AccountNo, rst.ServiceSetting as servicesetting, r.FirstName, r.[Surname/Organisation] as LastName,
        r.PreferredName, r.Title as pTitle, isnull(itm.BillText, rst.[Service Type]) as ServiceType, itm.Title as title,
        ISNULL(r.Mobility, '') as Mobility, isnull(rst.Notes, '') as RosterNotes, isnull(r.SpecialConsiderations, '') as SpecialConsiderations,
        isnull(r.Careplanchange, 0) as Careplanchange, rst.[Start Time] as [start time], rst.Duration as duration,
        r.RECIPIENT_COORDINATOR, dbo.getCoordinator_Email(rst.[Client Code], 'RECIPIENT') as Coordinator_Email,
        isnull(r.PinCode, 0) as PinCode, ISNULL(r.DateOfBirth, '1900-01-01') as DateOfBirth
    FROM Roster rst
        LEFT JOIN Recipients r ON r.AccountNo = rst.[Client Code]
        LEFT JOIN ItemTypes itm ON itm.Title = rst.[Service Type]
    WHERE rst.[Carer Code] = @Carer_Code
        AND abs(datediff(dd, rst.[Date], getDate())) <= isnull((SELECT TOP 1 MobileFutureLimit FROM UserInfo WHERE StaffCode = @Carer_Code), 10)
    ORDER BY rst.[Date], rst.[Start Time], rst.RecordNo
END
GO
CREATE PROCEDURE getAllTaskList (@carer_code varchar(50))
AS
BEGIN
    SELECT t.RecordNo, t.RosterID, CASE WHEN t.TaskComplete = 1 THEN 'U' ELSE '-' END AS TaskCOmplete, d.Description AS TaskDetail, r.[Client Code]
    FROM Roster_TaskList t
        INNER JOIN DataDomains d ON t.TaskID = d.RecordNumber AND d.Domain = 'TASK'
        INNER JOIN Roster r ON r.RecordNo = t.RosterID
    WHERE r.[Carer Code] = @carer_code
        AND abs(datediff(dd, r.[Date], getDate())) <= isnull((SELECT TOP 1 MobileFutureLimit FROM UserInfo WHERE StaffCode = @carer_code), 10)
    ORDER BY t.RosterID, t.RecordNo
END
GO
CREATE PROCEDURE get_Service_wise_Shift_goals (@CarerCode varchar(50), @MobileFutureLimit int = 15)
AS
BEGIN
    -- The goals (HumanResources RECIPIENTGOALS) of each recipient, per service the worker gives them.
    SELECT DISTINCT r.[Client Code] as AccountNo, r.[Service Type] as Service_Type, h.User1 as Shift_Goal
    FROM Roster r
        INNER JOIN Recipients re ON re.AccountNo = r.[Client Code]
        INNER JOIN HumanResources h ON h.PersonID = re.UniqueID AND h.[Group] = 'RECIPIENTGOALS'
    WHERE r.[Carer Code] = @CarerCode AND abs(datediff(dd, r.[Date], getDate())) <= @MobileFutureLimit
END
GO
CREATE PROCEDURE GetPlanGoalStrategies (@PersonID varchar(50))
AS
BEGIN
    -- Care plans are the recipient's CAREPLAN documents; goals (CAREPLANGOALS) hang on the plan's Doc_ID,
    -- strategies (PLANSTRATEGY) on the goal's RecordNumber; a strategy's User1 lists its activities' codes,
    -- separated by ",". One row per code, in the order of the list; ItemId is the Recnum of the activity of
    -- that title, or the code where there is none.
    DECLARE @Strategies TABLE (StrategyId int, Codes varchar(8000))
    DECLARE @Items TABLE (Seq int IDENTITY(1,1), StrategyId int, Activity varchar(8000))
    DECLARE @Id int, @Codes varchar(8000)
    INSERT INTO @Strategies (StrategyId, Codes) SELECT s.RecordNumber, s.User1
    FROM Documents d
        INNER JOIN HumanResources g ON g.PersonID = convert(varchar, d.Doc_ID) AND g.[Type] = 'CAREPLANGOALS'
        INNER JOIN HumanResources s ON s.PersonID = convert(varchar, g.RecordNumber) AND s.[Group] = 'PLANSTRATEGY'
    WHERE d.PersonID = @PersonID AND d.DocumentGroup = 'CAREPLAN' AND isnull(d.DeletedRecord, 0) = 0
    SELECT @Id = MIN(StrategyId) FROM @Strategies
    WHILE @Id IS NOT NULL
    BEGIN
        SELECT @Codes = Codes FROM @Strategies WHERE StrategyId = @Id
        INSERT INTO @Items (StrategyId, Activity) SELECT @Id, Item FROM dbo.Split(@Codes, ',')
        SELECT @Id = MIN(StrategyId) FROM @Strategies WHERE StrategyId > @Id
    END
    SELECT d.Doc_ID as PlanNumber, d.Title as [Careplan Name], d.Doc_ID as QteHdrRecordNo, d.Created as DocStartDate,
        g.RecordNumber as GoalId, g.User1 as Goal, s.RecordNumber as StrategyId, s.Notes as Strategy,
        isnull(convert(varchar, it.Recnum), i.Activity) as ItemId, i.Activity
    FROM Documents d
        INNER JOIN HumanResources g ON g.PersonID = convert(varchar, d.Doc_ID) AND g.[Type] = 'CAREPLANGOALS'
        INNER JOIN HumanResources s ON s.PersonID = convert(varchar, g.RecordNumber) AND s.[Group] = 'PLANSTRATEGY'
        INNER JOIN @Items i ON i.StrategyId = s.RecordNumber
        LEFT JOIN ItemTypes it ON it.Title = i.Activity
    WHERE d.PersonID = @PersonID AND d.DocumentGroup = 'CAREPLAN' AND isnull(d.DeletedRecord, 0) = 0
    ORDER BY d.Doc_ID, g.RecordNumber, s.RecordNumber, i.Seq
END
GO
CREATE PROCEDURE get_Recipient_Goals (@PersonID varchar(50))
AS
BEGIN
    SELECT User1 as goal, Notes as Activity FROM HumanResources
    WHERE [Group] = 'RECIPIENTGOALS' AND PersonID = @PersonID ORDER BY RecordNumber
END
GO
CREATE PROCEDURE get_Recipient_Goals_Strategies (@PersonID varchar(50))
AS
BEGIN
    SELECT g.User1 as goal, s.Notes as strategy, s.User1 as Activity
    FROM HumanResources g INNER JOIN HumanResources s ON s.PersonID = convert(varchar, g.RecordNumber) AND s.[Group] = 'PLANSTRATEGY'
    WHERE g.[Group] = 'RECIPIENTGOALS' AND g.PersonID = @PersonID ORDER BY g.RecordNumber, s.RecordNumber
END
GO
CREATE PROCEDURE get_Strategies
AS
BEGIN
    SELECT g.User1 as goal, s.Notes as strategy, s.User1 as Activity
    FROM HumanResources g INNER JOIN HumanResources s ON s.PersonID = convert(varchar, g.RecordNumber) AND s.[Group] = 'PLANSTRATEGY'
    WHERE g.[Group] = 'RECIPIENTGOALS' ORDER BY g.RecordNumber, s.RecordNumber
END
GO
CREATE PROCEDURE getOP_Case_NoteAll (@CarerCode varchar(50), @username varchar(50))
AS
BEGIN
    -- The last 10 notes of each kind of every recipient the worker has shifts with.
    SELECT * FROM (SELECT detaildate, PersonId, Creator, CASE LEFT(convert(varchar, Detail), 2) WHEN '{\' THEN dbo.RTF2Text(Detail) ELSE Detail END AS Detail,
            ExtraDetail1, whocode, RANK() OVER (PARTITION BY whocode, ExtraDetail1 ORDER BY detaildate DESC) AS Rank
        FROM History
        WHERE ISNULL(PublishToApp, 0) = 1 AND ExtraDetail1 IN ('OPNOTE', 'CASENOTE', 'RECIMNOTE', 'SVCNOTE', 'CLINNOTE')
            AND whocode IN (SELECT [Client Code] FROM Roster WHERE [Carer Code] = @CarerCode
                AND abs(datediff(dd, [Date], getDate())) <= isnull((SELECT TOP 1 MobileFutureLimit FROM UserInfo WHERE StaffCode = @CarerCode), 10))) rs
    WHERE Rank <= 10 ORDER BY whocode, detaildate DESC
END
GO
CREATE PROCEDURE getOP_Case_NoteSingle (@CarerCode varchar(50), @username varchar(50), @RecipientsCodes varchar(max))
AS
BEGIN
    -- As getOP_Case_NoteAll, for the recipients listed (comma separated) in @RecipientsCodes.
    SELECT * FROM (SELECT detaildate, PersonId, Creator, CASE LEFT(convert(varchar, Detail), 2) WHEN '{\' THEN dbo.RTF2Text(Detail) ELSE Detail END AS Detail,
            ExtraDetail1, whocode, RANK() OVER (PARTITION BY whocode, ExtraDetail1 ORDER BY detaildate DESC) AS Rank
        FROM History
        WHERE ISNULL(PublishToApp, 0) = 1 AND ExtraDetail1 IN ('OPNOTE', 'CASENOTE', 'RECIMNOTE', 'SVCNOTE', 'CLINNOTE')
            AND whocode IN (SELECT Item FROM dbo.Split(@RecipientsCodes, ','))) rs
    WHERE Rank <= 10 ORDER BY whocode, detaildate DESC
END
GO
CREATE PROCEDURE sp_Register_MTA_Device (@StaffCode varchar(50), @DeviceToken varchar(500), @DeviceName varchar(100), @DeviceType varchar(50))
AS
BEGIN
    DELETE FROM MTA_Devices WHERE DeviceToken = @DeviceToken
    INSERT INTO MTA_Devices (StaffCode, DeviceToken, DeviceName, DeviceType) VALUES (@StaffCode, @DeviceToken, @DeviceName, @DeviceType)
END
GO
CREATE PROCEDURE Porocess_Start_Job (@RecordNo int, @cancel bit = 0, @timeStamp varchar(50) = '', @Latitude varchar(50) = '0', @Longitude varchar(50) = '0', @Location varchar(max) = '-')
AS
BEGIN
    -- Logs the start of a shift once (eziTracker_Log) and marks the shift; cancel removes the start.
    IF @cancel = 1
    BEGIN
        DELETE FROM eziTracker_Log WHERE JobNo = @RecordNo
        UPDATE Roster SET ROS_PANZTEL_UPDATED = 0 WHERE RecordNo = @RecordNo
        RETURN
    END
    IF EXISTS (SELECT JobNo FROM eziTracker_Log WHERE JobNo = @RecordNo) RETURN
    DECLARE @t datetime
    IF ISNULL(@timeStamp, '') = '' SET @t = getDate() ELSE SET @t = @timeStamp
    INSERT INTO eziTracker_Log (PeopleID, SiteLoginID, DateTime, JobNo, RosteredStart, RosteredEnd, ErrorCode, Latitude_Start, Longitude_Start, Location_Start)
    SELECT st.UniqueID, re.UniqueID, @t, ro.RecordNo, convert(datetime, ro.[Date] + ' ' + ro.[Start Time]),
        dateadd(n, ro.Duration * 5, convert(datetime, ro.[Date] + ' ' + ro.[Start Time])), 0, @Latitude, @Longitude, @Location
    FROM Roster ro INNER JOIN Staff st ON ro.[Carer Code] = st.AccountNo LEFT JOIN Recipients re ON ro.[Client Code] = re.AccountNo
    WHERE ro.RecordNo = @RecordNo
    UPDATE Roster SET ROS_PANZTEL_UPDATED = 1 WHERE RecordNo = @RecordNo
END
GO
CREATE PROCEDURE Process_End_Job (@RecordNo int, @cancel bit = 0, @timeStamp varchar(50) = '', @Latitude varchar(50) = '0', @Longitude varchar(50) = '0', @Location varchar(max) = '-')
AS
BEGIN
    -- Ends a shift at @timeStamp. When back-to-back shifts of the same worker and client (same setting for
    -- group codes, breaks and travel left out) follow it and have begun by then, they are handled as one:
    -- each gets its start logged, all end at their rostered end but the last, which ends at @timeStamp.
    IF @cancel = 1
    BEGIN
        UPDATE eziTracker_Log SET LODateTime = NULL, WorkDuration = NULL WHERE JobNo = @RecordNo
        RETURN
    END
    DECLARE @t datetime, @Date varchar(10), @Carer varchar(50), @Client varchar(50), @Setting varchar(100), @n int, @Job int
    DECLARE @Jobs TABLE (JobNo int, s datetime, e datetime)
    DECLARE @Chain TABLE (JobNo int, s datetime, e datetime)
    IF ISNULL(@timeStamp, '') = '' SET @t = getDate() ELSE SET @t = @timeStamp
    SET @Job = @RecordNo
    SELECT @Date = [Date], @Carer = [Carer Code], @Client = [Client Code],
        @Setting = CASE WHEN [Client Code] IN ('!MULTIPLE', '!INTERNAL') THEN isnull(ServiceSetting, '') ELSE '' END
    FROM Roster WHERE RecordNo = @RecordNo
    INSERT INTO @Jobs
    SELECT RecordNo, convert(datetime, [Date] + ' ' + [Start Time]), dateadd(n, Duration * 5, convert(datetime, [Date] + ' ' + [Start Time]))
    FROM Roster
    WHERE [Date] = @Date AND [Carer Code] = @Carer AND [Client Code] = @Client
        AND (CASE WHEN [Client Code] IN ('!MULTIPLE', '!INTERNAL') THEN isnull(ServiceSetting, '') ELSE '' END) = @Setting
        AND [Type] NOT IN (9, 13, 14, 15) AND [Service Type] NOT IN (SELECT Title FROM ItemTypes WHERE isnull(MinorGroup, '') = 'BREAK')
        AND RecordNo NOT IN (SELECT JobNo FROM eziTracker_Log WHERE LODateTime IS NOT NULL)
        AND convert(datetime, [Date] + ' ' + [Start Time]) <= @t
    INSERT INTO @Chain SELECT JobNo, s, e FROM @Jobs WHERE JobNo = @RecordNo
    SET @n = 0
    WHILE @n < (SELECT count(*) FROM @Chain)
    BEGIN
        SET @n = (SELECT count(*) FROM @Chain)
        INSERT INTO @Chain SELECT JobNo, s, e FROM @Jobs
        WHERE s = (SELECT max(e) FROM @Chain) AND JobNo NOT IN (SELECT JobNo FROM @Chain)
    END
    IF @n > 1
    BEGIN
        INSERT INTO eziTracker_Log (PeopleID, SiteLoginID, DateTime, JobNo, RosteredStart, RosteredEnd, ErrorCode, Latitude_Start, Longitude_Start, Location_Start)
        SELECT (SELECT TOP 1 UniqueID FROM Staff WHERE AccountNo = @Carer), (SELECT TOP 1 UniqueID FROM Recipients WHERE AccountNo = @Client),
            s, JobNo, s, e, 0, @Latitude, @Longitude, @Location
        FROM @Chain WHERE JobNo NOT IN (SELECT JobNo FROM eziTracker_Log)
        UPDATE Roster SET ROS_PANZTEL_UPDATED = 1 WHERE RecordNo IN (SELECT JobNo FROM @Chain)
        SELECT TOP 1 @Job = JobNo FROM @Chain ORDER BY s DESC
        UPDATE eziTracker_Log SET LODateTime = RosteredEnd, WorkDuration = datediff(n, RosteredStart, RosteredEnd) / 60.0,
            Latitude_End = @Latitude, Longitude_End = @Longitude, Location_End = @Location
        WHERE JobNo IN (SELECT JobNo FROM @Chain) AND JobNo <> @Job AND LODateTime IS NULL
    END
    UPDATE eziTracker_Log SET LODateTime = @t, WorkDuration = datediff(n, DateTime, @t) / 60.0,
        Latitude_End = @Latitude, Longitude_End = @Longitude, Location_End = @Location
    WHERE JobNo = @Job
END
GO
CREATE PROCEDURE Process_Sleepover (@RecordNo int, @cancel bit = 0, @Latitude varchar(50) = '0', @Longitude varchar(50) = '0', @Location varchar(max) = '-', @timeStamp varchar(50) = '')
AS
BEGIN
    -- An overnight stay is a shift ending at midnight and the same worker and client's shift starting
    -- 00:00 next day: the first (with the shifts run on from it) is started if need be and ended at
    -- midnight, the next-day one started at midnight and ended at @timeStamp (if that is not after
    -- midnight, at its time of day on the next day).
    IF @cancel = 1
    BEGIN
        UPDATE eziTracker_Log SET LODateTime = NULL, WorkDuration = NULL WHERE JobNo = @RecordNo
        RETURN
    END
    DECLARE @t datetime, @Start varchar(20), @Next varchar(10), @Midnight varchar(20), @Carer varchar(50), @Client varchar(50), @Job int
    IF ISNULL(@timeStamp, '') = '' SET @t = getDate() ELSE SET @t = @timeStamp
    SELECT @Start = [Date] + ' ' + [Start Time], @Next = convert(varchar(10), dateadd(dd, 1, convert(datetime, [Date])), 111),
        @Carer = [Carer Code], @Client = [Client Code]
    FROM Roster WHERE RecordNo = @RecordNo
    IF @Next IS NULL RETURN
    SET @Midnight = @Next + ' 00:00'
    EXEC Porocess_Start_Job @RecordNo, 0, @Start, @Latitude, @Longitude, @Location
    EXEC Process_End_Job @RecordNo, 0, @Midnight, @Latitude, @Longitude, @Location
    SELECT TOP 1 @Job = RecordNo FROM Roster WHERE [Date] = @Next AND [Carer Code] = @Carer AND [Client Code] = @Client AND [Start Time] = '00:00'
    IF @Job IS NULL RETURN
    IF EXISTS (SELECT JobNo FROM eziTracker_Log WHERE JobNo = @Job) RETURN
    EXEC Porocess_Start_Job @Job, 0, @Midnight, @Latitude, @Longitude, @Location
    IF @t <= convert(datetime, @Midnight) SET @t = dateadd(dd, 1, @t)
    SET @Start = convert(varchar(19), @t, 120)
    EXEC Process_End_Job @Job, 0, @Start, @Latitude, @Longitude, @Location
END
GO

' Brings a SQL Server schema up to the shape the rest of DAL_Roster expects, through one method
' that opens a connection, runs a long fixed series of DDL steps and then closes it. Each step
' either runs an ALTER or CREATE blindly and swallows the error raised when the object already
' exists, or probes a column with a SELECT and adds it only when that probe throws. Two stored
' procedures are dropped and recreated on every run, while the Split and RTF2Text functions only
' take effect where they are absent. A shared command variable and data reader pass from step to
' step, so each reader must be closed before the next command runs.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Hosting

Partial Public Class DAL_Roster


    ''' <summary>
    ''' Creates dbo.RTF2Text, which gives the plain text of an RTF note and leaves plain text as it is.
    ''' </summary>
    Const RTF_TEXT As String = "Create Function [dbo].[RTF2Text](@Rtf NVARCHAR(MAX)) RETURNS NVARCHAR(MAX) AS BEGIN  Declare @Out NVARCHAR(MAX)  Declare @i INT  Declare @Len INT  Declare @c NCHAR(1)  Declare @Word VARCHAR(50)  Declare @Skip INT  Declare @Depth INT  If LEFT(ISNULL(@Rtf, ''), 2) <> '{\' Return @Rtf  Set @Out = ''  Set @i = 1  Set @Len = LEN(@Rtf)  Set @Skip = 0  Set @Depth = 0  While @i <= @Len  BEGIN  Set @c = SUBSTRING(@Rtf, @i, 1)  Set @i = @i + 1   If @c = '{'  BEGIN  Set @Depth = @Depth + 1  If @Skip = 0 And (SUBSTRING(@Rtf, @i, 2) = '\*' Or SUBSTRING(@Rtf, @i, 8) = '\fonttbl' Or SUBSTRING(@Rtf, @i, 9) = '\colortbl' Or SUBSTRING(@Rtf, @i, 11) = '\stylesheet') Set @Skip = @Depth  End   Else If @c = '}'  BEGIN  If @Skip = @Depth Set @Skip = 0  Set @Depth = @Depth - 1  End   Else If @c = '\' And CHARINDEX(SUBSTRING(@Rtf, @i, 1), '\{}') > 0  BEGIN  If @Skip = 0 Set @Out = @Out + SUBSTRING(@Rtf, @i, 1)  Set @i = @i + 1  End   Else If @c = '\' And SUBSTRING(@Rtf, @i, 1) = ''''  BEGIN  If @Skip = 0 Set @Out = @Out + CHAR((CHARINDEX(SUBSTRING(@Rtf, @i + 1, 1), '0123456789abcdef') - 1) * 16 + CHARINDEX(SUBSTRING(@Rtf, @i + 2, 1), '0123456789abcdef') - 1)  Set @i = @i + 3  End   Else If @c = '\'  BEGIN  Set @Word = ''    While @i <= @Len And CHARINDEX(SUBSTRING(@Rtf, @i, 1), 'abcdefghijklmnopqrstuvwxyz') > 0  BEGIN  Set @Word = @Word + SUBSTRING(@Rtf, @i, 1)  Set @i = @i + 1  End    While @i <= @Len And CHARINDEX(SUBSTRING(@Rtf, @i, 1), '-0123456789') > 0  Set @i = @i + 1    If SUBSTRING(@Rtf, @i, 1) = ' ' Set @i = @i + 1    If @Skip = 0 And @Word In ('par', 'line') Set @Out = @Out + CHAR(13) + CHAR(10)  If @Skip = 0 And @Word = 'tab' Set @Out = @Out + CHAR(9)  End   Else If @Skip = 0 And @c Not In (CHAR(13), CHAR(10)) Set @Out = @Out + @c  End  Return LTRIM(RTRIM(@Out)) End "

    ''' <summary>
    ''' Uses User only to look up that user's MobileFutureLimit row; every other step ignores it.
    ''' Most steps swallow their own errors so that one failing statement does not stop the next,
    ''' and the method returns no status. GetConnection and the first Open sit outside any Try.
    ''' </summary>
    Sub check_DB_updates(ByVal User As String)

        Dim cn As SqlConnection = GetConnection()
        Dim cmd As New SqlCommand
        ' Starts as Nothing so the Finally of the first probe can tell that no reader was ever
        ' opened; later probes see whatever reader was last assigned.
        Dim Dr As SqlDataReader = Nothing

        Dim str As String

        cmd = New SqlCommand
        cmd.CommandType = CommandType.Text
        ' The blind ALTER steps below assume cmd already holds this open connection. Later blocks
        ' re-check the state before use, and the RTF2Text block closes the connection in its
        ' Finally, so the block after it has to reopen it.
        If cn.State = ConnectionState.Closed Then cn.Open()

        cmd.Connection = cn

        str = ""


        ' dbo.Split returns one row per delimited piece of @InputString. A space delimiter is
        ' changed to a comma and every space in the input is replaced, and a null or empty
        ' delimiter also defaults to a comma. SUBSTRING from position 0 yields DelimIndex minus 1
        ' characters, which is the piece before the delimiter: for 'ab,c', CHARINDEX gives 3, the
        ' first row is 'ab', the rest becomes 'c' and is inserted after the loop. Input with no
        ' delimiter comes back as one row holding the whole string.
        str = "  Create Function [dbo].[Split]( @InputString                  VARCHAR(8000), @Delimiter                    VARCHAR(50))  RETURNS @Items TABLE (  Item   VARCHAR(8000)) AS BEGIN  If @Delimiter = ' '  BEGIN      SET @Delimiter = ','       SET @InputString = REPLACE(@InputString, ' ', @Delimiter)  End       If (@Delimiter Is NULL Or @Delimiter = '')      SET @Delimiter = ','       Declare @Item           VARCHAR(8000)  Declare @ItemList       VARCHAR(8000)  Declare @DelimIndex     INT  Set @ItemList = @InputString  Set @DelimIndex = CHARINDEX(@Delimiter, @ItemList, 0)  While (@DelimIndex != 0)  BEGIN       Set @Item = SUBSTRING(@ItemList, 0, @DelimIndex)       INSERT INTO @Items VALUES (@Item)                   Set @ItemList = SUBSTRING(@ItemList, @DelimIndex+1, LEN(@ItemList)-@DelimIndex)       Set @DelimIndex = CHARINDEX(@Delimiter, @ItemList, 0)  End  If @Item Is Not NULL  BEGIN       Set @Item = @ItemList       INSERT INTO @Items VALUES (@Item)  End   Else INSERT INTO @Items VALUES (@InputString)    Return    End "
        ' Split is never dropped first, so on a database that already has it the CREATE fails, the
        ' error is swallowed and the existing body stays; editing this text changes only databases
        ' that lack the function.
        Try
            cmd.CommandText = str
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' Blind ALTER steps like this one rely on SQL Server rejecting ADD for a column that
        ' already exists; the empty Catch swallows that error, so repeated calls leave the schema
        ' as it is. Any other failure, such as a missing table, is swallowed the same way and
        ' leaves no trace.
        Try
            SqlStmt = " Alter table Registration add DefaultAppNoteCategory varchar (75) "
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            SqlStmt = " Alter table History  add PublishToApp bit "
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            SqlStmt = " Alter table UserInfo add RestrictTravelSameDay bit "
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            SqlStmt = " Alter table UserInfo add AllowViewGoalPlans bit "
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            SqlStmt = " Alter table Roster add Recipient_Signature image; Alter table Roster_Del add Recipient_Signature image"
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' Roster is altered on its own and Roster_Del with Roster_hold in the next step, so an
            ' error from one of these commands does not stop the other from running.
            SqlStmt = " Alter table Roster add Disable_Shift_Start_Alarm bit "
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            SqlStmt = " Alter table Roster_Del add Disable_Shift_Start_Alarm bit; Alter table Roster_hold add Disable_Shift_Start_Alarm bit "
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try


        Try
            SqlStmt = " Alter table Roster add Disable_Shift_End_Alarm bit "
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            SqlStmt = " Alter table Roster_Del add Disable_Shift_End_Alarm bit; Alter table Roster_hold add Disable_Shift_End_Alarm bit "
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Dim SqlStmt2 As String = "If exists (Select 'kill '+convert(varchar, spid)+ '; ' from master..sysprocesses where(blocked > 0) and program_name ='.Net SqlClient Data Provider' and loginame='IIS APPPOOL\TimesheetAppPool' ) begin  set nocount on  declare @query varchar(max)  set @query = ''  select @query=coalesce(@query,',' )+'kill '+convert(varchar, spid)+ '; '  from master..sysprocesses  where blocked>0  and program_name ='.Net SqlClient Data Provider'  and loginame='IIS APPPOOL\TimesheetAppPool'  if len(@query) > 0 begin print @query  exec(@query)  End       End"

        ' getMonthRoster lists the shifts of one carer code dated within MobileFutureLimit days
        ' before or after today (10 when unset). It keeps only OUTPUT or EVENT item types and
        ' drops those flagged appexclude1. IN (@CarerCode) compares against the whole parameter as
        ' one value, so a comma list is not split. Fee is billqty times unit bill rate plus that
        ' amount scaled by the program's GSTRate, or no GST when the rate is 0 or null. A start
        ' time of '24:00' becomes '00:00', and dots become colons, so '9.30' reads '9:30'.
        SqlStmt = " Create procedure getMonthRoster(@CarerCode varchar(Max),@username varchar(Max)) as begin    SELECT RecordNo,[carer code],[client code],servicesetting,[Date],Duration,Program,[Service Type], [Dayno],[Monthno],[YearNo],[blockNo],[Service Description],r.[notes],r.[type],KM ,r.billto as Debtor, isnull(itm.InfoOnly,0) as InfoOnly, isnull(itm.DisplayFeeInApp,0) as DisplayFeeInApp, isnull(itm.DisplayDebtorInApp,0) as DisplayDebtorInApp, isnull(re.ACCOUNTINGIDENTIFIER,'') as ACCOUNTINGIDENTIFIER, isnull(itm.ItemType,'') as ItemType, isnull(itm.minorgroup,'') as minorgroup  , isnull(ht.UserYesNo6,0) as MyOwnCarStatus, isnull(r.Disable_Shift_start_Alarm,0) as Disable_Shift_start_Alarm, isnull(r.Disable_Shift_End_Alarm,0) as Disable_Shift_End_Alarm , isnull(TA_MultiShift,0) as TA_MultiShift, ISNULL(lo.addressline1, '') + ' ' + ISNULL(lo.suburb, '') AS Address, CASE WHEN [start time] = '24:00' THEN '00:00' ELSE  replace([start time],'.',':') end as [start time], case when isnull(r.TA_EXCLUDEGEOLOCATION,'')='' then 0 else r.TA_EXCLUDEGEOLOCATION end as TA_EXCLUDEGEOLOCATION , case when isnull(itm.TA_EXCLUDEGEOLOCATION,'')='' then 0 else itm.TA_EXCLUDEGEOLOCATION end as TA_EXCLUDEGEOLOCATION2, CASE WHEN isnull(itm.appexclude1,'')='' then 0 else itm.appexclude1 end as appexclude1, CASE       WHEN ISNULL(itm.itemtype, '') <> '' THEN itm.itemtype      WHEN ISNULL(itm.billtext, '') <> '' THEN itm.billtext  ELSE itm.title END as MTAServiceType, (r.billqty * r.[unit bill rate]) +  CASE WHEN isnull(ht.GSTRate, 0) = 0 THEN 0  ELSE (r.billqty * r.[unit bill rate]) * (ht.GSTRate/100)  End as Fee, year(ez.lodatetime) as test, case when year(isnull(ez.DateTime, '1900')) = '1900' then 0 else 1 end as started, case when year(isnull(ez.lodatetime, '1900')) = '1900' then 0 else 1 end as completed, isnull(ez.datetime, 0 ) as started1, isnull(ez.lodatetime, 0 ) as completed1,  case        when isnull(r.TAMode,'')='' then               case                      when isnull(itm.TA_LOGINMODE,-1)=-1 then (select top 1 isnull(TMMode,0) from userinfo where name=@username and staffcode=@CarerCode)                     else itm.TA_LOGINMODE end       else r.TAMode  end  as TA_LOGINMODE2 , (SELECT top 1 Name  FROM HumanResources h with (nolock), Recipients rp with (nolock) WHERE  h.[Type] = 'RECIPTYPE' AND ISNULL(MobileAlert , 0) = 1    and h.PersonID=rp.UniqueID and rp.AccountNo=r.[Client Code]  ) AS [Group],  (SELECT  count(distinct h.name)  FROM HumanResources h with (nolock), Recipients rp with (nolock) WHERE  h.[Type] = 'RECIPTYPE' AND ISNULL(MobileAlert , 0) = 1   and h.PersonID=rp.UniqueID and rp.AccountNo=r.[Client Code]  ) as group_alerts  from Roster r  INNER JOIN Recipients re ON re.accountno = r.[client code]  INNER JOIN itemtypes itm ON itm.Title=r.[Service Type] AND PROCESSCLASSIFICATION IN ('OUTPUT','EVENT')   INNER JOIN HumanResourceTypes ht ON r.[program]=ht.[name] And ht.[GROUP] = 'PROGRAMS'   INNER JOIN UserInfo us ON us.staffcode = r.[carer code]  LEFT JOIN eziTracker_Log ez ON ez.jobno = r.recordno  LEFT JOIN CSTDAOutlets lo ON lo.[name] = r.ServiceSetting  WHERE        [Carer Code] in (@CarerCode)  And abs(datediff(DY,date,getDate()))<= isnull(MobileFutureLimit,10)  AND isnull(itm.appexclude1,0)=0  order by [date] desc,[start time],RecordNo; End "
        Try
            ' CREATE PROCEDURE fails when the name exists, so the old procedure is dropped first
            ' and every call installs the current text. Both commands share one Try, so if the
            ' CREATE fails after the drop, the procedure stays missing until a later call
            ' succeeds. CREATE also checks the columns of existing tables, so the Roster,
            ' ItemTypes, UserInfo and HumanResourceTypes columns the text reads must already be
            ' present.
            cmd.CommandText = "IF EXISTS (SELECT * FROM sysobjects WHERE type = 'P' AND name = 'getMonthRoster') BEGIN  DROP  Procedure [getMonthRoster] END"
            cmd.ExecuteNonQuery()
            ' TA_LOGINMODE2 takes the roster's TAMode when set, else the item type's TA_LOGINMODE
            ' when not null, else the TMMode of the UserInfo row matching this user name and carer
            ' code (0 when that value is null). started and completed are 1 only when the joined
            ' eziTracker_Log row has a start or logout time whose year is not 1900; with no log
            ' row both are 0.
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' getBookingRoster returns almost the same columns for shifts whose carer code is
        ' 'BOOKED', limited to recipients whose branch is one of the departments of the staff
        ' account @CarerCode. With @RecordNo at its default of 0 every matching row is returned;
        ' any other value keeps only rows with a lower RecordNo. Unlike getMonthRoster it leaves
        ' dots in the start time and omits ACCOUNTINGIDENTIFIER.
        SqlStmt = " Create procedure getBookingRoster(@CarerCode varchar(Max),@username varchar(Max), @RecordNo int =0) as begin  SELECT RecordNo,[carer code],[client code],servicesetting,[Date],Duration,Program,[Service Type],[Dayno],[Monthno],[YearNo],[blockNo],[Service Description],r.[notes],r.[type],KM ,r.billto as Debtor, isnull(itm.InfoOnly,0) as InfoOnly, isnull(itm.DisplayFeeInApp,0) as DisplayFeeInApp, isnull(itm.DisplayDebtorInApp,0) as DisplayDebtorInApp, isnull(itm.ItemType,'') as ItemType, isnull(itm.minorgroup,'') as minorgroup  , isnull(ht.UserYesNo6,0) as MyOwnCarStatus, isnull(r.Disable_Shift_start_Alarm,0) as Disable_Shift_start_Alarm, isnull(r.Disable_Shift_End_Alarm,0) as Disable_Shift_End_Alarm , isnull(TA_MultiShift,0) as TA_MultiShift, ISNULL(lo.addressline1, '') + ' ' + ISNULL(lo.suburb, '') AS Address, CASE WHEN [start time] = '24:00' THEN '00:00' ELSE [start time] end as [start time], case when isnull(r.TA_EXCLUDEGEOLOCATION,'')='' then 0 else r.TA_EXCLUDEGEOLOCATION end as TA_EXCLUDEGEOLOCATION , case when isnull(itm.TA_EXCLUDEGEOLOCATION,'')='' then 0 else itm.TA_EXCLUDEGEOLOCATION end as TA_EXCLUDEGEOLOCATION2, CASE WHEN isnull(itm.appexclude1,'')='' then 0 else itm.appexclude1 end as appexclude1, CASE       WHEN ISNULL(itm.itemtype, '') <> '' THEN itm.itemtype      WHEN ISNULL(itm.billtext, '') <> '' THEN itm.billtext  ELSE itm.title END as MTAServiceType, (r.billqty * r.[unit bill rate]) +  CASE WHEN isnull(ht.GSTRate, 0) = 0 THEN 0  ELSE (r.billqty * r.[unit bill rate]) * (ht.GSTRate/100)  End as Fee, year(ez.lodatetime) as test, case when year(isnull(ez.DateTime, '1900')) = '1900' then 0 else 1 end as started, case when year(isnull(ez.lodatetime, '1900')) = '1900' then 0 else 1 end as completed, isnull(ez.datetime, 0 ) as started1, isnull(ez.lodatetime, 0 ) as completed1,  case        when isnull(r.TAMode,'')='' then               case                      when isnull(itm.TA_LOGINMODE,-1)=-1 then (select top 1 isnull(TMMode,0) from userinfo where name=@username and staffcode=@CarerCode)                     else itm.TA_LOGINMODE end       else r.TAMode  end  as TA_LOGINMODE2 , (SELECT top 1 Name  FROM HumanResources h with (nolock), Recipients rp with (nolock) WHERE  h.[Type] = 'RECIPTYPE' AND ISNULL(MobileAlert , 0) = 1    and h.PersonID=rp.UniqueID and rp.AccountNo=r.[Client Code]  ) AS [Group],  (SELECT  count(distinct h.name)  FROM HumanResources h with (nolock), Recipients rp with (nolock) WHERE  h.[Type] = 'RECIPTYPE' AND ISNULL(MobileAlert , 0) = 1   and h.PersonID=rp.UniqueID and rp.AccountNo=r.[Client Code]  ) as group_alerts  from Roster r  INNER JOIN Recipients re ON re.accountno = r.[client code]  INNER JOIN itemtypes itm ON itm.Title=r.[Service Type] AND PROCESSCLASSIFICATION IN ('OUTPUT','EVENT')   INNER JOIN HumanResourceTypes ht ON r.[program]=ht.[name] And ht.[GROUP] = 'PROGRAMS'   INNER JOIN UserInfo us ON us.staffcode = r.[carer code]  LEFT JOIN eziTracker_Log ez ON ez.jobno = r.recordno  LEFT JOIN CSTDAOutlets lo ON lo.[name] = r.ServiceSetting  WHERE        [Carer Code] ='BOOKED'  and (RecordNo<@RecordNo or @RecordNo=0)   And abs(datediff(DY,date,getDate()))<= isnull(MobileFutureLimit,10)  AND isnull(itm.appexclude1,0)=0  AND re.branch IN (select stf_department from staff where AccountNo=@CarerCode) order by [date] desc,[start time],RecordNo   End "
        Try
            ' Dropped and recreated in the same order as getMonthRoster, with both commands inside
            ' one Try.
            cmd.CommandText = "IF EXISTS (SELECT * FROM sysobjects WHERE type = 'P' AND name = 'getBookingRoster') BEGIN  DROP  Procedure [getBookingRoster] END"
            cmd.ExecuteNonQuery()
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' These UserInfo flags are added as nullable bits, so existing users hold NULL until
            ' something sets them.
            SqlStmt = " Alter table userinfo add HideCancelButton bit null"
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            SqlStmt = " Alter table userinfo add ViewClientDocuments bit null"
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            SqlStmt = " Alter table userinfo add ViewClientCareplans bit null"
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            SqlStmt = " Alter table userinfo add AcceptBookings bit null"
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' Only users with no AcceptBookings value yet get 0.
            SqlStmt = " Update userinfo set AcceptBookings = 0 where AcceptBookings is null"
            ' Runs on every call, not just once, so any user later saved with a NULL
            ' AcceptBookings is set to 0 on the next call. It must stay after the ALTER that adds
            ' the column.
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            SqlStmt = " alter table Registration add LeaveLeadTime int"
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' UserYesNo6 on program rows is what both roster procedures return as MyOwnCarStatus,
            ' with NULL read as 0.
            SqlStmt = " alter table humanresourcetypes add UserYesNo6  bit"
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            SqlStmt = " alter table roster add OwnVehicle bit"
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            SqlStmt = " alter table roster_Del add OwnVehicle bit; " _
                       & " alter table roster_hold add OwnVehicle bit"
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' The final block runs this same ALTER again; whichever runs second fails and is
            ' swallowed.
            SqlStmt = "alter table userinfo add Enable_Shift_Start_Alarm bit"
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            SqlStmt = " alter table devicereminders add MessageGroup varchar(15)"
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            SqlStmt = " alter table devicereminders add ExternalID int"
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            ' Probe steps like this one select the column. When it is missing, SQL Server raises
            ' an invalid column error, ExecuteReader throws and the Catch adds the column. Any
            ' other failure, such as a broken connection, also lands in the Catch and leads to the
            ' ALTER. The reader only has to open; no row is read from it.
            SqlStmt = "Select top 1  HideGeolocation  From registration "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = " alter table registration add HideGeolocation bit "
            Execute_command(SqlStmt)
        Finally
            ' The reader must be closed before the shared connection runs another command, because
            ' by default an open reader blocks further commands on that connection.
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1  MTAAutRefreshOnLogin  From UserInfo "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE UserInfo ADD  MTAAutRefreshOnLogin bit null"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn
            SqlStmt = "Select top 1 EnableViewNoteCases From UserInfo "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader
        Catch ex As Exception
            ' EnableViewNoteCases is added as varchar(10), not as a bit like most of the UserInfo
            ' flags here.
            SqlStmt = "ALTER TABLE UserInfo ADD  EnableViewNoteCases varchar(10) null"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            ' Upper on both sides makes the name match ignore case, whatever the column's
            ' collation.
            SqlStmt = "Select MobileFutureLimit From userinfo where  Upper(Name)=@UserName"
            cmd.CommandText = SqlStmt
            ' cmd is shared, so stale parameters are cleared before @UserName is added and cleared
            ' again in Finally, keeping it off every later command.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@UserName", User.ToUpper)
            Dr = cmd.ExecuteReader
        Catch ex As Exception

        Finally
            If Not IsNothing(Dr) Then Dr.Close()
            cmd.Parameters.Clear()

        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            ' COL_LENGTH returns NULL when the column or table is missing and isnull turns that
            ' into 0, so this check reads a value instead of relying on an exception as the probe
            ' steps do.
            SqlStmt = "SELECT isnull(COL_LENGTH('registration', 'valtanex4'),0) AS ColLgth"
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader
            Dr.Read()
            If Dr("ColLgth") = 0 Then
                ' The reader is closed before ExecuteNonQuery reuses cmd on the same connection,
                ' which an open reader would block.
                Dr.Close()
                'does not exist so create it
                SqlStmt = "ALTER TABLE REGISTRATION ADD  valtanex4 varchar(50), " _
                        & " valtanex5 varchar(50), " _
                        & " valtanex6 varchar(50)"
                ' Only valtanex4 is checked, so the three columns are added together or not at
                ' all. If valtanex4 exists, valtanex5 and valtanex6 are never added here.
                cmd.CommandText = SqlStmt
                cmd.ExecuteNonQuery()
            End If
        Catch ex As Exception

        Finally
            ' When valtanex4 already exists the reader is still open at this point, so it is
            ' closed here; IsClosed skips a second close after the ALTER path.
            If Dr.IsClosed = False Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 Latitude_Start From EziTracker_Log "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            ' All six start and end location columns go in one ALTER, and only Latitude_Start is
            ' probed, so the other five are taken as present whenever it is.
            SqlStmt = "alter table EziTracker_Log add Latitude_Start varchar(50), Longitude_Start varchar(50),Location_Start varchar(Max),Latitude_End varchar(50), Longitude_End varchar(50),Location_End varchar(Max)"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            ' TOP makes no difference to the check; opening the reader is enough to prove the
            ' column exists.
            SqlStmt = "Select StaffLocationUpdateInterval From REGISTRATION "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE REGISTRATION ADD  StaffLocationUpdateInterval int"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 CurrentLocation  From Staff "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE Staff ADD  CurrentLocation  varchar(Max)"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try


        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 Signature  From UserInfo "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE UserInfo ADD  Signature  image"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            ' Recipients is probed separately from UserInfo because a Signature column on one
            ' table says nothing about the other.
            SqlStmt = "Select top 1 Signature  From Recipients "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE Recipients ADD  Signature  image"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 PinCode  From Recipients "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            ' Recipients.PinCode is varchar(5), while Staff.PinCode, added further down, is int;
            ' code reading both has to handle the two types.
            SqlStmt = "ALTER TABLE Recipients ADD  PinCode  varchar(5)"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 MobileIncident  From UserInfo "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE UserInfo ADD  MobileIncident  bit"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select mobilegeocodelimit From REGISTRATION "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE REGISTRATION ADD  mobilegeocodelimit float"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 Security_Token  From UserInfo "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE UserInfo ADD  Security_Token  varchar(50)"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 UserSessionLimit  From UserInfo "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE UserInfo ADD  UserSessionLimit  int"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try


        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 DefaultCHGTravelWithinActivity  From Recipients "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            ' The ALTERs for Recipients, HumanResourceTypes and Staff are sent as one batch, gated
            ' only by Recipients.DefaultCHGTravelWithinActivity. Once that column exists the probe
            ' succeeds and this batch is not sent again, so a column missing from one of the other
            ' tables is not added by this step.
            SqlStmt = "alter table Recipients add DefaultCHGTravelWithinActivity nvarchar(35);" _
                     & "alter table humanresourcetypes  add DefaultCHGTravelWithinActivity nvarchar(35);" _
                     & "alter table staff  add DefaultCHGTravelWithinActivity nvarchar(35);" _
                     & "alter table staff  add DefaultCHGTravelWithinPayType  nvarchar(35);" _
                     & "alter table humanresourcetypes  add DefaultCHGTravelWithinPayType nvarchar(35);" _
                     & "alter table Staff  add DefaultNCTravelWithinProgram nvarchar(35);" _
                     & "alter table humanresourcetypes  add DefaultNCTravelWithinProgram nvarchar(35);" _
                     & "alter table staff  add DefaultNCTravelWithinActivity  nvarchar(35) ; " _
                     & " alter table humanresourcetypes  add DefaultNCTravelWithinActivity nvarchar(35);" _
                     & "alter table staff  add DefaultNCTravelWithinPayType   nvarchar(35); " _
                     & " alter table humanresourcetypes  add DefaultNCTravelWithinPayType  nvarchar(35);" _
                     & "alter table Recipients add DefaultCHGTravelBetweenActivity  nvarchar(35);" _
                     & "alter table humanresourcetypes  add DefaultCHGTravelBetweenActivity  nvarchar(35);" _
                     & "alter table staff  add DefaultCHGTravelBetweenPayType   nvarchar(35);" _
                     & "alter table humanresourcetypes  add DefaultCHGTravelBetweenPayType  nvarchar(35);" _
                     & "alter table staff  add DefaultNCTravelBetweenProgram   nvarchar(35)   ;" _
                     & "alter table humanresourcetypes  add DefaultNCTravelBetweenProgram  nvarchar(35);" _
                     & "alter table staff  add DefaultNCTravelBetweenActivity   nvarchar(35)  " _
                     & "alter table humanresourcetypes  add DefaultNCTravelBetweenActivity  nvarchar(35);" _
                     & "alter table staff  add DefaultNCTravelBetweenPayType   nvarchar(35)   ;" _
                     & "alter table humanresourcetypes  add DefaultNCTravelBetweenPayType   nvarchar(35);"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try


        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 Apply_Goe_Location_Setting  From UserInfo "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE UserInfo ADD  Apply_Goe_Location_Setting  bit"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try


        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 AllowIncidentEntry  From UserInfo "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            ' Four entry permissions are added in one ALTER, but only AllowIncidentEntry is
            ' probed.
            SqlStmt = " ALTER TABLE UserInfo ADD  AllowIncidentEntry  bit, AllowTravelEntry bit ,AllowClientNoteEntry bit, AllowRosterNoteEntry bit "
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 AllowRegisterSign  From UserInfo "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = " ALTER TABLE UserInfo ADD  AllowRegisterSign  bit "
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 Recordno  From messages "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            ' When messages is missing, the probe fails on the table rather than a column and the
            ' table is created. The WorkerAcknowledgedDate and WorkerAcknowledged probes below add
            ' columns to it, so they have to stay after this step.
            SqlStmt = " create table messages (Recordno int,[Type] varchar(20),Recipient varchar(35),StaffID varchar(35),[Message Content] nvarchar(4000),[Sent] datetime,Acknowledged datetime) "
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 Enable_Shift_End_Alarm  From UserInfo "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE UserInfo ADD  Enable_Shift_End_Alarm  bit "
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 PinCode  From Staff "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE Staff ADD  PinCode  int "
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 ShowClientPhoneInApp  From Registration "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE Registration add ShowClientPhoneInApp  bit null "
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try


        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 WorkerAcknowledgedDate   From messages "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE messages add WorkerAcknowledgedDate  DateTime null "
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 WorkerAcknowledged   From messages "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE messages add WorkerAcknowledged Bit Null "
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            ' Both roster procedures filter on appexclude1 and treat NULL as 0, so items are
            ' listed until the flag is set.
            SqlStmt = "Select top 1 appexclude1   From itemtypes "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE itemtypes add appexclude1 Bit Null "
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 DestinationStaff   From DeviceReminders "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE DeviceReminders add DestinationStaff varchar(50) "
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 TA_TRAVELDEFAULT   From registration "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE registration add TA_TRAVELDEFAULT varchar (25) null"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try


        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 TA_LOGINMODE   From itemtypes "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            ' With a DEFAULT and no WITH VALUES, existing item rows get NULL and only rows
            ' inserted later get 0. The procedures read a NULL TA_LOGINMODE as -1 and fall back to
            ' the user's TMMode, so old and new rows resolve their login mode differently.
            SqlStmt = "ALTER TABLE itemtypes add TA_LOGINMODE integer default(0)"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try


        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 TA_EXCLUDEGEOLOCATION   From itemtypes "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE itemtypes add  TA_EXCLUDEGEOLOCATION bit null"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            ' Both procedures return an empty or null TA_EXCLUDEGEOLOCATION as 0, for this roster
            ' copy and for the item type copy alike.
            SqlStmt = "Select top 1 TA_EXCLUDEGEOLOCATION   From roster "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE roster add TA_EXCLUDEGEOLOCATION bit null"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 CheckAlertInterval   From UserInfo "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE UserInfo add CheckAlertInterval int null"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 AllowOPNote   From UserInfo "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE UserInfo add AllowOPNote bit null"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 AllowCaseNote   From UserInfo "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE UserInfo add AllowCaseNote bit null"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 AllowIncidentNote   From UserInfo "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE UserInfo add AllowIncidentNote bit null"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select AppUsesSMTP From REGISTRATION "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE REGISTRATION ADD  AppUsesSMTP bit null"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try


        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select RosterRequested From UserInfo "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE UserInfo ADD  RosterRequested bit null"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select AllowLeaveEntry From UserInfo "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE UserInfo ADD  AllowLeaveEntry bit null"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try


        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select EnableRosterDelivery From UserInfo "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE UserInfo ADD  EnableRosterDelivery bit null"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select MinimumInternetSpeedForOnline From Registration "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE Registration ADD  MinimumInternetSpeedForOnline int null"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            ' Roster.TAMode is an int, while the UserInfo TAMode added at the end is a bit; the
            ' procedures read only the roster one.
            SqlStmt = "Select top 1 TAMode From Roster "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE Roster ADD  TAMode int null"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try


        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 GeolocateEnabled From Registration "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE Registration ADD  GeolocateEnabled bit null"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            ' DisplayFeeInApp and DisplayDebtorInApp are added together but probed by the first
            ' only; both procedures return them with NULL read as 0.
            SqlStmt = "Select DisplayFeeInApp  From Itemtypes "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE Itemtypes ADD  DisplayFeeInApp  bit null ,DisplayDebtorInApp   bit null"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try

        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd.Connection = cn

            SqlStmt = "Select top 1 AllowViewBookings From UserInfo "
            cmd.CommandText = SqlStmt
            Dr = cmd.ExecuteReader

        Catch ex As Exception
            SqlStmt = "ALTER TABLE UserInfo ADD  AllowViewBookings bit null"
            Execute_command(SqlStmt)
        Finally
            If Not IsNothing(Dr) Then Dr.Close()
        End Try


        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            ' A fresh SqlCommand carries no state left on the old one into the function script.
            cmd = New SqlCommand
            cmd.CommandType = CommandType.Text
            cmd.Connection = cn
            ' RTF2Text returns its input unchanged unless it starts with '{\'. It walks the text
            ' tracking brace depth, and when a group opens with \*, \fonttbl, \colortbl or
            ' \stylesheet it skips everything until that depth closes. \\, \{ and \} emit the
            ' escaped character; \'hh emits CHAR of that hex value, so \'41 gives CHAR(4*16+1).
            ' Other control words read lowercase letters, an optional signed number and one space;
            ' par and line emit CRLF, tab emits a tab. Raw line breaks are dropped and the result
            ' is trimmed.
            SqlStmt = RTF_TEXT
            ' Like Split, RTF2Text is not dropped first, so an existing function keeps its body
            ' and the CREATE error is swallowed. For example, '{\rtf1 Hi\par There}' opens depth
            ' 1, consumes rtf with its number and space, copies Hi, turns \par and its space into
            ' CRLF, copies There and closes, returning Hi, CRLF, There.
            cmd.CommandText = SqlStmt
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        Finally
            ' Closing here means the next block must reopen the connection, which it does first.
            If cn.State = ConnectionState.Open Then cn.Close()
        End Try


        ' Each ALTER below has its own inner Try, so one existing column does not skip the rest.
        ' The outer Catch logs only failures outside them, such as opening the connection or
        ' creating the command.
        Try
            If cn.State = ConnectionState.Closed Then cn.Open()
            cmd = New SqlCommand
            cmd.CommandType = CommandType.Text
            cmd.Connection = cn

            Dim str2 As String

            Try
                str2 = "alter table userinfo add Enable_Shift_Start_Alarm bit"
                cmd.CommandText = str2
                cmd.ExecuteNonQuery()
            Catch ex1 As Exception

            End Try

            Try
                ' TMMode is the last fallback for TA_LOGINMODE2 in both roster procedures.
                str2 = "alter table userinfo add TMMode bit"
                cmd.CommandText = str2
                cmd.ExecuteNonQuery()
            Catch ex1 As Exception

            End Try

            Try
                str2 = "alter table userinfo add TAMode bit"
                cmd.CommandText = str2
                cmd.ExecuteNonQuery()
            Catch ex1 As Exception

            End Try

            Try
                str2 = "alter table userinfo add AllowSetTime bit"
                cmd.CommandText = str2
                cmd.ExecuteNonQuery()
            Catch ex1 As Exception

            End Try


            Try
                ' MobileFutureLimit sets the day window in both roster procedures; a NULL keeps
                ' the default of 10 days either side of today.
                str2 = "alter table userinfo add MobileFutureLimit int"
                cmd.CommandText = str2
                cmd.ExecuteNonQuery()
            Catch ex1 As Exception

            End Try

            Try
                str2 = "alter table userinfo add AllowPicUpload bit"
                cmd.CommandText = str2
                cmd.ExecuteNonQuery()
            Catch ex1 As Exception

            End Try


        Catch ex As Exception

            ' Entries are logged under the label Make_Db_Updates.
            gen_seting.Error_Log("Time  & Attendance", "DAL_Roster", "Make_Db_Updates", ex.ToString)

        Finally

            ' Closes the connection on every path out of this block, whether or not the updates
            ' succeeded.
            If cn.State = ConnectionState.Open Then cn.Close()

        End Try
    End Sub

End Class

-- Tables, with the columns the service's SQL names, the one Registration row and the BOOKED user.
CREATE TABLE Registration (
    SMTPServer varchar(100), SMTPUser varchar(100), SMTPPassword varchar(100),
    POP3Server varchar(100), POP3User varchar(100), POP3Password varchar(100),
    IMEmailAddress varchar(100), IMEmailDisplay varchar(100),
    SharedDocumentPath varchar(255), BillingMethod varchar(50),
    DefaultAppNoteCategory varchar(75), TA_TRAVELDEFAULT varchar(25), AppUsesSMTP bit,
    MinimumInternetSpeedForOnline int, GeolocateEnabled bit, HideGeolocation bit,
    valtanex4 varchar(50), valtanex5 varchar(50), valtanex6 varchar(50),
    StaffLocationUpdateInterval int, mobilegeocodelimit float, ShowClientPhoneInApp bit,
    LeaveLeadTime int, AvailabilityLeadTime int, agencyportaltext bit, agencyportal bit,
    EmailUnavailabilityNotification bit, GoogleAPI_Key varchar(100),
    StaffLeaveEmailOverrides bit, StaffLeaveEmail varchar(255),
    ClientNoteEmailOverrides bit, ClientNoteEmail varchar(255),
    ShiftNoteEmailOverrides bit, ShiftNoteEmail varchar(255),
    AvailabilityEmailOverrides bit, AvailabilityEmail varchar(255),
    RecordIncidentEmailOverrides bit, RecordIncidentEmail varchar(255),
    UserOverrideIncidentEmail bit, OverrideIncientEmail varchar(255), PolicyLink varchar(255)
)
GO
INSERT INTO Registration (SMTPServer, SMTPUser, SMTPPassword, IMEmailAddress, IMEmailDisplay, SharedDocumentPath)
VALUES ('127.0.0.1', '', '', 'noreply@localhost', 'Care App', '')
GO
CREATE TABLE UserInfo (
    RecNum int IDENTITY(1,1), Name varchar(50), Password varchar(50), StaffCode varchar(50),
    EndDate datetime, Security_Token varchar(50), Signature image,
    ViewFilterBranches bit, Recipients bit, Timesheet bit, RecipientDocFolder varchar(255),
    TMMode bit, TAMode bit, AllowSetTime bit, MobileFutureLimit int, AllowPicUpload bit,
    MobileIncident bit, Apply_Goe_Location_Setting bit, UserSessionLimit int,
    Enable_Shift_Start_Alarm bit, Enable_Shift_End_Alarm bit, CheckAlertInterval int,
    RosterRequested bit, EnableRosterDelivery bit, EnableViewNoteCases varchar(10),
    AllowLeaveEntry bit, AllowViewBookings bit, MTAAutRefreshOnLogin bit, AllowMTASaveUserPass bit,
    RestrictTravelSameDay bit, AllowViewGoalPlans bit, HideCancelButton bit,
    ViewClientDocuments bit, ViewClientCareplans bit, AcceptBookings bit,
    AllowOPNote bit, AllowCaseNote bit, AllowIncidentNote bit,
    AllowIncidentEntry bit, AllowTravelEntry bit, AllowClientNoteEntry bit, AllowRosterNoteEntry bit,
    AllowRegisterSign bit, HideDOB bit, HideAddress bit, AllowViewAttendee bit, AllowViewMobility bit,
    UseOPNoteAsShiftReport bit, UseServiceNoteAsShiftReport bit,
    Allow_OverWrite_Existing_Availability bit, AllowAddAttendee bit, SuppressEmailOnRosterNote bit,
    AllowClinicalNoteEntry bit NOT NULL DEFAULT 0, HideClientPhoneInApp bit,
    EnableRosterAvailability bit, EnableEmailNotification bit,
    LeadTimeAddLeave int, LeadTimeAddAvailability int
)
GO
-- The placeholder user of unassigned shifts ([Carer Code] 'BOOKED') that getBookingRoster joins; ended, so nobody signs in as it.
INSERT INTO UserInfo (Name, Password, StaffCode, EndDate) VALUES ('BOOKED', '', 'BOOKED', '2000/01/01')
GO
CREATE TABLE Staff (
    UniqueID varchar(50), AccountNo varchar(50), StaffGroup varchar(50), stf_department varchar(50),
    Coordinator varchar(100), PinCode int, KMAgainstTravelOnly bit, CurrentLocation varchar(max),
    DefaultCHGTravelWithinPayType nvarchar(35), DefaultCHGTravelBetweenPayType nvarchar(35),
    DefaultNCTravelWithinProgram nvarchar(35), DefaultNCTravelWithinActivity nvarchar(35),
    DefaultNCTravelWithinPayType nvarchar(35), DefaultNCTravelBetweenProgram nvarchar(35),
    DefaultNCTravelBetweenActivity nvarchar(35), DefaultNCTravelBetweenPayType nvarchar(35)
)
GO
CREATE TABLE Recipients (
    UniqueID varchar(50), AccountNo varchar(50), Title varchar(20), FirstName varchar(100),
    [Surname/Organisation] varchar(100), PreferredName varchar(100), DateOfBirth datetime,
    Active bit, AdmissionDate datetime, DischargeDate datetime, Branch varchar(50),
    Mobility varchar(255), RECIPIENT_COORDINATOR varchar(100), SpecialConsiderations varchar(max),
    Notes varchar(max), Careplanchange bit, PinCode varchar(5), Signature image, Photo image,
    ACCOUNTINGIDENTIFIER varchar(50), TimezoneOffset int, AgencyDefinedGroup varchar(50),
    BillingMethod varchar(50), PercentageRate float,
    DefaultCHGTravelWithinActivity nvarchar(35), DefaultCHGTravelBetweenActivity nvarchar(35)
)
GO
CREATE TABLE Roster (
    RecordNo int IDENTITY(1,1), [Client Code] varchar(50), [Carer Code] varchar(50),
    [Service Type] varchar(100), [Service Description] varchar(100), Program varchar(100),
    [Date] varchar(10), [Start Time] varchar(5), Duration int, BlockNo int,
    YearNo int, MonthNo int, DayNo int, Notes varchar(max), [Type] int, [Status] int,
    [Date Entered] datetime, [Date Last Mod] datetime, Creator varchar(50),
    ServiceSetting varchar(100), time2 varchar(20), BillTo varchar(100), BillQty float, CostQty float,
    BillUnit varchar(20), CostUnit varchar(20), [Unit Bill Rate] float, [Unit Pay Rate] float,
    TaxPercent float, HACCType varchar(100), Anal varchar(50),
    StartKm float, EndKm float, KM float, Charge int, OwnVehicle bit,
    ROS_PANZTEL_UPDATED bit, HasServiceNotes bit, Recipient_Signature image,
    Disable_Shift_Start_Alarm bit, Disable_Shift_End_Alarm bit, TA_EXCLUDEGEOLOCATION bit, TAMode int
)
GO
CREATE TABLE eziTracker_Log (
    PeopleID varchar(50), SiteLoginID varchar(50), JobNo int, [DateTime] datetime, ActualDateTime datetime,
    RosteredStart datetime, RosteredEnd datetime, ErrorCode int, LOActualDateTime datetime,
    LODateTime datetime, WorkDuration float,
    Latitude_Start varchar(50), Longitude_Start varchar(50), Location_Start varchar(max),
    Latitude_End varchar(50), Longitude_End varchar(50), Location_End varchar(max)
)
GO
CREATE TABLE ItemTypes (
    Recnum int IDENTITY(1,1), Title varchar(100), ProcessClassification varchar(20),
    ItemType varchar(100), BillText varchar(100), MinorGroup varchar(50), RosterGroup varchar(50),
    HACCType varchar(100), DatasetGroup varchar(50), NDIA_ID varchar(50),
    Amount float, Price2 float, Price3 float, Price4 float, Price5 float, Price6 float, Unit varchar(20),
    InfoOnly bit, DisplayFeeInApp bit, DisplayDebtorInApp bit, appexclude1 bit,
    TA_LOGINMODE int DEFAULT 0, TA_EXCLUDEGEOLOCATION bit, TA_MultiShift bit,
    ExcludeFromAppLogging bit, ForceShiftReport bit, AutoApprove bit, ALT_AppKmWithinActivity varchar(100)
)
GO
CREATE TABLE HumanResourceTypes (
    Name varchar(100), [Group] varchar(50), User2 varchar(100), GST bit, GSTRate float, UserYesNo6 bit,
    DefaultCHGTravelWithinProgram varchar(100), DefaultCHGTravelBetweenProgram varchar(100),
    DefaultCHGTravelWithinActivity nvarchar(35), DefaultCHGTravelWithinPayType nvarchar(35),
    DefaultCHGTravelBetweenActivity nvarchar(35), DefaultCHGTravelBetweenPayType nvarchar(35),
    DefaultNCTravelWithinProgram nvarchar(35), DefaultNCTravelWithinActivity nvarchar(35),
    DefaultNCTravelWithinPayType nvarchar(35), DefaultNCTravelBetweenProgram nvarchar(35),
    DefaultNCTravelBetweenActivity nvarchar(35), DefaultNCTravelBetweenPayType nvarchar(35)
)
GO
CREATE TABLE HumanResources (
    RecordNumber int IDENTITY(1,1), PersonID varchar(50), [Type] varchar(50), [Group] varchar(50),
    Name varchar(255), Notes varchar(max), User1 varchar(max), MobileAlert bit,
    Date1 datetime, Date2 datetime, Address1 varchar(255), Address2 varchar(255), PurchaseDate datetime
)
GO
CREATE TABLE CSTDAOutlets (Name varchar(100), AddressLine1 varchar(255), Suburb varchar(100), RunsheetAlerts nvarchar(2000))
GO
CREATE TABLE NamesAndAddresses (
    PersonID varchar(50), Description varchar(100), Address1 varchar(255), Address2 varchar(255),
    Suburb varchar(100), Postcode varchar(10), PrimaryAddress bit, GoogleAddress varchar(255)
)
GO
CREATE TABLE PhoneFaxOther (PersonID varchar(50), [Type] varchar(50), Detail varchar(255), PrimaryPhone bit)
GO
CREATE TABLE TransportDetail (
    RosterID int, PickUpAddress1 varchar(255), DropOffAddress1 varchar(255), VehicleCode varchar(50),
    StartODO float, EndODO float
)
GO
CREATE TABLE ServiceOverview (
    RecordNumber int IDENTITY(1,1), PersonID varchar(50), ServiceProgram varchar(100),
    [Service Type] varchar(100), ServiceStatus varchar(20), ForceSpecialPrice bit,
    UnitType varchar(20), [Unit Bill Rate] float, ServiceBiller varchar(100)
)
GO
CREATE TABLE RecipientPrograms (PersonID varchar(50), Program varchar(100), Billing varchar(50), Percentage float)
GO
CREATE TABLE NDIAItems ([New Support Item Number] varchar(50), [Support Item] varchar(255), [Registration Group] varchar(255))
GO
CREATE TABLE DataDomains (
    RecordNumber int IDENTITY(1,1), Domain varchar(50), Description varchar(255), HACCCode varchar(50),
    User1 varchar(255), User2 varchar(255), User5 varchar(255), Embedded bit, Note varchar(max), EndDate datetime
)
GO
CREATE TABLE Roster_TaskList (RecordNo int IDENTITY(1,1), RosterID int, TaskID int, TaskComplete bit)
GO
CREATE TABLE CheckList_Log (UserCode varchar(50), ListItemID int, DateChecked varchar(10), Timechecked varchar(5))
GO
CREATE TABLE History (
    RecordNumber int IDENTITY(1,1), PersonID varchar(50), WhoCode varchar(50), DetailDate datetime,
    AlarmDate datetime, Creator varchar(50), Detail varchar(max), PrivateFlag bit,
    DeletedRecord bit DEFAULT 0, ExtraDetail1 varchar(50), ExtraDetail2 varchar(50), PublishToApp bit
)
GO
CREATE TABLE Audit (
    Operator varchar(50), ActionDate datetime, ActionOn varchar(255), WhoWhatCode varchar(50),
    TraccsUser varchar(50), AuditDescription varchar(max)
)
GO
CREATE TABLE messages (
    Recordno int IDENTITY(1,1), [Type] varchar(20), Recipient varchar(35), StaffID varchar(35),
    [Message Content] nvarchar(4000), [Sent] datetime, Acknowledged datetime,
    WorkerAcknowledgedDate datetime, WorkerAcknowledged bit
)
GO
CREATE TABLE IM_Master (
    RecordNumber int IDENTITY(1,1), PersonId varchar(50), [Type] varchar(100), [Service] varchar(100),
    Severity varchar(50), [Location] varchar(255), [Date] datetime, [Time] datetime,
    ShortDesc varchar(max), FullDesc varchar(max), ReportedBy varchar(50), CurrentAssignee varchar(50),
    DateReported datetime, Status varchar(20), Program varchar(100)
)
GO
CREATE TABLE IM_NotifiableStaff ([IM_Master#] int, [Staff#] varchar(50))
GO
CREATE TABLE IM_InvolvedStaff ([IM_Master#] int, [Staff#] varchar(50))
GO
CREATE TABLE IM_DistributionLists (
    ListName varchar(50), Staff varchar(50), DefaultAssignee bit, Mandatory bit,
    Recipient varchar(50), Program varchar(100), Activity varchar(100), Location varchar(255)
)
GO
CREATE TABLE Documents (
    Doc_ID int IDENTITY(1,1), PersonID varchar(50), Title varchar(255), Created datetime, Modified datetime,
    Status varchar(20), Classification varchar(100), Category varchar(100), FileName varchar(255),
    OriginalLocation varchar(255), DocumentType varchar(20), DocumentGroup varchar(50),
    DeletedRecord bit DEFAULT 0, PublishToApp bit
)
GO
CREATE TABLE DeviceReminders (
    Recordnumber int IDENTITY(1,1), UserID varchar(50), ActivationDateTime datetime, Detail varchar(max),
    Status varchar(20), MessageGroup varchar(15), ExternalID int, DestinationStaff varchar(50)
)
GO
CREATE TABLE MTA_Devices (StaffCode varchar(50), DeviceToken varchar(500), DeviceName varchar(100), DeviceType varchar(50))
GO

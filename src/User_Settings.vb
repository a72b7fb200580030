''' <summary>
''' Holds a set of settings, each a private String behind a getter that returns it and a setter that
''' stores the value unchanged. Nothing here parses, defaults or validates a setting. Values named
''' as switches, limits, intervals, times or email addresses all arrive and leave as text and are
''' Nothing until assigned. Several settings come in pairs, such as ShiftNoteEmail and
''' ShiftNoteEmailOverrides, and the class never relates one member of a pair to the other. Code
''' that reads these values decides for itself what text counts as on, off or a number.
''' </summary>
Public Class User_Settings
    ''' <summary>
    ''' AllowSetTime is named like a switch but is a String. Comparing it with one spelling of true
    ''' misses other spellings, because nothing here normalises case or form.
    ''' </summary>
    Private _AllowSetTime As String
    Public Property AllowSetTime() As String
        Get
            Return _AllowSetTime
        End Get
        Set(ByVal value As String)
            _AllowSetTime = value
        End Set
    End Property

    Private _TMMode As String
    Public Property TMMode() As String
        Get
            Return _TMMode
        End Get
        Set(ByVal value As String)
            _TMMode = value
        End Set
    End Property

    ''' <summary>
    ''' MobileFutureLimit is a limit kept as text, so arithmetic needs a parse. Integer.Parse throws
    ''' on Nothing, so that case must be handled before parsing.
    ''' </summary>
    Private _MobileFutureLimit As String
    Public Property MobileFutureLimit() As String
        Get
            Return _MobileFutureLimit
        End Get
        Set(ByVal value As String)
            _MobileFutureLimit = value
        End Set
    End Property

    Private _AllowPicUpload As String
    Public Property AllowPicUpload() As String
        Get
            Return _AllowPicUpload
        End Get
        Set(ByVal value As String)
            _AllowPicUpload = value
        End Set
    End Property

    ''' <summary>
    ''' Apply_Goe_Location_Setting, GeolocateEnabled and HideGeolocation are three separate fields.
    ''' This class does not keep them consistent, so changing one leaves the others as they were.
    ''' </summary>
    Private _Apply_Goe_Location_Setting As String
    Public Property Apply_Goe_Location_Setting() As String
        Get
            Return _Apply_Goe_Location_Setting
        End Get
        Set(ByVal value As String)
            _Apply_Goe_Location_Setting = value
        End Set
    End Property

    Private _KMAgainstTravelOnly As String
    Public Property KMAgainstTravelOnly() As String
        Get
            Return _KMAgainstTravelOnly
        End Get
        Set(ByVal value As String)
            _KMAgainstTravelOnly = value
        End Set
    End Property

    ''' <summary>
    ''' mobilegeocodelimit is another limit stored as text, independent of MobileFutureLimit. A
    ''' caller comparing a measured value with it must parse it first and handle Nothing.
    ''' </summary>
    Private _mobilegeocodelimit As String
    Public Property mobilegeocodelimit() As String
        Get
            Return _mobilegeocodelimit
        End Get
        Set(ByVal value As String)
            _mobilegeocodelimit = value
        End Set
    End Property

    ''' <summary>
    ''' StaffLocationUpdateInterval is held as text with no unit attached, so the reader must know
    ''' which unit the stored number uses.
    ''' </summary>
    Private _StaffLocationUpdateInterval As String
    Public Property StaffLocationUpdateInterval() As String
        Get
            Return _StaffLocationUpdateInterval
        End Get
        Set(ByVal value As String)
            _StaffLocationUpdateInterval = value
        End Set
    End Property
    ''' <summary>
    ''' AllowIncidentEntry and AllowIncidentNote further down are separate fields, and each is
    ''' stored without reference to the other.
    ''' </summary>
    Private _AllowIncidentEntry As String
    Public Property AllowIncidentEntry() As String
        Get
            Return _AllowIncidentEntry
        End Get
        Set(ByVal value As String)
            _AllowIncidentEntry = value
        End Set
    End Property
    ''' <summary>
    ''' AllowTravelEntry, RestrictTravelSameDay and TA_TRAVELDEFAULT are stored separately, and the
    ''' class applies none of them to the others.
    ''' </summary>
    Private _AllowTravelEntry As String
    Public Property AllowTravelEntry() As String
        Get
            Return _AllowTravelEntry
        End Get
        Set(ByVal value As String)
            _AllowTravelEntry = value
        End Set
    End Property

    Private _AllowClientNoteEntry As String
    Public Property AllowClientNoteEntry() As String
        Get
            Return _AllowClientNoteEntry
        End Get
        Set(ByVal value As String)
            _AllowClientNoteEntry = value
        End Set
    End Property

    Private _AllowRosterNoteEntry As String
    Public Property AllowRosterNoteEntry() As String
        Get
            Return _AllowRosterNoteEntry
        End Get
        Set(ByVal value As String)
            _AllowRosterNoteEntry = value
        End Set
    End Property

    ''' <summary>
    ''' StaffCode is stored as given with no trimming, so surrounding spaces stay part of the value
    ''' when it is compared later.
    ''' </summary>
    Private _StaffCode As String
    Public Property StaffCode() As String
        Get
            Return _StaffCode
        End Get
        Set(ByVal value As String)
            _StaffCode = value
        End Set
    End Property

    Private _AllowRegisterSign As String
    Public Property AllowRegisterSign() As String
        Get
            Return _AllowRegisterSign
        End Get
        Set(ByVal value As String)
            _AllowRegisterSign = value
        End Set
    End Property

    ''' <summary>
    ''' ToDate and Time below are separate strings. Nothing joins them into one moment, so code that
    ''' needs both must combine and parse them itself.
    ''' </summary>
    Private _toDate As String
    Public Property ToDate() As String
        Get
            Return _toDate
        End Get
        Set(ByVal value As String)
            _toDate = value
        End Set
    End Property

    Private _Time As String
    Public Property Time() As String
        Get
            Return _Time
        End Get
        Set(ByVal value As String)
            _Time = value
        End Set
    End Property

    ''' <summary>
    ''' UserSessionLimit is a text limit. A reader that calls Integer.Parse on it must guard against
    ''' Nothing and non-numeric text, both of which throw.
    ''' </summary>
    Private _UserSessionLimit As String
    Public Property UserSessionLimit() As String
        Get
            Return _UserSessionLimit
        End Get
        Set(ByVal value As String)
            _UserSessionLimit = value
        End Set
    End Property

    ''' <summary>
    ''' The Enable_Shift_End_Alarm property is backed by _Enable_Sift_End_Alarm, so a search for the
    ''' field needs that spelling.
    ''' </summary>
    Private _Enable_Sift_End_Alarm As String
    Public Property Enable_Shift_End_Alarm() As String
        Get
            Return _Enable_Sift_End_Alarm
        End Get
        Set(ByVal value As String)
            _Enable_Sift_End_Alarm = value
        End Set
    End Property

    Private _ShowClientPhoneInApp As String
    Public Property ShowClientPhoneInApp() As String
        Get
            Return _ShowClientPhoneInApp
        End Get
        Set(ByVal value As String)
            _ShowClientPhoneInApp = value
        End Set
    End Property

    Private _TA_TRAVELDEFAULT As String
    Public Property TA_TRAVELDEFAULT() As String
        Get
            Return _TA_TRAVELDEFAULT
        End Get
        Set(ByVal value As String)
            _TA_TRAVELDEFAULT = value
        End Set
    End Property

    ''' <summary>
    ''' Like StaffLocationUpdateInterval, CheckAlertInterval is stored as text without a unit.
    ''' </summary>
    Private _CheckAlertInterval As String
    Public Property CheckAlertInterval() As String
        Get
            Return _CheckAlertInterval
        End Get
        Set(ByVal value As String)
            _CheckAlertInterval = value
        End Set
    End Property
    ''' <summary>
    ''' AllowOPNote and UseOPNoteAsShiftReport further down are separate values. Nothing here ties
    ''' the second to the first, so either can be set whatever the other holds.
    ''' </summary>
    Private _AllowOPNote As String
    Public Property AllowOPNote() As String
        Get
            Return _AllowOPNote
        End Get
        Set(ByVal value As String)
            _AllowOPNote = value
        End Set
    End Property

    Private _AllowCaseNote As String
    Public Property AllowCaseNote() As String
        Get
            Return _AllowCaseNote
        End Get
        Set(ByVal value As String)
            _AllowCaseNote = value
        End Set
    End Property
    Private _AllowIncidentNote As String
    Public Property AllowIncidentNote() As String
        Get
            Return _AllowIncidentNote
        End Get
        Set(ByVal value As String)
            _AllowIncidentNote = value
        End Set
    End Property
    Private _AppUsesSMTP As String
    Public Property AppUsesSMTP() As String
        Get
            Return _AppUsesSMTP
        End Get
        Set(ByVal value As String)
            _AppUsesSMTP = value
        End Set
    End Property
    Private _RosterRequested As String
    Public Property RosterRequested() As String
        Get
            Return _RosterRequested
        End Get
        Set(ByVal value As String)
            _RosterRequested = value
        End Set
    End Property

    Private _AllowLeaveEntry As String
    Public Property AllowLeaveEntry() As String
        Get
            Return _AllowLeaveEntry
        End Get
        Set(ByVal value As String)
            _AllowLeaveEntry = value
        End Set
    End Property

    Private _EnableRosterDelivery As String
    Public Property EnableRosterDelivery() As String
        Get
            Return _EnableRosterDelivery
        End Get
        Set(ByVal value As String)
            _EnableRosterDelivery = value
        End Set
    End Property

    ''' <summary>
    ''' MinimumInternetSpeedForOnline is a threshold kept as text with no unit. Comparing it with a
    ''' measured speed needs both a parse and agreement on the unit.
    ''' </summary>
    Private _MinimumInternetSpeedForOnline As String
    Public Property MinimumInternetSpeedForOnline() As String
        Get
            Return _MinimumInternetSpeedForOnline
        End Get
        Set(ByVal value As String)
            _MinimumInternetSpeedForOnline = value
        End Set
    End Property

    Private _GeolocateEnabled As String
    Public Property GeolocateEnabled() As String
        Get
            Return _GeolocateEnabled
        End Get
        Set(ByVal value As String)
            _GeolocateEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' AllowViewBookings and AcceptBookings further down are independent strings, and setting one
    ''' does not affect the other.
    ''' </summary>
    Private _AllowViewBookings As String
    Public Property AllowViewBookings() As String
        Get
            Return _AllowViewBookings
        End Get
        Set(ByVal value As String)
            _AllowViewBookings = value
        End Set
    End Property

    Private _EnableViewNoteCases As String
    Public Property EnableViewNoteCases() As String
        Get
            Return _EnableViewNoteCases
        End Get
        Set(ByVal value As String)
            _EnableViewNoteCases = value
        End Set
    End Property

    Private _HideGeolocation As String
    Public Property HideGeolocation() As String
        Get
            Return _HideGeolocation
        End Get
        Set(ByVal value As String)
            _HideGeolocation = value
        End Set
    End Property

    ''' <summary>
    ''' This backing field matches the property name exactly, unlike the end-alarm pair above.
    ''' </summary>
    Private _Enable_Shift_Start_Alarm As String
    Public Property Enable_Shift_Start_Alarm() As String
        Get
            Return _Enable_Shift_Start_Alarm
        End Get
        Set(ByVal value As String)
            _Enable_Shift_Start_Alarm = value
        End Set
    End Property

    ''' <summary>
    ''' LeaveLeadTime and LeadTimeAddLeave further down are distinct fields. The class does not
    ''' choose between them, so readers must agree on which one applies.
    ''' </summary>
    Private _LeaveLeadTime As String
    Public Property LeaveLeadTime() As String
        Get
            Return _LeaveLeadTime
        End Get
        Set(ByVal value As String)
            _LeaveLeadTime = value
        End Set
    End Property
    Private _AcceptBookings As String
    Public Property AcceptBookings() As String
        Get
            Return _AcceptBookings
        End Get
        Set(ByVal value As String)
            _AcceptBookings = value
        End Set
    End Property

    Private _AllowViewGoalPlans As String
    Public Property AllowViewGoalPlans() As String
        Get
            Return _AllowViewGoalPlans
        End Get
        Set(ByVal value As String)
            _AllowViewGoalPlans = value
        End Set
    End Property

    ''' <summary>
    ''' Coordinator_Email holds an address as plain text that is not checked for form, so a
    ''' malformed value is stored as is.
    ''' </summary>
    Private _coordinator_email As String
    Public Property Coordinator_Email() As String
        Get
            Return _coordinator_email
        End Get
        Set(ByVal value As String)
            _coordinator_email = value
        End Set
    End Property

    Private _ViewClientDocuments As String
    Public Property ViewClientDocuments() As String
        Get
            Return _ViewClientDocuments
        End Get
        Set(ByVal value As String)
            _ViewClientDocuments = value
        End Set
    End Property

    Private _ViewClientCareplans As String
    Public Property ViewClientCareplans() As String
        Get
            Return _ViewClientCareplans
        End Get
        Set(ByVal value As String)
            _ViewClientCareplans = value
        End Set
    End Property

    Private _RestrictTravelSameDay As String
    Public Property RestrictTravelSameDay() As String
        Get
            Return _RestrictTravelSameDay
        End Get
        Set(ByVal value As String)
            _RestrictTravelSameDay = value
        End Set
    End Property
    ''' <summary>
    ''' Reflection lookups by name are case-sensitive by default, so they need HIdeCancelButton as
    ''' spelled, with the capital I.
    ''' </summary>
    Private _HIdeCancelButton As String
    Public Property HIdeCancelButton() As String
        Get
            Return _HIdeCancelButton
        End Get
        Set(ByVal value As String)
            _HIdeCancelButton = value
        End Set
    End Property

    Private _EnableRosterAvailability As String
    Public Property EnableRosterAvailability() As String
        Get
            Return _EnableRosterAvailability
        End Get
        Set(ByVal value As String)
            _EnableRosterAvailability = value
        End Set
    End Property
    ''' <summary>
    ''' SuppressEmailOnRosterNote is stored apart from EnableEmailNotification, and the class does
    ''' not decide which one wins when they disagree.
    ''' </summary>
    Private _SuppressEmailOnRosterNote As String
    Public Property SuppressEmailOnRosterNote() As String
        Get
            Return _SuppressEmailOnRosterNote
        End Get
        Set(ByVal value As String)
            _SuppressEmailOnRosterNote = value
        End Set
    End Property

    Private _AllowAddAttendee As String
    Public Property AllowAddAttendee() As String
        Get
            Return _AllowAddAttendee
        End Get
        Set(ByVal value As String)
            _AllowAddAttendee = value
        End Set
    End Property
    Private _AllowClinicalNoteEntry As String
    Public Property AllowClinicalNoteEntry() As String
        Get
            Return _AllowClinicalNoteEntry
        End Get
        Set(ByVal value As String)
            _AllowClinicalNoteEntry = value
        End Set
    End Property

    Private _GoogleAPI_Key As String
    Public Property GoogleAPI_Key() As String
        Get
            Return _GoogleAPI_Key
        End Get
        Set(ByVal value As String)
            _GoogleAPI_Key = value
        End Set
    End Property

    Private _AllowMTASaveUserPass As String
    Public Property AllowMTASaveUserPass() As String
        Get
            Return _AllowMTASaveUserPass
        End Get
        Set(ByVal value As String)
            _AllowMTASaveUserPass = value
        End Set
    End Property
    ''' <summary>
    ''' Allow_OverWrite_Existing_Availability is independent of EnableRosterAvailability above, so
    ''' setting either leaves the other untouched.
    ''' </summary>
    Private _Allow_OverWrite_Existing_Availability As String
    Public Property Allow_OverWrite_Existing_Availability() As String
        Get
            Return _Allow_OverWrite_Existing_Availability
        End Get
        Set(ByVal value As String)
            _Allow_OverWrite_Existing_Availability = value
        End Set
    End Property

    Private _UseOPNoteAsShiftReport As String
    Public Property UseOPNoteAsShiftReport() As String
        Get
            Return _UseOPNoteAsShiftReport
        End Get
        Set(ByVal value As String)
            _UseOPNoteAsShiftReport = value
        End Set
    End Property

    Private _UseServiceNoteAsShiftReport As String
    Public Property UseServiceNoteAsShiftReport() As String
        Get
            Return _UseServiceNoteAsShiftReport
        End Get
        Set(ByVal value As String)
            _UseServiceNoteAsShiftReport = value
        End Set
    End Property
    Private _EmailUnavailabilityNotification As String
    Public Property EmailUnavailabilityNotification() As String
        Get
            Return _EmailUnavailabilityNotification
        End Get
        Set(ByVal value As String)
            _EmailUnavailabilityNotification = value
        End Set
    End Property
    Private _AllowViewMobility As String
    Public Property AllowViewMobility() As String
        Get
            Return _AllowViewMobility
        End Get
        Set(ByVal value As String)
            _AllowViewMobility = value
        End Set
    End Property

    Private _AllowViewAttendee As String
    Public Property AllowViewAttendee() As String
        Get
            Return _AllowViewAttendee
        End Get
        Set(ByVal value As String)
            _AllowViewAttendee = value
        End Set
    End Property

    ''' <summary>
    ''' HideAddress, HideDOB and ShowClientPhoneInApp are unrelated strings, and the class does not
    ''' combine them into one visibility rule.
    ''' </summary>
    Private _HideAddress As String
    Public Property HideAddress() As String
        Get
            Return _HideAddress
        End Get
        Set(ByVal value As String)
            _HideAddress = value
        End Set
    End Property

    ''' <summary>
    ''' AgencyPortalText and AgencyPortal are two fields, so storing text in one does not set the
    ''' other.
    ''' </summary>
    Private _agencyportaltext As String
    Public Property AgencyPortalText() As String
        Get
            Return _agencyportaltext
        End Get
        Set(ByVal value As String)
            _agencyportaltext = value
        End Set
    End Property
    Private _agencyportal As String
    Public Property AgencyPortal() As String
        Get
            Return _agencyportal
        End Get
        Set(ByVal value As String)
            _agencyportal = value
        End Set
    End Property


    Private _HideDOB As String
    Public Property HideDOB() As String
        Get
            Return _HideDOB
        End Get
        Set(ByVal value As String)
            _HideDOB = value
        End Set
    End Property

    ''' <summary>
    ''' EnableEmailNotification is stored separately from the per-topic email fields below. The
    ''' class applies no rule that it must be set for those fields to matter.
    ''' </summary>
    Private _EnableEmailNotification As String
    Public Property EnableEmailNotification() As String
        Get
            Return _EnableEmailNotification
        End Get
        Set(ByVal value As String)
            _EnableEmailNotification = value
        End Set
    End Property

    ''' <summary>
    ''' Each topic here has a main field and an Overrides field, such as StaffLeaveEmail and
    ''' StaffLeaveEmailOverrides. The getter of one never falls back to the other, so a reader that
    ''' wants a fallback must test for Nothing itself.
    ''' </summary>
    Private _StaffLeaveEmail As String
    Public Property StaffLeaveEmail() As String
        Get
            Return _StaffLeaveEmail
        End Get
        Set(ByVal value As String)
            _StaffLeaveEmail = value
        End Set
    End Property

    Private _StaffLeaveEmailOverrides As String
    Public Property StaffLeaveEmailOverrides() As String
        Get
            Return _StaffLeaveEmailOverrides
        End Get
        Set(ByVal value As String)
            _StaffLeaveEmailOverrides = value
        End Set
    End Property

    ''' <summary>
    ''' The client-note pair works the same way. With ClientNoteEmail set and
    ''' ClientNoteEmailOverrides left at Nothing, reading the overrides property returns Nothing,
    ''' not the main address.
    ''' </summary>
    Private _ClientNoteEmail As String
    Public Property ClientNoteEmail() As String
        Get
            Return _ClientNoteEmail
        End Get
        Set(ByVal value As String)
            _ClientNoteEmail = value
        End Set
    End Property

    Private _ClientNoteEmailOverrides As String
    Public Property ClientNoteEmailOverrides() As String
        Get
            Return _ClientNoteEmailOverrides
        End Get
        Set(ByVal value As String)
            _ClientNoteEmailOverrides = value
        End Set
    End Property


    ''' <summary>
    ''' DefaultAppNoteCategory accepts any category text, and nothing checks it against a list of
    ''' categories.
    ''' </summary>
    Private _DefaultAppNoteCategory As String
    Public Property DefaultAppNoteCategory() As String
        Get
            Return _DefaultAppNoteCategory
        End Get
        Set(ByVal value As String)
            _DefaultAppNoteCategory = value
        End Set
    End Property

    Private _LeadTimeAddAvailability As String
    Public Property LeadTimeAddAvailability() As String
        Get
            Return _LeadTimeAddAvailability
        End Get
        Set(ByVal value As String)
            _LeadTimeAddAvailability = value
        End Set
    End Property

    Private _LeadTimeAddLeave As String
    Public Property LeadTimeAddLeave() As String
        Get
            Return _LeadTimeAddLeave
        End Get
        Set(ByVal value As String)
            _LeadTimeAddLeave = value
        End Set
    End Property

    ''' <summary>
    ''' ShiftNoteEmailOverrides, AvailabilityEmailOverrides and RecordIncidentEmailOverrides pair
    ''' with ShiftNoteEmail, AvailabilityEmail and RecordIncidentEmail below, in the same way as the
    ''' staff-leave pair.
    ''' </summary>
    Private _ShiftNoteEmailOverrides As String
    Public Property ShiftNoteEmailOverrides() As String
        Get
            Return _ShiftNoteEmailOverrides
        End Get
        Set(ByVal value As String)
            _ShiftNoteEmailOverrides = value
        End Set
    End Property

    Private _AvailabilityEmailOverrides As String
    Public Property AvailabilityEmailOverrides() As String
        Get
            Return _AvailabilityEmailOverrides
        End Get
        Set(ByVal value As String)
            _AvailabilityEmailOverrides = value
        End Set
    End Property
    Private _RecordIncidentEmailOverrides As String
    Public Property RecordIncidentEmailOverrides() As String
        Get
            Return _RecordIncidentEmailOverrides
        End Get
        Set(ByVal value As String)
            _RecordIncidentEmailOverrides = value
        End Set
    End Property

    Private _ShiftNoteEmail As String
    Public Property ShiftNoteEmail() As String
        Get
            Return _ShiftNoteEmail
        End Get
        Set(ByVal value As String)
            _ShiftNoteEmail = value
        End Set
    End Property

    Private _AvailabilityEmail As String
    Public Property AvailabilityEmail() As String
        Get
            Return _AvailabilityEmail
        End Get
        Set(ByVal value As String)
            _AvailabilityEmail = value
        End Set
    End Property

    Private _RecordIncidentEmail As String
    Public Property RecordIncidentEmail() As String
        Get
            Return _RecordIncidentEmail
        End Get
        Set(ByVal value As String)
            _RecordIncidentEmail = value
        End Set
    End Property

    ''' <summary>
    ''' PolicyLink is kept as text with no check that it forms a valid address.
    ''' </summary>
    Private _PolicyLink As String
    Public Property PolicyLink() As String
        Get
            Return _PolicyLink
        End Get
        Set(ByVal value As String)
            _PolicyLink = value
        End Set
    End Property

    ''' <summary>
    ''' UserOverrideIncidentEmail, OverrideIncientEmail and RecordIncidentEmailOverrides are three
    ''' separate fields with no link between them. Code choosing an incident address must pick among
    ''' them itself.
    ''' </summary>
    Private _UserOverrideIncidentEmail As String
    Public Property UserOverrideIncidentEmail() As String
        Get
            Return _UserOverrideIncidentEmail
        End Get
        Set(ByVal value As String)
            _UserOverrideIncidentEmail = value
        End Set
    End Property

    ''' <summary>
    ''' OverrideIncientEmail is spelled this way in both the field and the property, so every
    ''' reference must use that spelling.
    ''' </summary>
    Private _OverrideIncientEmail As String
    Public Property OverrideIncientEmail() As String
        Get
            Return _OverrideIncientEmail
        End Get
        Set(ByVal value As String)
            _OverrideIncientEmail = value
        End Set
    End Property

End Class

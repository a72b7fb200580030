Imports System.Web.Services

'**************************************************
'Generic roster info
'**************************************************
<Serializable()>
Public Class Roster_Info
    ''' <summary>
    ''' Roster_Info holds one roster entry as text values. Every property is a direct get and set of
    ''' its backing field, with no checks, trimming or conversion, so any string, including Nothing
    ''' or an empty string, is stored and returned unchanged. A new instance has every field at
    ''' Nothing until a caller sets it. Each field is declared with Dim, which at class level makes
    ''' it private, so the properties are the only way in from outside.
    ''' </summary>
    Dim _RecordNo As String
    Public Property RecordNo() As String
        Get
            Return _RecordNo
        End Get
        Set(ByVal Value As String)
            _RecordNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Roster_Date is kept as a string, so its format is whatever the filler supplies. Nothing here
    ''' ties it to DayNo, Monthno or YearNo. Those are set separately and can disagree with it
    ''' unless the code that fills them sets all four from the same value.
    ''' </summary>
    Dim _Roster_Date As String
    Public Property Roster_Date() As String
        Get
            Return _Roster_Date
        End Get
        Set(ByVal Value As String)
            _Roster_Date = Value
        End Set
    End Property
    Dim _ServiceType As String
    Public Property ServiceType() As String
        Get
            Return _ServiceType
        End Get
        Set(ByVal Value As String)
            _ServiceType = Value
        End Set
    End Property
    Dim _Service_Detail As String
    Public Property Service_Detail() As String
        Get
            Return _Service_Detail
        End Get
        Set(ByVal Value As String)
            _Service_Detail = Value
        End Set
    End Property
    ''' <summary>
    ''' Start_Time and Duration are separate strings, and no end time is derived from them here.
    ''' Code that needs one must parse both itself, in the same format the writer used.
    ''' </summary>
    Dim _start_time As String
    Public Property Start_Time() As String
        Get
            Return _start_time
        End Get
        Set(ByVal Value As String)
            _start_time = Value
        End Set
    End Property
    Dim _duration As String
    Public Property Duration() As String
        Get
            Return _duration
        End Get
        Set(ByVal Value As String)
            _duration = Value
        End Set
    End Property
    Dim _Carer_code As String
    Public Property Carer_code() As String
        Get
            Return _Carer_code
        End Get
        Set(ByVal Value As String)
            _Carer_code = Value
        End Set
    End Property

    ''' <summary>
    ''' Client_code and Actual_Client_Code are independent fields. Setting one never updates the
    ''' other, so a reader must choose which one it wants.
    ''' </summary>
    Dim _client_Code As String
    Public Property Client_code() As String
        Get
            Return _client_Code
        End Get
        Set(ByVal Value As String)
            _client_Code = Value
        End Set
    End Property
    ''' <summary>
    ''' Group_Recipients starts as Nothing, so a caller must assign a list before adding to it. The
    ''' getter hands back the stored list itself, not a copy. Adding or removing items through it
    ''' changes this Roster_Info, and two rosters given the same list share every later change.
    ''' </summary>
    Dim _Recipients As List(Of Group_Recipient)
    Public Property Group_Recipients() As List(Of Group_Recipient)
        Get
            Return _Recipients
        End Get
        Set(ByVal Value As List(Of Group_Recipient))
            _Recipients = Value
        End Set
    End Property
    Dim _Program As String
    Public Property Program() As String
        Get
            Return _Program
        End Get
        Set(ByVal Value As String)
            _Program = Value
        End Set
    End Property
    Dim _DayNo As String
    Public Property DayNo() As String
        Get
            Return _DayNo
        End Get
        Set(ByVal Value As String)
            _DayNo = Value
        End Set
    End Property
    Dim _MonthNo As String
    ''' <summary>
    ''' The public name Monthno differs in case from its backing field _MonthNo. VB identifiers are
    ''' case-insensitive, but serializers and case-sensitive callers see the property name exactly
    ''' as written here.
    ''' </summary>
    Public Property Monthno() As String
        Get
            Return _MonthNo
        End Get
        Set(ByVal Value As String)
            _MonthNo = Value
        End Set
    End Property
    Dim _YearNo As String
    Public Property YearNo() As String
        Get
            Return _YearNo
        End Get
        Set(ByVal Value As String)
            _YearNo = Value
        End Set
    End Property
    Dim _block As String
    ''' <summary>
    ''' blockNo is backed by _block. The public name and the field name differ, so renaming one does
    ''' not rename the other.
    ''' </summary>
    Public Property blockNo() As String
        Get
            Return _block
        End Get
        Set(ByVal Value As String)
            _block = Value
        End Set
    End Property
    ''' <summary>
    ''' Notes is free text with no length limit in this class. Any limit comes from wherever the
    ''' value is stored or shown.
    ''' </summary>
    Dim _Notes As String
    Public Property Notes() As String
        Get
            Return _Notes
        End Get
        Set(ByVal Value As String)
            _Notes = Value
        End Set
    End Property
    Dim _Roster_Type As String
    Public Property Roster_Type() As String
        Get
            Return _Roster_Type
        End Get
        Set(ByVal Value As String)
            _Roster_Type = Value
        End Set
    End Property
    ''' <summary>
    ''' Started and Completed are strings rather than Booleans, so this class accepts any text. Code
    ''' reading them must agree with the writers on which values are used.
    ''' </summary>
    Dim _started As String
    Public Property Started() As String
        Get
            Return _started
        End Get
        Set(ByVal Value As String)
            _started = Value
        End Set
    End Property
    ''' <summary>
    ''' Completed is backed by the field _Completeted. Runtime formatter serialization of this
    ''' Serializable class records fields by name, so renaming that field changes the stored form
    ''' even though the property name stays the same.
    ''' </summary>
    Dim _Completeted As String
    Public Property Completed() As String
        Get
            Return _Completeted
        End Get
        Set(ByVal Value As String)
            _Completeted = Value
        End Set
    End Property
    ''' <summary>
    ''' Actual_Client_Code is a separate field from Client_code, and neither is filled from the
    ''' other here.
    ''' </summary>
    Dim _Actual_Client_Code As String
    Public Property Actual_Client_Code() As String
        Get
            Return _Actual_Client_Code
        End Get
        Set(ByVal Value As String)
            _Actual_Client_Code = Value
        End Set
    End Property
    Dim _UniqueID As String
    Public Property UniqueID() As String
        Get
            Return _UniqueID
        End Get
        Set(ByVal Value As String)
            _UniqueID = Value
        End Set
    End Property
    Dim _servicesetting As String
    Public Property servicesetting() As String
        Get
            Return _servicesetting
        End Get
        Set(ByVal Value As String)
            _servicesetting = Value
        End Set
    End Property
    ''' <summary>
    ''' TA_LOGINMODE and TA_EXCLUDEGEOLOCATION hold text like the rest of the class. Nothing here
    ''' limits them to a fixed set of values or gives them a default.
    ''' </summary>
    Dim _TA_LOGINMODE As String
    Public Property TA_LOGINMODE() As String
        Get
            Return _TA_LOGINMODE
        End Get
        Set(ByVal Value As String)
            _TA_LOGINMODE = Value
        End Set
    End Property
    Dim _TA_EXCLUDEGEOLOCATION As String
    Public Property TA_EXCLUDEGEOLOCATION() As String
        Get
            Return _TA_EXCLUDEGEOLOCATION
        End Get
        Set(ByVal Value As String)
            _TA_EXCLUDEGEOLOCATION = Value
        End Set
    End Property
    ''' <summary>
    ''' Group_Alerts is a plain string kept apart from the Group_Recipients list. Changing the list
    ''' does not touch this value.
    ''' </summary>
    Dim _Group_Alerts As String
    Public Property Group_Alerts() As String
        Get
            Return _Group_Alerts
        End Get
        Set(ByVal Value As String)
            _Group_Alerts = Value
        End Set
    End Property
    Dim _KM As String
    Public Property KM() As String
        Get
            Return _KM
        End Get
        Set(ByVal Value As String)
            _KM = Value
        End Set
    End Property
    Dim _InfoOnly As String
    Public Property InfoOnly() As String
        Get
            Return _InfoOnly
        End Get
        Set(ByVal Value As String)
            _InfoOnly = Value
        End Set
    End Property
    Dim _address As String
    Public Property Address() As String
        Get
            Return _address
        End Get
        Set(ByVal Value As String)
            _address = Value
        End Set
    End Property
    Dim _Debtor As String
    Public Property Debtor() As String
        Get
            Return _Debtor
        End Get
        Set(ByVal Value As String)
            _Debtor = Value
        End Set
    End Property
    ''' <summary>
    ''' Fee is a string, so no rounding, currency handling or numeric check happens here.
    ''' DisplayFeeInApp and DisplayDebtorInApp are separate fields, and nothing in this class hides
    ''' or clears Fee or Debtor based on them.
    ''' </summary>
    Dim _Fee As String
    Public Property Fee() As String
        Get
            Return _Fee
        End Get
        Set(ByVal Value As String)
            _Fee = Value
        End Set
    End Property
    Dim _DisplayFeeInApp As String
    Public Property DisplayFeeInApp() As String
        Get
            Return _DisplayFeeInApp
        End Get
        Set(ByVal Value As String)
            _DisplayFeeInApp = Value
        End Set
    End Property
    Dim _DisplayDebtorInApp As String
    Public Property DisplayDebtorInApp() As String
        Get
            Return _DisplayDebtorInApp
        End Get
        Set(ByVal Value As String)
            _DisplayDebtorInApp = Value
        End Set
    End Property
    Dim _minorgroup As String
    Public Property MinorGroup() As String
        Get
            Return _minorgroup
        End Get
        Set(ByVal Value As String)
            _minorgroup = Value
        End Set
    End Property
    Dim _ItemType As String
    Public Property ItemType() As String
        Get
            Return _ItemType
        End Get
        Set(ByVal Value As String)
            _ItemType = Value
        End Set
    End Property
    Dim _MTAServiceType As String
    Public Property MTAServiceType() As String
        Get
            Return _MTAServiceType
        End Get
        Set(ByVal Value As String)
            _MTAServiceType = Value
        End Set
    End Property
    Dim _MyOwnCarStatus As String
    Public Property MyOwnCarStatus() As String
        Get
            Return _MyOwnCarStatus
        End Get
        Set(ByVal Value As String)
            _MyOwnCarStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Disable_Shift_Start_Alarm and Disable_Shift_End_Alarm are stored independently as text, so
    ''' either can be set without the other.
    ''' </summary>
    Dim _Disable_Shift_Start_Alarm As String
    Public Property Disable_Shift_Start_Alarm() As String
        Get
            Return _Disable_Shift_Start_Alarm
        End Get
        Set(ByVal Value As String)
            _Disable_Shift_Start_Alarm = Value
        End Set
    End Property
    Dim _Disable_Shift_End_Alarm As String
    Public Property Disable_Shift_End_Alarm() As String
        Get
            Return _Disable_Shift_End_Alarm
        End Get
        Set(ByVal Value As String)
            _Disable_Shift_End_Alarm = Value
        End Set
    End Property
    Dim _TA_MultiShift As String
    Public Property TA_MultiShift() As String
        Get
            Return _TA_MultiShift
        End Get
        Set(ByVal Value As String)
            _TA_MultiShift = Value
        End Set
    End Property
    Dim _ACCOUNTINGIDENTIFIER As String
    Public Property ACCOUNTINGIDENTIFIER() As String
        Get
            Return _ACCOUNTINGIDENTIFIER
        End Get
        Set(ByVal Value As String)
            _ACCOUNTINGIDENTIFIER = Value
        End Set
    End Property
    Dim _RunsheetAlerts As String
    Public Property RunsheetAlerts() As String
        Get
            Return _RunsheetAlerts
        End Get
        Set(ByVal Value As String)
            _RunsheetAlerts = Value
        End Set
    End Property
    Dim _PersonId As String
    Public Property PersonId() As String
        Get
            Return _PersonId
        End Get
        Set(ByVal Value As String)
            _PersonId = Value
        End Set
    End Property
    ''' <summary>
    ''' Actual_Start and Actual_End sit beside Start_Time and Duration without any link. Setting the
    ''' actual times leaves the planned values unchanged, and no difference between them is worked
    ''' out here.
    ''' </summary>
    Dim _Actual_Start As String
    Public Property Actual_Start() As String
        Get
            Return _Actual_Start
        End Get
        Set(ByVal Value As String)
            _Actual_Start = Value
        End Set
    End Property
    Dim _Actual_End As String
    Public Property Actual_End() As String
        Get
            Return _Actual_End
        End Get
        Set(ByVal Value As String)
            _Actual_End = Value
        End Set
    End Property
    ''' <summary>
    ''' appexclude1 and ExcludeFromAppLogging are separate fields, and neither is derived from the
    ''' other.
    ''' </summary>
    Dim _appexclude1 As String
    Public Property appexclude1() As String
        Get
            Return _appexclude1
        End Get
        Set(ByVal Value As String)
            _appexclude1 = Value
        End Set
    End Property
    Dim _ExcludeFromAppLogging As String
    Public Property ExcludeFromAppLogging() As String
        Get
            Return _ExcludeFromAppLogging
        End Get
        Set(ByVal Value As String)
            _ExcludeFromAppLogging = Value
        End Set
    End Property
    Dim _ForceShiftReport As String
    Public Property ForceShiftReport() As String
        Get
            Return _ForceShiftReport
        End Get
        Set(ByVal Value As String)
            _ForceShiftReport = Value
        End Set
    End Property
    ''' <summary>
    ''' HasServiceNotes is stored independently of Notes. It can say one thing while Notes holds
    ''' another, because nothing here keeps them in step.
    ''' </summary>
    Dim _HasServiceNotes As String
    Public Property HasServiceNotes() As String
        Get
            Return _HasServiceNotes
        End Get
        Set(ByVal Value As String)
            _HasServiceNotes = Value
        End Set
    End Property
End Class

''' <summary>
''' Roster_Recipient carries one person's details as strings, with the same pass-through properties
''' and Nothing defaults as Roster_Info. Unlike Roster_Info, it has no Serializable attribute. The
''' runtime formatters that require that attribute will refuse this type, so it cannot go through
''' them unless the attribute is added.
''' </summary>
Public Class Roster_Recipient
    Dim _RecordNo As String
    Public Property RecordNo() As String
        Get
            Return _RecordNo
        End Get
        Set(ByVal Value As String)
            _RecordNo = Value
        End Set
    End Property
    Dim _AccountNo As String
    Public Property AccountNo() As String
        Get
            Return _AccountNo
        End Get
        Set(ByVal Value As String)
            _AccountNo = Value
        End Set
    End Property
    Dim _title As String
    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal Value As String)
            _title = Value
        End Set
    End Property
    Dim _First_Name As String
    Public Property FirstName() As String
        Get
            Return _First_Name
        End Get
        Set(ByVal Value As String)
            _First_Name = Value
        End Set
    End Property
    Dim _LastName As String
    Public Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(ByVal Value As String)
            _LastName = Value
        End Set
    End Property
    Dim _PreferredName As String
    Public Property PreferredName() As String
        Get
            Return _PreferredName
        End Get
        Set(ByVal Value As String)
            _PreferredName = Value
        End Set
    End Property
    Dim _ServiceType As String
    Public Property ServiceType() As String
        Get
            Return _ServiceType
        End Get
        Set(ByVal Value As String)
            _ServiceType = Value
        End Set
    End Property
    ''' <summary>
    ''' Job_Timing and ServiceType are plain strings copied in by the caller. This class does not
    ''' derive them from any roster entry.
    ''' </summary>
    Dim _Job_Timing As String
    Public Property Job_Timing() As String
        Get
            Return _Job_Timing
        End Get
        Set(ByVal Value As String)
            _Job_Timing = Value
        End Set
    End Property
    Dim _Email As String
    Public Property Email() As String
        Get
            Return _Email
        End Get
        Set(ByVal Value As String)
            _Email = Value
        End Set
    End Property
    ''' <summary>
    ''' RECIPIENT_COORDINATOR and Cordinator_Email are separate fields. Changing one leaves the
    ''' other as it was.
    ''' </summary>
    Dim _RECIPIENT_COORDINATOR As String
    Public Property RECIPIENT_COORDINATOR() As String
        Get
            Return _RECIPIENT_COORDINATOR
        End Get
        Set(ByVal Value As String)
            _RECIPIENT_COORDINATOR = Value
        End Set
    End Property
    ''' <summary>
    ''' Cordinator_Email is backed by COEmail, the one field in this class without a leading
    ''' underscore. It is still private, because Dim at class level declares a private field.
    ''' </summary>
    Dim COEmail As String
    Public Property Cordinator_Email() As String
        Get
            Return COEmail
        End Get
        Set(ByVal Value As String)
            COEmail = Value
        End Set
    End Property
    Dim _Careplanchange As String
    Public Property Careplanchange() As String
        Get
            Return _Careplanchange
        End Get
        Set(ByVal Value As String)
            _Careplanchange = Value
        End Set
    End Property
    Dim _Mobility As String
    Public Property Mobility() As String
        Get
            Return _Mobility
        End Get
        Set(ByVal Value As String)
            _Mobility = Value
        End Set
    End Property
    Dim _RosterNotes As String
    Public Property RosterNotes() As String
        Get
            Return _RosterNotes
        End Get
        Set(ByVal Value As String)
            _RosterNotes = Value
        End Set
    End Property
    Dim _SpecialConsiderations As String
    Public Property SpecialConsiderations() As String
        Get
            Return _SpecialConsiderations
        End Get
        Set(ByVal Value As String)
            _SpecialConsiderations = Value
        End Set
    End Property
    ''' <summary>
    ''' Care_Plan_Alerts is backed by _careplan_Alert. The public and private names differ, so
    ''' searching for one will not find the other.
    ''' </summary>
    Dim _careplan_Alert As String
    Public Property Care_Plan_Alerts() As String
        Get
            Return _careplan_Alert
        End Get
        Set(ByVal Value As String)
            _careplan_Alert = Value
        End Set
    End Property
    ''' <summary>
    ''' PinCode, DateOfBirth and Age are stored as given. Age is not computed from DateOfBirth, so
    ''' the two can disagree unless the code that fills them sets both from the same source.
    ''' </summary>
    Dim _PinCode As String
    Public Property PinCode() As String
        Get
            Return _PinCode
        End Get
        Set(ByVal Value As String)
            _PinCode = Value
        End Set
    End Property
    Dim _DateOfBirth As String
    Public Property DateOfBirth() As String
        Get
            Return _DateOfBirth
        End Get
        Set(ByVal Value As String)
            _DateOfBirth = Value
        End Set
    End Property
    Dim _Age As String
    Public Property Age() As String
        Get
            Return _Age
        End Get
        Set(ByVal Value As String)
            _Age = Value
        End Set
    End Property
End Class

''' <summary>
''' Task is a plain holder whose fields are declared Private explicitly. That behaves the same as
''' the Dim fields in the classes above. RosterRecordNo and RecordNo are separate values, and
''' nothing here checks either against a Roster_Info.
''' </summary>
Public Class Task
    Private _rosterRecordno As String
    Public Property RosterRecordNo() As String
        Get
            Return _rosterRecordno
        End Get
        Set(ByVal Value As String)
            _rosterRecordno = Value
        End Set
    End Property
    Private _Recordno As String
    Public Property RecordNo() As String
        Get
            Return _Recordno
        End Get
        Set(ByVal Value As String)
            _Recordno = Value
        End Set
    End Property
    ''' <summary>
    ''' TaskCOmplete is text, so any value is accepted. The property keeps that capitalisation, and
    ''' serialized output and case-sensitive callers use it exactly as written.
    ''' </summary>
    Private _TaskCOmplete As String
    Public Property TaskCOmplete() As String
        Get
            Return _TaskCOmplete
        End Get
        Set(ByVal Value As String)
            _TaskCOmplete = Value
        End Set
    End Property

    Private _TaskDetail As String
    Public Property TaskDetail() As String
        Get
            Return _TaskDetail
        End Get
        Set(ByVal Value As String)
            _TaskDetail = Value
        End Set
    End Property
    ''' <summary>
    ''' client_code here starts in lowercase, while Roster_Info uses Client_code. VB code matches
    ''' either spelling, but serialized names and case-sensitive callers treat them as different
    ''' members.
    ''' </summary>
    Private _Client_code As String
    Public Property client_code() As String
        Get
            Return _Client_code
        End Get
        Set(ByVal Value As String)
            _Client_code = Value
        End Set
    End Property
End Class

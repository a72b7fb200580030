''' <summary>
''' Holds one roster group's values: record-number bounds, carer and client codes, a date, a
''' start-time range, a count, and staff, people and service-setting text. Every value except
''' No_Of_Rosters is a string kept exactly as assigned. The class computes neither the count nor the
''' bounds, so whoever fills it must supply values that agree with each other.
''' </summary>
Public Class Roster_Group
    Private _RecordNo As String
    Public Property RecordNo() As String
        Get
            Return _RecordNo
        End Get
        Set(ByVal value As String)
            _RecordNo = value
        End Set
    End Property
    ''' <summary>
    ''' Min_RecordNo and Max_RecordNo are strings, so comparing them directly orders them as text.
    ''' For example, "9" sorts after "10", so a caller that needs numeric order must parse both
    ''' first.
    ''' </summary>
    Private _MinRecordNo As String
    Public Property Min_RecordNo() As String
        Get
            Return _MinRecordNo
        End Get
        Set(ByVal value As String)
            _MinRecordNo = value
        End Set
    End Property
    Private _Max_RecordNo As String
    Public Property Max_RecordNo() As String
        Get
            Return _Max_RecordNo
        End Get
        Set(ByVal value As String)
            _Max_RecordNo = value
        End Set
    End Property
    ''' <summary>
    ''' The CarerCode property is backed by _carer, so a search for one name will not find the
    ''' other.
    ''' </summary>
    Private _carer As String
    Public Property CarerCode() As String
        Get
            Return _carer
        End Get
        Set(ByVal value As String)
            _carer = value
        End Set
    End Property

    Private _ClientCode As String
    Public Property ClientCode() As String
        Get
            Return _ClientCode
        End Get
        Set(ByVal value As String)
            _ClientCode = value
        End Set
    End Property

    Private _RosterDate As String
    Public Property RosterDate() As String
        Get
            Return _RosterDate
        End Get
        Set(ByVal value As String)
            _RosterDate = value
        End Set
    End Property
    ''' <summary>
    ''' Min_Start_Time pairs with Max_StartTime, and nothing checks that the minimum is not later
    ''' than the maximum.
    ''' </summary>
    Private _Min_Start_Time As String
    Public Property Min_Start_Time() As String
        Get
            Return _Min_Start_Time
        End Get
        Set(ByVal value As String)
            _Min_Start_Time = value
        End Set
    End Property
    ''' <summary>
    ''' No_Of_Rosters defaults to 0 when never set, which a reader cannot tell apart from a group
    ''' that was given 0.
    ''' </summary>
    Private _rosters As Integer
    Public Property No_Of_Rosters() As Integer
        Get
            Return _rosters
        End Get
        Set(ByVal value As Integer)
            _rosters = value
        End Set
    End Property
    Private _max_Start_Time As String
    Public Property Max_StartTime() As String
        Get
            Return _max_Start_Time
        End Get
        Set(ByVal value As String)
            _max_Start_Time = value
        End Set
    End Property
    Private _StaffId As String
    Public Property StaffId() As String
        Get
            Return _StaffId
        End Get
        Set(ByVal value As String)
            _StaffId = value
        End Set
    End Property
    Private _PeopleID As String
    Public Property PeopleID() As String
        Get
            Return _PeopleID
        End Get
        Set(ByVal value As String)
            _PeopleID = value
        End Set
    End Property
    Private _ServiceSetting As String
    Public Property ServiceSetting() As String
        Get
            Return _ServiceSetting
        End Get
        Set(ByVal value As String)
            _ServiceSetting = value
        End Set
    End Property
End Class

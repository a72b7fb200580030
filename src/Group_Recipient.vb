''' <summary>
''' Holds one recipient's entry on a group roster as plain text: identity values (Name, AccountNo,
''' RecordNo, Personid), trip details (pick-up and drop-off addresses, vehicle, odometer readings,
''' times), and status and coordinator contact. Every property is a direct get/set over a private
''' String field, with no validation, conversion or defaulting. Each value therefore stays Nothing
''' until it is assigned and is returned exactly as stored. No member reads another, so the order in
''' which properties are set does not change the result.
''' </summary>
Public Class Group_Recipient
    Private _name As String
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Private _AccountNo As String
    Public Property AccountNo() As String
        Get
            Return _AccountNo
        End Get
        Set(ByVal Value As String)
            _AccountNo = Value
        End Set
    End Property

    Private _RecordNo As String
    Public Property RecordNo() As String
        Get
            Return _RecordNo
        End Get
        Set(ByVal Value As String)
            _RecordNo = Value
        End Set
    End Property


    Private _rosterType As String
    Public Property RosterType() As String
        Get
            Return _rosterType
        End Get
        Set(ByVal Value As String)
            _rosterType = Value
        End Set
    End Property


    Private _PickUpAddress1 As String
    Public Property PickUpAddress1() As String
        Get
            Return _PickUpAddress1
        End Get
        Set(ByVal Value As String)
            _PickUpAddress1 = Value
        End Set
    End Property

    Private _DropOffAddress1 As String
    Public Property DropOffAddress1() As String
        Get
            Return _DropOffAddress1
        End Get
        Set(ByVal Value As String)
            _DropOffAddress1 = Value
        End Set
    End Property


    Private _VehicleCode As String
    Public Property VehicleCode() As String
        Get
            Return _VehicleCode
        End Get
        Set(ByVal Value As String)
            _VehicleCode = Value
        End Set
    End Property


    ''' <summary>
    ''' StartODO and EndODO are independent text, and no distance is derived here. With StartODO
    ''' "1200" and EndODO "1250", the 50 travelled must be computed by the caller after parsing.
    ''' Comparing the raw strings orders them lexically, so "999" sorts after "1250".
    ''' </summary>
    Private _StartODO As String
    Public Property StartODO() As String
        Get
            Return _StartODO
        End Get
        Set(ByVal Value As String)
            _StartODO = Value
        End Set
    End Property


    Private _EndODO As String
    Public Property EndODO() As String
        Get
            Return _EndODO
        End Get
        Set(ByVal Value As String)
            _EndODO = Value
        End Set
    End Property

    ''' <summary>
    ''' AppointmentTime, Start_Time and roster_date are kept as unparsed strings, so their format is
    ''' whatever the caller supplied. Ordinal string ordering puts "10:00" before "9:30", so parse
    ''' these values before sorting or comparing them.
    ''' </summary>
    Private _appointmentTime As String
    Public Property AppointmentTime() As String
        Get
            Return _appointmentTime
        End Get
        Set(ByVal Value As String)
            _appointmentTime = Value
        End Set
    End Property


    Private _Status As String
    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal Value As String)
            _Status = Value
        End Set
    End Property

    ''' <summary>
    ''' The e-mail text is stored without any format check; both an empty string and Nothing are
    ''' accepted, and they remain distinct values.
    ''' </summary>
    Private _Coordinator_Email As String
    Public Property Coordinator_Email() As String
        Get
            Return _Coordinator_Email
        End Get
        Set(ByVal Value As String)
            _Coordinator_Email = Value
        End Set
    End Property


    Private _RECIPIENT_CoOrdinator As String
    Public Property RECIPIENT_CoOrdinator() As String
        Get
            Return _RECIPIENT_CoOrdinator
        End Get
        Set(ByVal Value As String)
            _RECIPIENT_CoOrdinator = Value
        End Set
    End Property

    ''' <summary>
    ''' The property is spelled Personid while its field is _PersonId; code that binds or serializes
    ''' by property name must use the Personid spelling.
    ''' </summary>
    Private _PersonId As String
    Public Property Personid() As String
        Get
            Return _PersonId
        End Get
        Set(ByVal Value As String)
            _PersonId = Value
        End Set
    End Property

    Private _mobility As String
    Public Property Mobility() As String
        Get
            Return _mobility
        End Get
        Set(ByVal Value As String)
            _mobility = Value
        End Set
    End Property

    Private _Start_Time As String
    Public Property Start_Time() As String
        Get
            Return _Start_Time
        End Get
        Set(ByVal Value As String)
            _Start_Time = Value
        End Set
    End Property


    ''' <summary>
    ''' The roster_date property reads and writes a field named _date, so searching for a field
    ''' named after the property will not find it.
    ''' </summary>
    Private _date As String
    Public Property roster_date() As String
        Get
            Return _date
        End Get
        Set(ByVal Value As String)
            _date = Value
        End Set
    End Property


    Private _ServiceSettings As String
    Public Property ServiceSettings() As String
        Get
            Return _ServiceSettings
        End Get
        Set(ByVal Value As String)
            _ServiceSettings = Value
        End Set
    End Property

End Class

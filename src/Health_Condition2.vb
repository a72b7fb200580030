' Continues the health condition answers as text for falls, feet, vaccinations and driving. Each
' section opens with a not-applicable flag, followed by its answer, any count or dates, and
' comments. All properties are plain get/set pairs over private Strings, so nothing is validated,
' parsed or cleared when a flag changes, and each value stays Nothing until assigned. Fields do
' not reference one another, so setting them in any order produces the same object.
Imports System.Web.Script.Serialization
Public Class Health_Condition2
    ''' <summary>
    ''' Setting HC_Falls_NotApplicable does not reset HC_Falls, HC_FallsNumber or HC_FallsComments.
    ''' A record can carry both a not-applicable flag and fall details, and readers must apply the
    ''' flag themselves.
    ''' </summary>
    Private _HC_Falls_NotApplicable As String
    Public Property HC_Falls_NotApplicable() As String
        Get
            Return _HC_Falls_NotApplicable
        End Get
        Set(ByVal Value As String)
            _HC_Falls_NotApplicable = Value
        End Set
    End Property


    Private _HC_Falls As String
    Public Property HC_Falls() As String
        Get
            Return _HC_Falls
        End Get
        Set(ByVal Value As String)
            _HC_Falls = Value
        End Set
    End Property


    ''' <summary>
    ''' HC_FallsNumber is a count held as text, so "2" and " 2" are different values here, and any
    ''' arithmetic needs parsing first.
    ''' </summary>
    Private _HC_FallsNumber As String
    Public Property HC_FallsNumber() As String
        Get
            Return _HC_FallsNumber
        End Get
        Set(ByVal Value As String)
            _HC_FallsNumber = Value
        End Set
    End Property


    Private _HC_FallsComments As String
    Public Property HC_FallsComments() As String
        Get
            Return _HC_FallsComments
        End Get
        Set(ByVal Value As String)
            _HC_FallsComments = Value
        End Set
    End Property


    Private _HC_Feet_NotApplicable As String
    Public Property HC_Feet_NotApplicable() As String
        Get
            Return _HC_Feet_NotApplicable
        End Get
        Set(ByVal Value As String)
            _HC_Feet_NotApplicable = Value
        End Set
    End Property


    Private _HC_Feet As String
    Public Property HC_Feet() As String
        Get
            Return _HC_Feet
        End Get
        Set(ByVal Value As String)
            _HC_Feet = Value
        End Set
    End Property


    Private _HC_FeetComments As String
    Public Property HC_FeetComments() As String
        Get
            Return _HC_FeetComments
        End Get
        Set(ByVal Value As String)
            _HC_FeetComments = Value
        End Set
    End Property


    ''' <summary>
    ''' Each vaccine has a pair of fields, an answer and a matching _Date string. The pair is not
    ''' checked for consistency, so a date can exist without an answer, or an answer without a date.
    ''' </summary>
    Private _HC_Vaccinations_NotApplicable As String
    Public Property HC_Vaccinations_NotApplicable() As String
        Get
            Return _HC_Vaccinations_NotApplicable
        End Get
        Set(ByVal Value As String)
            _HC_Vaccinations_NotApplicable = Value
        End Set
    End Property


    Private _HC_Vac_Influenza As String
    Public Property HC_Vac_Influenza() As String
        Get
            Return _HC_Vac_Influenza
        End Get
        Set(ByVal Value As String)
            _HC_Vac_Influenza = Value
        End Set
    End Property


    ''' <summary>
    ''' The vaccination dates are unparsed strings whose format depends on the caller. String
    ''' ordering is not date ordering, so parse these values before comparing or sorting them.
    ''' </summary>
    Private _HC_Vac_Influenza_Date As String
    Public Property HC_Vac_Influenza_Date() As String
        Get
            Return _HC_Vac_Influenza_Date
        End Get
        Set(ByVal Value As String)
            _HC_Vac_Influenza_Date = Value
        End Set
    End Property


    Private _HC_Vac_Pneumo As String
    Public Property HC_Vac_Pneumo() As String
        Get
            Return _HC_Vac_Pneumo
        End Get
        Set(ByVal Value As String)
            _HC_Vac_Pneumo = Value
        End Set
    End Property

    Private _HC_Vac_Pneumo_Date As String
    Public Property HC_Vac_Pneumo_Date() As String
        Get
            Return _HC_Vac_Pneumo_Date
        End Get
        Set(ByVal Value As String)
            _HC_Vac_Pneumo_Date = Value
        End Set
    End Property


    Private _HC_Vac_Tetanus As String
    Public Property HC_Vac_Tetanus() As String
        Get
            Return _HC_Vac_Tetanus
        End Get
        Set(ByVal Value As String)
            _HC_Vac_Tetanus = Value
        End Set
    End Property


    Private _HC_Vac_Tetanus_Date As String
    Public Property HC_Vac_Tetanus_Date() As String
        Get
            Return _HC_Vac_Tetanus_Date
        End Get
        Set(ByVal Value As String)
            _HC_Vac_Tetanus_Date = Value
        End Set
    End Property


    ''' <summary>
    ''' HC_Vac_Other holds whatever vaccine text the caller supplies, with HC_Vac_Other_Date as its
    ''' only companion. There is no list, so a second vaccine of this kind has no slot of its own.
    ''' </summary>
    Private _HC_Vac_Other As String
    Public Property HC_Vac_Other() As String
        Get
            Return _HC_Vac_Other
        End Get
        Set(ByVal Value As String)
            _HC_Vac_Other = Value
        End Set
    End Property

    Private _HC_Vac_Other_Date As String
    Public Property HC_Vac_Other_Date() As String
        Get
            Return _HC_Vac_Other_Date
        End Get
        Set(ByVal Value As String)
            _HC_Vac_Other_Date = Value
        End Set
    End Property


    Private _HC_Driving_NotApplicable As String
    Public Property HC_Driving_NotApplicable() As String
        Get
            Return _HC_Driving_NotApplicable
        End Get
        Set(ByVal Value As String)
            _HC_Driving_NotApplicable = Value
        End Set
    End Property


    Private _HC_Driving As String
    Public Property HC_Driving() As String
        Get
            Return _HC_Driving
        End Get
        Set(ByVal Value As String)
            _HC_Driving = Value
        End Set
    End Property


    ''' <summary>
    ''' HC_FitToDrive is stored separately from HC_Driving; neither is derived from the other, and
    ''' the driving flag does not clear either one.
    ''' </summary>
    Private _HC_FitToDrive As String
    Public Property HC_FitToDrive() As String
        Get
            Return _HC_FitToDrive
        End Get
        Set(ByVal Value As String)
            _HC_FitToDrive = Value
        End Set
    End Property


    Private _HC_DrivingComments As String
    Public Property HC_DrivingComments() As String
        Get
            Return _HC_DrivingComments
        End Get
        Set(ByVal Value As String)
            _HC_DrivingComments = Value
        End Set
    End Property


End Class

' Holds one event's values as plain string properties, each backed by its own private field and
' set and read with no checks. The date, start time and end time are separate text, so any
' parsing, ordering or format rule belongs to whoever fills or reads the object.
Imports Microsoft.VisualBasic


''' <summary>
''' Summary description for EventData
''' </summary>
Public Class EventData

    Private _URN As String
    Public Property URN() As String
        Get
            Return _URN
        End Get
        Set(ByVal value As String)
            _URN = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing ties EVENTDATE, STARTTIME and ENDTIME together or checks that they parse, so an
    ''' empty or reversed range is stored as given.
    ''' </summary>
    Private _EVENTDATE As String
    Public Property EVENTDATE() As String
        Get
            Return _EVENTDATE
        End Get
        Set(ByVal value As String)
            _EVENTDATE = value
        End Set
    End Property

    Private _STARTTIME As String
    Public Property STARTTIME() As String
        Get
            Return _STARTTIME
        End Get
        Set(ByVal value As String)
            _STARTTIME = value
        End Set
    End Property

    Private _ENDTIME As String
    Public Property ENDTIME() As String
        Get
            Return _ENDTIME
        End Get
        Set(ByVal value As String)
            _ENDTIME = value
        End Set
    End Property

    Private _VISITDESCRIPTION As String
    Public Property VISITDESCRIPTION() As String
        Get
            Return _VISITDESCRIPTION
        End Get
        Set(ByVal value As String)
            _VISITDESCRIPTION = value
        End Set
    End Property

    Private _STAFFNAME As String
    Public Property STAFFNAME() As String
        Get
            Return _STAFFNAME
        End Get
        Set(ByVal value As String)
            _STAFFNAME = value
        End Set
    End Property

    ''' <summary>
    ''' VISITID and VISITSTATUS accept any text, including Nothing, which is also what every
    ''' property returns before it is set.
    ''' </summary>
    Private _VISITID As String
    Public Property VISITID() As String
        Get
            Return _VISITID
        End Get
        Set(ByVal value As String)
            _VISITID = value
        End Set
    End Property

    Private _VISITSTATUS As String
    Public Property VISITSTATUS() As String
        Get
            Return _VISITSTATUS
        End Get
        Set(ByVal value As String)
            _VISITSTATUS = value
        End Set
    End Property


End Class

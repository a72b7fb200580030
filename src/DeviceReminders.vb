''' <summary>
''' Holds one reminder record as eight text fields. Each field sits behind a property whose getter
''' returns it and whose setter stores the value unchanged. Nothing here parses, checks or links the
''' values, and every field is Nothing until something assigns it.
''' </summary>
Public Class DeviceReminders
    Private _Recordnumber As String
    Private _UserID As String
    Private _ActivationDateTime As String
    Private _Detail As String
    Private _Status As String
    Private _MessageGroup As String
    Private _ExternalID As String
    Private _Staff As String

    Public Property Recordnumber() As String
        Get
            Return _Recordnumber
        End Get
        Set(ByVal value As String)
            _Recordnumber = value
        End Set
    End Property

    Public Property UserID() As String
        Get
            Return _UserID
        End Get
        Set(ByVal value As String)
            _UserID = value
        End Set
    End Property

    ''' <summary>
    ''' ActivationDateTime is kept as a string, not a date. Comparing or sorting it works on the
    ''' text, so a caller that needs time order must parse it first.
    ''' </summary>
    Public Property ActivationDateTime() As String
        Get
            Return _ActivationDateTime
        End Get
        Set(ByVal value As String)
            _ActivationDateTime = value
        End Set
    End Property

    Public Property Detail() As String
        Get
            Return _Detail
        End Get
        Set(ByVal value As String)
            _Detail = value
        End Set
    End Property

    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal value As String)
            _Status = value
        End Set
    End Property

    Public Property MessageGroup() As String
        Get
            Return _MessageGroup
        End Get
        Set(ByVal value As String)
            _MessageGroup = value
        End Set
    End Property

    Public Property ExternalID() As String
        Get
            Return _ExternalID
        End Get
        Set(ByVal value As String)
            _ExternalID = value
        End Set
    End Property

    Public Property Staff() As String
        Get
            Return _Staff
        End Get
        Set(ByVal value As String)
            _Staff = value
        End Set
    End Property

End Class

''' <summary>
''' Holds mail server settings as strings: a POP3 server, user and password; an SMTP server, user,
''' password and port; and a sender address with a display name. The class only stores what it is
''' given and opens no connection. No setter checks format, so an empty or Nothing value is kept as
''' it is.
''' </summary>
Public Class Email_Settings
    Dim _POP3Server As String
    Public Property POP3Server() As String
        Get
            Return _POP3Server
        End Get
        Set(ByVal Value As String)
            _POP3Server = Value
        End Set
    End Property
    Dim _POP3User As String
    Public Property POP3User() As String
        Get
            Return _POP3User
        End Get
        Set(ByVal Value As String)
            _POP3User = Value
        End Set
    End Property
    Dim _POP3Password As String
    Public Property POP3Password() As String
        Get
            Return _POP3Password
        End Get
        Set(ByVal Value As String)
            _POP3Password = Value
        End Set
    End Property
    Dim _SMTPServer As String
    Public Property SMTPServer() As String
        Get
            Return _SMTPServer
        End Get
        Set(ByVal Value As String)
            _SMTPServer = Value
        End Set
    End Property
    Dim _SMTPUser As String
    Public Property SMTPUser() As String
        Get
            Return _SMTPUser
        End Get
        Set(ByVal Value As String)
            _SMTPUser = Value
        End Set
    End Property
    Dim _SMTPPassword As String
    Public Property SMTPPassword() As String
        Get
            Return _SMTPPassword
        End Get
        Set(ByVal Value As String)
            _SMTPPassword = Value
        End Set
    End Property
    ''' <summary>
    ''' FromEmail and FromDisplayName are stored in the fields _IMEmailAddress and
    ''' _IMEmailDisplayue; only the property names are visible to callers.
    ''' </summary>
    Dim _IMEmailAddress As String
    Public Property FromEmail() As String
        Get
            Return _IMEmailAddress
        End Get
        Set(ByVal Value As String)
            _IMEmailAddress = Value
        End Set
    End Property
    Dim _IMEmailDisplayue As String
    Public Property FromDisplayName() As String
        Get
            Return _IMEmailDisplayue
        End Get
        Set(ByVal Value As String)
            _IMEmailDisplayue = Value
        End Set
    End Property
    ''' <summary>
    ''' SMTP_Port is a String, so a caller must parse it into a port number. Nothing here rejects
    ''' text that is not a number.
    ''' </summary>
    Dim _SMTP_Port As String
    Public Property SMTP_Port() As String
        Get
            Return _SMTP_Port
        End Get
        Set(ByVal Value As String)
            _SMTP_Port = Value
        End Set
    End Property
End Class

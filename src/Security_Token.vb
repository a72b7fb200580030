''' <summary>
''' Carries a user name, a value in _Security_Token and a parameter value as strings, with no checks
''' on any of them.
''' </summary>
Public Class Security_Token
    Private _User As String
    Public Property User() As String
        Get
            Return _User
        End Get
        Set(ByVal value As String)
            _User = value
        End Set
    End Property

    Private _Security_Token As String
    ''' <summary>
    ''' p reads and writes _Security_Token. Because the names differ, code reaches that field only
    ''' through p.
    ''' </summary>
    Public Property p() As String
        Get
            Return _Security_Token
        End Get
        Set(ByVal value As String)
            _Security_Token = value
        End Set
    End Property

    Private _Paramaeter_Value As String
    Public Property Parameter_Value() As String
        Get
            Return _Paramaeter_Value
        End Get
        Set(ByVal value As String)
            _Paramaeter_Value = value
        End Set
    End Property

End Class

''' <summary>
''' Holds the same two strings as DataDomain but exposes the domain value as Domain; the classes
''' share no base type, so neither converts to the other.
''' </summary>
Public Class DataDomain2
    Dim _datadomain As String
    Public Property Domain() As String
        Get
            Return _datadomain
        End Get
        Set(ByVal Value As String)
            _datadomain = Value
        End Set
    End Property
    Dim _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property
End Class

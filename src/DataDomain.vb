''' <summary>
''' Pairs a domain value with its description as two strings; the domain is read and written through
''' the property n, which is backed by the field _datadomain.
''' </summary>
Public Class DataDomain
    Dim _datadomain As String
    Public Property n() As String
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

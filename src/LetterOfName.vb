''' <summary>
''' Holds four strings taken from a person's name: letters of the family name, letters of the first
''' name, a combined letters value and a name letter. Each is stored and returned as given.
''' sLettersOfName is not built from the other two, so callers must set it themselves and keep it
''' consistent.
''' </summary>
Public Class LetterOfName
    Private _sLettersOfFamilyName As String
    Public Property sLettersOfFamilyName() As String
        Get
            Return _sLettersOfFamilyName
        End Get
        Set(ByVal Value As String)
            _sLettersOfFamilyName = Value
        End Set
    End Property

    Private _sLettersOfFirstName As String
    Public Property sLettersOfFirstName() As String
        Get
            Return _sLettersOfFirstName
        End Get
        Set(ByVal Value As String)
            _sLettersOfFirstName = Value
        End Set
    End Property

    Private _sLettersOfName As String
    Public Property sLettersOfName() As String
        Get
            Return _sLettersOfName
        End Get
        Set(ByVal Value As String)
            _sLettersOfName = Value
        End Set
    End Property

    Private _sNameLetter As String
    Public Property sNameLetter() As String
        Get
            Return _sNameLetter
        End Get
        Set(ByVal Value As String)
            _sNameLetter = Value
        End Set
    End Property

End Class

''' <summary>
''' Carries eleven numbered string values, CALSocIsol_1 through CALSocIsol_11, as plain read/write
''' properties over private fields. Nothing in the class links the numbers: there is no array,
''' indexer or loop. Each value is set and read by its own property name, so code that walks them in
''' order has to name all eleven. Setters accept any string, including Nothing or an empty string,
''' and store it unchanged.
''' </summary>
Public Class CultureProfile3
    ''' <summary>
    ''' Numbering starts at 1, not 0, and runs without gaps to 11. A further item would need both a
    ''' new field and a new property after CALSocIsol_11.
    ''' </summary>
    Dim _CALSocIsol_1 As String
    Public Property CALSocIsol_1() As String
        Get
            Return _CALSocIsol_1
        End Get
        Set(ByVal Value As String)
            _CALSocIsol_1 = Value
        End Set
    End Property
    Dim _CALSocIsol_2 As String
    Public Property CALSocIsol_2() As String
        Get
            Return _CALSocIsol_2
        End Get
        Set(ByVal Value As String)
            _CALSocIsol_2 = Value
        End Set
    End Property
    Dim _CALSocIsol_3 As String
    Public Property CALSocIsol_3() As String
        Get
            Return _CALSocIsol_3
        End Get
        Set(ByVal Value As String)
            _CALSocIsol_3 = Value
        End Set
    End Property
    Dim _CALSocIsol_4 As String
    Public Property CALSocIsol_4() As String
        Get
            Return _CALSocIsol_4
        End Get
        Set(ByVal Value As String)
            _CALSocIsol_4 = Value
        End Set
    End Property
    Dim _CALSocIsol_5 As String
    Public Property CALSocIsol_5() As String
        Get
            Return _CALSocIsol_5
        End Get
        Set(ByVal Value As String)
            _CALSocIsol_5 = Value
        End Set
    End Property
    Dim _CALSocIsol_6 As String
    Public Property CALSocIsol_6() As String
        Get
            Return _CALSocIsol_6
        End Get
        Set(ByVal Value As String)
            _CALSocIsol_6 = Value
        End Set
    End Property
    Dim _CALSocIsol_7 As String
    Public Property CALSocIsol_7() As String
        Get
            Return _CALSocIsol_7
        End Get
        Set(ByVal Value As String)
            _CALSocIsol_7 = Value
        End Set
    End Property
    Dim _CALSocIsol_8 As String
    Public Property CALSocIsol_8() As String
        Get
            Return _CALSocIsol_8
        End Get
        Set(ByVal Value As String)
            _CALSocIsol_8 = Value
        End Set
    End Property
    Dim _CALSocIsol_9 As String
    Public Property CALSocIsol_9() As String
        Get
            Return _CALSocIsol_9
        End Get
        Set(ByVal Value As String)
            _CALSocIsol_9 = Value
        End Set
    End Property
    Dim _CALSocIsol_10 As String
    Public Property CALSocIsol_10() As String
        Get
            Return _CALSocIsol_10
        End Get
        Set(ByVal Value As String)
            _CALSocIsol_10 = Value
        End Set
    End Property
    ''' <summary>
    ''' Last item in the sequence. Unless a caller assigns it, the getter returns Nothing rather
    ''' than an empty string.
    ''' </summary>
    Dim _CALSocIsol_11 As String
    Public Property CALSocIsol_11() As String
        Get
            Return _CALSocIsol_11
        End Get
        Set(ByVal Value As String)
            _CALSocIsol_11 = Value
        End Set
    End Property

End Class

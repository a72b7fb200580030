''' <summary>
''' Holds one case note as a recipient code, note date, type, creator and detail text. Fields
''' declared with Dim at class level are Private, so only the properties expose them.
''' </summary>
Public Class OP_Case_Note

    Dim _Receipient_Code As String

    Public Property Receipient_Code() As String
        Get
            Return _Receipient_Code
        End Get
        Set(ByVal Value As String)
            _Receipient_Code = Value
        End Set
    End Property

    ''' <summary>
    ''' The date is kept as a Date but exposed as String. The setter converts text with VB's
    ''' culture-aware date conversion and throws InvalidCastException on text it cannot read. The
    ''' getter returns freshly formatted text rather than the assigned string. Before any set, it
    ''' returns the text of Date's default value.
    ''' </summary>
    Dim _Note_Date As Date
    Public Property Note_Date() As String
        Get
            Return _Note_Date
        End Get
        Set(ByVal value As String)
            _Note_Date = value
        End Set
    End Property

    Dim _Note_Type As String
    Public Property Note_Type() As String
        Get
            Return _Note_Type
        End Get
        Set(ByVal Value As String)
            _Note_Type = Value
        End Set
    End Property

    Dim _Creator As String
    Public Property Creator() As String
        Get
            Return _Creator
        End Get
        Set(ByVal Value As String)
            _Creator = Value
        End Set
    End Property

    Dim _Detail As String
    Public Property Detail() As String
        Get
            Return _Detail
        End Get
        Set(ByVal Value As String)
            _Detail = Value
        End Set
    End Property


End Class

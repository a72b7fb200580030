''' <summary>
''' Holds one quote header as text: its ids, quote number, client and program ids, contribution,
''' admin percentage and budget. Each property returns its own field unchanged, and nothing is
''' computed from the money or percentage values.
''' </summary>
Public Class Qoute_Header

    ''' <summary>
    ''' s_QteHdrID, ItemID and s_CPID are independent identifiers held as text, so leading zeros and
    ''' spaces are kept, and "007" differs from "7".
    ''' </summary>
    Private _s_QteHdrID As String
    Public Property s_QteHdrID() As String
        Get
            Return _s_QteHdrID
        End Get
        Set(ByVal Value As String)
            _s_QteHdrID = Value
        End Set
    End Property

    Private _ItemID As String
    Public Property ItemID() As String
        Get
            Return _ItemID
        End Get
        Set(ByVal Value As String)
            _ItemID = Value
        End Set
    End Property

    Private _s_CPID As String
    Public Property s_CPID() As String
        Get
            Return _s_CPID
        End Get
        Set(ByVal Value As String)
            _s_CPID = Value
        End Set
    End Property

    Private _s_QuoteNumber As String
    Public Property s_QuoteNumber() As String
        Get
            Return _s_QuoteNumber
        End Get
        Set(ByVal Value As String)
            _s_QuoteNumber = Value
        End Set
    End Property

    Private _ClientID As String
    Public Property ClientID() As String
        Get
            Return _ClientID
        End Get
        Set(ByVal Value As String)
            _ClientID = Value
        End Set
    End Property

    Private _ProgramID As String
    Public Property ProgramID() As String
        Get
            Return _ProgramID
        End Get
        Set(ByVal Value As String)
            _ProgramID = Value
        End Set
    End Property

    ''' <summary>
    ''' Contribution is kept separately from Budget; neither is added to nor subtracted from the
    ''' other here.
    ''' </summary>
    Private _Contribution As String
    Public Property Contribution() As String
        Get
            Return _Contribution
        End Get
        Set(ByVal Value As String)
            _Contribution = Value
        End Set
    End Property

    ''' <summary>
    ''' AdminAmount_Perc is only stored. With Budget "1000" and AdminAmount_Perc "10", the class
    ''' still reports those two strings, and an admin amount of 100 must be worked out by the caller
    ''' after parsing both.
    ''' </summary>
    Private _AdminAmount_Perc As String
    Public Property AdminAmount_Perc() As String
        Get
            Return _AdminAmount_Perc
        End Get
        Set(ByVal Value As String)
            _AdminAmount_Perc = Value
        End Set
    End Property

    Private _Budget As String
    Public Property Budget() As String
        Get
            Return _Budget
        End Get
        Set(ByVal Value As String)
            _Budget = Value
        End Set
    End Property

End Class

''' <summary>
''' Holds two small records, Recipient_Goals and Recipient_Strategy, each storing text fields behind
''' get/set properties with no checks. Where Recipient_Goals has Goal, Recipient_Strategy has
''' Strategy and adds PersonId. The classes share no base type, so code handling both must treat
''' them separately.
''' </summary>
Public Class Recipient_Goals
    ''' <summary>
    ''' The RecordNumber property is backed by _RecorNumber as spelled here, and the same pairing
    ''' repeats in Recipient_Strategy.
    ''' </summary>
    Private _RecorNumber As String
    Public Property RecordNumber() As String
        Get
            Return _RecorNumber
        End Get
        Set(ByVal value As String)
            _RecorNumber = value
        End Set
    End Property
    Private _name As String
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Private _goals As String
    Public Property Goal() As String
        Get
            Return _goals
        End Get
        Set(ByVal value As String)
            _goals = value
        End Set
    End Property
    Private _activity As String
    Public Property Activity() As String
        Get
            Return _activity
        End Get
        Set(ByVal value As String)
            _activity = value
        End Set
    End Property
End Class

Public Class Recipient_Strategy
    ''' <summary>
    ''' Like every field in these two classes, PersonId is Nothing until it is assigned.
    ''' </summary>
    Private _personid As String
    Public Property PersonId() As String
        Get
            Return _personid
        End Get
        Set(ByVal value As String)
            _personid = value
        End Set
    End Property
    Private _RecorNumber As String
    Public Property RecordNumber() As String
        Get
            Return _RecorNumber
        End Get
        Set(ByVal value As String)
            _RecorNumber = value
        End Set
    End Property
    Private _name As String
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Private _strategy As String
    Public Property Strategy() As String
        Get
            Return _strategy
        End Get
        Set(ByVal value As String)
            _strategy = value
        End Set
    End Property
    Private _activity As String
    Public Property Activity() As String
        Get
            Return _activity
        End Get
        Set(ByVal value As String)
            _activity = value
        End Set
    End Property
End Class

''' <summary>
''' Stores contact details for one General_Practioner record as strings: a record number, name, two
''' address lines, suburb, postcode, phone, and a separate single Address value. Each property wraps
''' a private field with no formatting or validation, so values come back exactly as they were
''' assigned.
''' </summary>
Public Class General_Practioner
    Dim _RecordNumber As String
    Public Property RecordNumber() As String
        Get
            Return _RecordNumber
        End Get
        Set(ByVal Value As String)
            _RecordNumber = Value
        End Set
    End Property
    Dim _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property
    ''' <summary>
    ''' Address1 and Address2 are independent of Address. Nothing here builds Address from the two
    ''' lines or splits it back into them, so each must be set on its own.
    ''' </summary>
    Dim _Address1 As String
    Public Property Address1() As String
        Get
            Return _Address1
        End Get
        Set(ByVal Value As String)
            _Address1 = Value
        End Set
    End Property
    Dim _Address2 As String
    Public Property Address2() As String
        Get
            Return _Address2
        End Get
        Set(ByVal Value As String)
            _Address2 = Value
        End Set
    End Property
    Dim _Suburb As String
    Public Property Suburb() As String
        Get
            Return _Suburb
        End Get
        Set(ByVal Value As String)
            _Suburb = Value
        End Set
    End Property
    Dim _postcode As String
    Public Property postcode() As String
        Get
            Return _postcode
        End Get
        Set(ByVal Value As String)
            _postcode = Value
        End Set
    End Property
    Dim _Phone1 As String
    Public Property Phone1() As String
        Get
            Return _Phone1
        End Get
        Set(ByVal Value As String)
            _Phone1 = Value
        End Set
    End Property
    ''' <summary>
    ''' Declared last and kept apart from Address1, Address2, Suburb and postcode; reading it
    ''' returns only what was assigned to it, or Nothing.
    ''' </summary>
    Dim _Address As String
    Public Property Address() As String
        Get
            Return _Address
        End Get
        Set(ByVal Value As String)
            _Address = Value
        End Set
    End Property
End Class

''' <summary>
''' Describes one stored document as a set of strings: an identifier, title, creation and
''' modification values, classification and category, status, care domain, program, discipline, file
''' name, original and new locations, type, group and shared location. All of them, dates included,
''' are kept as String, so no parsing, ordering or date checks happen here. Each property simply
''' reads or writes its private field.
''' </summary>
Public Class Document
    Dim _Doc_ID As String
    Public Property Doc_ID() As String
        Get
            Return _Doc_ID
        End Get
        Set(ByVal Value As String)
            _Doc_ID = Value
        End Set
    End Property
    Dim _Title As String
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal Value As String)
            _Title = Value
        End Set
    End Property
    ''' <summary>
    ''' Created and modified are plain strings, so comparing them orders by text rather than by time
    ''' unless the caller converts them first.
    ''' </summary>
    Dim _Created As String
    Public Property Created() As String
        Get
            Return _Created
        End Get
        Set(ByVal Value As String)
            _Created = Value
        End Set
    End Property

    Dim _Classification As String
    Public Property Classification() As String
        Get
            Return _Classification
        End Get
        Set(ByVal Value As String)
            _Classification = Value
        End Set
    End Property
    Dim _Category As String
    Public Property Category() As String
        Get
            Return _Category
        End Get
        Set(ByVal Value As String)
            _Category = Value
        End Set
    End Property
    Dim _status As String
    Public Property Status() As String
        Get
            Return _status
        End Get
        Set(ByVal Value As String)
            _status = Value
        End Set
    End Property
    ''' <summary>
    ''' The property is spelled CareDomian, matching its field, and any by-name binding must use
    ''' this spelling.
    ''' </summary>
    Dim _CareDomian As String
    Public Property CareDomian() As String
        Get
            Return _CareDomian
        End Get
        Set(ByVal Value As String)
            _CareDomian = Value
        End Set
    End Property
    Dim _Program As String
    Public Property Program() As String
        Get
            Return _Program
        End Get
        Set(ByVal Value As String)
            _Program = Value
        End Set
    End Property
    ''' <summary>
    ''' Disciplne is likewise the exact property name that any by-name lookup must use.
    ''' </summary>
    Dim _Disciplne As String
    Public Property Disciplne() As String
        Get
            Return _Disciplne
        End Get
        Set(ByVal Value As String)
            _Disciplne = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other members, modified begins with a lower-case letter. Visual Basic ignores
    ''' case, but reflection compares names exactly by default.
    ''' </summary>
    Dim _modified As String
    Public Property modified() As String
        Get
            Return _modified
        End Get
        Set(ByVal Value As String)
            _modified = Value
        End Set
    End Property
    Dim _FileName As String
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal Value As String)
            _FileName = Value
        End Set
    End Property
    ''' <summary>
    ''' OriginalLocation and NewLocation are separate fields: setting NewLocation does not change
    ''' OriginalLocation, so both values stay readable.
    ''' </summary>
    Dim _OriginalLocation As String
    Public Property OriginalLocation() As String
        Get
            Return _OriginalLocation
        End Get
        Set(ByVal Value As String)
            _OriginalLocation = Value
        End Set
    End Property
    Dim _NewLocation As String
    Public Property NewLocation() As String
        Get
            Return _NewLocation
        End Get
        Set(ByVal Value As String)
            _NewLocation = Value
        End Set
    End Property
    Dim _DocumentType As String
    Public Property DocumentType() As String
        Get
            Return _DocumentType
        End Get
        Set(ByVal Value As String)
            _DocumentType = Value
        End Set
    End Property
    Dim _DocumentGroup As String
    Public Property DocumentGroup() As String
        Get
            Return _DocumentGroup
        End Get
        Set(ByVal Value As String)
            _DocumentGroup = Value
        End Set
    End Property
    ''' <summary>
    ''' The property is named SahredLocation while its backing field is _sharedLocation, and callers
    ''' and bindings see only the property spelling.
    ''' </summary>
    Dim _sharedLocation As String
    Public Property SahredLocation() As String
        Get
            Return _sharedLocation
        End Get
        Set(ByVal Value As String)
            _sharedLocation = Value
        End Set
    End Property
End Class

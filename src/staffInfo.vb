''' <summary>
''' Holds a staff member's account number, name parts, title and a single full-address string, each
''' set and read as plain text with no checks. Nothing here joins FirstName, MiddleName and LastName
''' or prefers PreferredName over them, so code that shows a name must build it itself. It should
''' skip MiddleName when that is Nothing, to avoid doubled separators.
''' </summary>
Public Class StaffInfo
    Private _AccountNo As String
    Public Property AccountNo() As String
        Get
            Return _AccountNo
        End Get
        Set(ByVal value As String)
            _AccountNo = value
        End Set
    End Property
    Private _firstName As String
    Public Property FirstName() As String
        Get
            Return _firstName
        End Get
        Set(ByVal value As String)
            _firstName = value
        End Set
    End Property
    Private _MiddleName As String
    Public Property MiddleName() As String
        Get
            Return _MiddleName
        End Get
        Set(ByVal value As String)
            _MiddleName = value
        End Set
    End Property
    Private _LastName As String
    Public Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(ByVal value As String)
            _LastName = value
        End Set
    End Property
    Private _PreferredName As String
    Public Property PreferredName() As String
        Get
            Return _PreferredName
        End Get
        Set(ByVal value As String)
            _PreferredName = value
        End Set
    End Property

    Private _Title As String
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property

    ''' <summary>
    ''' FullAddress is one string, so reading any single part of the address requires parsing it.
    ''' </summary>
    Private _FullAddress As String
    Public Property FullAddress() As String
        Get
            Return _FullAddress
        End Get
        Set(ByVal value As String)
            _FullAddress = value
        End Set
    End Property

End Class

''' <summary>
''' Describes a health insurer entry as three text values (a record number, a type and a name), each
''' stored and returned unchanged and Nothing until set.
''' </summary>
Public Class Health_Insurer

    ''' <summary>
    ''' The public name is RecordNumber but the backing field is _RecordNo, so bind or serialize by
    ''' RecordNumber.
    ''' </summary>
    Private _RecordNo As String
    Public Property RecordNumber() As String
        Get
            Return _RecordNo
        End Get
        Set(ByVal Value As String)
            _RecordNo = Value
        End Set
    End Property

    Private _type As String
    Public Property Type() As String
        Get
            Return _type
        End Get
        Set(ByVal Value As String)
            _type = Value
        End Set
    End Property

    Private _name As String
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

End Class

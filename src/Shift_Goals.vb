''' <summary>
''' Stores an account number, a service type and a shift goal as plain strings, each Nothing until
''' it is set.
''' </summary>
Public Class Shift_Goals
    ''' <summary>
    ''' AccountNo is backed by _AccounTNo, spelled with an upper-case T.
    ''' </summary>
    Private _AccounTNo As String
    Public Property AccountNo() As String
        Get
            Return _AccounTNo
        End Get
        Set(ByVal value As String)
            _AccounTNo = value
        End Set
    End Property

    Private _Service_Type As String
    Public Property Service_Type() As String
        Get
            Return _Service_Type
        End Get
        Set(ByVal value As String)
            _Service_Type = value
        End Set
    End Property

    Private _Shift_Goal As String
    Public Property Shift_Goal() As String
        Get
            Return _Shift_Goal
        End Get
        Set(ByVal value As String)
            _Shift_Goal = value
        End Set
    End Property

End Class

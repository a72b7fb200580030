''' <summary>
''' Holds one day's paid totals for an account as text: account number, roster date, paid hours and
''' paid kilometres, each stored and returned unchanged.
''' </summary>
Public Class Paid_Hours
    ''' <summary>
    ''' The property is spelled AccuntNo while its field is _AccountNo, so binding by name must use
    ''' AccuntNo.
    ''' </summary>
    Private _AccountNo As String
    Public Property AccuntNo() As String
        Get
            Return _AccountNo
        End Get
        Set(ByVal Value As String)
            _AccountNo = Value
        End Set
    End Property

    Private _date As String
    Public Property Roster_Date() As String
        Get
            Return _date
        End Get
        Set(ByVal Value As String)
            _date = Value
        End Set
    End Property

    ''' <summary>
    ''' Hours and kilometres are strings, so a value such as "7.5" needs culture-aware parsing
    ''' before arithmetic.
    ''' </summary>
    Private _Daily_Paid_Hours As String
    Public Property Daily_Paid_Hours() As String
        Get
            Return _Daily_Paid_Hours
        End Get
        Set(ByVal Value As String)
            _Daily_Paid_Hours = Value
        End Set
    End Property


    Private _Daily_Paid_KM As String
    Public Property Daily_Paid_KM() As String
        Get
            Return _Daily_Paid_KM
        End Get
        Set(ByVal Value As String)
            _Daily_Paid_KM = Value
        End Set
    End Property

End Class
